' Shared helpers for the whole program: a size-capped log file, INI files read and written as
' plain line lists, message boxes and cursors, text/byte and number conversions, classic-VB-style
' string slicing, and file and folder operations. Paths are written with "\" and pass through nP
' before each file-system call, so the same strings work on Unix. Many methods catch their own
' exceptions, log them through WriteLog and return a neutral value ("", 0, False, an empty array
' or Nothing) instead of throwing. The INI functions share iniReadLines, iniFindSection and
' iniFindKey under iniLock, and a write rewrites the whole file. Password-protected values and
' files go through clsCrypto, and the decrypted text is read back through the 1252 code page and
' then decoded as UTF-8.
Imports System.IO
Imports System.Text
Imports System.Threading

Partial Public Module BasicFunc

#Region "Globals, enums and constants"
    ''' <summary>
    ''' Highest level WriteLog still writes. FileEx logs a missing file at level 900, so that note
    ''' appears only when logmode is 900 or more.
    ''' </summary>
    Public logmode As Integer = 0
    ''' <summary>
    ''' An empty name turns logging off completely, because WriteLog returns before it builds the
    ''' line.
    ''' </summary>
    Public LogFileName As String = ""
    ''' <summary>
    ''' Size limit in bytes. Once an append takes the file past it, reorgLogFiles renames the file.
    ''' 0 or a negative value turns the check off.
    ''' </summary>
    Public maxLogFileSize As Long = 10000000
    Public iniFile As String = ""
    ''' <summary>
    ''' Code page wrkRegEntry uses to turn binary registry values into text and back.
    ''' </summary>
    Public codepg As CodePages = CodePages._Default
    Public EigeneDateienPfad As String = ""
    Public TempDir As String = ""
    Public freeOnLogDisc As Double = 0
    ' Line break of mail bodies handed to CreateEmail, which URL-encodes the body itself.
    Public Const htmlCrLf As String = vbCrLf
    ' Stands for "@" in the stored mail address (it is also part of file names).
    Public Const at As String = "_at_"

    Public mellanoFont As New Font("Microsoft Sans Serif", 9.0!, FontStyle.Regular)
    Public mellanoFontMSG As New Font("Microsoft Sans Serif", 10.0!, FontStyle.Regular)
    Public mellanoFontBold As New Font("Microsoft Sans Serif", 9.0!, FontStyle.Bold)
    Public app4eyesFont As New Font("Arial", 9.0!, FontStyle.Regular)
    Public app4eyesFontMSG As New Font("Arial", 10.0!, FontStyle.Regular)
    Public app4eyesFontBold As New Font("Arial", 9.0!, FontStyle.Bold)

    ''' <summary>
    ''' Serialises WriteLog and reorgLogFiles. WriteLog calls reorgLogFiles while it already holds
    ''' this lock. SyncLock is reentrant on the same thread, so that inner call does not deadlock.
    ''' </summary>
    Private ReadOnly logLock As New Object
    ''' <summary>
    ''' Serialises INI access inside this process only. Writers hold it for the whole read, change
    ''' and write cycle, so two writers here cannot lose each other's change. Readers hold it only
    ''' while the lines are read.
    ''' </summary>
    Private ReadOnly iniLock As New Object

    ' Values are the code page numbers. _Default is the ANSI code page (1252) as on the Windows
    ' the program was written for, also on Mono: it keeps every byte, so binary data survives
    ' the trip through a string, and ANSI and _Default strings mix.
    Public Enum CodePages
        ''' <summary>
        ''' GetEnc turns 0 into code page 1252 for byte conversion, but txtEnc writes _Default text
        ''' files as UTF-8. The same value means different encodings for strings and for files.
        ''' </summary>
        _Default = 0
        UTF8 = 65001
        ANSI = 1252
        ASCII = 20127
        CP437 = 437
        UTF32 = 12000
        UTF7 = 65000
        Unicode = 1200
        iso_8859_1 = 28591
    End Enum

    ''' <summary>
    ''' Kinds iniConvert turns the stored text into. The number kinds read a comma as the decimal
    ''' mark.
    ''' </summary>
    Public Enum IniRetVal
        Text = 0
        Logisch = 1
        ZahlInt = 2
        ZahlLong = 3
        ZahlDouble = 4
        eMailString = 5
    End Enum

    ' Key: the call works on one key; Section: a delete removes, a read returns the whole section.
    Public Enum IniContext
        Key = 0
        Section = 1
    End Enum

    ''' <summary>
    ''' Values ScreenMousePointer maps to cursors. Any other value gives the default cursor.
    ''' </summary>
    Public Enum MousePointer
        normal = 0
        hourglass = 11
        hand = 99
        vSplit = 100
    End Enum

    ''' <summary>
    ''' GetSpecialFolder handles only CSIDL_DOWNLOADS on its own; every other value gives the home
    ''' or documents folder.
    ''' </summary>
    Public Enum CSIDLS
        CSIDL_PERSONAL = &H5
        CSIDL_DOWNLOADS = &H1000
    End Enum
#End Region

#Region "Logging"
    ''' <summary>
    ''' Appends a line to LogFileName when level is not above logmode. Error calls pass logmode
    ''' itself as level, so they are always written; level 0 lines (program start, login) too.
    ''' </summary>
    Public Sub WriteLog(ByVal text As String, Optional ByVal level As Integer = 0, Optional ByVal errNo As Long = 0, Optional ByVal erl As Integer = 0, Optional ByVal mitZeit As Boolean = True)
        ' The level check comes first, so a call that will not be logged costs nothing.
        If level > logmode Then Exit Sub
        If String.IsNullOrEmpty(LogFileName) Then Exit Sub
        Dim line As String = ""
        ' Timestamp to the millisecond, then a tab before the text.
        If mitZeit Then line = Now.ToString("yyyy-MM-dd HH:mm:ss.fff") & vbTab
        line &= text
        ' The error suffix is added only when an error number or a line number is given.
        If errNo <> 0 Or erl <> 0 Then line &= " (Err " & errNo & ", Line " & erl & ")"
        Try
            SyncLock logLock
                ' The name is converted inside the lock, so a name changed at the same time cannot
                ' be used half-way.
                Dim fi As String = nP(LogFileName)
                Dim d As String = Path.GetDirectoryName(fi)
                ' A log folder that is missing is created, so the first line after a new
                ' LogFileName still gets written.
                If d.Length > 0 AndAlso Not Directory.Exists(d) Then Directory.CreateDirectory(d)
                File.AppendAllText(fi, line & vbCrLf, Encoding.UTF8)
                ' The size is checked after every append. reorgLogFiles takes logLock again on the
                ' same thread, which is allowed.
                If maxLogFileSize > 0 AndAlso New FileInfo(fi).Length > maxLogFileSize Then reorgLogFiles()
            End SyncLock
        Catch ex As Exception
            ' If writing fails, the line goes only to the debug output. WriteLog cannot log its
            ' own failure.
            Debug.WriteLine(line & " / " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' A log file over maxLogFileSize is renamed to a number (yyyyMMddHHmmss.log) in its folder,
    ''' so the next line starts a new file; ClosingGarbageCollection deletes such numbered logs.
    ''' </summary>
    Public Sub reorgLogFiles()
        Try
            SyncLock logLock
                Dim fi As String = nP(LogFileName)
                ' Both checks are repeated here, so a call from elsewhere while the file is still
                ' under the limit does nothing.
                If fi.Length = 0 OrElse Not File.Exists(fi) Then Exit Sub
                If maxLogFileSize <= 0 OrElse New FileInfo(fi).Length <= maxLogFileSize Then Exit Sub
                ' The new name is the current time down to the second, as 14 digits, in the log's
                ' own folder. The next WriteLog then starts a fresh file under LogFileName.
                Dim target As String = Path.Combine(Path.GetDirectoryName(fi), Now.ToString("yyyyMMddHHmmss") & ".log")
                ' A second overflow in the same second would hit an existing name, so that older
                ' file is deleted first and File.Move does not fail.
                If File.Exists(target) Then File.Delete(target)
                File.Move(fi, target)
            End SyncLock
        Catch ex As Exception
            Debug.WriteLine("reorgLogFiles: " & ex.Message)
        End Try
    End Sub
#End Region

#Region "Ini files"
    ''' <summary>
    ''' Returns all lines, decoded as UTF-8. A missing file gives an empty list, so a writer can
    ''' create the file from nothing.
    ''' </summary>
    Private Function iniReadLines(ByVal FiNa As String, ByVal versuche As Integer) As List(Of String)
        Dim f As String = nP(FiNa)
        If Not File.Exists(f) Then Return New List(Of String)
        ' On an IOException, such as a file locked by another process, it waits 100 ms and tries
        ' again, up to versuche times. The last failure is thrown to the caller. With versuche 0
        ' or less there is exactly one try, and its failure is thrown at once.
        For i As Integer = 1 To Math.Max(versuche, 1)
            Try
                Return New List(Of String)(File.ReadAllLines(f, Encoding.UTF8))
            Catch ex As IOException
                If i >= versuche Then Throw
                Thread.Sleep(100)
            End Try
        Next
        Return New List(Of String)
    End Function

    ' Index of the "[section]" line, -1 when missing; lastLine is the last line of the section.
    Private Function iniFindSection(ByVal lines As List(Of String), ByVal section As String, ByRef lastLine As Integer) As Integer
        ' Header names are compared trimmed and case-insensitively. For "[A]","x=1","[B]","y=2",
        ' finding B gives 2 with lastLine 3, and finding A gives 0 with lastLine 1.
        Dim start As Integer = -1
        For i As Integer = 0 To lines.Count - 1
            Dim t As String = lines(i).Trim
            If t.StartsWith("[") AndAlso t.EndsWith("]") Then
                ' The first header after the found one ends the section, even if it has the same
                ' name. A repeated section name is therefore never seen; the first one wins.
                If start >= 0 Then
                    lastLine = i - 1
                    Return start
                End If
                If String.Compare(t.Substring(1, t.Length - 2).Trim, section.Trim, True) = 0 Then start = i
            End If
        Next
        ' A section with no header after it runs to the end of the file. lastLine is also set when
        ' the section is missing, but callers then ignore it.
        lastLine = lines.Count - 1
        Return start
    End Function

    ''' <summary>
    ''' Searches lines first..last for "key=". A missing key gives -1, and a duplicate key returns
    ''' the first one.
    ''' </summary>
    Private Function iniFindKey(ByVal lines As List(Of String), ByVal first As Integer, ByVal last As Integer, ByVal key As String) As Integer
        For i As Integer = first To last
            Dim p As Integer = lines(i).IndexOf("="c)
            ' p > 0 rejects a line that starts with "=", so an empty key never matches. Lines that
            ' start with ";" are comments and are skipped, even when they contain "=".
            If p > 0 AndAlso Not lines(i).TrimStart.StartsWith(";") Then
                ' Only the first "=" separates the key, so the value may contain "=" itself.
                If String.Compare(lines(i).Substring(0, p).Trim, key.Trim, True) = 0 Then Return i
            End If
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Reads key in [section] of an INI text file. A missing file, section or key gives the
    ''' default, converted to the kind asked for (retKind). With a password the stored value is
    ''' Base64 of clsCrypto.EncryptAES. context Section returns the section's lines as text.
    ''' </summary>
    Public Function ReadFromIniFile(ByVal FiNa As String, ByVal section As String, ByVal key As String, Optional ByVal defaultValue As String = "",
                                    Optional ByVal retKind As IniRetVal = IniRetVal.Text, Optional ByVal pwd As String = "",
                                    Optional ByVal context As IniContext = IniContext.Key) As Object
        ' The default becomes the result whenever nothing is found. It is still passed through
        ' iniConvert below.
        Dim value As String = defaultValue
        Try
            Dim lines As List(Of String)
            SyncLock iniLock
                ' Only the file read is under the lock. The search runs on this private copy of
                ' the lines.
                lines = iniReadLines(FiNa, 3)
            End SyncLock
            Dim last As Integer
            Dim sec As Integer = iniFindSection(lines, section, last)
            If sec >= 0 Then
                If context = IniContext.Section Then
                    ' Takes the lines after the header up to the section's last line. A section
                    ' with no lines gives "". The header itself is left out, unlike
                    ' getiniParagraph.
                    value = String.Join(vbCrLf, lines.GetRange(sec + 1, last - sec).ToArray)
                Else
                    Dim k As Integer = iniFindKey(lines, sec + 1, last, key)
                    If k >= 0 Then
                        ' Everything after the first "=" is taken as it is, without trimming.
                        ' "Name = x" gives " x", while the key comparison above ignores the
                        ' spaces.
                        value = lines(k).Substring(lines(k).IndexOf("="c) + 1)
                        ' An empty stored value is not decrypted, so it stays empty.
                        If Len(pwd) > 0 AndAlso value.Length > 0 Then value = iniDecrypt(value, pwd)
                    End If
                End If
            End If
        Catch ex As Exception
            ' Err.Number holds the caught exception's VB error number, so the log shows the error
            ' code as well as the message.
            WriteLog("BasicFunc.ReadFromIniFile " & FiNa & " [" & section & "] " & key & ": " & ex.Message, logmode, Err.Number)
            value = defaultValue
        End Try
        ' The conversion also covers the default and error cases, so the caller gets the requested
        ' type in every case.
        Return iniConvert(value, defaultValue, retKind)
    End Function

    Private Function iniConvert(ByVal value As String, ByVal defaultValue As String, ByVal retKind As IniRetVal) As Object
        ' A Nothing value is treated as empty before conversion.
        If value Is Nothing Then value = ""
        Select Case retKind
            Case IniRetVal.Logisch
                Dim b As Boolean
                ' Text that is not a known truth value falls back to the default. If the default
                ' is not one either, the result is False.
                If str2Bool(value, b) Then Return b
                If str2Bool(defaultValue, b) Then Return b
                Return False
            Case IniRetVal.ZahlInt
                ' An empty value uses the default. Val_ then reads a comma as the decimal point
                ' and Fix cuts toward zero: "1,5" gives 1, and "-1,7" gives -1.
                If Trim(value).Length = 0 Then value = defaultValue
                Return CInt(Fix(Val_(value, True, False, False)))
            Case IniRetVal.ZahlLong
                If Trim(value).Length = 0 Then value = defaultValue
                Return CLng(Fix(Val_(value, True, False, False)))
            Case IniRetVal.ZahlDouble
                If Trim(value).Length = 0 Then value = defaultValue
                Return Val_(value, True, False, False)
            Case IniRetVal.eMailString
                ' Stored e-mail addresses come back with "@" replaced by "_at_". The same applies
                ' to the default.
                Return Replace(Trim(value), "@", at)
            Case Else
                Return value
        End Select
    End Function

    Private Function str2Bool(ByVal s As String, ByRef b As Boolean) As Boolean
        ' Case and surrounding spaces are ignored. German and English words are accepted, and "-1"
        ' counts as True because it is VB's True. Any other text returns False, which makes the
        ' caller fall back.
        Select Case LCase(Trim(cvtNothingStr(s)))
            Case "true", "wahr", "1", "-1", "yes", "ja"
                b = True
                Return True
            Case "false", "falsch", "0", "no", "nein"
                b = False
                Return True
        End Select
        Return False
    End Function

    ''' <summary>
    ''' Both the value and the password go in as UTF-8 bytes. Base64 keeps the cipher bytes on one
    ''' INI line. If EncryptAES returns Nothing, "" is stored.
    ''' </summary>
    Private Function iniEncrypt(ByVal value As String, ByVal pwd As String) As String
        Dim enc() As Byte = clsCrypto.EncryptAES(TextString2ByteArray(value, CodePages.UTF8), TextString2ByteArray(pwd, CodePages.UTF8))
        If enc Is Nothing Then Return ""
        Return Convert.ToBase64String(enc)
    End Function

    Private Function iniDecrypt(ByVal value As String, ByVal pwd As String) As String
        Dim b() As Byte
        Try
            ' A stored value that is not Base64 is returned unchanged, so a plain value can still
            ' be read when a password is given.
            b = Convert.FromBase64String(value)
        Catch ex As FormatException
            Return value
        End Try
        ' The string from DecryptAES is taken as one character per byte. Converting it back
        ' through 1252 restores those bytes, which are then decoded as the UTF-8 text iniEncrypt
        ' stored.
        Dim dec As String = clsCrypto.DecryptAES(b, TextString2ByteArray(pwd, CodePages.UTF8))
        Return ByteArray2TextString(TextString2ByteArray(dec, CodePages._Default), 1, CodePages.UTF8)
    End Function

    ''' <summary>
    ''' Writes key=value into [section] (the section is appended when missing). loesche removes the
    ''' key, or with context Section the whole section. versuche: tries while the file is locked.
    ''' Returns True when the file was written.
    ''' </summary>
    Public Function WriteToIniFile(ByVal FiNa As String, ByVal section As String, ByVal key As String, ByVal value As String,
                                   Optional ByVal versuche As Integer = 3, Optional ByVal loesche As Boolean = False,
                                   Optional ByVal pwd As String = "", Optional ByVal context As IniContext = IniContext.Key) As Boolean
        Try
            ' The lock covers the read, the change and the write, so two writes in this process
            ' cannot overwrite each other.
            SyncLock iniLock
                Dim lines As List(Of String) = iniReadLines(FiNa, versuche)
                Dim last As Integer
                Dim sec As Integer = iniFindSection(lines, section, last)
                If loesche Then
                    ' Deleting something from a missing section counts as success, because the
                    ' state asked for already holds.
                    If sec < 0 Then Return True
                    If context = IniContext.Section Then
                        ' Removes the header and every line up to the next header, including the
                        ' blank lines before it.
                        lines.RemoveRange(sec, last - sec + 1)
                    Else
                        Dim k As Integer = iniFindKey(lines, sec + 1, last, key)
                        ' A key that is already absent also counts as deleted.
                        If k < 0 Then Return True
                        lines.RemoveAt(k)
                    End If
                Else
                    ' Nothing is stored as an empty value. An empty value is never encrypted.
                    If value Is Nothing Then value = ""
                    If Len(pwd) > 0 AndAlso value.Length > 0 Then value = iniEncrypt(value, pwd)
                    ' CR is dropped and LF becomes a space, so a value can never spill onto
                    ' further lines: "a" & vbCrLf & "b" is stored as "a b".
                    Dim newLine As String = key & "=" & Replace(Replace(value, vbCr, ""), vbLf, " ")
                    If sec < 0 Then
                        ' A new section is appended at the end, with one blank line before it
                        ' unless the file already ends with a blank line.
                        If lines.Count > 0 AndAlso lines(lines.Count - 1).Trim.Length > 0 Then lines.Add("")
                        lines.Add("[" & section & "]")
                        lines.Add(newLine)
                    Else
                        ' An existing key is overwritten in place and keeps its position in the
                        ' section.
                        Dim k As Integer = iniFindKey(lines, sec + 1, last, key)
                        If k >= 0 Then
                            lines(k) = newLine
                        Else
                            ' after the last non-empty line of the section
                            Dim ins As Integer = last
                            ' Steps back over trailing blank lines, so the new key lands after the
                            ' last filled line and the blank line before the next header stays.
                            ' For "[A]","x=1","","[B]", last is 2, ins moves back to 1, and the
                            ' key is inserted at index 2.
                            While ins > sec AndAlso lines(ins).Trim.Length = 0
                                ins -= 1
                            End While
                            lines.Insert(ins + 1, newLine)
                        End If
                    End If
                End If
                Dim f As String = nP(FiNa)
                Dim d As String = Path.GetDirectoryName(f)
                ' The target folder is created so a new INI file can be written into a path that
                ' does not exist yet.
                If d.Length > 0 AndAlso Not Directory.Exists(d) Then Directory.CreateDirectory(d)
                For i As Integer = 1 To Math.Max(versuche, 1)
                    Try
                        ' Each line, the last one included, ends with CRLF. The file is UTF-8
                        ' without a BOM, and iniReadLines reads it back with Encoding.UTF8.
                        File.WriteAllText(f, String.Concat(lines.Select(Function(l) l & vbCrLf)), New UTF8Encoding(False))
                        Exit For
                    Catch ex As IOException
                        ' The same retry rule as the read: 100 ms between tries, and the last
                        ' IOException goes to the outer Catch, which returns False.
                        If i >= versuche Then Throw
                        Thread.Sleep(100)
                    End Try
                Next
            End SyncLock
            ' Reached after a successful write, and also when nothing had to be deleted (those
            ' paths return True early).
            Return True
        Catch ex As Exception
            WriteLog("BasicFunc.WriteToIniFile " & FiNa & " [" & section & "] " & key & ": " & ex.Message, logmode, Err.Number)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The lines of a section: element 0 is the "[section]" line itself, then every line up to
    ''' the next section. A missing section gives one empty element.
    ''' </summary>
    Public Function getiniParagraph(ByVal FiNa As String, ByVal section As String) As String()
        Try
            Dim lines As List(Of String)
            SyncLock iniLock
                lines = iniReadLines(FiNa, 3)
            End SyncLock
            Dim last As Integer
            Dim sec As Integer = iniFindSection(lines, section, last)
            ' Unlike ReadFromIniFile with IniContext.Section, the result starts with the header
            ' line itself.
            If sec >= 0 Then Return lines.GetRange(sec, last - sec + 1).ToArray
        Catch ex As Exception
            WriteLog("BasicFunc.getiniParagraph " & FiNa & ": " & ex.Message, logmode, Err.Number)
        End Try
        ' A missing file, a missing section and an error all give an array with one "" element,
        ' never Nothing.
        Return New String() {""}
    End Function
#End Region

#Region "Message box, mouse pointer"
    ''' <summary>
    ''' Message box of the program. OK and OKCancel questions go through frmDialog; the other
    ''' button sets through MessageBox. defButton 1 to 3 is the default button.
    ''' </summary>
    Public Function MsgBox_(ByVal fnt As Font, ByVal text As String, ByVal owner As IWin32Window,
                            Optional ByVal buttons As MessageBoxButtons = MessageBoxButtons.OK, Optional ByVal caption As String = " ",
                            Optional ByVal icon As MessageBoxIcon = MessageBoxIcon.None, Optional ByVal defButton As Integer = 0) As MsgBoxResult
        ' The owner is needed as a Control only to find out which thread owns it.
        Dim ctl As Control = TryCast(owner, Control)
        If ctl IsNot Nothing AndAlso ctl.InvokeRequired Then
            ' Called from another thread, the box is shown on the owner's UI thread, and the
            ' caller waits until it is closed.
            Return CType(ctl.Invoke(New Func(Of MsgBoxResult)(Function() MsgBox_(fnt, text, owner, buttons, caption, icon, defButton))), MsgBoxResult)
        End If
        Dim dr As DialogResult
        ' Only OK and OKCancel use frmDialog. icon and defButton have no effect in that branch.
        If buttons = MessageBoxButtons.OK Or buttons = MessageBoxButtons.OKCancel Then
            ' The text and the two cbText values are set through the frmDialog type before the
            ' dialog instance is created.
            frmDialog.Message = text
            frmDialog.cbText1 = ""
            frmDialog.cbText2 = ""
            Using dlg As New frmDialog
                dlg.Text = caption
                If fnt IsNot Nothing Then dlg.Font = fnt
                ' The cancel button is shown only for OKCancel, so an OK box offers one button.
                dlg.Cancel_Button.Visible = (buttons = MessageBoxButtons.OKCancel)
                ' Without an owner the dialog is centred on the screen.
                If owner Is Nothing Then dlg.StartPosition = FormStartPosition.CenterScreen
                ' Mono centres on the owner even past the screen's edge; the note is kept on the
                ' screen as Windows keeps it, after frmDialog has fitted its height when shown.
                AddHandler dlg.Shown, Sub() clsNormFenster.NormFensterSub(dlg)
                ' ShowDialog is modal. Using disposes the dialog after it closes, so each call
                ' creates a fresh one.
                dr = dlg.ShowDialog(owner)
            End Using
        Else
            ' A defButton of 0, 1 or any value other than 2 or 3 makes the first button the
            ' default.
            Dim db As MessageBoxDefaultButton = MessageBoxDefaultButton.Button1
            If defButton = 2 Then db = MessageBoxDefaultButton.Button2
            If defButton = 3 Then db = MessageBoxDefaultButton.Button3
            dr = MessageBox.Show(owner, text, caption, buttons, icon, db)
        End If
        ' DialogResult and MsgBoxResult use the same numbers (OK 1, Cancel 2, Yes 6, No 7), so
        ' converting through the integer keeps the meaning.
        Return CType(CInt(dr), MsgBoxResult)
    End Function

    Public Sub ScreenMousePointer(ByVal frm As Control, ByVal mp As MousePointer)
        Dim c As Cursor
        Select Case mp
            Case MousePointer.hourglass : c = Cursors.WaitCursor
            Case MousePointer.hand : c = Cursors.Hand
            Case MousePointer.vSplit : c = Cursors.VSplit
            Case Else : c = Cursors.Default
        End Select
        Try
            ' Without a control, only the application-wide Cursor.Current is set.
            If frm Is Nothing Then
                Cursor.Current = c
            ElseIf frm.InvokeRequired Then
                ' From another thread, the control's cursor is set later on its own thread and
                ' Cursor.Current is left alone. The call returns at once.
                frm.BeginInvoke(New Action(Sub() frm.Cursor = c))
            Else
                ' On the UI thread the cursor is set on the control and also as the current
                ' cursor, so it shows at once.
                frm.Cursor = c
                Cursor.Current = c
            End If
        Catch ex As Exception
            WriteLog("BasicFunc.ScreenMousePointer: " & ex.Message, logmode, Err.Number)
        End Try
    End Sub
#End Region

#Region "Conversions"
    Private Function GetEnc(ByVal cp As CodePages) As Encoding
        Select Case cp
            ' _Default means Windows-1252 for byte conversion; see the note on CodePages.
            Case CodePages._Default : Return Encoding.GetEncoding(1252)
            Case CodePages.UTF8 : Return New UTF8Encoding(False)
            Case CodePages.ASCII : Return Encoding.ASCII
            Case CodePages.UTF32 : Return Encoding.UTF32
            Case CodePages.UTF7 : Return Encoding.UTF7
            Case CodePages.Unicode : Return Encoding.Unicode
            ' ANSI, CP437 and iso_8859_1 end up here. Their enum values are the code page numbers
            ' GetEncoding expects.
            Case Else : Return Encoding.GetEncoding(CInt(cp))
        End Select
    End Function

    ''' <summary>Bytes from position start (1-based) on, decoded with the code page.</summary>
    Public Function ByteArray2TextString(ByVal b() As Byte, Optional ByVal start As Integer = 1, Optional ByVal cp As CodePages = CodePages._Default) As String
        ' start is 1-based. For 5 bytes and start 3, the bytes at indexes 2 to 4 are decoded. A
        ' start past the end gives "".
        If b Is Nothing Then Return ""
        If start < 1 Then start = 1
        If start > b.Length Then Return ""
        Return GetEnc(cp).GetString(b, start - 1, b.Length - start + 1)
    End Function

    Public Function TextString2ByteArray(ByVal s As String, Optional ByVal cp As CodePages = CodePages._Default) As Byte()
        ' Nothing is converted as "", so the result is an empty array, never Nothing.
        If s Is Nothing Then s = ""
        Return GetEnc(cp).GetBytes(s)
    End Function

    Public Function TextString2Hex(ByVal s As String) As String
        Return clsCrypto.txt2hex(s)
    End Function

    ''' <summary>Text whose UTF-8 bytes were read one byte per character is decoded as UTF-8.</summary>
    Public Function String2UTF8(ByVal s As String) As String
        If s Is Nothing Then Return ""
        ' Each character is taken back to its 1252 byte and the bytes are decoded as UTF-8. "Ã¼",
        ' the bytes C3 BC, becomes "ü".
        Dim r As String = New UTF8Encoding(False, False).GetString(TextString2ByteArray(s, CodePages._Default))
        ' The decoder marks invalid bytes with U+FFFD instead of throwing. In that case the text
        ' was not UTF-8 read byte by byte, and the input is returned unchanged: a lone "ü" (byte
        ' FC) stays as it is.
        If r.Contains(ChrW(&HFFFD)) Then Return s
        Return r
    End Function

    Public Function cvtNothingStr(ByVal o As Object) As String
        ' Database nulls are treated like Nothing and give "".
        If o Is Nothing OrElse IsDBNull(o) Then Return ""
        Return CStr(o)
    End Function

    Public Function cvtBool2String(ByVal b As Boolean) As String
        If b Then Return "True"
        Return "False"
    End Function

    Public Function cvtBase642Hex(ByVal b64 As String) As String
        Try
            ' Upper-case hex without separators: "AQI=" gives "0102". Text that is not Base64
            ' gives "" and a log line.
            Return BitConverter.ToString(Convert.FromBase64String(b64)).Replace("-", "")
        Catch ex As Exception
            WriteLog("BasicFunc.cvtBase642Hex: " & ex.Message, logmode, Err.Number)
            Return ""
        End Try
    End Function

    Public Function cvtHex2Base64(ByVal sHex As String) As String
        Try
            ' Dashes and spaces are removed, so BitConverter output such as "01-02" is also
            ' accepted.
            sHex = Replace(Replace(Trim(sHex), "-", ""), " ", "")
            ' Pairs of digits make the bytes, so an odd last digit is not used: "ABC" gives one
            ' byte, AB. An empty string gives an empty array and "".
            Dim b(sHex.Length \ 2 - 1) As Byte
            For i As Integer = 0 To b.Length - 1
                b(i) = Convert.ToByte(sHex.Substring(i * 2, 2), 16)
            Next
            Return Convert.ToBase64String(b)
        Catch ex As Exception
            WriteLog("BasicFunc.cvtHex2Base64: " & ex.Message, logmode, Err.Number)
            Return ""
        End Try
    End Function

    Public Function cvtHex2Dec(ByVal sHex As String) As Long
        Try
            ' Text that is not hex gives 0, and nothing is logged.
            Return Convert.ToInt64(Trim(sHex), 16)
        Catch ex As Exception
            Return 0
        End Try
    End Function

    ' The number as ASCII digits, so it survives any later text conversion of the bytes.
    Public Function cvtInteger2byte(ByVal i As Long) As Byte()
        ' The invariant culture keeps the digits free of group separators: -42 gives the three
        ' bytes of "-42".
        Return Encoding.ASCII.GetBytes(i.ToString(Globalization.CultureInfo.InvariantCulture))
    End Function

    Public Function cvtByteArr2Integer(ByVal b() As Byte) As Long
        If b Is Nothing Then Return 0
        ' Val reads the leading number and ignores the rest: "12ab" gives 12.
        Return CLng(Val(Encoding.ASCII.GetString(b)))
    End Function

    Public Function Byte2Base64(ByVal b() As Byte) As String
        If b Is Nothing Then Return ""
        Return Convert.ToBase64String(b)
    End Function

    Public Function Base642Byte(ByVal s As String) As Byte()
        Try
            ' Surrounding spaces are removed first. Invalid Base64 gives an empty array and a log
            ' line.
            Return Convert.FromBase64String(Trim(cvtNothingStr(s)))
        Catch ex As Exception
            WriteLog("BasicFunc.Base642Byte: " & ex.Message, logmode, Err.Number)
            Return New Byte() {}
        End Try
    End Function

    Public Function Byte2Txt(ByVal b() As Byte) As String
        Return clsCrypto.Byte2Txt(b)
    End Function

    Public Function t2b(ByVal s As String) As Byte()
        Return clsCrypto.Txt2Byte(s)
    End Function

    Public Function CreateSHA256Hash(ByVal b() As Byte) As Byte()
        Return clsCrypto.CreateSHA256Hash(b)
    End Function

    ''' <summary>Characters outside ASCII (umlauts) as HTML entities; the markup stays as it is.</summary>
    Public Function cvtTxt2html(ByVal s As String) As String
        Dim sb As New StringBuilder
        For Each c As Char In cvtNothingStr(s)
            ' Each character above 127 becomes a decimal entity, so "ü" becomes "&#252;". "<" and
            ' "&" stay unchanged, so existing markup is kept.
            If AscW(c) > 127 Then sb.Append("&#" & AscW(c) & ";") Else sb.Append(c)
        Next
        Return sb.ToString
    End Function

    ''' <summary>HTML entities (&amp;amp; &amp;ouml; &amp;#252; ...) back to characters.</summary>
    Public Function cvtHtml2Txt(ByVal s As String) As String
        Return Net.WebUtility.HtmlDecode(cvtNothingStr(s))
    End Function

    ''' <summary>Wiki text to HTML: ====== headings ======, **bold**, //italic//, line breaks.</summary>
    Public Function cvtWiki2html(ByVal s As String) As String
        Dim sb As New StringBuilder
        ' CRLF is turned into LF before splitting, so both line-end styles give the same lines.
        For Each l As String In Split(Replace(cvtNothingStr(s), vbCrLf, vbLf), vbLf)
            ' The backreference needs the same number of "=" on both sides, from 2 to 6.
            Dim m = Text.RegularExpressions.Regex.Match(l, "^\s*(={2,6})(.*?)\1\s*$")
            If m.Success Then
                ' More "=" gives a higher level: six give h1, two give h5.
                Dim h As Integer = Math.Max(1, 7 - m.Groups(1).Value.Length)
                ' The heading text is encoded, so "<" in it is shown as text.
                sb.Append("<h" & h & ">" & Net.WebUtility.HtmlEncode(m.Groups(2).Value.Trim) & "</h" & h & ">" & vbLf)
            Else
                ' The line is encoded first, so the <b> and <i> tags added next are not escaped.
                ' "*" and "/" pass through the encoding unchanged.
                Dim t As String = Net.WebUtility.HtmlEncode(l)
                t = Text.RegularExpressions.Regex.Replace(t, "\*\*(.+?)\*\*", "<b>$1</b>")
                t = Text.RegularExpressions.Regex.Replace(t, "(?<!:)//(.+?)(?<!:)//", "<i>$1</i>")
                ' Empty lines produce no output, not even a <br>.
                If t.Length > 0 Then sb.Append(t & "<br>" & vbLf)
            End If
        Next
        Return sb.ToString
    End Function

    Public Function cvtGermanUmlaute(ByVal s As String) As String
        s = cvtNothingStr(s)
        ' The replacement pairs share their index: von(i) becomes nach(i). "Größe" becomes
        ' "Groesse".
        Dim von() As String = {"ä", "ö", "ü", "Ä", "Ö", "Ü", "ß"}
        Dim nach() As String = {"ae", "oe", "ue", "Ae", "Oe", "Ue", "ss"}
        For i As Integer = 0 To von.Length - 1
            s = s.Replace(von(i), nach(i))
        Next
        Return s
    End Function

    ''' <summary>"#AARRGGBB" or "#RRGGBB" to a WPF (System.Windows.Media) colour.</summary>
    Public Function mediaHexToRbg(ByVal sHex As String) As System.Windows.Media.Color
        Dim h As String = Replace(Trim(sHex), "#", "")
        ' Six digits get FF in front, so the colour is fully opaque.
        If h.Length = 6 Then h = "FF" & h
        ' Other lengths are parsed as given: "#80FF0000" gives alpha 80, red FF, green 00, blue
        ' 00. Text that is not hex throws to the caller.
        Dim v As UInteger = Convert.ToUInt32(h, 16)
        ' Bits 24 to 31 hold alpha, then red, green and blue, each masked to one byte.
        Return System.Windows.Media.Color.FromArgb(CByte(v >> 24), CByte((v >> 16) And &HFF), CByte((v >> 8) And &HFF), CByte(v And &HFF))
    End Function
#End Region

#Region "Strings and arrays"
    ''' <summary>
    ''' Val for program texts: KommaIstDezimal reads "1,5" as 1.5; textDavorUeberspringen starts
    ''' at the first number (": 0,3 deg" gives 0.3, a name without digits 0); mitTausender
    ''' drops "." thousands separators first ("1.000,5").
    ''' </summary>
    Public Function Val_(ByVal s As Object, Optional ByVal KommaIstDezimal As Boolean = True, Optional ByVal textDavorUeberspringen As Boolean = False, Optional ByVal mitTausender As Boolean = False) As Double
        Dim t As String = Trim(cvtNothingStr(s))
        ' Thousands points are removed before the comma becomes a point: "1.000,5" gives "1000,5"
        ' and then 1000.5. Without mitTausender, "1.000,5" becomes "1.000.5", and Val reads 1.
        If mitTausender Then t = t.Replace(".", "")
        If KommaIstDezimal Then t = t.Replace(",", ".")
        If textDavorUeberspringen Then
            ' Finds the first digit, together with a sign or point right before it. ": 0,3 deg" is
            ' already ": 0.3 deg" here and is cut to "0.3 deg".
            Dim m = Text.RegularExpressions.Regex.Match(t, "[-+]?\.?[0-9]")
            t = If(m.Success, t.Substring(m.Index), "")
        End If
        ' Val always reads "." as the decimal point whatever the culture, and stops at the first
        ' character that is not part of a number.
        Return Val(t)
    End Function

    Public Function Left_(ByVal s As String, ByVal n As Integer) As String
        ' Nothing or a count of 0 or less gives "". A count beyond the length gives the whole
        ' text, without an exception.
        If s Is Nothing OrElse n <= 0 Then Return ""
        If n >= s.Length Then Return s
        Return s.Substring(0, n)
    End Function

    ''' <summary>Mid without errors; laenge 0 (or omitted) takes the rest.</summary>
    Public Function Mid_(ByVal s As String, ByVal start As Integer, Optional ByVal laenge As Integer = 0) As String
        If s Is Nothing Then Return ""
        If start < 1 Then start = 1
        If start > s.Length Then Return ""
        ' A length that runs past the end takes the rest: Mid_("abcdef", 5, 9) gives "ef", and
        ' Mid_("abcdef", 3, 2) gives "cd".
        If laenge <= 0 OrElse start - 1 + laenge > s.Length Then Return s.Substring(start - 1)
        Return s.Substring(start - 1, laenge)
    End Function

    Public Function Right_(ByVal s As String, ByVal n As Integer) As String
        If s Is Nothing OrElse n <= 0 Then Return ""
        ' Like Left_, it clamps instead of throwing: Right_("abc", 5) gives "abc".
        If n >= s.Length Then Return s
        Return s.Substring(s.Length - n)
    End Function

    ''' <summary>
    ''' The text between startStr and endStr, searched from position start. textVergleich: case
    ''' does not matter. mitStart / mitEnde: the markers are part of the result. restWennKeinEnde:
    ''' without endStr the rest of the text is returned, else "". Without startStr: "".
    ''' trimmen trims the result, endeVonRechts takes the last endStr, ohneZeilenumbruch drops
    ''' CR and LF from the result.
    ''' </summary>
    Public Function GetPartStr(ByVal s As String, ByVal startStr As String, ByVal endStr As String,
                               Optional ByVal textVergleich As Boolean = True, Optional ByVal mitStart As Boolean = False,
                               Optional ByVal mitEnde As Boolean = False, Optional ByVal restWennKeinEnde As Boolean = False,
                               Optional ByVal start As Long = 1, Optional ByVal trimmen As Boolean = False,
                               Optional ByVal endeVonRechts As Boolean = False, Optional ByVal ohneZeilenumbruch As Boolean = False) As String
        ' An empty text or an empty start marker gives "". An empty end marker counts as not
        ' found.
        If String.IsNullOrEmpty(s) OrElse String.IsNullOrEmpty(startStr) Then Return ""
        Dim cmp As CompareMethod = If(textVergleich, CompareMethod.Text, CompareMethod.Binary)
        If start < 1 Then start = 1
        If start > s.Length Then Return ""
        ' 1-based search. With textVergleich, case is ignored according to CompareMethod.Text.
        Dim p1 As Integer = InStr(CInt(start), s, startStr, cmp)
        If p1 = 0 Then Return ""
        ' inner is the first position after the start marker. For "a[b]c" with "[" and "]": p1 2,
        ' inner 3, p2 4, result "b".
        Dim inner As Integer = p1 + startStr.Length
        Dim p2 As Integer = 0
        If Not String.IsNullOrEmpty(endStr) Then
            If endeVonRechts Then
                ' Takes the last endStr in the whole text. If it lies before inner, it overlaps or
                ' comes before the start marker and is treated as missing.
                p2 = InStrRev(s, endStr, -1, cmp)
                If p2 < inner Then p2 = 0
            ElseIf inner <= s.Length Then
                p2 = InStr(inner, s, endStr, cmp)
            End If
        End If
        Dim r As String
        If p2 = 0 Then
            If Not restWennKeinEnde Then Return ""
            ' Without an end marker, and only when restWennKeinEnde is set, the rest after the
            ' start marker is returned.
            r = Mid_(s, inner, 0)
        Else
            r = Mid(s, inner, p2 - inner)
            ' The end marker is appended as written in s, with its original case.
            If mitEnde Then r &= Mid(s, p2, endStr.Length)
        End If
        ' The start marker is also taken from s, so its case can differ from startStr.
        If mitStart Then r = Mid(s, p1, startStr.Length) & r
        If ohneZeilenumbruch Then r = Replace(Replace(r, vbCr, ""), vbLf, "")
        If trimmen Then r = Trim(r)
        Return r
    End Function

    ''' <summary>
    ''' Field splitting. vonLinks: the text before the anzahl-th delimiter counted from position
    ''' start; else the text after the anzahl-th delimiter counted from the end. mitDelim keeps
    ''' the delimiter in the result. Without that delimiter the whole text comes back.
    ''' </summary>
    Public Function Span(ByVal s As String, ByVal delim As String, Optional ByVal cmp As CompareMethod = CompareMethod.Binary,
                         Optional ByVal start As Long = 0, Optional ByVal mitDelim As Boolean = False,
                         Optional ByVal vonLinks As Boolean = True, Optional ByVal anzahl As Long = 1) As String
        If s Is Nothing Then Return ""
        If String.IsNullOrEmpty(delim) Then Return s
        If anzahl < 1 Then anzahl = 1
        Dim p As Integer
        If vonLinks Then
            ' p begins one delimiter before start, so the first search below begins exactly at
            ' start. The default start of 0 is raised to 1.
            p = CInt(Math.Max(start, 1)) - delim.Length
            For i As Long = 1 To anzahl
                ' Stops when the next search would begin past the end. Fewer delimiters than
                ' anzahl give the whole text.
                If p + delim.Length > s.Length Then Return s
                p = InStr(Math.Max(p + delim.Length, 1), s, delim, cmp)
                If p = 0 Then Return s
            Next
            ' For "a;b;c" with ";" and anzahl 2, the delimiters are at 2 and 4, and the result is
            ' "a;b".
            Return Left_(s, p - 1) & If(mitDelim, delim, "")
        Else
            p = s.Length + 1
            For i As Long = 1 To anzahl
                If p - 1 < 1 Then Return s
                ' Searches backwards from just before the previous hit, so each pass finds the
                ' next delimiter to the left. start is not used from the right.
                p = InStrRev(s, delim, p - 1, cmp)
                If p = 0 Then Return s
            Next
            ' For "a;b;c" from the right with anzahl 1, p is 4 and the result is "c". With
            ' mitDelim, the delim argument is put in front.
            Return If(mitDelim, delim, "") & Mid_(s, p + delim.Length, 0)
        End If
    End Function

    ''' <summary>The text before the first delimiter found from position start; whole text without it.</summary>
    Public Function SpanS(ByVal s As String, ByVal delim As String, Optional ByVal cmp As CompareMethod = CompareMethod.Binary,
                          Optional ByVal start As Long = 1, Optional ByVal mitDelim As Boolean = False) As String
        If s Is Nothing Then Return ""
        If String.IsNullOrEmpty(delim) Then Return s
        If start < 1 Then start = 1
        ' A start past the end gives the whole text, as when the delimiter is missing.
        If start > s.Length Then Return s
        Dim p As Integer = InStr(CInt(start), s, delim, cmp)
        If p = 0 Then Return s
        Return Left_(s, p - 1) & If(mitDelim, delim, "")
    End Function

    ''' <summary>At least min; mitVorzeichen compares the amount and keeps the sign (wheel deltas).</summary>
    Public Function MussGTInt(ByVal v As Double, ByVal min As Double, Optional ByVal mitVorzeichen As Boolean = False) As Long
        If mitVorzeichen Then
            ' Too small an amount is raised to min and keeps its sign: -0.4 with min 1 gives -1,
            ' and 0 gives +1.
            If Math.Abs(v) < min Then Return CLng(If(v < 0, -min, min))
            Return CLng(v)
        End If
        ' CLng rounds half to even: MussGTInt(2.5, 1) gives 2 and MussGTInt(3.5, 1) gives 4.
        Return CLng(Math.Max(v, min))
    End Function

    Public Function MussLTInt(ByVal v As Double, ByVal max As Double, Optional ByVal mitVorzeichen As Boolean = False) As Long
        If mitVorzeichen Then
            ' The mirror of MussGTInt: an amount above max is cut to max and keeps its sign, so -7
            ' with max 5 gives -5.
            If Math.Abs(v) > max Then Return CLng(If(v < 0, -max, max))
            Return CLng(v)
        End If
        Return CLng(Math.Min(v, max))
    End Function

    Public Function mussINInt(ByVal v As Double, ByVal min As Double, ByVal max As Double) As Long
        ' If min is greater than max, max wins.
        Return CLng(Math.Min(Math.Max(v, min), max))
    End Function

    ' Integer part, cut towards zero as in C.
    Public Function CInteger(ByVal v As Double) As Integer
        ' -2.7 gives -2, where CInt would round to -3.
        Return CInt(Fix(v))
    End Function

    Public Function CountCharInStr(ByVal s As String, ByVal was As String, Optional ByVal cmp As CompareMethod = CompareMethod.Binary) As Integer
        If String.IsNullOrEmpty(s) OrElse String.IsNullOrEmpty(was) Then Return 0
        Dim n As Integer = 0
        ' Counts hits that do not overlap: "aaaa" holds "aa" twice, not three times.
        Dim p As Integer = InStr(1, s, was, cmp)
        While p > 0
            n += 1
            ' Stops when the next search would begin past the end.
            If p + was.Length > s.Length Then Exit While
            p = InStr(p + was.Length, s, was, cmp)
        End While
        Return n
    End Function

    Public Function IsStrInArray(ByVal s As String, ByVal arr() As String, Optional ByVal cmp As CompareMethod = CompareMethod.Binary) As Boolean
        If arr Is Nothing Then Return False
        For Each a As String In arr
            ' Nothing entries are skipped. The comparison follows cmp.
            If a IsNot Nothing AndAlso StrComp(a, s, cmp) = 0 Then Return True
        Next
        Return False
    End Function

''' <summary>arr with a string or with all strings of a second array appended.</summary>
    Public Function StrArrayAppend(ByVal arr() As String, ByVal was As Object) As String()
        Dim l As New List(Of String)
        If arr IsNot Nothing Then l.AddRange(arr)
        ' A string array is appended element by element. Any other object is appended as one
        ' string through CStr. Nothing adds nothing.
        If TypeOf was Is String() Then
            l.AddRange(CType(was, String()))
        ElseIf was IsNot Nothing Then
            l.Add(CStr(was))
        End If
        ' A new array is returned, and the array passed in is not changed.
        Return l.ToArray
    End Function

    Public Function ByteArrayAppend(ByVal a() As Byte, ByVal b() As Byte) As Byte()
        If a Is Nothing Then a = New Byte() {}
        If b Is Nothing Then b = New Byte() {}
        ' When both are empty the bound is -1, which gives an empty array.
        Dim r(a.Length + b.Length - 1) As Byte
        Buffer.BlockCopy(a, 0, r, 0, a.Length)
        Buffer.BlockCopy(b, 0, r, a.Length, b.Length)
        Return r
    End Function

    ''' <summary>Trims the entries and drops empty ones (trailing line ends of a file).</summary>
    Public Sub clrTextArray(ByRef arr() As String)
        If arr Is Nothing Then Exit Sub
        Dim l As New List(Of String)
        For Each a As String In arr
            ' Entries are stored trimmed. Nothing and blank entries are left out.
            If a IsNot Nothing AndAlso a.Trim.Length > 0 Then l.Add(a.Trim)
        Next
        arr = l.ToArray
    End Sub

    ''' <summary>Sorts arr(lo..hi) in place as text; absteigend sorts descending.</summary>
    Public Sub QuickSort(ByRef arr() As String, ByVal lo As Integer, ByVal hi As Integer, Optional ByVal absteigend As Boolean = False)
        ' Sorts only indexes lo to hi, so callers pass for example 0 and UBound(arr).
        If arr Is Nothing OrElse lo >= hi Then Exit Sub
        Dim i As Integer = lo
        Dim j As Integer = hi
        ' The middle element is the pivot, which avoids the worst case on input that is already
        ' sorted.
        Dim pivot As String = arr((lo + hi) \ 2)
        ' f reverses every comparison, which turns the ascending sort into a descending one.
        Dim f As Integer = If(absteigend, -1, 1)
        While i <= j
            ' Ordinal comparison is by character code and case-sensitive: "B" sorts before "a".
            While f * String.CompareOrdinal(arr(i), pivot) < 0
                i += 1
            End While
            While f * String.CompareOrdinal(arr(j), pivot) > 0
                j -= 1
            End While
            If i <= j Then
                ' After the swap both indexes move on, so equal elements cannot stall the loop.
                Swap(arr(i), arr(j))
                i += 1
                j -= 1
            End If
        End While
        ' i and j have crossed. Each part is sorted on its own, and a part of one element stops
        ' the recursion.
        If lo < j Then QuickSort(arr, lo, j, absteigend)
        If i < hi Then QuickSort(arr, i, hi, absteigend)
    End Sub

    ''' <summary>Wraps text at word boundaries so no line is longer than breite.</summary>
    Public Function SplitText(ByVal s As String, ByVal breite As Integer) As String
        Dim sb As New StringBuilder
        ' Each line of the input is wrapped on its own, so existing line breaks are kept.
        For Each para As String In Split(Replace(cvtNothingStr(s), vbCrLf, vbLf), vbLf)
            Dim line As String = ""
            For Each w As String In Split(para, " ")
                ' A word longer than breite is cut into pieces of breite, and each piece goes on
                ' its own line.
                While w.Length > breite
                    If line.Length > 0 Then sb.Append(line & vbCrLf) : line = ""
                    sb.Append(w.Substring(0, breite) & vbCrLf)
                    w = w.Substring(breite)
                End While
                If line.Length = 0 Then
                    line = w
                ElseIf line.Length + 1 + w.Length <= breite Then
                    line &= " " & w
                Else
                    sb.Append(line & vbCrLf)
                    line = w
                End If
            Next
            ' Every paragraph, the last one too, ends with CRLF, so an empty input gives one CRLF.
            sb.Append(line & vbCrLf)
        Next
        Return sb.ToString
    End Function

    Public Function ChkDateStr(ByVal s As String) As Boolean
        Return IsDate(s)
    End Function

    Public Function isSameDay(ByVal d1 As Date, ByVal d2 As Date) As Boolean
        ' Only the calendar day is compared; the time of day does not count.
        Return d1.Date = d2.Date
    End Function

    Public Sub Swap(Of T)(ByRef a As T, ByRef b As T)
        Dim h As T = a
        a = b
        b = h
    End Sub

    ''' <summary>Shannon entropy of the characters in bits per character.</summary>
    Public Function ShannonEntropy(ByVal s As String) As Double
        If String.IsNullOrEmpty(s) Then Return 0
        Dim e As Double = 0
        ' Each distinct character adds -p·log2(p). "aabb" gives 1 bit per character, and "aaaa"
        ' gives 0.
        For Each g In s.GroupBy(Function(c) c)
            Dim p As Double = g.Count / s.Length
            e -= p * Math.Log(p, 2)
        Next
        Return e
    End Function

    ''' <summary>Replaces every character not in erlaubteZeichen by ersatz; textVergleich ignores case.</summary>
    Public Function Erlaubt(ByVal s As String, ByVal erlaubteZeichen As String, Optional ByVal ersatz As String = "", Optional ByVal textVergleich As Boolean = False) As String
        Dim sb As New StringBuilder
        For Each c As Char In cvtNothingStr(s)
            ' With textVergleich, a character passes when it is in the list in either case. An
            ' empty ersatz simply drops the other characters.
            If InStr(erlaubteZeichen, c, If(textVergleich, CompareMethod.Text, CompareMethod.Binary)) > 0 Then
                sb.Append(c)
            Else
                sb.Append(ersatz)
            End If
        Next
        Return sb.ToString
    End Function
#End Region

#Region "Files and folders"
    ' The code builds paths with "\"; on Unix they are turned into "/".
    Private Function nP(ByVal p As String) As String
        If p Is Nothing Then Return ""
        ' Only where "/" is the separator. There every backslash becomes a separator, also one
        ' that belongs to a name.
        If Path.DirectorySeparatorChar = "/"c Then Return p.Replace("\"c, "/"c)
        Return p
    End Function

    Private Function isSep(ByVal c As Char, ByVal sep As String) As Boolean
        ' With sep "/" only "/" counts. Any other sep, the default "\" included, accepts both "\"
        ' and "/".
        If sep = "/" Then Return c = "/"c
        Return c = "\"c Or c = "/"c
    End Function

    Private Function lastSep(ByVal s As String, ByVal sep As String) As Integer
        ' Searches from the end. -1 means there is no separator.
        For i As Integer = s.Length - 1 To 0 Step -1
            If isSep(s(i), sep) Then Return i
        Next
        Return -1
    End Function

    Public Function FileEx(ByVal FiNa As String, Optional ByVal mitLog As Boolean = False) As Boolean
        If String.IsNullOrEmpty(FiNa) Then Return False
        Dim r As Boolean = File.Exists(nP(FiNa))
        ' The missing-file note is written at level 900; see logmode.
        If mitLog AndAlso Not r Then WriteLog("FileEx: not found " & FiNa, 900)
        Return r
    End Function

    Public Function FolderEx(ByVal FolNa As String) As Boolean
        If String.IsNullOrEmpty(FolNa) Then Return False
        Return Directory.Exists(nP(FolNa))
    End Function

    ''' <summary>
    ''' File name of a path (after the last separator; "\" also splits at "/"). mitExt keeps the
    ''' extension; ohneQuery cuts an URL's "?..."; maxLaenge > 0 shortens the name.
    ''' </summary>
    Public Function GetFileName(ByVal FiNa As String, Optional ByVal mitExt As Boolean = True, Optional ByVal sep As String = "\",
                                Optional ByVal ohneQuery As Boolean = False, Optional ByVal maxLaenge As Integer = 0) As String
        Dim s As String = cvtNothingStr(FiNa)
        ' The query is cut off before the separator search, so a "/" inside "?x=1/2" does not
        ' change the name.
        If ohneQuery AndAlso s.Contains("?") Then s = s.Substring(0, s.IndexOf("?"c))
        ' Without a separator, lastSep gives -1 and the whole text is the name.
        s = s.Substring(lastSep(s, sep) + 1)
        If Not mitExt Then
            Dim p As Integer = s.LastIndexOf("."c)
            ' p > 0 keeps a name that starts with a dot, such as ".profile", as it is.
            If p > 0 Then s = s.Substring(0, p)
        End If
        ' The shortening counts the extension too.
        If maxLaenge > 0 Then s = Left_(s, maxLaenge)
        Return s
    End Function

    ''' <summary>Folder part of a path; mitSlash keeps the trailing separator.</summary>
    Public Function GetPath(ByVal FiNa As String, Optional ByVal mitSlash As Boolean = True, Optional ByVal sep As String = "\") As String
        Dim s As String = cvtNothingStr(FiNa)
        Dim p As Integer = lastSep(s, sep)
        ' A bare name without a folder gives "".
        If p < 0 Then Return ""
        If mitSlash Then Return s.Substring(0, p + 1)
        Return s.Substring(0, p)
    End Function

    ''' <summary>Extension as written (callers lower it themselves); mitPunkt includes the dot.</summary>
    Public Function GetExt(ByVal FiNa As String, Optional ByVal mitPunkt As Boolean = True) As String
        Dim n As String = GetFileName(FiNa, True, "\")
        Dim p As Integer = n.LastIndexOf("."c)
        ' The extension is taken from the name only, so a dot in a folder name does not count.
        If p < 0 Then Return ""
        Return If(mitPunkt, n.Substring(p), n.Substring(p + 1))
    End Function

    ''' <summary>Extension after the last dot, in lower case (".akf.RSA" gives ".rsa"); the callers compare
    ''' the last extension with either third argument, so it does not change the result.</summary>
    Public Function GetFileExt(ByVal FiNa As String, Optional ByVal mitPunkt As Boolean = True, Optional ByVal vomLetztenPunkt As Boolean = True) As String
        Dim n As String = GetFileName(FiNa, True, "\")
        Dim p As Integer = n.LastIndexOf("."c)
        If p < 0 Then Return ""
        ' ".akf.RSA" gives ".rsa", or "rsa" without the dot.
        Return LCase(If(mitPunkt, n.Substring(p), n.Substring(p + 1)))
    End Function

    Public Function GetLongPath(ByVal FiNa As String) As String
        Try
            ' Quotes are removed and the path is resolved against the current directory. An
            ' invalid path comes back unchanged.
            Return Path.GetFullPath(nP(Trim(Replace(FiNa, """", ""))))
        Catch ex As Exception
            Return FiNa
        End Try
    End Function

    ''' <summary>
    ''' Adds (entfernen False) or removes (True) the trailing separator. leerBleibtLeer: an empty
    ''' path stays empty.
    ''' </summary>
    Public Function AddSlash(ByVal s As String, Optional ByVal entfernen As Boolean = False, Optional ByVal sep As String = "\", Optional ByVal leerBleibtLeer As Boolean = True) As String
        s = cvtNothingStr(s)
        If s.Length = 0 AndAlso leerBleibtLeer Then Return ""
        If entfernen Then
            ' Length > 1 keeps a bare root such as "/" or "\".
            While s.Length > 1 AndAlso isSep(s(s.Length - 1), sep)
                s = s.Substring(0, s.Length - 1)
            End While
            Return s
        End If
        ' A path that already ends with either separator is left as it is when sep is "\".
        If s.Length > 0 AndAlso isSep(s(s.Length - 1), sep) Then Return s
        ' The sep argument itself is appended, so "\" even on Unix; nP converts it before any file
        ' access.
        Return s & sep
    End Function

    Public Function App_Path() As String
        ' BaseDirectory already ends with a separator on usual runtimes; AddSlash then changes
        ' nothing.
        Return AddSlash(AppDomain.CurrentDomain.BaseDirectory, False, "\", True)
    End Function

    Public Function GetTempDir() As String
        Return AddSlash(Path.GetTempPath(), False, "\", True)
    End Function

    ''' <summary>Path of a special folder; anlegen creates it, mitSlash ends it with a separator.</summary>
    Public Function GetSpecialFolder(ByVal csidl As CSIDLS, Optional ByVal anlegen As Boolean = False, Optional ByVal mitSlash As Boolean = False) As String
        Dim p As String
        ' On Unix the documents are the home folder; HOME is read now (GetFolderPath keeps the
        ' value from the process start).
        Dim home As String = Environment.GetFolderPath(Environment.SpecialFolder.Personal)
        If Path.DirectorySeparatorChar = "/"c AndAlso Len(Environment.GetEnvironmentVariable("HOME")) > 0 Then home = Environment.GetEnvironmentVariable("HOME")
        Select Case csidl
            Case CSIDLS.CSIDL_DOWNLOADS
                ' On Windows the Downloads folder is under the user profile, not the documents
                ' folder.
                If Path.DirectorySeparatorChar <> "/"c Then home = Environment.GetFolderPath(Environment.SpecialFolder.UserProfile)
                ' Its callers append a file name, so it comes with its separator; it is there, as on Windows.
                p = Path.Combine(home, "Downloads") & Path.DirectorySeparatorChar
                ' Downloads is always created, whatever anlegen says.
                anlegen = True
            Case Else
                p = home
        End Select
        If anlegen AndAlso Not Directory.Exists(p) Then Directory.CreateDirectory(p)
        ' The check accepts "/" as an existing separator, so a path ending with "/" is not
        ' changed.
        If mitSlash Then p = AddSlash(p, False, "\", True)
        Return p
    End Function

    ''' <summary>Free space of the drive that holds path (e.g. "C:" or a Unix path) in "B", "KB", "MB" or "GB".</summary>
    Public Function GetDriveFreeSpace(ByVal drv As String, Optional ByVal einheit As String = "MB") As Double
        Try
            Dim p As String = nP(drv)
            Dim best As DriveInfo = Nothing
            For Each d As DriveInfo In DriveInfo.GetDrives()
                Dim r As String = d.RootDirectory.FullName
                ' The second test lets "C:" match the root "C:\", and lets a mount point given
                ' without its trailing "/" match itself.
                If p.StartsWith(r, StringComparison.OrdinalIgnoreCase) OrElse (p & Path.DirectorySeparatorChar).StartsWith(r, StringComparison.OrdinalIgnoreCase) Then
                    ' The longest matching root wins, so "/home/x" goes to a "/home" mount rather
                    ' than to "/". Drives that are not ready are skipped.
                    If d.IsReady AndAlso (best Is Nothing OrElse r.Length > best.RootDirectory.FullName.Length) Then best = d
                End If
            Next
            ' A path that matches no drive gives 0, the same value as a full drive.
            If best Is Nothing Then Return 0
            Dim f As Double = best.AvailableFreeSpace
            Select Case UCase(einheit)
                ' Units are powers of 1024. "B" or any unknown unit gives bytes.
                Case "KB" : Return f / 1024
                Case "MB" : Return f / 1024 / 1024
                Case "GB" : Return f / 1024 / 1024 / 1024
                Case Else : Return f
            End Select
        Catch ex As Exception
            WriteLog("BasicFunc.GetDriveFreeSpace: " & ex.Message, logmode, Err.Number)
            Return 0
        End Try
    End Function

    Private Function txtEnc(ByVal cp As CodePages, ByVal mitBOM As Boolean) As Encoding
        ' _Default and UTF8 are both written as UTF-8, with a BOM only when mitBOM is set. Other
        ' code pages come from GetEnc.
        If cp = CodePages._Default Or cp = CodePages.UTF8 Then Return New UTF8Encoding(mitBOM)
        Return GetEnc(cp)
    End Function

    ''' <summary>
    ''' Whole text file ("" when missing). versuche: tries while the file is locked.
    ''' zeilenEndeAngleichen turns every line end into zeilenEnde.
    ''' </summary>
    Public Function GetTextFile(ByVal FiNa As String, Optional ByVal versuche As Integer = 8, Optional ByVal zeilenEndeAngleichen As Boolean = False, Optional ByVal zeilenEnde As String = vbCrLf) As String
        Dim s As String = ""
        Dim f As String = nP(FiNa)
        ' A missing file gives "" and does not count as an error.
        If Not File.Exists(f) Then Return ""
        For i As Integer = 1 To Math.Max(versuche, 1)
            Try
                ' Read as UTF-8. ReadAllText still follows a BOM for another Unicode encoding.
                s = File.ReadAllText(f, Encoding.UTF8)
                Exit For
            Catch ex As IOException
                ' After the last failed try, the error is logged and "" returned, so the caller
                ' cannot tell it from an empty file.
                If i >= versuche Then
                    WriteLog("BasicFunc.GetTextFile " & FiNa & ": " & ex.Message, logmode, Err.Number)
                    Return ""
                End If
                Thread.Sleep(100)
            End Try
        Next
        ' CRLF is replaced first so it does not become two line ends: "a" CRLF "b" CR "c" gives
        ' three lines, each ending in zeilenEnde.
        If zeilenEndeAngleichen Then s = Replace(Replace(Replace(s, vbCrLf, vbLf), vbCr, vbLf), vbLf, zeilenEnde)
        Return s
    End Function

    ''' <summary>
    ''' Lines of a text file. With enc_aes and a password the file holds clsCrypto.EncryptAES of
    ''' the UTF-8 text, as PutTextFileFromArray writes it. A missing file gives Nothing.
    ''' </summary>
    Public Function GetTextFile2Array(ByVal FiNa As String, Optional ByVal enc As enumEncryption = enumEncryption.enc_aes, Optional ByVal pwd As String = "") As String()
        Try
            ' A missing file gives Nothing, while an empty file gives one "" element.
            If Not FileEx(FiNa) Then Return Nothing
            Dim s As String
            ' With an empty password the file is read as plain text, whatever enc says.
            If enc = enumEncryption.enc_aes AndAlso Len(pwd) > 0 Then
                ' The same decoding as iniDecrypt: each character of the decrypted string is taken
                ' back to its byte, and the bytes are decoded as UTF-8.
                Dim dec As String = clsCrypto.DecryptAES(GetFileBinary(FiNa), TextString2ByteArray(pwd, CodePages.UTF8))
                s = ByteArray2TextString(TextString2ByteArray(dec, CodePages._Default), 1, CodePages.UTF8)
            Else
                s = GetTextFile(FiNa, 8)
            End If
            ' Every kind of line end splits. A final line end leaves an empty last element, which
            ' clrTextArray removes.
            Return Split(Replace(Replace(s, vbCrLf, vbLf), vbCr, vbLf), vbLf)
        Catch ex As Exception
            WriteLog("BasicFunc.GetTextFile2Array " & FiNa & ": " & ex.Message, logmode, Err.Number)
            Return Nothing
        End Try
    End Function

    ''' <summary>Writes (anhaengen: appends) a text file; with a password AES-encrypted. 0 = done, else the error number.</summary>
    Public Function PutTextFile(ByVal FiNa As String, ByVal text As String, Optional ByVal anhaengen As Boolean = False, Optional ByVal cp As CodePages = CodePages._Default,
                                Optional ByVal mitBOM As Boolean = False, Optional ByVal pwd As String = "") As Integer
        Try
            Dim f As String = nP(FiNa)
            Dim d As String = Path.GetDirectoryName(f)
            ' A missing target folder is created first.
            If d.Length > 0 AndAlso Not Directory.Exists(d) Then Directory.CreateDirectory(d)
            If text Is Nothing Then text = ""
            ' With a password, the file is replaced by the encrypted UTF-8 bytes; anhaengen, cp
            ' and mitBOM then have no effect.
            If Len(pwd) > 0 Then
                Dim b() As Byte = clsCrypto.EncryptAES(TextString2ByteArray(text, CodePages.UTF8), TextString2ByteArray(pwd, CodePages.UTF8))
                If b Is Nothing Then b = New Byte() {}
                File.WriteAllBytes(f, b)
            ElseIf anhaengen Then
                File.AppendAllText(f, text, txtEnc(cp, mitBOM))
            Else
                File.WriteAllText(f, text, txtEnc(cp, mitBOM))
            End If
            Return 0
        Catch ex As Exception
            WriteLog("BasicFunc.PutTextFile " & FiNa & ": " & ex.Message, logmode, Err.Number)
            ' Err holds the caught exception's number. If that is 0, 1 is returned so the result
            ' is never 0 on failure.
            Return If(Err.Number <> 0, Err.Number, 1)
        End Try
    End Function

    Public Function PutTextFileFromArray(ByVal FiNa As String, ByVal arr() As String, Optional ByVal anhaengen As Boolean = False, Optional ByVal cp As CodePages = CodePages._Default,
                                         Optional ByVal mitBOM As Boolean = False, Optional ByVal zeilenEnde As String = vbCrLf, Optional ByVal pwd As String = "") As Integer
        If arr Is Nothing Then arr = New String() {}
        ' The lines are joined without a line end after the last one: {"a","b"} becomes "a", CRLF,
        ' "b".
        Return PutTextFile(FiNa, String.Join(zeilenEnde, arr), anhaengen, cp, mitBOM, pwd)
    End Function

    Public Function GetFileBinary(ByVal FiNa As String) As Byte()
        Try
            ' A missing or unreadable file gives an empty array, not Nothing, and a log line.
            Return File.ReadAllBytes(nP(FiNa))
        Catch ex As Exception
            WriteLog("BasicFunc.GetFileBinary " & FiNa & ": " & ex.Message, logmode, Err.Number)
            Return New Byte() {}
        End Try
    End Function

    ''' <summary>Writes bytes (a string is taken byte per character); an existing file only with ueberschreiben.</summary>
    Public Function PutFileBinary(ByVal FiNa As String, ByVal data As Object, Optional ByVal ueberschreiben As Boolean = True) As Boolean
        Try
            Dim f As String = nP(FiNa)
            ' An existing file is left alone and False returned when overwriting is not allowed.
            If File.Exists(f) AndAlso Not ueberschreiben Then Return False
            Dim b() As Byte
            If TypeOf data Is String Then
                ' A string is written one byte per character through 1252, the reverse of
                ' ByteArray2TextString with _Default.
                b = TextString2ByteArray(CStr(data), CodePages._Default)
            ElseIf data Is Nothing Then
                b = New Byte() {}
            Else
                ' Any type other than a byte array fails this conversion, and the Catch returns
                ' False.
                b = CType(data, Byte())
            End If
            Dim d As String = Path.GetDirectoryName(f)
            If d.Length > 0 AndAlso Not Directory.Exists(d) Then Directory.CreateDirectory(d)
            File.WriteAllBytes(f, b)
            Return True
        Catch ex As Exception
            WriteLog("BasicFunc.PutFileBinary " & FiNa & ": " & ex.Message, logmode, Err.Number)
            Return False
        End Try
    End Function

    ''' <summary>Deletes a file, up to versuche tries while it is locked; schreibschutzAus clears read-only first. True when it is gone.</summary>
    Public Function Kill_(ByVal FiNa As String, Optional ByVal versuche As Integer = 3, Optional ByVal schreibschutzAus As Boolean = True) As Boolean
        Dim f As String = nP(FiNa)
        For i As Integer = 1 To Math.Max(versuche, 1)
            Try
                ' A file that is already gone counts as deleted.
                If Not File.Exists(f) Then Return True
                ' The read-only flag is cleared first, because File.Delete does not delete a
                ' read-only file.
                If schreibschutzAus Then File.SetAttributes(f, FileAttributes.Normal)
                File.Delete(f)
                Return True
            Catch ex As Exception
                ' Locked files are retried every 100 ms. Only the last failure is logged.
                If i >= versuche Then
                    WriteLog("BasicFunc.Kill_ " & FiNa & ": " & ex.Message, logmode, Err.Number)
                    Return False
                End If
                Thread.Sleep(100)
            End Try
        Next
        Return Not File.Exists(f)
    End Function

    ''' <summary>
    ''' Copies a file. ordnerAnlegen creates the target folder; verschluesseln / entschluesseln
    ''' copy through clsCrypto's AES file functions with aesKey.
    ''' </summary>
    Public Function CopyFile(ByVal von As String, ByVal nach As String, Optional ByVal ueberschreiben As Boolean = True, Optional ByVal ordnerAnlegen As Boolean = False,
                             Optional ByVal verschluesseln As Boolean = False, Optional ByVal entschluesseln As Boolean = False, Optional ByVal aesKey() As Byte = Nothing) As Boolean
        Try
            Dim s As String = nP(von)
            Dim t As String = nP(nach)
            ' Without a source file, False is returned and nothing is logged.
            If Not File.Exists(s) Then Return False
            If File.Exists(t) AndAlso Not ueberschreiben Then Return False
            Dim d As String = Path.GetDirectoryName(t)
            ' Without ordnerAnlegen, a missing target folder makes the copy fail. The Catch then
            ' logs it and returns False.
            If ordnerAnlegen AndAlso d.Length > 0 AndAlso Not Directory.Exists(d) Then Directory.CreateDirectory(d)
            ' When both flags are set, encryption wins. The result is the clsCrypto function's own
            ' result.
            If verschluesseln Then Return clsCrypto.EncryptAESFile(s, t, aesKey)
            If entschluesseln Then Return clsCrypto.DecryptAESFile(s, t, aesKey, False, True)
            ' Overwrite is True here because the target was already checked against ueberschreiben
            ' above.
            File.Copy(s, t, True)
            Return True
        Catch ex As Exception
            WriteLog("BasicFunc.CopyFile " & von & " -> " & nach & ": " & ex.Message, logmode, Err.Number)
            Return False
        End Try
    End Function

    Public Function CopyFolder(ByVal von As String, ByVal nach As String) As Boolean
        Try
            ' The trailing separators are removed so Path.GetFileName gives the folder name when
            ' recursing.
            Dim s As String = nP(AddSlash(von, True, "\", True))
            Dim t As String = nP(AddSlash(nach, True, "\", True))
            ' Also succeeds when the target already exists, so copying into an existing folder
            ' merges the contents.
            Directory.CreateDirectory(t)
            ' Subfolders are copied first, by recursion, and then the files of this level.
            For Each d As String In Directory.GetDirectories(s)
                CopyFolder(d, Path.Combine(t, Path.GetFileName(d)))
            Next
            For Each f As String In Directory.GetFiles(s)
                File.Copy(f, Path.Combine(t, Path.GetFileName(f)), True)
            Next
            Return True
        Catch ex As Exception
            WriteLog("BasicFunc.CopyFolder " & von & " -> " & nach & ": " & ex.Message, logmode, Err.Number)
            Return False
        End Try
    End Function

    Public Function MoveFile(ByVal von As String, ByVal nach As String, Optional ByVal ueberschreiben As Boolean = True, Optional ByVal ordnerAnlegen As Boolean = False, Optional ByVal versuche As Integer = 1) As Boolean
        Dim s As String = nP(von)
        Dim t As String = nP(nach)
        ' Each try repeats all the checks. The pause between tries is 100 ms.
        For i As Integer = 1 To Math.Max(versuche, 1)
            Try
                If Not File.Exists(s) Then Return False
                ' File.Move does not replace an existing file, so the target is deleted first when
                ' overwriting is allowed.
                If File.Exists(t) Then
                    If Not ueberschreiben Then Return False
                    File.Delete(t)
                End If
                Dim d As String = Path.GetDirectoryName(t)
                If ordnerAnlegen AndAlso d.Length > 0 AndAlso Not Directory.Exists(d) Then Directory.CreateDirectory(d)
                File.Move(s, t)
                Return True
            Catch ex As Exception
                If i >= versuche Then
                    WriteLog("BasicFunc.MoveFile " & von & " -> " & nach & ": " & ex.Message, logmode, Err.Number)
                    Return False
                End If
                Thread.Sleep(100)
            End Try
        Next
        Return False
    End Function

    ''' <summary>True when both files exist and have the same bytes.</summary>
    Public Function CompareFiles(ByVal f1 As String, ByVal f2 As String) As Boolean
        Try
            If Not FileEx(f1) OrElse Not FileEx(f2) Then Return False
            Dim a() As Byte = File.ReadAllBytes(nP(f1))
            Dim b() As Byte = File.ReadAllBytes(nP(f2))
            ' Both files are read into memory in full, so large files cost their size twice.
            Return a.SequenceEqual(b)
        Catch ex As Exception
            WriteLog("BasicFunc.CompareFiles: " & ex.Message, logmode, Err.Number)
            Return False
        End Try
    End Function

    ''' <summary>Creates the folder with its parents; 0 when done, else an error number.</summary>
    Public Function CreateDir(ByVal FolNa As String) As Integer
        Try
            ' Creates every missing parent. A folder that already exists also gives 0.
            Directory.CreateDirectory(nP(FolNa))
            Return 0
        Catch ex As Exception
            WriteLog("BasicFunc.CreateDir " & FolNa & ": " & ex.Message, logmode, Err.Number)
            Return If(Err.Number <> 0, Err.Number, 1)
        End Try
    End Function

    ''' <summary>
    ''' First free name "name_001.ext" (stellen digits, counting from startNr, joined by trenner)
    ''' for an existing file; neueExt replaces the extension when given.
    ''' </summary>
    Public Function AddLfdNr2Filename(ByVal FiNa As String, Optional ByVal stellen As Integer = 3, Optional ByVal startNr As Integer = 1,
                                      Optional ByVal trenner As String = "_", Optional ByVal neueExt As String = "") As String
        Dim ext As String = GetExt(FiNa, True)
        ' basis is the path without its extension, so the number goes before the dot.
        Dim basis As String = Left_(FiNa, FiNa.Length - ext.Length)
        ' A new extension is accepted with or without its leading dot.
        If neueExt.Length > 0 Then ext = If(neueExt.StartsWith("."), neueExt, "." & neueExt)
        Dim n As Integer = startNr
        Dim r As String
        Do
            ' For "rep.pdf" with 3 digits this tries "rep_001.pdf", then "rep_002.pdf", and so on.
            ' Numbering starts even when the plain name is still free.
            r = basis & trenner & Format(n, New String("0"c, Math.Max(stellen, 1))) & ext
            n += 1
        Loop While FileEx(r)
        Return r
    End Function

    ''' <summary>
    ''' Files matching muster (Windows wildcards, case ignored) in folder and ebenen levels of
    ''' subfolders (True or a negative value: all), as a 0-based array (nothing found: empty).
    ''' mitPfad: full paths, else names; mitOrdnern: matching folders too, ending with "\".
    ''' </summary>
    Public Function GetSubFiles(ByVal FolNa As String, ByVal muster As String, Optional ByVal ebenen As Integer = 0,
                                Optional ByVal mitPfad As Boolean = True, Optional ByVal mitOrdnern As Boolean = False) As String()
        Dim l As New List(Of String)
        Try
            ' The folder is used without a trailing separator, and the separators are converted by
            ' nP.
            Dim root As String = nP(AddSlash(FolNa, True, "\", True))
            If muster = "*.*" Then muster = "*"   ' as on Windows: also names without a dot
            ' The pattern is lowered here and each name is lowered in collectFiles, so VB's Like
            ' (* ? # [...]) ignores case.
            If Directory.Exists(root) Then collectFiles(root, LCase(muster), ebenen, mitOrdnern, l)
        Catch ex As Exception
            WriteLog("BasicFunc.GetSubFiles " & FolNa & ": " & ex.Message, logmode, Err.Number)
        End Try
        ' Only names: a folder entry keeps its "\" at the end, and files lose their path.
        If Not mitPfad Then l = l.Select(Function(x) If(x.EndsWith("\"), GetFileName(Left_(x, x.Length - 1)) & "\", Path.GetFileName(x))).ToList
        Return l.ToArray
    End Function

    Private Sub collectFiles(ByVal folder As String, ByVal muster As String, ByVal ebenen As Integer, ByVal mitOrdnern As Boolean, ByVal l As List(Of String))
        Dim files() As String = Directory.GetFiles(folder)
        ' Entries are sorted case-insensitively. Each folder's files come before the contents of
        ' its subfolders.
        Array.Sort(files, StringComparer.OrdinalIgnoreCase)
        For Each f As String In files
            If LCase(Path.GetFileName(f)) Like muster Then l.Add(f)
        Next
        ' With no levels left and no folders wanted, the subfolders are not even listed.
        If ebenen = 0 And Not mitOrdnern Then Exit Sub
        Dim dirs() As String = Directory.GetDirectories(folder)
        Array.Sort(dirs, StringComparer.OrdinalIgnoreCase)
        For Each d As String In dirs
            ' Matching folders are added with "\" at the end, also on Unix, which marks them apart
            ' from files.
            If mitOrdnern AndAlso LCase(Path.GetFileName(d)) Like muster Then l.Add(d & "\")
            ' Each level down uses one from ebenen. A negative value never reaches 0, so the
            ' search goes through every level; True passed as ebenen is -1.
            If ebenen <> 0 Then collectFiles(d, muster, ebenen - 1, mitOrdnern, l)
        Next
    End Sub

    Public Function countFilesInFolder(ByVal FolNa As String, ByVal muster As String) As Integer
        ' Counts only files matching the pattern in the folder itself, without subfolders.
        Return GetSubFiles(FolNa, muster, 0, True, False).Length
    End Function

    ''' <summary>Deletes the empty subfolders (mitUnterordnern: at every depth) and the folder itself when it ends up empty.</summary>
    Public Function killEmptyFolder(ByVal FolNa As String, Optional ByVal mitUnterordnern As Boolean = True) As Boolean
        Try
            Dim f As String = nP(AddSlash(FolNa, True, "\", True))
            If Not Directory.Exists(f) Then Return False
            If mitUnterordnern Then
                ' Subfolders are handled first, so a folder that holds only empty folders becomes
                ' empty itself and is deleted too.
                For Each d As String In Directory.GetDirectories(f)
                    killEmptyFolder(d, True)
                Next
            End If
            ' Files and folders both count. True means only that this folder itself was deleted.
            If Directory.GetFileSystemEntries(f).Length = 0 Then
                Directory.Delete(f)
                Return True
            End If
        Catch ex As Exception
            WriteLog("BasicFunc.killEmptyFolder " & FolNa & ": " & ex.Message, logmode, Err.Number)
        End Try
        Return False
    End Function
#End Region

End Module
