Public Class LanguageTests

    Private Shared Function TempIni() As String
        Return Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".ini")
    End Function

    ' The shipped Languages.xml, read by GetLanguage as Form1.New does (LanguagesPath =
    ' App_Path), gives the captions and tool tips Form1_SetLanguage sets, and the settings list.
    <Fact>
    Public Sub GetLanguageLoadsTheShippedTexts()
        localinifile = TempIni()
        LanguagesPath = App_Path()
        GetLanguage(St, Sh, Nothing, "", "", Nothing)

        Assert.Equal("english", CurrLanguage)
        Assert.Equal("Save", St(58))
        Assert.Equal("Open", St(59))
        Assert.Equal("Print", St(60))
        Assert.Equal("Left eye", St(20))
        Assert.Equal("Save the exam", Sh(42))
        Assert.False(right2left)
        Assert.Equal("", help_ext)
        ' Entry 0 is the automatic choice, then the languages of the file.
        Assert.Equal("automatic|Automatic", AvailLanguages(0))
        Assert.Equal("english|English", AvailLanguages(1))
        Assert.Equal("", AvailLanguages(2))
    End Sub

    ' The setup wizard's list names English (with one spare slot for its shift), sets the
    ' stored language, and the settings dialog finds the file of that language (Languages<help_ext>.xml).
    <Fact>
    Public Sub AvailLanguagesListEnglish()
        localinifile = TempIni()
        WriteToIniFile(localinifile, "View", "Language", "english",,,, 0)
        LanguagesPath = App_Path()
        CurrLanguage = ""
        Dim lng() As String = getAvailLanguages(LanguagesPath & "Languages.xml", True, Nothing, True)
        Assert.Equal(2, lng.Length)
        Assert.Equal("english|English", lng(0))
        Assert.Equal("english", CurrLanguage)

        Dim ext As String = "x"
        Assert.False(getLanguageValues("english", ext, ""))
        Assert.True(FileEx(LanguagesPath & "Languages" & ext & ".xml", False))
        Assert.False(getFontDirection(LanguagesPath & "Languages.xml", "automatic"))
    End Sub

    ' The data files lie in the data folder, the auto-login file on this machine.
    <Fact>
    Public Sub SetFilesNFolderDerivesThePaths()
        MyDocFolder = "/data/LANLETRA-Dateien\"
        MyDocFolderLocal = "/home/u/LANLETRA-Dateien\"
        setFilesNFolder()
        ' Properties.Save looks for the vault of a new data folder as <folder>Tresor.aes.
        Assert.Equal(MyDocFolder & "Tresor.aes", MyAESTresor)
        Assert.Equal(MyDocFolder & "Net.ini", NETini)
        Assert.Equal(MyDocFolder & "OCT.ini", OCTini)
        For Each f As String In {StammDatenFile, AccFile, PatNamesFile, PatDBFile, Hideini, Treeini, ChatFileIni,
                                 localChatFile, TreeViewBackupFile, TreeViewStammBackupFile, TreeViewLockFile,
                                 PrivateKeyFile, PublicKeyFile, myPubKeyFile, HistoryFolder}
            Assert.StartsWith(MyDocFolder, f)
            Assert.True(f.Length > MyDocFolder.Length)
        Next
        Assert.EndsWith("\", HistoryFolder)
        Assert.StartsWith(MyDocFolderLocal, AutoLoginFile)
    End Sub

    ' MyDeli joins two parts as EF BF BA five times; RSAAttached finds the end of that marker.
    <Fact>
    Public Sub MyDeliMarksTheAttachedPart()
        Dim a As String = Path.GetTempFileName(), b As String = Path.GetTempFileName(), o As String = Path.GetTempFileName()
        File.WriteAllBytes(a, {1, 2, 3, 4})
        File.WriteAllBytes(b, {9, 9, 9, 9, 9})
        Assert.True(AssembleFiles(a, b, o))
        Assert.Equal(4 + 15, RSAAttached(File.ReadAllBytes(o)))
    End Sub

    ' What the settings dialog and the calibration store is what ReadIniValues reads.
    <Fact>
    Public Sub SettingsAreReadWhereTheyAreWritten()
        localinifile = TempIni()
        iniFile = TempIni()
        WriteToIniFile(localinifile, "View", "ShowAllinTree", "True",,,, 0)
        WriteToIniFile(localinifile, "System", "MyIMAPTlsSSLVers", "0",,,, 0)
        ' Calibration for all stations: frmCalibrate's Yes writes the shared file.
        WriteToIniFile(iniFile, "System", "MouseCalibration", "5,-7", 3L, False, "", 0)
        ReadIniValues()
        Assert.True(ShowAllFiles)
        Assert.Equal(0, MyIMAPTlsSSLVers)
        Assert.Equal(5, MouseCalibX)
        Assert.Equal(-7, MouseCalibY)
        Assert.Equal(System.Drawing.Drawing2D.SmoothingMode.HighQuality, SmoothMode)
        Assert.Equal(System.Drawing.Drawing2D.SmoothingMode.AntiAlias, getAliasingMode("AntiAlias"))
    End Sub

End Class
