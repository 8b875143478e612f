''' <summary>
''' Offers the installed printers and a copy count from 1 to 9, then records whether the user chose
''' print, preview or cancel. The caller sets PrinterName and Copies before the form loads, because
''' FillCombos applies them only once, in the Load handler. After the form closes, the caller reads
''' the result flags and the chosen printer, copies and default checkbox.
''' </summary>
Public Class frmPrintStart

    Public Property FormularName() As String
        Get
            Return Me.Text
        End Get
        Set(ByVal value As String)
            Me.Text = value
        End Set
    End Property
    Public ReadOnly Property Print() As Boolean
        Get
            Return m_Print
        End Get
    End Property
    Public ReadOnly Property Preview() As Boolean
        Get
            Return m_Preview
        End Get
    End Property
    Public ReadOnly Property Cancel() As Boolean
        Get
            Return m_Cancel
        End Get
    End Property
    ''' <summary>
    ''' The getter returns the combo box text, so it reflects the user's pick; the setter only
    ''' stores a preference that FillCombos applies at load.
    ''' </summary>
    Public Property PrinterName() As String
        Get
            Return cboPrinters.Text
        End Get
        Set(ByVal value As String)
            m_Printername = value
        End Set
    End Property
    Public ReadOnly Property PrinterDefaultSet() As Boolean
        Get
            Return chkDefault.Checked
        End Get
    End Property
    ''' <summary>
    ''' Parses the combo box text, so it yields 1 to 9 when a listed item is chosen.
    ''' </summary>
    Public Property Copies() As Integer
        Get
            Return Convert.ToInt32(cboCopies.Text)
        End Get
        Set(ByVal value As Integer)
            m_Copies = value
        End Set
    End Property


    Private m_Print As Boolean = False
    Private m_Preview As Boolean = False
    ''' <summary>
    ''' Starts True so that closing the window without pressing a button counts as cancel.
    ''' </summary>
    Private m_Cancel As Boolean = True

    Private m_Printername As String = Nothing
    Private m_Copies As Integer = 1

    Private Sub frmPrintStart_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        FillCombos()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        m_Cancel = True
        Close()
    End Sub

    Private Sub btnPreview_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPreview.Click
        m_Preview = True
        m_Cancel = False
        Close()
    End Sub

    Private Sub btnPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPrint.Click
        m_Print = True
        m_Cancel = False
        Close()
    End Sub

    Private Sub FillCombos()
        Dim temp As String
        Dim i As Integer
        ' A new PrinterSettings carries the system default printer's name, which gets preselected
        ' while the list fills.
        Dim prs As New Printing.PrinterSettings
        For Each temp In Printing.PrinterSettings.InstalledPrinters
            cboPrinters.Items.Add(temp)
            If temp = prs.PrinterName Then
                cboPrinters.SelectedIndex = cboPrinters.Items.Count - 1
            End If
        Next
        ' A requested printer overrides the default when it matches case-insensitively; with no
        ' match the default stays selected.
        If m_Printername <> Nothing Then
            For i = 0 To cboPrinters.Items.Count - 1
                If m_Printername.ToLower = cboPrinters.Items(i).ToString.ToLower Then
                    cboPrinters.SelectedIndex = i
                    Exit For
                End If
            Next i
        End If
        For i = 1 To 9
            cboCopies.Items.Add(i.ToString)
        Next
        cboCopies.SelectedIndex = 0
        ' With m_Copies 3, index 2 ("3") is selected; 12 or 0 keeps the first item, one copy.
        If m_Copies <= 9 And m_Copies > 0 Then cboCopies.SelectedIndex = m_Copies - 1
    End Sub

    Private Sub SetLanguage()
        r2lControls(Me)
    End Sub
    Public Sub New()

        ' Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        Me.Opacity = WinOpacity
        SetLanguage()
    End Sub
End Class
