Imports System.IO.Ports
Imports System.Net.Mail
Public Class clsSMSCom

    Dim mMailServer As String
    Dim mTo As String
    Dim mFrom As String
    Dim mMsg As String
    Dim mSubject As String
    Dim CR As String

    ''' <summary>
    ''' Private, so only this class can create an instance; SendSmsAT is Shared.
    ''' </summary>
    Private Sub New()
    End Sub

    Public Sub sendSMS(ByVal txtPhoneNumber As String, ByVal cboCarrier As String, ByVal txtSender As String, ByVal txtSubject As String, ByVal txtMailServer As String, ByVal txtMessage As String)
        ' Number and carrier suffix are joined with nothing between, so the carrier value must
        ' start with "@" to form an address.
        mTo = Trim(txtPhoneNumber) & Trim(cboCarrier)
        mFrom = Trim(txtSender)
        mSubject = Trim(txtSubject)
        mMailServer = Trim(txtMailServer)
        mMsg = Trim(txtMessage)

        Try
            ' Build mail message.
            Using myMsg As New MailMessage(mFrom, mTo, mSubject, mMsg)

            '   Send.
            Using sendit As New System.Net.Mail.SmtpClient(mMailServer)

            ' Authenticates to the SMTP server as the Windows account running the process.
            sendit.UseDefaultCredentials = True
            sendit.Send(myMsg)
            MessageBox.Show("The mail message has been sent to " & myMsg.To.ToString(), "Mail", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End Using
            End Using
        Catch ex As FormatException
            MessageBox.Show(ex.StackTrace, ex.Message, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Catch ex As SmtpException
            MessageBox.Show(ex.StackTrace, ex.Message, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Catch ex As Exception
            MessageBox.Show(ex.StackTrace, ex.Message, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Shared SerialPort As New SerialPort
    'This function send a SMS via the AT command
    Public Shared Sub SendSmsAT(ByVal Message As String, ByVal phoneNumber As String, ByVal Port As String)
        ' The COM port is closed if it is already open
        If (SerialPort.IsOpen) Then
            ' PortName cannot change while open, so the port left open by the previous call is
            ' closed first.
            SerialPort.Close()
        End If
        ' The COM port is configured
        SerialPort.PortName = Port
        SerialPort.BaudRate = 9600
        SerialPort.Parity = Parity.None
        SerialPort.StopBits = StopBits.One
        SerialPort.DataBits = 8
        SerialPort.Handshake = Handshake.RequestToSend
        SerialPort.DtrEnable = True
        SerialPort.RtsEnable = True
        SerialPort.NewLine = vbCrLf
        Try
            ' Open the Port
            SerialPort.Open()
        Catch ex As Exception
            ' Modem not plugged in
            MsgBox("The modem with the port '" & (SerialPort.PortName) & "'is not plugged in!!" & vbCrLf & "Please plug the modem and try again.")
        End Try
        ' Commands are written without reading modem replies; the port stays open until the next
        ' call.
        If SerialPort.IsOpen Then
            ' First, Send AT command to check modem availability
            SerialPort.Write("AT" & vbCrLf)
            ' Send AT command to put modem in text mode
            SerialPort.Write("AT+CMGF=1" & vbCrLf)
            ' Send AT command to set command to send SMS
            SerialPort.Write("AT+CMGS=""" & phoneNumber & """" & vbCrLf)
            ' Send the SMS and end it with the Char 26 
            SerialPort.Write(Message & Chr(26))
        Else
            MsgBox("Port '" & (SerialPort.PortName) & "' is not available!")
        End If
    End Sub
End Class
