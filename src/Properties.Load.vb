' Builds the Properties settings window: the constructor copies stored settings and shared globals
' into the controls on each tab, filling lists of printers, languages, serial ports, smoothing
' modes and calculation methods, then restores or centres the window. Closing the window can be
' blocked by a flag, checks that both mail hosts are marked as checked when a mail address exists,
' and otherwise writes the selected tab and window geometry back. Both handlers log any runtime
' error and resume at the next statement, so one failing step does not stop the rest.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing

Partial Public Class Properties
    Inherits System.Windows.Forms.Form

#Region "Declarations"
    ''' <summary>
    ''' Reset to False after the controls are filled, so values set while loading leave it False.
    ''' </summary>
    Private gesIndexChanged As Boolean = False
    Private Tab1hasChanged As Boolean = False
    Private Tab2hasChanged As Boolean = False
    Private Tab3hasChanged As Boolean = False
    Private Tab4hasChanged As Boolean = False
    Private Tab5hasChanged As Boolean = False
    Private Tab6hasChanged As Boolean = False
    Private CalcMethodOld As Integer = 0
    ''' <summary>
    ''' While True, FormClosing cancels every close request.
    ''' </summary>
    Private nochNichtFertig As Boolean = False
#End Region


#Region "Form"
    Private thickness As Integer = 2
    Public Shared form1_UpdateTreeviewFast As Boolean = False

    Sub New()

        ' Dieser Aufruf ist für Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        Dim sLang() As String, i As Integer, l As Integer = 0
        Dim helpL As String = "", LanguageCount As Integer = 0
        Dim check As Boolean

        ' SetLanguage and ReadIniValues run before the error handler is installed, so an error in
        ' them reaches the caller of New instead of the log.
        tbDispKey.Enabled = False
        Opacity = WinOpacity
        MinimizeBox = False
        MaximizeBox = False
        HelpButton = True

        WriteLog("Set Language...", 999, 0, 0, True)
        SetLanguage()
        WriteLog("ReadIniValues...", 999, 0, 0, True)

        Call ReadIniValues()

        ' From here on, each error is logged with its description and number, and execution
        ' resumes at the next statement; a bad stored value only leaves its own control unset.
        On Error GoTo L2

        tt1.AutomaticDelay = ttAutomaticDelay
        tt1.AutoPopDelay = ttAutoPopDelay

        clsNormFenster.NormFensterSub(Me)
        gesIndexChanged = False

        ' Adressbuch befüllen
        EMail1.Text = Replace(MyMailAddress, at, "@")

        cbDeepScan.Checked = inclsub
        cbEcoPrint.Checked = EcoPrint
        TextBox2.Text = MyDocFolder
        cbSelLine.Checked = SelLineBehave
        ThickNumUD.Value = SelLineThick
        ' The fraction is shown as a percentage, e.g. ClickSensitivity 0.35 gives 35 and the label
        ' reads "35 %".
        TrackBar1.Value = CInt(ClickSensitivity * 100.0F)
        lblClickSensitivity.Text = St(126) & vbCrLf & TrackBar1.Value & " %"
        cbAutoLogin.Checked = ReadFromIniFile(localinifile, "System", "AutoLogin", "false", IniRetVal.Logisch, "", 0)
        cbAutoBackup.Checked = ReadFromIniFile(localinifile, "System", "AutoBackup", "false", IniRetVal.Logisch, "", 0)

        ' 3 Dim
        cb3DKeySyncVal = ReadFromIniFile(localinifile, "Grafik3D", "cb3DKeySyncVal", "1", IniRetVal.Logisch, "", 0)
        cb3DKeySync.Checked = cb3DKeySyncVal

        ' Randlinienabstand
        cbRandomLine.Checked = ReadFromIniFile(localinifile, "Studies", "cbRandomLine", "1", IniRetVal.Logisch, "", 0)
        randomLineType = cbRandomLine.Checked

        'STUDIEN
        'Toleranzbereich
        UDSpacingValueYellow.Minimum = 0
        ' Minimum and Maximum are set before Value because a NumericUpDown throws when Value lies
        ' outside its range.
        UDSpacingValueYellow.Maximum = 200
        UDSpacingValueYellow.Increment = 5   'SpacingTol
        UDSpacingValueYellow.Value = SpacingTolYellow

        UDSpacingValueRed.Minimum = 0
        UDSpacingValueRed.Maximum = 200
        UDSpacingValueRed.Increment = 5   'SpacingTol
        UDSpacingValueRed.Value = SpacingTolRed

        'Korrekturfaktor
        UDSpacingKorr.Minimum = -500
        UDSpacingKorr.Maximum = 500
        UDSpacingKorr.Increment = 2   'SpacingTol
        UDSpacingKorr.Value = SpacingKorr

        GBSpacing.Text = St(370)

        Call setTT()

        'IniValues fetchen

        MyMailHost = ReadFromIniFile(localinifile, "System", "MyMailHost", "", IniRetVal.Text, "", 0)
        txtMailHost.Text = MyMailHost
        MyMailPort = ReadFromIniFile(localinifile, "System", "MyMailPort", "25", IniRetVal.ZahlInt, "", 0)
        txtMailPort.Text = MyMailPort
        MyMailUser = ReadFromIniFile(localinifile, "System", "MyMailUser", "", IniRetVal.Text, "", 0)
        txtMailUser.Text = MyMailUser

        ' Unlike the other calls, this one passes an extra argument built from aesKey; the text
        ' box shows whatever the call returns.
        MyMailPwd = ReadFromIniFile(localinifile, "System", "MyMailPwd", "", IniRetVal.Text, ByteArray2TextString(aesKey, 1, CodePages.UTF8), 0)
        txtMailPwd.Text = MyMailPwd
        MyMailSSL = ReadFromIniFile(localinifile, "System", "MyMailSSL", "1", IniRetVal.Logisch, "", 0)
        cbMailSSL.Checked = MyMailSSL

        MyIMAPHost = ReadFromIniFile(localinifile, "System", "MyIMAPHost", "", IniRetVal.Text, "", 0)
        txtIMAPHost.Text = MyIMAPHost
        MyIMAPPort = ReadFromIniFile(localinifile, "System", "MyIMAPPort", "993", IniRetVal.ZahlInt, "", 0)
        txtIMAPPort.Text = MyIMAPPort
        MyIMAPSSL = ReadFromIniFile(localinifile, "System", "MyIMAPSSL", "1", IniRetVal.Logisch, "", 0)
        cbIMAPSSL.Checked = MyIMAPSSL
        MyIMAPTlsSSLVers = ReadFromIniFile(localinifile, "System", "MyIMAPTlsSSLVers", "1", IniRetVal.ZahlInt, "", 0) ' TLS versiopn
        ' The stored integer is used directly as a list index; a value outside the designer-filled
        ' list raises an error that the handler logs.
        Me.cmbTlsSSLVers.SelectedIndex = MyIMAPTlsSSLVers

        DisplayKey = ReadFromIniFile(iniFile, "View", "DisplayKey", "CTRL", IniRetVal.Text, "", 0)
        tbDispKey.Text = DisplayKey

        cbKdNrInTree.Checked = UseKdNrInTree

        With Me.cboPrinters
            For Each sPrinter As String In PrinterSettings.InstalledPrinters
                .Items.Add(sPrinter)
            Next

            If .Items.Count > 0 Then
                .SelectedIndex = 0
            Else
                ' Only a message is shown; the constructor carries on with an empty printer list.
                MessageBox.Show("No printers installed, quitting!", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        End With
        ' Setting Text afterwards replaces the first-printer selection with the stored SelPrinter.
        cboPrinters.Text = SelPrinter

        cbSmoothmode.Items.Add(SmoothingMode.HighQuality.ToString)
        cbSmoothmode.Items.Add(SmoothingMode.AntiAlias.ToString)
        cbSmoothmode.Items.Add(SmoothingMode.HighSpeed.ToString)
        cbSmoothmode.Items.Add(SmoothingMode.None.ToString)
        cbSmoothmode.Items.Add(SmoothingMode.Invalid.ToString)

        ' FindStringExact returns -1 when the stored mode name is not in the list, which leaves no
        ' item selected.
        cbSmoothmode.SelectedIndex = cbSmoothmode.FindStringExact(SmoothMode.ToString)

        NumericUpDown1.Minimum = minimalesGesichtsfeld
        NumericUpDown1.Maximum = maximalesGesichtsfeld

        oldMaxAnz = ReadFromIniFile(localinifile, "View", "AmslerLines", "10", IniRetVal.ZahlInt, "", 0)
        ' The stored line count is clamped between the minimum and maximum field values first, so
        ' assigning it to NumericUpDown1 cannot fall outside the range set just above.
        oldMaxAnz = MussGTInt(MussLTInt(oldMaxAnz, maximalesGesichtsfeld), minimalesGesichtsfeld, False)

        NumericUpDown1.Value = oldMaxAnz

        ' hilfsdateien für das einstellen der Oberfläche werden durchsucht ob Sprache enthalten ist, 
        ' wenn ja wird die Sprache in die Auswahlanzeige übernommen.
        helpL = ""
        check = False
        ' An entry is listed only if it is "automatic" or its Languages XML file exists under
        ' LanguagesPath; skipped entries are just logged. The label shown is the text after the
        ' first dataDelim.
        For i = 0 To UBound(AvailLanguages)
            If AvailLanguages(i).Length > 0 Then
                check = False
                helpL = Span(AvailLanguages(i), "|", CompareMethod.Binary, 0, False, True, 1)
                If helpL <> "automatic" Then
                    Call getLanguageValues(helpL, help_ext, "")
                    check = FileEx(LanguagesPath & "Languages" & help_ext & ".xml", False)
                Else
                    check = True
                End If
                If check Then
                    With ddLanguage.Items
                        ' die eigentliche Sprache
                        .Add(Mid_(AvailLanguages(i), InStr(AvailLanguages(i), dataDelim) + 1, 0))
                        LanguageCount += 1
                        If CurrLanguage = Span(AvailLanguages(i), dataDelim, CompareMethod.Binary, 0, False, True, 1) Then
                            ' l counts added items, not AvailLanguages positions: if entry 1 of
                            ' four lacks its file and entry 3 matches CurrLanguage, l becomes 2.
                            l = LanguageCount - 1
                        End If
                    End With
                Else
                    WriteLog("Properties.new: missing language: " & helpL, logmode, 0, 0, True)
                End If
            End If
        Next i

        'END of get Languages 
        ' Part for Combobox "Language chosen" ends

        ddLanguage.SelectedIndex = l

        ' Combobox initialisieren
        If ReadFromIniFile(localinifile, "View", "Language", "", IniRetVal.Text, "", 0) = "" Then
            ' With no Language key stored, the first item is selected instead of the matched one.
            ddLanguage.SelectedIndex = 0
        End If

        ' und die Sprache einstellen (MySetLanguage) also die ini für Properties Datei
        Call getLanguageValues(CurrLanguage, help_ext, "")

        cbGesIndex.Checked = ShowGesIndex
        cbShowAllFiles.Checked = ShowAllFiles

        cbAutoSave.Checked = AutoSave
        ' The box shows the AutoSave state but cannot be changed here.
        cbAutoSave.Enabled = False
        cbAutoBackup.Checked = AutoBackup

        cbSelLine.Checked = SelLineBehave

        cbAutoUpdate.Checked = autoUpdate
        cbAutoBackup.Checked = AutoBackup
        cbAutoMailImport.Checked = autoMailImport
        cbautoreplyOnImport.Checked = autoreplyOnImport

        UpDownAutoMailImport.Value = autoMailImportTime
        cbToolTip.Checked = showtooltipps

        cbSepNames.Checked = seperateName
        cbOnlyNoInPName.Checked = OnlyNoInPName

        cbkeepMetaDraw.Checked = keepMetaDraw


        ' ComboBoxen mit den Verfügbaren Serial Ports laden
        Dim ports() As String
        ' Every port is listed; if several contain HandyPort (case-insensitive), the last match
        ' stays selected.
        ports = Split(clsUSB.rtvComPorts(), dataDelim)
        For lp As Integer = 0 To UBound(ports)
            With cmbHandy.Items
                .Add(ports(lp))
                If HandyPort.Length > 0 Then
                    If InStr(ports(lp), HandyPort, CompareMethod.Text) > 0 Then
                        cmbHandy.SelectedIndex = lp
                    End If
                End If
            End With
        Next

        With DataGridView1
            .RowHeadersVisible = True
            .Columns(0).HeaderText = St(232)
            .Columns(1).HeaderText = St(233)

            ' One row is added per non-empty addData1 entry; addData2 is then read in the same
            ' order, so row i pairs with addData2(i).
            For Each akAddData1 As String In addData1
                If akAddData1 <> Nothing Then
                    If akAddData1.Length > 0 Then
                        .Rows.Add(akAddData1)
                    End If
                End If
            Next
            ' Codes "1" to "3" become the texts St(185) to St(187) in column 1; other codes leave
            ' the cell as it is. The loop stops at the first empty or Nothing entry, and row i
            ' must already exist from addData1, otherwise the error is logged and skipped.
            For i = 0 To maxAddFields - 1
                If addData2(i) <> Nothing Then
                    If addData2(i).Length > 0 Then
                        With .Rows.Item(i)
                            Select Case addData2(i)
                                Case "1"
                                    .Cells(1).Value = St(185)
                                Case "2"
                                    .Cells(1).Value = St(186)
                                Case "3"
                                    .Cells(1).Value = St(187)
                                Case Else
                            End Select

                            Dim mCbo As New DataGridViewComboBoxCell

                            ' The cell in column 1 is taken as a combo box cell and given the
                            ' three choices, so the user can change the code later.
                            mCbo = Me.DataGridView1.Rows(i).Cells(1)
                            mCbo.Items.Add(St(185))
                            mCbo.Items.Add(St(186))
                            mCbo.Items.Add(St(187))
                        End With
                    Else
                        Exit For
                    End If
                Else
                    Exit For
                End If
            Next
        End With


        ' Amsler Grid Degree Auziehliste laden
        cbDegree.Items.Add("0,5°")
        cbDegree.Items.Add("1,0°")
        cbDegree.Items.Add("2,0°")
        ' The stored value is an index into the three entries; the default 1 selects "1,0°".
        cbDegree.SelectedIndex = ReadFromIniFile(localinifile, "View", "AmslerDegree", "1", IniRetVal.ZahlInt, "", 0)
        gesIndexChanged = False

        ' St(302) holds the method names separated by "|"; their order defines the index stored in
        ' CalcMethod.
        sLang = Split(St(302), "|")
        For i = 0 To UBound(sLang)
            cbCalcMeth.Items.Add(sLang(i))
        Next
        If CalcMethod >= 0 Then
            cbCalcMeth.SelectedIndex = CalcMethod
        Else
            ' A negative CalcMethod selects the last method and writes that index back to
            ' CalcMethod.
            cbCalcMeth.SelectedIndex = cbCalcMeth.Items.Count - 1
            CalcMethod = cbCalcMeth.SelectedIndex
        End If
        ' Keeps the method as it was on opening.
        CalcMethodOld = CalcMethod

        cbShowTreeviewPerm.Checked = ShowTreeviewPerm

        btnCalibration.Text = St(14)

        formResize()

        If TabControl1.SelectedIndex = 5 Then
            ' The mail provider list is filled here only when tab index 5 is already selected on
            ' construction.
            updateMailProviderList()
        End If
        ' The window is not shown yet at this point, so this stores the application's previously
        ' active form, not this one.
        MsgBoxO = Form.ActiveForm

        Dim fenster As Rectangle = GetWinSizePos("PropertyWin", "WinSize", "0,0,0,0")

        ' A stored size of zero width or height means no usable position; the window is then
        ' centred, e.g. ScreenDim.X 1920 and Width 644 give Left 960 - 322 = 638.
        If (fenster.Width <> 0) And (fenster.Height <> 0) Then
            Me.Left = fenster.X
            Me.Top = fenster.Y
            ' Stored width and height go through MussGTInt with 644 and 569 before use.
            Me.Width = MussGTInt(fenster.Width, 644, False)
            Me.Height = MussGTInt(fenster.Height, 569, False)
        Else
            Me.Left = CInt(ScreenDim.X / 2) - CInt(Me.Width / 2)
            Me.Top = CInt(ScreenDim.Y / 2) - CInt(Me.Height / 2)
        End If
        ' Ends the normal path so the error handler below runs only after an error.
        Exit Sub
L2:
        WriteLog("Properties.New: " & Err.Erl & DelimDP & Err.Description, logmode, Err.Number, 0, True)
        Resume Next
    End Sub

    Private Sub Form1_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        On Error GoTo L0

        If nochNichtFertig Then
            ' The close is refused, but the rest of the handler still runs and saves the tab and
            ' geometry.
            e.Cancel = True
        End If
40:     Properties.propertyTab = Me.TabControl1.SelectedIndex + 1

60:     If MyMailAddress.Length > 0 Then
80:         If ReadFromIniFile(localinifile, "System", "MyIMAPHostChecked", "0", IniRetVal.Logisch, "", 0) = False _
                            Or ReadFromIniFile(localinifile, "System", "MyMailHostChecked", "0", IniRetVal.Logisch, "", 0) = False Then
100:            MsgBox_(mellanoFontMSG, St(274), Me, MessageBoxButtons.OK, St(39), MessageBoxIcon.Information, 0)
                ' Leaves before PublicPrivateKeyHandling and before the window geometry is saved;
                ' the close itself goes ahead unless cancelled above.
                Exit Sub
            Else     ' Certificate
                PublicPrivateKeyHandling()
            End If
        End If
        ' The geometry is written in the order Top, Left, Width, Height.
        Dim ToLeftToSize As String = CStr(Me.Top) & "," & CStr(Me.Left) & "," & CStr(Me.Width) & "," & CStr(Me.Height)
        SetWinSizePos(Me, "PropertyWin", "WinSize", ToLeftToSize, False)
        Exit Sub
L0:
        WriteLog("Properties.FormClosing: " & Err.Erl & DelimDP & Err.Description, logmode, Err.Number, 0, True)
        ' The failed statement is skipped and closing continues.
        Resume Next
    End Sub


    Private ReferenzPunkt As New System.Drawing.Point
#End Region

End Class
