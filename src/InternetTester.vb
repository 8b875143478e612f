' Checks whether a host answers a ping, either blocking through Test or in the background through
' TestAsync. All instances share one Ping object. Background results arrive in the shared
' PingCompleted handler, which stores them in clsNetwork.InetAvail instead of returning them.
' CancelAsyncTest stops a pending background ping on that same object.
Imports System.ComponentModel
Imports System.Net.NetworkInformation
Imports System.Timers

Partial Public Class clsNetwork
Public Class InternetTester
    Public Shared WithEvents pinger As Ping = New Ping()

    Public Shared Event Checkfinished(sender As Object, e As InternetCheckerEventArgs)

    ''' <param name="maxwait">Timespan in milliseconds the ping waits for a reply</param>
    Public Sub TestAsync(url As String, maxwait As Integer)
        BasicFunc.WriteLog("Do clsNetwork.InternetTester.TestAsync: ", 1100, 0, 0, True)
        If pinger Is Nothing Then
            pinger = New Ping()
        End If
        pinger.SendAsync(url, maxwait, Nothing)
    End Sub

    Public Shared Sub pinger_PingCompleted(sender As Object, e As PingCompletedEventArgs) Handles pinger.PingCompleted
        BasicFunc.WriteLog("Do clsNetwork.InternetTester.pinger_PingCompleted: ", 1100, 0, 0, True)
        Try
            ' A missing reply is treated as no connection.
            If IsNothing(e.Reply) Then
                clsNetwork.InetAvail = False
            Else
                clsNetwork.InetAvail = e.Reply.Status = IPStatus.Success
            End If
            BasicFunc.WriteLog("Internet (avail./async): " & clsNetwork.InetAvail, 0, 0, 0, True)
        Catch ex As Exception
            BasicFunc.WriteLog("pinger_PingCompleted: " & ex.StackTrace & vbNewLine & ex.Message, BasicFunc.logmode, 0, 0, True)
        End Try
    End Sub

    Public Sub CancelAsyncTest()
        BasicFunc.WriteLog("Do clsNetwork.InternetTester.CancelAsyncTest: ", 1100, 0, 0, True)
        pinger.SendAsyncCancel()
    End Sub

    Public Function Test(url As String, maxwait As Integer) As Boolean
        Try
            Dim _Reply As PingReply
            ' Send throws while an async ping is still pending on the shared Ping. The Catch then
            ' returns False, as it does for any other failure.
            _Reply = pinger.Send(url, maxwait)
            If _Reply.Status = IPStatus.Success Then
                Return True
            Else
                Return False
            End If
        Catch
            Return False
        End Try
    End Function

End Class
End Class

Public Class InternetCheckerEventArgs
    Inherits EventArgs
    Private _IsAvailable As Boolean

    Public ReadOnly Property IsAvailable As Boolean
        Get
            Return _IsAvailable
        End Get
    End Property

    ''' <summary>
    ''' The availability value is set only here, so it cannot change after construction.
    ''' </summary>
    Public Sub New(isavailable As Boolean)
        _IsAvailable = isavailable
    End Sub
End Class
