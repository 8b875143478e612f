''' <summary>
''' Checks the program's basic helpers against known results and round trips: INI files written,
''' read back in the requested kind and deleted key by key; the substring cutters Span, SpanS and
''' GetPartStr; text-to-byte conversions per code page; and file name, path, running-number and
''' folder helpers. Each test that touches disk works in its own folder from NewTempFolder, so tests
''' share no files. Within a test, later asserts rely on earlier writes, so the order of steps
''' matters.
''' </summary>
Public Class BasicFuncTests

    ''' <summary>
    ''' A GUID makes the folder name unique, and the trailing separator lets callers append file
    ''' names directly.
    ''' </summary>
    Private Shared Function NewTempFolder() As String
        Dim d As String = Path.Combine(Path.GetTempPath(), "bftest_" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(d)
        Return d & Path.DirectorySeparatorChar
    End Function

    <Fact>
    Public Sub Ini_RoundTrip_ReturnKinds_Defaults_Delete()
        Dim d As String = NewTempFolder()
        Dim ini As String = d & "test.ini"
        ' missing file, section and key give the default in the kind asked for
        Assert.Equal(5, ReadFromIniFile(ini, "System", "Port", "5", IniRetVal.ZahlInt, "", 0))
        Assert.True(WriteToIniFile(ini, "System", "Port", "993", 3, False, "", 0))
        Assert.True(WriteToIniFile(ini, "View", "Tidy", "False", 3, False, "", 0))
        Assert.True(WriteToIniFile(ini, "View", "Degree", "1,5", 3, False, "", 0))
        Assert.True(WriteToIniFile(ini, "System", "Printer", "PDF", 3, False, "", 0))
        ' The second write of Port replaces 993 in place. The read of 995 and the "Port=995" line
        ' in getiniParagraph both rely on this.
        Assert.True(WriteToIniFile(ini, "System", "Port", "995", 3, False, "", 0))   ' overwrite
        ' Section and key are given in a different case than written and still match. The value
        ' comes back as a boxed Integer, hence the IsType check.
        Dim port As Object = ReadFromIniFile(ini, "system", "PORT", "25", IniRetVal.ZahlInt, "", 0)
        Assert.IsType(Of Integer)(port)
        Assert.Equal(995, port)
        Assert.Equal(False, ReadFromIniFile(ini, "View", "Tidy", "True", IniRetVal.Logisch, "", 0))
        Assert.Equal(True, ReadFromIniFile(ini, "View", "Missing", "True", IniRetVal.Logisch, "", 0))
        ' "1,5" is read back as 1.5, so the comma counts as the decimal separator here.
        Assert.Equal(1.5, ReadFromIniFile(ini, "View", "Degree", "1", IniRetVal.ZahlDouble, "", 0))
        Assert.Equal("PDF", ReadFromIniFile(ini, "System", "Printer", "", IniRetVal.Text, "", 0))
        Assert.Equal("dflt", ReadFromIniFile(ini, "NoSection", "Printer", "dflt", IniRetVal.Text, "", 0))
        ' the file is a real INI text file
        Dim txt As String = File.ReadAllText(ini)
        Assert.Contains("[System]", txt)
        Assert.Contains("Port=995", txt)
        ' getiniParagraph: element 0 is the header, then the section's lines
        Dim para() As String = getiniParagraph(ini, "System")
        Assert.Equal("[System]", para(0))
        ' Port was written before Printer, and its overwrite kept its first place in the section.
        Assert.Equal("Port=995", para(1))
        ' delete a key
        Assert.True(WriteToIniFile(ini, "System", "Port", "", 3, True, "", 0))
        ' After the delete only Port falls back to its default; Printer in the same section stays.
        Assert.Equal(25, ReadFromIniFile(ini, "System", "Port", "25", IniRetVal.ZahlInt, "", 0))
        Assert.Equal("PDF", ReadFromIniFile(ini, "System", "Printer", "", IniRetVal.Text, "", 0))
        ' encrypted value: stored unreadable, read back with the password
        Assert.True(WriteToIniFile(ini, "Pat", "Name", "Müller", 3, False, "geheim", 0))
        Assert.DoesNotContain("Müller", File.ReadAllText(ini))
        ' Reading needs the same password that was given when writing.
        Assert.Equal("Müller", ReadFromIniFile(ini, "Pat", "Name", "", IniRetVal.Text, "geheim", 0))
    End Sub

    <Fact>
    Public Sub Span_SpanS_GetPartStr_FieldSplitting()
        ' Span: before the delimiter from the left, after it from the right, whole text without it
        Assert.Equal("Meier", Span("Meier, Hans", ",", CompareMethod.Binary, 0, False, True, 1))
        ' With the sixth argument False, the text after the last "/" is returned.
        Assert.Equal("lang", Span("root/node/lang", "/", CompareMethod.Binary, 0, False, False, 1))
        ' The last argument 2 cuts at the second "_", so "a_b" stays.
        Assert.Equal("a_b", Span("a_b_c", "_", CompareMethod.Binary, 0, False, True, 2))
        Assert.Equal("Patienten\Meier", Span("Patienten\Meier", "|"))
        Assert.Equal("", Span("", ","))
        ' SpanS from a start position: keeps "top,left" of "top,left,width,height"
        Dim s As String = "10,20,300,400"
        ' InStr gives 3 for the first comma, so the search starts at 4. The result is still
        ' everything before the second comma, from the start of the text.
        Assert.Equal("10,20", SpanS(s, ",", CompareMethod.Binary, InStr(s, ",") + 1, False))
        ' With no ":" in the text, the whole input comes back, so a plain error string passes
        ' through unchanged.
        Assert.Equal("ERROR", SpanS("ERROR", ":", CompareMethod.Binary, 1, False))
        ' GetPartStr: case ignored, markers kept or not, rest without end marker only when asked
        Dim mail As String = "From: a" & vbNewLine & "Reply-To: <x@y.de>" & vbNewLine & "Subject: s"
        ' The start marker "reply-to:" matches "Reply-To:" because case is ignored; Trim drops the
        ' space after the colon.
        Assert.Equal("<x@y.de>", Trim(GetPartStr(mail, vbNewLine & "reply-to:", vbNewLine, True, False, False, True, 1L, False, False, False)))
        Assert.Equal("[@id=3]", GetPartStr("a/b[@id=3]/c", "[", "]", True, True, True, True, 1, False, False, False))
        Dim ini As String = "[Members]" & vbCrLf & "h1=1" & vbCrLf & "[Hosts]" & vbCrLf & "h2=2"
        ' No "[" follows [Hosts], so the tail comes back only because the seventh argument allows
        ' a rest without an end marker. With it False, the next line gives "".
        Assert.Equal(vbCrLf & "h2=2", GetPartStr(ini, "[Hosts]", "[", True, False, False, True, 1, False, False, False))
        Assert.Equal("", GetPartStr(ini, "[Hosts]", "[", True, False, False, False, 1, False, False, False))
        ' With defaults, both markers are dropped and both line breaks between them are kept.
        Assert.Equal(vbCrLf & "h1=1" & vbCrLf, GetPartStr(ini, "[Members]", "["))
        ' A start marker that is absent gives "" even when a rest is allowed.
        Assert.Equal("", GetPartStr(ini, "[Keys]", "[", , , , True))
        ' start position skips earlier matches
        Assert.Equal("2", GetPartStr("<1><2>", "<", ">", True, False, False, True, 3, False, False, False))
    End Sub

    <Fact>
    Public Sub TextByteConversions_RoundTripPerCodePage()
        ' All 256 byte values, so the round trip covers every possible byte.
        Dim all(255) As Byte
        For i As Integer = 0 To 255
            all(i) = CByte(i)
        Next
        ' _Default keeps every byte (binary keys go through it, clsCrypto.Byte2Txt)
        Assert.Equal(all, TextString2ByteArray(ByteArray2TextString(all, 1, CodePages._Default), CodePages._Default))
        Assert.Equal(all, clsCrypto.Txt2Byte(clsCrypto.Byte2Txt(all)))
        Dim t As String = "Grüße € Ωmega"
        Assert.Equal(t, ByteArray2TextString(TextString2ByteArray(t, CodePages.UTF8), 1, CodePages.UTF8))
        Assert.Equal(t, ByteArray2TextString(TextString2ByteArray(t, CodePages.Unicode), 1, CodePages.Unicode))
        ' ANSI is tested only on text it can hold, without € or Ω.
        Assert.Equal("Grüße", ByteArray2TextString(TextString2ByteArray("Grüße", CodePages.ANSI), 1, CodePages.ANSI))
        ' start position is 1-based
        Assert.Equal("BC", ByteArray2TextString(New Byte() {65, 66, 67}, 2, CodePages.ASCII))
        ' Hex goes in as lower case and comes back as upper case.
        Assert.Equal("00FF10", cvtBase642Hex(cvtHex2Base64("00ff10")))
        Assert.Equal(-1234, cvtByteArr2Integer(TextString2ByteArray(ByteArray2TextString(cvtInteger2byte(-1234), 1, CodePages._Default), CodePages.UTF8)))
    End Sub

    <Fact>
    Public Sub FileHelpers_Names_Paths_RunningNumbers()
        Assert.Equal("exam_202601011200.akf", GetFileName("C:\Docs\exam_202601011200.akf"))
        ' False drops the extension. The last "\" splits the name even though the path also holds
        ' "/".
        Assert.Equal("exam", GetFileName("/home/u/Docs\exam.akf", False, "\", False, 0))
        ' The query "?v=2" is stripped, and "/" is the separator.
        Assert.Equal("db.xml", GetFileName("https://host.example/dir/db.xml?v=2", True, "/", True, 0))
        Assert.Equal("C:\Docs\", GetPath("C:\Docs\exam.akf", True, "\"))
        ' With False, no trailing separator is kept, and the "/" of the path is used although "\"
        ' is passed.
        Assert.Equal("/home/u/Docs", GetPath("/home/u/Docs/exam.akf", False, "\"))
        Assert.Equal(".RSA", GetExt("x.akf.RSA", True))
        ' GetExt keeps the case of the extension; GetFileExt lowers it here. Both return only the
        ' last extension.
        Assert.Equal(".rsa", GetFileExt("x.akf.RSA", True, True))
        Assert.Equal(".rsa", GetFileExt("20261215_praxis_at_praxis.example.akf.RSA", True, False))
        Assert.Equal("C:\Docs\", AddSlash("C:\Docs", False, "\", True))
        Assert.Equal("a/b", AddSlash("a/b/", True, "/", False))
        Assert.Equal("", AddSlash("", False, "\", True))

        Dim d As String = NewTempFolder()
        Dim f As String = d & "MF1_RA_20260101.ak1"
        ' PutTextFile returns 0 when the write succeeds.
        Assert.Equal(0, PutTextFile(f, "x", False, 0, False, ""))
        ' Three digits, counting from 1 and joined by "_", are inserted before the extension.
        Dim n1 As String = AddLfdNr2Filename(f, 3, 1, "_", "")
        Assert.Equal(d & "MF1_RA_20260101_001.ak1", n1)
        PutTextFile(n1, "y")
        ' Because _001 now exists, the next call skips to _002.
        Assert.Equal(d & "MF1_RA_20260101_002.ak1", AddLfdNr2Filename(f, 3, 1, "_", ""))
        ' backslash paths and upper-case patterns work on Linux as on Windows
        Dim sub1 As String = d & "Sub\"
        Assert.Equal(0, CreateDir(sub1))
        PutTextFile(sub1 & "A.RSA", "z")
        Assert.True(FileEx(sub1 & "A.RSA"))
        ' "*.rsa" matches "A.RSA" whatever its case. Depth 1 reaches Sub, while depth 0 searches
        ' only the top folder.
        Assert.Single(GetSubFiles(d, "*.rsa", 1, True, False))
        Assert.Empty(GetSubFiles(d, "*.rsa", 0, True, False))
        ' Kill_ reports success, and the file is then gone.
        Assert.True(Kill_(sub1 & "A.RSA", 3, True))
        Assert.False(FileEx(sub1 & "A.RSA"))
    End Sub

End Class
