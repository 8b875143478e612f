' Handles the main form's tools-menu commands: a support report with system details, a patient's
' master-data and history dialogs, Amsler results for both eyes, mouse calibration, JPEG export of
' the grid bitmap, aligning file timestamps with dates shown in the tree, serial entry and the
' patient-name list. Most handlers read their target from TreeView1. There, a top-level node's Tag
' holds the patient number, and a child node's Tag holds a path relative to MyDocFolder while its
' Text holds a date. Results appear in frmNotepad, whose NotepadUse value is set before each
' display. Shared form state, such as the Amsler arrays, CalibrationMode, Timer5min and the ini
' files, ties these handlers to the rest of the form.
Imports System.IO
Imports System.Math
Imports System.Text
Imports System.Drawing.Drawing2D
Imports System.Drawing
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.Threading
Imports System.Security.Permissions
Imports System.Security.AccessControl
Imports System.Environment
Imports System.Xml.Serialization
Imports System.Web
Imports System.CodeDom
Imports System.CodeDom.Compiler
Imports System.Security.Cryptography
Imports System.Security
Imports Microsoft.VisualBasic.CompilerServices
Imports Microsoft.VisualBasic

Partial Public Class Form1
	Inherits System.Windows.Forms.Form


	''' <summary>
	''' Builds a block of runtime, OS, machine and assembly-version details. When the local ini flag
	''' MyMailHostChecked is set, a notepad dialog collects the user's own text, which is placed in
	''' front of the details and mailed through the configured host with the log file attached.
	''' Otherwise the details go into a pre-filled message through CreateEmail.
	''' </summary>
	Private Sub FehlermeldungToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles FehlermeldungToolStripMenuItem.Click
		Dim s() As String
		Dim Ret As String
		Dim s1 As String = ""
		s1 = "Version: " & Environment.Version.ToString & " / " & lWinOs & vbNewLine
		s1 = s1 & "OS-Version: " & Environment.OSVersion.ToString & vbNewLine
		s1 = s1 & "OS-Version (long): " & lWinOs.ToString & vbNewLine
		s1 = s1 & "64Bit: " & Environment.Is64BitOperatingSystem.ToString & vbNewLine
		s1 = s1 & "64Bit-Process: " & Environment.Is64BitProcess.ToString & vbNewLine
		s1 = s1 & "Machine-Name: " & Environment.MachineName.ToString & vbNewLine
		s1 = s1 & ".NET-Framework-Version: " & Environment.Version.ToString & vbNewLine
		s1 = s1 & "UserDomainName: " & Environment.UserDomainName.ToString & vbNewLine
		s1 = s1 & MyStdTitle & " / " & MyShortTitle & DelimDP & clsUpdate.GetAssemblyVersion
		' s is the attachment list and holds exactly one entry, the log file path.
		ReDim s(0)
		Ret = ""
		s(0) = LogFileName
		If ReadFromIniFile(localinifile, "System", "MyMailHostChecked", "false", IniRetVal.Logisch, "", 0) Then
			Dim nForm As New frmNotepad
			nForm.NotepadUse = 99
			nForm.NotepadText = St(177)
			nForm.NotepadbtnOKtxt = St(194)
			nForm.ShowDialog()
			' Length acts as the condition here, so any text read back from frmNotepad counts as
			' True and empty text sends nothing.
			If frmNotepad.NotepadText.Length Then
				s1 = frmNotepad.NotepadText & vbNewLine & vbNewLine & s1
				' The stored address has "_at_" replaced by "@" before it is passed to
				' SendMailext.
				Ret = clsNetwork.SendMailext(Replace(MyMailAddress, "_at_", "@"), "ticket@support.example", "postmaster@support.example", "", "Ticket", s1, s, MyMailHost, MyMailPort, MyMailUser, MyMailPwd, MyMailSSL, 30000)
				' A non-empty Ret is shown in a warning box together with its text.
				If Ret.Length Then
					MsgBox_(mellanoFontMSG, St(39) & vbNewLine & Ret, MsgBoxO, MessageBoxButtons.YesNo, St(39), MessageBoxIcon.Exclamation)
				End If
			End If
		Else
			CreateEmail("ticket@support.example", "Fehlermeldung", "Sehr geehrtes mellano Team," & vbNewLine & vbNewLine & "bitte kontaktieren Sie mich zu folgendem Thema bzgl. des LANLETRA-Professional:" & vbNewLine & "Telefon: " & vbNewLine & "Anhängend Informationen zum Programm: " & vbNewLine & vbNewLine & s1)
		End If
	End Sub

	''' <summary>
	''' Opens the master-data dialog for the patient behind the selected top-level node. If
	''' GetMasterData yields a KdNr of zero, first and last name are split from the node text
	''' instead. The names reach the dialog through shared StammPat fields set before ShowDialog.
	''' After the dialog closes, a set SomeDatahasChanged flag makes the tree rebuild and the same
	''' patient get selected again by node text.
	''' </summary>
	Private Sub PatAkteToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles PatAkteToolStripMenuItem.Click
		Dim myPat As StammPatDataStrk = initStammPatData()
		Dim PatNo As String
		PatNo = findSelectedPatNo()
		If PatNo.Length > 0 Then
			myPat = GetMasterData(PatNo, "", "")
			If Val_(myPat.KdNr) = 0 Then
				myPat = splitName(TreeView1.SelectedNode.Text, True)
			End If
			StammPat.tVName = myPat.Vorname
			StammPat.tNName = myPat.NachName
			StammPat.DatahasChanged = False
			Dim SPatf As New StammPat
			SPatf.ShowDialog(Me)
			If StammPat.SomeDatahasChanged Then
				Dim NoPat As New TreeNode
				' Captured before UpdateTreeView so its text can still be used to find the patient
				' after the rebuild.
				NoPat = TreeView1.SelectedNode
				UpdateTreeView(True, True, True)
				' Cleared so that a later dialog session does not trigger another rebuild from a
				' stale flag.
				StammPat.SomeDatahasChanged = False
				If Not NoPat Is Nothing Then
					FindnSelectNode(TreeView1, NoPat.Text)
				End If
			End If
			SPatf = Nothing
		End If
	End Sub

	''' <summary>
	''' Opens the patient's history in encrypted notepad mode 5. The file is HistoryFolder &amp;
	''' KdNr &amp; ".rtf", so KdNr 1234 gives HistoryFolder &amp; "1234.rtf".
	''' </summary>
	Private Sub PatHistoryToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles PatHistoryToolStripMenuItem.Click
		Dim PatNo As String = findSelectedPatNo()
		Dim myPat As StammPatDataStrk = GetMasterData(PatNo, "", "")

		Dim nForm As New frmNotepad
		nForm.NotepadUse = 5
		nForm.npFileName = HistoryFolder & myPat.KdNr & ".rtf"
		nForm.npEncrypting = True
		nForm.NotepadTitleText = St(208) & DelimDP & getName(myPat.NachName, myPat.Vorname)
		nForm.ShowDialog()
		nForm = Nothing
	End Sub
	''' <summary>
	''' Returns the Tag only for a selected top-level node. For a child node or no selection it
	''' returns "", and callers test the result by its length.
	''' </summary>
	Private Function findSelectedPatNo() As String
		If Not IsNothing(TreeView1.SelectedNode) Then
			If TreeView1.SelectedNode.Level = 0 Then
				Return cvtNothingStr(TreeView1.SelectedNode.Tag)
			End If
		End If
		Return ""
	End Function

	Private Sub DownloadManualToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles DownloadManualToolStripMenuItem.Click
		DownloadProfManual(Me)
	End Sub

	''' <summary>
	''' Builds one report with the right-eye results first and the left-eye results second. A
	''' level-1 node adds its header only if its document loads, while a level-2 node takes its
	''' header from the parent's text. If the current drawing HasChanged, the live arrays are first
	''' copied into the eye buffer chosen by RA or LA, so unsaved edits enter the calculation.
	''' CalcMethod picks the calculator: 0 picks the first, 1 the second, and any other value the
	''' third.
	''' </summary>
	Private Sub CalcCompleteToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles CalcCompleteToolStripMenuItem.Click
		Dim myTxt As String = ""
		Dim CalcStr As String
		Dim iz As Integer
		Dim theRet As String
		theRet = ""
		CalcStr = ""
		If Not IsNothing(TreeView1.SelectedNode) Then
			If TreeView1.SelectedNode.Level = 1 Then
				If loadFile(Me, MyDocFolder & TreeView1.SelectedNode.Tag) = True Then
					CalcStr = CalcStr & cmbPatient.Text & " / " & TreeView1.SelectedNode.Text & vbNewLine & vbNewLine
				End If
			End If
			If TreeView1.SelectedNode.Level = 2 Then
				CalcStr = CalcStr & cmbPatient.Text & " / " & TreeView1.SelectedNode.Parent.Text & vbNewLine & vbNewLine
			End If
		End If
		If HasChanged Then
			If RA.Checked Then
				' The element count is (UBound + 1) squared times 4, so an upper bound of 9 copies
				' 10 * 10 * 4 = 400 elements.
				Array.Copy(AmslerBezierFeldH, AmslerBezierFeldHrA, (UBound(AmslerBezierFeldH) + 1) * (UBound(AmslerBezierFeldH) + 1) * 4)
				Array.Copy(AmslerBezierFeldV, AmslerBezierFeldVrA, (UBound(AmslerBezierFeldV) + 1) * (UBound(AmslerBezierFeldV) + 1) * 4)
				Array.Copy(scotoma, scotomaRA, scotoma.Length)
				Array.Copy(scotoma_Meta, scotomaRA_Meta, scotoma_Meta.Length)
			End If
			If LA.Checked Then
				Array.Copy(AmslerBezierFeldH, AmslerBezierFeldHlA, (UBound(AmslerBezierFeldH) + 1) * (UBound(AmslerBezierFeldH) + 1) * 4)
				Array.Copy(AmslerBezierFeldV, AmslerBezierFeldVlA, (UBound(AmslerBezierFeldV) + 1) * (UBound(AmslerBezierFeldV) + 1) * 4)
				Array.Copy(scotoma, scotomaLA, scotoma.Length)
				Array.Copy(scotoma_Meta, scotomaLA_Meta, scotoma_Meta.Length)
			End If
		End If
		CalcStr = CalcStr & St(21) & vbNewLine
		' Pass iz = 0 reads the right-eye buffers and pass iz = 1 reads the left-eye buffers. iz
		' is also handed to the calculator.
		For iz = 0 To 1
			If iz = 0 Then
				Select Case CalcMethod
					Case 0
						CalcStr = CalcStr & CalculateAmsler_1(AmslerBezierFeldHrA, AmslerBezierFeldVrA, scotomaRA, scotomaRA_Meta, myTxt, cbHori.Checked, cbVert.Checked, CheckBox1.Checked, True, True, iz, theRet)
					Case 1
						CalcStr = CalcStr & CalculateAmsler_2(AmslerBezierFeldHrA, AmslerBezierFeldVrA, scotomaRA, scotomaRA_Meta, myTxt, cbHori.Checked, cbVert.Checked, CheckBox1.Checked, True, True, iz, theRet)
					Case Else
						' The third method gets False where the other two receive
						' CheckBox1.Checked.
						CalcStr = CalcStr & CalculateAmsler_3(AmslerBezierFeldHrA, AmslerBezierFeldVrA, scotomaRA, scotomaRA_Meta, myTxt, cbHori.Checked, cbVert.Checked, False, True, True, iz, theRet)
				End Select
				CalcStr = CalcStr & vbNewLine
			End If
			If iz = 1 Then
				CalcStr = CalcStr & vbNewLine & St(20) & vbNewLine
				Select Case CalcMethod
					Case 0
						CalcStr = CalcStr & CalculateAmsler_1(AmslerBezierFeldHlA, AmslerBezierFeldVlA, scotomaLA, scotomaLA_Meta, myTxt, cbHori.Checked, cbVert.Checked, CheckBox1.Checked, True, True, iz, theRet)
					Case 1
						CalcStr = CalcStr & CalculateAmsler_2(AmslerBezierFeldHlA, AmslerBezierFeldVlA, scotomaLA, scotomaLA_Meta, myTxt, cbHori.Checked, cbVert.Checked, CheckBox1.Checked, True, True, iz, theRet)
					Case Else
						CalcStr = CalcStr & CalculateAmsler_3(AmslerBezierFeldHlA, AmslerBezierFeldVlA, scotomaLA, scotomaLA_Meta, myTxt, cbHori.Checked, cbVert.Checked, False, True, True, iz, theRet)
				End Select
				CalcStr = CalcStr & vbNewLine
			End If
		Next iz
		Dim nForm As New frmNotepad
		nForm.NotepadUse = 10
		nForm.NotepadRTFinput = ""
		nForm.NotepadText = CalcStr
		If Not IsNothing(TreeView1.SelectedNode) Then
			frmNotepad.NotepadTitleText = TreeView1.SelectedNode.FullPath
		End If
		nForm.Show()
	End Sub

	''' <summary>
	''' Toggles calibration mode and does nothing while context help is active. Switching on checks
	''' both grid-line boxes, zeroes the offsets and moves the pointer to the grid centre. Switching
	''' off reinitialises the Amsler data twice, the second time with option 2, redraws, and then
	''' stores MouseCalibX and MouseCalibY as "x,y" in an ini file. CalibrationMode mirrors the menu
	''' check at the end in both branches.
	''' </summary>
	Private Sub CalibrationToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles CalibrationToolStripMenuItem.Click
		Dim a1 As Integer
		Dim a2 As Integer
		Dim ret As MsgBoxResult
		If kontextHilfe = True Then
			Exit Sub
		End If
		' Screen position of PicB1's centre. With Left 10, Width 400 and Me.Left 100, a1 = 10 +
		' 200 + 100 = 310. Only the vertical value adds FormTitlebarHeight.
		a1 = PicB1.Left + PicB1.Width / 2 + Me.Left
		a2 = PicB1.Top + PicB1.Height / 2 + Me.Top + FormTitlebarHeight
		If CalibrationToolStripMenuItem.Checked Then
			CalibrationToolStripMenuItem.Checked = False
			initAmslerBezier(Me)
			initAmslerBezier(Me, , , 2)
			' Cleared before DrawAmsler so that the redraw runs outside calibration mode.
			CalibrationMode = False
			DrawAmsler(Me, PicB1, cbHori.Checked, cbVert.Checked, CheckBox1.Checked, TreeView1)
			' When a separate local ini file is used, Yes stores the value in the shared iniFile and
			' removes the local entry, No stores it only locally, and Cancel saves nothing. With a
			' single ini file the value is always written.
			If localinifile <> iniFile Then
				ret = MsgBox_(mellanoFontMSG, St(16) & vbLf & "x: " & MouseCalibX & " / y: " & MouseCalibY & vbLf & St(17), MsgBoxO, MessageBoxButtons.YesNoCancel, " ", MessageBoxIcon.Question)
				If ret = MsgBoxResult.Yes Then
					WriteToIniFile(iniFile, "System", "MouseCalibration", CStr(MouseCalibX) & "," & CStr(MouseCalibY))
					WriteToIniFile(localinifile, "System", "MouseCalibration", "", , True)
				ElseIf ret = MsgBoxResult.No Then
					WriteToIniFile(localinifile, "System", "MouseCalibration", CStr(MouseCalibX) & "," & CStr(MouseCalibY))
				End If
			Else
				' With a single ini file the OK box only reports the values, and its result is not
				' used.
				ret = MsgBox_(mellanoFontMSG, St(16) & vbLf & "x: " & MouseCalibX & " / y: " & MouseCalibY, MsgBoxO, MessageBoxButtons.OK, " ", MessageBoxIcon.Question)
				WriteToIniFile(localinifile, "System", "MouseCalibration", CStr(MouseCalibX) & "," & CStr(MouseCalibY))
			End If
		Else
			CalibrationToolStripMenuItem.Checked = True
			cbHori.Checked = True
			cbVert.Checked = True
			' The offsets are reset before the pointer is placed at the grid centre.
			MouseCalibX = 0
			MouseCalibY = 0
			SetMousePosition(a1, a2)
		End If
		CalibrationMode = CalibrationToolStripMenuItem.Checked
	End Sub

	''' <summary>
	''' Saves Picb1Bitmap as a JPEG with quality 75 to a file chosen in a save dialog, and then
	''' reports success or failure.
	''' </summary>
	Private Sub ToolStripMenuItem21_Click(sender As System.Object, e As System.EventArgs) Handles ToolStripMenuItem21.Click
		Dim sd As New SaveFileDialog
		Dim ScaleF As Integer
		Dim ScaledW As Long
		Dim ScaledH As Long
		Dim jgcQuality As Integer
		Dim fName As String
		Dim fName1 As String
		ScaleF = 6
		ScaledW = PicB1.Width * (ScaleF * 0.8)
		ScaledH = PicB1.Height * (ScaleF * 0.8)
		jgcQuality = 100 * ScaleF
		sd.InitialDirectory = MyDocFolder
		sd.Filter = St(145) & " (*.JPG)|**.jpg|all files (*.*)|*.*"
		sd.RestoreDirectory = True
		' The suggested name is the trimmed part of the form caption after the first MinusDelim,
		' with spaces removed, passed through Erlaubt with the listed characters.
		sd.FileName = Erlaubt(Replace(Trim(Mid_(Me.Text, InStr(Me.Text, MinusDelim) + MinusDelim.Length)), " ", ""), " abcdefghijklmnopqrstuvwxyzABCDEFHGIJKLMNOPQRSTUVWXYZ1234567890.-_+)(äöüÄÖÜ[]~")
		If sd.ShowDialog = DialogResult.OK Then
			fName1 = sd.FileName
			' This list also keeps the backslash, the slash and the colon, so folder separators and a drive in the
			' chosen path survive the filter.
			fName = Erlaubt(fName1, " abcdefghijklmnopqrstuvwxyzABCDEFHGIJKLMNOPQRSTUVWXYZ1234567890,;.-_+)(äöüÄÖÜ\/:&[]~")
			Dim myEncoderInfo As System.Drawing.Imaging.ImageCodecInfo
			Dim myEncoder As System.Drawing.Imaging.Encoder
			Dim myEncoderParameter As System.Drawing.Imaging.EncoderParameter
			Dim myEncoderParameters As System.Drawing.Imaging.EncoderParameters

			' Get an ImageCodecInfo object that represents the jpeg image encoder.
			myEncoderInfo = GetEncoder(System.Drawing.Imaging.ImageFormat.Jpeg)

			' Create an Encoder object based on the GUID
			'  for the Quality parameter category.
			myEncoder = System.Drawing.Imaging.Encoder.Quality

			' Create an EncoderParameters object.
			'  An EncoderParameters object has an array of EncoderParameter
			'  objects. In this case, there is only one
			'  EncoderParameter object in the array.
			myEncoderParameters = New System.Drawing.Imaging.EncoderParameters(1)

			' Save the bitmap as a JPEG file with quality level 75.
			myEncoderParameter = New System.Drawing.Imaging.EncoderParameter(myEncoder, 75L)
			myEncoderParameters.Param(0) = myEncoderParameter
			' The Boolean from SaveImage decides between the confirmation box and the error box.
			If SaveImage(fName, Picb1Bitmap, myEncoderInfo, myEncoderParameter) Then
				MsgBox_(mellanoFontMSG, St(287) & vbLf & St(369), Me, MessageBoxButtons.OK, " ", MessageBoxIcon.None)
			Else
				MsgBox_(mellanoFontMSG, St(287) & vbLf & St(39), Me, MessageBoxButtons.OK, St(39), MessageBoxIcon.Error)
			End If
		End If
	End Sub

	''' <summary>
	''' After confirmation, walks every top-level node and its children and aligns each existing
	''' file's creation, write and access times with the date in the child's text. A time is reset
	''' only when DateDiff in hours is above zero, meaning it lies at least one full hour after the
	''' node date. For a node date of 10:00, a write time of 12:30 gives 2 and is set to 10:00,
	''' while 10:40 gives 0 and an earlier time gives a negative value, so both stay. Any runtime
	''' error, such as node text that CDate cannot parse, is logged, and execution resumes at the
	''' next statement.
	''' </summary>
	Private Sub SetDateToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles SetDateToolStripMenuItem.Click
		On Error GoTo ErrorHandler
		If kontextHilfe = True Then Exit Sub
		Dim myStatus As String
		Dim i As Integer
		Dim j As Integer
		Dim filename As String
		Dim fileDate As String
		Dim GotDate As Date
		Dim TreeNodedate As Date
		Dim LastWriteTime As Date
		Dim LastAccessTime As Date

		myStatus = ToolStripStatusLabel1.Text
		If MsgBox_(mellanoFontMSG, "Programm set file date to date stored in Treeview for all files (nodes)." & vbLf & "Do it ?", MsgBoxO, MessageBoxButtons.OKCancel, " ", MessageBoxIcon.Question) = MsgBoxResult.Ok Then
			i = 0
			j = 0
			filename = ""
			fileDate = ""
			GotDate = CDate(Nothing)
			ScreenMousePointer(Me, MousePointer.hourglass)
			ToolStripStatusLabel1.Text = "Set file date to date stored in treeview ..."
			ToolStripProgressBar1.Minimum = 0
			ToolStripProgressBar1.Maximum = TreeView1.Nodes.Count - 1
			For i = 0 To TreeView1.Nodes.Count - 1
				ToolStripProgressBar1.Value = i
				StatusStrip1.Refresh()
				' DoEvents keeps the form painting and responsive during the long scan.
				Application.DoEvents()
				For j = 0 To TreeView1.Nodes(i).Nodes.Count - 1
					filename = MyDocFolder & TreeView1.Nodes(i).Nodes(j).Tag.ToString
					fileDate = TreeView1.Nodes(i).Nodes(j).Text
					GotDate = CDate(fileDate)
					If FileEx(filename) Then
						LastWriteTime = IO.File.GetLastWriteTime(filename)
						TreeNodedate = IO.File.GetCreationTime(filename)
						LastAccessTime = IO.File.GetLastAccessTime(filename)
						If DateDiff(DateInterval.Hour, GotDate, TreeNodedate) > 0 Then
							System.IO.File.SetCreationTime(filename, GotDate)
						End If
						If DateDiff(DateInterval.Hour, GotDate, LastWriteTime) > 0 Then
							System.IO.File.SetLastWriteTime(filename, GotDate)
						End If
						If DateDiff(DateInterval.Hour, GotDate, LastAccessTime) > 0 Then
							System.IO.File.SetLastAccessTime(filename, GotDate)
						End If
					End If
				Next j
				If (i Mod CInt(TreeView1.Nodes(i).Nodes.Count / 10) = 0) Or (i > TreeView1.Nodes(i).Nodes.Count - 5) Then
					Pause2()
				End If
			Next i
		End If
' Both the normal end and the confirmation-cancel path arrive here, where the progress bar, status
' text and pointer are restored.
ProgrEnd:
		ToolStripProgressBar1.Value = 0
		ToolStripStatusLabel1.Text = myStatus
		ScreenMousePointer(Me, MousePointer.normal)
		Exit Sub
ErrorHandler:
		WriteLog("Amsler.SetDateToolStripMenuItem: " & Err.Description & vbNewLine & "  " & FiNa)
		Resume Next
	End Sub

	Private Sub UnhideExamToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles UnhideExamToolStripMenuItem.Click
		Dim myFile() As String
		Dim i As Integer
		Dim j As Integer
		Dim md5wert As String
		Dim iniValueStr As String
		If kontextHilfe = True Then Exit Sub
		myFile = GetSubFiles(MyDocFolder, "*.akf", inclsub)
		j = UBound(myFile)
		For i = 0 To j
			' Hide entries are keyed by the MD5 of the bare file name, not of the full path.
			md5wert = md5Str(GetFileName(myFile(i)))
			iniValueStr = ReadFromIniFile(Hideini, "Hide", md5wert)
			If iniValueStr.Length > 0 Then
			End If
		Next i
	End Sub

	''' <summary>
	''' Shows the serial dialog only when AvailFunct(0) is False, after presetting its shared fields
	''' with SerialHash, a count of 1 and the label St(1).
	''' </summary>
	Private Sub PutSerialToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles PutSerialToolStripMenuItem.Click
		Dim Serial_Label As String
		Serial_Label = St(1)
		Dim SerialF As New Serials
		If AvailFunct(0) = False Then
			Serials_Text = SerialHash
			SerialsNo = 1
			Serials_Label = Serial_Label
			SerialF.ShowDialog()
		End If
	End Sub

	''' <summary>
	''' The scan runs on the UI thread once the current message is done: it sets the status text and
	''' Timer5min, which Windows Forms on Mono only takes safely from the UI thread (it races otherwise).
	''' </summary>
	Public Sub GetAllPatientenNamen2Thread()
		' BeginInvoke returns at once and the returned array is discarded. The default arguments
		' pause Timer5min during the scan and leave the progress bar alone.
		BeginInvoke(Sub() GetAllPatientenNamen())
	End Sub
	''' <summary>
	''' Collects each distinct patient name from TView, writes the list encrypted to PatNamesFile
	''' and returns it. disableTimer pauses Timer5min for the call and turns it back on afterwards.
	''' The progress bar moves only when both flags are False. The scan and file write run only when
	''' UBound(TView) exceeds 1, that is, with at least three entries.
	''' </summary>
	Private Function GetAllPatientenNamen(Optional disableTimer As Boolean = True, Optional disablePBar As Boolean = False) As String()
		Dim AnzPat As Integer
		Dim j As Integer
		Dim ret As Integer
		Dim patName As String
		Dim s() As String
		Dim myStatus As String
		If disableTimer = True Then Timer5min.Enabled = False
		GetTViewData()
		' AnzPat first holds the upper bound for sizing s, and the loop below then reuses it as
		' its counter.
		AnzPat = UBound(TView)
		ReDim s(AnzPat)
		ret = 0
		j = 0
		patName = ""
		myStatus = ToolStripStatusLabel1.Text
		If AnzPat > 1 Then
			Try
				ToolStripStatusLabel1.Text = "Get all patient names ..."
				If disableTimer = False And disablePBar = False Then
					ToolStripProgressBar1.Minimum = 1
					ToolStripProgressBar1.Maximum = UBound(TView)
				End If
				For AnzPat = 0 To UBound(TView)
					If disableTimer = False And disablePBar = False Then
						If AnzPat < ToolStripProgressBar1.Maximum Then
							ToolStripProgressBar1.Value = AnzPat + 1
						End If
					End If
					patName = getName(TView(AnzPat).PatName, TView(AnzPat).PatVorname)
					' A linear search over s, so a name that appears again is skipped and j stays
					' put.
					ret = s.ToList.IndexOf(patName)    'schauen ob schon vorhanden
					If ret = -1 Then        'nicht vorhanden
						s(j) = patName
						j = j + 1
					End If
				Next
				If disableTimer = False And disablePBar = False Then
					ToolStripProgressBar1.Value = 1
				End If
				' Shrinks s to the j names stored, so five entries with two repeats leave j = 3
				' and s(0) to s(2).
				ReDim Preserve s(j - 1)
				' The names are joined by vbNewLine and written with aesKey converted to text by
				' clsCrypto.Byte2Txt.
				PutTextFileFromArray(PatNamesFile, s, , , , vbNewLine, clsCrypto.Byte2Txt(aesKey))
			Catch ex As Exception
				WriteLog("Form1.GetAllPatientenNamen: " & ex.StackTrace & vbNewLine & ex.Message)
				' On any failure the function returns Nothing and the names file is not written.
				s = Nothing
			Finally
			End Try
		End If
		ToolStripStatusLabel1.Text = myStatus
		clrTextArray(s)
		If disableTimer = True Then Timer5min.Enabled = True
		Return s
	End Function

	Private Sub EMailToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles EMailToolStripMenuItem.Click
		PatientCommunication(1)
	End Sub

End Class
