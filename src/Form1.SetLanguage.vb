' Applies the current display language and reading direction to the main window. It optionally
' runs the login dialog first, then sets fonts and right-to-left layout on the controls and menus.
' After that it fills the captions, tooltips and help settings of buttons, menu items and input
' fields from the entries St(n) and Sh(n). Captions are replaced only when the St entry is
' non-empty, so the existing text survives as a fallback, while most tooltips take the Sh entry as
' it is, even when empty. Some menu entries are removed or disabled depending on Lizenz,
' noAbrechnung and AvailFunct. It ends by refreshing status and controls, showing the form and
' rebuilding the tree view, with every error logged and skipped rather than thrown.
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' withLogin defaults to False, so the login dialog runs only when a caller passes True. Copied
    ''' captions depend on statement order: SpeichernToolStripMenuItem,
    ''' FeldSpeichernToolStripMenuItem, AnzeigenToolStripMenuItem and
    ''' ListeNeuAufbauenToolStripMenuItem take the Text of cmdSave, cmdOpen or
    ''' AktualisierenToolStripMenuItem, so each source must be assigned before it is copied. For
    ''' cmdSave, AvailFunct(9) chooses the entry: when True, St(190) is used and help is switched
    ''' on; otherwise St(58) is used. Example: AvailFunct(9) is True and St(190) is empty, so
    ''' cmdSave keeps its existing caption, and both save menu items copy that unchanged caption.
    ''' </summary>
    Public Sub Form1_SetLanguage(Optional withLogin As Boolean = False)
        ' Together with the Resume Next in the handler, a failing statement is logged and skipped,
        ' so one bad caption or control does not stop the rest of the relabelling, nor the final
        ' Me.Show and UpdateTreeViewFast.
        On Error GoTo ErrorHandler
        ' Loop variable for both direction branches. For Each over Me.Controls visits only the
        ' form's direct children, and menu items are not controls at all, so menu items and the
        ' RightToLeftLayout of the tree views need their own assignments. The loop also gives
        ' every direct child app4eyesFont, which is why lblInfo1 receives app4eyesFontBold only
        ' after the loop.
        Dim cnt As Windows.Forms.Control
        Dim v1 As String
        Dim v2 As String


        ' Entry marker in the log; two more markers follow before ShowStatus and redrawControls,
        ' so a log trace shows how far the method got.
        WriteLog("Do Form1_SetLanguage", 1100, 0, 0, True)

        ' The login runs before any relabelling. The mode value howToUseLoginFrm has to be
        ' assigned ahead of ShowDialog if the dialog is to see it when it loads.
        If withLogin Then
10:         howToUseLoginFrm = loginas.login
            ' ShowDialog blocks until the login dialog closes, so none of the layout below runs
            ' while it is open. Its result is not checked here, so the method continues whatever
            ' the outcome.
            frmLogin.ShowDialog()
            frmLogin = Nothing
        End If

20:     Text2.Font = app4eyesFont
30:     Text2.AutoSize = False
40:     cmbSuchtext.Font = app4eyesFont
50:     TreeView1.Font = app4eyesFont




60:     If right2left Then
70:         Me.RightToLeft = RightToLeft.Yes

90:         For Each cnt In Me.Controls
100:            hp.SetHelpNavigator(cnt, HelpNavigator.Topic)
110:            cnt.RightToLeft = RightToLeft.Yes
120:            cnt.Font = app4eyesFont
            Next
130:        MenuStrip1.RightToLeft = Windows.Forms.RightToLeft.Yes
140:        Call SetMenuStripItem(MenuStrip1, True)
150:        TreeView1.RightToLeftLayout = True
160:        TreeView2.RightToLeftLayout = True


170:        DateiToolStripMenuItem.RightToLeft = RightToLeft.Yes
180:        StammDatenToolStripMenuItem.RightToLeft = RightToLeft.Yes
190:        AuswertungenToolStripMenuItem.RightToLeft = RightToLeft.Yes
200:        AnsichtToolStripMenuItem.RightToLeft = RightToLeft.Yes
210:        ToolsToolStripMenuItem.RightToLeft = RightToLeft.Yes
220:        HilfeToolStripMenuItem.RightToLeft = RightToLeft.Yes
230:        EinstellungenToolStripMenuItem.RightToLeft = RightToLeft.Yes
240:        ToolStripProgressBar1.RightToLeft = RightToLeft.Yes

250:        Text2.RightToLeft = RightToLeft.Yes
260:        cmbSuchtext.RightToLeft = RightToLeft.Yes
        Else
270:        Me.RightToLeft = RightToLeft.No
290:        For Each cnt In Me.Controls
300:            hp.SetHelpNavigator(cnt, HelpNavigator.Topic)
310:            cnt.RightToLeft = RightToLeft.No
320:            cnt.Font = app4eyesFont
            Next
330:        MenuStrip1.RightToLeft = Windows.Forms.RightToLeft.No
340:        Call SetMenuStripItem(MenuStrip1, False)
350:        RTB1.RightToLeft = RightToLeft.No

360:        TreeView1.RightToLeftLayout = False
370:        TreeView2.RightToLeftLayout = False
        End If

380:    ContextMenuStrip1.Font = app4eyesFont

400:    lblInfo1.Font = app4eyesFontBold
410:    ToolTip1.AutoPopDelay = ttAutoPopDelay
420:    ToolTip1.AutomaticDelay = ttAutomaticDelay


430:    ToolTip1.SetToolTip(cmdSave, Sh(42))
440:    If AvailFunct(9) Then
450:        If St(190).Length > 0 Then cmdSave.Text = St(190)
460:        hp.SetShowHelp(cmdSave, True)
        Else
470:        If St(58).Length > 0 Then cmdSave.Text = St(58)
        End If

480:    hp.SetHelpKeyword(cmdSave, "start.htm#_Toc443484314")

490:    SpeichernToolStripMenuItem.Enabled = AvailFunct(0)
500:    SpeichernToolStripMenuItem.Text = cmdSave.Text
510:    SpeichernToolStripMenuItem.ToolTipText = Sh(42)
520:    FeldSpeichernToolStripMenuItem.Text = cmdSave.Text

530:    ToolTip1.SetToolTip(cmdOpen, Sh(140))
540:    If St(59).Length > 0 Then cmdOpen.Text = St(59)
550:    hp.SetHelpKeyword(cmdOpen, "start.htm#_Toc443484315")
560:    AnzeigenToolStripMenuItem.Text = cmdOpen.Text
570:    AnzeigenToolStripMenuItem.Enabled = AvailFunct(0)
580:    AnzeigenToolStripMenuItem.ToolTipText = Sh(140)
590:    FeldLadenToolStripMenuItem.Text = cmdOpen.Text
600:    FeldLadenToolStripMenuItem.ToolTipText = AnzeigenToolStripMenuItem.ToolTipText


610:    ToolTip1.SetToolTip(cmdPrint, Sh(139))
620:    If St(60).Length > 0 Then cmdPrint.Text = St(60)
630:    hp.SetHelpKeyword(cmdPrint, "start.htm#_Toc443484316")
640:    DruckenToolStripMenuItem.Text = cmdPrint.Text & "..."
650:    ToolTip1.SetToolTip(cmdNull, Sh(131))
660:    DruckenToolStripMenuItem.ToolTipText = Sh(139)
670:    hp.SetHelpKeyword(cmdNull, "start.htm#_Toc443484318")
680:    If St(35).Length > 0 Then cmdNull.Text = St(35)

690:    hp.SetHelpKeyword(PicB1, "start.htm#_Toc443484309")

700:    If St(91).Length > 0 Then DateiToolStripMenuItem.Text = St(91)

710:    If St(92).Length > 0 Then AlleAuffächernToolStripMenuItem.Text = St(92)
720:    AlleAuffächernToolStripMenuItem.ToolTipText = Sh(123)
730:    If St(93).Length > 0 Then AlleReduzierenToolStripMenuItem.Text = St(93)

740:    If St(94).Length > 0 Then AktualisierenToolStripMenuItem.Text = St(94)
750:    AktualisierenToolStripMenuItem.ToolTipText = Sh(117)

760:    If St(95).Length > 0 Then PatientenAuswertenToolStripMenuItem.Text = St(95)
770:    If St(95).Length > 0 Then PatientenAuswertenToolStripMenuItem1.Text = St(95)
780:    PatientenAuswertenToolStripMenuItem1.ToolTipText = Sh(98)
790:    PatientenAuswertenToolStripMenuItem1.Enabled = False

800:    If St(96).Length > 0 Then AuswertungenToolStripMenuItem.Text = St(96)
810:    If St(112).Length > 0 Then NeuerPatientToolStripMenuItem.Text = St(112)
820:    NeuerPatientToolStripMenuItem.ToolTipText = Sh(89)
830:    If St(42).Length > 0 Then UnbekannteDateienToolStripMenuItem.Text = "'" & St(42) & "'"
840:    If St(116).Length > 0 Then FileInfoToolStripMenuItem.Text = St(116)
850:    FileInfoToolStripMenuItem.ToolTipText = Sh(134)
860:    If St(150).Length > 0 Then DatensicherungToolStripMenuItem.Text = St(150)
870:    DatensicherungToolStripMenuItem.ToolTipText = Sh(112)
880:    If St(151).Length > 0 Then RestoreToolStripMenuItem.Text = St(151)
890:    RestoreToolStripMenuItem.ToolTipText = Sh(113)


900:    If St(160).Length > 0 Then EinstellungenToolStripMenuItem.Text = St(160)
910:    EinstellungenToolStripMenuItem.ToolTipText = Sh(92)
920:    If St(29).Length > 0 Then ProgrammBeendenToolStripMenuItem.Text = St(29)
930:    ProgrammBeendenToolStripMenuItem.ToolTipText = Sh(93)
940:    If St(109).Length > 0 Then
            ' Written as a block If instead of the one-line form used for most captions, but the
            ' rule is the same: an empty St(109) keeps the existing caption.
            chgPasswordToolStripMenuItem.Text = St(109)
        End If
950:    If St(106).Length > 0 Then
            ' This tooltip comes from St(106), not from Sh as for the other menu tooltips. It is
            ' replaced only when that entry is non-empty.
            chgPasswordToolStripMenuItem.ToolTipText = St(106)
        End If


960:    If St(161).Length > 0 Then ToolsToolStripMenuItem.Text = St(161)
970:    If St(162).Length > 0 Then ImportToolStripMenuItem.Text = St(162)
980:    If St(163).Length > 0 Then PatientenMailToolStripMenuItem.Text = St(163)
990:    PatientenMailToolStripMenuItem.ToolTipText = Sh(107)
1000:   If St(342).Length > 0 Then PatReplyMailToolStripMenuItem.Text = St(342)
1010:   PatReplyMailToolStripMenuItem.ToolTipText = Sh(222)
1020:   If St(180).Length > 0 Then HilfeToolStripMenuItem.Text = St(180)
1030:   If St(181).Length > 0 Then ÜberUnsToolStripMenuItem.Text = St(181)

1040:   If St(183).Length > 0 Then WizardToolStripMenuItem.Text = St(183)


1050:   If St(341).Length > 0 Then AboutComputerToolStripMenuItem.Text = St(341)
1060:   If St(202).Length > 0 Then CsHelpToolStripMenuItem.Text = St(202)

1070:   If St(122).Length > 0 Then ToolStripMenuItem13.Text = St(122)
1080:   ToolStripMenuItem13.ToolTipText = Sh(99)
1090:   ToolStripMenuItem13.Enabled = False
1100:   If St(122).Length > 0 Then OCTAnzeigenToolStripMenuItem.Text = St(122)
1110:   OCTAnzeigenToolStripMenuItem.ToolTipText = ToolStripMenuItem13.ToolTipText
1120:   If St(60).Length > 0 Then DruckenToolStripMenuItem1.Text = St(60)
1130:   If St(123).Length > 0 Then PatientenlisteToolStripMenuItem.Text = St(123)
1140:   PatientenlisteToolStripMenuItem.ToolTipText = Sh(144)
1150:   If St(124).Length > 0 Then AusblendenToolStripMenuItem.Text = St(124)
1160:   AusblendenToolStripMenuItem.ToolTipText = Sh(136)

1170:   If St(184).Length > 0 Then ExportToolStripMenuItem.Text = St(184)
1180:   If St(185).Length > 0 Then PatientenToolStripMenuItem.Text = St(185)
1190:   PatientenToolStripMenuItem.ToolTipText = Sh(109)

1200:   If St(189).Length > 0 Then AddDataToolStripMenuItem.Text = St(189)
1210:   AddDataToolStripMenuItem.ToolTipText = Sh(100)
1220:   If St(189).Length > 0 Then AddDataToolStripMenuItem1.Text = St(189)
1230:   AddDataToolStripMenuItem1.ToolTipText = AddDataToolStripMenuItem.ToolTipText
1240:   AddDataToolStripMenuItem1.Enabled = False

1250:   If St(167).Length > 0 Then AccountingToolStripMenuItem.Text = St(167)
1260:   AccountingToolStripMenuItem.ToolTipText = Sh(114)


1270:   If Lizenz.Length > 0 Then noAbrechnung = True
1280:   If noAbrechnung Then
1290:       AccountingToolStripMenuItem.Enabled = False
1300:       ToolsToolStripMenuItem.DropDownItems.Remove(AccountingToolStripMenuItem)
1310:       ToolsToolStripMenuItem.DropDownItems.Remove(ToolStripMenuItem15)
        End If


1350:   ToolDatenToolStripMenuItem.DropDownItems.Remove(UnhideExamToolStripMenuItem)

1360:   ToolDatenToolStripMenuItem.DropDownItems.Remove(SetDateToolStripMenuItem)

1370:   If St(231).Length > 0 Then AnsichtToolStripMenuItem.Text = St(231)

1380:   If St(100).Length > 0 Then SelLineToolStripMenuItem.Text = St(100)
1390:   SelLineToolStripMenuItem.ToolTipText = Sh(104)
1400:   SelLineToolStripMenuItem.Checked = SelLineBehave

1410:   If St(192).Length > 0 Then HelpIndexToolStripMenuItem.Text = St(192)
1420:   If St(191).Length > 0 Then UpdateToolStripMenuItem.Text = St(191)
1430:   UpdateToolStripMenuItem.ToolTipText = Sh(121)

1440:   If St(205).Length > 0 Then StammDatenToolStripMenuItem.Text = St(205)

1450:   If St(206).Length > 0 Then PatAnlegenToolStripMenuItem.Text = St(206)
1460:   PatAnlegenToolStripMenuItem.ToolTipText = Sh(94)

1470:   If St(207).Length > 0 Then MailToToolStripMenuItem.Text = St(207)
1480:   MailToToolStripMenuItem.ToolTipText = Sh(91)
1490:   If St(257).Length > 0 Then ToolDatenToolStripMenuItem.Text = St(257)

1500:   If St(258).Length > 0 Then EyeSwapToolStripMenuItem.Text = St(258)
1510:   EyeSwapToolStripMenuItem.ToolTipText = Sh(97)

1520:   SetDateToolStripMenuItem.Text = "Set date..."
1530:   UnhideExamToolStripMenuItem.Text = "Unhide exam..."


1540:   If St(259).Length > 0 Then WebCamToolStripMenuItem.Text = St(259)
1550:   WebCamToolStripMenuItem.ToolTipText = Sh(115)
1560:   If St(270).Length > 0 Then Grafik3DToolStripMenuItem.Text = St(270)
1570:   Grafik3DToolStripMenuItem.ToolTipText = Sh(105)

1580:   If St(266).Length > 0 Then FlickerContextMenToolStripMenuItem.Text = St(266)
1590:   FlickerContextMenToolStripMenuItem.ToolTipText = Sh(101)

1600:   If St(266).Length > 0 Then FlickerToolStripMenuItem.Text = St(266)
1610:   FlickerToolStripMenuItem.ToolTipText = FlickerContextMenToolStripMenuItem.ToolTipText

1620:   If St(297).Length > 0 Then ReportsToolStripMenuItem.Text = St(297)
1630:   If St(292).Length > 0 Then NotseenToolStripMenuItem.Text = St(292)
1640:   NotseenToolStripMenuItem.ToolTipText = Sh(102)
1650:   If St(293).Length > 0 Then NegTrendToolStripMenuItem.Text = St(293)
1660:   NegTrendToolStripMenuItem.ToolTipText = Sh(103)
1670:   If St(296).Length > 0 Then InvitationToolStripMenuItem.Text = St(296)
1680:   If St(268).Length > 0 Then StatisticsRToolStripMenuItem.Text = St(268)
1700:   StatisticsRToolStripMenuItem.ToolTipText = Sh(110)
1710:   If St(356).Length > 0 Then HideMessToolStripMenuItem.Text = St(356)
1720:   HideMessToolStripMenuItem.ToolTipText = Sh(133)
1730:   If St(193).Length > 0 Then TicketSysToolStripMenuItem.Text = St(193)
1740:   If St(284).Length > 0 Then FAQToolStripMenuItem.Text = St(284)


1750:   If St(78).Length > 0 Then SaveAsToolStripMenuItem.Text = St(78)
1760:   SaveAsToolStripMenuItem.ToolTipText = Sh(90)
1770:   SaveAsToolStripMenuItem.Enabled = AvailFunct(0)


1780:   ListeNeuAufbauenToolStripMenuItem.Text = AktualisierenToolStripMenuItem.Text
1790:   ListeNeuAufbauenToolStripMenuItem.ToolTipText = AktualisierenToolStripMenuItem.ToolTipText


1800:   If St(148).Length > 0 Then CopyValuesToolStripMenuItem.Text = St(148)
1810:   CopyValuesToolStripMenuItem.ToolTipText = Sh(132)
1820:   If St(368).Length > 0 Then CalibrationToolStripMenuItem.Text = St(368)
1830:   CalibrationToolStripMenuItem.ToolTipText = Sh(119)

1840:   If St(33).Length > 0 Then cbHori.Text = St(33)
1850:   hp.SetHelpString(cbHori, Sh(8))
1860:   ToolTip1.SetToolTip(cbHori, Sh(8))
1870:   If St(283).Length > 0 Then PutSerialToolStripMenuItem.Text = St(283)
1880:   PutSerialToolStripMenuItem.ToolTipText = Sh(120)

1890:   If St(389).Length > 0 Then CommunicationToolStripMenuItem.Text = St(389)
1900:   If St(246).Length > 0 Then EMailToolStripMenuItem.Text = St(246)
1910:   EMailToolStripMenuItem.ToolTipText = Sh(129)

1920:   If St(315).Length > 0 Then SMSToolStripMenuItem.Text = St(315)
1930:   If St(318).Length > 0 Then PatientenMailToolStripMenuItem1.Text = St(318)
1940:   PatientenMailToolStripMenuItem1.ToolTipText = Sh(95)
1950:   If St(315).Length > 0 Then SMSToolStripMenuItem1.Text = St(315)
1960:   If St(96).Length > 0 Then SMSToolStripMenuItem1.ToolTipText = St(96)
1970:   If St(311).Length > 0 Then TemplatesToolStripMenuItem.Text = St(311)
1980:   TemplatesToolStripMenuItem.ToolTipText = ""
1990:   SMSToolStripMenuItem.Enabled = False
2000:   SMSToolStripMenuItem1.Enabled = True

2010:   ToolTip1.SetToolTip(cbVert, Sh(9))

2020:   If St(34).Length > 0 Then cbVert.Text = St(34)
2030:   hp.SetHelpString(cbVert, Sh(9))

2040:   ToolTip1.SetToolTip(cbVert, Sh(9))

2050:   If St(77).Length > 0 Then cbWatchDistance.Text = St(77)

2060:   If St(77).Length > 0 Then MNUDistanceToolStripMenuItem.Text = St(77)
2070:   MNUDistanceToolStripMenuItem.ToolTipText = Sh(116)

2080:   ToolTip1.SetToolTip(Text1, Sh(134))
2090:   hp.SetHelpString(Text1, Sh(11))

2100:   If Sh(11).Length > 0 Then
            ' Help for Text1 is enabled only when its help string Sh(11) has text. Its tooltip
            ' uses a different entry, Sh(134), the same one given to FileInfoToolStripMenuItem.
            hp.SetShowHelp(Text1, True)
        Else
            ' An empty help string switches help off for Text1 rather than leaving it on with
            ' nothing to show.
            hp.SetShowHelp(Text1, False)
        End If

2110:   ToolTip1.SetToolTip(Text2, Sh(6))
2120:   Text2.ForeColor = colHintText
2130:   If St(115).Length > 0 Then Text2.Text = St(115)
2140:   hp.SetHelpString(Text2, Sh(7))

2150:   If Sh(7).Length > 0 Then
            ' Text2 shares Sh(6) for its tooltip and Sh(7) for help with cmbSuchtext below. Both
            ' start with St(115) as their text, drawn in colHintText.
            hp.SetShowHelp(Text2, True)
        Else
            hp.SetShowHelp(Text2, False)
        End If
2160:   ToolTip1.SetToolTip(cmbSuchtext, Sh(6))
2170:   cmbSuchtext.ForeColor = colHintText
2180:   If St(115).Length > 0 Then cmbSuchtext.Text = St(115)
2190:   hp.SetHelpString(cmbSuchtext, Sh(7))

2200:   If Sh(7).Length > 0 Then
            ' Kept identical to the Text2 block; changing the entries for one without the other
            ' makes the two search inputs differ.
            hp.SetShowHelp(cmbSuchtext, True)
        Else
            hp.SetShowHelp(cmbSuchtext, False)
        End If

2210:   ToolTip1.SetToolTip(RTB1, Sh(214))
2220:   hp.SetHelpString(RTB1, Sh(124))
2230:   If Sh(124).Length > 0 Then
            ' RTB1 uses three entries: Sh(214) for the tooltip, Sh(124) for help, and that same
            ' Sh(124) again as the tooltip of ExpandToolStripMenuItem.
            hp.SetShowHelp(RTB1, True)
        Else
            hp.SetShowHelp(RTB1, False)
        End If


2240:   ToolTip1.SetToolTip(CheckBox1, Sh(11))
2250:   hp.SetHelpKeyword(CheckBox1, "start.htm#_Toc443484309")

2260:   If Sh(11).Length > 0 Then
            ' CheckBox1 gets a fixed help keyword, yet whether help is shown depends on Sh(11),
            ' the same entry that gates Text1. An empty Sh(11) therefore disables help for both
            ' controls even though the keyword is set.
            hp.SetShowHelp(CheckBox1, True)
        Else
            hp.SetShowHelp(CheckBox1, False)
        End If
2270:   ToolTip1.SetToolTip(CheckBox2, Sh(14))
2280:   hp.SetHelpKeyword(CheckBox2, "start.htm#_Toc443484317")
2290:   If Sh(14).Length > 0 Then
            ' CheckBox2 follows the same scheme, gated by Sh(14), which is also its tooltip.
            hp.SetShowHelp(CheckBox2, True)
        Else
            hp.SetShowHelp(CheckBox2, False)
        End If

2300:   ToolTip1.SetToolTip(lblValues, Sh(43))

2310:   If St(194).Length > 0 Then FehlermeldungToolStripMenuItem.Text = St(194)
2320:   If St(195).Length > 0 Then PatientenMailHolenToolStripMenuItem.Text = St(195)
2330:   PatientenMailHolenToolStripMenuItem.ToolTipText = Sh(108)

2340:   If St(226).Length > 0 Then CurMeasureToolStripMenuItem.Text = St(226)
2350:   CurMeasureToolStripMenuItem.ToolTipText = Sh(111)

2360:   If St(247).Length > 0 Then NotepadToolStripMenuItem.Text = St(247)
2370:   NotepadToolStripMenuItem.ToolTipText = Sh(118)

2380:   If St(206).Length > 0 Then PatAkteToolStripMenuItem.Text = St(206)
2390:   PatAkteToolStripMenuItem.ToolTipText = Sh(127)

2400:   If St(208).Length > 0 Then PatHistoryToolStripMenuItem.Text = St(208)
2410:   PatHistoryToolStripMenuItem.ToolTipText = Sh(128)
2420:   If St(204).Length > 0 Then DownloadManualToolStripMenuItem.Text = St(204)
2430:   If Sh(122).Length > 0 Then
            ' Unlike most tooltips, this one is assigned only when Sh(122) is non-empty, so an
            ' empty entry keeps the existing tooltip instead of clearing it.
            DownloadManualToolStripMenuItem.ToolTipText = Sh(122)
        End If

2440:   If Sh(124).Length > 0 Then
            ' Also guarded; the text is the same Sh(124) used as RTB1's help string.
            ExpandToolStripMenuItem.ToolTipText = Sh(124)
        End If


2450:   If St(411).Length > 0 Then SetupWizardToolStripMenuItem.Text = St(411)


2460:   If St(348).Length > 0 Then HelpInternetToolStripMenuItem.Text = St(348)
2470:   If St(349).Length > 0 Then HelpVideosToolStripMenuItem.Text = St(349)
2480:   If St(350).Length > 0 Then HelpDSGVOToolStripMenuItem.Text = St(350)

2520:   If St(382).Length > 0 Then StandardCardToolStripMenuItem.Text = St(382)


2530:   If St(209).Length > 0 Then CalcCompleteToolStripMenuItem.Text = St(209)
2540:   CalcCompleteToolStripMenuItem.ToolTipText = Sh(126)

2550:   If St(126).Length > 0 Then MnuClickSensitivityToolStripMenuItem.Text = St(126)
2560:   MnuClickSensitivityToolStripMenuItem.ToolTipText = Sh(149)


2570:   hp.SetHelpKeyword(lblValues, "start.htm#_Toc443484319")
2580:   v1 = St(6)
2590:   v2 = St(7)


2600:   If St(20).Length > 0 Then LA.Text = St(20)
2610:   ToolTip1.SetToolTip(LA, St(22))
2620:   hp.SetHelpString(LA, Sh(16))

2630:   If Sh(16).Length > 0 Then
            ' LA's tooltip comes from St(22), not from Sh, while its help string and its help
            ' switch depend on Sh(16).
            hp.SetShowHelp(LA, True)
        Else
            hp.SetShowHelp(LA, False)
        End If

2640:   If St(21).Length > 0 Then RA.Text = St(21)
2650:   ToolTip1.SetToolTip(RA, St(23))
2660:   hp.SetHelpString(RA, Sh(17))

2670:   If Sh(17).Length > 0 Then
            ' RA mirrors LA, with St(23) for the tooltip and Sh(17) for help.
            hp.SetShowHelp(RA, True)
        Else
            hp.SetShowHelp(RA, False)
        End If

2680:   If St(44).Length > 0 Then CheckBox1.Text = St(44)

2690:   If St(32).Length > 0 Then CheckBox2.Text = St(32)

2700:   If St(33).Length > 0 Then cbHori.Text = St(33)

2710:   If St(34).Length > 0 Then cbVert.Text = St(34)

2720:   If St(35).Length > 0 Then cmdNull.Text = St(35)


2730:   If CheckBox1.Checked Then
2740:       If St(43).Length > 0 Then CheckBox1.Text = St(43)
        Else
2750:       If St(44).Length > 0 Then CheckBox1.Text = St(44)
        End If

2760:   hp.SetHelpString(TreeView1, Sh(18))

2770:   If Sh(18).Length > 0 Then
            ' TreeView1's help switch follows Sh(18). Its DrawMode is set to OwnerDrawText further
            ' down, before the tree is refreshed.
            hp.SetShowHelp(TreeView1, True)
        Else
            hp.SetShowHelp(TreeView1, False)
        End If

2780:   hp.SetHelpString(cmbPatient, Sh(19))
2790:   If Sh(19).Length > 0 Then
            ' cmbPatient receives help text Sh(19), but no tooltip is assigned to it here.
            hp.SetShowHelp(cmbPatient, True)
        Else
            hp.SetShowHelp(cmbPatient, False)
        End If
2800:   If St(374).Length > 0 Then btnStart.Text = St(374)

3000:   If St(401).Length > 0 Then ChatToolStripMenuItem.Text = St(401)
3010:   If St(287).Length > 0 Then ToolStripMenuItem21.Text = St(287)
3015:   If St(427).Length > 0 Then MoveScotMarkToolStripMenuItem.Text = St(427)

3020:   TreeView1.DrawMode = TreeViewDrawMode.OwnerDrawText

3030:   If Lizenz.Length > 0 Then
3040:       WebCamToolStripMenuItem.Enabled = False
        End If

3050:   WriteLog("Form1_SetLanguage: ShowStatus", 999, 0, 0, True)
3060:   ShowStatus()
3070:   WriteLog("Form1_SetLanguage: UpdateTreeView...", 999, 0, 0, True)
3080:   redrawControls()
3090:   If Not showtooltipps Then ToolTip1.RemoveAll()

3100:   Me.Show()
3110:   TreeviewHasChanged = False

3150:   UpdateTreeViewFast()

        ' Normal exit; without it, execution would fall through into ErrorHandler. By this point
        ' Me.Show has made the form visible, and TreeviewHasChanged has been reset before
        ' UpdateTreeViewFast. Tooltips are dropped with RemoveAll only after every SetToolTip
        ' call, so a switched-off showtooltipps setting is not undone by a later assignment.
        Exit Sub
ErrorHandler:
        ' Err.Erl reports the nearest numeric label reached before the failing statement, so the
        ' log entry narrows down which assignment failed. Statements without their own label
        ' report the preceding one.
        WriteLog("Form1_SetLanguage: " & Err.Description, logmode, Err.Number, Err.Erl, True)
        ' Resume Next continues with the statement after the one that failed, so that assignment
        ' is simply lost. The control keeps its previous caption, tooltip or layout, and the
        ' remaining steps still run.
        Resume Next
    End Sub
End Class
