' Handles several main-form menu commands: a placeholder notice, backup and restore (each run with
' Timer5min paused), the about dialog, and opening an OCT viewer for the selected tree node.
' OCTAvail turns the selected node's path into a hyphen-joined reference, looks that reference up
' in OCTini and checks that the stored file exists. The OCT handler gets both the reference and
' the availability answer from OCTAvail. addDataAvail scans addData2 for a level marker and
' records the match in the shared addDataLevel field.
Option Strict Off
Option Explicit On

Imports System.ComponentModel
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Drawing.Printing
Imports System.Runtime.InteropServices
Imports XmlDoc = System.Xml

Partial Public Class Form1
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Only shows a warning that the feature is not available yet; no other state changes.
    ''' </summary>
    Private Sub PatientenlisteToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles PatientenlisteToolStripMenuItem.Click

        MsgBox_(mellanoFontMSG, "Sorry, diese Funktionalität ist noch nicht programmiert." & vbLf & "Wenn Sie Ideen haben, wie die Patientenliste aussehen soll, so schreiben Sie mir eine Mail:" & vbLf &
                         "support@praxis-software.example", MsgBoxO, MessageBoxButtons.OK, "", MessageBoxIcon.Warning)

    End Sub

    Private Sub DatensicherungToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DatensicherungToolStripMenuItem.Click
        On Error GoTo Err_

        ' In context-help mode the handler returns before touching the timer, so nothing needs to
        ' be restored.
        If kontextHilfe Then Exit Sub

100:
        ' Disabling Timer5min stops its Tick events while BackupAll runs.
        Timer5min.Enabled = False
110:
        WriteLog("Do Form1_DatensicherungToolStripMenuItem_Click: from: " & sender.ToString, , , , True)

120:
        BackupAll(Me)
130:
        Timer5min.Enabled = True
        Exit Sub

Err_:
        WriteLog("Form1.DatensicherungToolStripMenuItem: " & Err().Description, logmode, Err().Number, Err().Erl, True)
        ' Resume Next continues after the failing statement, so a failure inside BackupAll still
        ' reaches the line that re-enables the timer.
        Resume Next

    End Sub

    Private Sub RestoreToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles RestoreToolStripMenuItem.Click
        On Error GoTo Err_

        WriteLog("Do Form1_RestoreToolStripMenuItem_Click: from: " & sender.ToString, , , , True)

        If Not kontextHilfe Then

100:
            Timer5min.Enabled = False

110:
            ' Nothing is browsed or restored unless the user confirms St(362) with Yes.
            If MsgBox_(mellanoFontMSG, St(362), Me, MessageBoxButtons.YesNo, RestoreToolStripMenuItem.Text, MessageBoxIcon.Question) = MsgBoxResult.Yes Then

120:
                Dim newbackup$ = ""
                Dim ans As MsgBoxResult

                ' A cancelled folder dialog ends the loop. A folder without LANLETRA*.zip asks again
                ' only while the user answers OK.
                Do
130:
                    newbackup = BrowseForFolder(St(153))
140:
                    If newbackup.Length > 0 Then
160:
                        ' A folder qualifies when it holds at least one LANLETRA*.zip file.
                        ' restoreItAll then runs and the loop ends, so a restore happens at most
                        ' once per click.
                        If countFilesInFolder(newbackup, "LANLETRA*.zip") > 0 Then
170:
                            restoreItAll(Me, newbackup)
                            Exit Do
                        Else
180:
                            ans = MsgBox_(mellanoFontMSG, St(343), Me, MessageBoxButtons.OKCancel, " ", MessageBoxIcon.Question)
190:
                        End If
                    Else
                        Exit Do
                    End If
                Loop While ans = MsgBoxResult.Ok

200:
                ' The progress bar is hidden whenever the user confirmed, whether the restore ran
                ' or the folder search was abandoned.
                ToolStripProgressBar1.Visible = False
            End If
        End If
210:
        ' This line is reached on every path, including context-help mode and a No answer, so the
        ' timer always ends enabled.
        Timer5min.Enabled = True
        Exit Sub

Err_:
        WriteLog("Form1.RestoreToolStripMenuItem: " & Err().Description, logmode, Err().Number, Err().Erl, True)
        Resume Next

    End Sub

    Private Sub ÜberUnsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ÜberUnsToolStripMenuItem.Click
        On Error GoTo Err_

10:
        WriteLog("Do Form1_ÜberUnsToolStripMenuItem_Click: from: " & sender.ToString, , , , True)

20:
        ' The flag is set before the modal ShowDialog so the splash screen appears with its OK
        ' button.
        SplashScreen1.btnOkShow = True
30:
        SplashScreen1.ShowDialog()
        Exit Sub

Err_:
        WriteLog("Form1.ÜberUnsToolStripMenuItem_Click: " & Err().Description, logmode, Err().Number, Err().Erl, True)
        Resume Next

    End Sub

    Private Sub OCTAnzeigenToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles OCTAnzeigenToolStripMenuItem.Click
        ' aesKey is copied here and put back in Finally, so the key is restored when the handler
        ' ends whatever the called code leaves in it.
        Dim ksave() As Byte = aesKey
        Dim FinaOCT$ = "", pic1Small% = 0, pic1IsSmall% = 0
        Dim ps$
        Dim iniVal$

        Dim viewer As New Viewer
        Try

            ' Only third-level nodes (Level 2) open a viewer. With no node selected, the exception
            ' path shows St(45) and logs the error.
            If TreeView1.SelectedNode.Level = 2 Then
                ' FinaOCT is filled through OCTAvail's ByRef parameter, and the viewer receives it
                ' in both branches.
                If OCTAvail(FinaOCT) Then
                    viewer.showPicFina = FinaOCT
                Else
                    viewer.showPicFina = FinaOCT
                End If
                viewer.Show()
            End If

        Catch ex As Exception

            MsgBox_(mellanoFontMSG, St(45), MsgBoxO, MessageBoxButtons.OK, St(39), MessageBoxIcon.Information)
            WriteLog("Error in Amsler.OCTAnzeigenToolStripMenuItem: " & ex.StackTrace & vbCrLf & ex.Message, logmode, Err().Number, , True)


        Finally
            aesKey = ksave
        End Try
        ' Runs after Try/Finally on every path, including after an error.
        redrawControls()

    End Sub

    '-------------------------------------------------------------------------------'
    '   Ist für den aktiven Patienten ein addDataOCT hinterlegt?                   '
    '-------------------------------------------------------------------------------'
    Function OCTAvail(Optional ByRef Referenz$ = "") As Boolean
        Dim count
        Dim dummy$, val1$
        Dim NameString$
        Dim ret As Boolean

        Try
10:
            ret = False
20:
            dummy = ""
30:
            ' FullPath is read before the Nothing check below, so with no selection the exception
            ' is raised here and the Catch returns False.
            NameString = TreeView1.SelectedNode.FullPath
40:
            NameString = Span(NameString, "|")

50:
            If Not IsNothing(TreeView1.SelectedNode) Then
60:
                If MaskPatName Then
70:
                    ' With masked names and more than one separator in the path, the text SpanS
                    ' returns plus a separator is replaced by the grandparent node's Tag.
                    If CountCharInStr(NameString, TreeView1.PathSeparator) > 1 Then
80:
                        dummy = SpanS(NameString, TreeView1.PathSeparator) & TreeView1.PathSeparator
90:
                        NameString = Replace(NameString, dummy, TreeView1.SelectedNode.Parent.Parent.Tag.ToString() & TreeView1.PathSeparator)
                    End If
                End If ' maskPatname
100:
                ' Separators become hyphens; with separator "\", "A\B\C" gives the reference
                ' "A-B-C".
                Referenz = Replace(Trim(NameString), TreeView1.PathSeparator, "-")
110:
                ' The value is read from section "OCTs" with the text form of aesKey. Only a
                ' non-empty value is prefixed with MyDocFolder before the existence check.
                val1 = ReadFromIniFile(OCTini, "OCTs", Referenz, "", , ByteArray2TextString(aesKey))
120:
                If val1.Length > 0 Then val1 = MyDocFolder & val1
130:
                If FileEx(val1) Then
140:
                    ret = True
                Else
150:
                    ret = False
                End If

            End If

            Return ret
        Catch ex As Exception
            WriteLog("Form1.OCTAvail: " & ex.StackTrace & vbCrLf & ex.Message, logmode, ex.HResult, Err().Erl, True)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' For levels 1 to 3, the first addData2 entry equal to the level as text sets addDataLevel and
    ''' returns True. For example, with {"", "2"}, Level 2 gives True and Level 1 gives False. Any
    ''' other level or no match sets addDataLevel to 0. An exception returns False and leaves
    ''' addDataLevel unchanged.
    ''' </summary>
    Function addDataAvail(Level As Integer) As Boolean
        Dim count As Integer

        Try
            Dim ret As Boolean = False
            Select Case Level
                Case 1
10:
                    For count = 0 To maxAddFields - 1
20:
                        If addData2(count) = "1" Then
30:
                            addDataLevel = 1
                            Return True
                        End If
                    Next
                Case 2
50:
                    For count = 0 To maxAddFields - 1
60:
                        If addData2(count) = "2" Then
70:
                            addDataLevel = 2
                            Return True
                        End If
                    Next
                Case 3
100:
                    For count = 0 To maxAddFields - 1
110:
                        If addData2(count) = "3" Then
120:
                            addDataLevel = 3
                            Return True
                        End If
                    Next
            End Select
200:
            addDataLevel = 0
            Return ret
        Catch ex As Exception
            WriteLog("Form1.addDataAvail: " & ex.StackTrace & vbCrLf & ex.Message, logmode, ex.HResult, Err().Erl, True)
            Return False
        End Try
    End Function

End Class
