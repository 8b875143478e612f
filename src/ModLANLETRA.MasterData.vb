' Manages patient master data in the file named by StammDatenFile, plus a few tree-view helpers. A
' patient's surname and first name are hashed with SHA-512 by GetNamesHash, and the [Keys] section
' maps that hash to a customer number. A section named after that number holds the patient's
' fields, each written and read together with text made from aesKey. SaveMasterData takes new
' numbers from the KdNo counter in [Numbers], and GetMasterData and getMasterDataKdNr turn names
' or a number back into a record. Deletion only sets a deleted flag, and rmvMasterDataKdNrRef
' drops the hash mapping as a separate step.
Imports System.Net.Mail
Imports System.Security.Cryptography
Imports System.Windows.Forms
Imports System.Math

Imports WindowsApplication1.clsCrypto
Imports WindowsApplication1.FileFunc
Imports WindowsApplication1.modLANLETRA_globals
Imports WindowsApplication1.modLANLETRA_GutachtenCls
Imports WindowsApplication1.BasicFunc

Imports System.Globalization.CultureInfo

Partial Module ModLANLETRA


    ''' <summary>
    ''' Searches the children of tn, ignoring case, for a node whose Tag contains SuchTagTxt, and
    ''' returns True on a hit. level is passed by value and raised by one on entry, so recursion
    ''' goes deeper only while the raised level is below suchlevel. Called with level 0 and
    ''' suchlevel 2, children and grandchildren are searched but great-grandchildren are not. Nodes
    ''' without a Tag are skipped along with their whole subtree.
    ''' </summary>
    Public Function findTagInTreeviewChild(ByVal tn As TreeNode, ByVal SuchTagTxt As String, level As Integer, suchlevel As Integer) As Boolean

        On Error GoTo L0
        WriteLog("Do ModLANLETRA.findTagInTreeviewChild SuchTagTxt: " & SuchTagTxt, 1100, 0, 0, True)
        Dim i, j As Integer
        findTagInTreeviewChild = False
        Dim suchpos As Integer = 0
        i = 0
        level = level + 1
        j = tn.Nodes.Count - 1
        ' The loop stops only on a direct hit at this level; a hit found by recursion sets the
        ' result, but the remaining siblings are still scanned.
        Do While i <= j And suchpos = 0
            If Not IsNothing(tn.Nodes(i).Tag) Then
                suchpos = InStr(1, tn.Nodes(i).Tag.ToString, SuchTagTxt, CompareMethod.Text)
                ' Recursion happens only when this node's own Tag did not match and the depth
                ' limit allows it.
                If suchpos = 0 And tn.Nodes(i).Nodes.Count > 0 And level < suchlevel Then
                    If findTagInTreeviewChild(tn.Nodes(i), SuchTagTxt, level, suchlevel) Then findTagInTreeviewChild = True
                ElseIf suchpos > 0 Then
                    findTagInTreeviewChild = True
                End If
            End If
            i = i + 1
        Loop
        WriteLog("Done ModLANLETRA.findTagInTreeviewChild", 1100, 0, 0, True)
        Exit Function
L0:
        findTagInTreeviewChild = False
    End Function

    ' kopiert unter Verwendung anderer Icons einen Eintrag im Baum
    ' übernommen schon am 06.08.2001 aus Win 3.11-Programm Mehrkanal
    Public Function AddTreeviewChild(ByVal Parent As TreeNode, ByVal Text As String,
                                     ByVal ImageIndex As Integer, Optional ByVal TagText As String = "",
                                     Optional ByVal ToolTipText As String = "") As TreeNode

        ' Adds a child under Parent and returns it, or Nothing when Text is empty. On any error
        ' the message is logged and execution resumes at the next statement, so a node that is
        ' only partly set up can still be returned.
        On Error GoTo L0
        Dim nxTN   As TreeNode = Nothing
        Dim nxTNPa As TreeNode = Nothing
        Dim nx As TreeNode

        WriteLog("Do AddTreeViewChild", 1100, 0, 0, True)

        AddTreeviewChild = Nothing

        If Len(Text) > 0 Then

            nxTN = New TreeNode(Text, ImageIndex, ImageIndex)

            ' The key is built from the parent's level and index, so every child of one parent
            ' gets the same key. The same image index is used for the normal and selected states,
            ' so the icon does not change on selection.
            nx = Parent.Nodes.Add(CStr(Parent.Level) & "/" & CStr(Parent.Index), Text, ImageIndex, ImageIndex)
            AddTreeviewChild = nx
            ' Entries whose text contains "(c", in any case, get the background colour oMcol.
            If InStr(Text, "(c", CompareMethod.Text) > 0 Then
                nx.BackColor = oMcol
            End If

            ' Tag and tooltip are assigned only when non-empty, so otherwise the node keeps its
            ' defaults.
            If TagText.Length > 0 Then
                nx.Tag = TagText
            End If

            If ToolTipText.Length > 0 Then
                nx.ToolTipText = ToolTipText
            End If

        End If

        WriteLog("Done AddTreeViewChild", 1100, 0, 0, True)
        Exit Function

L0:
        WriteLog("ModLANLETRA.AddTreeViewChild: " & Err.Description, logmode, Err.Number, 0, True)
        Resume Next
    End Function

    ''' <summary>
    ''' The node's Tag text serves as the file name; an empty Tag gives "".
    ''' </summary>
    Public Function getFileNameFromTreeView(ByVal TV As TreeNode) As String
        getFileNameFromTreeView = ""
        If TV.Tag.ToString.Length > 0 Then
            getFileNameFromTreeView = TV.Tag.ToString
        Else
            getFileNameFromTreeView = ""
        End If

    End Function

    'returns filePath and Name
    Function findMeasurementByPatName(ByVal PatName As String) As String
        Dim FPaNa_Name As String = ""

        ' The path and name come from GetSaveFileName.
        FPaNa_Name = GetSaveFileName()

        Return FPaNa_Name
    End Function

    ''' <summary>
    ''' Parses "Surname, First name" text into a new record. Span takes the surname at the comma,
    ''' and the first name is everything after the first comma, trimmed; text without a comma
    ''' becomes the surname alone. If no number exists for these names yet, SaveMasterData assigns
    ''' one and writes it into the returned record, since it takes the record ByRef, and
    ''' StammPat.DatahasChanged is then set. Errors are logged, and the partly filled record is
    ''' returned.
    ''' </summary>
    Public Function GetNamesFromStamm(ByVal s As String) As StammPatDataStrk
        WriteLog("Do ModLANLETRA.GetNamesFromStamm", 1100, 0, 0, True)
        GetNamesFromStamm = initStammPatData()
        Try
            ' InStr returns the 1-based comma position, and any non-zero value counts as True.
            If InStr(s, ",") Then
                GetNamesFromStamm.NachName = Span(s, ",", CompareMethod.Binary, 0, False, True, 1)
                GetNamesFromStamm.Vorname = Mid_(s, InStr(s, ",") + 1, 0)
                GetNamesFromStamm.Vorname = Trim(GetNamesFromStamm.Vorname)
            Else
                GetNamesFromStamm.NachName = s
                GetNamesFromStamm.Vorname = ""
            End If
            GetNamesFromStamm.KdNr = getMasterDataKdNr(GetNamesFromStamm.NachName, GetNamesFromStamm.Vorname, True)
            If GetNamesFromStamm.KdNr = "" Then
                SaveMasterData(GetNamesFromStamm, False)
                StammPat.DatahasChanged = True
            End If
        Catch ex As Exception
            WriteLog("ModLANLETRA.GetNamesFromStamm: " & ex.StackTrace & vbCrLf & ex.Message, logmode, 0, 0, True)
        End Try

        WriteLog("Done ModLANLETRA.GetNamesFromStamm", 1100, 0, 0, True)
    End Function

    ''' <summary>
    ''' Deletes softly: the record for KdNr is loaded, flagged deleted and saved back, so its fields
    ''' and the [Keys] mapping stay in the file. Returns True unless an exception occurs.
    ''' </summary>
    Public Function rmvMasterData(ByVal KdNr As String) As Boolean
        rmvMasterData = False
        Dim SDta As StammPatDataStrk = initStammPatData()
        Try
            SDta = GetMasterData(KdNr, "", "")
            SDta.deleted = True
            SaveMasterData(SDta, False)
            rmvMasterData = True
        Catch ex As Exception
            WriteLog("ModLANLETRA.rmvMasterData: " & ex.StackTrace & vbCrLf & ex.Message, logmode, 0, 0, True)
        End Try
    End Function

    '-----------------------------------------------------------
    ' suchen ob RSA-Key global mit Daten verbunden
    ' 
    ' Aufruf         Ergebnis = RSAAttached(BinFina)
    ' Übergabeparam. binfina b() ED byte, darin wird gesucht
    ' Returnwert     int index in b() bei zuerst gefundenem RSA? -1 nicht gefunden
    '-----------------------------------------------------------
    Public Function RSAAttached(ByVal binFina() As Byte) As Integer

        ' Returns the index just after the first marker run, or -1 if none is found. EncFrom
        ' reports which marker matched: 1 for the first kind, 2 for the second kind, and 0 for
        ' none. Errors are logged, and execution resumes with the next statement.
        On Error GoTo L0

        WriteLog("Do ModLANLETRA.RSAAttached", 1100, 0, 0, True)

        Dim fina As Integer = -1

        Dim r    As Integer
        ' For an empty array idx is -1, so neither loop runs and the result is -1.
        Dim idx  As Integer = binFina.Length - 1

        ' EncFrom is shared module state, reset here so that it reflects only the latest call.
        EncFrom = 0

        For r = 0 To idx

            ' The first marker is five repeats of the same three bytes, 15 bytes in all, and r <
            ' idx - 15 keeps r + 14 inside the array. For example, a marker starting at index 100
            ' fills indexes 100 to 114, and the function returns 115.
            If binFina(r) = &HEF And r < idx - 15 Then
                If binFina(r + 1) = &HBF And
                    binFina(r + 2) = &HBA And
                    binFina(r + 3) = &HEF And
                    binFina(r + 4) = &HBF And
                    binFina(r + 5) = &HBA Then

                    If binFina(r + 6) = &HEF And
                        binFina(r + 7) = &HBF And
                        binFina(r + 8) = &HBA Then

                        If binFina(r + 9) = &HEF And
                           binFina(r + 10) = &HBF And
                           binFina(r + 11) = &HBA Then

                            If binFina(r + 12) = &HEF And
                               binFina(r + 13) = &HBF And
                               binFina(r + 14) = &HBA Then

                                fina = r + 15
                                EncFrom = 1

                                Exit For

                            End If

                        End If

                    End If

                End If

            End If

        Next

        ' vorige Methode bi FW3.xx auch noch unterstützen
        ' suchen ob RSA-Key mit Daten verbunden
        ' 20021102
        If fina = -1 Then
            For r = 0 To idx
                ' The second marker is four repeats of a two-byte pair, 8 bytes long. The result
                ' is r + VERTRES rather than the end of the run, so VERTRES decides where the data
                ' is taken to start.
                If binFina(r) = &HC3 And r < idx - VERTRES Then     ' RSA-Pubkey-End?
                    If binFina(r + 1) = &HBA And
                        binFina(r + 2) = &HC3 And
                        binFina(r + 3) = &HBA And
                        binFina(r + 4) = &HC3 And
                        binFina(r + 5) = &HBA And
                        binFina(r + 6) = &HC3 And
                        binFina(r + 7) = &HBA Then

                        fina = r + VERTRES
                        EncFrom = 2
                        Exit For

                    End If
                End If
            Next
        End If

        RSAAttached = fina

        Exit Function

L0:
        WriteLog("ModLANLETRA.RSAAttached: " & Err.Description, logmode, Err.Number, 0, True)
        Resume Next

    End Function

    ''' <summary>
    ''' Writes one record and returns False if any field write fails or an exception occurs; after a
    ''' failed write the remaining fields are still written. The record is passed ByRef, so the
    ''' trimmed names and any newly assigned KdNr flow back to the caller.
    ''' </summary>
    Public Function SaveMasterData(ByRef SDta As StammPatDataStrk, Optional ByVal writeKey As Boolean = False) As Boolean
        WriteLog("Do ModLANLETRA.SaveMasterData", 1100, 0, 0, True)
        Dim NHash As String
        Dim KdNr As String
        Dim KdNoVal As Long
        Dim ret As Boolean = False
        SaveMasterData = True
        Dim errmsg As String = ""
        KdNoVal = ReadFromIniFile(StammDatenFile, "Numbers", "KdNo", "1000", IniRetVal.ZahlLong, "", 0)
        KdNr = Trim(SDta.NachName) & "," & Trim(SDta.Vorname)
        NHash = ""
        ' Here KdNr is only "Surname,FirstName", used for this test: with both names blank only
        ' the comma is left, and such a record is refused unless it is being marked deleted.
        If Len(Replace(KdNr, ",", "")) = 0 And Not SDta.deleted Then
            Return False
        End If

        Try

            SDta.NachName = Trim(SDta.NachName)
            SDta.Vorname = Trim(SDta.Vorname)

            NHash = GetNamesHash(SDta.NachName, SDta.Vorname)

            If IsNothing(SDta.KdNr) Then SDta.KdNr = ""
            If SDta.KdNr.Length = 0 Then
                ' With no number given, the name hash is looked up in [Keys] with "0" as the
                ' default, so an unknown name yields 0 and a new number is assigned.
                SDta.KdNr = cvtNothingStr(ReadFromIniFile(StammDatenFile, "Keys", NHash, "0", IniRetVal.Text, "", 0))
                KdNoVal = Val_(SDta.KdNr, True, True, False)
                If KdNoVal = 0 Then
                    ' New numbers come from the KdNo counter, with 1000 used when the counter is
                    ' absent. The counter is advanced before the hash mapping is written: with
                    ' KdNo=1000 the record gets 1000 and the counter becomes 1001.
                    SDta.KdNr = cvtNothingStr(ReadFromIniFile(StammDatenFile, "Numbers", "KdNo", "1000", IniRetVal.Text, "", 0))
                    KdNoVal = Val_(SDta.KdNr, True, True, False)
                    ret = WriteToIniFile(StammDatenFile, "Numbers", "KdNo", CStr(KdNoVal + 1), 8, False, "", 0)
                    ret = WriteToIniFile(StammDatenFile, "Keys", NHash, cvtNothingStr(SDta.KdNr), 3, False, "", 0)
                End If
            Else
                ' When a number already exists, the hash mapping is rewritten only on request,
                ' which ties the current names to that number.
                If writeKey Then
                    ret = WriteToIniFile(StammDatenFile, "Keys", NHash, cvtNothingStr(SDta.KdNr), 3, False, "", 0)
                End If
            End If

            If SDta.KdNr.Length = 0 Then
                Return False
            End If

            If Val(SDta.KdNr) = 0 Then
                ret = ret
            End If
            KdNr = SDta.KdNr
            ' Every field goes into the section named after the number, and the aesKey text passed
            ' with each write matches what GetMasterData passes when reading. The Key entry holds
            ' the combined "Surname,FirstName" text.
            ret = WriteToIniFile(StammDatenFile, KdNr, "Key", SDta.NachName & "," & SDta.Vorname, 3, False, ByteArray2TextString(aesKey, 1, CodePages.UTF8), 0)
            If ret = False Then SaveMasterData = False

            ret = WriteToIniFile(StammDatenFile, KdNr, "Name", SDta.NachName, 3, False, ByteArray2TextString(aesKey, 1, CodePages.UTF8), 0)
            If ret = False Then SaveMasterData = False

            ret = WriteToIniFile(StammDatenFile, KdNr, "PreName", SDta.Vorname, 3, False, ByteArray2TextString(aesKey, 1, CodePages.UTF8), 0)
            If ret = False Then SaveMasterData = False

            ret = WriteToIniFile(StammDatenFile, KdNr, "BDay", SDta.BDay, 3, False, ByteArray2TextString(aesKey, 1, CodePages.UTF8), 0)
            If ret = False Then SaveMasterData = False

            ret = WriteToIniFile(StammDatenFile, KdNr, "Sex", SDta.Sex, 3, False, ByteArray2TextString(aesKey, 1, CodePages.UTF8), 0)
            If ret = False Then SaveMasterData = False

            ret = WriteToIniFile(StammDatenFile, KdNr, "Strasse", SDta.Strasse, 3, False, ByteArray2TextString(aesKey, 1, CodePages.UTF8), 0)
            If ret = False Then SaveMasterData = False

            ret = WriteToIniFile(StammDatenFile, KdNr, "Plz", SDta.Plz, 3, False, ByteArray2TextString(aesKey, 1, CodePages.UTF8), 0)
            If ret = False Then SaveMasterData = False

            ret = WriteToIniFile(StammDatenFile, KdNr, "Ort", SDta.Ort, 3, False, ByteArray2TextString(aesKey, 1, CodePages.UTF8), 0)
            If ret = False Then SaveMasterData = False

            ret = WriteToIniFile(StammDatenFile, KdNr, "Salut", SDta.Salutation, 3, False, ByteArray2TextString(aesKey, 1, CodePages.UTF8), 0)
            If ret = False Then SaveMasterData = False

            ret = WriteToIniFile(StammDatenFile, KdNr, "Title", SDta.Title, 3, False, ByteArray2TextString(aesKey, 1, CodePages.UTF8), 0)
            If ret = False Then SaveMasterData = False

            ret = WriteToIniFile(StammDatenFile, KdNr, "EMail", SDta.EMail, 3, False, ByteArray2TextString(aesKey, 1, CodePages.UTF8), 0)
            If ret = False Then SaveMasterData = False

            ret = WriteToIniFile(StammDatenFile, KdNr, "Mobile", SDta.Mobile, 3, False, ByteArray2TextString(aesKey, 1, CodePages.UTF8), 0)
            If ret = False Then SaveMasterData = False

            ret = WriteToIniFile(StammDatenFile, KdNr, "Tel", SDta.Tel, 3, False, ByteArray2TextString(aesKey, 1, CodePages.UTF8), 0)
            If ret = False Then SaveMasterData = False

            ret = WriteToIniFile(StammDatenFile, KdNr, "deleted", cvtNothingStr(CStr(SDta.deleted)), 3, False, ByteArray2TextString(aesKey, 1, CodePages.UTF8), 0)
            If ret = False Then SaveMasterData = False

            ret = WriteToIniFile(StammDatenFile, KdNr, "remlevel", cvtNothingStr(CStr(SDta.reminderlevel)), 3, False, ByteArray2TextString(aesKey, 1, CodePages.UTF8), 0)
            If ret = False Then SaveMasterData = False

        Catch ex As Exception
            ' An exception skips the remaining writes and reports False; values already written
            ' stay in the file.
            SaveMasterData = False
        End Try

        WriteLog("Done ModLANLETRA.SaveMasterData", 1100, 0, 0, True)
    End Function

    '--------------------------------------------------------
    ' Account selbst und auch Adress-Infos anonymisieren
    ' Aufruf: Dim bi As boolean = MaskThePatients(TreeView1)
    ' Rückgabewert: False = Fehler
    '-------------------------------------------------------
    Public Function MaskThePatients(ByVal TV As TreeView) As Boolean

        Dim r As Integer = 0
        Dim sNaVName As String = ""

        MaskThePatients = False
        Try

            ' Only top-level nodes are passed through MaskAText with "*" as the mask character;
            ' child nodes keep their text, and only the displayed text changes.
            For r = 0 To TV.Nodes.Count - 1

                sNaVName = TV.Nodes(r).Text
                sNaVName = MaskAText(sNaVName, 2, -1, "*")
                TV.Nodes(r).Text = sNaVName

            Next

            MaskThePatients = True

        Catch ex As Exception
            ' On an exception the result stays False.
            WriteLog("ModLANLETRA.MaskThePatients: " & Err.Description, logmode, 0, 0, True)
        End Try

    End Function

    ''' <summary>
    ''' Reloads sDTA in place from the stored data and returns True only when the result has a
    ''' customer number and at least one name. GetMasterData gives names priority over the number:
    ''' if names are set but not found in [Keys], the number passed in is dropped and the result is
    ''' False.
    ''' </summary>
    Public Function MasterDataEx(ByRef sDTA As StammPatDataStrk) As Boolean
        sDTA = GetMasterData(cvtNothingStr(sDTA.KdNr), cvtNothingStr(sDTA.NachName), cvtNothingStr(sDTA.Vorname))
        sDTA.Vorname = cvtNothingStr(sDTA.Vorname)
        sDTA.NachName = cvtNothingStr(sDTA.NachName)
        sDTA.KdNr = cvtNothingStr(sDTA.KdNr)
        If (sDTA.Vorname.Length = 0 And sDTA.NachName.Length = 0) Or sDTA.KdNr.Length = 0 Then
            Return False
        End If
        Return True

    End Function

    'KdNrRefe aus Stammdaten
    Public Function rmvMasterDataKdNrRef(ByVal KdNr As String) As Boolean
        ' Removes the [Keys] entry that maps a name hash to KdNr, and leaves the number's own
        ' section in place. Returns the result of that write, or False when no line ends in the
        ' number.
        WriteLog("Do ModLANLETRA.rmvMasterDataKdNrRef", 1100, 0, 0, True)

        rmvMasterDataKdNrRef = False

        ' es kann auch gar keine KdNr eingegeben werden da neu
        If cvtNothingStr(KdNr) = "" Then Return True

        Dim jk As Integer
        Dim ja As Boolean
        Dim sb As String

        Try
            ' sb, SuchdateiText, ist die ganze Stammdatei ohne [Admin], [Numbers], Kommentare und Leerzeilen usw., nur reiner Text
            sb = GetTextFile(StammDatenFile, 8, True, vbCrLf)
            ' jetzt den Teil [Keys] aus sb rauslösen:
            sb = GetPartStr(sb, "[Keys]" & vbCrLf, vbCrLf & "[", False, False, False, True, 1, False, False, False)

            ' Each line of the [Keys] text has the form "hash=number", so a line can be matched by
            ' its ending alone.
            Dim Zeias() As String = Split(sb, vbCrLf)

            jk = 0
            ja = False
            While ja = False And jk <= UBound(Zeias)
                ' The first line ending in "=" followed by KdNr, ignoring case, is taken, and
                ' only that one key is removed.
                If Trim(Zeias(jk)).EndsWith("=" & KdNr, StringComparison.CurrentCultureIgnoreCase) Then
                    ja = True
                Else
                    jk = jk + 1
                End If
            End While
            ' wenn gefunden dann dessen Key auslesen:
            If ja Then
                ' The text before "=" is the name hash. It is written with an empty value and the
                ' flag set to True, the same call pattern rmvFromNetIni uses to drop entries.
                Dim sKdNrKey As String = Span(Zeias(jk), "=", CompareMethod.Binary, 0, False, True, 1)
                rmvMasterDataKdNrRef = WriteToIniFile(StammDatenFile, "Keys", sKdNrKey, "", 3, True, "", 0)
            End If

            ' Leaving from inside the Try block still runs Finally, so the Done log line is
            ' written on every path.
            Exit Function

        Catch ex As Exception
            WriteLog("ModLANLETRA.rmvMasterDataKdNrRef: " & ex.StackTrace & vbCrLf & ex.Message, logmode, 0, 0, True)
            Return False

        Finally
            WriteLog("Done ModLANLETRA.rmvMasterDataKdNrRef", 1100, 0, 0, True)

        End Try

    End Function


    ' rmv aus netini
    Public Function rmvFromNetIni(ByVal FiNa As String) As Boolean
        ' Drops the entries for the file name that GetFileName takes from FiNa, in the Files, Lock
        ' Time and Locked by sections of NETini. The results of the individual writes are not
        ' checked, so True only means that no exception occurred.
        rmvFromNetIni = False
        Try
            WriteToIniFile(NETini, "Files", GetFileName(FiNa, True, "\", False, 0), "", 3, True, "", 0)
            WriteToIniFile(NETini, "Lock Time", GetFileName(FiNa, True, "\", False, 0), "", 3, True, "", 0)
            WriteToIniFile(NETini, "Locked by", GetFileName(FiNa, True, "\", False, 0), "", 3, True, "", 0)

            Return True
        Catch ex As Exception
            WriteLog("ModLANLETRA.rmvFromNetIni: " & ex.StackTrace & vbCrLf & ex.Message, logmode, 0, 0, True)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Builds the lookup key used in [Keys]; the key depends only on what getName returns for the
    ''' two names. On error the result is "".
    ''' </summary>
    Public Function GetNamesHash(ByVal NName As String, ByVal VName As String) As String
        Dim se As String
        Dim AuswNaVNa As String
        Dim binh() As Byte
        Try
            WriteLog("Do ModLANLETRA.GetNamesHash", 1100, 0, 0, True)
10:         AuswNaVNa = getName(NName, VName)
            ' The combined name is hashed as UTF-8 bytes with SHA-512, and the digest bytes are
            ' turned into text and then into hex.
            binh = CreateSHA512Hash(TextString2ByteArray(AuswNaVNa, CodePages.UTF8))
            se = TextString2Hex(ByteArray2TextString(binh, 1, CodePages.UTF8))
            Return se
        Catch ex As Exception
            WriteLog("ModLANLETRA.GetNamesHash: " & ex.StackTrace & vbCrLf & ex.Message, logmode, ex.HResult, Err.Erl, True)
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' Looks up the customer number for the trimmed names through their hash in [Keys]; it only
    ''' reads and never assigns a number. Unlike SaveMasterData, the default here is "", so blank
    ''' names, unknown names and errors all return "".
    ''' </summary>
    Public Function getMasterDataKdNr(ByVal sNachname As String,
                                      ByVal sVorname As String,
                                      Optional ByVal createKdNr As Boolean = True) As String 'Return KdNr

        Dim KdNr As String = ""
        Dim isNewSet As Integer = 0
        Dim NHash As String

        WriteLog("Do ModLANLETRA.getMasterDataKdNr", 1100, 0, 0, True)

        Try
10:         NHash = ""
20:         sNachname = Trim(sNachname)
30:         sVorname = Trim(sVorname)
40:         If Len(sNachname & sVorname) > 0 Then
                'kd aufgrund NaVNa:
50:             NHash = GetNamesHash(sNachname, sVorname)
60:             KdNr = cvtNothingStr(ReadFromIniFile(StammDatenFile, "Keys", NHash, "", IniRetVal.Text, "", 0))
70:             If KdNr.Length = 0 Then
80:
                End If
            End If
        Catch ex As Exception
            WriteLog("modLANLETRA.GetMasterDataKdNr: " & ex.StackTrace & vbCrLf & ex.Message, logmode, ex.HResult, Err.Erl, True)
            KdNr = ""
        End Try

        WriteLog("Done ModLANLETRA.getMasterDataKdNr", 1100, 0, 0, True)
        Return KdNr
    End Function

    ''' <summary>
    ''' Loads one record. If either name is given, the number is looked up from the names and the
    ''' KdNr argument is ignored; with neither names nor number an empty record is returned. If a
    ''' stored name is empty but one was passed in, the passed name fills the gap and the record is
    ''' saved back.
    ''' </summary>
    Public Function GetMasterData(ByVal KdNr As String,
                                     ByVal sNachname As String,
                                     ByVal sVorname As String) As StammPatDataStrk
        ' After a failed statement, for example a CBool or CInt conversion, the error is logged
        ' and the next line runs, so that field keeps its value from initStammPatData.
        On Error GoTo L0
        WriteLog("Do ModLANLETRA.GetMasterData", 1100, 0, 0, True)

10:     Dim isNewSet As Boolean = False
20:     GetMasterData = initStammPatData()
30:     KdNr = Trim(cvtNothingStr(KdNr))
40:     sNachname = Trim(cvtNothingStr(sNachname))
50:     sVorname = Trim(cvtNothingStr(sVorname))

60:     If sNachname.Length + sVorname.Length > 0 Then
70:         KdNr = getMasterDataKdNr(sNachname, sVorname, True)
        ElseIf KdNr.Length = 0 Then
80:         GetMasterData.KdNr = ""
90:         GetMasterData.NachName = ""
100:        GetMasterData.Vorname = ""
            ' With neither names nor a number there is nothing to look up, so the cleared record
            ' is returned here.
            Exit Function
        End If

110:    If KdNr.Length > 0 Then
120:        Dim NHash As String = ""
130:        GetMasterData.KdNr = KdNr
140:        GetMasterData.deleted = CBool(ReadFromIniFile(StammDatenFile, KdNr, "deleted", "", IniRetVal.Logisch, ByteArray2TextString(aesKey, 1, CodePages.UTF8), 0))
150:        GetMasterData.NachName = CStr(ReadFromIniFile(StammDatenFile, KdNr, "Name", "", IniRetVal.Text, ByteArray2TextString(aesKey, 1, CodePages.UTF8), 0))
160:        GetMasterData.Vorname = CStr(ReadFromIniFile(StammDatenFile, KdNr, "Prename", "", IniRetVal.Text, ByteArray2TextString(aesKey, 1, CodePages.UTF8), 0))
170:        GetMasterData.BDay = CStr(ReadFromIniFile(StammDatenFile, KdNr, "BDay", "", IniRetVal.Text, ByteArray2TextString(aesKey, 1, CodePages.UTF8), 0))
180:        GetMasterData.Sex = CStr(ReadFromIniFile(StammDatenFile, KdNr, "Sex", "", IniRetVal.Text, ByteArray2TextString(aesKey, 1, CodePages.UTF8), 0))
190:        GetMasterData.Strasse = CStr(ReadFromIniFile(StammDatenFile, KdNr, "Strasse", "", IniRetVal.Text, ByteArray2TextString(aesKey, 1, CodePages.UTF8), 0))
200:        GetMasterData.Plz = CStr(ReadFromIniFile(StammDatenFile, KdNr, "Plz", "", IniRetVal.Text, ByteArray2TextString(aesKey, 1, CodePages.UTF8), 0))
210:        GetMasterData.Ort = CStr(ReadFromIniFile(StammDatenFile, KdNr, "Ort", "", IniRetVal.Text, ByteArray2TextString(aesKey, 1, CodePages.UTF8), 0))
220:        GetMasterData.Salutation = CStr(ReadFromIniFile(StammDatenFile, KdNr, "Salut", "", IniRetVal.Text, ByteArray2TextString(aesKey, 1, CodePages.UTF8), 0))
230:        GetMasterData.Title = CStr(ReadFromIniFile(StammDatenFile, KdNr, "Title", "", IniRetVal.Text, ByteArray2TextString(aesKey, 1, CodePages.UTF8), 0))
240:        GetMasterData.EMail = CStr(ReadFromIniFile(StammDatenFile, KdNr, "EMail", "", IniRetVal.Text, ByteArray2TextString(aesKey, 1, CodePages.UTF8), 0))
250:        GetMasterData.Mobile = CStr(ReadFromIniFile(StammDatenFile, KdNr, "Mobile", "", IniRetVal.Text, ByteArray2TextString(aesKey, 1, CodePages.UTF8), 0))
260:        GetMasterData.Tel = CStr(ReadFromIniFile(StammDatenFile, KdNr, "Tel", "", IniRetVal.Text, ByteArray2TextString(aesKey, 1, CodePages.UTF8), 0))
270:        GetMasterData.reminderlevel = CInt(ReadFromIniFile(StammDatenFile, KdNr, "remlevel", "", IniRetVal.ZahlInt, ByteArray2TextString(aesKey, 1, CodePages.UTF8), 0))

280:        If GetMasterData.NachName.Length = 0 And sNachname.Length > 0 Then
290:            GetMasterData.NachName = sNachname
300:            isNewSet = True
            End If

310:        If GetMasterData.Vorname.Length = 0 And sVorname.Length > 0 Then
320:            GetMasterData.Vorname = sVorname
                ' Filling in a missing name triggers a save without writeKey, so the [Keys]
                ' mapping itself is not rewritten.
                isNewSet = True
            End If

330:        If isNewSet Then SaveMasterData(GetMasterData, False)

        End If

        WriteLog("Done ModLANLETRA.GetMasterData", 1100, 0, 0, True)
        Exit Function
L0:
        ' Err.Erl reports the numeric label of the failing line, which is why the statements in
        ' this method carry numbers.
        WriteLog("modLANLETRA.GetMasterdata: " & Err.Description, logmode, Err.Number, Err.Erl, True)
        Resume Next
    End Function

End Module
