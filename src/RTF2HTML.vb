''' <summary>
''' Converts the RTF of a notepad text for a mail body: set rtf, read plain.
''' </summary>
Public Class RTF2HTML
    Public rtf As String = ""

    ''' <summary>
    ''' The text without RTF markup. A text that is not RTF is returned as it is; nothing gives "".
    ''' </summary>
    Public ReadOnly Property plain As String
        Get
            If String.IsNullOrEmpty(rtf) Then Return ""
            If Not rtf.TrimStart.StartsWith("{\rtf") Then Return rtf
            Try
                Using rtb As New RichTextBox
                    rtb.Rtf = rtf
                    Return rtb.Text
                End Using
            Catch ex As Exception
                WriteLog("RTF2HTML.plain: " & ex.StackTrace & vbCrLf & ex.Message, logmode, 0, 0, True)
                Return ""
            End Try
        End Get
    End Property
End Class
