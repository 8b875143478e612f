Imports System.Drawing.Printing

''' <summary>
''' Prints a ListView as a table: HeaderText and the print date (DateFormat) on top of each page,
''' the column headers, the rows, and the page number at the foot. ListviewAlignCenter centres
''' the table on the page, PageNoAlignCenter the page number. Preview shows it first.
''' </summary>
Public Class clsListviewPrint
    Private lv As ListView
    Public HeaderText As String = ""
    Public DocumentName As String = ""
    Public DateFormat As String = "dd.MM.yyyy HH:mm"
    Public PrinterName As String = Nothing
    Public Copies As Integer = 1
    Public Preview As Boolean = False
    Public Landscape As Boolean = False
    Public ListviewAlignCenter As Boolean = False
    Public PageNoAlignCenter As Boolean = False
    Public FontHeader As Font = New Font("Arial", 16, FontStyle.Bold)
    Public FontFoot As Font = New Font("Arial", 8, FontStyle.Regular)

    Private curRow As Integer = 0
    Private curPage As Integer = 0

    Public Sub New(ByRef listv As ListView, Optional header As String = "")
        lv = listv
        HeaderText = header
    End Sub

    Public Sub Print()
        Try
            Using pd As New PrintDocument
                If Not String.IsNullOrEmpty(PrinterName) Then pd.PrinterSettings.PrinterName = PrinterName
                pd.PrinterSettings.Copies = CShort(Math.Max(1, Copies))
                pd.DefaultPageSettings.Landscape = Landscape
                If Not String.IsNullOrEmpty(DocumentName) Then pd.DocumentName = DocumentName
                AddHandler pd.BeginPrint, AddressOf pd_BeginPrint
                AddHandler pd.PrintPage, AddressOf pd_PrintPage
                If Preview Then
                    Using ppd As New PrintPreviewDialog
                        ppd.Document = pd
                        ppd.WindowState = FormWindowState.Maximized
                        ppd.ShowDialog()
                    End Using
                Else
                    pd.Print()
                End If
            End Using
        Catch ex As Exception
            WriteLog("clsListviewPrint.Print: " & ex.StackTrace & vbCrLf & ex.Message, logmode, 0, 0, True)
        End Try
    End Sub

    Private Sub pd_BeginPrint(sender As Object, e As PrintEventArgs)
        curRow = 0
        curPage = 0
    End Sub

    Private Sub pd_PrintPage(sender As Object, e As PrintPageEventArgs)
        Dim g As Graphics = e.Graphics
        Dim m As Rectangle = e.MarginBounds
        ' Mono's printer surface places in points whatever the page unit, but clips text in the page
        ' unit: a printed page is drawn in points, its margins (1/100 inch) turned into points.
        If Not CType(sender, PrintDocument).PrintController.IsPreview Then
            g.PageUnit = GraphicsUnit.Point
            m = Rectangle.Round(New RectangleF(m.X * 0.72F, m.Y * 0.72F, m.Width * 0.72F, m.Height * 0.72F))
        End If
        Dim f As Font = lv.Font
        Dim lineH As Single = f.GetHeight(g) + 4
        Dim y As Single = m.Top
        curPage += 1

        ' Header: title left, print date right.
        g.DrawString(HeaderText, FontHeader, Brushes.Black, m.Left, y)
        Dim dt As String = Now.ToString(DateFormat)
        g.DrawString(dt, FontFoot, Brushes.Black, m.Right - g.MeasureString(dt, FontFoot).Width, y)
        y += FontHeader.GetHeight(g) + 10

        ' Column widths as on screen, scaled down when the table is wider than the page.
        Dim n As Integer = lv.Columns.Count
        Dim w(Math.Max(n - 1, 0)) As Single
        Dim total As Single = 0
        For i As Integer = 0 To n - 1
            w(i) = lv.Columns(i).Width
            total += w(i)
        Next
        Dim scale As Single = 1
        If total > m.Width Then scale = m.Width / total
        Dim x0 As Single = m.Left
        If ListviewAlignCenter Then x0 = m.Left + (m.Width - total * scale) / 2

        Using bold As New Font(f, FontStyle.Bold)
            Dim x As Single = x0
            For i As Integer = 0 To n - 1
                g.DrawString(lv.Columns(i).Text, bold, Brushes.Black, New RectangleF(x, y, w(i) * scale, lineH))
                x += w(i) * scale
            Next
        End Using
        y += lineH
        g.DrawLine(Pens.Black, x0, y, x0 + total * scale, y)
        y += 2

        Dim footH As Single = FontFoot.GetHeight(g) + 6
        While curRow < lv.Items.Count And y + lineH <= m.Bottom - footH
            Dim x As Single = x0
            Dim it As ListViewItem = lv.Items(curRow)
            For i As Integer = 0 To Math.Min(n, it.SubItems.Count) - 1
                g.DrawString(it.SubItems(i).Text, f, Brushes.Black, New RectangleF(x, y, w(i) * scale, lineH))
                x += w(i) * scale
            Next
            y += lineH
            curRow += 1
        End While

        Dim pg As String = St(345) & DelimDP & curPage
        Dim pgX As Single = m.Right - g.MeasureString(pg, FontFoot).Width
        If PageNoAlignCenter Then pgX = m.Left + (m.Width - g.MeasureString(pg, FontFoot).Width) / 2
        g.DrawString(pg, FontFoot, Brushes.Black, pgX, m.Bottom - FontFoot.GetHeight(g))

        e.HasMorePages = curRow < lv.Items.Count
    End Sub
End Class
