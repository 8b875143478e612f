' Handles opening, saving, printing and JPEG export for the main form. OpenFile takes an .akf path
' from the selected TreeView node, or lets the user pick a file in a dialog, and then loads it
' through loadnCheckPatient. If Ctrl is held, a login dialog is shown and the shared aesKey is
' restored afterwards. saveAKFjpg toggles the RA/LA view and writes one snapshot of Picb1Bitmap
' per eye through SaveImage. printScreen chooses between the parameter dialog, a print preview and
' direct printing from the modifier key state. The shared flags printActive and ShowIndex are set
' for the duration of a print.
Imports System.IO
Imports system.Collections
Imports System.Text
Imports System.Threading
Imports System.Xml
Imports System.Security.Cryptography
Imports System.Net.Sockets
Imports System.Drawing.Imaging
Imports BasicFunc

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' When manually is False and the selected TreeView node's Tag names an .akf file, that file is
    ''' loaded without a dialog. Otherwise the file dialog decides, and cancelling it leaves sFi
    ''' empty so that nothing is loaded.
    ''' </summary>
    Private Sub OpenFile(Optional manually As Boolean = False)
        Dim FiNaP% = 0
        ' Holds the modifier-key name returned by WinKey. It is read again after the dialog
        ' closes, so the Ctrl state at the moment of confirming is what counts.
        Dim myKey As String = ""
        ' Snapshot of the shared aesKey. It is put back after a Ctrl load and in ErrorHandler, so
        ' a temporary key never outlives this call.
        Dim oldKey() As Byte = aesKey
        ' NeueFina is reused: first as the MD5 key of the file name in the Hide ini section, then
        ' as the full path used to find the TreeView node.
        Dim sFi As String = "", NeueFina As String = ""
        Dim LoadOK As Boolean = False, LoadallOK As Boolean = False

        ' FilterIndex 3 is 1-based and picks the "LANLETRA files" entry, so .akf and .ak1 files both
        ' show by default.
        Dim ofd As OpenFileDialog = New OpenFileDialog()
        ' The numeric labels below let Erl report which step failed in the log written by
        ' ErrorHandler.
        On Error GoTo ErrorHandler
10:     myKey = WinKey(True) 'Kontroll-Taste abfragen
20:     If manually = False Then
30:         If Not IsNothing(TreeView1.SelectedNode) Then
40:             If Not TreeView1.SelectedNode.Tag Is Nothing Then sFi = MyDocFolder & TreeView1.SelectedNode.Tag.ToString
            End If
50:         If InStr(sFi, ".akf", CompareMethod.Text) = 0 Then sFi = ""
        Else
60:         sFi = ""
        End If

70:     If sFi.Length > 0 Then
            ' TreeView-Eintrag bereits angeblickt
80:         LoadallOK = True
        Else
90:         LastLoadFiNa = ""

100:        ofd.InitialDirectory = MyDocFolder
110:        ofd.Filter = St(38) & "(*.akf)|*.akf|" &
                St(366) & "(*.ak1)|*.ak1|" &
                "LANLETRA files (*.ak*)|*.ak?|all files (*.*)|*.*"
112:        ofd.FilterIndex = 3
120:        ofd.RestoreDirectory = False

130:        If ofd.ShowDialog() = DialogResult.OK Then
140:            ScreenMousePointer(Me, MousePointer.hourglass)

150:            sFi = ofd.FileName
160:            NeueFina = md5Str(GetFileName(sFi, True, "\", False, 0))
170:            If CStr(ReadFromIniFile(Hideini, "Hide", NeueFina, "", IniRetVal.Text, "", 0)).Length Then WriteToIniFile(Hideini, "Hide", NeueFina, "", 3, True, "", 0)  'wird im FileOpenText als öffnend signalisiert

172:            If GetExt(sFi, True) = ".akf" Then
180:                Check2SaveFile(GetProfSaveFileName(Me, AutoSave, cmbPatient.Text, Nothing), True, False, "")
181:                If PrgMode = 3 Then myTabButton(0).PerformClick()
                ElseIf GetExt(sFi, True) = ".ak1" Then
182:                Check2Macufix(sFi)
183:                If PrgMode <> 3 Then myTabButton(2).PerformClick()
                End If
190:            LoadallOK = True

200:            myKey = WinKey(True) 'Kontroll-Taste abfragen
            End If
        End If
        ' Only .akf files are loaded here. A chosen .ak1 file has already been handed to
        ' Check2Macufix, so it only reaches chgPicSize and redrawControls.
        If GetExt(sFi, True) = ".akf" Then
            If LoadallOK Then
                ' Laden
220:            oldKey = aesKey
230:            If myKey = "CTRL" Then ' immer eigene eigene Key
240:                howToUseLoginFrm = loginas.newPwd
                    ' With Ctrl held, the user is asked for a new password before loading, which
                    ' presumably sets aesKey for this file.
                    frmLogin.ShowDialog()
                    ' Releasing the default instance makes the next reference to frmLogin create a
                    ' fresh form.
                    frmLogin = Nothing
                End If

250:            NeueFina = " "
260:            If FileEx(sFi, False) Then
270:                LoadOK = loadnCheckPatient(sFi, True, "", False)
280:                If LoadOK Then MsgBox_(mellanoFontMSG, St(40), MsgBoxO, MessageBoxButtons.OK, St(39), MessageBoxIcon.Information, 0)
                Else
290:                MsgBox_(mellanoFontMSG, St(203) & vbLf & vbLf & sFi, MsgBoxO, MessageBoxButtons.OK, St(39), MessageBoxIcon.Information, 0)
                End If

300:            SortNodes(TreeView1.Nodes, True, True, 2, ToolStripProgressBar1, True)
310:            NeueFina = sFi
320:            FindnSelectNode(TreeView1, GetFileName(NeueFina, True, "\", False, 0), True, CompareMethod.Text, 0, False)
330:            If Not IsNothing(TreeView1.SelectedNode) Then
340:                TreeView1.SelectedNode = TreeView1.SelectedNode.Nodes(0)
                End If
350:            If myKey = "CTRL" Then
                    ' Restoring the key here limits the Ctrl-entered key to this single load.
                    aesKey = oldKey
                End If
            End If
360:        chgPicSize(Me)
        End If
370:    redrawControls()
        ' Reached on every normal path, including a cancelled dialog, so the pointer set to
        ' hourglass after the dialog is always reset.
        ScreenMousePointer(Me, MousePointer.normal)
        Exit Sub
' Any runtime error in OpenFile is handled here, for example Nodes(0) on a selected node that has
' no children. The form is re-initialised and repainted and aesKey is restored.
ErrorHandler:
        WriteLog("Form1.OpenFile: " & Err.Description, logmode, Err.Number, Erl, True)
        MsgBox_(mellanoFontMSG, St(40), MsgBoxO, MessageBoxButtons.OK, St(39), MessageBoxIcon.Exclamation, 0)
        initAmslerBezier(Me, -1, -1, 0, True)
        Refresh()
        aesKey = oldKey
    End Sub

    ''' <summary>
    ''' Writes two JPEG snapshots of Picb1Bitmap, one per eye. The extension is stripped from Fina
    ''' and a suffix from St(46) or St(47) plus jpgExt is added. For example, "C:\d\a.akf" becomes
    ''' "C:\d\a" followed by the suffix. Afterwards the RA choice and the CheckBox2 state are put
    ''' back. Returns False only when an exception was logged.
    ''' </summary>
    Private Function saveAKFjpg(Fina As String, Optional Auge As Integer = 0) As Boolean
        Try
            Dim myJPGCodec As ImageCodecInfo
            ' The view state is captured before any toggling so that it can be restored once both
            ' images are written.
            Dim currRA, currDP, currSchlierenGrid As Boolean
            Dim myEncoder As System.Drawing.Imaging.Encoder
            Dim myEncoderParameter As EncoderParameter
            Dim myEncoderParameters As EncoderParameters

10:         currRA = RA.Checked
20:         currDP = CheckBox2.Checked
30:         currSchlierenGrid = CheckBox1.Checked

40:         myJPGCodec = GetEncoder(ImageFormat.Jpeg)
50:         myEncoder = System.Drawing.Imaging.Encoder.Quality
60:         myEncoderParameters = New EncoderParameters(1)
70:         myEncoderParameter = New EncoderParameter(myEncoder, CLng(75))
80:         myEncoderParameters.Param(0) = myEncoderParameter
90:         Fina = Replace(Fina, GetExt(Fina, True), "")

100:        currRA = RA.Checked
            ' zuerst LA
110:        If LA.Checked Then
120:            RA.Checked = True
130:            Pause2(500)
            End If
140:        SaveImage(Fina & St(46) & jpgExt, Picb1Bitmap, myJPGCodec, myEncoderParameter)

150:        LA.Checked = True
160:        CheckBox2.Checked = currDP

170:        Pause2(500)
180:        SaveImage(Fina & St(47) & jpgExt, Picb1Bitmap, myJPGCodec, myEncoderParameter)

            'wieder zurück
190:        If currRA Then
200:            RA.Checked = True
            End If
210:        CheckBox2.Checked = currDP

            ' The result of each SaveImage call is not checked, so True means that no exception
            ' occurred, not that both files exist.
            Return True
        Catch exep As Exception
            WriteLog("error in Amsler.saveAKFjpg: " & exep.StackTrace & vbCrLf & exep.Message, logmode, Err.Number, Erl, True)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes any existing file with Kill_ and then redraws the image unscaled at the origin onto
    ''' a new bitmap of the same size. The copy is saved as JPEG, with backslashes in filename
    ''' turned into the platform's directory separator. When image is Nothing, nothing is written
    ''' and True is still returned.
    ''' </summary>
    Private Function SaveImage(ByVal filename As String, ByVal image As Image, ByVal Encoder As ImageCodecInfo, ByVal EncParam As EncoderParameter) As Boolean
        On Error GoTo ErrorHandler
        WriteLog("Do Form1_SaveImage", 1100, 0, 0, True)
        ' Drawing into a separate bitmap means the file is written from a copy, not from the
        ' caller's image object.
        If Not IsNothing(image) Then
10:         Kill_(filename, 3, True)
20:         Dim jpgName As String = Path.Combine(My.Application.Info.DirectoryPath, filename & ".jpg")
            Dim NewBitmap As Bitmap, NewGraphics As Graphics

            '* in die neue Bitmap 
30:         NewBitmap = New Bitmap(image.Width, image.Height)
            '* ... Graphic rüberziehen
40:         NewGraphics = Graphics.FromImage(NewBitmap)
50:         NewGraphics.DrawImageUnscaled(image, Point.Empty)
60:         NewGraphics.Dispose()

70:         NewBitmap.Save(filename.Replace("\"c, Path.DirectorySeparatorChar), ImageFormat.Jpeg)
80:         NewBitmap.Dispose()
        End If
        Return True
' Any failure while deleting, drawing or saving is logged and reported as False.
ErrorHandler:
        WriteLog("Form1.SaveImage: " & Err.Description, logmode, Err.Number, Erl, True)
        Return False
        Resume Next
    End Function

    ''' <summary>
    ''' Scans the installed codecs for one whose FormatID equals format.Guid, for example
    ''' ImageFormat.Jpeg. Returns Nothing if no codec matches.
    ''' </summary>
    Private Function GetEncoder(ByVal format As ImageFormat) As ImageCodecInfo
        On Error GoTo ErrorHandler
10:     Dim codecs As ImageCodecInfo() = ImageCodecInfo.GetImageDecoders()

20:     Dim codec As ImageCodecInfo
30:     For Each codec In codecs
40:         If codec.FormatID = format.Guid Then
50:             Return codec
            End If
60:     Next codec
        Return Nothing
ErrorHandler:
        WriteLog("Form1.GetEncoder: " & Err.Description, logmode, Err.Number, Erl, True)
        ' Resume Next continues the scan at the statement after the one that failed, rather than
        ' abandoning the lookup.
        Resume Next
    End Function

    ''' <summary>
    ''' With Ctrl alone held, the parameter dialog opens. Shift, or selectPages with no modifier,
    ''' opens a print preview, and otherwise the page prints directly to SelPrinter. Ctrl together
    ''' with a pressed P key clears Modi, so the Ctrl+P shortcut prints instead of opening the
    ''' dialog.
    ''' </summary>
    Private Sub printScreen(Optional ByVal selectPages As Boolean = False)
        ' For A4, PaperSize reports 827 by 1169 hundredths of an inch, and these numbers are used
        ' directly as the preview's client size in pixels.
        On Error GoTo ErrorHandler
        WriteLog("Do Form1_PrintScreen", 1100, 0, 0, True)

10:     Dim Modi$ = ""
20:     Dim PrinterSet As PrinterMarginsS = New PrinterMarginsS(20, 30, 10, 20)
30:     Dim oldShowIndex As Boolean, isChecked As Boolean = False

        ' Strg P für dopp. aktion abgeblockt
40:     Modi = WinKey(True)
50:     If Modi.Length = 0 And selectPages Then Modi = "SHIFT"

60:     oldShowIndex = ShowIndex
70:     ShowIndex = True
80:     If CBool(GetAsyncKeyState_(Keys.P)) And Modi = "CTRL" Then Modi = ""
90:     printActive = True
100:    If AvailFunct(0) Then
110:        If Modi = "CTRL" Then
120:            frmParameter.ShowDialog(Me)
            Else
130:            ScreenMousePointer(Me, MousePointer.hourglass)
140:            SetDefaultPrinter(SelPrinter, "", "")
150:            Printer_AktPage = 0
160:            If Modi = "SHIFT" Then
170:                Check2SaveFile(GetProfSaveFileName(Me, False, cmbPatient.Text, Nothing), True, True, cmbPatient.Text)  'wird als "Abstimm"-Speichern kennzeichnet
180:                With PrintPreviewDialog1
190:                    .WindowState = FormWindowState.Normal
200:                    .StartPosition = FormStartPosition.CenterScreen

210:                    PrintDocument1.DefaultPageSettings.PaperSize = PrintDocument1.PrinterSettings.PaperSizes(SelPrinterPageSizesExist("A4", False))
230:                    Dim pageHeight = PrintDocument1.DefaultPageSettings.PaperSize.Height
240:                    Dim pageWidth = PrintDocument1.DefaultPageSettings.PaperSize.Width
250:                    .ClientSize = New Size(pageWidth, pageHeight)
260:                    .Document = PrintDocument1  ' Ersatz für "PrintCapture.PrintDocument1.Print()"

270:                    With CType(.Controls.Item(1), ToolStrip)
280:                        .Items.Item(0).Enabled = True
290:                        .Items.Item(1).Enabled = True
300:                        .Items.Item(4).Enabled = False
310:                        .Items.Item(5).Enabled = False
320:                        .Items.Item(6).Enabled = False
330:                        .Items.Item(7).Enabled = False
                        End With

340:                    .WindowState = FormWindowState.Maximized

350:                    .Document.DocumentName = Erlaubt(Me.Text, " abcdefghijklmnopqrstuvwxyzABCDEFHGIJKLMNOPQRSTUVWXYZ1234567890,;.-_+)(äöüÄÖÜ\&[]~", "", False)
360:                    ScreenMousePointer(Me, MousePointer.normal)
370:                    .ShowDialog()

                    End With
                Else
500:                If SelPrinterExist(SelPrinter) Then
510:                    Check2SaveFile(GetProfSaveFileName(Me, False, cmbPatient.Text, Nothing), True, True, cmbPatient.Text)  'wird als "Abstimm"-Speichern kennzeichnet
520:                    With PrintDocument1
530:                        If Len(SelPrinter) > 0 Then .PrinterSettings.PrinterName = SelPrinter
540:                        CheckBox1.Checked = False
550:                        .DocumentName = Erlaubt(Me.Text, " abcdefghijklmnopqrstuvwxyzABCDEFHGIJKLMNOPQRSTUVWXYZ1234567890,;.-_+)(äöüÄÖÜ\&[]~", "", False) & "_" & Format(DateTime.Today, "yyyyMMdd")
560:                        Pause2(1000)
570:                        .Print()
                        End With
                    Else
580:                    MsgBox_(mellanoFontMSG, """" & SelPrinter & """" & vbLf & St(330), Me, MessageBoxButtons.OK, " ", MessageBoxIcon.Information, 0)
                    End If
                End If
            End If
        End If
600:    printActive = False
610:    ShowIndex = oldShowIndex
        Exit Sub
ErrorHandler:
        WriteLog("Form1.printScreen: " & Err.Description, logmode, Err.Number, Erl, True)
        ' Resume Next lets execution reach the lines that reset printActive and ShowIndex even
        ' after an error.
        Resume Next
    End Sub

    ''' <summary>
    ''' One handler serves four save commands. In context-help mode a click does nothing.
    ''' </summary>
    Private Sub cmdSave_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdSave.Click, SpeichernToolStripMenuItem.Click, SaveAsToolStripMenuItem.Click, FeldSpeichernToolStripMenuItem.Click
        If kontextHilfe Then Exit Sub

        ' The load/save/scotoma-drawing flags are cleared before saving, so an interrupted mode
        ' cannot affect the save.
        saveActive = False
        loadActive = False
        bDrawScotom = False
        Check2SaveFile("", True, True, "")
    End Sub

    Private Sub cmdOpen_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOpen.Click, AnzeigenToolStripMenuItem.Click

        If kontextHilfe Then Exit Sub

        ' False lets a selected .akf node in the TreeView be opened directly, without the dialog.
        OpenFile(False)
        redrawControls()
    End Sub

    ' JEDER Eintrag im Treeview wird durch Tag definiert: Tag.ToString = xml-Datei.akf 

    Private Sub CheckBox1_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CheckBox1.CheckedChanged
        If kontextHilfe Then Exit Sub

        ' When checked, both grid options are forced on and locked. When unchecked, whether
        ' controls may change depends on ZoomFaktorAmsler being exactly 1. In both cases the
        ' measurement timer is then started or stopped to match the new state.
        Try
10:         cbHori_CheckedChanged(sender, e)
20:         If CheckBox1.Checked = True Then
30:             cbHori.Checked = True
40:             cbVert.Checked = True
50:             cbHori.Enabled = False
60:             cbVert.Enabled = False
                ' Processes pending window messages so the forced checkbox changes can be handled
                ' before the label and timer are updated.
                Application.DoEvents()
70:             CheckBox1.Text = St(43)
            Else
80:             If ZoomFaktorAmsler <> 1 Then
90:                 SetChangeControls(Me, False)
                Else
100:                SetChangeControls(Me, True)
                End If
110:            CheckBox1.Text = St(44)
            End If

120:        StartStopGemessenTimer(Me, gemessenTimer, True, CheckBox1.Checked, RA.Checked)
130:        Refresh()                 ' zeichnet Forms- hier aktueller Form- Client-Bereich neu 
        Catch exep As Exception
            ' Errors are only logged. Control states changed before the failure are not rolled
            ' back.
            WriteLog("Form1.cbHori_CheckedChanged: " & Err.Description, logmode, Err.Number, Erl, True)
        End Try
    End Sub

End Class
