''' <summary>
''' A reusable modal message box that callers configure through shared fields before showing it. On
''' Shown, it copies the message and two checkbox captions into its controls and hides any checkbox
''' whose caption is empty. It then sizes the label and the form to fit the text. On closing, it
''' writes the checkbox states back to retcb1 and retcb2. Because these fields are shared, their
''' values persist between uses.
''' </summary>
Public Class frmDialog
    Public Shared Message As String = ""
    Public Shared cbText1 As String = ""
    Public Shared cbText2 As String = ""
    Public Shared retcb1 As Boolean = False
    Public Shared retcb2 As Boolean = False
    Public Shared retBtn As Integer = 0
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub
    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub frmDialog_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' CBool maps Unchecked (0) to False and both Checked and Indeterminate to True; this
        ' handler runs on every close, including closing from the title bar.
        retcb1 = CBool(Me.CheckBox1.CheckState)
        retcb2 = CBool(Me.CheckBox2.CheckState)
    End Sub

    Private Sub frmDialog_Shown(sender As Object, e As System.EventArgs) Handles Me.Shown
        Me.lblMsg.Text = Message : Me.CheckBox1.Text = cbText1 : Me.CheckBox2.Text = cbText2
        Me.lblMsg.AutoSize = False
        Me.lblMsg.BorderStyle = BorderStyle.None
        Me.lblMsg.BackColor = Color.WhiteSmoke
        Me.lblMsg.Font = mellanoFont
        Me.CheckBox1.Font = mellanoFont
        Me.CheckBox2.Font = mellanoFont
        If Me.CheckBox1.Text.Length = 0 Then
            Me.CheckBox1.Visible = False
        End If
        If Me.CheckBox2.Text.Length = 0 Then
            Me.CheckBox2.Visible = False
        End If

        ' With Cancel hidden, the control at index 1 is removed and the first column is given the
        ' full panel width.
        If Me.Cancel_Button.Visible = False Then
            Me.TableLayoutPanel1.Controls.RemoveAt(1)
            Me.TableLayoutPanel1.ColumnStyles(1).SizeType = SizeType.Absolute
            Me.TableLayoutPanel1.ColumnStyles(1).Width = 0
            Me.TableLayoutPanel1.ColumnStyles(0).SizeType = SizeType.Absolute
            Me.TableLayoutPanel1.ColumnStyles(0).Width = Me.TableLayoutPanel1.Width
        End If

        Dim formGraphics As System.Drawing.Graphics
        Dim stringSize As SizeF

        formGraphics = System.Drawing.Graphics.FromHwnd(Me.Handle)
        ' The text is measured at the label width less 10 so the height follows the wrapping; for
        ' example, 40 pixels of measured text gives a 50-pixel label.
        stringSize = formGraphics.MeasureString(lblMsg.Text, mellanoFont, lblMsg.Width - 10)
        formGraphics.Dispose()
        lblMsg.Top = 10
        lblMsg.Height = CInt(stringSize.Height + 10)
        CheckBox1.Top = lblMsg.Top + lblMsg.Height + 10
        CheckBox2.Top = CheckBox1.Top + CheckBox1.Height + 10
        Me.Height = CheckBox2.Top + CheckBox2.Height + TableLayoutPanel1.Height + 50

    End Sub
End Class
