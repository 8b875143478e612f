' Helpers for one module that share its module-level state: an HTML help dialog, tab-separated
' clipboard export of a three-level tree view, window bounds kept as comma lists in the local ini
' file, a WMI pointing-device count, a background notepad thread, diopter optics, a recursive dump
' of form control values, the manual download, the scotoma timer switch, an e-mail auto-reply and
' a hash-chained report log. Most routines catch exceptions and pass them to WriteLog instead of
' rethrowing. writeReportRecord reads the last line already in the report file before building the
' next one, so records depend on the order of earlier calls. ScotomGemessenRA/LA and ChatActive
' persist between calls and decide what later calls do.
Imports System.Management

Partial Module ModLANLETRA
    ''' <summary>
    ''' Only the key "lblInfo1" produces text; any other key leaves h empty, so the dialog shows
    ''' just the header wrapper.
    ''' </summary>
    Public Sub showHelp(was As String)
        Dim h As String = ""
        Dim MyHelp As frmWebHelp
        Select Case was
            Case "lblInfo1"
                h = "======" & Sh(198) & "======" & vbLf & Sh(199) & vbLf
        End Select
        h = BasicFunc.cvtWiki2html(h)
        MyHelp = New frmWebHelp
        ' The HTML is assigned through frmWebHelp before ShowDialog, so it has to be in place
        ' before the modal dialog opens.
        frmWebHelp.WebHtmlCode = "<html><body><header>mellano</header>" & h & "</body></html>"
        MyHelp.ShowDialog()
    End Sub
    ''' <summary>
    ''' Copies the selected node as tab-separated text, depending on its level: category, node and
    ''' value for a leaf (level 2); all leaves of a node (level 1); or every node/leaf pair under a
    ''' category (level 0). dDelim marks columns while building and is turned into tabs at the end.
    ''' </summary>
    Public Sub GetValues2Clipboard(ByRef tv As TreeView)
        Dim CopyEvery As String
        Dim val As String
        Dim node As String
        Dim category As String
        Dim i As Integer
        Dim j As Integer
        Try
            CopyEvery = ""
            val = ""
            node = ""
            category = ""
            i = 0
            j = 0
            ' With no selected node, this access throws, the Catch logs it and the clipboard is
            ' left unchanged.
            If tv.SelectedNode.Level = 2 Then
                val = tv.SelectedNode.Text
                ' Removes the label prefixes (St entries followed by DelimDP or a space) and the
                ' current unit suffix, so only the bare value goes to the clipboard.
                val = Replace(val, St(26) & DelimDP & St(97) & DelimDP, "")
                val = Replace(val, St(210) & DelimDP, "")
                val = Replace(val, St(211) & DelimDP, "")
                val = Replace(val, St(212) & DelimDP, "")
                val = Replace(val, St(121) & " ", "")
                val = Replace(val, St(27) & " ", "")
                val = Replace(val, " " & curEinheit, "")
                val = Replace(val, St(413) & DelimDP, "")
                node = tv.SelectedNode.Parent.Text
                category = tv.SelectedNode.Parent.Parent.Text
                Clipboard.SetText(Replace(category & dDelim & node & dDelim & val, dDelim, vbTab))
            End If
            If tv.SelectedNode.Level = 1 Then
                val = ""
                For j = 0 To tv.SelectedNode.Nodes.Count - 1
                    val = val & tv.SelectedNode.Nodes(j).Text
                    ' The replacements run over the whole accumulated text on each pass, so
                    ' earlier lines are scanned again; the outcome is the same as a single pass at
                    ' the end.
                    val = Replace(val, St(26) & DelimDP & St(97) & DelimDP, "")
                    val = Replace(val, St(210) & DelimDP, "")
                    val = Replace(val, St(211) & DelimDP, "")
                    val = Replace(val, St(212) & DelimDP, "")
                    val = Replace(val, St(121) & " ", "")
                    val = Replace(val, St(27) & " ", "")
                    ' Each leaf line ends with CrLf plus two delimiters, so the next line starts
                    ' with two empty columns and its value lines up under the third column.
                    val = Replace(val, " " & curEinheit, "") & vbCrLf & dDelim & dDelim
                Next
                node = tv.SelectedNode.Text
                category = tv.SelectedNode.Parent.Text
                val = Replace(val, St(413) & DelimDP, "")
                ' Cuts the trailing CrLf and two delimiters left by the last leaf. Example: leaves
                ' x and y give "x" CrLf dd "y", and the clipboard gets "Cat\tNode\tx" CrLf
                ' "\t\ty".
                val = Left_(val, val.Length - vbCrLf.Length - dDelim.Length - dDelim.Length)
                Clipboard.SetText(Replace(category & dDelim & node & dDelim & val, dDelim, vbTab))
            End If
            If tv.SelectedNode.Level = 0 Then
                val = tv.SelectedNode.Text
                ' Each pair adds "dNode dLeaf CrLf" after the category text, so only the first row
                ' has the category. Example: category A, node B, leaves x and y give "A\tB\tx"
                ' CrLf "\tB\ty" CrLf.
                For i = 0 To tv.SelectedNode.Nodes.Count - 1
                    For j = 0 To tv.SelectedNode.Nodes(i).Nodes.Count - 1
                        val = val & dDelim & tv.SelectedNode.Nodes(i).Text
                        val = val & dDelim & tv.SelectedNode.Nodes(i).Nodes(j).Text
                        val = Replace(val, St(26) & DelimDP & St(97) & DelimDP, "")
                        val = Replace(val, St(210) & DelimDP, "")
                        val = Replace(val, St(211) & DelimDP, "")
                        val = Replace(val, St(212) & DelimDP, "")
                        val = Replace(val, St(121) & " ", "")
                        val = Replace(val, St(27) & " ", "")
                        val = Replace(val, " " & curEinheit, "") & vbCrLf
                    Next
                Next
                val = Replace(val, St(413) & DelimDP, "")
                ' CopyEvery starts empty, so this holds only this category; the second Replace on
                ' the next line finds no delimiters left.
                CopyEvery = CopyEvery & Replace(val, dDelim, vbTab)
                Clipboard.SetText(Replace(CopyEvery, dDelim, vbTab))
            End If
        Catch ex As Exception
            WriteLog("ModLANLETRA.GetValues2Clipboard: " & ex.StackTrace & vbCrLf & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Reads "top,left,width,height" from the local ini file into a Rectangle; note Y comes first.
    ''' Missing parts stay 0. A non-numeric part makes CInt throw; the error is logged and the
    ''' fields set so far are returned.
    ''' </summary>
    Public Function GetWinSizePos(ByVal Header As String, ByVal item As String, ByVal def As String) As Rectangle
        Dim wspos As New Rectangle(0, 0, 0, 0)
        Dim i As Integer = 0
        Dim ws As String
        Dim bounds() As String
        Try
            ws = ReadFromIniFile(localinifile, Header, item, def)
            bounds = Split(ws, ",")
            For i = 0 To UBound(bounds)
            Next
            ' Example: "50,120,800,600" gives Y=50, X=120, Width=800, Height=600.
            If UBound(bounds) >= 0 Then
                wspos.Y = CInt(bounds(0))
            End If
            If UBound(bounds) >= 1 Then
                wspos.X = CInt(bounds(1))
            End If
            If UBound(bounds) >= 2 Then
                wspos.Width = CInt(bounds(2))
            End If
            If UBound(bounds) >= 3 Then
                wspos.Height = CInt(bounds(3))
            End If
        Catch ex As Exception
            WriteLog("ModLANLETRA.GetWinSizePos: " & ex.StackTrace & vbCrLf & ex.Message)
        End Try
        Return wspos
    End Function

    ''' <summary>
    ''' Applies the stored "top,left,width,height" to the form. Returns True when everything was
    ''' applied and False when an exception was logged.
    ''' </summary>
    Public Function SetWinSizePos(ByVal frm As Form, ByVal Header As String, ByVal item As String, ByVal def As String, Optional ByVal reset As Boolean = False) As Boolean
        Dim i As Integer = 0
        Dim ws As String
        Dim bounds() As String
        Try
            ws = ReadFromIniFile(localinifile, Header, item, def)
            bounds = Split(ws, ",")
            ' Only width and height are held to at least 100; the position comes back as it was left.
            For i = 2 To UBound(bounds)
                ' The integer 100 is converted back to text because the array holds strings;
                ' values are read again through Val_ below.
                If Val_(bounds(i)) < 100 Then
                    bounds(i) = 100
                End If
            Next
            ' The size is set first, so a window left at 0,0 (maximised) is centred at its stored size.
            If UBound(bounds) >= 2 Then
                frm.Width = MussGTInt(CLng(Val_(bounds(2))), 200, False)
            End If
            If UBound(bounds) >= 3 Then
                frm.Height = MussGTInt(CLng(Val_(bounds(3))), 200, False)
            End If
            ' VB's Or and And evaluate both sides, so bounds(1) is read even when reset is True;
            ' fewer than two parts throw here and the call returns False.
            If reset = True Or (Val_(bounds(0)) = 0 And Val_(bounds(1)) = 0) Then
                ' Example: a 1920x1080 primary screen and an 800x600 form give Top=240 and
                ' Left=560.
                frm.Top = CInt(Screen.PrimaryScreen.Bounds.Height / 2 - frm.Height / 2)
                frm.Left = CInt(Screen.PrimaryScreen.Bounds.Width / 2 - frm.Width / 2)
            Else
                If UBound(bounds) >= 0 Then
                    frm.Top = CInt(Val_(bounds(0)))
                End If
                If UBound(bounds) >= 1 Then
                    frm.Left = CInt(Val_(bounds(1)))
                End If
                ' A top edge within 20 pixels of, or past, ScreenSize(frm).Y is pulled back to 40
                ' above it. Example: with Y=1080, Top 1070 becomes 1040. Left is handled the same
                ' way against X.
                If frm.Top > ScreenSize(frm).Y - 20 Then
                    frm.Top = ScreenSize(frm).Y - 40
                End If
                If frm.Left > ScreenSize(frm).X - 20 Then
                    frm.Left = ScreenSize(frm).X - 40
                End If
            End If
            Pause2(100)
            SetWinSizePos = True
        Catch ex As Exception
            WriteLog("ModLANLETRA.SetWinSizePos: " & ex.StackTrace & vbCrLf & ex.Message)
            SetWinSizePos = False
        End Try
    End Function
    ''' <summary>
    ''' Counts Win32_PointingDevice instances into the ByRef argument. On a ManagementException a
    ''' message box appears and the function returns the default False, with the count left at
    ''' whatever was reached. Other exception types propagate to the caller.
    ''' </summary>
    Public Function HasPointingDevice(ByRef PointingDeviceCount As Integer) As Boolean
        Dim pointer As ManagementObject
        Try
            PointingDeviceCount = 0
            Dim searcher As ManagementObjectSearcher = New ManagementObjectSearcher("root\CIMV2", "SELECT * FROM Win32_PointingDevice")
            For Each pointer In searcher.Get()
                PointingDeviceCount += 1
            Next
            HasPointingDevice = PointingDeviceCount > 0
        Catch ex As ManagementException
            MessageBox.Show("An error occurred while querying for WMI data: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' While ChatActive is already True the call does nothing, so at most one chat notepad thread
    ''' is started until that flag is cleared.
    ''' </summary>
    Public Sub StartChat()
        Try
10:         If ChatActive = False Then
15:             ChatActive = True
                startNotepadThread(30)
            End If
        Catch ex As Exception
            ' Err.Erl reports the last numbered label passed (10 or 15), which tells the log how
            ' far the guard got.
            WriteLog("ModLANLETRA.StartChat: " & ex.StackTrace & vbCrLf & ex.Message, , ex.HResult, Err.Erl)
        End Try
    End Sub
    ''' <summary>
    ''' The settings are written to the instance before the thread starts, so startnotepad sees
    ''' them. The thread runs in a single-threaded apartment, as Windows Forms UI requires. The
    ''' caller returns at once; the thread is not joined.
    ''' </summary>
    Public Sub startNotepadThread(NotePadUse As Integer, Optional FiNa As String = "")
        Dim aa As New ClassStartNotepadThread
        aa.FiNa = FiNa
        aa.NotePadUse = NotePadUse
        Try
            Dim t As New Threading.Thread(AddressOf aa.startnotepad)
            t.SetApartmentState(Threading.ApartmentState.STA)
            t.Start()
        Catch ex As Exception
            WriteLog("StartNotepadThread: " & ex.StackTrace & vbCrLf & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Returns the focal length in millimetres, 1000/diop. Example: 2 dpt gives 500 mm and -4 dpt
    ''' gives -250 mm.
    ''' </summary>
    Public Function cnvDiop2mm(ByVal diop As Double) As Double
        If diop = 0 Then
            cnvDiop2mm = 99999999 ' ~Unendlich. 1/0 funtzt natürlich nicht!
        Else
            cnvDiop2mm = 1 / diop * 1000
        End If
    End Function
    Public Function calcRetinaDistance(ByVal dioptrien As Double, ByVal EyeLengthDpt As Double) As Double
        Dim eyeLenMm As Double
        Dim tanA As Double
        Dim pdminus As Double
        Dim smallcm4Zoll As Double
        'tatsächliche größe eines Feldes
        smallcm4Zoll = AFeldBreite / ppix * ZoomFaktorAmsler
        pdminus = smallcm4Zoll / tanXdeg
        tanA = pdminus * cm1Zoll
        ' The two powers are added before conversion. Example: 60 dpt plus 0 gives about 16.67 mm;
        ' a sum of exactly 0 gives the 99999999 value.
        eyeLenMm = cnvDiop2mm(EyeLengthDpt + dioptrien)
        ' Math.Tan expects radians, so AmslerDegree*tanXdeg must be an angle in radians. The focal
        ' length in millimetres times that tangent is scaled by 1000.
        calcRetinaDistance = eyeLenMm * Math.Tan(AmslerDegree * tanXdeg) * 1000

    End Function
    ''' <summary>
    ''' Alle Werte von Labels, MaskedTextBoxen, ListViews (Text und Checked) und PictureBoxen (Tag) rekursiv in einem Array.
    ''' </summary>
    ''' <param name="pControls">Das TabPage des Tabcontroels als Groupobject</param>
    Public Function GetControlsContent(ByVal pControls As Control) As String()
        '1. pControls abarbeiten:
        Dim ctl As Control
        Dim temp() As String
        ' The array starts with one slot per direct child. With no children, Dim SourceArray(-1)
        ' makes an empty array, and the Finally block leaves it empty.
        Dim arraycount As Integer = pControls.Controls.Count
        Dim SourceArray(arraycount - 1) As String
        Dim i As Integer = 0
        Dim j As Integer = 0

        Try
            For i = 0 To UBound(SourceArray)
                SourceArray(i) = ""
            Next
            i = 0
            ' A Label writes "text dataDelim" without advancing. The next MaskedTextBox appends
            ' its text and advances, which pairs the two only if the label comes just before its
            ' box in Controls. A PictureBox appends its Tag and advances. Other types leave the
            ' slot for the next control.
            For Each ctl In pControls.Controls
                If TypeOf ctl Is Label Then
                    SourceArray(i) = ctl.Text & dataDelim
                End If
                If TypeOf ctl Is MaskedTextBox Then
                    SourceArray(i) += ctl.Text : i += 1
                End If
                If TypeOf ctl Is ListView Then
                    For j = 0 To CType(ctl, ListView).Items.Count - 1
                        ' Each list item gets its own "text dataDelim true/false" slot, starting
                        ' at the current index.
                        SourceArray(i + j) = CType(ctl, ListView).Items(j).Text
                        If CType(ctl, ListView).Items(j).Checked = True Then
                            SourceArray(i + j) += dataDelim & "true"
                        Else
                            SourceArray(i + j) += dataDelim & "false"
                        End If
                        ' The list view holds one slot; each further item needs one more, or the
                        ' controls after it run past the end.
                        If j + 1 < CType(ctl, ListView).Items.Count Then
                            ReDim Preserve SourceArray(UBound(SourceArray) + 1)
                        End If
                    Next
                    ' Skips past the item slots. An empty ListView advances nothing.
                    i += CType(ctl, ListView).Items.Count
                End If
                If TypeOf ctl Is PictureBox Then
                    ' A PictureBox with no Tag throws here; the error is logged and the Finally
                    ' block still trims and returns what was collected.
                    SourceArray(i) += ctl.Tag.ToString : i += 1
                End If
                If ctl.HasChildren Then
                    'rekursiver Aufruf:
                    temp = GetControlsContent(ctl)
                    ' A container's own values are added after the current end of the array. Later
                    ' direct children still fill the slots reserved before it.
                    SourceArray = StrArrayAppend(SourceArray, temp)
                End If
            Next
        Catch ex As Exception
            WriteLog("modLANLETRA.GetControlsContent: " & ex.StackTrace & vbCrLf & ex.Message)
        Finally
            ' Runs even after an exception. Slots made by Dim start as "", so only a Nothing entry
            ' ends the scan. Example: with indices 0–4 and index 3 Nothing, the array is cut to
            ' indices 0–2.
            i = 0
            Do While i < UBound(SourceArray) AndAlso SourceArray(i) IsNot Nothing
                i += 1
            Loop
            If i < UBound(SourceArray) Then ReDim Preserve SourceArray(i - 1)
        End Try
        Return SourceArray
    End Function
    ''' <summary>
    ''' Online, it builds the manual's URL from setupLocation and the first three version parts,
    ''' then shows the download dialog with signature checking off and the file started after
    ''' download. Offline, it only warns when no copy exists in the Downloads folder. There is no
    ''' Try, so exceptions reach the caller.
    ''' </summary>
    Public Sub DownloadProfManual(ByVal frm As Form)
        Dim FiNa As String
        Dim v() As String
        Dim vers As String
        If clsNetwork.AvailInternetSync(True) Then
            Dim MyWebClient As New Net.WebClient()
            'hole setup_ protuktvers_, enfernung setup_location
            ScreenMousePointer(frm, MousePointer.hourglass)

            vers = clsUpdate.GetAssemblyVersion
            v = Split(vers, ".")
            vers = v(0) & "." & v(1) & "." & v(2)
            FiNa = setupLocation & "LANLETRA-Professional_" & vers & help_ext & ".pdf"
            frmDownloadFile.DownloadFileURL = FiNa
            frmDownloadFile.CheckSignatur = False
            frmDownloadFile.startProcessAfterDownload = True

            frmDownloadFile.TopMost = True
            frmDownloadFile.ShowDialog()
            frmDownloadFile = Nothing
        Else
            FiNa = GetSpecialFolder(CSIDLS.CSIDL_DOWNLOADS) & "LANLETRA-Professional" & help_ext & ".pdf"
            If Not FileEx(FiNa) Then MsgBox_(mellanoFontMSG, St(217), frm, MessageBoxButtons.OK, St(39), MessageBoxIcon.Warning)
        End If
        ' Resets the pointer on both paths; only the online path set the hourglass.
        ScreenMousePointer(frm, MousePointer.normal)

    End Sub
    ''' <summary>
    ''' Starting enables the timer only when the scotoma box is checked, notChangeable is False and
    ''' the chosen eye's state is still "-". An unchecked box disables it. Stopping asks St(352)
    ''' when the box is checked: No marks that eye "+" and Yes marks it "-". The timer is always
    ''' disabled when stopping.
    ''' </summary>
    Public Sub StartStopGemessenTimer(ByVal frm As Form, ByRef ti As Timer, ByVal sollStarten As Boolean, ByVal ScotomChecked As Boolean, ByVal RAAugeChecked As Boolean)
        Dim rs As MsgBoxResult
        If sollStarten = True Then
            If ScotomChecked Then
                If Not notChangeable Then
                    If RAAugeChecked Then
                        If ScotomGemessenRA = "-" Then
                            ti.Enabled = True
                        End If
                    Else
                        If ScotomGemessenLA = "-" Then
                            ti.Enabled = True
                        End If
                    End If
                End If
            Else
                ti.Enabled = False
            End If
        Else
            If ScotomChecked Then
                rs = MsgBox_(mellanoFontMSG, St(352), frm, MessageBoxButtons.YesNo, " ", MessageBoxIcon.Question)
                If rs = vbNo Then
                    If RAAugeChecked Then
                        ScotomGemessenRA = "+"
                    Else
                        ScotomGemessenLA = "+"
                    End If
                End If
                If rs = vbYes Then
                    If RAAugeChecked Then
                        ScotomGemessenRA = "-"
                    Else
                        ScotomGemessenLA = "-"
                    End If
                End If
            End If
            ti.Enabled = False
        End If
    End Sub
    ''' <summary>
    ''' Sends the reply template, taken from the file named by TemplateRepMailCom and filled with
    ''' the patient's data, when the patient has a valid address and the template has text. The
    ''' result is False when the mail host option is off, when sending returns an empty string, or
    ''' when an exception occurs. It stays True when no mail is attempted.
    ''' </summary>
    Public Function autoreply(ByVal PatientenName As StammPatDataStrk) As Boolean
        Dim ret As Boolean = True
        Dim Subj As String
        Dim emailTxt As String
        Dim [mE] As String
        Dim Attach() As String
        Try
            Subj = ""
            [mE] = ""
            ' The RTF template is reduced to plain text before anything else, so an unreadable or
            ' empty file skips sending.
            emailTxt = New RTF2HTML With {.rtf = GetTextFile(ReadFromIniFile(iniFile, "System", "TemplateRepMailCom", ""))}.plain
10:         If IsEmail(PatientenName.EMail) And emailTxt.Length > 0 Then
20:             emailTxt = replTemplateValues(emailTxt, PatientenName)
30:             If ReadFromIniFile(localinifile, "System", "MyMailHostChecked", "0", IniRetVal.Logisch) Then
                    ReDim Attach(0)
40:                 Attach(0) = ""
50:                 [mE] = clsNetwork.SendMailext(Replace(MyMailAddress, "_at_", "@"), PatientenName.EMail,
                                         "", "", St(351), emailTxt, Attach,
                                         MyMailHost, MyMailPort, MyMailUser, MyMailPwd, MyMailSSL)
                    If [mE].Length = 0 Then
60:                     ret = False
                    Else
70:                     ret = True
                    End If
                Else
80:                 ret = False
                End If
100:
            Else
200:
            End If
        Catch ex As Exception
            ' Err.Erl logs the last numbered label reached, showing how far the send got.
            WriteLog("ModLANLETRA.autoReply: " & ex.StackTrace & vbCrLf & ex.Message, , Err.Erl)
            ret = False
        End Try
        Return ret
    End Function
    ''' <summary>
    ''' FiNa.mellano, Datensatz, Zeitstempel und ersten 32 Bytes des SHA256-HAshes des letzten Datensatzes (Verkettung)
    ''' </summary>
    ''' <param name="FiNa">Dateiname</param>
    Public Function writeReportRecord(ByVal FiNa As String, ByVal Record As String, Optional ByVal EncryptKeyBlowfish As String = "", Optional encNo As Integer = 0) As Boolean
        ' Appends one line "counter:filetime:linkHash:payload". Here linkHash is the Base64
        ' SHA-256 of the previous last non-empty line, so changing any line breaks the link of the
        ' line after it. The payload is the hex form of the AES-256 ciphertext of Record.
        Dim res As Boolean = False
        Dim DSatz As String = ""
        ' ToFileTimeUtc gives the count of 100-nanosecond intervals since 1601 UTC, stored as
        ' decimal text.
        Dim timestr As String = Date.Now.ToFileTimeUtc
        Dim linkHash As String = ""
        Dim newHash As String = ""
        Dim zae As Integer = 0
        Dim ReportContent() As String
        Dim ByteRecord() As Byte
        Dim seed As Long
        If ProtocolEnabled Then
            Try
                'Verschlüsseln
                If encNo = 0 Then
                    ByteRecord = clsCrypto.EncryptAES(TextString2ByteArray(Record, CodePages._Default), TextString2ByteArray(EncryptKeyBlowfish, CodePages.UTF8), 256)
                    newHash = clsCrypto.txt2hex(ByteArray2TextString(ByteRecord, 1, CodePages._Default))
                ElseIf encNo = 8 Then
                    ByteRecord = clsCrypto.EncryptAES(TextString2ByteArray(Record, CodePages.UTF8), TextString2ByteArray(EncryptKeyBlowfish, CodePages.UTF8), 256)
                    newHash = clsCrypto.txt2hex(ByteArray2TextString(ByteRecord, 1, CodePages.UTF8))
                End If
                If FileEx(FiNa) Then
                    DSatz = GetTextFile(FiNa, 8)
                    Do While InStr(DSatz, vbLf & vbLf) > 0
                        DSatz = Replace(DSatz, vbLf & vbLf, "")
                    Loop
                    ReportContent = Split(DSatz, vbLf)
                    ' A file ending in LF splits into a last empty element, so the element before
                    ' it is used.
                    DSatz = cvtNothingStr(ReportContent(UBound(ReportContent)))
                    'Catchblock verhindert Absturz bei 0=0.
                    If DSatz.Length = 0 Then DSatz = cvtNothingStr(ReportContent(UBound(ReportContent) - 1))
                    linkHash = Byte2Base64(clsCrypto.CreateSHA256Hash(TextString2ByteArray(DSatz, CodePages.UTF8)))
                    ' Example: a previous line "000000041:..." gives 41, and the new line begins
                    ' "000000042".
                    zae = CInt(Val_(DSatz)) + 1
                    DSatz = Format(zae, "000000000") & ":" & timestr & ":" & linkHash & ":" & newHash & vbLf
                Else
                    ' For a new file, the first link hash comes from an "_origin0_" line built
                    ' from a tick-count seed. That origin line is only hashed here and is not
                    ' passed to PutTextFile.
                    seed = GetTickCount() + CLng(Val(clsCrypto.GenRandomInt(GetTickCount, GetTickCount * 5)))
                    DSatz = timestr
                    ReDim ReportContent(1)
                    linkHash = Byte2Base64(clsCrypto.CreateSHA256Hash(TextString2ByteArray(CStr(seed), CodePages.UTF8)))
                    ReportContent(0) = "_origin0_:" & timestr & ":" & linkHash & vbLf
                    linkHash = Byte2Base64(clsCrypto.CreateSHA256Hash(TextString2ByteArray(ReportContent(0), CodePages.UTF8)))
                    DSatz = "000000001:" & timestr & ":" & linkHash & ":" & newHash & vbLf
                End If
                If DSatz.Length > 0 Then
                    PutTextFile(FiNa, DSatz)
                End If
            Catch ex As Exception
                WriteLog("ModLANLETRA.writeReportRecord: " & ex.StackTrace & vbCrLf & ex.Message)
            End Try
        End If
        ' Returns True in every case, including when ProtocolEnabled is False or an error was
        ' logged.
        res = True
        Return res
    End Function

End Module
