Imports System.Threading
Imports Xunit.Abstractions

<Assembly: TestCollectionOrderer("LanletraTests.ProgramLast", "LanletraTests")>

' Starts the program once for the whole test run as its users start it: Form1.New and Application.Run on a
' UI thread of its own (.ci/run gives the test run a fresh HOME, so the data folder is new). The unlicensed start
' opens the licence dialog modally; the closer answers each modal window that a test did not ask for.
' Tests run code on the program's thread through OnUi. Classes that use it belong to the collection "Program",
' which runs after all others: the tests on module level then never race the running program's drawing.
Public Module ProgramStart
    Private mainWindow As Form1
    Private ReadOnly ready As New ManualResetEvent(False)
    Private startError As Exception
    Private programThread As Thread
    Private ReadOnly startLock As New Object
    ''' <summary>Titles of the modal windows the closer answered, in order.</summary>
    Public ReadOnly ClosedDialogs As New List(Of String)
    ''' <summary>While True, the closer leaves modal windows open (a test drives them itself).</summary>
    Public KeepDialogs As Boolean = False

    Public Function Window() As Form1
        SyncLock startLock
            If programThread Is Nothing Then
                programThread = New Thread(AddressOf RunProgram)
                programThread.SetApartmentState(ApartmentState.STA)
                programThread.IsBackground = True
                programThread.Start()
                AddHandler AppDomain.CurrentDomain.DomainUnload, AddressOf StopProgram
            End If
        End SyncLock
        ready.WaitOne(TimeSpan.FromMinutes(3))
        If startError IsNot Nothing Then Throw New Exception("program start failed", startError)
        Return mainWindow
    End Function

    Private Sub RunProgram()
        Dim closer As New System.Windows.Forms.Timer With {.Interval = 500}
        AddHandler closer.Tick, AddressOf CloseDialogs
        closer.Start()
        Try
            ' The default instance, as the program's own start makes it (MainForm = Form1): code that says Form1 reaches this window.
            Dim f As Form1 = WindowsApplication1.My.MyProject.Forms.Form1
            ' Form1.New shows the window itself (its Shown comes before the constructor returns), so the first
            ' idle moment of the message loop says it is up.
            mainWindow = f
            AddHandler Application.Idle, AddressOf Started
            Application.Run(f)
        Catch ex As Exception
            startError = ex
            ready.Set()
        End Try
    End Sub

    ' At the end of the run the program's message loop is ended: Mono can't unload the test domain while a
    ' thread waits in X's poll.
    Private Sub StopProgram(sender As Object, e As EventArgs)
        KeepDialogs = False
        If mainWindow IsNot Nothing AndAlso mainWindow.IsHandleCreated Then mainWindow.BeginInvoke(Sub() Application.ExitThread())
        programThread.Join(10000)
    End Sub

    Private Sub Started(sender As Object, e As EventArgs)
        RemoveHandler Application.Idle, AddressOf Started
        ready.Set()
    End Sub

    Private Sub CloseDialogs(sender As Object, e As EventArgs)
        If KeepDialogs Then Return
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If f.Modal Then
                SyncLock ClosedDialogs
                    ClosedDialogs.Add(f.GetType().Name & ": " & f.Text)
                End SyncLock
                f.DialogResult = DialogResult.Cancel
                f.Close()
            End If
        Next
    End Sub

    ' Starts a handler that opens a modal window on the program's thread, waits for a window of type T,
    ' lets drive() work on it and waits until the handler has returned (later windows get the closer).
    Public Sub WithModal(Of T As Form)(start As Action, drive As Action(Of T))
        Dim frm = ProgramStart.Window()
        Dim done As New ManualResetEvent(False)
        ProgramStart.KeepDialogs = True
        Try
            frm.BeginInvoke(Sub()
                                Try
                                    start()
                                Finally
                                    done.Set()
                                End Try
                            End Sub)
            Dim dlg As T = Nothing
            For i As Integer = 1 To 100
                dlg = OnUi(Function() Application.OpenForms.OfType(Of T)().FirstOrDefault(Function(f) f.Visible AndAlso f.Modal))
                If dlg IsNot Nothing Then Exit For
                Thread.Sleep(200)
            Next
            Assert.NotNull(dlg)
            Thread.Sleep(1500)
            OnUi(Sub() drive(dlg))
            ProgramStart.KeepDialogs = False
            Assert.True(done.WaitOne(60000))
        Finally
            ProgramStart.KeepDialogs = False
        End Try
    End Sub

    ''' <summary>Runs work on the program's UI thread and returns its result.</summary>
    Public Function OnUi(Of T)(work As Func(Of T)) As T
        Return CType(Window().Invoke(work), T)
    End Function

    Public Sub OnUi(work As Action)
        Window().Invoke(work)
    End Sub
End Module

Public Class ProgramLast
    Implements ITestCollectionOrderer

    Public Function OrderTestCollections(testCollections As IEnumerable(Of ITestCollection)) As IEnumerable(Of ITestCollection) Implements ITestCollectionOrderer.OrderTestCollections
        Return testCollections.OrderBy(Function(c) If(c.DisplayName = "Program", 1, 0)).ToList()
    End Function
End Class
