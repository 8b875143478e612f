Imports System.IO
Imports System.IO.Ports

''' <summary>
''' Serial devices on USB: the list of serial ports (GSM modem) and the viewing-distance sensor.
''' The sensor talks at 9600 baud, 8N1, lines ending in CR LF: "ID?" is answered with a line
''' beginning "DIST", "D?" with the distance in millimetres as "D=452".
''' </summary>
Public Class clsUSB

    Private Const DistIdQuery As String = "ID?"
    Private Const DistIdAnswer As String = "DIST"
    Private Const DistQuery As String = "D?"
    Private Const DistAnswer As String = "D="
    Private Const ReadTimeoutMs As Integer = 500

    Private Shared devWatcher As FileSystemWatcher

    ''' <summary>
    ''' The serial ports of this machine, joined by dataDelim. The virtual consoles (/dev/ttyN)
    ''' that Mono lists when no serial port exists are left out.
    ''' </summary>
    Public Shared Function rtvComPorts() As String
        Return String.Join(dataDelim, ComPorts())
    End Function

    Private Shared Function ComPorts() As String()
        Return SerialPort.GetPortNames().Where(Function(p) Not Text.RegularExpressions.Regex.IsMatch(p, "^/dev/tty\d*$")).ToArray()
    End Function

    ''' <summary>
    ''' Looks for the distance sensor on every serial port. True and its port in ComPort when
    ''' found, else False and "".
    ''' </summary>
    Public Shared Function GetDEVComPort(ByRef ComPort As String) As Boolean
        For Each p As String In ComPorts()
            If isDistanceDevAvail(p, 1) Then
                ComPort = p
                Return True
            End If
        Next
        ComPort = ""
        Return False
    End Function

    ''' <summary>
    ''' True when the distance sensor answers on ComPort, asked up to Versuche times.
    ''' </summary>
    Public Shared Function isDistanceDevAvail(ByVal ComPort As String, Optional ByVal Versuche As Integer = 1) As Boolean
        For i As Integer = 1 To Versuche
            If Ask(ComPort, DistIdQuery, 1)(0).StartsWith(DistIdAnswer) Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Distance from the sensor on ComPort, the mean of Messungen readings, in the unit the
    ''' program shows (cm, inches when bDistincm is False). 0 when the sensor gives no reading.
    ''' </summary>
    Public Shared Function GetDistance(ByVal ComPort As String, Optional ByVal Messungen As Integer = 1) As Double
        Dim sum As Double = 0
        Dim n As Integer = 0
        For Each a As String In Ask(ComPort, DistQuery, Messungen)
            If a.StartsWith(DistAnswer) Then
                sum += Val(a.Substring(DistAnswer.Length))
                n += 1
            End If
        Next
        If n = 0 Then Return 0
        Dim cm As Double = sum / n / 10
        If Not bDistincm Then Return cm / cm1Zoll
        Return cm
    End Function

    ''' <summary>
    ''' Sends Frage Anzahl times and gives the answer lines ("" for each one not answered).
    ''' </summary>
    Private Shared Function Ask(ByVal ComPort As String, ByVal Frage As String, ByVal Anzahl As Integer) As String()
        Dim ret(Math.Max(Anzahl, 1) - 1) As String
        For i As Integer = 0 To UBound(ret)
            ret(i) = ""
        Next
        Try
            Using sp As New SerialPort(ComPort, 9600, Parity.None, 8, StopBits.One)
                sp.NewLine = vbCrLf
                sp.ReadTimeout = ReadTimeoutMs
                sp.WriteTimeout = ReadTimeoutMs
                sp.Open()
                sp.DiscardInBuffer()
                For i As Integer = 0 To UBound(ret)
                    sp.WriteLine(Frage)
                    ret(i) = sp.ReadLine().Trim()
                Next
            End Using
        Catch ex As Exception
            WriteLog("clsUSB.Ask " & ComPort & " " & Frage & ": " & ex.Message, 900, 0, 0, True)
        End Try
        Return ret
    End Function

    ''' <summary>
    ''' Looks for the distance sensor again whenever a serial device is plugged in.
    ''' </summary>
    Public Shared Sub USBWatchingStart()
        Try
            If devWatcher IsNot Nothing Then Exit Sub
            devWatcher = New FileSystemWatcher("/dev", "tty*")
            AddHandler devWatcher.Created, Sub(s, e) thrDistGetDev()
            devWatcher.EnableRaisingEvents = True
        Catch ex As Exception
            WriteLog("clsUSB.USBWatchingStart: " & ex.Message, logmode, 0, 0, True)
        End Try
    End Sub
End Class

Partial Module ModLANLETRA
    ''' <summary>
    ''' Thread: looks for the distance sensor, keeps its port in sDistComPort and tells the main
    ''' window through [System] DevComPort whether it is there (read by Timer10sec).
    ''' </summary>
    Public Sub thrDistGetDev()
        Try
            WriteToIniFile(localinifile, "System", "DevComPort", CStr(clsUSB.GetDEVComPort(sDistComPort)))
        Catch ex As Exception
            WriteLog("ModLANLETRA.thrDistGetDev: " & ex.Message, logmode, 0, 0, True)
        End Try
    End Sub
End Module
