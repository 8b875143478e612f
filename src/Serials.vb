''' <summary>
''' Lets the user unlock features by entering a dashed 25-character voucher code or a longer signed
''' serial, or by requesting a code by e-mail. Button1 submits a plausible voucher through Button2
''' and closes the form. Button2 sends the entry to the online voucher check, to the signature check
''' in Button3, or to the e-mail request. Button3 verifies a signature against SerialHash when
''' online; when offline it stores a voucher in the ini file without checking it. The noInternet
''' field is set in the constructor and refreshed every five seconds by Timer1, and it decides which
''' path Button2 and Button3 take. Results go to the shared AvailFunct flags, Serials_Text, the
''' registry and the voucher ini file.
''' </summary>
Public Class Serials

    ''' <summary>
    ''' True while the last connectivity check failed. Button3 then stores vouchers offline, and
    ''' Button2 reroutes to Button3 with this flag cleared for the call.
    ''' </summary>
    Private noInternet As Boolean = False
    ''' <summary>
    ''' A voucher saved earlier. It is only used when it is not the "XX-XX" placeholder pattern, and
    ''' when non-empty it is put in the text box on every activation.
    ''' </summary>
    Private currentVoucher As String = ""

    Private MsgBoxO As Form

    Public Sub New()
        Me.InitializeComponent()
        r2lControls(Me)

        currentVoucher = ReadFromIniFile(voucherFile, "Voucher", "No", "")
        ' A stored value containing the placeholder pattern counts as no voucher, so the text box
        ' is not pre-filled with it.
        If InStr(currentVoucher, "XX-XX") > 0 Then currentVoucher = ""

        Button1.Height = 48
        Button2.Height = Button1.Height
        Button3.Height = Button1.Height

        Button1.Text = St(80)

        Button2.Enabled = True
        Button2.Text = St(82)

        If Not clsNetwork.AvailInternetSync(False) Then
            noInternet = True
            Button2.Enabled = False
            Button2.Text = St(217)
            Button3.Visible = False
        End If

        Label2.Font = mellanoFontBold
        ' The form active while this one is built is kept as the owner for every message box shown
        ' here.
        MsgBoxO = ActiveForm
        Me.Height = Button1.Top + Button1.Height + ModLANLETRA.winPadding + 40
        'timer
        Timer1.Interval = 5000
        Timer1.Enabled = True


    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        ' Holding CTRL skips voucher handling and goes straight to signature checking.
        Dim keycombi = WinKey(True)
        If keycombi = "CTRL" Then
            Button3_Click(sender, e)
        Else
            ' Test starten, falls Lizenz eingetragen
            If TextBox1.Text.Length = 29 _
            AndAlso ShannonEntropy(UCase(Replace(TextBox1.Text, "-", ""))) > 3.8 Then
                ' Only a 29-character entry, whose dash-stripped upper-case text has Shannon
                ' entropy above 3.8, is submitted. This filters out short or repetitive input such
                ' as "XXXXX-XXXXX-…". Any other entry just closes the form.
                Button2_Click(sender, e)

            End If
            Me.Close()
        End If

    End Sub
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        ' Lizenz eingeben
        Dim CrLf As String = htmlCrLf
        Dim mText As String
        Dim eLicense As String = ""

        Dim t4 As String = ""

        Dim vListe = False

        Dim mCountry = GetLocalCountry()
        Dim WasInside As Boolean = False

        Dim emsg2 As String = ""

        ScreenMousePointer(Me, MousePointer.hourglass)

        If Not noInternet Then
            If WinKey(True) <> "CTRL" Then
                ' More than three dashes, or fewer than 30 characters, marks the entry as a
                ' voucher. A longer entry with few dashes is treated as a signature, or as empty
                ' space for the e-mail request.
                If CountCharInStr(TextBox1.Text, "-") > 3 Or TextBox1.Text.Length < 30 Then
                    eLicense = Replace(TextBox1.Text, "-", "")
                    eLicense = UCase(eLicense)
                    If eLicense.Length = 25 Then
                        ' Rebuilds the canonical form of five groups of five. For example,
                        ' "abcdefghijklmnopqrstuvwxy" becomes "ABCDE-FGHIJ-KLMNO-PQRST-UVWXY",
                        ' however the user placed the dashes.
                        eLicense = Left_(eLicense, 5) _
                        & "-" & Mid(eLicense, 6, 5) _
                        & "-" & Mid(eLicense, 11, 5) _
                        & "-" & Mid(eLicense, 16, 5) _
                        & "-" & Mid(eLicense, 21, 5)

                        WriteLog("Serials.Button2_click; VCode: " & eLicense, 999)

                        If Not clsUpdate.CheckVoucher(eLicense, UserVersion, MsgBoxO, emsg2) Then
                            ' A failed check whose error text contains this fixed code still
                            ' unlocks the first two features, just like a successful check.
                            If InStr(emsg2, "2146233079") > 0 Then
                                WasInside = True
                                AvailFunct(0) = True
                                AvailFunct(1) = True
                            Else
                                WasInside = False
                            End If
                        Else
                            WasInside = True
                            vListe = False
                            AvailFunct(0) = True
                            AvailFunct(1) = True
                        End If

                    Else
                        WasInside = False
                    End If
                    If Not WasInside Then
                        ' The sender text tells which button started the call. Button1 carries
                        ' caption St(80) and gets an OK-only notice; otherwise the user chooses
                        ' with Yes/No whether the form stays open for another try.
                        If InStr(sender.ToString, St(80), vbTextCompare) > 0 Then
                            MsgBox_(mellanoFontMSG, St(67), MsgBoxO, MessageBoxButtons.OK, St(39), MessageBoxIcon.Information)

                            vListe = True
                        Else
                            Dim rx As MsgBoxResult = MsgBox_(mellanoFontMSG, St(66), MsgBoxO, MessageBoxButtons.YesNo, St(39), MessageBoxIcon.Information)
                            If rx = MsgBoxResult.Yes Then
                                vListe = True
                            Else
                                vListe = False
                            End If
                        End If
                    End If
                Else
                    ' Entries over 200 characters without the voucher pattern are taken as a
                    ' signature and passed to Button3.
                    If TextBox1.Text.Length > 200 Then
                        Button3_Click(sender, e)

                    Else
                        Dim CodeText As String = ""
                        ' The feature name shown and put in the mail depends on SerialsNo 0, 1 or
                        ' 2. Any other value leaves it empty.
                        If SerialsNo = 0 Then CodeText = "Metamorphopsien"
                        If SerialsNo = 1 Then CodeText = St(2)
                        If SerialsNo = 2 Then CodeText = "Skotom"

                        Label2.Text = CodeText

                        ' German-speaking country codes get the German request text; all others
                        ' get English.
                        If mCountry = "DE" Or mCountry = "AT" Or mCountry = "LI" _
                            Or mCountry = "LU" Or mCountry = "CH" Then
                            mText = "Sehr geehrte Damen und Herren" & CrLf & CrLf _
                        & "Ich benötige für das Programm LANLETRA einen Freischaltcode für " _
                        & CodeText & " bei folgender gehashten Seriennummer: " & SerialHash & CrLf & CrLf

                            mText = mText & "Nach der Überweisung des Rechnungsbetrages von " & My.Resources.price _
                           & " auf das Konto: " & CrLf
                            mText = mText & "Apotheker und Ärztebank" & CrLf
                            mText = mText & "mellano" & CrLf
                            mText = mText & "Kto: 000 00 00" & CrLf
                            mText = mText & "Blz.: 000 000 00" & CrLf
                            mText = mText & "BIC: XXXXDEXXXXX" & CrLf
                            mText = mText & "IBAN: DE00 0000 0000 0000 0000 00" & CrLf
                            mText = mText & "erhalte ich eine Rechnung und den Freischaltcode per E-Mail. Meine Rechnungsdaten finden Sie hier:" _
                            & CrLf & CrLf

                            mText = mText & "Mit freundlichem Gruß" & CrLf

                            ' The invoice template depends on UserVersion: "S" picks one file and
                            ' any other value picks the other. The download lands in t4 and is
                            ' also saved to MyDocFolder.
                            If UserVersion = "S" Then
                                clsNetwork.GetHttpFile(UrlAMDDB & TemplateRechStnd, False, t4, 30000, MyDocFolder & TemplateRechStnd)
                            Else
                                clsNetwork.GetHttpFile(UrlAMDDB & TemplateRechProf, False, t4, 30000, MyDocFolder & TemplateRechProf)
                            End If

                        Else
                            mText = "Dear Ladies and Gentlemen" & CrLf & CrLf _
                        & "I request a LANLETRA Code for " & CodeText & ". The hashed Serial of my Computer is: " & SerialHash & CrLf & CrLf

                            mText = mText & "After transfering " & My.Resources.price _
                           & " or equivalent in other currencies to the account: " & CrLf

                            mText = mText & "Apotheker und Ärztebank" & CrLf
                            mText = mText & "mellano" & CrLf
                            mText = mText & "Account: 000 00 00" & CrLf
                            mText = mText & "Bank: 000 000 00" & CrLf
                            mText = mText & "BIC: XXXXDEXXXXX" & CrLf
                            mText = mText & "IBAN: DE00 0000 0000 0000 0000 00" & CrLf
                            mText = mText & "I will receive an invoice and the code via E-Mail. Please find attached my invoice information:" _
                            & CrLf & CrLf

                            mText = mText & "Best regards" & CrLf

                            If UserVersion = "S" Then
                                clsNetwork.GetHttpFile(UrlAMDDB & "LANLETRA_user_rech_en.txt", False, t4, 30000, MyDocFolder & "LANLETRA_user_rech_en.txt")
                            Else
                                clsNetwork.GetHttpFile(UrlAMDDB & "LANLETRA_prof_rech_en.txt", False, t4, 30000, MyDocFolder & "LANLETRA_prof_rech_en.txt")
                            End If

                        End If
                        ' A downloaded template replaces the composed text completely, with its
                        ' %serialhash% placeholder filled in. The built text is used only when the
                        ' download returned nothing.
                        If t4.Length > 0 Then mText = Replace(t4, "%serialhash%", SerialHash)

                        CreateEmail("postmaster@vendor.example", "Freischaltcode", mText)

                        ' Waits two seconds after handing the message to CreateEmail before the
                        ' form closes.
                        Pause2(2000)

                    End If
                End If
            Else
                Button3_Click(sender, e)
            End If
        Else
            ' When offline, noInternet is cleared around the call so Button3 takes its online
            ' signature path. The saved value is restored afterwards.
            Dim x = noInternet
            noInternet = False
            Button3_Click(sender, e)
            noInternet = x
        End If
        ScreenMousePointer(Me, MousePointer.normal)
        ' vListe is set only when a voucher failed and the form should stay open. Every other path
        ' closes the form here.
        If Not vListe Then Me.Close()

    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        Try
            If Not noInternet Then
                ScreenMousePointer(Me, MousePointer.hourglass)

                ' The entry is read as hex and converted to Base64 before being checked as a
                ' signature. Serials_Text is reset to the raw entry afterwards.
                Serials_Text = cvtHex2Base64(TextBox1.Text)

                If Len(TextBox1.Text) > 10 Then
                    ' The signature over SerialHash is checked with the public key for this
                    ' SerialsNo, and the result becomes the feature flag directly.
                    AvailFunct(SerialsNo - 1) = clsCrypto.RSASignChk(SerialHash, Serials_Text, xmlPublicKey(SerialsNo - 0))
                    If AvailFunct(SerialsNo - 1) Then
                        ' Only a verified serial is persisted, under a value named "Serial" plus
                        ' SerialsNo.
                        wrkRegEntry(-(2 ^ 31 - 1), "SOFTWARE\mellano\" &
                                    Serials_MyShortTitle,
                                    "Serial" & SerialsNo, 3, arbeiteMit.Schreiben, TextBox1.Text)

                    End If
                    Serials_Text = TextBox1.Text
                    If AvailFunct(SerialsNo - 1) = True Then
                        Me.Close()
                    Else
                        ' On a failed check, OK keeps the form open for another entry and Cancel
                        ' closes it.
                        Dim dr = MsgBox_(mellanoFontMSG, St(66), MsgBoxO, MessageBoxButtons.OKCancel, St(39), MessageBoxIcon.Information)
                        If dr = MsgBoxResult.Cancel Then
                            Me.Close()
                        End If
                    End If

                End If
            Else
                ' Offline, any 29-character entry without an "X" is saved as the voucher and
                ' unlocks the first feature without verification. The form closes either way.
                If TextBox1.Text.Length = 29 _
                AndAlso InStr(UCase(TextBox1.Text), "X") = 0 Then
                    Serials_Text = TextBox1.Text
                    WriteToIniFile(voucherFile, "Voucher", "No", Serials_Text)
                    AvailFunct(0) = True
                End If
                Me.Close()
            End If

        Catch ex As Exception
            ' Exceptions are logged and swallowed, so the pointer reset below still runs.
            WriteLog("error in Serials.Button_Click: " & ex.StackTrace _
                     & vbCrLf & ex.Message, logmode, Err.Number)
        End Try
        ScreenMousePointer(Me, MousePointer.normal)

    End Sub

    Private Sub Serials_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        Dim CodeText As String = ""
        ' Chr(251) in Serials_Label marks line breaks.
        Label1.Text = Replace(Serials_Label, Chr(251), vbLf)
        ' This runs on every activation. Each time the form regains focus, the text box is reset
        ' to Serials_Text, or to the stored voucher when one exists.
        TextBox1.Text = Serials_Text

        If currentVoucher.Length > 0 Then TextBox1.Text = currentVoucher

        Me.Text = "Serials - " & Serials_Text
        If SerialsNo = 0 Then CodeText = "Metamorphopsien"
        If SerialsNo = 1 Then CodeText = St(2)
        If SerialsNo = 2 Then CodeText = "Skotom"

        Label2.Text = CodeText
    End Sub

    Private Sub TextBox1_KeyUp(sender As Object, e As KeyEventArgs) Handles TextBox1.KeyUp
        Dim selPos As Integer

        selPos = TextBox1.SelectionStart

        If selPos = TextBox1.Text.Length Then
            ' When the caret is at the end, a large value is used. The text box clamps it to the
            ' new length, so the caret stays at the end after reformatting.
            selPos = 99999
        End If
        ' Text ending in "=" is left unformatted, so signature text is not rewritten by
        ' formatVoucherCode.
        If Right_(TextBox1.Text, 1) <> "=" Then
            Dim t As String = formatVoucherCode(TextBox1.Text)
            TextBox1.Text = t
            TextBox1.SelectionStart = selPos
        End If

    End Sub
    Private Sub TextBox1_TextChanged(sender As Object, e As EventArgs) Handles TextBox1.TextChanged
        Dim selPos As Integer

        selPos = TextBox1.SelectionStart

        If selPos = TextBox1.Text.Length Then
            selPos = 99999
        End If
        ' The caption follows the shape of the entry, and later tests win. For example,
        ' "ABCDE-FGHIJ-KLMNO-PQRST-UVWXY" has four dashes and gets St(83).
        If TextBox1.Text.Length > 10 And Button2.Enabled Then
            If TextBox1.Text.Length > 30 Then Button2.Text = St(82)
            If Right_(TextBox1.Text, 1) = "=" Then Button2.Text = St(81)
            If CountCharInStr(TextBox1.Text, "-") = 4 Then Button2.Text = St(83)
        End If

        ' A very long entry re-enables Button2 even when the connectivity check disabled it.
        If TextBox1.Text.Length > 300 And Not Button2.Enabled Then
            Button2.Enabled = True
            Button2.Text = St(82)
        End If
        TextBox1.SelectionStart = selPos
    End Sub

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        ' The timer is stopped during the blocking check so ticks cannot stack up, then restarted.
        Timer1.Enabled = False
        If Not clsNetwork.AvailInternetSync(True) Then
            noInternet = True
            Button2.Enabled = False
            Button2.Text = St(217)
            Button3.Visible = False
        Else
            noInternet = False
            Button2.Enabled = True
            Button2.Text = St(82)
        End If
        Timer1.Enabled = True

    End Sub

End Class
