''' <summary>
''' A dialog that lists the additional-data entries for the current addDataLevel in a two-column
''' grid and writes edited values back to OCTini. The constructor fills the grid from the parallel
''' arrays addData1, addData2 and addData3, and titles the window from the path of the node selected
''' in Form1.TreeView1. formResize lays out the controls, both on construction and on every resize.
''' On OK, each row with a non-empty value is stored under the "AddData" section. Cancel closes
''' without writing.
''' </summary>
Public Class addData

    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        SetLanguage()
        Opacity = WinOpacity

        Dim i As Integer
        Dim g() As String
        Dim row() As String

        DataGridView1.ColumnCount = 2
        DataGridView1.Columns(0).Name = " "
        DataGridView1.Columns(1).Name = "Product Name"
        DataGridView1.Columns(0).HeaderText = St(232)
        DataGridView1.Columns(1).HeaderText = St(233)
        DataGridView1.ColumnHeadersVisible = False
        DataGridView1.RowHeadersVisible = False
        DataGridView1.Columns(0).AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        DataGridView1.Columns(1).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        row = {"1", "Product 1"}
        ' A row is added only where addData2 equals addDataLevel as text. Column 0 gets addData1,
        ' and column 1 gets the second dataDelim-separated field of addData3 passed through
        ' String2UTF8, so addData3(i) must contain at least one dataDelim.
        For i = 0 To maxAddFields - 1
            If addData2(i) = CStr(addDataLevel) Then
                g = Split(addData3(i), dataDelim)
                ReDim row(1)
                row(0) = addData1(i)
                row(1) = String2UTF8(g(1))
                DataGridView1.Rows.Add(row)
            End If
        Next
        ' This requires a selected node. Without dataDelim, the title is cut before the second
        ' backslash: "A\B\C" gives n=2 and Text="A", then n=4 and Text="A\B", while "A\B" stays
        ' "A".
        Dim ss As String = Form1.TreeView1.SelectedNode.FullPath
        If InStr(ss, dataDelim) > 0 Then
            ss = Span(ss, dataDelim, CompareMethod.Binary, 0, False, True, 1)
            Text = ss
        Else
            Text = ss
            Dim n As Integer = InStr(ss, "\")
            If n > 0 Then
                Text = Left_(ss, n - 1)
                n = InStr(n + 1, ss, "\")
            End If
            If n > 0 Then Text = Left_(ss, n - 1)
        End If
        formResize()
    End Sub

    Private Sub addData_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        formResize()
    End Sub

    Private Sub formResize()
        StartPosition = FormStartPosition.Manual
        ' OK sits 25 px from the right and 50 px from the bottom. The grid fills from (5,5) to
        ' OK's right edge and to 10 px above OK, and Cancel copies OK's size and row at the grid's
        ' left edge.
        btnOk.Top = Height - btnOk.Height - 50
        btnOk.Left = Width - btnOk.Width - 25
        DataGridView1.Top = 5
        DataGridView1.Left = 5
        DataGridView1.Width = btnOk.Left + btnOk.Width - DataGridView1.Left
        DataGridView1.Height = btnOk.Top - 10
        btnCancel.Top = btnOk.Top
        btnCancel.Left = DataGridView1.Left
        btnCancel.Height = btnOk.Height
        btnCancel.Width = btnOk.Width
    End Sub

    Private Sub SetLanguage()
        r2lControls(Me)
        btnOk.Text = St(65) '  ok
        btnCancel.Text = St(69) ' cancel
    End Sub

    Private Sub btnOk_Click(sender As Object, e As EventArgs) Handles btnOk.Click
        Dim j As Integer = 0
        Dim i As Integer
        Dim data1 As String = ""
        Dim data2 As String = ""

        For j = 0 To DataGridView1.Rows.Count - 1
            If DataGridView1.Rows(j).Cells(1).Value = Nothing Then
                data2 = ""
            Else
                data2 = DataGridView1.Rows(j).Cells(1).Value
            End If
            ' Empty cells cause no write at all.
            If data2.Length > 0 Then
                data1 = DataGridView1.Rows(j).Cells(0).Value
                For i = 0 To maxAddFields - 1
                    ' The first matching addData3 entry replaces the key with its SpanS result. If
                    ' none matches, the column-0 text itself is the key.
                    If InStr(addData3(i), "\" & data1 & dataDelim) > 0 Then
                        data1 = SpanS(addData3(i), "|", CompareMethod.Binary, 1, False)
                        Exit For
                    End If
                Next
                WriteToIniFile(OCTini, "AddData", data1, data2, 3, False, ByteArray2TextString(aesKey, 1, CodePages.UTF8), 0)
            End If
        Next
        Close()
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Close()
    End Sub

End Class
