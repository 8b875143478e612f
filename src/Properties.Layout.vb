' Lays out and localizes the Properties settings dialog and handles a few of its control events.
' formResize fits the tab control to the form and then sizes the group boxes and the mail, printer
' and folder controls, all keyed to GroupBox2's width; it also copies the deep-scan checkbox into
' inclsub. SetLanguage fills captions, combo items, help strings and tooltips from St and Sh
' entries, and removes the tooltips when showtooltipps is off. The NumericUpDown1 and cbDegree
' handlers both end in GetAbstand, which refreshes the distance label. Most handlers pass caught
' errors to WriteLog instead of raising them, while SetLanguage continues past failing statements.
Imports System.Management
Imports System.Threading.Thread
Imports System.Net.Mail
Imports System.Math
Imports Microsoft.Win32
Imports System.IO.Compression
Imports System.Data.OleDb
Imports CMS

Partial Public Class Properties
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The order of assignments matters: TabControl1 is sized from the form first, GroupBox2 from
    ''' TabControl1, and every other group box copies GroupBox2's width, so moving a line above its
    ''' source uses a stale width.
    ''' </summary>
    Private Sub formResize()
        'macht die Controls von Properties auf dem Tab 1 auf die richtige Breite
        Try
            ' Holds the wider of the IMAP port label and the password label, which sets where the
            ' port and password text boxes begin.
            Dim max As Integer = 0
            TabControl1.Top = 10
            TabControl1.Left = 10
            ' Example: a form 800 wide and 600 high gives a tab control 765 by 490, group boxes
            ' 735 wide and cboPrinters 715 wide.
            TabControl1.Width = Me.Width - 35
            TabControl1.Height = Me.Height - 110

            GroupBox2.Width = TabControl1.Width - 30
            GroupBox2.Left = 10

            GroupBox3.Width = GroupBox2.Width
            GroupBox3.Left = 10

            GroupBox1.Width = GroupBox2.Width
            GroupBox1.Left = 10

            GBSpacing.Width = GroupBox2.Width
            GBSpacing.Left = 10

            GroupBox4.Width = GroupBox2.Width
            GroupBox4.Left = 10

            gbox4.Left = 10
            gbox4.Width = GroupBox2.Width

            gBox5.Left = 10
            gBox5.Width = GroupBox2.Width

            gBox6.Left = 10
            gBox6.Width = GroupBox2.Width

            gBox7.Left = 10
            gBox7.Width = GroupBox2.Width

            gBox8.Left = 10
            gBox8.Width = GroupBox2.Width

            gBox9.Left = 10
            gBox9.Width = GroupBox2.Width

            gBox10.Left = 10
            gBox10.Width = GroupBox2.Width

            cboPrinters.Left = 10
            cboPrinters.Width = gBox5.Width - 20

            EMail1.Width = cboPrinters.Width
            ' The provider combo starts 5 pixels right of Label5 and takes the rest of EMail1's
            ' width after Label5's right edge.
            cbMailProvider.Width = EMail1.Width - Label5.Left - Label5.Width
            cbMailProvider.Left = Label5.Width + Label5.Left + 5

            ' The track bar takes the width from the sensitivity label's right edge to GroupBox2's
            ' width.
            TrackBar1.Width = GroupBox2.Width - (lblClickSensitivity.Left + lblClickSensitivity.Width)

            ' The port and password labels share one column measured from gBox5's right side,
            ' leaving room for the port text box plus 50 pixels.
            lblIMAPPort.Left = gBox5.Width - txtIMAPPort.Width - lblIMAPPort.Width - 50
            lblMailPasswd.Left = lblIMAPPort.Left
            lblMailPort.Left = lblIMAPPort.Left
            ' Only the IMAP port label and the password label are compared; lblMailPort's width
            ' does not affect the column.
            max = lblIMAPPort.Width
            If max < lblMailPasswd.Width Then max = lblMailPasswd.Width
            txtIMAPPort.Left = lblIMAPPort.Left + max
            txtMailPwd.Left = txtIMAPPort.Left
            txtMailPort.Left = txtIMAPPort.Left
            ' Host and user boxes end 10 pixels left of the label column, so they depend on
            ' lblIMAPPort.Left set above.
            txtIMAPHost.Width = lblIMAPPort.Left - txtIMAPHost.Left - 10
            txtMailUser.Width = txtIMAPHost.Width
            txtMailHost.Width = txtIMAPHost.Width

            ' The OK button is right-aligned with the tab control and sits 10 pixels below it.
            btnOK.Left = TabControl1.Left + TabControl1.Width - btnOK.Width
            btnOK.Top = TabControl1.Top + TabControl1.Height + 10
            ' TextBox2 leaves room for the folder button, which is then placed 5 pixels to its
            ' right.
            TextBox2.Width = gBox5.Width - 20 - btnGetFolder.Width
            btnGetFolder.Left = TextBox2.Left + TextBox2.Width + 5

            btnIMAPTest.Left = gBox5.Width - btnIMAPTest.Width - 5
            btnMailTest.Left = gbox4.Width - btnMailTest.Width - 5

            ' Resizing also writes the checkbox state into inclsub; SetLanguage goes the other
            ' way, but only ever checks the box, never clears it.
            If cbDeepScan.Checked Then
                inclsub = True
            Else
                inclsub = False
            End If
            DataGridView1.Top = 1
            DataGridView1.Left = 1
            DataGridView1.Width = TabControl1.Width - 10
            DataGridView1.Height = TabControl1.Height
            ' The first column sizes to its content and the second fills the remaining grid width.
            DataGridView1.Columns(0).AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
            DataGridView1.Columns(1).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            ' tbLanguages is hidden again on every resize, whatever set it visible.
            tbLanguages.Visible = False


            ' The spinner and its label are chained right of cbAutoMailImport with 5-pixel gaps,
            ' so they follow the checkbox text width.
            UpDownAutoMailImport.Left = cbAutoMailImport.Left + cbAutoMailImport.Width + 5
            lblAutoMailImport.Left = UpDownAutoMailImport.Left + UpDownAutoMailImport.Width + 5

            cmbHandy.Left = 10
            cmbHandy.Width = gBox10.Width - 20

        Catch generatedExceptionName As Exception
            Dim myex As Exception
            myex = generatedExceptionName
            ' The exception is logged, not rethrown, so a failure leaves the remaining controls at
            ' their previous positions.
            WriteLog("Properties.formResize: " & myex.StackTrace & vbNewLine & myex.Message, logmode, 0, 0, True)
        End Try
    End Sub
    Private Sub SetLanguage()
        ' With Resume Next, a failing statement (for example a missing St or Sh entry) is skipped
        ' and the rest of the captions are still set.
        On Error Resume Next

        r2lControls(Me)
        Dim i As Integer = 0
        ' St(230) holds one tab caption per page, separated by '|'. With "A|B" and three pages,
        ' pages 0 and 1 are renamed and page 2 keeps its caption; extra parts are ignored.
        Dim res() As String = Split(St(230), "|")
        If inclsub Then cbDeepScan.Checked = True
        For i = 0 To TabControl1.TabPages.Count - 1
            If UBound(res) >= i Then
                TabControl1.TabPages(i).Text = res(i)
            End If
        Next

        lblAbstand.Font = mellanoFontBold
        gBox6.Text = St(64)
        hp.SetHelpString(gBox6, "")
        tt1.SetToolTip(gBox6, "")
        Label2.Text = St(99)
        Label3.Text = St(144)
        cbDeepScan.Text = St(164)
        Me.Text = St(160)
        cbShowTreeviewPerm.Text = St(111)
        cbEcoPrint.Text = St(140)

        lblNumericUpDown1.Text = St(165)


        lblddLanguage.Text = St(166)
        cbGesIndex.Text = St(72)
        cbShowAllFiles.Text = St(73)
        cbAutoSave.Text = St(141)
        cbAutoBackup.Text = St(13)
        cbSelLine.Text = St(100)
        lblThickness.Text = St(101)
        cbAutoUpdate.Text = St(142)
        ' Uses the same caption-and-percent format as TrackBar1_Scroll, so the label reads the
        ' same before and after scrolling.
        lblClickSensitivity.Text = St(126) & vbNewLine & TrackBar1.Value & " %"
        cbAutoLogin.Text = St(143)
        gb3D.Text = St(270)
        cb3DKeySync.Text = St(271)
        cbUltraschall.Text = St(281)
        lblSpacingRed.Text = St(372)
        lblSpacingYellow.Text = St(373)
        lblSpacingKorr.Text = St(316)

        lblSmoothmode.Text = St(102)
        cbRandomLine.Text = St(361)
        cbToolTip.Text = St(146)
        btnCalibration.Text = St(14)
        cbSepNames.Text = St(272)
        cbkeepMetaDraw.Text = St(321)
        gbCalcMeth.Text = St(303)
        cbOnlyNoInPName.Text = St(299)


        lblMailUser.Text = St(107)
        lblMailPasswd.Text = St(108)
        lblMailHost.Text = St(225)
        lblIMAPHost.Text = St(225)
        lblMailPort.Text = St(317)
        lblIMAPPort.Text = St(317)
        lblDispKey.Text = St(332)
        tbDispKey.Text = "CTRL"

        ' An empty entry is replaced by "none" so the first encryption option has visible text;
        ' the replacement is written back into St(327).
        If St(327).Length = 0 Then St(327) = "none"
        ' Items are appended, not cleared, so this expects SetLanguage to run once per form
        ' instance.
        cmbTlsSSLVers.Items.Add(St(327))
        cmbTlsSSLVers.Items.Add("STARTTLS")
        cmbTlsSSLVers.Items.Add("SSL/TLS")
        gbCalibration.Text = St(368)

        lblLogMode.Text = "Log-Mode"
        ' St(18) must split into at least four parts to be used. Otherwise four generic entries
        ' "Logmode 1" to "Logmode 4" are added. For example, "a|b|c" has an upper bound of 2 and
        ' falls back, while five parts all become items.
        Dim res1() As String = Split(St(18), "|")
        If UBound(res1) >= 3 Then
            For i = 0 To UBound(res1)
                cbLogmode.Items.Add(res1(i))
            Next
        Else
            For i = 0 To 3
                cbLogmode.Items.Add("Logmode " & i + 1)
            Next
        End If
        btnMailTest.Text = St(291)
        btnIMAPTest.Text = St(291)
        cbAutoMailImport.Text = St(371)
        cbautoreplyOnImport.Text = St(340)
        lblAutoMailImport.Text = St(269)
        cbKdNrInTree.Text = St(279)
        gBox10.Text = St(335)

        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        'HELPs here
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

        hp.SetHelpString(cboPrinters, Sh(150))
        ' Each control gets the same text as both its help string and its tooltip.
        tt1.SetToolTip(cboPrinters, Sh(150))
        hp.SetHelpString(gBox5, Sh(100))
        tt1.SetToolTip(gBox5, Sh(100))
        hp.SetHelpString(cbEcoPrint, Sh(151))
        tt1.SetToolTip(cbEcoPrint, Sh(151))
        hp.SetHelpString(cbDeepScan, Sh(152))
        tt1.SetToolTip(cbDeepScan, Sh(152))
        hp.SetHelpString(Label2, Sh(104))
        tt1.SetToolTip(Label2, Sh(104))
        hp.SetHelpString(cbAutoSave, Sh(153))
        tt1.SetToolTip(cbAutoSave, Sh(153))

        ' When a backup path is set, it is appended on a new line so the hover text shows where
        ' backups go.
        If sBackupPath.Length = 0 Then
            hp.SetHelpString(cbAutoBackup, Sh(24))
            tt1.SetToolTip(cbAutoBackup, Sh(24))
        Else
            hp.SetHelpString(cbAutoBackup, Sh(24) & vbNewLine & sBackupPath)
            tt1.SetToolTip(cbAutoBackup, Sh(24) & vbNewLine & sBackupPath)
        End If
        hp.SetHelpString(TextBox2, Sh(154))
        tt1.SetToolTip(TextBox2, Sh(154))
        hp.SetHelpString(btnGetFolder, Sh(155))
        tt1.SetToolTip(btnGetFolder, Sh(155))


        hp.SetHelpString(cbAutoUpdate, Sh(156))
        tt1.SetToolTip(cbAutoUpdate, Sh(156))

        hp.SetHelpString(cbAutoLogin, Sh(157))
        tt1.SetToolTip(cbAutoLogin, Sh(157))


        hp.SetHelpString(cbSepNames, Sh(165))
        tt1.SetToolTip(cbSepNames, Sh(165))


        hp.SetHelpString(cbLogmode, Sh(168))
        tt1.SetToolTip(cbLogmode, Sh(168))


        hp.SetHelpString(cbOnlyNoInPName, Sh(147))
        tt1.SetToolTip(cbOnlyNoInPName, Sh(147))


        hp.SetHelpString(cbShowTreeviewPerm, Sh(158))
        tt1.SetToolTip(cbShowTreeviewPerm, Sh(158))


        hp.SetHelpString(NumericUpDown1, Sh(160))
        tt1.SetToolTip(NumericUpDown1, Sh(160))

        hp.SetHelpString(lblNumericUpDown1, Sh(111))
        tt1.SetToolTip(lblNumericUpDown1, Sh(111))


        hp.SetHelpString(ddLanguage, Sh(112))
        tt1.SetToolTip(ddLanguage, Sh(112))


        hp.SetHelpString(lblddLanguage, Sh(112))
        tt1.SetToolTip(lblddLanguage, Sh(112))


        hp.SetHelpString(cbGesIndex, Sh(162))
        tt1.SetToolTip(cbGesIndex, Sh(162))


        hp.SetHelpString(cbShowAllFiles, Sh(163))
        tt1.SetToolTip(cbShowAllFiles, Sh(163))

        hp.SetHelpString(cbDegree, Sh(161))
        tt1.SetToolTip(cbDegree, Sh(161))


        hp.SetHelpString(cbRandomLine, Sh(164))
        tt1.SetToolTip(cbRandomLine, Sh(164))

        hp.SetHelpString(cbSmoothmode, Sh(167))
        tt1.SetToolTip(cbSmoothmode, Sh(167))

        hp.SetHelpString(cbKdNrInTree, Sh(159))
        tt1.SetToolTip(cbKdNrInTree, Sh(159))

        hp.SetHelpString(DataGridView1, Sh(120))
        tt1.SetToolTip(DataGridView1, Sh(120))

        hp.SetHelpString(cbToolTip, Sh(146))
        tt1.SetToolTip(cbToolTip, Sh(146))

        hp.SetHelpString(cbkeepMetaDraw, Sh(166))
        tt1.SetToolTip(cbkeepMetaDraw, Sh(166))


        hp.SetHelpString(DataGridView1, Sh(275))
        tt1.SetToolTip(DataGridView1, Sh(275))

        hp.SetHelpString(cbSelLine, Sh(104))
        tt1.SetToolTip(cbSelLine, Sh(104))
        hp.SetHelpString(ThickNumUD, Sh(104))
        tt1.SetToolTip(ThickNumUD, Sh(104))

        hp.SetHelpString(TrackBar1, Sh(169))
        tt1.SetToolTip(TrackBar1, Sh(169))

        hp.SetHelpString(cbUltraschall, Sh(170))
        tt1.SetToolTip(cbUltraschall, Sh(170))

        hp.SetHelpString(UDSpacingValueRed, Sh(173))
        tt1.SetToolTip(UDSpacingValueRed, Sh(173))

        hp.SetHelpString(UDSpacingKorr, Sh(171))
        tt1.SetToolTip(UDSpacingKorr, Sh(171))

        hp.SetHelpString(UDSpacingValueYellow, Sh(172))
        tt1.SetToolTip(UDSpacingValueYellow, Sh(172))
        hp.SetHelpString(cb3DKeySync, Sh(174))
        tt1.SetToolTip(cb3DKeySync, Sh(174))

        hp.SetHelpString(cbCalcMeth, Sh(175))
        tt1.SetToolTip(cbCalcMeth, Sh(175))

        hp.SetHelpString(cbSelLine, Sh(273))
        tt1.SetToolTip(cbSelLine, Sh(273))

        hp.SetHelpString(cbSelLine, Sh(273))
        tt1.SetToolTip(cbSelLine, Sh(273))

        hp.SetHelpString(cbSelLine, Sh(273))
        tt1.SetToolTip(cbSelLine, Sh(273))

        hp.SetHelpString(btnCalibration, Sh(119))
        tt1.SetToolTip(btnCalibration, Sh(119))

        hp.SetHelpString(ddLanguage, Sh(176))
        tt1.SetToolTip(ddLanguage, Sh(176))



        hp.SetHelpString(tbLanguages, Sh(274))
        tt1.SetToolTip(tbLanguages, Sh(274))


        hp.SetHelpString(EMail1, Sh(178))
        tt1.SetToolTip(EMail1, Sh(178))

        hp.SetHelpString(cbMailProvider, Sh(179))
        tt1.SetToolTip(cbMailProvider, Sh(179))


        hp.SetHelpString(txtIMAPHost, Sh(180))
        tt1.SetToolTip(txtIMAPHost, Sh(180))

        hp.SetHelpString(txtIMAPPort, Sh(181))
        tt1.SetToolTip(txtIMAPPort, Sh(181))

        hp.SetHelpString(txtMailUser, Sh(182))
        tt1.SetToolTip(txtMailUser, Sh(182))

        hp.SetHelpString(txtMailPwd, Sh(183))
        tt1.SetToolTip(txtMailPwd, Sh(183))

        hp.SetHelpString(cbIMAPSSL, Sh(184))
        tt1.SetToolTip(cbIMAPSSL, Sh(184))


        hp.SetHelpString(btnIMAPTest, Sh(185))
        tt1.SetToolTip(btnIMAPTest, Sh(185))

        hp.SetHelpString(txtMailHost, Sh(186))
        tt1.SetToolTip(txtMailHost, Sh(186))

        hp.SetHelpString(txtMailPort, Sh(187))
        tt1.SetToolTip(txtMailPort, Sh(187))

        hp.SetHelpString(cbMailSSL, Sh(184))
        tt1.SetToolTip(cbMailSSL, Sh(184))

        hp.SetHelpString(btnMailTest, Sh(185))
        tt1.SetToolTip(btnMailTest, Sh(185))

        hp.SetHelpString(cbAutoMailImport, Sh(190))
        tt1.SetToolTip(cbAutoMailImport, Sh(190))

        hp.SetHelpString(cbautoreplyOnImport, Sh(148))
        tt1.SetToolTip(cbautoreplyOnImport, Sh(148))

        hp.SetHelpString(UpDownAutoMailImport, Sh(191))
        tt1.SetToolTip(UpDownAutoMailImport, Sh(191))

        ' -------------------------------------------
        ' alle Tooltips löschen wenn gewünscht
        '------------------------------------

        If Not showtooltipps Then tt1.RemoveAll()

    End Sub

    ''' <summary>
    ''' Keeps the value even. An odd value such as 5 is raised to 6. Setting Value raises this event
    ''' again, so GetAbstand runs for 6 in the nested call and again when the outer call returns. If
    ''' the raised value exceeds the control's Maximum, the assignment throws and the error is
    ''' logged.
    ''' </summary>
    Private Sub NumericUpDown1_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles NumericUpDown1.ValueChanged
        Try
            If NumericUpDown1.Value Mod 2 = 1 Then
                NumericUpDown1.Value += 1
            End If
            GetAbstand()

        Catch generatedExceptionName As Exception
            Dim myex As Exception
            myex = generatedExceptionName
            WriteLog("Properties.NumericUpDown1_ValueChanged: " & myex.StackTrace & vbNewLine & myex.Message, logmode, 0, 0, True)
        End Try

    End Sub
    ''' <summary>
    ''' Temporarily sets AFeldBreite to AFeldDim split into NumericUpDown1.Value parts, for example
    ''' 100 / 4 = 25, and builds the label from calcDistance(True) while that value is in place.
    ''' Afterwards it restores the saved value so that previewing does not change the stored
    ''' setting.
    ''' </summary>
    Private Sub GetAbstand()
        Try
            Dim savefeldbreite As Object = AFeldBreite
            AFeldBreite = AFeldDim / NumericUpDown1.Value
            lblAbstand.Text = St(27) & " " & calcDistance(True)
            ' The restore is reached only if calcDistance succeeds; after an exception,
            ' AFeldBreite keeps the preview value.
            AFeldBreite = savefeldbreite
        Catch generatedExceptionName As Exception
            Dim myex As Exception
            myex = generatedExceptionName
            WriteLog("Properties.GetAbstand: " & myex.StackTrace & vbNewLine & myex.Message, logmode, 0, 0, True)
        End Try

    End Sub

    ''' <summary>
    ''' Runs each time a row is entered. Past maxAddFields rows it only shows a message; otherwise
    ''' it makes sure the last row's column-1 combo cell offers the three choices. It works on the
    ''' last row, not on e.RowIndex.
    ''' </summary>
    Private Sub DataGridView1_RowEnter(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridView1.RowEnter
        On Error GoTo L0
        If DataGridView1.Rows.Count > maxAddFields Then
            MsgBox_(mellanoFontMSG, St(188), MsgBoxO, MessageBoxButtons.OK, St(39), MessageBoxIcon.Asterisk, 0)
        Else
            Dim chC As New DataGridViewComboBoxCell

            ' If column 1 of that row is not a combo cell, the assignment fails and control jumps
            ' to L0, so Tab3hasChanged is not set on that path.
            chC = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(1)
            ' Items are added only to an empty list, so entering the row again does not duplicate
            ' the choices.
            If chC.Items.Count = 0 Then
                chC.Items.Add(St(185))
                chC.Items.Add(St(186))
                chC.Items.Add(St(187))
            End If
        End If
        ' Marks the tab as changed on both paths, including when the row limit message was shown.
        Tab3hasChanged = True
        Exit Sub
L0:
        ' Logs Err.Number and Err.Description from the On Error handler, since no exception object
        ' is available here.
        WriteLog("Properties.DataGridView1_RowEnter: " & Err.Description, logmode, Err.Number, 0, True)
    End Sub

    ''' <summary>
    ''' Flips gesIndexChanged on every change, so checking and then unchecking returns the flag to
    ''' its starting value; the flag tracks an odd number of toggles, not the final checkbox state.
    ''' </summary>
    Private Sub cbGesIndex_CheckedChanged(sender As Object, e As EventArgs) Handles cbGesIndex.CheckedChanged
        Try
            If gesIndexChanged Then
                gesIndexChanged = False
            Else
                gesIndexChanged = True
            End If
        Catch generatedExceptionName As Exception
            Dim myex As Exception
            myex = generatedExceptionName
            WriteLog("Properties.cbGesIndex_CheckedChanged: " & myex.StackTrace & vbNewLine & myex.Message, logmode, 0, 0, True)
        End Try
    End Sub

    Private Sub btnGetFolder_Click(sender As Object, e As EventArgs) Handles btnGetFolder.Click
        Try
            Dim auswahl As String = ""

            ' Declared As Object, so the dialog members below are late bound.
            Dim Zeinfolder As Object = New FolderBrowserDialog()
            Zeinfolder.Description = St(220)
            ' The dialog result is not checked. After Cancel, SelectedPath stays empty for a new
            ' dialog, and the length test below leaves TextBox2 unchanged.
            Zeinfolder.ShowDialog()
            auswahl = Zeinfolder.SelectedPath
            ' Dispose is skipped if an earlier line throws; the catch only logs.
            Zeinfolder.Dispose()
            If auswahl.Length > 0 Then
                TextBox2.Text = auswahl
            End If

        Catch generatedExceptionName As Exception
            Dim myex As Exception
            myex = generatedExceptionName
            WriteLog("Properties.btnGetFolder_Click: " & myex.StackTrace & vbNewLine & myex.Message, logmode, 0, 0, True)
        End Try
    End Sub

    Private Sub TrackBar1_Scroll(sender As Object, e As EventArgs) Handles TrackBar1.Scroll
        Try
            ' Same text format as in SetLanguage, so the percentage follows the slider as it
            ' moves.
            lblClickSensitivity.Text = St(126) & vbNewLine & TrackBar1.Value & " %"
        Catch generatedExceptionName As Exception
            Dim myex As Exception
            myex = generatedExceptionName
            WriteLog("Properties.TrackBar1_Scroll: " & myex.StackTrace & vbNewLine & myex.Message, logmode, 0, 0, True)
        End Try

    End Sub

    Private Sub cbDegree_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbDegree.SelectedIndexChanged
        Try
            ' If nothing is selected, SelectedItem is Nothing and ToString throws; the catch logs
            ' it and tanXdeg keeps its previous value.
            AmslerDegree = Val_(cbDegree.SelectedItem.ToString, True, True, False)
            ' Converts degrees to radians before taking the tangent, for example 3 degrees gives
            ' about 0.05236 rad and a tangent of about 0.0524.
            tanXdeg = Tan(AmslerDegree * 3.1415926 / 180)
            ' Refreshes the distance label after the angle changes.
            GetAbstand()
        Catch generatedExceptionName As Exception
            Dim myex As Exception
            myex = generatedExceptionName
            WriteLog("Properties.cbDegree_SelectedIndexChanged: " & myex.StackTrace & vbNewLine & myex.Message, logmode, 0, 0, True)
        End Try
    End Sub


End Class
