' Helpers behind the main form for mail, patient names and Amsler or scotoma editing. One path
' reads a provider's autoconfig XML into IMAP and SMTP settings, and another fetches patient mail
' attachments over IMAP. A third reads the patient name out of an encrypted .rsa measurement file.
' Others fill a patient combo box from the tree and master data, append dated entries to a
' patient's RTF history, and print a picture box. The rest reset drawings and swap left-eye and
' right-eye data, all through module-level state: the eye arrays, PicBox2Printer, printPicture,
' PDelim and RDelim.
Imports WindowsApplication1.BasicFunc
Imports WindowsApplication1.ModLANLETRA.StammPatDataStrk
Imports WindowsApplication1.FarbVerlaufKonst
Imports System.IO
Imports System.Security.Cryptography
Imports System.IO.Compression
Imports Microsoft.Win32

Imports System.Windows
Imports System.Windows.Controls
Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.Numerics
Imports System.Windows.Annotations
Imports System.Web
Imports System.Windows.Ink
Imports System.Windows.Media
Imports winForms = System.Windows.Forms
Imports System.Drawing.Drawing2D
Imports WindowsApplication1.clsCrypto

Partial Module ModLANLETRA
#Region "Patientendaten"
#End Region
#Region "Mailattachments"

#End Region
    ''' <summary>
    ''' Downloads ProviderUrl into ms and, unless the reply contains "error", takes the first imap
    ''' incomingServer block and the first smtp outgoingServer block. Each block found fills its
    ''' host, port and SSL flag through the ByRef parameters; a missing block leaves the caller's
    ''' values as they were. Exceptions are only logged.
    ''' </summary>
    Public Sub getMailProviderInfo(ProviderUrl As String, ByRef MIHost As String, ByRef MIPort As Integer, ByRef MISSL As Boolean, _
                                   ByRef MMHost As String, ByRef MMPort As Integer, ByRef MMSSL As Boolean)
        Try
            Dim ms As String = ""
            clsNetwork.GetHttpFile(ProviderUrl, False, ms, 30000, "")
            ' InStr returns 0 when absent; Text compare means "Error" or "ERROR" anywhere in the
            ' reply also skips parsing.
            If InStr(ms, "error", CompareMethod.Text) = 0 Then
                Dim SockType As String = ""
                Dim Part As String
                Dim SST As String
                Dim EST As String
                Dim Os As Integer = 0
                ' The start marker stops before the closing ">" so the element matches whatever
                ' further attributes follow type="imap".
                SST = "<incomingServer type=""imap"""
                EST = "</incomingServer>"
                Part = GetPartStr(ms, SST, EST, True, True, True, True, 1, False, False, False)
                Os = InStr(ms, SST, CompareMethod.Binary)

                If Part.Length > 0 Then
                    MIHost = GetPartStr(Part, "<hostname>", "</hostname>", True, False, False, True, 1, False, False, False)
                    ' The port text is converted to Integer by assignment; non-numeric text throws
                    ' into the Catch, so the SMTP values are then never set.
                    MIPort = GetPartStr(Part, "<port>", "</port>", True, False, False, True, 1, False, False, False)
                    SockType = GetPartStr(Part, "<socketType>", "</socketType>", True, False, False, True, 1, False, False, False)
                    ' Only a socketType of SSL, in any case, sets the flag; for example STARTTLS
                    ' or plain gives False.
                    If UCase(SockType) = "SSL" Then
                        MISSL = True
                    Else
                        MISSL = False
                    End If
                End If
                Os += Part.Length
                SST = "<outgoingServer type=""smtp"""
                EST = "</outgoingServer>"
                Part = GetPartStr(ms, SST, EST, True, True, True, True, 1, False, False, False)

                If Part.Length > 0 Then
                    MMHost = GetPartStr(Part, "<hostname>", "</hostname>", True, False, False, True, 1, False, False, False)
                    MMPort = GetPartStr(Part, "<port>", "</port>", True, False, False, True, 1, False, False, False)
                    SockType = GetPartStr(Part, "<socketType>", "</socketType>", True, False, False, True, 1, False, False, False)
                    If UCase(SockType) = "SSL" Then
                        MMSSL = True
                    Else
                        MMSSL = False
                    End If
                End If
                ' Both flags are written as "False" after any download without "error", even when
                ' neither server block was found.
                WriteToIniFile(ModLANLETRA.localinifile, "System", "MyMailHostChecked", "False", 3, False, "", 0)
                WriteToIniFile(ModLANLETRA.localinifile, "System", "MyIMAPHostChecked", "False", 3, False, "", 0)
            End If
        Catch ex As Exception
            WriteLog("ModLANLETRA.getMailProviderInfo: " & ex.StackTrace & vbCrLf & ex.Message, logmode, 0, 0, True)
        End Try
    End Sub
    ''' <summary>
    ''' Calls GetMailextIMAP with the module's IMAP host, port, user, password and SSL settings and
    ''' returns its array, or Nothing on an exception. With autom set or no tssl, no progress bar or
    ''' label is handed over; otherwise frm's progress bar and tssl are. The Finally restores the
    ''' status text saved at entry, also after an error.
    ''' </summary>
    Public Function GetPatientMail(ByRef frm As Form1, autom As Boolean, tssl As ToolStripStatusLabel) As String()
        Dim SaveText As String = frm.ToolStripStatusLabel1.Text
        Try
            frm.ToolStripStatusLabel1.Text = "Get patients mail ..."
            Dim MyAttachments As String() = Nothing
            If autom Or IsNothing(tssl) Then
                MyAttachments = clsNetwork.GetMailextIMAP(ModLANLETRA.MyIMAPHost, ModLANLETRA.MyIMAPPort, ModLANLETRA.MyMailUser, _
                                                                       ModLANLETRA.MyMailPwd, ModLANLETRA.MyIMAPSSL, ModLANLETRA.MyIMAPTlsSSLVers, 20000, Nothing, Nothing)
                Return MyAttachments
            Else
                MyAttachments = clsNetwork.GetMailextIMAP(ModLANLETRA.MyIMAPHost, ModLANLETRA.MyIMAPPort, ModLANLETRA.MyMailUser, _
                                                                       ModLANLETRA.MyMailPwd, ModLANLETRA.MyIMAPSSL, ModLANLETRA.MyIMAPTlsSSLVers, 20000, frm.ToolStripProgressBar1, tssl)
                Return MyAttachments
            End If
        Catch ex As Exception
            Return Nothing
        Finally
            frm.ToolStripStatusLabel1.Text = SaveText
        End Try
    End Function
    ''' <summary>
    ''' For .rsa files, unlocks the RSA password, decrypts the RSA block appended to the file to get
    ''' an AES key, and decrypts the payload before it. The name is then taken from between PDelim
    ''' and RDelim. Returns "" for other extensions or on any exception, St(39) when the password
    ''' decrypts empty, and St(267) when the key or the name comes out empty.
    ''' </summary>
    Public Function GetPatNameFromMeasurement(ByVal FiNa As String) As String
        Dim BuArr2() As Byte = Nothing
        Dim FiBuArr() As Byte
        Dim buf As Integer = 0
        Dim BuArr() As Byte
        Dim Datei As String = ""
        Dim spath As String = ""
        Dim Verz As String = ""
        Dim Result As String = ""

        Dim cPwd As String

        Dim os As Integer = 0
        Dim rsaos As Integer = -1
        Dim AesK As Byte() = ModLANLETRA.aesKey
        Dim ofd As New winForms.OpenFileDialog()
        Dim ivb As Byte()

        Dim BuArrsym() As Byte
        Dim SymDecoded As String = ""
        Dim FiCreateDate As Date = DateAndTime.Now
        Dim FiAccDate As Date = DateAndTime.Now
        Dim FiModDate As Date = DateAndTime.Now

        Dim Name As String
        Dim exlen As Integer = 0
        Dim offs As Integer = 0
        Try
            If LCase(GetExt(FiNa, True)) = ".rsa" Then
                FiCreateDate = System.IO.File.GetCreationTime(FiNa)
                FiAccDate = System.IO.File.GetLastAccessTime(FiNa)
                FiModDate = System.IO.File.GetLastWriteTime(FiNa)
                FiBuArr = GetFileBinary(FiNa)
                ' buf starts as the last index of the file bytes.
                buf = FiBuArr.Length - 1
                ' The private key file text is Base64-decoded and AES-decrypted with the module
                ' aesKey; the result is the password for the RSA decryption below.
                ivb = Convert.FromBase64String(GetTextFile(ModLANLETRA.PrivateKeyFile, 8, True, vbCrLf))
                cPwd = DecryptStringFromBytes_Aes(ivb, ModLANLETRA.aesKey, 256)
                If cPwd.Length = 0 Then
                    Return ModLANLETRA.St(39)
                End If
                If GetFileExt(FiNa, True, False) = ".rsa" Then
                    rsaos = RSAAttached(FiBuArr)
                End If
                If GetFileExt(FiNa, True, False) = ".pwd" Then
                    rsaos = 0
                End If
                ' rsaos is where the RSA block starts, and the bytes from there to the end are its
                ' Base64 text. Example: a 1000-byte file with rsaos 700 gives buf 999, BuArrsym of
                ' 300 elements, buf 300, and copies bytes 700 to 999.
                If rsaos > 0 Then
                    ReDim BuArrsym(buf - rsaos)
                    buf = buf - rsaos + 1
                    Array.Copy(FiBuArr, rsaos, BuArrsym, 0, buf)
                    SymDecoded = ByteArray2TextString(BuArrsym, 1, CodePages._Default)
                    ' Base64 padding is at most two "=", so a triple is collapsed before
                    ' decrypting.
                    SymDecoded = Replace(SymDecoded, "===", "==")
                    Datei = ModLANLETRA.crypt.RSADecryptMessage(SymDecoded, cPwd, clsCrypto.EncFromOS.Java)
                    If Datei.Length > 0 Then
                        BuArr = GetFileBinary(FiNa)
                        ' EncFrom decides how much of the file before rsaos is the payload. For 1,
                        ' rsaos-15 bytes are kept, so rsaos 700 keeps bytes 0 to 684. For 2, the
                        ' array holds rsaos-10 elements and rsaos-VERTRES bytes are copied. Any
                        ' other value leaves BuArr2 Nothing and Result "".
                        If EncFrom = 2 Then
                            ReDim BuArr2(rsaos - 11)
                            Array.Copy(BuArr, 0, BuArr2, 0, rsaos - VERTRES)
                        End If
                        If EncFrom = 1 Then
                            ReDim BuArr2(rsaos - 16)
                            Array.Copy(BuArr, 0, BuArr2, 0, rsaos - 15)
                        End If
                        If Not IsNothing(BuArr2) Then
                            ' Bytes 3 and 4 are two hex characters giving exlen, and byte 2
                            ' selects the layout. For "4" or "5", a 5-byte header is stripped and
                            ' offs = 6432 + exlen²·64 + 16, e.g. exlen 2 gives 6704. For "6" or
                            ' "7", 40·scotomaMax is added. Any other layout strips 3 bytes and
                            ' leaves offs 0.
                            exlen = cvtHex2Dec(Chr(BuArr2(3)) & Chr(BuArr2(4)))
                            If Chr(BuArr2(2)).ToString = "4" Or Chr(BuArr2(2)).ToString = "5" Then
                                ReDim BuArr(BuArr2.Length - 6)
                                Array.Copy(BuArr2, 5, BuArr, 0, BuArr2.Length - 5)
                                offs = 6432 + exlen * exlen * 4 * 2 * 4 * 2 + 16
                            ElseIf Chr(BuArr2(2)).ToString = "6" Or Chr(BuArr2(2)).ToString = "7" Then
                                ReDim BuArr(BuArr2.Length - 6)
                                Array.Copy(BuArr2, 5, BuArr, 0, BuArr2.Length - 5)
                                offs = 6432 + exlen * exlen * 4 * 2 * 4 * 2 + 16 + 20 * scotomaMax * 2
                            Else
                                ReDim BuArr(BuArr2.Length - 4)
                                Array.Copy(BuArr2, 3, BuArr, 0, BuArr2.Length - 3)
                            End If

                            Name = DecryptAES(BuArr, TextString2ByteArray(Datei, CodePages.ASCII), 256)
                            ' The decrypted text is read from position offs+1 before Base64
                            ' decoding, skipping the leading offs characters for layouts 4 to 7.
                            Name = ByteArray2TextString(Convert.FromBase64String(Mid_(Name, offs + 1, 0)), 1, CodePages._Default)
                            ' PDelim and RDelim are module fields; cmdNull__Click sets them to
                            ' "Patient:" and "Remark:" in its Ctrl branch.
                            Result = GetPartStr(Name, PDelim, RDelim, True, False, False, True, 1, False, False, False)
                            If Result.Length = 0 Then
                                Result = St(267)
                            End If
                        End If
                        BuArr2 = Nothing
                    Else
                        Result = St(267)
                    End If
                End If
            End If

            If LCase(GetExt(FiNa, True)) = ModLANLETRA.stdFileExt Then
            End If
        Catch ex As Exception
        End Try
        Return Result
    End Function
    ''' <summary>
    ''' Rebuilds the list from top-level tree nodes only, since child nodes are not added. The text
    ''' captured before Clear is used to reselect the first item that starts with it, as FindString
    ''' matches by prefix and ignores case.
    ''' </summary>
    Public Sub getPatfromTree(ByRef cmb As winForms.ComboBox, tv As winForms.TreeView)
        Try
            Dim i As Integer = 0
            Dim j As Integer = 0
            Dim ub As Integer = tv.Nodes.Count - 1
            Dim cpt As String = cmb.Text
            cmb.Items.Clear()
            For i = 0 To ub
                cmb.Items.Add(tv.Nodes(i).Text)
            Next
            cpt = cvtNothingStr(cpt)
            If cpt.Length > 0 Then
                j = cmb.FindString(cvtNothingStr(cpt))
                If j > -1 Then
                    cmb.SelectedIndex = j
                End If
            End If
        Catch ex As Exception
            WriteLog("ModLANLETRA.getPatfromTree: " & ex.StackTrace & vbCrLf & ex.Message, logmode, 0, 0, True)
        End Try
    End Sub
    ''' <summary>
    ''' Lists top-level tree nodes, then appends each non-empty master-data name that FindString
    ''' does not match. Because the match is by prefix, "Miller, Ann" is skipped if "Miller, Anna"
    ''' is already listed. No earlier selection is restored.
    ''' </summary>
    Public Sub addPatfromTree(ByRef cmb As winForms.ComboBox, tv As winForms.TreeView, ProgBar As ToolStripProgressBar)
        Try
            Dim i As Integer = 0
            Dim j As Integer = 0
            Dim ub As Integer = tv.Nodes.Count - 1
            Dim ds() As String
            cmb.Items.Clear()
            For i = 0 To ub
                cmb.Items.Add(tv.Nodes(i).Text)
            Next
            ds = GetStammDataNames(ProgBar)
            ub = UBound(ds)
            For i = 0 To ub
                If ds(i).Length > 0 Then
                    j = cmb.FindString(ds(i))
                    If j < 0 Then
                        cmb.Items.Add(ds(i))
                    End If
                End If

            Next
        Catch ex As Exception
            WriteLog("ModLANLETRA.addPatfromTree: " & ex.StackTrace & vbCrLf & ex.Message, logmode, 0, 0, True)
        End Try
    End Sub
    ''' <summary>
    ''' Namen is "Last, First"; the customer number is looked up and a master record is saved when
    ''' none exists. The stored RTF history is then loaded into RTB2, used as a scratch editor.
    ''' Today's date header and the plain text of addTxt are removed from it, a new header and
    ''' addTxt are appended, and the result is saved.
    ''' </summary>
    Public Sub addPatHistory(ByRef frm As Form1, Namen As String, addTxt As String)
        Try
            WriteLog("Do ModLANLETRA.addPatHistory", 1100, 0, 0, True)
            Dim s As String
            Dim DPDa As StammPatDataStrk
            DPDa = New StammPatDataStrk()
            ' Converting addTxt through the RTF box gives its plain text s, which is needed to
            ' find an earlier copy of the same entry.
            frm.RTB2.Rtf = addTxt
            s = frm.RTB2.Text
            ' Text after the first comma is the first name; with no comma InStr gives 0 and the
            ' whole string is read from the start.
            DPDa.Vorname = Trim(Mid_(Namen, InStr(Namen, ",") + 1, 0))
            DPDa.NachName = Trim(Span(Namen, ",", CompareMethod.Binary, 0, False, True, 1))
            DPDa.KdNr = getMasterDataKdNr(DPDa.NachName, DPDa.Vorname, True)
            If DPDa.KdNr.Length = 0 Then
                SaveMasterData(DPDa, False)
            End If
            Dim dif As String = loadRTBHistory(DPDa.KdNr)
            frm.RTB2.Rtf = dif
            ' Removing today's header and s first means a second call on the same day with the
            ' same text replaces that entry instead of adding a duplicate.
            frm.RTB2.Text = Replace(frm.RTB2.Text, vbCrLf & CType(DateAndTime.Now.Date, String) & ModLANLETRA.DelimDP, "")
            frm.RTB2.Text = Replace(frm.RTB2.Text, s, "")
            ' A selection start past the end puts the caret at the end, so SelectedText and
            ' SelectedRtf append instead of replacing.
            frm.RTB2.SelectionStart = frm.RTB2.TextLength + 1
            frm.RTB2.SelectedText = vbCrLf & CType(DateAndTime.Now.Date, String) & ModLANLETRA.DelimDP
            frm.RTB2.SelectionStart = frm.RTB2.TextLength + 1
            frm.RTB2.SelectedRtf = addTxt

            dif = frm.RTB2.Rtf
            saveRTBHistory(DPDa.KdNr, dif)
        Catch ex As Exception
            WriteLog("modLANLETRA.addPatHistory: " & ex.StackTrace & vbCrLf & ex.Message, logmode, 0, 0, True)
        Finally
            WriteLog("Done ModLANLETRA.addPatHistory", 1100, 0, 0, True)
        End Try
    End Sub
    ''' <summary>
    ''' Stores pb in PicBox2Printer and sets its Image to a new bitmap of pb's size, with resolution
    ''' from pb's Graphics. Printing starts only after OK; PrintImage then draws
    ''' PicBox2Printer.Image. Cancelling prints nothing, but the Image has already been replaced.
    ''' </summary>
    Public Sub PrintPictureBox(ByRef pb As winForms.PictureBox)
        Try
            Dim PrintDialog1 As winForms.PrintDialog
            PicBox2Printer = pb
            Dim ThisGraphics As Graphics = pb.CreateGraphics
            Dim ABMP As New System.Drawing.Bitmap(pb.Width, pb.Height, ThisGraphics)
            PicBox2Printer.Image = ABMP
            PrintDialog1 = New winForms.PrintDialog()
            If PrintDialog1.ShowDialog() = winForms.DialogResult.OK Then
                ModLANLETRA.printPicture.DocumentName = PicBox2Printer.Name
                PrintDialog1.Document = ModLANLETRA.printPicture
                ModLANLETRA.printPicture.Print()
            End If
        Catch ex As Exception
            WriteLog("ModLANLETRA.PrintPictureBox: " & ex.StackTrace & vbCrLf & ex.Message, logmode, 0, 0, True)
        End Try
    End Sub
    '20180329
    Private Sub PrintImage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles printPicture.PrintPage
        ' Runs for each page printPicture raises. It draws the stored image at the top-left at its
        ' own size, and HasMorePages is never set, so one page prints. The zero margins are
        ' assigned to the document's default settings from inside the page event.
        Try
            Dim marg As New System.Drawing.Printing.Margins(0, 0, 0, 0)
            ModLANLETRA.printPicture.DefaultPageSettings.Margins = marg
            e.Graphics.DrawImage(PicBox2Printer.Image, 0, 0)
        Catch ex As Exception
            WriteLog("ModLANLETRA.PrintImage: " & ex.StackTrace & vbCrLf & ex.Message, logmode, 0, 0, True)
        End Try
    End Sub

    ''' <summary>
    ''' Resets drawing according to CheckBox1 and whether Ctrl is held, after the notChangeable
    ''' guard. Every path past the guard marks the data changed, repaints PicB1 and updates cmdSave.
    ''' </summary>
    Public Sub cmdNull__Click(ByRef frm As Form1)
        ' An error is logged and Resume Next continues with the next statement, so one failing
        ' step does not stop the later ones.
        On Error GoTo Err_Renamed
        WriteLog("Do Form1_cmdNull_Click", 1100, 0, 0, True)

        '20100624
        If ModLANLETRA.notChangeable Then
            Exit Sub
        End If
        Dim buscotomaCur As Integer = 0
        ' buscotomaCur is 1 for the left eye, 2 for the right and 0 if neither is checked; it is
        ' only passed in the Ctrl reset.
        If frm.LA.Checked Then buscotomaCur = 1
        If frm.RA.Checked Then buscotomaCur = 2
        '20110201 cmdNull.Click, falls Scotom(active):ein Scotom , oder Amsler:alle Scotome
        '20120910 Meta
        If frm.CheckBox1.CheckState = winForms.CheckState.Unchecked Then
            '20110702
            If WinKey(True) = "CTRL" Then ' Amslergrid and scotoma alle, sonst eine Amsler-Variante, falls gezeichnet und scotoma einzeln
                ' With Ctrl held, all Amsler lines and scotomas are reset, and the name delimiters
                ' used by GetPatNameFromMeasurement are set too.
                InitAmslerBezier(frm, -1, -1, buscotomaCur, False)
                ModLANLETRA.PDelim = "Patient:"
                ModLANLETRA.RDelim = "Remark:"
            Else
                If frm.cbHori.Checked And frm.cbVert.Checked Then 'Amsler vereinigt
                    ' CheckBox1 is unchecked in this branch, so the scotoma_Meta field with
                    ' scotomaCur_Meta is reset, guarded by scotomaCur rather than scotomaCur_Meta.
                    If frm.CheckBox1.Checked Then
                        If ModLANLETRA.scotomaCur > -1 Then InitScotomaField(frm, scotoma, scotomaCur)
                    Else
                        If ModLANLETRA.scotomaCur > -1 Then InitScotomaField(frm, scotoma_Meta, scotomaCur_Meta)
                    End If
                Else
                    ' Only one direction is reset: horizontal when cbHori is checked, otherwise
                    ' vertical, each zeroing its last edited line first.
                    If frm.cbHori.Checked Then
                        ModLANLETRA.LastEditLineH = 0
                        InitAmslerBezier(frm, 999, LastEditLine, 0, False)
                    Else
                        LastEditLineV = 0
                        InitAmslerBezier(frm, LastEditLine, 999, 0, False)
                    End If
                End If
            End If
        Else
            ' In scotoma mode, Ctrl passes -1 to reset every scotoma; otherwise only scotomaCur.
            If WinKey(True) = "CTRL" Then ' Amslergrid alle
                InitScotomaField(frm, scotoma, -1)
            Else
                InitScotomaField(frm, scotoma, scotomaCur)
            End If
        End If
        ModLANLETRA.HasChanged = True
        frm.PicB1.Refresh()
        ' HasChanged was just set True, so without AutoSave the save button is always enabled
        ' here.
        If AutoSave Then
            frm.cmdSave.Enabled = False
        Else
            frm.cmdSave.Enabled = ModLANLETRA.HasChanged
        End If
        frm.Focus()
        Exit Sub
Err_Renamed:
        WriteLog("Form1.cmdNull_Click" & Err.Description, logmode, Err.Number, 0, True)
        Resume Next
    End Sub
    '20120410
    Public Sub LA__CheckedChanged(ByVal frm As Form1, ByVal sender As Object, ByVal e As System.EventArgs)
        ' When LA becomes checked, the working arrays still hold right-eye data. They are first
        ' saved into the rA arrays, then loaded from the lA arrays; reversing that order would
        ' overwrite the right-eye data with the left. RA__CheckedChanged does the mirror image,
        ' and each handler acts only when its own button turns checked.
        On Error GoTo Err_Renamed
        WriteLog("Do ModLANLETRA.LA__CheckedChanged", 1100, 0, 0, True)
        Dim fl As Boolean = False '20120821
        frm.ShowStatus()
        If frm.LA.Checked Then '20100317 selected
            ' The count (UBound+1)²·4 is the full element count of an n×n×2×2 array, e.g. 484 for
            ' UBound 10.
            Array.Copy(AmslerBezierFeldH, AmslerBezierFeldHrA, (UBound(AmslerBezierFeldH) + 1) * (UBound(AmslerBezierFeldH) + 1) * 2 * 2)
            Array.Copy(AmslerBezierFeldV, AmslerBezierFeldVrA, (UBound(AmslerBezierFeldV) + 1) * (UBound(AmslerBezierFeldV) + 1) * 2 * 2)
            Array.Copy(scotoma, scotomaRA, scotoma.Length)
            Array.Copy(scotoma_Meta, scotomaRA_Meta, scotoma_Meta.Length)
            Array.Copy(AmslerBezierFeldHlA, AmslerBezierFeldH, (UBound(AmslerBezierFeldH) + 1) * (UBound(AmslerBezierFeldH) + 1) * 2 * 2)
            Array.Copy(AmslerBezierFeldVlA, AmslerBezierFeldV, (UBound(AmslerBezierFeldV) + 1) * (UBound(AmslerBezierFeldV) + 1) * 2 * 2)
            Array.Copy(scotomaLA, scotoma, scotoma.Length)
            Array.Copy(scotomaLA_Meta, scotoma_Meta, scotoma_Meta.Length)

            ' While printing, the inversion checkbox is left untouched; otherwise it takes the
            ' state stored for the left eye.
            If Not (printActive) Then
                frm.CheckBox2.Checked = CurrentInversStateLA
            End If
        End If

        If frm.LA.Checked Then
            If IsNothing(frm.TreeView1.SelectedNode) = False Then
                ' If the selected level-2 node's text contains St(46) with dDelim, selection moves
                ' to the next sibling and no form refresh follows. Any other selection, or none,
                ' refreshes the whole form.
                If frm.TreeView1.SelectedNode.Level = 2 Then
                    If InStr(frm.TreeView1.SelectedNode.Text, ModLANLETRA.St(46) & dDelim) > 0 Then
                        If IsNothing(frm.TreeView1.SelectedNode.NextNode) = False Then
                            frm.TreeView1.SelectedNode = frm.TreeView1.SelectedNode.NextNode
                        End If
                    Else
                        fl = True
                    End If
                Else
                    fl = True
                End If
            Else
                fl = True
            End If
            If fl Then
                frm.Refresh()
            End If
        End If

        frm.PicB1.Refresh()
        Exit Sub
Err_Renamed:
        WriteLog("ModLANLETRA.LA__CheckedChanged: " & Err.Description, logmode, Err.Number, 0, True)
        Resume Next
    End Sub
    ''' <summary>
    ''' Mirror of LA__CheckedChanged. The working arrays, holding left-eye data, are saved into the
    ''' lA arrays before the rA arrays are loaded. The inversion state comes from
    ''' CurrentInversStateRA, and a level-2 node containing St(47) with dDelim moves selection to
    ''' the previous sibling instead of the next.
    ''' </summary>
    Public Sub RA__CheckedChanged(ByVal frm As Form1, ByVal sender As Object, ByVal e As System.EventArgs)
        On Error GoTo Err_Renamed
        WriteLog("Do ModLANLETRA.RA__CheckedChanged", 1100, 0, 0, True)
        Dim fl As Boolean = False '20120821
        frm.ShowStatus()
        If frm.RA.Checked Then '20100317
            Array.Copy(AmslerBezierFeldH, AmslerBezierFeldHlA, (UBound(AmslerBezierFeldH) + 1) * (UBound(AmslerBezierFeldH) + 1) * 2 * 2)
            Array.Copy(AmslerBezierFeldV, AmslerBezierFeldVlA, (UBound(AmslerBezierFeldV) + 1) * (UBound(AmslerBezierFeldV) + 1) * 2 * 2)
            Array.Copy(scotoma, scotomaLA, scotoma.Length)
            Array.Copy(scotoma_Meta, scotomaLA_Meta, scotoma_Meta.Length)
            Array.Copy(AmslerBezierFeldHrA, AmslerBezierFeldH, (UBound(AmslerBezierFeldH) + 1) * (UBound(AmslerBezierFeldH) + 1) * 2 * 2)
            Array.Copy(AmslerBezierFeldVrA, AmslerBezierFeldV, (UBound(AmslerBezierFeldV) + 1) * (UBound(AmslerBezierFeldV) + 1) * 2 * 2)
            Array.Copy(scotomaRA, scotoma, scotoma.Length)
            Array.Copy(scotomaRA_Meta, scotoma_Meta, scotoma_Meta.Length)

            If Not (printActive) Then
                frm.CheckBox2.Checked = CurrentInversStateRA
            End If
        End If

        ' As in LA__CheckedChanged, fl is set only when the selection is not moved, so only those
        ' cases refresh the whole form before PicB1 repaints.
        If frm.RA.Checked Then '20120413 select falls aktuell
            If IsNothing(frm.TreeView1.SelectedNode) = False Then
                If frm.TreeView1.SelectedNode.Level = 2 Then
                    If InStr(frm.TreeView1.SelectedNode.Text, ModLANLETRA.St(47) & dDelim) > 0 Then
                        If IsNothing(frm.TreeView1.SelectedNode.PrevNode) = False Then
                            frm.TreeView1.SelectedNode = frm.TreeView1.SelectedNode.PrevNode
                        End If
                    Else
                        fl = True
                    End If
                Else
                    fl = True
                End If
            Else
                fl = True
            End If
            If fl Then
                frm.Refresh()
            End If
        End If
        frm.PicB1.Refresh()
        Exit Sub
Err_Renamed:
        WriteLog("ModLANLETRA.RA__CheckedChanged: " & Err.Description, logmode, Err.Number, 0, True)
        Resume Next
    End Sub
End Module
