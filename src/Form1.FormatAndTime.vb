' Handles the format combobox and the status-bar clock for the main form. The combobox items are
' key/value string pairs whose key decides both how an item is drawn and what selecting it does. A
' negative key greys out the item when drawn and cannot stay selected. Keys 1 to 3 pick a MacuFix
' image folder before getGraphicsMacuFix reloads the graphics.
Imports System.Windows.Forms

Imports System.Timers
Imports System.Threading
Imports System.Security
Imports System.Security.AccessControl
Imports System.Net.Sockets
Imports System.Net.NetworkInformation
Imports System.Globalization.DateTimeFormatInfo

Imports WebCam_Capture
Imports System.Drawing.Imaging
Imports commonClasses

Imports System


Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Public Delegate Sub MeinEventEventHandler(irgendwas As String)


#Region "comboboxen"

    ''' <summary>
    ''' cmbFormat_DrawItem()
    ''' 
    ''' Beschreibung: Macufix-Selection - Buttons
    ''' </summary>
    Private Sub cmbFormat_DrawItem(sender As Object, e As System.Windows.Forms.DrawItemEventArgs) Handles cmbFormat.DrawItem

        Dim itText As String
        Dim itKey As String

        Try
            If e.Index > -1 Then

                ' Items must be KeyValuePair(Of String, String); any other item type makes the
                ' cast throw, and the error is only logged.
                itKey = CType(cmbFormat.Items(e.Index), KeyValuePair(Of String, String)).Key
                itText = cmbFormat.GetItemText(cmbFormat.Items(e.Index))

                ' Items with a negative key are drawn in light grey with no background or focus
                ' rectangle, so they look unselectable.
                If Val_(itKey, True, True, False) < 0 Then
                    e.Graphics.DrawString(itText, mellanoFont, Brushes.LightGray, e.Bounds)
                Else
                    e.DrawBackground()
                    e.Graphics.DrawString(itText, mellanoFont, Brushes.Black, e.Bounds)
                    e.DrawFocusRectangle()
                End If
            End If
        Catch ex As Exception
            WriteLog("cmbFormat_DrawItem: " & ex.StackTrace & vbCrLf & ex.Message, 0, Err.Number, Err.Erl, True)
        End Try

    End Sub


    ''' <summary>
    ''' cmbFormat_SelectedIndexChanged()
    ''' 
    ''' Beschreibung: MacuFix-Format wählen
    ''' </summary>
    Private Sub cmbFormat_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles cmbFormat.SelectedIndexChanged

        Dim itKey As String
        Dim itText As String
        Dim selKey As Double

        Try
            If cmbFormat.SelectedIndex > -1 Then
                itKey = CType(cmbFormat.SelectedItem, KeyValuePair(Of String, String)).Key
                itText = CType(cmbFormat.SelectedItem, KeyValuePair(Of String, String)).Value

                ' Choosing a negative-key item jumps back to index 0, which raises this handler
                ' again for the first item.
                If Val(itKey) < 0 Then
                    cmbFormat.SelectedIndex = 0
                Else
                    selKey = Val_(itKey, True, True, False)

                    ' Only keys 1, 2 and 3 change MfusedFolder; any other non-negative key keeps
                    ' the previous folder but still reloads the graphics.
                    If selKey = 1 Then
                        MfusedFolder = "MacuFix1b\"
                    ElseIf selKey = 2 Then
                        MfusedFolder = "MacuFix1h\"
                    ElseIf selKey = 3 Then
                        MfusedFolder = "MacuFix1v\"
                    End If

                    getGraphicsMacuFix(Me)
                End If
            End If
        Catch ex As Exception
            WriteLog("cmbFormat_SelectedIndexChanged: " & ex.StackTrace & vbCrLf & ex.Message, 0, Err.Number, Err.Erl, True)
        End Try

    End Sub

#End Region

#Region "timer"

    ''' <summary>
    ''' DisplayTime()
    ''' 
    ''' Beschreibung: Satatusleiste - Uhrazeit anzeigen
    ''' </summary>
    Private Sub DisplayTime()
        ' Now.Date carries no time part, so the clock shown comes only from the 24-hour HH:mm
        ' format, e.g. "… | 14:05".
        ToolStripStatusLabel2.Text = CStr(Now.Date) & " | " & Format(Now, "HH:mm")
    End Sub

#End Region

    Private Sub Form1_Deactivate(sender As Object, e As EventArgs)
        ' Restores the pointer speed to the value kept in merkMouseSpeed.
        setMouseSpeed(merkMouseSpeed)
    End Sub

End Class
