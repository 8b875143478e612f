Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Private Sub EinstellungenToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles EinstellungenToolStripMenuItem.Click
        If kontextHilfe Then Exit Sub
        Try
            ' The dialog opens on the tab it was left on (Properties.propertyTab).
            Dim props As New Properties
            props.ShowDialog(Me)
            ' Mono raises no Activated when the dialog closes: Send exam follows a mail host checked there now.
            Form1_Activated(Me, EventArgs.Empty)
            props = Nothing
        Catch ex As Exception
            WriteLog("Form1.EinstellungenToolStripMenuItem: " & ex.StackTrace & vbNewLine & ex.Message, logmode, 0, 0, True)
        End Try
    End Sub

    Private Sub ProgrammBeendenToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ProgrammBeendenToolStripMenuItem.Click
        If kontextHilfe Then Exit Sub
        ' Form1_FormClosing asks to save and cleans up.
        Me.Close()
    End Sub

    Private Sub chgPasswordToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles chgPasswordToolStripMenuItem.Click
        If kontextHilfe Then Exit Sub
        If ChangePwd() = 0 Then
            MsgBox_(mellanoFontMSG, St(426), Me, MessageBoxButtons.OK, St(39), MessageBoxIcon.Exclamation, 0)
        End If
        ' The dialog's Cancel sets stopProgram, which ends the start and the wizard; here the program
        ' goes on, and its close must still ask and save.
        stopProgram = False
    End Sub

    Private Sub PatientenMailToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles PatientenMailToolStripMenuItem.Click
        If kontextHilfe Then Exit Sub
        ' Opens the import list of the exams already received (ImportPatMess) without a new fetch.
        ImportPatientenMail()
    End Sub

    Private Sub AddDataToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AddDataToolStripMenuItem.Click, AddDataToolStripMenuItem1.Click
        If kontextHilfe Then Exit Sub
        Try
            ' addData shows the values of the patient selected in the tree.
            Dim frm As New addData
            frm.ShowDialog(Me)
            frm = Nothing
        Catch ex As Exception
            WriteLog("Form1.AddDataToolStripMenuItem: " & ex.StackTrace & vbNewLine & ex.Message, logmode, 0, 0, True)
        End Try
    End Sub

    Private Sub CsHelpToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles CsHelpToolStripMenuItem.Click
        ' Context help on and off: while it is on, the controls show their help text instead of acting.
        kontextHilfe = Not kontextHilfe
        CsHelpToolStripMenuItem.Checked = kontextHilfe
    End Sub

    Private Sub AusblendenToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AusblendenToolStripMenuItem.Click
        If kontextHilfe Then Exit Sub
        ' Hides the patient tree; a double click on the window shows it again (Form1_DoubleClick).
        TreeviewManualHide = True
        TreeView1.Visible = False
    End Sub

End Class
