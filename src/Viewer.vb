' Shows one stored file in a form: images go into the PictureBox PB1, with zoom, drag, scroll and
' print, and all other files go into WebBrowser1. On load, showPicFina is looked up under "OCTs"
' in OCTini to get a path below MyDocFolder. A working copy of that file is made with CopyFile and
' aesKey, and that copy is what gets displayed. If no file is found, the add dialog runs instead;
' cancelling it closes the form. getImage2Pic sets _originalSize, the wheel and zoom items set
' _scale, and Viewer_Resize sizes PB1 as their product. showPicFinaDecrypt holds the working copy,
' which is deleted when the form closes or when a new file replaces it.
Imports System.Drawing.Printing

Public Class Viewer

    ''' <summary>
    ''' Ini key of the file to show; it must be set before the form loads, because Viewer_Load reads
    ''' it. If it is empty, no lookup happens, ploadFile stays empty and the add dialog opens.
    ''' </summary>
    Public showPicFina As String = ""

    ''' <summary>
    ''' PB1 size right after an image was fitted; every zoom multiplies this base by _scale. It
    ''' stays 0x0 until an image is loaded.
    ''' </summary>
    Private _originalSize As New Size
    ''' <summary>
    ''' Zoom factor applied to _originalSize; it starts at 1 and is changed by the mouse wheel and
    ''' both zoom menu items.
    ''' </summary>
    Dim _scale As Single = 1
    ''' <summary>
    ''' Recomputed on every wheel event from the current PB1 area, so the initial value is only a
    ''' default.
    ''' </summary>
    Dim _scaleDelta As Single = 0.0005
    ''' <summary>
    ''' Mouse-down point, relative to the control that raised the event; PB1_MouseUp turns it into a
    ''' drag offset.
    ''' </summary>
    Dim mmStartX As Integer = 0
    Dim mmStartY As Integer = 0
    ''' <summary>
    ''' Path that PrintImage reloads, so printing uses the file and not the displayed bitmap.
    ''' </summary>
    Private RealFileOnDisk As String
    ''' <summary>
    ''' Working copy currently shown; it is deleted on close and before another file replaces it.
    ''' </summary>
    Private showPicFinaDecrypt As String = ""
    ''' <summary>
    ''' Form that was active when this viewer was built; it is the owner of the removal
    ''' confirmation.
    ''' </summary>
    Dim MsgBoxO As Form

    Public Sub New()
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()         ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        Me.Opacity = WinOpacity
        Viewer_SetLanguage()
        ' Scroll bars start with a 0–100 range and stay hidden until an image is loaded, and PB1
        ' first fills GroupBox1.
        PB1.SizeMode = PictureBoxSizeMode.Zoom
        VScrollBar1.Minimum = 0
        VScrollBar1.Maximum = 100
        HScrollBar1.Minimum = 0
        HScrollBar1.Maximum = 100
        VScrollBar1.Visible = False
        HScrollBar1.Visible = False
        PB1.Top = 1
        PB1.Left = 1
        PB1.Width = Me.GroupBox1.Width
        PB1.Height = Me.GroupBox1.Height
        MsgBoxO = Form.ActiveForm
    End Sub

    ''' <summary>
    ''' Deleting the working copy here, after FormClosing has disposed the image, matters because
    ''' Image.FromFile keeps the file locked until the image is disposed. DoEvents lets pending
    ''' messages finish first.
    ''' </summary>
    Private Sub Viewer_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        Dim f As Boolean
        Try
            Application.DoEvents()
            f = Kill_(showPicFinaDecrypt, 3, True)
        Catch ex As Exception
            WriteLog("Viewer_FormClosed: " & ex.StackTrace & Chr(13) & Chr(10) & ex.Message, logmode, 0, 0, True)
        End Try
    End Sub

    Private Sub Viewer_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        Dim opcUL As String
        Try
            ' Window bounds are stored as "top,left,width,height" in the Viewer section of
            ' localinifile.
            opcUL = Me.Top & "," & Me.Left & "," & Me.Width & "," & Me.Height
            WriteToIniFile(localinifile, "Viewer", "WinSize", opcUL, 3L, False, "", 0)
            ' Navigating to an empty address and disposing the image release the working copy, so
            ' FormClosed can delete it.
            Me.WebBrowser1.Navigate("")
            If Me.PB1.Image IsNot Nothing Then Me.PB1.Image.Dispose()
            Me.PB1.Image = Nothing
            Pause2(200)
            Me.PB1 = Nothing
            Pause2(200)
        Catch ex As Exception
            WriteLog("Viewer_FormClosing: " & ex.StackTrace & Chr(13) & Chr(10) & ex.Message, logmode, 0, 0, True)
        End Try
    End Sub

    ''' <summary>
    ''' Plus keys grow PB1 by 50 pixels in each direction while both sides are under 10000, and
    ''' minus shrinks it while both exceed 50. For example, 400x300 becomes 450x350. Zoom mode keeps
    ''' the picture's aspect inside the changed box. Any key, handled or not, ends with resize_
    ''' re-syncing the scroll bars.
    ''' </summary>
    Private Sub Viewer_KeyUp(sender As Object, e As KeyEventArgs) Handles Me.KeyUp
        Try
            PB1.SizeMode = PictureBoxSizeMode.Zoom
            Select Case e.KeyCode
                Case Keys.Add, Keys.Oemplus

                    If PB1.Width < 10000 And PB1.Height < 10000 Then
                        PB1.Width = PB1.Width + 50
                        PB1.Height = PB1.Height + 50
                    End If
                Case Keys.OemMinus
                    If PB1.Width > 50 And PB1.Height > 50 Then
                        PB1.Width = PB1.Width - 50
                        PB1.Height = PB1.Height - 50
                    End If

            End Select
            resize_()
        Catch ex As Exception
            WriteLog("Viewer_KeyUp: " & ex.StackTrace & Chr(13) & Chr(10) & ex.Message, logmode, 0, 0, True)
        End Try
    End Sub

    Private Sub Viewer_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim ploadFile As String = ""
        Dim fileUri As Uri

        ' Any error is logged and execution resumes at the next statement, so loading continues
        ' past a failed step.
        On Error GoTo catch_

        If showPicFina.Length > 0 Then
            ' The ini holds the path relative to MyDocFolder, which is prepended here; the value
            ' is read with aesKey passed as text.
            ploadFile = MyDocFolder + ReadFromIniFile(OCTini, "OCTs", showPicFina, "", IniRetVal.Text, ByteArray2TextString(aesKey, 1, CodePages.UTF8), 0)
            ploadFile = String2UTF8(ploadFile)
            ' The working copy's name is the stored path plus the GetFileExt result; this is the
            ' name that is shown and later deleted.
            CopyFile(ploadFile, ploadFile & GetFileExt(ploadFile, True, True), True, False, False, True, aesKey)
            ploadFile = ploadFile & GetFileExt(ploadFile, True, True)
            showPicFinaDecrypt = ploadFile
        End If
        SetWinSizePos(Me, "Viewer", "WinSize", "10,10,440,460", False)
        If MaskPatName = False Then
            Me.Text = showPicFina
        Else
            Me.Text = "Viewer"
        End If
        ' Whether the working copy exists decides between displaying it and asking for a file.
        If FileEx(ploadFile, False) Then
            ' Extensions not found in GraphFilter go to the browser. The form is shown first, and
            ' the loop polls every 500 ms until navigation finishes.
            If InStr(GraphFilter, GetFileExt(ploadFile, True, True), CompareMethod.Text) = 0 Then
                Me.GroupBox1.Visible = False
                Me.HScrollBar1.Visible = False
                Me.VScrollBar1.Visible = False
                Me.WebBrowser1.Visible = True
                Me.Show()
                fileUri = New Uri(ploadFile, UriKind.Absolute)
                Me.WebBrowser1.Navigate(ploadFile, False)
                While Me.WebBrowser1.IsBusy
                    Pause2(500)
                End While
                Me.AnzeigeToolStripMenuItem.Enabled = False
            Else
                ' getImage2Pic sizes PB1 to 90% of the form height, and the scroll maxima are
                ' taken from that size. The following lines then shrink PB1 to 80% and keep the
                ' aspect ratio: a 500-high form and a 1200x900 image give 400x533. _originalSize
                ' is captured only after that, so this smaller box is the zoom base.
                Call getImage2Pic(ploadFile)
                Me.HScrollBar1.Value = Me.PB1.Left
                Me.VScrollBar1.Value = Me.PB1.Top
                Me.VScrollBar1.Maximum = Me.PB1.Height
                Me.HScrollBar1.Maximum = Me.PB1.Width
                Me.VScrollBar1.LargeChange = Me.Height - 100
                Me.HScrollBar1.LargeChange = Me.Width - 100
                Me.PB1.Height = CInt(Me.Height * 0.8)
                Me.PB1.Width = CInt((PB1.Height * PB1.Image.Width) / PB1.Image.Height)
                Me.VScrollBar1.Visible = True
                Me.HScrollBar1.Visible = True
                _originalSize = PB1.Size
                RealFileOnDisk = ploadFile
                Me.AnzeigeToolStripMenuItem.Enabled = True
                Me.PB1.Visible = True
                Me.PB1.Refresh()
            End If
        Else
            ' No file on disk makes the add dialog run; cancelling it closes the form.
            Call NeuesOCTHinzufügenToolStripMenuItem_Click(sender, e)
        End If
        Exit Sub
catch_:
        WriteLog("Viewer.Viewer_Load: " & Err.Description, 0, 0, 0, True)
        Resume Next
    End Sub

    Private Sub Viewer_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        Viewer_Resize()
    End Sub

    ''' <summary>
    ''' GroupBox1 sits below the menu, the browser covers the same area, the horizontal bar is
    ''' placed at the box bottom and the vertical bar to its right. PB1 is first fitted between the
    ''' bars, but the last line overrides that size with _originalSize times _scale, so zoom
    ''' survives resizing.
    ''' </summary>
    Private Sub Viewer_Resize()

        Try
            Me.GroupBox1.Top = Me.MenuStrip1.Height + 2
            Me.GroupBox1.Left = 1
            Me.GroupBox1.Height = Me.Height - Me.GroupBox1.Top - Me.HScrollBar1.Height
            Me.GroupBox1.Width = Me.Width - 2 - Me.VScrollBar1.Width

            Me.WebBrowser1.Top = Me.GroupBox1.Top
            Me.WebBrowser1.Left = Me.GroupBox1.Left
            Me.WebBrowser1.Width = Me.GroupBox1.Width
            Me.WebBrowser1.Height = Me.GroupBox1.Height

            Me.HScrollBar1.Top = Me.GroupBox1.Height - Me.HScrollBar1.Height + 5
            Me.HScrollBar1.Left = 1
            Me.HScrollBar1.Width = Me.GroupBox1.Width - Me.VScrollBar1.Width + 5
            Me.VScrollBar1.Top = 1
            Me.VScrollBar1.Left = Me.HScrollBar1.Left + Me.HScrollBar1.Width
            Me.VScrollBar1.Height = Me.HScrollBar1.Top - Me.VScrollBar1.Top

            PB1.Top = Me.MenuStrip1.Height
            PB1.Height = Me.HScrollBar1.Top - PB1.Top
            PB1.Width = Me.VScrollBar1.Left - PB1.Left

            PB1.Size = New Size(CInt(Math.Round(_originalSize.Width * _scale)), CInt(Math.Round(_originalSize.Height * _scale)))
        Catch ex As Exception
            WriteLog("Viewer_Resize: " & ex.StackTrace & Chr(13) & Chr(10) & ex.Message, logmode, 0, 0, True)
        End Try
    End Sub

    ''' <summary>
    ''' Scroll maxima track the current PB1 size, and LargeChange is the form size minus 100; a
    ''' 460-high form gives 360. A form smaller than 100 gives a negative value, which throws and is
    ''' logged.
    ''' </summary>
    Private Sub resize_()
        Try
            Me.VScrollBar1.Maximum = Me.PB1.Height
            Me.HScrollBar1.Maximum = Me.PB1.Width
            Me.VScrollBar1.LargeChange = Me.Height - 100
            Me.HScrollBar1.LargeChange = Me.Width - 100
        Catch ex As Exception
            WriteLog("Viewer.resize_: " & ex.StackTrace & Chr(13) & Chr(10) & ex.Message, logmode, 0, 0, True)
        End Try
    End Sub

    ''' <summary>
    ''' Sets the menu texts, then sets the layout direction, help navigator and font for each
    ''' top-level control; both branches differ only in direction. Errors are logged and execution
    ''' resumes at the next statement.
    ''' </summary>
    Sub Viewer_SetLanguage()
        Dim varControl As Control
        On Error GoTo catch_
        Me.BildToolStripMenuItem.Text = St(154)
        Me.NeuesOCTHinzufügenToolStripMenuItem.Text = St(155)
        Me.OCTEntfernenToolStripMenuItem.Text = St(156)
        Me.CloseWinToolStripMenuItem.Text = St(157)
        Me.AnzeigeToolStripMenuItem.Text = St(170)
        Me.Zoom100ToolStripMenuItem.Text = St(173) & "100 %"
        Me.Zoom50ToolStripMenuItem.Text = St(173) & "50 %"
        Me.DruckenToolStripMenuItem.Text = St(174)

        If right2left = True Then
            Me.RightToLeft = Windows.Forms.RightToLeft.Yes
            For Each varControl In Me.Controls
                hp.SetHelpNavigator(varControl, HelpNavigator.Topic)
                varControl.RightToLeft = Windows.Forms.RightToLeft.Yes
                varControl.Font = mellanoFont
            Next
        Else
            Me.RightToLeft = Windows.Forms.RightToLeft.No
            For Each varControl In Me.Controls
                hp.SetHelpNavigator(varControl, HelpNavigator.Topic)
                varControl.RightToLeft = Windows.Forms.RightToLeft.No
                varControl.Font = mellanoFont
            Next
        End If

        Me.MenuStrip1.Font = mellanoFont
        Me.ContextMenuStrip1.Font = mellanoFont

        Me.NeuesOCTHinzufügenToolStripMenuItem.ToolTipText = Sh(192)
        Me.OCTEntfernenToolStripMenuItem.ToolTipText = Sh(193)
        Me.DruckenToolStripMenuItem.ToolTipText = Sh(194)
        Me.CloseWinToolStripMenuItem.ToolTipText = Sh(65)
        Me.Zoom50ToolStripMenuItem.ToolTipText = Sh(195)
        Me.Zoom100ToolStripMenuItem.ToolTipText = Sh(196)
        hp.SetHelpString(PB1, Sh(197))
        Exit Sub
catch_:
        WriteLog("Viewer.Viewer_Setlanguage: " & Err.Description, logmode, Err.Number, 0, True)
        Resume Next
    End Sub

    Private Sub NeuesOCTHinzufügenToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles NeuesOCTHinzufügenToolStripMenuItem.Click
        Dim OFD As New OpenFileDialog()
        Dim ploadFile As String = ""
        Dim ploadFile_Orig As String = ""
        Dim Zaehler As Integer
        Dim RetVal As String
        On Error GoTo Catch_

        Zaehler = 0
        OFD.FileName = ""
        OFD.Filter = GraphFilter_pdfFilter
        OFD.RestoreDirectory = True
        OFD.Title = St(42)
        If OFD.ShowDialog() = DialogResult.OK Then
            ploadFile = OFD.FileName
            ' Files outside MyDocFolder\OCTs\ are copied into it. If an identically named file
            ' exists and differs, a three-digit counter is inserted before the extension until a
            ' free name is found: scan.jpg becomes scan_001.jpg, then scan_002.jpg. An identical
            ' file keeps its name.
            If Not GetPath(ploadFile, True, "\") = MyDocFolder & "OCTs\" Then
                ploadFile_Orig = MyDocFolder & "OCTs\" & GetFileName(ploadFile, True, "\", False, 0)
                If FileEx(ploadFile_Orig, False) Then
                    If CompareFiles(ploadFile, ploadFile_Orig) = False Then
                        While FileEx(ploadFile_Orig, False)
                            Zaehler += 1
                            ploadFile_Orig = MyDocFolder & "OCTs\" & GetFileName(ploadFile, False, "\", False, 0) & "_" & Format(Zaehler, "000") & GetExt(ploadFile, True)
                        End While
                    End If
                    CopyFile(ploadFile, ploadFile_Orig, False, True, True, False, aesKey)
                Else
                    CopyFile(ploadFile, ploadFile_Orig, False, True, True, False, aesKey)
                End If
                ploadFile = ploadFile_Orig
            Else
                ploadFile_Orig = ploadFile
            End If
            ' The ini stores the path with MyDocFolder removed; Viewer_Load prepends it again.
            RetVal = WriteToIniFile(OCTini, "OCTs", showPicFina, Replace(ploadFile, MyDocFolder, ""), 3L, False, ByteArray2TextString(aesKey, 1, CodePages.UTF8), 0)
            ' The working copy shown so far is released and deleted before the new one takes its name.
            If PB1.Image IsNot Nothing Then PB1.Image.Dispose() : PB1.Image = Nothing
            Kill_(showPicFinaDecrypt, 3, True)
            showPicFinaDecrypt = ploadFile_Orig & GetFileExt(ploadFile_Orig, True, True)
            CopyFile(ploadFile_Orig, showPicFinaDecrypt, False, False, False, True, aesKey)
            If InStr(GraphFilter, GetFileExt(showPicFinaDecrypt, True, True), CompareMethod.Text) > 0 Then
                Call getImage2Pic(showPicFinaDecrypt)
                RealFileOnDisk = showPicFinaDecrypt
            Else
                Me.GroupBox1.Visible = False
                Me.HScrollBar1.Visible = False
                Me.VScrollBar1.Visible = False
                Me.WebBrowser1.Visible = True
                Me.WebBrowser1.Navigate("file:///" & showPicFinaDecrypt)
                Me.AnzeigeToolStripMenuItem.Enabled = False
            End If
        Else
            ' Cancelling closes the viewer, which also ends a load that had no file.
            Me.Close()
        End If
        Exit Sub
Catch_:
        WriteLog("Viewer.NeuesOCTHinzufügenToolStripMenuItem_Click: " & Err.Description, 0, 0, 0, True)
        Resume Next
    End Sub

    ''' <summary>
    ''' Returns True unless an error occurs; then the result becomes False and execution resumes
    ''' after the failing line. PB1 becomes 90% of the form height and its width keeps the aspect
    ''' ratio: a 500-high form and an 800x600 image give 450x600. That size becomes _originalSize.
    ''' The loaded image locks its file until disposed.
    ''' </summary>
    Private Function getImage2Pic(FiNa As String) As Boolean
        On Error GoTo Ende
        getImage2Pic = True
        Me.WebBrowser1.Visible = False
        Me.GroupBox1.Visible = True
        Me.PB1.Image = Image.FromFile(GetLongPath(FiNa))
        PB1.Height = CInt(Me.Height * 0.9)
        PB1.Width = CInt((PB1.Height * PB1.Image.Width) / PB1.Image.Height)
        _originalSize = PB1.Size
        Me.VScrollBar1.Visible = True
        Me.HScrollBar1.Visible = True
        Me.AnzeigeToolStripMenuItem.Enabled = True
        Me.PB1.Refresh()
        Exit Function
Ende:
        getImage2Pic = False
        Resume Next
    End Function

    Private Sub CloseWinToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles CloseWinToolStripMenuItem.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' After OK, an empty value is written for showPicFina in OCTini. A browser document is
    ''' unloaded, and after a one-second pause its working copy is deleted. A picture is only
    ''' disposed and cleared here; its working copy is deleted on FormClosed.
    ''' </summary>
    Private Sub OCTEntfernenToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles OCTEntfernenToolStripMenuItem.Click
        Dim RetVal As Integer
        Try
            RetVal = MsgBox_(mellanoFontMSG, St(70), MsgBoxO, MessageBoxButtons.OKCancel, St(156), MessageBoxIcon.Question, 0)
            If RetVal = Windows.Forms.DialogResult.OK Then
                ScreenMousePointer(Me, MousePointer.hourglass)
                WriteToIniFile(OCTini, "OCTs", showPicFina, "", 3L, True, "", 0)
                If IsNothing(PB1.Image) Then
                    Me.WebBrowser1.Url = Nothing
                    Me.WebBrowser1.Visible = False
                    Pause2(1000)
                    Kill_(showPicFinaDecrypt, 3, True)
                Else
                    Me.PB1.BackColor = System.Drawing.Color.Empty
                    Me.PB1.Image.Dispose()
                    Me.PB1.Image = Nothing
                    Me.PB1.Invalidate()
                    PB1.Refresh()
                End If
                ScreenMousePointer(Me, MousePointer.normal)
            End If
        Catch ex As Exception
            WriteLog("Viewer.OCTEntfernenToolStripMenuItem_Click: " & ex.StackTrace & Chr(13) & Chr(10) & ex.Message, logmode, 0, 0, True)
        End Try
    End Sub

    Private Sub Zoom50ToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles Zoom50ToolStripMenuItem.Click
        Try
            If PB1.Visible Then
                ' The scale is image height over form height, halved; a 1800-high image in a
                ' 600-high form gives 1.5, applied to _originalSize. Scroll maxima use half the
                ' new size. With no image loaded, the access throws and is logged.
                _scale = CSng(PB1.Image.Height / Me.Height / 2)
                PB1.Height = CInt(_originalSize.Height * _scale)
                PB1.Width = CInt(_originalSize.Width * _scale)
                Me.VScrollBar1.Maximum = CInt(PB1.Height / 2)
                Me.HScrollBar1.Maximum = CInt(PB1.Width / 2)
            End If
        Catch ex As Exception
            WriteLog("Viewer.Zoom50ToolStripMenuItem_Click: " & ex.StackTrace & Chr(13) & Chr(10) & ex.Message, logmode, 0, 0, True)
        End Try
    End Sub

    Private Sub Zoom100ToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles Zoom100ToolStripMenuItem.Click
        Try
            If PB1.Visible Then
                ' Same ratio without halving: 1800 over 600 gives 3.
                _scale = CSng((PB1.Image.Height) / Me.Height)
                PB1.Height = CInt(_originalSize.Height * _scale)
                PB1.Width = CInt(_originalSize.Width * _scale)
                Me.VScrollBar1.Maximum = PB1.Height
                Me.HScrollBar1.Maximum = PB1.Width
                Me.MenuStrip1.Refresh()
            End If
        Catch ex As Exception
            WriteLog("Viewer.Zoom100ToolStripMenuItem_Click: " & ex.StackTrace & Chr(13) & Chr(10) & ex.Message, logmode, 0, 0, True)
        End Try
    End Sub

    ''' <summary>
    ''' Prints through the default PrintDocument settings; PrintImage never sets HasMorePages, so
    ''' exactly one page is produced.
    ''' </summary>
    Private Sub DruckenToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DruckenToolStripMenuItem.Click
        Try
            Dim printDoc As New PrintDocument()

            AddHandler printDoc.PrintPage, AddressOf PrintImage
            printDoc.Print()
        Catch ex As Exception
            WriteLog("Viewer.DruckenToolStripMenuItem_Click: " & ex.StackTrace & Chr(13) & Chr(10) & ex.Message, logmode, 0, 0, True)
        End Try
    End Sub

    Private Sub PrintImage(sender As Object, e As PrintPageEventArgs)
        Try
            Dim _image As Image
            ' RealFileOnDisk is the shown image's working copy (set on load and on add); the image is
            ' drawn at its own pixel size at the page's top-left.
            _image = Global.System.Drawing.Image.FromFile(GetLongPath(RealFileOnDisk))
            e.Graphics.DrawImage(_image, 0, 0)
            ' The printed copy is a separate image that is disposed after drawing, so PB1's image
            ' is not affected.
            _image.Dispose()
        Catch ex As Exception
            WriteLog("Viewer.PrintImage: " & ex.StackTrace & Chr(13) & Chr(10) & ex.Message, logmode, 0, 0, True)
        End Try
    End Sub

    ''' <summary>
    ''' Forwarding passes GroupBox coordinates; down and up come from the same control, so the drag
    ''' offset stays consistent.
    ''' </summary>
    Private Sub GroupBox1_MouseDown(sender As Object, e As MouseEventArgs) Handles GroupBox1.MouseDown
        PB1_MouseDown(sender, e)
    End Sub

    Private Sub GroupBox1_MouseUp(sender As Object, e As MouseEventArgs) Handles GroupBox1.MouseUp
        PB1_MouseUp(sender, e)
    End Sub

    Private Sub GroupBox1_MouseWheel(sender As Object, e As MouseEventArgs) Handles GroupBox1.MouseWheel
        PB1_MouseWheel(sender, e)
    End Sub

    ''' <summary>
    ''' A scroll value v moves PB1 to -v; a value of 120 puts its left edge at -120.
    ''' </summary>
    Private Sub HScrollBar1_Scroll1(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles HScrollBar1.Scroll
        Me.PB1.Left = 0 - Me.HScrollBar1.Value
    End Sub

    Private Sub VScrollBar1_Scroll1(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles VScrollBar1.Scroll
        Me.PB1.Top = 0 - Me.VScrollBar1.Value
    End Sub

    ''' <summary>
    ''' Only the left button records a start point and shows the hand cursor.
    ''' </summary>
    Private Sub PB1_MouseDown(sender As Object, e As MouseEventArgs) Handles PB1.MouseDown
        Try
            If e.Button = MouseButtons.Left Then
                mmStartX = e.X
                mmStartY = e.Y
                ScreenMousePointer(Me, MousePointer.hand)
            End If
        Catch ex As Exception
            WriteLog("Viewer.PB1_MouseDown: " & ex.StackTrace & Chr(13) & Chr(10) & ex.Message, logmode, 0, 0, True)
        End Try
    End Sub

    ''' <summary>
    ''' Adds the offset between the down and up points to PB1's position: down at (100,80) and up at
    ''' (160,50) moves it 60 right and 30 up. Any button's release applies the last stored start
    ''' point.
    ''' </summary>
    Private Sub PB1_MouseUp(sender As Object, e As MouseEventArgs) Handles PB1.MouseUp
        Dim d As Integer
        Dim f As Integer
        Try
            d = e.X - mmStartX
            f = e.Y - mmStartY
            PB1.Left = PB1.Left + d
            PB1.Top = PB1.Top + f
            ScreenMousePointer(Me, MousePointer.normal)
        Catch ex As Exception
            WriteLog("Viewer.PB1_MouseUp: " & ex.StackTrace & Chr(13) & Chr(10) & ex.Message, logmode, 0, 0, True)
        End Try

    End Sub

    Private Sub PB1_MouseWheel(sender As Object, e As MouseEventArgs) Handles PB1.MouseWheel
        Try
            'zoom

            'Normal   S  N  N     'Screen-Diagonale 1176  (1200*900) * ScaleDelta = 0.0005
            'Shift    S  N  N     'Screen-Diagonale 1176  (1200*900) * ScaleDelta = 0.00005

            If WinKey(True) = "SHIFT" Then
                ' The step grows with the square root of PB1's area, and Shift makes it ten times
                ' finer: 1200x900 gives about 0.52 normally and 0.052 with Shift.
                _scaleDelta = CSng(Math.Sqrt(PB1.Width * PB1.Height) * 0.00005)
            Else
                _scaleDelta = CSng(Math.Sqrt(PB1.Width * PB1.Height) * 0.0005)
            End If
            If e.Delta < 0 Then
                _scale = _scale - _scaleDelta
            ElseIf e.Delta > 0 Then
                _scale = _scale + _scaleDelta
            End If

            ' _scale is changed even when the result is rejected. A new size is applied only if
            ' both scaled sides stay above zero, and a zero Delta only re-syncs the scroll bars.
            If CInt(_originalSize.Width * _scale) > 0 And CInt(_originalSize.Height * _scale) > 0 Then

                If e.Delta <> 0 Then
                    PB1.Size = New Size(CInt(Math.Round(_originalSize.Width * _scale)), CInt(Math.Round(_originalSize.Height * _scale)))
                End If

                Me.VScrollBar1.Maximum = PB1.Height
                Me.HScrollBar1.Maximum = PB1.Width
                PB1.Refresh()
            End If
        Catch ex As Exception
            WriteLog("Viewer.PB1_MouseWheel: " & ex.StackTrace & Chr(13) & Chr(10) & ex.Message, logmode, 0, 0, True)
        End Try

    End Sub

End Class
