Imports System.Threading

' Starts the program once for the whole test run as its users start it: Form1.New and Application.Run on a
' UI thread of its own (.ci/run gives the test run a fresh HOME, so the data folder is new). The unlicensed start
' opens the licence dialog modally; the closer answers each modal window that a test did not ask for.
' Tests run code on the program's thread through OnUi.
Public Module ProgramStart
    Private mainWindow As Form1
    Private ReadOnly ready As New ManualResetEvent(False)
    Private startError As Exception
    Private ReadOnly startLock As New Object
    ''' <summary>Titles of the modal windows the closer answered, in order.</summary>
    Public ReadOnly ClosedDialogs As New List(Of String)
    ''' <summary>While True, the closer leaves modal windows open (a test drives them itself).</summary>
    Public KeepDialogs As Boolean = False

    Public Function Window() As Form1
        SyncLock startLock
            If mainWindow Is Nothing AndAlso startError Is Nothing Then
                Dim t As New Thread(AddressOf RunProgram)
                t.SetApartmentState(ApartmentState.STA)
                t.IsBackground = True
                t.Start()
                ready.WaitOne(TimeSpan.FromMinutes(3))
            End If
        End SyncLock
        If startError IsNot Nothing Then Throw New Exception("program start failed", startError)
        Return mainWindow
    End Function

    Private Sub RunProgram()
        Dim closer As New System.Windows.Forms.Timer With {.Interval = 500}
        AddHandler closer.Tick, AddressOf CloseDialogs
        closer.Start()
        Try
            Dim f As New Form1()
            AddHandler f.Shown, Sub()
                                    mainWindow = f
                                    ready.Set()
                                End Sub
            Application.Run(f)
        Catch ex As Exception
            startError = ex
            ready.Set()
        End Try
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

    ''' <summary>Runs work on the program's UI thread and returns its result.</summary>
    Public Function OnUi(Of T)(work As Func(Of T)) As T
        Return CType(Window().Invoke(work), T)
    End Function

    Public Sub OnUi(work As Action)
        Window().Invoke(work)
    End Sub
End Module
