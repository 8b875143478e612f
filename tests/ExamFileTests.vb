' Tests exam storage without starting the whole program. Each test gets a fresh temp folder from
' NewDir. SetUp then points the program's module globals at that folder: data folders, ini files,
' key and licence flag. xUnit builds a new instance per test and calls Dispose after it, which
' closes the licence again. The three tests save and reload an exam, where a wrong key must fail;
' store and reload the patient tree and its record file; and back up the data folder as a zip and
' restore it elsewhere.
Imports System.Reflection

Public Class ExamFileTests
    Implements IDisposable

    ' SetUp opens the licence and points the program at a folder of its own: the program that the later
    ' tests start must not find that.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Dispose resets only these three of SetUp's settings; folder paths, ini files and aesKey
        ' stay as the last test left them.
        ModLANLETRA.AvailFunct(0) = False
        noAbrechnung = False
        ignoreNetwork = False
    End Sub

    ''' <summary>
    ''' Both keys are 32 UTF-8 bytes and differ, so anything written with Key1 must be rejected when
    ''' read with Key2.
    ''' </summary>
    Private Shared ReadOnly Key1 As Byte() = System.Text.Encoding.UTF8.GetBytes("exam-test-key-0123456789abcdefgh")
    Private Shared ReadOnly Key2 As Byte() = System.Text.Encoding.UTF8.GetBytes("another-key-9876543210zyxwvutsrq")

    ' Form1.New runs the whole start-up (splash, licence, data folder, network, WPF control), so
    ' the form is built without it: an uninitialised Form1, the Form base constructor run on it,
    ' then Form1's own InitializeComponent for its controls.
    Private Shared Function BareForm1() As Form1
        ' GetUninitializedObject runs no constructor and no field initialiser of Form1, so only
        ' what InitializeComponent creates exists on this form.
        Dim frm As Form1 = CType(Runtime.Serialization.FormatterServices.GetUninitializedObject(GetType(Form1)), Form1)
        GetType(Form).GetConstructor(Type.EmptyTypes).Invoke(frm, Nothing)
        GetType(Form1).GetMethod("InitializeComponent", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(frm, Nothing)
        Return frm
    End Function

    Private Shared Function NewDir() As String
        Dim d As String = Path.Combine(Path.GetTempPath(), "examtest_" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(d)
        ' The trailing separator lets callers append file names directly, as in dir & "test.ini".
        Return d & Path.DirectorySeparatorChar
    End Function

    ''' <summary>
    ''' Both document folders point at the same temp folder, so every file the program writes during
    ''' the test lands there.
    ''' </summary>
    Private Shared Sub SetUp(dir As String)
        ModLANLETRA.AvailFunct(0) = True
        UserVersion = "S"
        noAbrechnung = True
        ignoreNetwork = True
        MyAESTresor = ""
        MyDocFolder = dir
        MyDocFolderLocal = dir
        iniFile = dir & "test.ini"
        localinifile = dir & "local.ini"
        aesKey = Key1
        saveActive = False
        loadActive = False
    End Sub

    <Fact>
    Public Sub SavedExamReadsBackAndOnlyWithItsKey()
        Dim dir As String = NewDir()
        SetUp(dir)
        Dim frm As Form1 = BareForm1()
        Dim fiNa As String = dir & "Muster_exam.akf"
        ' The Amsler arrays are sized first, since the cells below are written by index.
        redimAmslerField(AnzFelder)
        AmslerBezierFeldHlA(2, 3, 1) = New Point(11, 12)
        AmslerBezierFeldVrA(4, 5, 2) = New Point(21, 22)
        scotomaLA(0, 0) = 100 : scotomaLA(0, 2) = 30 : scotomaLA(0, 4) = 15
        scotomaRA_Meta(1, 1) = 77
        frm.RTB1.Text = "Bemerkung eins"
        frm.cmbPatient.Text = "Muster, Max"

        Assert.True(SaveFile(frm, "Muster, Max", fiNa, True, False, "Muster, Max", False, "", False))

        ' Every saved value is cleared here, so the asserts after loading can only pass if
        ' loadFile read them from the file.
        AmslerBezierFeldHlA(2, 3, 1) = Point.Empty
        AmslerBezierFeldVrA(4, 5, 2) = Point.Empty
        scotomaLA(0, 0) = 0 : scotomaLA(0, 2) = 0 : scotomaLA(0, 4) = 0
        scotomaRA_Meta(1, 1) = 0
        frm.RTB1.Text = ""

        aesKey = Key2
        ' The failed load must leave the arrays untouched: scotomaLA(0, 0) stays at its cleared 0,
        ' not the saved 100.
        Assert.False(loadFile(frm, fiNa))
        Assert.Equal(0, scotomaLA(0, 0))

        aesKey = Key1
        Dim patName As String = ""
        Assert.True(loadFile(frm, fiNa, 0, "", patName, False))
        Assert.Equal(New Point(11, 12), AmslerBezierFeldHlA(2, 3, 1))
        Assert.Equal(New Point(21, 22), AmslerBezierFeldVrA(4, 5, 2))
        Assert.Equal(100, scotomaLA(0, 0))
        Assert.Equal(30, scotomaLA(0, 2))
        Assert.Equal(15, scotomaLA(0, 4))
        Assert.Equal(77, scotomaRA_Meta(1, 1))
        Assert.Equal("Bemerkung eins", frm.RTB1.Text.Trim)
        Assert.Equal("Muster, Max", patName)
        Assert.Equal(fiNa, LastLoadFiNa)
    End Sub

    <Fact>
    Public Sub TreeAndRecordStoreRoundTrip()
        Dim dir As String = NewDir()
        SetUp(dir)
        TreeViewBackupFile = dir & "tree.bak"
        PatDBFile = dir & "pat.db"
        Dim tv As New TreeView
        Dim il As New ImageList
        Dim pat As TreeNode = tv.Nodes.Add("Muster, Max")
        pat.Tag = "17"
        Dim exam As TreeNode = pat.Nodes.Add("01.02.2026 10:11:12")
        exam.Tag = "Muster_exam.akf"
        exam.Nodes.Add("R: 0,5 / 1,2")
        ' ReDim TView(1) gives slots 0 and 1, but TViewLastrec = 1 marks only slot 0 as used.
        ReDim TView(1)
        TView(0) = initTViewData("17", New Date(2026, 2, 1), 2, 1.5, 0.25, 0, 0, 3, 0, 0, 1, "Muster", "Max", "Muster_exam.akf", "")
        TViewLastrec = 1

        ' The later reads of TreeViewBackupFile and PatDBFile show that this call writes both the
        ' tree and the records.
        Assert.True(unlockNetTreeview(tv, il, 20))

        Dim tv2 As New TreeView
        Assert.Equal("", TreeviewLoad(tv2, TreeViewBackupFile, aesKey, il, tv.Font, 20, True))
        Assert.Equal("Muster, Max", tv2.Nodes(0).Text)
        Assert.Equal("17", CStr(tv2.Nodes(0).Tag))
        Assert.Equal("Muster_exam.akf", CStr(tv2.Nodes(0).Nodes(0).Tag))
        Assert.Equal("R: 0,5 / 1,2", tv2.Nodes(0).Nodes(0).Nodes(0).Text)
        ' A wrong key yields a non-empty message, and the tree loaded before keeps its single
        ' patient node.
        Assert.NotEqual("", TreeviewLoad(tv2, TreeViewBackupFile, Key2, il, tv.Font, 20, True))
        Assert.Equal(1, tv2.Nodes.Count)

        ' With TView cleared, GetTViewData has to rebuild the records and TViewLastrec from
        ' PatDBFile alone.
        TView = Nothing
        Assert.True(GetTViewData(Nothing, Nothing))
        Assert.Equal(1, TViewLastrec)
        Assert.Equal("Muster", TView(0).PatName)
        Assert.Equal(1.5, TView(0).MetaGes)
        Assert.Equal(New Date(2026, 2, 1), TView(0).MessDate)
    End Sub

    <Fact>
    Public Sub BackupArchiveRestoresTheDataFolder()
        Dim dir As String = NewDir()
        SetUp(dir)
        Dim frm As Form1 = BareForm1()
        Directory.CreateDirectory(dir & "sub")
        File.WriteAllText(dir & "a.akf", "exam a")
        File.WriteAllText(Path.Combine(dir & "sub", "b.txt"), "note b")
        Dim bak As String = NewDir()

        backItUp(frm, bak)

        ' The archive is searched in subfolders too, and exactly one backup zip must exist.
        Dim zips() As String = Directory.GetFiles(bak, "*Backup_DATA_*.zip", SearchOption.AllDirectories)
        Assert.Single(zips)
        Dim restored As String = NewDir()
        ' restored ends with a separator, so its files are addressed as restored & "a.akf".
        Assert.True(getFilesFromArchiv(zips(0), restored, Nothing, frm, True))
        Assert.Equal("exam a", File.ReadAllText(restored & "a.akf"))
        Assert.Equal("note b", File.ReadAllText(Path.Combine(restored & "sub", "b.txt")))
    End Sub

End Class
