' Builds the main window and runs the whole program start in its constructor: edition constants
' and global event handlers, the document and ini folders, a choice between primary and backup
' servers, the language strings, the licence evaluation that fills the AvailFunct feature flags,
' the login that yields the data key aesKey, and then the controls, timers, folder watcher,
' patient list and start tab. The work is split into seven Try blocks, so a failure in one stage
' is logged and the later stages still run. The stages share state held in variables such as St,
' AvailFunct, aesKey, MyDocFolder, localinifile and logmode, so their order matters: folders come
' before ini reads, GetLanguage before any St(n), and a final aesKey before patient data is
' decrypted. The splash progress bar is advanced only while the first-run setup dialog is not
' running.
Imports System.IO
Imports System.Reflection
Imports System.Security.Cryptography
Imports System.Drawing.Printing
Imports System.ComponentModel
Imports Microsoft.Win32
Imports System.Web
Imports System.Numerics
Imports BasicFunc

Partial Public Class Form1
   Inherits System.Windows.Forms.Form

   Friend lastScrollbar As Integer = 0
   Friend crypt As New clsCrypto
   Friend chk4treeview As Boolean = False
   ''' <summary>
   ''' Set to True only when the first-run setup dialog is started during login. While it is True,
   ''' the splash progress bar is not advanced, the login dialog is skipped, and the splash screen
   ''' is not closed at the end of the start.
   ''' </summary>
   Friend setupWizIsOn As Boolean = False
   ''' <summary>
   ''' Three slots for the vertical tab buttons. The third is created only when AvailFunct(2) is
   ''' set, so it can stay Nothing, and code that indexes this array has to allow for that, as the
   ''' final tab selection does.
   ''' </summary>
   Friend myTabButton(2) As ButtonVertical

   Public Sub New()
      Dim argline As String
      ' Element 0 is the program path itself, which is why the argument scans below start at index
      ' 1 while the logging loops include it.
      Dim cmdArgs As String() = Environment.GetCommandLineArgs()
      UserVersion = "P"
      argline = ""
      ignoreNetworkDefault = "False"
      ' The splash texts are set before SplashScreen1 is first shown further down.
      SplashScreenTitle = "LANLETRA" & vbLf & "A Metamorphopsia Detector®"
      SplashScreenMotto = "Professional"
      ' Registered first so that unhandled exceptions on the UI thread reach GeneralErrorHandler;
      ' the SystemEvents handlers are static events and keep this form referenced until they are
      ' removed.
      AddHandler Application.ThreadException, AddressOf GeneralErrorHandler
      AddHandler SystemEvents.PowerModeChanged, AddressOf System_PowerModeChanged
      AddHandler SystemEvents.SessionEnding, AddressOf System_SessionEnding

      ' First stage: environment, folders, ini files, server choice, language, licence flags,
      ' login and the form layout. An exception anywhere here skips the rest of this stage,
      ' including the login, but the later Try blocks still run.
      Try
2:       LanguagesPath = "R:\Visual Basic 2012\AmslerWin - Profi\AmslerWin\AmslerWin\bin\Debug\"
4:       If Not FolderEx(LanguagesPath) Then
6:          LanguagesPath = App_Path()
         End If

8:       Dim myKey As Object = ""
         ' lWinOs is determined here already and determined again just before it is written to the
         ' log.
         lWinOs = GetOSVersion(myKey)
10:      isInstanceRunning("")
14:      setupExe = "LANLETRA-Prof-Setup.exe"
16:      MyShortTitle = "LANLETRA (Professional)"
18:      SplashScreen1.Show(Me)
20:
22:      TempDir = GetTempDir()
24:      tmpPwdFile = TempDir & "~pwd.txt"
26:      codepg = CodePages._default
28:      codepg = CodePages.UTF8
30:      maxLogFileSize = 10000000

40:      xmlPublicKey(0) = "<RSAKeyValue><Modulus>p/E/W330oTwNzrqm5F1K6uRSn1uVc2OHyEEem+QLiMovUi8Ja+DDgUDTHiFONZdD1EeMCp8UOVGHNAy2PCYeAf52BOuQA7+Lw6bjJGD5HRTbDBirs9nh/TubgxBtjU8GvQzBBQ9kpevx56kG9ukiL4B3dWCjRcJnIc+U6wXoOqM=</Modulus><Exponent>AQAB</Exponent></RSAKeyValue>"
42:      xmlPublicKey(1) = "<RSAKeyValue><Modulus>n9QxnZKX5AHDzkNK95DayelkFQPdLzuoGlqFytGDG7BG0i5R4HfUpv/KiPhLPbi58a0ZNGijeSHNYDUXvRrjbrqYede/VlqUBoXsNUbw8V8lU0koTwcXx+PaE40SYG7OtBata4ZroUbVKnqhPqvOsaX7+wwH/5a+vg5r3pQVsl0=</Modulus><Exponent>AQAB</Exponent></RSAKeyValue>"
44:      xmlPublicKey(2) = "<RSAKeyValue><Modulus>y57Qru45Sw5Uy0IaqDir2mZ6CMVDGxz4JpmzCjSc5JRQTURAQBvFWSyEHtn5k1M/a2I07/48q5aWFKjRhTbhZVVY6Pm38twGspoKtqBcPWGOj8lNVZIZfpmrQ9/eumE/t/GF550yVTUHiT0kkSy9eH1OD8cPmCzFYkM1lvNNIW8=</Modulus><Exponent>AQAB</Exponent></RSAKeyValue>"
46:      xmlPublicKey(9) = "<RSAKeyValue><Modulus>7zl0Tdfr5nyuOBtRr3ZG+ob8sHBm6zEQIO64rQpAwq240qPT98o/hdXxQZEOtsLB7kGaaHA/BbU87V8HdxlcCgT+ajRknYxDxC2XKWPQ2pJC+ebq7PvylktOz5ch6PFahi70Q3r84O+8QwwjraicGo5vINq90ZMi1JMG1v2JOJPm6pAzBadHZ2ANr1X0+X2FF86AqItlLttI9ZdeBK7dAWxadNCO3UhkBMsi/FHaFRUYvWm93CGeTLEbxBBoJ8AqGXbGs9B9V9oglpmZj5PpDTkysbxaTSl5RS/qQXvOSsYBdUy/StAgBwhEHpVzfMEnEW8OIqh2n/Mav9kUUW8wAw==</Modulus><Exponent>AQAB</Exponent></RSAKeyValue>"

48:      SerialHash = Convert.ToBase64String(clsCrypto.CreateSHA256Hash(t2b(GetMBSerialNumber() & "-" & rtvVolumeInformation(False) & "Professional")))
50:      clsUpdate.putVoucher = ModLANLETRA.putVoucher

60:      If Not setupWizIsOn Then
62:         SplashScreen1.SplashProgressBar.Maximum = 2200000
64:         pBarAdd(5, SplashScreen1.SplashProgressBar)
66:         SplashScreen1.TopMost = False
         End If

68:      clsCrypto.RSAKeyLength = 2048
         Dim i As Integer = 0
         Dim Folder As String = ""
         Dim MeasName As String = ""
         Dim Fullmeasname As String = ""
         Dim PasswordHash As String = ""
         Dim file_len As Long = 0
         Dim serialLabel As String = ""
         ' Set to 9998 when the document folder from the ini could not be created; the user is
         ' only asked about it after GetLanguage, because the message text comes from St.
         Dim errCode As Integer = 0
         ' Holds the plain password only inside the login loop and is emptied right after it.
         Dim pwd As String
         ' Despite its name, it receives the document folder path stored at the previous start.
         Dim chkdate As String

         WriteLog("Logmode = " & logmode, logmode, 0, 0, True)
         WriteLog("Do Form1_New", 1100, 0, 0, False)

         WriteLog("Form1_New AvailLanguages done", 900, 0, 0, True)
         ' Personal documents folder with a trailing backslash; its first two characters, the
         ' drive such as "C:", are used to query the free space in MB.
         EigeneDateienPfad = AddSlash(GetSpecialFolder(CSIDLS.CSIDL_PERSONAL, False, False), False, "\", True)
         freeOnLogDisc = GetDriveFreeSpace(Left_(EigeneDateienPfad, 2), "MB")
         WriteLog("EigeneDateienPfad: " & EigeneDateienPfad, 900, 0, 0, True)
         ' Local data folder: the short title with "(professional)" removed case-insensitively and
         ' trimmed, plus "-Dateien"; e.g. a title "Tool (Professional)" under "C:\Docs\" gives
         ' "C:\Docs\Tool-Dateien\". The ini read next lives there.
         MyDocFolderLocal = AddSlash(EigeneDateienPfad & Trim(Replace(MyShortTitle, "(professional)", "", , , CompareMethod.Text)) & "-Dateien", False, "\", True)
         iniFile = MyDocFolderLocal & "LANLETRA.ini"
         WriteLog("iniFile: " & iniFile, 900, 0, 0, True)
100:     MyDocFolder = AddSlash(ReadFromIniFile(iniFile, "System", "DocFolder", MyDocFolderLocal, IniRetVal.Text, "", 0), False, "\", True)
         ' A configured folder that is missing is created; a CreateDir result above 0 counts as
         ' failure, and then the local folder is used instead and errCode marks the problem.
         If Not FolderEx(MyDocFolder) Then
120:        If CreateDir(MyDocFolder) > 0 Then
               errCode = 9998
140:           MyDocFolder = MyDocFolderLocal
            End If
         End If
         WriteLog("DocFolder: " & MyDocFolder, 500, 0, 0, True)
160:     If Not FolderEx(MyDocFolderLocal) Then
            ' The local folder is needed in every case for the local ini and the voucher file; a
            ' failing MkDir ends this stage through the Catch below.
            MkDir(MyDocFolderLocal)
         End If
         ' From here on, localinifile always names the ini in the local folder, while iniFile
         ' switches to the one in the document folder when that file exists; per-machine settings
         ' such as debug, Logmode, AutoLogin, SetupDone and CurVersion are read and written
         ' through localinifile.
         WriteLog("DocFolder local: " & MyDocFolderLocal, 500, 0, 0, True)
170:     localinifile = iniFile
180:     If FileEx(MyDocFolder & "LANLETRA.ini", False) Then
190:        localinifile = iniFile
200:        iniFile = MyDocFolder & "LANLETRA.ini"
         End If

210:     StammDatenFile = MyDocFolder

220:     setFilesNFolder()

230:     debugMode = ReadFromIniFile(localinifile, "System", "debug", "false", IniRetVal.Logisch, "", 0)
         Dim curVer As Version = Nothing
240:     If Not Version.TryParse(CStr(ReadFromIniFile(localinifile, "System", "CurVersion", "0.0.0.0", IniRetVal.Text, "", 0)), curVer) OrElse curVer < New Version(clsUpdate.GetAssemblyVersion()) Then
            NewVersionFirstRun = True
         End If
250:     Dim strHash As String = clsNetwork.GetHttpFile(UrlAMDDB & "LANLETRA_prof_rech.txt", False, "", 5000, "")
         ' Probe of the primary server with a 5000 ms timeout: a reply containing "ERROR" in any
         ' letter case swaps every primary server address with its backup for the rest of the
         ' session.
         If InStr(strHash, "ERROR", CompareMethod.Text) > 0 Then
270:        Swap(uploadURL, uploadURLbck)
280:        Swap(smtpURL, smtpURL_bck)
290:        Swap(UrlAMDDB, UrlAMDDBBck)
300:        Swap(UrlAMDDBSerials, UrlAMDDBSerialsBck)
310:        Swap(putSerialURL, putSerialURLbck)
320:        Swap(GetExternalIPURL, GetExternalIPURLBck)
330:        Swap(GetExternalIPlocationURL, GetExternalIPlocationURLBck)
340:        Swap(setupLocation, setupLocationBck)
350:        Swap(DiaryDBStructURL, DiaryDBStructURLBck)
360:        Swap(ImportantMsgURL, ImportantMsgURLBck)
370:        Swap(aboutusURL, aboutusURLBck)
380:        Swap(wizardURL, wizardURLBck)
390:        Swap(FormsURLBck, FormsURL)
         End If

         ' GetLanguage fills St, so it has to run before any St(n) is used. The folder error is
         ' reported right after it: answering Yes ends the process at once with End, and any other
         ' answer continues with the local folder.
         WriteLog("do Form1 GetLanguage...", 1100, 0, 0, True)

400:     GetLanguage(St, Sh, Me, "", "", SplashScreen1.SplashProgressBar)
450:     If errCode = 9998 Then
460:        SplashScreen1.Hide()
470:        MsgBoxO = ActiveForm
480:        Folder = AddSlash(ReadFromIniFile(localinifile, "System", "DocFolder", MyDocFolderLocal, IniRetVal.Text, "", 0), False, "\", True)
490:        Dim myAnswr As MsgBoxResult = MsgBox_(mellanoFontMSG, St(224) & vbLf & vbLf & Folder, Me, MessageBoxButtons.YesNo, St(39), MessageBoxIcon.Exclamation, 0)
500:        If myAnswr = MsgBoxResult.Yes Then
               End
            End If

510:        SplashScreen1.Show(Me)
         End If
         WriteLog("do Form1 Arguments...", 1100, 0, 0, True)
530:     logmode = ReadFromIniFile(localinifile, "System", "Logmode", "0", IniRetVal.ZahlInt, "", 0)
         ' The ini value replaces the earlier logmode; a /log argument below overrides it again.
         WriteLog("Logmode from inifile = " & logmode, logmode, 0, 0, True)
550:     voucherFile = MyDocFolderLocal & "voucher.ini"
560:     If cmdArgs.Length > 0 Then
570:        For file_len = 0 To cmdArgs.Length - 1
               WriteLog("Args(" & file_len & "): " & cmdArgs(file_len).ToString, 0, 0, 0, True)
            Next
            ' maxrun caps the stripping of leading "=" characters at 1000 passes.
            Dim maxrun As Integer = 0
590:        For i = 1 To cmdArgs.Length - 1
600:           If InStr(cmdArgs(i), "/pwd") > 0 Then
610:              BruteForcePassWordFile = Mid(cmdArgs(i), InStr(cmdArgs(i), "/pwd", CompareMethod.Text) + 5)
                  ' The value starts five characters after "/pwd", i.e. after one separator, and
                  ' any leading "=" are then removed: "/pwd==C:\p.txt" gives "=C:\p.txt", then
                  ' "C:\p.txt".
                  maxrun = 0
620:              Do While Left_(BruteForcePassWordFile, 1) = "=" And maxrun < 1000
630:                 maxrun = maxrun + 1
640:                 BruteForcePassWordFile = Mid(BruteForcePassWordFile, 2)
                     WriteLog("BruteForcePassWordFile changed to: " & BruteForcePassWordFile, 0, 0, 0, True)
                  Loop
700:              If maxrun >= 1000 Then
                     ' Reached only when 1000 leading "=" were removed and more may remain; the
                     ' value is left as it is.
                     WriteLog("Form1.new endless loop detected (BruteForcePassWordFile): " & BruteForcePassWordFile, logmode, 0, 0, True)
                  End If
               End If
710:           If InStr(cmdArgs(i), "/log", CompareMethod.Text) > 0 Then
720:              logmode = Val_(Mid_(cmdArgs(i), InStr(cmdArgs(i), "/log", CompareMethod.Text) + 5, 0), True, False, False)
                  ' The text from one character after "/log" onward is converted with Val_, so
                  ' "/log=900" sets level 900 for the rest of the start.
                  WriteLog("Logmode from args = " & logmode, logmode, 0, 0, True)
               End If
            Next
         End If

750:     If Not setupWizIsOn Then
            pBarAdd(5, SplashScreen1.SplashProgressBar)
         End If
800:     freeOnLogDisc = GetDriveFreeSpace(Left_(EigeneDateienPfad, 2), "MB")
810:     ScreenDim = ScreenSize(Me)
830:     myKey = ""
         lWinOs = GetOSVersion(myKey)
840:     WriteLog("Version: " & System.Environment.Version.ToString & " / " & lWinOs, 0, 0, 0, True)
850:     WriteLog("OS-Version: " & System.Environment.OSVersion.ToString, 0, 0, 0, True)
860:     WriteLog("OS-Version (long): " & lWinOs.ToString, 0, 0, 0, True)
870:     WriteLog("64Bit: " & System.Environment.Is64BitOperatingSystem.ToString, 0, 0, 0, True)
880:     WriteLog("64Bit-Process: " & System.Environment.Is64BitProcess.ToString, 0, 0, 0, True)
890:     WriteLog("Machine-Name: " & System.Environment.MachineName.ToString, 0, 0, 0, True)
900:     WriteLog(".NET-Framework-Version: " & System.Environment.Version.ToString, 0, 0, 0, True)
1000:    WriteLog("UserDomainName: " & System.Environment.UserDomainName.ToString, 0, 0, 0, True)
1010:    WriteLog(MyStdTitle & " / " & MyShortTitle & DelimDP & clsUpdate.GetAssemblyVersion(), 0, 0, 0, True)
1020:    WriteLog("SerialHash: " & cvtBase642Hex(SerialHash), 900, 0, 0, True)
1030:
1040:    If SystemInformation.MouseWheelPresent Then
            ' Only ever set to True here; an earlier True value is kept when no wheel is reported.
            MausRad = True
         End If
1050:    WriteLog("Form1.New MausRad: " & MausRad, 900, 0, 0, True)
1060:    TouchScreen = TouchScreenAvail()
1070:    WriteLog("Touchscreen: " & TouchScreen, 900, 0, 0, True)
1080:    clsNetwork.AvailInternetASync()
1090:    If Not setupWizIsOn Then
            pBarAdd(5, SplashScreen1.SplashProgressBar)
         End If
1100:    AvailFunct(0) = False          ' serial professional
1110:    AvailFunct(1) = False          ' Up/down graph
1120:    AvailFunct(2) = False          ' watch distance connected
1130:    AvailFunct(3) = False          ' LANLETRA-log
1140:    AvailFunct(4) = False          ' Diary
1150:    AvailFunct(5) = False          ' CSL (contrast)
1160:    AvailFunct(6) = False          ' static passpoints
1170:    AvailFunct(7) = False          ' mouse tracking
1180:    AvailFunct(8) = False          ' on line training
1190:    AvailFunct(9) = True           ' SerialNo

         LineStep = 1

1200:    Serials_MyShortTitle = MyShortTitle
1210:    serialLabel = St(1)
1220:    MyMailAddress = ReadFromIniFile(localinifile, "System", "MyMail", "", IniRetVal.eMailString, "", 0)

1230:    Fullmeasname = wrkRegEntry(&H80000001, "SOFTWARE\mellano\" & MyShortTitle, "Serial1", 3, ArbeiteMit.Lesen, "")

1240:    AvailFunct(0) = clsUpdate.GetKeyFromServer(Fullmeasname, "11.key", MyMailAddress, "Serial1")

         ' Without a named Lizenz, features depend on the serial obtained through GetKeyFromServer
         ' (AvailFunct(0)) and on an RSA signature stored in the registry, checked against
         ' xmlPublicKey(9). With a Lizenz, features 0 to 8 are all enabled, 9 is cleared and the
         ' licence name is appended to the window title.
         If Lizenz.Length = 0 Then                ' check if IS is installed and has a valid license
1250:       Fullmeasname = wrkRegEntry(&H80000001, "SOFTWARE\mellano\OptRetina", "Interface", 3, ArbeiteMit.Lesen, "")
1260:       AvailFunct(9) = clsCrypto.RSASignChk(OptInt, cvtHex2Base64(Fullmeasname), xmlPublicKey(9))
            ' Fallback when the signature fails: a registry export file in the current directory
            ' is reduced to its hex bytes by removing the header, the key line, the value name,
            ' the continuation breaks, the commas and the line breaks. The result is written to
            ' the registry, read back after 500 ms and checked again.
            If Not AvailFunct(9) Then
1280:          If FileEx(CurDir() & "\OptRetina.reg", False) Then
1290:             Fullmeasname = GetTextFile(CurDir() & "\OptRetina.reg", 8, True, vbCrLf)
1300:             Fullmeasname = Replace(Fullmeasname, "Windows Registry Editor Version 5.00" & vbCrLf & vbCrLf, "")
1310:             Fullmeasname = Replace(Fullmeasname, "[HKEY_CURRENT_USER\Software\mellano\OptRetina]" & vbCrLf, "")
1320:             Fullmeasname = Replace(Fullmeasname, Chr(34) & "Interface" & Chr(34) & "=hex:", "")
1330:             Fullmeasname = Replace(Fullmeasname, "\" & vbCrLf & "  ", "")
1340:             Fullmeasname = Replace(Fullmeasname, ",", "")
1350:             Fullmeasname = Replace(Fullmeasname, vbCrLf, "")
1360:             Fullmeasname = cvtHex2Base64(Fullmeasname)
1370:             Call wrkRegEntry(&H80000001, "SOFTWARE\mellano\OptRetina", "Interface", 3, ArbeiteMit.Schreiben, Fullmeasname)
1380:             Pause2(500)
1390:             Fullmeasname = wrkRegEntry(&H80000001, "SOFTWARE\mellano\OptRetina", "Interface", 3, ArbeiteMit.Lesen, "")
1400:             AvailFunct(9) = clsCrypto.RSASignChk(OptInt, cvtHex2Base64(Fullmeasname), xmlPublicKey(9))
               End If
            End If
            ' A valid signature enables the four base features regardless of the serial result.
            If AvailFunct(9) Then
               AvailFunct(0) = True    ' serial professional
               AvailFunct(1) = True    ' Up/down graph
               AvailFunct(2) = True    ' watch distance connected
               AvailFunct(3) = True    ' LANLETRA-log
            End If

1410:       serialLabel = St(1)          ' Professional-Lizenz
            ' Without a valid signature, the splash is hidden while the serial dialog may appear.
            ' That dialog gets SerialHash as the machine identifier in single-line mode and is
            ' shown only when no serial was found. Features 1 and 2 are enabled afterwards,
            ' whatever the dialog returns.
            If Not AvailFunct(9) Then               ' no SerialNo avail
1420:          SplashScreen1.Hide()
               If Not AvailFunct(0) Then
1430:             Serials_Text = SerialHash           ' Hostname übergeben
1440:             SerialsNo = 1                   ' nur einzeiligen Umrechner anbieten
1450:             Serials_Label = serialLabel          ' nur Professional-Lizenz
1460:             Serials.ShowDialog()
               End If
1470:          AvailFunct(1) = True            ' Up/down graph
               AvailFunct(2) = True            ' watch distance connected
1480:          SplashScreen1.Show(Me)
            End If

         Else
1500:       AvailFunct(0) = True    ' serial professional 
1510:       AvailFunct(1) = True    ' Up/down graph
1520:       AvailFunct(2) = True    ' watch distance connected
1530:       AvailFunct(3) = True    ' LANLETRA-log
1540:       AvailFunct(4) = True    ' Diary
1550:       AvailFunct(5) = True    ' CSL (contrast)
1560:       AvailFunct(6) = True    ' static passpoints
1570:       AvailFunct(7) = True    ' mouse tracking
1580:       AvailFunct(8) = True    ' on line training
1590:       AvailFunct(9) = False   ' SerialNo
1600:       If Lizenz.Length > 0 Then
               MyStdTitle = MyStdTitle & " for " & Lizenz
            End If
1610:
         End If

1620:    WriteLog("AvailFunct(0) changed: " & AvailFunct(0), 900, 0, 0, True)
1630:    WriteLog("AvailFunct(1) changed: " & AvailFunct(1), 900, 0, 0, True)
1640:    WriteLog("AvailFunct(2) changed: " & AvailFunct(2), 900, 0, 0, True)
1650:    WriteLog("AvailFunct(3) changed: " & AvailFunct(3), 900, 0, 0, True)
1660:    WriteLog("AvailFunct(4) changed: " & AvailFunct(4), 900, 0, 0, True)
1670:    WriteLog("AvailFunct(5) changed: " & AvailFunct(5), 900, 0, 0, True)
1680:    WriteLog("AvailFunct(6) changed: " & AvailFunct(6), 900, 0, 0, True)
1690:    WriteLog("AvailFunct(7) changed: " & AvailFunct(7), 900, 0, 0, True)
1700:    WriteLog("AvailFunct(8) changed: " & AvailFunct(8), 900, 0, 0, True)
1710:    WriteLog("AvailFunct(9) changed: " & AvailFunct(9), 900, 0, 0, True)
1711:    myTabButton(0) = New ButtonVertical
1712:    myTabButton(0).Tag = "1"
1713:    myTabButton(0).TextRotateAngle = 270
1714:    myTabButton(0).VerticalText = St(43)
1715:    myTabButton(0).TextFont = mellanoFontBold
1716:    myTabButton(0).TextColor = Brushes.Black
1717:    myTabButton(0).BackColor = licol
1718:    Me.Controls.Add(myTabButton(0))
1719:    AddHandler myTabButton(0).Click, AddressOf My_Buttons_Clicked

1720:    myTabButton(1) = New ButtonVertical
1721:    myTabButton(1).Tag = "2"
1722:    myTabButton(1).TextRotateAngle = 270
1723:    myTabButton(1).VerticalText = St(3)
1724:    myTabButton(1).TextFont = mellanoFont
1725:    myTabButton(1).TextColor = Brushes.Black
1726:    myTabButton(1).BackColor = licol
1727:    Me.Controls.Add(myTabButton(1))
1728:    AddHandler myTabButton(1).Click, AddressOf My_Buttons_Clicked

1729:    If AvailFunct(2) Then
1730:       myTabButton(2) = New ButtonVertical
1731:       myTabButton(2).Tag = "3"
1732:       myTabButton(2).TextRotateAngle = 270
1733:       myTabButton(2).VerticalText = St(366)
1734:       myTabButton(2).TextFont = mellanoFont
1735:       myTabButton(2).TextColor = Brushes.Black
1736:       myTabButton(2).BackColor = licol
1737:       Me.Controls.Add(myTabButton(2))
1738:       AddHandler myTabButton(2).Click, AddressOf My_Buttons_Clicked
         End If

1740:    InitializeComponent()            ' Fields-Add dann Magie passiert  hier...

1744:    WriteLog("InitializeComponents done: ", 900, 0, 0, True)

         ' Runs after InitializeComponent so the designer controls exist. The vertical tab buttons
         ' were added to Controls before InitializeComponent; all share My_Buttons_Clicked and
         ' carry Tag "1" to "3", and the third exists only with AvailFunct(2).
         addMacuFixControls(Me)

         ' maxPointer becomes the index of the first format whose folder exists, or stays -1,
         ' which leaves the combo without a selection. Keys are positive for an existing folder
         ' and negative for a missing one, so every format is listed but the value tells whether
         ' it is available; e.g. only macuFolder1h present gives keys "-1", "2", "-3" and
         ' SelectedIndex 1.
         Dim maxPointer = -1
         Dim combo_Source = New Dictionary(Of String, String)()

         If FolderEx(MyDocFolder & macuFolder1) Then
1752:       combo_Source.Add("1", St(416))
            If maxPointer = -1 Then
               maxPointer = 0
            End If
         Else
1753:       combo_Source.Add("-1", St(416))
         End If
         If FolderEx(MyDocFolder & macuFolder1h) Then
1754:       combo_Source.Add("2", St(417))
            If maxPointer = -1 Then
               maxPointer = 1
            End If
         Else
            combo_Source.Add("-2", St(417))
         End If
         If FolderEx(MyDocFolder & macuFolder1v) Then
1755:       combo_Source.Add("3", St(418))
            If maxPointer = -1 Then
               maxPointer = 2
            End If
         Else
            combo_Source.Add("-3", St(418))
         End If
1756:    cmbFormat.DataSource = New BindingSource(combo_Source, Nothing)
1757:    cmbFormat.DisplayMember = "Value"
1758:    cmbFormat.ValueMember = "key"
1759:    cmbFormat.SelectedIndex = maxPointer

1800:    WebCamToolStripMenuItem.Enabled = False

1840:    StatisticsRToolStripMenuItem.Enabled = False
         ' The date-setting menu item stays visible only when debug is true in the local ini.
         If Not debugMode Then
1890:       SetDateToolStripMenuItem.Visible = False
         End If


1900:    Pause2(100)
1910:    If Not setupWizIsOn Then
            pBarAdd(10, SplashScreen1.SplashProgressBar)
         End If
1920:    FormTitlebarHeight = GetSystemMetrics(4)
1930:    GetNetTimeAsync()

1940:    Folder = [Assembly].GetExecutingAssembly().Location
1950:    MeasName = GetFileName(Folder, False, "\", False, 0)
1960:    Folder = GetPath(Folder, False, "\")
1970:    Text = MyStdTitle
1980:    If Len(LogFileName) = 0 Then
            ' A log file name set earlier is kept; otherwise the log goes to a folder named after
            ' the executable inside the documents folder.
            LogFileName = EigeneDateienPfad & MeasName & "\" & MeasName & ".log"
         End If
1990:    WriteLog("Programmstart", 0, 0, 0, True)
2000:    Dim myWinSize = GetWinSizePos("MainWin", "WinSize", "0,0,0,0")
2010:    If ((myWinSize.Width <> 0) And (myWinSize.Height <> 0)) Then
2020:       Me.Left = myWinSize.X
2030:       Me.Top = myWinSize.Y
2040:       Me.Width = MussGTInt(myWinSize.Width, 700, False)
2050:       Me.Height = MussGTInt(myWinSize.Height, 380, False)
         End If

2100:    If CInt(ReadFromIniFile(localinifile, "View", "AmslerLines", "-1", IniRetVal.ZahlInt, "", 0)) = -1 Then
2110:       initAmslerFieldDim(True)
         Else
2120:       initAmslerFieldDim(False)
         End If
2130:    WriteLog("MaxAnzFelder changed: " & MaxAnzFelder, 900, 0, 0, True)

2140:    MailProviderFile = MyDocFolder & "ISP.db"
2150:    getMozillaMailProvider(MailProviderFile)

2160:    dLogMode = logmode
         ' WriteLog calls during login run with level 0; the ini level saved in dLogMode is
         ' restored after the loop. Until login replaces it, aesKey is the SHA-256 of a fixed
         ' phrase. If the first-run setup dialog is started, that hash in text form becomes
         ' typedinPwd, which the loop takes as the password unless auto-login replaces it.
         logmode = 0
2170:    aesKey = TextString2ByteArray(CStr("Mein SPasswort"), codepg)
2180:    aesKey = clsCrypto.CreateSHA256Hash(aesKey)
2190:    If AvailFunct(0) Then
2200:       If CStr(ReadFromIniFile(localinifile, "System", "SetupDone", "0", IniRetVal.Text, "", 0)) = "0" Then
2210:          SplashScreen1.Hide()
2220:          setupWizIsOn = True
2230:          Call sendfrmSetup2Thread(0)
2240:          typedinPwd = ByteArray2TextString(aesKey, 1, CodePages.UTF8)
            End If
         End If
         Application.DoEvents()

2250:    chkdate = ReadFromIniFile(localinifile, "System", "lastMyDocFolder", "", IniRetVal.Text, "", 0)
2260:    If chkdate.Length > 0 Then
2270:       If chkdate <> MyDocFolder Then
2272:          NewDocFolder = True
2280:          Call WriteToIniFile(localinifile, "System", "AutoLogin", "false", 3, False, "", 0)
            End If
         End If

2290:    bAutoLogin = ReadFromIniFile(localinifile, "System", "AutoLogin", "false", IniRetVal.Logisch, "", 0)
         ' The login loop is entered only with AvailFunct(0); without it, aesKey keeps the
         ' fixed-phrase hash. A change of the document folder since the last start has already
         ' switched auto-login off. Each pass gets a password from the auto-login file or the
         ' login dialog, checks it against the stored hash, and then uses it to open the key file
         ' MyAESTresor, whose content becomes the data key aesKey. The loop ends only with a
         ' non-empty aesKey or by exiting the program.
         While True
2300:       If Not AvailFunct(0) Then Exit While        ' professional
2310:       If bAutoLogin Then
2320:          If FileEx(AutoLoginFile, False) Then
2340:             Dim strAesKey2 As String = clsCrypto.DecryptAES(GetFileBinary(AutoLoginFile), TextString2ByteArray(SerialHash, CodePages.UTF8), 256)
                  ' The auto-login file holds the password AES-256 encrypted with the bytes of
                  ' SerialHash, tying it to this machine's SerialHash; an empty result turns
                  ' auto-login off and the dialog is shown.
                  aesKey = TextString2ByteArray(strAesKey2, CodePages.UTF8)
2350:             typedinPwd = ByteArray2TextString(aesKey, 1, CodePages.UTF8)
2360:             If aesKey.Length = 0 Then
                     bAutoLogin = False
                  End If
               Else
2370:             bAutoLogin = False
               End If
            End If

2380:       If Not bAutoLogin Then
2390:          SplashScreen1.Hide()
2400:          If Not setupWizIsOn Then
2410:             howToUseLoginFrm = loginas.login
                  ' The dialog returns its result through typedinPwd and stopProgram, both read
                  ' below.
                  frmLogin.ShowDialog()
                  frmLogin = Nothing
               End If
               If Not setupWizIsOn Then
                  SplashScreen1.Show()
               End If
            End If
2500:       If stopProgram Then
2510:          Application.[Exit]()
               End
            End If
2520:       strAesKey = typedinPwd
2530:       pwd = typedinPwd
            ' The stored PasswordHash is the text form of the SHA-256 of the password; an empty
            ' password is kept as empty bytes without hashing. With no stored hash, the current
            ' one is simply saved. A mismatch offers Yes to change the password, No to store the
            ' new hash, and Cancel to retry.
            typedinPwd = ""
2540:       If bAutoLogin Then
2550:          Call PutFileBinary(AutoLoginFile, clsCrypto.EncryptAES(TextString2ByteArray(pwd, CodePages.UTF8), TextString2ByteArray(SerialHash, CodePages.UTF8), 256), True)
            End If
2560:       Call WriteToIniFile(localinifile, "System", "AutoLogin", CStr(bAutoLogin), 3, False, "", 0)
2570:       If Len(pwd) > 0 Then
2580:          aesKey = TextString2ByteArray(pwd, codepg)
2590:          aesKey = clsCrypto.CreateSHA256Hash(aesKey)
            Else
2600:          aesKey = TextString2ByteArray(pwd, codepg)
            End If

2610:       PasswordHash = wrkRegEntry(&H80000001, "SOFTWARE\mellano\" & MyShortTitle, "PasswordHash", 3, ArbeiteMit.Lesen, PasswordHash)
2620:       If Len(PasswordHash) = 0 Then
2630:          PasswordHash = wrkRegEntry(&H80000001, "SOFTWARE\mellano\" & MyShortTitle, "PasswordHash", 3, ArbeiteMit.Schreiben, ByteArray2TextString(aesKey, 1, codepg))
            Else
2640:          If PasswordHash <> ByteArray2TextString(aesKey, 1, codepg) Then
2650:             MsgRet = MsgBox_(mellanoFontMSG, St(5), MsgBoxO, MessageBoxButtons.YesNoCancel, "Wrong Password", MessageBoxIcon.Exclamation, 3)
2660:             If MsgRet = MsgBoxResult.Cancel Then
2670:                bAutoLogin = False
                     ' Retrying with auto-login off means the next pass does not reuse the
                     ' auto-login file.
                     Continue While
                  End If

2680:             If MsgRet = MsgBoxResult.Yes Then
2690:                If ChangePwd() = 0 Then
                        MsgBox_(mellanoFontMSG, St(426), Me, MessageBoxButtons.OK, St(39), MessageBoxIcon.Exclamation, 0)
                     End If
                  ElseIf MsgRet = MsgBoxResult.No Then
2700:                PasswordHash = wrkRegEntry(&H80000001, "SOFTWARE\mellano\" & MyShortTitle, "PasswordHash", 3, ArbeiteMit.Schreiben, ByteArray2TextString(aesKey, 1, codepg))
                  End If
               End If
            End If
2710:       aesKey = TextString2ByteArray(pwd, codepg)
2720:       If FileEx(MyAESTresor, False) Then
2730:          Dim AESTresor As String = clsCrypto.DecryptAES(GetFileBinary(MyAESTresor), aesKey, 256)
               ' The key file is decrypted with the plain password bytes, not with its hash; its
               ' text becomes aesKey, and an empty result is treated as a wrong password below.
               aesKey = TextString2ByteArray(AESTresor, CodePages.UTF8)
            Else
2740:          If Check4oldMeasurements() > 0 Then
2750:             PutFileBinary(MyAESTresor, clsCrypto.EncryptAES(TextString2ByteArray(pwd, CodePages.UTF8), aesKey, 256), True)
               Else
2760:             PutFileBinary(MyAESTresor, clsCrypto.EncryptAES(TextString2ByteArray(clsCrypto.GenRandomBig(25), CodePages.UTF8), aesKey, 256), True)
               End If
2770:          Dim AESTresor As String = clsCrypto.DecryptAES(GetFileBinary(MyAESTresor), aesKey, 256)
               ' Without a key file, one is created: the password itself becomes the stored key
               ' when Check4oldMeasurements reports existing measurements, otherwise a value from
               ' GenRandomBig(25) does. The new file is then read back the same way as an existing
               ' one.
               aesKey = TextString2ByteArray(AESTresor, CodePages.UTF8)
            End If

2780:       If aesKey.Length = 0 Then
2790:          WriteLog("Password Error: wrong password", logmode, 0, 0, True)
2800:          If MsgBox_(mellanoFontMSG, St(103), Me, MessageBoxButtons.RetryCancel, St(39), MessageBoxIcon.Question, 0) <> MsgBoxResult.Retry Then
2820:             Application.[Exit]()
                  End
               End If
2810:          bAutoLogin = False
            Else
               ' The loop exits here with a usable key; on an empty key, Retry repeats the loop
               ' with auto-login off and any other answer exits the program.
               Exit While
            End If
         End While
         ' The plain password is not kept after login; strAesKey still holds the copy taken inside
         ' the loop.
         pwd = ""

         logmode = dLogMode
         WriteLog("Login done", 0, 0, 0, True)
         If AvailFunct(0) Then  ' Prof-Lizenz (AvailFunct(2) is set for every start above, it would always lock the menu)
2850:       PutSerialToolStripMenuItem.Enabled = False
         Else    ' Testlizenz oder Prof-Lizenz aber noch nicht in die Datenbank eingetragen
2860:       PutSerialToolStripMenuItem.Enabled = True
         End If

2870:    If Not setupWizIsOn Then
            pBarAdd(5, SplashScreen1.SplashProgressBar)
         End If

2880:    ReadIniValues()
         ' Screen resolution: ppix/ppiy are pixels per cm (dpi / cm1Zoll), for calcDistance.
         Using bm As New Bitmap(1, 1), g As Graphics = Graphics.FromImage(bm)
            ' The DPI values are read from a Graphics made from a 1x1 bitmap, and Using disposes
            ' both. If cm1Zoll is 2.54, 96 dpi gives about 37.8 pixels per cm.
            iXdpi = CInt(g.DpiX) : iYdpi = CInt(g.DpiY)
         End Using
         ppix = CSng(iXdpi / cm1Zoll) : ppiy = CSng(iYdpi / cm1Zoll)

2890:    PatientenMailHolenToolStripMenuItem.Enabled = Not autoMailImport

2900:    If Not setupWizIsOn Then
            pBarAdd(5, SplashScreen1.SplashProgressBar)
         End If
2910:    If Not ignoreNetwork Then
2920:       WriteToIniFile(NETini, "Hosts", cvtBase642Hex(SerialHash), CStr(Now()), 3, False, "", 0)
         End If

2930:    PublicPrivateKeyHandling()

         If Not setupWizIsOn Then
            pBarAdd(5, SplashScreen1.SplashProgressBar)
         End If
2950:    ImageList1.Images.Add(My.Resources.Amsler)

2970:    ImageList1.Images.Add(My.Resources.Att)

2980:    Form1_SetLanguage(False)

         WriteLog("Me Show done", 900, 0, 0, True)
         WriteLog("PicB1 done", 900, 0, 0, True)

2990:    If FileEx(App_Path() & "AMDpro.chm", False) Then
3000:       hp.HelpNamespace = App_Path() & "AMDpro.chm"
         End If

         If Not setupWizIsOn Then
            pBarAdd(5, SplashScreen1.SplashProgressBar)
         End If

3001:

3020:    lblValues.Text = ""
3030:    PDelim = "Patient:"
3040:    RDelim = "Remark:"
3060:    PicB1.BackColor = bkcol
3070:    StdBackgroundCol = CheckBox1.BackColor
3080:    cbHori.Checked = True
3090:    cbVert.Checked = True
3100:    cbWatchDistance.Checked = False
3110:    If Not cbWatchDistance.Checked Then
            ' With distance watching off, the value label takes the form's background colour.
            lblValues.BackColor = Me.BackColor
         End If
3120:    cbWatchDistance.Enabled = clsUSB.GetDEVComPort(sDistComPort)
3130:    MNUDistanceToolStripMenuItem.Enabled = cbWatchDistance.Enabled
3140:    If Not cbWatchDistance.Enabled Then
            ' USB watching starts only when GetDEVComPort finds no port for the distance device;
            ' the distance checkbox and menu item stay disabled in that case.
            clsUSB.USBWatchingStart()
         End If
3150:    RA.Checked = True
         If Not setupWizIsOn Then
            pBarAdd(5, SplashScreen1.SplashProgressBar)
         End If
3180:    lblValues.AutoSize = True
3190:    lblValues.Text = St(26) & vbCrLf & St(121)
3200:    calcMainFormSize(Me, True)
3210:    lblValues.AutoSize = False
3220:    lblValues.Text = ""
3230:    WriteLog("WinOS:" & lWinOs, 900, 0, 0, True)
         ' The value label was sized with two lines of sample text while calcMainFormSize ran,
         ' then AutoSize was turned off and the text cleared, so the computed layout keeps that
         ' space.
         If Not setupWizIsOn Then
            pBarAdd(5, SplashScreen1.SplashProgressBar)
         End If

      Catch ex As Exception
         ' Err.Erl reports the numeric label of the last labelled statement reached, which is why
         ' statements carry labels. After a failure the form is shown but disabled until the end
         ' of the constructor re-enables it.
         WriteLog("Form1.New / try #1" & ex.StackTrace & vbNewLine & ex.Message, 0, Err.Number, Err.Erl, True)
         Me.Enabled = False
         Me.Visible = True
      Finally
      End Try

      ' Second stage: rebuilds the document path from the arguments. The first loop stops at the
      ' first argument whose second character is ":". When there is none, tmppos ends one past the
      ' last index and Math.Min clamps it, so only the last argument is taken. From there on,
      ' every argument without "/pwd" is joined with spaces.
      Try
4000:    WriteLog("New: Try #2...", 900, 0, 0, True)
         Dim tmppos, zz As Integer
         tmppos = 0
         zz = 0
4010:    If UBound(cmdArgs, 1) > 0 Then
4020:       For tmppos = 1 To UBound(cmdArgs, 1)
4030:          If Mid(cmdArgs(tmppos), 2, 1) = ":" Then
                  Exit For
               End If
            Next
4040:       For zz = Math.Min(tmppos, UBound(cmdArgs, 1)) To UBound(cmdArgs, 1)
4050:          If InStr(cmdArgs(zz), "/pwd", CompareMethod.Text) = 0 Then
                  ' Rejoins a path that was split at spaces: the arguments "/log=900", "C:\My",
                  ' "Files\x.akf" give "C:\My Files\x.akf".
                  argline = argline & cmdArgs(zz) & " "
               End If
            Next
4060:       argline = Trim(argline)
            WriteLog("ArgLine:" & argline, 900, 0, 0, True)
         End If
4070:    If Not setupWizIsOn Then
            pBarAdd(10, SplashScreen1.SplashProgressBar)
         End If

4160:    CheckBox1.Visible = False

         ' Without the serial feature, the open, save and print buttons are hidden and disabled
         ' and the value label is hidden; without feature 1, CheckBox1 is disabled.
         If Not AvailFunct(0) Then
4080:       cmdOpen.Visible = False
4090:       cmdSave.Visible = False
4100:       cmdPrint.Visible = False
4110:       cmdOpen.Enabled = False
4120:       cmdSave.Enabled = False
4130:       cmdPrint.Enabled = False
4140:       lblValues.Visible = False
         End If

4150:    If Not AvailFunct(1) Then
4170:       CheckBox1.Enabled = False
         End If
4180:    If Not setupWizIsOn Then
            pBarAdd(10, SplashScreen1.SplashProgressBar)
         End If
      Catch ex As Exception
         WriteLog("Form1.New / try #2" & ex.StackTrace & vbNewLine & ex.Message, logmode, Err.Number, Err.Erl, True)
         Me.Visible = True
      End Try

      ' Third stage; its Finally starts Timer5min with a 60000 ms interval even when the stage
      ' fails.
      Try
5000:    WriteLog("New: Try #3...", 900, 0, 0, True)
5010:    SaveFileDialog1.InitialDirectory = MyDocFolder
5020:    WriteLog("MYDocFolder done:" & MyDocFolder, 900, 0, 0, True)
         WriteLog("Timer5 enabled done", 900, 0, 0, True)

5080:    If Not setupWizIsOn Then
            pBarAdd(5, SplashScreen1.SplashProgressBar)
         End If
      Catch ex As Exception
         WriteLog("Form1.New / try #3" & ex.StackTrace & vbNewLine & ex.Message, logmode, Err.Number, Err.Erl, True)
         Me.Visible = True
      Finally
5090:    Timer5min.Interval = 60000
5100:    Timer5min.Enabled = True
      End Try

      ' Fourth stage: marks changes as allowed, logs each argument and prepends St(71) to the
      ' graphic file filters; the Finally requests a generation-1 garbage collection.
      Try
6000:    WriteLog("New: Try #4...", 900, 0, 0, True)
         Dim i As Integer = 0
6010:    Application.DoEvents()
6020:    ChgIsFree = True

         For i = 0 To UBound(cmdArgs)
6030:       WriteLog("CommandLine: " & cmdArgs(i), 10, 0, 0, True)
         Next i
6040:    stdFileFilter = "Amsler-Krüger-Field (*.akf)|*.akf|all files (*.*)|*.*"
6050:    GraphFilter = St(71) & GraphFilter
6060:    GraphFilter_pdfFilter = St(71) & GraphFilter_pdfFilter
6070:    If Not setupWizIsOn Then
            pBarAdd(5, SplashScreen1.SplashProgressBar)
         End If
      Catch ex As Exception
6080:    WriteLog("Form1.New / try #4" & ex.StackTrace & vbNewLine & ex.Message, logmode, Err.Number, Err.Erl, True)
6090:    Me.Visible = True
      Finally
6100:    GC.Collect(1)
      End Try

      ' Fifth stage: a FileSystemWatcher on MyDocFolder reports name, attribute and last-write
      ' changes; Changed, Created and Deleted go to watchlog and Renamed goes to logrename.
      ' Without a SynchronizingObject, these handlers run on thread-pool threads, not on the UI
      ' thread.
      Try
7000:    WriteLog("New: Try #5...", 900, 0, 0, True)

7140:    If Not setupWizIsOn Then
            pBarAdd(5, SplashScreen1.SplashProgressBar)
         End If

7200:    watchfolder = New System.IO.FileSystemWatcher()
7210:    watchfolder.Path = MyDocFolder
7220:    watchfolder.NotifyFilter = watchfolder.NotifyFilter Or System.IO.NotifyFilters.FileName
7230:    watchfolder.NotifyFilter = watchfolder.NotifyFilter Or System.IO.NotifyFilters.Attributes
7235:    watchfolder.NotifyFilter = watchfolder.NotifyFilter Or System.IO.NotifyFilters.LastWrite
7240:    AddHandler watchfolder.Changed, AddressOf watchlog
7250:    AddHandler watchfolder.Created, AddressOf watchlog
7260:    AddHandler watchfolder.Deleted, AddressOf watchlog
7270:    AddHandler watchfolder.Renamed, AddressOf logrename
7280:    watchfolder.EnableRaisingEvents = True
         WriteLog("Watchfolder done", 900, 0, 0, True)

7290:    If Not setupWizIsOn Then
            pBarAdd(5, SplashScreen1.SplashProgressBar)
         End If
7300:    Dim theGraphics = PBLogoMellano.CreateGraphics()
         theGraphics.Dispose()
7310:    Dim ImageX As New Bitmap(My.Resources.mellano_logo_01)
7320:    PBLogoMellano.BackColor = System.Drawing.Color.Transparent
7330:    PBLogoMellano.Image = ImageX

7340:    If Not setupWizIsOn Then
            pBarAdd(5, SplashScreen1.SplashProgressBar)
         End If
7350:    initPatient(False, "")
7360:    If Not setupWizIsOn Then
            pBarAdd(5, SplashScreen1.SplashProgressBar)
         End If

7370:    SetChangeControls(Me, False)

7380:    If Not setupWizIsOn Then
            pBarAdd(5, SplashScreen1.SplashProgressBar)
         End If
      Catch ex As Exception
         WriteLog("Form1.New / try #5: " & ex.StackTrace & vbNewLine & ex.Message, logmode, Err.Number, Err.Erl, True)
         Me.Visible = True
      End Try

8000: HasChanged = False
8010: cmdSave.Enabled = HasChanged
8020: Me.AllowDrop = True

8030: WriteToIniFile(localinifile, "System", "CurVersion", clsUpdate.GetAssemblyVersion(), 3, False, "", 0)

      ' Before this stage the form is marked unchanged, drag and drop is allowed, and CurVersion
      ' is set to the running assembly version, so the next start no longer treats it as a new
      ' version. Here gemessenTimerVal is in seconds: 30 gives a 30000 ms interval.
      Try
8040:    ScreenMousePointer(Me, MousePointer.hourglass)
8050:    WriteLog("Form1.new.Try #6 start", 900, 0, 0, True)
8060:    readImpMsgThread("pro")
         WriteLog("Form1.new.ReadImportantMessage done", 900, 0, 0, True)
8080:    gemessenTimer.Interval = gemessenTimerVal * 1000
         WriteLog("Form1.new.gemessenTimerinterval done:" & (gemessenTimerVal * 1000), 900, 0, 0, True)
         ScreenMousePointer(Me, MousePointer.normal)
8090:    If Not setupWizIsOn Then
            pBarAdd(5, SplashScreen1.SplashProgressBar)
         End If

      Catch ex As Exception
         WriteLog("Form1.New / try #6" & ex.StackTrace & vbNewLine & ex.Message, logmode, Err.Number, Err.Erl, True)
      Finally
         If Not setupWizIsOn Then
            WriteLog("Form1.New.setupWizIsOn #1 = false", 900, 0, 0, True)
            pBarAdd(5, SplashScreen1.SplashProgressBar)
         End If
         ' Later message boxes use the form active at this point as their owner; ActiveForm is
         ' Nothing when no form of the application is active.
         MsgBoxO = ActiveForm
      End Try

      ' Seventh stage: after an update, the help PDF in the document folder is deleted, and with
      ' the serial feature the patient list and the last patient are restored using aesKey.
      Try
         If NewVersionFirstRun Then
            WriteLog("Form1.New.NewVersionFirstRun = true", 900, 0, 0, True)
8100:       Kill_(MyDocFolder & "LANLETRA-Professional" & help_ext & ".pdf", 3, True)
         End If

8110:    If AvailFunct(0) Then
8115:       If countFilesInFolder(MyDocFolder, "*.akf") > 0 Then
               ' Patient names are read from PatNamesFile with aesKey in text form as the key; if
               ' the list is still Nothing afterwards, GetAllPatientenNamen builds it.
               WriteLog("Form1.New.countFilesInFolder > 0", 900, 0, 0, True)
8120:          If Patienten Is Nothing Then
8125:             Patienten = GetTextFile2Array(PatNamesFile, 8, clsCrypto.Byte2Txt(aesKey))
8130:             clrTextArray(Patienten)
8131:             If Patienten Is Nothing Then
8132:                WriteLog("Form1.New ModLANLETRA.Patienten = nothing", 900, 0, 0, True)
                  Else
8133:                WriteLog("Form1.New ModLANLETRA.Patienten = " & Patienten.Count, 900, 0, 0, True)
                  End If
               End If
8140:          If Patienten Is Nothing Then
                  GetAllPatientenNamen(True, True)
               End If
            End If
            If AmIMaster() Then            'für alle, die nicht ans NET angeschlossen sind
8145:          cleanMeasureFileLocks(ToolStripProgressBar1, ToolStripStatusLabel1)
8150:          WriteLog("Form1.New cleanMeasureFileLocks done", 900, 0, 0, True)
            End If
8160:       WriteLog("Form1.New AmIMaster done", 900, 0, 0, True)

8190:       If Not setupWizIsOn Then
8200:          WriteLog("Form1.New.setupWizIsOn #2 = false", 900, 0, 0, True)
8210:          pBarAdd(5, SplashScreen1.SplashProgressBar)
            End If

8220:       Dim lastPat As String = ReadFromIniFile(localinifile, "View", "LastPat", "", IniRetVal.Text, clsCrypto.Byte2Txt(aesKey), 0)
8230:       If lastPat.Length > 0 Then
               ' The last patient, stored encrypted with aesKey in the local ini, is selected in
               ' the combo and searched in TreeView1. If it is not found, the first node is
               ' selected, and unless ShowTreeviewPerm is set, the search texts show that node.
               WriteLog("Do LastPatName", 1100, 0, 0, True)
8240:          chgCmbPatname(Me, lastPat)
8245:          If Not Me.TreeView1 Is Nothing Then
8250:             If Not FindnSelectNode(TreeView1, lastPat, False, CompareMethod.Text, 0, False) Then
8252:                If Not TreeView1.Nodes Is Nothing Then
8260:                   If TreeView1.Nodes.Count > 0 Then
8270:                      TreeView1.SelectedNode = TreeView1.Nodes(0)
8280:                      If Not ShowTreeviewPerm Then
8290:                         Me.Text2.Text = TreeView1.SelectedNode.Text
8300:                         cmbSuchtext.Text = TreeView1.SelectedNode.Text
                           End If
                        End If
                     End If
                  Else
8310:                If Not ShowTreeviewPerm Then
8320:                   Me.Text2.Text = lastPat
8330:                   Me.cmbSuchtext.Text = lastPat
                     End If
                  End If
               End If
               WriteLog("Done LastPatName", 1100, 0, 0, True)
            End If

            ' Feature 2 needs the first format folder in the document folder; when it is missing
            ' there but present in the program folder, it is copied over, and then the graphics
            ' are loaded.
            If AvailFunct(2) Then
               If Not FolderEx(MyDocFolder & macuFolder1) Then
                  If FolderEx(App_Path() & macuFolder1) Then
                     CreateDir(MyDocFolder & macuFolder1)
                     CopyFolder(App_Path() & macuFolder1, MyDocFolder & macuFolder1)
                  End If
               End If
               getGraphicsMacuFix(Me)
            End If

         End If

      Catch ex As Exception
         ' The Finally always runs: the form is made unchangeable, SetupDone, lastMyDocFolder and
         ' lastMyDocFolderLocal are written, and the user is marked online in the chat ini.
         ' Afterwards the tab for PrgMode is clicked, falling back to the first tab when its
         ' button is Nothing, e.g. PrgMode 3 without feature 2; PrgMode must lie between 1 and 3.
         ' A .akf file given as an argument is opened last.
         WriteLog("Form1.New Try #7: " & ex.StackTrace & vbNewLine & ex.Message, logmode, ex.HResult, Err.Erl, True)
      Finally
8340:    setnotChangeable(True, Me)
8350:    WriteLog("Form1.New setnotChangable done", 900, 0, 0, True)

8460:    WriteToIniFile(localinifile, "System", "SetupDone", "1", 3, False, "", 0)
8470:    WriteToIniFile(localinifile, "System", "lastMyDocFolder", MyDocFolder, 3, False, "", 0)
8480:    WriteToIniFile(localinifile, "System", "lastMyDocFolderLocal", MyDocFolderLocal, 3, False, "", 0)
8490:    Call WriteToIniFile(ChatFileIni, "Members", CurrentUserAndHost, "online", 3, False, "", 0)
      End Try
8500: If Not setupWizIsOn Then
8510:    SplashScreen1.Close()
      End If
8520: If TouchScreen Then
8530:    ShowTrackBarWin()
      End If

8570: Me.Enabled = True
8580: Me.Focus()
8600: myTabButton(If(myTabButton(PrgMode - 1) Is Nothing, 0, PrgMode - 1)).PerformClick()
      ' An exam given on the command line is loaded once the start has reset the exam and the patient.
5050:    If GetFileExt(argline, True, True) = ".akf" Then
5060:       If Not loadFile(Me, GetLongPath(argline), 0, "", "", False) Then
5070:          MsgBox_(mellanoFontMSG, St(354) & vbLf & GetFileName(argline, True, "\", False, 0), Me, MessageBoxButtons.OK, " ", MessageBoxIcon.Error, 0)
         End If
      End If
   End Sub

End Class
