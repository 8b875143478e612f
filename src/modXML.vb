' Reads and writes element values and attributes in XML files, where a location is a parent XPath
' plus a child name, and creates the file, the element or the attribute when it is missing. The
' public writers first test what exists with check_xml_entry or Check_Att, then branch to an edit,
' append or create helper. Each helper loads the whole document, changes it and saves it, and
' returns "True" or an exception message as a string instead of throwing. Four reader variants
' return string arrays of repeated indexed values; each can require a valid XML signature and, on
' failure, can download a replacement file and retry once. The module also flattens a downloaded
' structure file into path strings, inserts header comments, loads an encrypted key file and
' advances progress bars.
Imports System.IO
Imports System.Xml

Module modXML
    ''' <summary>
    ''' Writes an element with empty text at XML_Path/Element_Name and creates the file when it is
    ''' missing. An existing element has its content cleared through Edit_XML_Entry with an empty
    ''' value, and an absent one is built with add_to_xml. The function has no declared type, so the
    ''' "True" or error string it gets comes back as Object.
    ''' </summary>
    Function Write_XML_Element(ByVal XML_Filename As String,
                               ByVal XML_Path As String,
                               ByVal Element_Name As String)
        Dim checked As String
        Dim answer As String
        Dim sao As String
        Dim retval As String
        retval = ""
        sao = ""
        If Not File.Exists(XML_Filename) Then
            ' Create_New_XML starts a new document whose nested elements are the segments of
            ' XML_Path followed by Element_Name; Nothing as the value writes no text.
            retval = Create_New_XML(XML_Filename, XML_Path, Element_Name, Nothing, Nothing, Nothing)
        Else
            ' Unlike Write_XML_Value, the element name is part of the checked path, so "True" here
            ' means the element itself already exists; check_xml_entry never reads its third
            ' argument.
            checked = check_xml_entry(XML_Filename, XML_Path & "/" & Element_Name, Nothing)
            If checked.ToLower = "true" Then
                answer = Edit_XML_Entry(XML_Filename, XML_Path, Element_Name, sao)
                retval = answer
                ' "wrong" comes back when Edit_XML_Entry finds no node at the path or hits an
                ' error inside its Try; wrong_co then appends the element as a new child of
                ' XML_Path.
                If answer.ToLower = "wrong" Then
                    answer = wrong_co(XML_Filename, XML_Path, Element_Name, sao)
                    retval = answer
                End If
            Else
                answer = add_to_xml(XML_Filename, XML_Path, Element_Name, sao)
                retval = answer
            End If
        End If
        Return retval
    End Function
    ''' <summary>
    ''' Stores Value as the content of XML_Path/Value_Name by creating the file, appending the
    ''' element or editing it in place. check_xml_entry gets only the parent path here, so "True"
    ''' means the parent exists. A missing child then makes Edit_XML_Entry return "wrong", and
    ''' wrong_co appends it with Value as text. When the parent is absent, add_to_xml builds the
    ''' whole branch below the root. The result is "True" or an error text.
    ''' </summary>
    Public Function Write_XML_Value(ByVal XML_Filename As String,
                               ByVal XML_Path As String,
                               ByVal Value_Name As String,
                               ByVal Value As String) As String
        Dim checked, answer As String
        If Not File.Exists(XML_Filename) Then
            checked = Create_New_XML(XML_Filename, XML_Path, Value_Name, Value, Nothing, Nothing)
            Write_XML_Value = checked
        Else
            checked = check_xml_entry(XML_Filename, XML_Path, Value_Name)
            If checked.ToLower = "true" Then
                ' Edit_XML_Entry sets the content through InnerXml, so markup in Value becomes
                ' child elements, while the wrong_co fallback writes Value as plain text.
                answer = Edit_XML_Entry(XML_Filename, XML_Path, Value_Name, Value)
                Write_XML_Value = answer
                If answer.ToLower = "wrong" Then
                    checked = wrong_co(XML_Filename, XML_Path, Value_Name, Value)
                    Write_XML_Value = checked
                End If
            Else
                answer = add_to_xml(XML_Filename, XML_Path, Value_Name, Value)
                Write_XML_Value = answer
            End If
        End If
    End Function
    ''' <summary>
    ''' Sets Attribute_Name on the first Value_Name child of XML_Path that already carries it, or
    ''' adds it when none does. A missing file is created with the attribute on the innermost
    ''' element and no text.
    ''' </summary>
    Public Function Write_XML_Attribute(ByVal XML_FileName As String,
                                    ByVal XML_Path As String,
                                    ByVal Value_Name As String,
                                    ByVal Attribute_Name As String,
                                    ByVal Attribute_Value As String) As String

        Dim checked, answer As String
        answer = ""
        checked = ""
        If Not File.Exists(XML_FileName) Then
            answer = Create_New_XML(XML_FileName, XML_Path, Value_Name, Nothing, Attribute_Name, Attribute_Value)
        Else
            checked = Check_Att(XML_FileName, XML_Path, Value_Name, Attribute_Name, Attribute_Value)
            ' Check_Att returns "True" only when an element already has this attribute, whatever
            ' its value. Anything else, including an error message, goes to add_xml_att.
            If checked.ToLower = "true" Then
                checked = update_att(XML_FileName, XML_Path, Value_Name, Attribute_Name, Attribute_Value)
                answer = checked
            Else
                checked = add_xml_att(XML_FileName, XML_Path, Value_Name, Attribute_Name, Attribute_Value)
                answer = checked
            End If
        End If
        Return answer
    End Function
    ''' <summary>
    ''' Returns the inner markup of XML_Path/Value_Name decoded by cvtHtml2Txt, an empty string when
    ''' no node matches, or an exception message, all as plain strings. Existence is tested with
    ''' FileEx here, not File.Exists.
    ''' </summary>
    Public Function Read_XML_Value(ByVal XML_Filename As String, ByVal XML_Path As String, ByVal Value_Name As String) As String
        If Not FileEx(XML_Filename, False) Then
            Return "File Does Not Exist"
        Else
            Return Get_Val(XML_Filename, XML_Path, Value_Name)
        End If
    End Function
    ''' <summary>
    ''' Returns the attribute value, Nothing when no Value_Name under XML_Path carries it, or an
    ''' exception message from Get_ATT.
    ''' </summary>
    Public Function Read_XML_Attribute(ByVal XML_Filename As String,
                                   ByVal XML_Path As String,
                                   ByVal Value_Name As String,
                               ByVal Attribute_Name As String) As String
        If Not File.Exists(XML_Filename) Then
            Return "File Does Not Exist"
        Else
            Return Get_ATT(XML_Filename, XML_Path, Value_Name, Attribute_Name)
        End If
    End Function

    ''' <summary>
    ''' Same lookup as Read_XML_Value, but existence is tested with File.Exists.
    ''' </summary>
    Public Function Read_XML_Entry(ByVal XML_Filename As String, ByVal XML_Path As String, ByVal Value_Name As String) As String
        If Not File.Exists(XML_Filename) Then
            Return "File Does Not Exist"
        Else
            Return Get_Val(XML_Filename, XML_Path, Value_Name)
        End If
    End Function
    ''' <summary>
    ''' Deletes the first node matching XML_Path/Value_Name together with its subtree. When nothing
    ''' matches, the navigator is Nothing, and delete_Element catches the resulting exception and
    ''' returns its message.
    ''' </summary>
    Public Function rmv_XML_Entry(ByVal XML_Filename As String, ByVal XML_Path As String, ByVal Value_Name As String) As String
        If Not File.Exists(XML_Filename) Then
            Return "File Does Not Exist"
        Else
            Return delete_Element(XML_Filename, XML_Path, Value_Name)
        End If
    End Function

    ''' <summary>
    ''' Deletes the first node matching the full XML_Path with all its descendants and returns
    ''' "True" or an error message.
    ''' </summary>
    Public Function rmv_From_Element(ByVal XML_Filename As String, ByVal XML_Path As String) As String
        If Not File.Exists(XML_Filename) Then
            Return "File Does Not Exist"
        Else
            Return delete_tree(XML_Filename, XML_Path)
        End If
    End Function
    ''' <summary>
    ''' Appends a chain of nested empty elements, one per "/"-separated segment of
    ''' Extra_Tree_Elements, below the first node matching Create_at_xml_path. Unlike the writers,
    ''' it never creates the file.
    ''' </summary>
    Public Function Create_XML_Tree(ByVal xml_filename As String,
                                           ByVal Create_at_xml_path As String,
                                           ByVal Extra_Tree_Elements As String) As String
        If Not File.Exists(xml_filename) Then
            Return "File Does Not Exist"
        Else
            Return create_tree(xml_filename,
                               Create_at_xml_path,
                               Extra_Tree_Elements)
        End If
    End Function

    ''' <summary>
    ''' Streams the file with XmlTextReader and collects the text of each element whose tracked path
    ''' equals xmlpath. With retSize above zero the array has retSize + 1 slots, and reading stops
    ''' once the write index reaches the last slot; otherwise it starts with one slot and grows one
    ''' past each write. "index" attributes on elements named in the path set the slot positions,
    ''' and xml_CheckAttrib lets skipped indexes be filled from xml_Substitute lookups. Any failure
    ''' returns a one-slot array holding the exception message.
    ''' </summary>
    Public Function XMLReaderFaster(ByVal FiNa As String, ByVal xmlpath As String,
                                    ByVal retSize As Integer, ByVal MsgBoxO As Form,
                            Optional ByVal inclNodeName As Boolean = False,
                            Optional ByVal xml_CheckAttrib As String = "",
                            Optional ByVal xml_Substitute As String = "",
                            Optional GetDownloadableFile As Boolean = False,
                             Optional ByRef pBar As ProgressBar = Nothing,
                             Optional ByVal CheckForIsSigned As Boolean = True) As String()
        Dim retAr() As String
        Dim i, ii, maxAtrInt, dC, maxDo As Integer
        Dim curTag, curAttrInt, lstInserted As String
        Dim AttrInt As Integer
        Dim isLizensed As Boolean
        Dim dlFile As Object
        Dim s_ As Long = Now.Ticks
        i = 0
        ii = 0
        If retSize > 0 Then
            ReDim retAr(retSize)
        Else
            ReDim retAr(0)
        End If
        curTag = ""
        Dim rda As New XmlTextReader(FiNa)
        ' With XmlResolver set to Nothing, the reader does not resolve external entities or DTDs
        ' that the file references.
        rda.XmlResolver = Nothing
        xmlpath = AddSlash(xmlpath, True, "/", False)
        ' maxAtrInt, the count of "/" in the normalized path, is the depth limit: shallower
        ' elements extend curTag, and deeper ones are only reported by name.
        maxAtrInt = CountCharInStr(xmlpath, "/", CompareMethod.Binary)
        lstInserted = ""
        curAttrInt = ""
        AttrInt = 0
        dC = 0
        maxDo = 0
        ii = 0
        Dim curPbarPrzProi As Double = 0
        isLizensed = False
        If Not pBar Is Nothing Then
            ' Progress step per Read uses the file's line count in place of the node count.
            ' Example: 200 lines on a 0 to 100 bar at value 0 give ((200 + 0) / 100) / 200 * 100 =
            ' 1 point per node.
            maxDo = CountCharInStr(GetTextFile(FiNa, 8, True, vbCrLf), vbLf, CompareMethod.Binary)
            curPbarPrzProi = ((maxDo + pBar.Value) / (pBar.Maximum - pBar.Minimum)) / maxDo * 100
        End If
        Try
            If GetDownloadableFile Then
                If pBar IsNot Nothing AndAlso pBar.Visible Then
                    ' Five points are added up front when the download fallback is allowed.
                    pBarAdd(5, pBar)
                End If
            End If
            ' As in the other three readers, the signature is checked whenever CheckForIsSigned is
            ' True, for a local file too.
            If CheckForIsSigned AndAlso Not clsCrypto.IsXMLSigned(FiNa) Then
                Throw New Exception("No / Wrong signature")
            End If
            Do While rda.Read
                If pBar IsNot Nothing AndAlso pBar.Visible Then
                    pBarAdd(curPbarPrzProi, pBar)
                End If
                Select Case rda.NodeType
                    Case XmlNodeType.Element
                        ' An element named in xmlpath that has attributes moves the write index to
                        ' its "index" attribute and grows the array when that index is past the
                        ' end, so slots follow the file's indexes rather than reading order.
                        If InStr(xmlpath, "/" & rda.Name) > 0 AndAlso rda.AttributeCount > 0 Then
                            ' The attribute text is converted to Integer implicitly, so a
                            ' non-numeric index raises an exception that ends in the error array.
                            dC = rda.GetAttribute("index")
                            If i <> dC Then
                                i = dC
                                If UBound(retAr) < i Then
                                    ReDim Preserve retAr(dC)
                                End If
                            End If
                        End If
                        If rda.Name.Length > 0 Then
                            If rda.Depth < maxAtrInt Then
                                ' curTag gains "/" & name unless it already ends with that
                                ' segment.
                                If curTag.Length > 1 + rda.Name.Length Then
                                    If Right_(curTag, 1 + rda.Name.Length) <> "/" & rda.Name Then
                                        curTag = curTag & "/" & rda.Name
                                    End If
                                Else
                                    curTag = curTag & "/" & rda.Name
                                End If
                            Else
                                ' At or below the depth limit, elements met while curTag equals
                                ' xmlpath are recorded by name at the current slot.
                                If xmlpath = curTag Then
                                    retAr(i) = rda.Name
                                    If retSize < 1 Then
                                        ReDim Preserve retAr(i + 1)
                                    End If
                                End If
                            End If
                            lstInserted = rda.Name
                        End If
                        ' With xml_CheckAttrib set, curAttrInt takes that attribute's value from
                        ' the latest element that has attributes; the Text case compares it with
                        ' the write index to detect gaps.
                        If xml_CheckAttrib.Length > 0 Then
                            AttrInt = rda.AttributeCount
                            If AttrInt > 0 Then
                                curAttrInt = rda.GetAttribute(xml_CheckAttrib)
                            End If
                        End If
                    Case XmlNodeType.Text
                        ' Text counts only while curTag equals xmlpath exactly.
                        If curTag = xmlpath Then
                            If inclNodeName Then
                                ' With inclNodeName the slot holds "lastElementName|text" and no
                                ' gap filling is done.
                                retAr(i) = lstInserted & "|" & rda.Value
                                If retSize < 1 Then
                                    ReDim Preserve retAr(i + 1)
                                End If
                            Else
                                If Val(curAttrInt) <> i Then '' missing node in between
                                    ' Example: i = 2 and an attribute value of "5" give dC = 3, so
                                    ' slots 2, 3 and 4 get substitute text or "", i ends at 5, the
                                    ' text goes to slot 5 and i becomes 6. With xml_CheckAttrib
                                    ' empty, curAttrInt only ever holds the previous i (Val of ""
                                    ' is 0 at the start), so no gap is ever detected.
                                    dC = Val(curAttrInt) - i
                                    For ii = 1 To dC
                                        If xml_Substitute.Length > 0 Then
                                            ' The substitute for missing index i is the
                                            ' xml_Substitute element inside the node whose
                                            ' xml_CheckAttrib equals i, under the path GetPath
                                            ' returns for xmlpath.
                                            retAr(i) = Read_XML_Value(FiNa, GetPath(xmlpath, False, "/") & "[@" & xml_CheckAttrib & "=" & i & "]", xml_Substitute)
                                        Else
                                            retAr(i) = ""
                                        End If
                                        If retSize < 1 Then
                                            ReDim Preserve retAr(i + 1)
                                        End If
                                        i += 1
                                        ' In fixed-size mode, gap filling stops at the last slot.
                                        If retSize > 0 And i = UBound(retAr) Then Exit For
                                    Next
                                End If
                                ' Empty text leaves the slot untouched but still advances i.
                                If rda.Value.Length > 0 Then
                                    retAr(i) = rda.Value
                                    If retSize < 1 Then
                                        ReDim Preserve retAr(i + 1)
                                    End If
                                End If
                            End If
                            i += 1
                            ' curAttrInt is reset to the next expected index, so the following
                            ' text counts as a gap only when a later attribute says so.
                            curAttrInt = i
                        End If
                    Case XmlNodeType.Attribute
                        If rda.GetAttribute(0).ToString = "index" Then
                        End If
                    Case XmlNodeType.EndElement
                        ' Replace removes every occurrence of "/" & name from curTag, so a path
                        ' that repeats a name loses all those segments when the inner element
                        ' closes.
                        curTag = Replace(curTag, "/" & rda.Name, "")
                End Select
                ' Fixed-size mode ends the read as soon as the index reaches the upper bound.
                If retSize > 0 And i >= UBound(retAr) Then Exit Do
            Loop
            rda.Close()
            ' Slots never written become strings through cvtNothingStr; the loop stops one short
            ' of the upper bound, so the final slot keeps its value.
            For ii = 0 To UBound(retAr) - 1
                retAr(ii) = cvtNothingStr(retAr(ii))
            Next
            ' A second pass fills every slot that is still empty, which includes Nothing because
            ' VB compares Nothing equal to "", from trans/st[@index=n] using the xml_Substitute
            ' element, whatever xmlpath is.
            If xml_Substitute.Length > 0 Then
                For ii = 0 To UBound(retAr)
                    If retAr(ii) = "" Then
                        retAr(ii) = Read_XML_Entry(FiNa, "trans/st[@index=" & ii & "]", xml_Substitute)
                    End If
                Next
            End If
        Catch ex As Exception
            ' On error the result is a single slot with the message; a signature failure shows up
            ' here as "No / Wrong signature".
            ReDim retAr(0)
            retAr(0) = ex.Message
            rda.Close()
            rda = Nothing
            ' The message box appears only when logmode is above 500.
            If logmode > 500 Then MsgBox_(mellanoFontMSG, "Error in XML - File: " & vbLf & FiNa & vbLf & retAr(0), MsgBoxO, Windows.Forms.MessageBoxButtons.OK, St(39), MessageBoxIcon.Error, 0)
            If GetDownloadableFile Then
                ' The replacement is fetched from orgFileURL plus the file's name with a 30-second
                ' timeout, and it is moved over FiNa only if the returned string contains that
                ' file name.
                dlFile = clsNetwork.GetHttpFile(orgFileURL & GetFileName(FiNa, True, "\", True, 0), False, "", 30000, "")
                If InStr(CStr(dlFile), GetFileName(FiNa, True, "\", True, 0), CompareMethod.Text) > 0 Then
                    If MoveFile(CStr(dlFile), FiNa, True, False, 1) Then
                        ' Retrying after a fresh download calls XMLReaderFast with
                        ' GetDownloadableFile False, so a second failure returns the error array
                        ' instead of downloading again. It also passes CheckForIsSigned True, so
                        ' the replacement file must carry a valid signature. XMLReaderFast and
                        ' XMLReaderEasier use the same fallback.
                        retAr = XMLReaderFast(FiNa, xmlpath, retSize, MsgBoxO, inclNodeName, xml_CheckAttrib, xml_Substitute, False, Nothing, True)
                    End If
                End If
            End If
        End Try
        Return retAr
    End Function

    Public Function XMLReaderFast(ByVal FiNa As String,
                                           ByVal xmlpath As String,
                                           ByVal retSize As Integer,
                                           ByVal MsgBoxO As Form,
                             Optional ByVal inclNodeName As Boolean = False,
                             Optional ByVal xml_CheckAttrib As String = "",
                             Optional ByVal xml_Substitute As String = "",
                             Optional GetDownloadableFile As Boolean = False,
                              Optional ByRef pBar As ProgressBar = Nothing,
                              Optional ByVal CheckForIsSigned As Boolean = True) As String()
        Dim i As Integer
        Dim retAr() As String
        Dim dlFile As Object
        Dim s_ As Long = Now.Ticks
        i = 0
        Try
            ' The signature is checked before anything else, and a failure is handled like any
            ' other exception, download fallback included.
            If CheckForIsSigned AndAlso Not clsCrypto.IsXMLSigned(FiNa) Then
                Throw New Exception("No / Wrong signature")
            End If
            If retSize > 0 Then
                ReDim retAr(retSize)
            Else
                ReDim retAr(0)
            End If
            Dim xmlDoc As XmlDocument = New XmlDocument()
            xmlDoc.XmlResolver = Nothing
            xmlDoc.Load(FiNa)
            s_ = Now.Ticks
            Dim nodeLast As String
            Dim nodeName As String
            nodeLast = Span(xmlpath, "/", CompareMethod.Binary, 0, False, False, 1)
            Dim xmlNode As XmlNode
            nodeName = ""
            xmlNode = Nothing
            For i = 0 To UBound(retAr)
                nodeName = Replace(xmlpath, "/st/" & nodeLast, "/st[@index=" & i & "]/")
                xmlNode = xmlDoc.SelectSingleNode(nodeName & nodeLast)
                If Not xmlNode Is Nothing Then
                    retAr(i) = xmlNode.InnerXml
                Else
                    retAr(i) = ""
                End If
                ' The slot is then replaced by Read_XML_Value's result, which loads the file again
                ' for every slot, queries nodeName & "/" & nodeLast and decodes through
                ' cvtHtml2Txt. The InnerXml read just above does not survive into the result.
                retAr(i) = Read_XML_Value(FiNa, nodeName, nodeLast)
                retAr(i) = cvtNothingStr(retAr(i))
                If retAr(i).Length = 0 Then
                End If
            Next
            xmlDoc = Nothing
            Return retAr
        Catch ex As Exception
            ReDim retAr(0)
            retAr(0) = ex.Message
            If logmode > 500 Then MsgBox_(mellanoFontMSG, "Error in XML - File: " & vbLf & FiNa & vbLf & retAr(0), MsgBoxO, Windows.Forms.MessageBoxButtons.OK, St(39), MessageBoxIcon.Error, 0)
            If GetDownloadableFile Then
                dlFile = clsNetwork.GetHttpFile(orgFileURL & GetFileName(FiNa, True, "\", True, 0), False, "", 30000, "")
                If InStr(CStr(dlFile), GetFileName(FiNa, True, "\", True, 0), CompareMethod.Text) > 0 Then
                    If MoveFile(CStr(dlFile), FiNa, True, False, 1) Then
                        retAr = XMLReaderFast(FiNa, xmlpath, retSize, MsgBoxO, inclNodeName, xml_CheckAttrib, xml_Substitute, False, Nothing, True)
                    End If
                End If
            End If
            Return retAr
        End Try
    End Function
    ''' <summary>
    ''' Builds the same slot paths as XMLReaderFast but never loads a document itself. Each slot
    ''' comes straight from Read_XML_Value, so a missing node gives "", and a load or query error
    ''' leaves its text in that slot instead of failing the whole call.
    ''' </summary>
    Public Function XMLReaderEasier(ByVal FiNa As String,
                                           ByVal xmlpath As String,
                                           ByVal retSize As Integer,
                                           ByVal MsgBoxO As Form,
                            Optional ByVal inclNodeName As Boolean = False,
                            Optional ByVal xml_CheckAttrib As String = "",
                            Optional ByVal xml_Substitute As String = "",
                            Optional GetDownloadableFile As Boolean = False,
                             Optional ByRef pBar As ProgressBar = Nothing,
                             Optional ByVal CheckForIsSigned As Boolean = True) As String()
        Dim i As Integer
        Dim retAr() As String
        Dim dlFile As Object
        Dim s_ As Long = Now.Ticks
        i = 0
        Try
            If CheckForIsSigned AndAlso Not clsCrypto.IsXMLSigned(FiNa) Then
                Throw New Exception("No / Wrong signature")
            End If
            If retSize > 0 Then
                ReDim retAr(retSize)
            Else
                ReDim retAr(0)
            End If
            Dim nodeLast As String
            nodeLast = Span(xmlpath, "/", CompareMethod.Binary, 0, False, False, 1)
            Dim nodeName As String
            nodeName = ""
            For i = 0 To UBound(retAr)
                nodeName = Replace(xmlpath, "/st/" & nodeLast, "/st[@index=" & i & "]/")
                retAr(i) = Read_XML_Value(FiNa, nodeName, nodeLast)
            Next
            Return retAr
        Catch ex As Exception
            ReDim retAr(0)
            retAr(0) = ex.Message
            If logmode > 500 Then MsgBox_(mellanoFontMSG, "Error in XML - File: " & vbLf & FiNa & vbLf & retAr(0), MsgBoxO, Windows.Forms.MessageBoxButtons.OK, St(39), MessageBoxIcon.Error, 0)
            If GetDownloadableFile Then
                dlFile = clsNetwork.GetHttpFile(orgFileURL & GetFileName(FiNa, True, "\", True, 0), False, "", 30000, "")
                If InStr(CStr(dlFile), GetFileName(FiNa, True, "\", True, 0), CompareMethod.Text) > 0 Then
                    If MoveFile(CStr(dlFile), FiNa, True, False, 1) Then
                        retAr = XMLReaderFast(FiNa, xmlpath, retSize, MsgBoxO, inclNodeName, xml_CheckAttrib, xml_Substitute, False, Nothing, True)
                    End If
                End If
            End If
            Return retAr
        End Try
    End Function
    ''' <summary>
    ''' Reads the file as text and turns the children of the element at xmlpath into "name" &amp;
    ''' dataDelim &amp; "value" strings in document order. With retSize above zero it starts with
    ''' retSize slots, one fewer than the other readers. It grows to the child count when needed and
    ''' fills unused slots with "". Because the tag name is everything between "&lt;" and "&gt;", it
    ''' expects plain &lt;name&gt;value&lt;/name&gt; children without attributes or nesting.
    ''' </summary>
    Public Function XMLReadValuesSerial(ByVal FiNa As String,
                                           ByVal xmlpath As String,
                                           ByVal retSize As Integer,
                                           ByVal MsgBoxO As Form,
                            Optional ByVal inclNodeName As Boolean = False,
                            Optional ByVal xml_CheckAttrib As String = "",
                            Optional ByVal xml_Substitute As String = "",
                            Optional GetDownloadableFile As Boolean = False,
                             Optional ByRef pBar As ProgressBar = Nothing,
                             Optional ByVal CheckForIsSigned As Boolean = True) As String()
        Dim i, iC As Integer
        Dim retAr() As String
        Dim dlFile As Object
        Dim s_ As Long = Now.Ticks
        i = 0
        Try
            If CheckForIsSigned AndAlso Not clsCrypto.IsXMLSigned(FiNa) Then
                Throw New Exception("No / Wrong signature")
            End If
            If retSize > 0 Then
                ReDim retAr(retSize - 1)
            Else
                ReDim retAr(0)
            End If
            Dim pathAr() As String
            pathAr = Split(xmlpath, "/")
            Dim nodeLast As String
            nodeLast = pathAr(UBound(pathAr))
            Dim nodeName As String
            Dim xmlPathCurr As String
            Dim xmlVal As String
            ' Line breaks and tabs are removed, and runs of one to eight spaces between tags are
            ' collapsed longest first, so the tag slicing below sees adjacent elements; runs of
            ' nine or more spaces stay as they are.
            xmlVal = GetTextFile(FiNa, 8, True, vbCrLf)
            xmlVal = Replace(xmlVal, vbCr, "")
            xmlVal = Replace(xmlVal, vbLf, "")
            xmlVal = Replace(xmlVal, vbTab, "")
            xmlVal = Replace(xmlVal, ">        <", "><")
            xmlVal = Replace(xmlVal, ">       <", "><")
            xmlVal = Replace(xmlVal, ">      <", "><")
            xmlVal = Replace(xmlVal, ">     <", "><")
            xmlVal = Replace(xmlVal, ">    <", "><")
            xmlVal = Replace(xmlVal, ">   <", "><")
            xmlVal = Replace(xmlVal, ">  <", "><")
            xmlVal = Replace(xmlVal, "> <", "><")
            nodeName = ""
            xmlPathCurr = ""
            ' Example: path "root/list" gives the opening sequence "<root><list>" and the closing
            ' marker "</list>"; empty segments from leading or doubled slashes are skipped.
            For i = 0 To UBound(pathAr)
                If pathAr(i).Length > 0 Then
                    xmlPathCurr &= "<" & pathAr(i) & ">"
                End If
            Next
            ' xmlVal is cut to what GetPartStr finds between that opening sequence and
            ' "</nodeLast>", which holds the children when those start tags stand back to back in
            ' the file.
            xmlVal = GetPartStr(xmlVal, xmlPathCurr, "</" & nodeLast & ">", True, False, False, False, 1, False, False, False)
            ' Each child adds one "</", so iC is the child count; "<a>1</a><b>2</b>" gives 2.
            iC = CountCharInStr(xmlVal, "</", CompareMethod.Binary)
            ' More children than slots enlarges the array to exactly iC slots.
            If iC - 1 > UBound(retAr) Then ReDim retAr(iC - 1)
            Dim curTag, curValu As String
            curTag = "" : curValu = ""
            ' Each pass reads the first tag, stores tag and value, then removes that whole element
            ' once, so the next pass starts at the following child. For the example above the
            ' slots become "a" & dataDelim & "1" and "b" & dataDelim & "2".
            For i = 1 To iC
                curTag = GetPartStr(xmlVal, "<", ">", True, False, False, False, 1, False, False, False)
                curValu = GetPartStr(xmlVal, "<" & curTag & ">", "</" & curTag & ">", True, False, False, False, 1, False, False, False)
                retAr(i - 1) = curTag & dataDelim & curValu
                xmlVal = Replace(xmlVal, "<" & curTag & ">" & curValu & "</" & curTag & ">", "", , 1)
            Next
            For i = iC To UBound(retAr)
                If retAr(i) Is Nothing Then retAr(i) = ""
            Next
            Return retAr
        Catch ex As Exception
            ReDim retAr(0)
            retAr(0) = ex.Message
            If logmode > 500 Then MsgBox_(mellanoFontMSG, "Error in XML - File: " & vbLf & FiNa & vbLf & retAr(0), MsgBoxO, Windows.Forms.MessageBoxButtons.OK, St(39), MessageBoxIcon.Error, 0)
            If GetDownloadableFile Then
                dlFile = clsNetwork.GetHttpFile(orgFileURL & GetFileName(FiNa, True, "\", True, 0), False, "", 30000, "")
                If InStr(CStr(dlFile), GetFileName(FiNa, True, "\", True, 0), CompareMethod.Text) > 0 Then
                    If MoveFile(CStr(dlFile), FiNa, True, False, 1) Then
                        ' Unlike the other readers, this one retries with itself after a download,
                        ' again with the fallback switched off.
                        retAr = XMLReadValuesSerial(FiNa, xmlpath, retSize, MsgBoxO, inclNodeName, xml_CheckAttrib, xml_Substitute, False, Nothing, True)
                    End If
                End If
            End If
            Return retAr
        End Try
    End Function

    ''' <summary>
    ''' Returns "True" when the first node matching xml_path exists and, if the path carries a
    ''' bracketed predicate, that node's outer XML also contains the predicate rewritten as
    ''' name="value". Otherwise it returns "False", or an exception message on error; value_name is
    ''' never read.
    ''' </summary>
    Private Function check_xml_entry(ByVal xml_filename As String, ByVal xml_path As String, ByVal value_name As String) As String
        Dim node As Xml.XmlNode
        Dim xmlDoc As Xml.XmlDocument
        Dim n_path As String
        n_path = xml_path
        n_path = AddSlash(n_path, True, "/", False)
        Try
            Dim attr_val As String = GetPartStr(xml_path, "[", "]", True, True, True, True, 1, False, False, False)
            xml_path = Replace(xml_path, attr_val, "", , -1, CompareMethod.Text)
            xml_path = AddSlash(xml_path, True, "/", False)
            xmlDoc = New Xml.XmlDocument()
            xmlDoc.Load(xml_filename)
            node = xmlDoc.SelectSingleNode(n_path)
            If node Is Nothing = False Then
                check_xml_entry = "True"
                If attr_val.Length > 0 Then
                    attr_val = Replace(attr_val, "]", "")
                    attr_val = Replace(attr_val, "[@", "")
                    ' Example: "[@index=3]" loses its brackets and "@" and becomes index="3",
                    ' which is then searched as text in node.OuterXml, where XmlDocument writes
                    ' attribute values in double quotes.
                    attr_val = SpanS(attr_val, "=", CompareMethod.Binary, 1, False) & "=" & Chr(34) & Mid_(attr_val, InStr(attr_val, "=") + 1, 0) & Chr(34)
                    If InStr(node.OuterXml, attr_val) > 0 Then
                        check_xml_entry = "True"
                    Else
                        check_xml_entry = "False"
                    End If
                End If
            Else
                check_xml_entry = "False"
            End If
        Catch exc As Exception
            check_xml_entry = exc.Message
        End Try
    End Function
    Private Function Check_Att(ByVal xml_filename As String,
                  ByVal xpath As String,
                  ByVal value_name As String,
                  ByVal att_name As String,
                  ByVal att_value As String) As String
        Dim node As XmlNode
        Dim xmlDoc As XmlDocument
        Check_Att = "False"
        Try
            xmlDoc = New XmlDocument()
            xmlDoc.Load(xml_filename)
            ' Any value_name element carrying att_name counts, whatever its current value, so an
            ' existing attribute is updated in place.
            node = xmlDoc.SelectSingleNode(xpath & "/" & value_name & "[@" & att_name & "]")
            If node Is Nothing = False Then
                If node.Attributes(att_name) IsNot Nothing Then
                    Check_Att = "True"
                Else
                    Return Check_Att
                End If
            Else
                Check_Att = "False"
            End If
        Catch exc As Exception
            Check_Att = exc.Message
        End Try
    End Function

    ''' <summary>
    ''' Builds markup for value_name wrapped in the elements of xml_path minus its first segment,
    ''' ready to append under the document element. Example: "/root/a/b", "v", "x" give trimmed
    ''' "root/a/b" and pat "a/b". The first pass wraps "&lt;b&gt;&lt;v&gt;x&lt;/v&gt;&lt;/b&gt;",
    ''' and the second sees "a" with no slash and returns
    ''' "&lt;a&gt;&lt;b&gt;&lt;v&gt;x&lt;/v&gt;&lt;/b&gt;&lt;/a&gt;". A one-segment path returns the
    ''' bare element. value and att_value are concatenated unescaped.
    ''' </summary>
    Private Function Out_xml_from_xml_path(ByVal xml_path As String,
                                       ByVal value_name As String,
                                       ByVal value As String,
                                       ByVal att_name As String,
                                       ByVal att_value As String) As String
        '################################################################################
        'Function to create ' or , seperated xml variables (by value_name)             #
        '################################################################################
        Dim xml_add As String = ""
        Dim trimmed As String
        Dim pat As String
        Dim short_path As String
        Dim insert As String
        Dim slash_pos As Integer
        If String.IsNullOrEmpty(att_name) = False Then
            insert = "<" & value_name & " " & att_name & "=""" & att_value & """>" & value & "</" & value_name & ">"
        Else
            insert = "<" & value_name & ">" & value & "</" & value_name & ">"
        End If
        trimmed = xml_path.Trim("/")

        slash_pos = trimmed.IndexOf("/")
        If slash_pos >= 1 Then
            short_path = trimmed.Remove(0, slash_pos + 1)
            pat = short_path
        Else
            xml_add = insert
            Return xml_add
        End If
        Do While True
            slash_pos = pat.LastIndexOf("/")
            ' The path is consumed from its last segment inward, and each wrap becomes the next
            ' insert.
            If slash_pos >= 1 Then
                short_path = pat.Remove(0, slash_pos + 1)
                xml_path = pat.Remove(0, slash_pos)
                xml_add = "<" & short_path & ">" & insert & "</" & short_path & ">"
                insert = xml_add
                trimmed = pat.Remove(slash_pos)
                pat = trimmed
            Else
                xml_add = "<" & pat & ">" & insert & "</" & pat & ">"
                insert = xml_add
                Return xml_add
            End If
        Loop
    End Function
    ''' <summary>
    ''' Creates or overwrites the file as an indented UTF-8 document. It writes a declaration, two
    ''' header comments (one with day/month/year), one nested start element per segment of xml_path
    ''' plus value_name, an optional attribute on the innermost element and value as escaped text.
    ''' Example: "/root/a" and "v" give
    ''' &lt;root&gt;&lt;a&gt;&lt;v&gt;value&lt;/v&gt;&lt;/a&gt;&lt;/root&gt;. WriteFullEndElement
    ''' closes the innermost element and WriteEndDocument closes the rest. It returns True, which
    ''' the String result turns into "True", or the exception message.
    ''' </summary>
    Private Function Create_New_XML(ByVal xml_filename As String,
                                    ByVal xml_path As String,
                                    ByVal value_name As String,
                                    ByVal value As String,
                                    ByVal att_name As String,
                                    ByVal att_value As String) As String
        Dim settings As Xml.XmlWriterSettings
        Dim w_xml As Xml.XmlWriter = Nothing
        Dim n_path As String
        Dim write_path As String
        Try

            settings = New Xml.XmlWriterSettings()
            settings.Indent = True
            settings.Encoding = System.Text.Encoding.UTF8
            w_xml = XmlWriter.Create(xml_filename, settings)
            value = cvtNothingStr(value)
            With w_xml
                .WriteStartDocument()
                .WriteComment("XML Document Constructed on " & CStr(Date.Now.Day) & "/" & CStr(Date.Now.Month) & "/" & CStr(Date.Now.Year))
                .WriteComment("mellano")
                n_path = xml_path.Trim("/")
                write_path = n_path & "/" & value_name
                For Each element As String In write_path.Split("/")
                    .WriteStartElement(element)
                Next
                If String.IsNullOrEmpty(att_name) = False Then .WriteAttributeString(att_name, att_value)
                .WriteString(value)
                .WriteFullEndElement()
                .WriteEndDocument()
                .Close()
                Create_New_XML = True
            End With
        Catch exc As Exception
            ' Closing the writer on failure releases the file handle; a partly written file can
            ' remain.
            If w_xml IsNot Nothing Then w_xml.Close()
            Create_New_XML = exc.Message
        End Try
    End Function
    Private Function add_to_xml(ByVal xml_filename As String, ByVal xml_path As String, ByVal value_name As String, ByVal value As String) As String
        Dim att_name_ As String = ""
        Dim att_value As String = ""
        Try
            Dim xml_type As String = Environment.NewLine

            Dim att_path As String = ""
            If InStr(xml_path, "[") > 0 Then
                att_path = xml_path.Substring(0, xml_path.IndexOf("[")).Trim("/"c)
                If att_path.IndexOf("/") >= 0 Then att_path = att_path.Substring(att_path.IndexOf("/") + 1) Else att_path = ""
                att_name_ = GetPartStr(xml_path, "[@", "]", True, False, False, True, 1, False, False, False)
                xml_path = Replace(xml_path, "[@" & att_name_ & "]", "", , -1, CompareMethod.Text)
                att_value = Mid_(att_name_, InStr(att_name_, "=") + 1, 0)
                att_name_ = SpanS(att_name_, "=", CompareMethod.Binary, 1, False)
            End If



            Dim xml_add As String = Out_xml_from_xml_path(xml_path, value_name, value, Nothing, Nothing)
            With New XmlDocument
                Dim xml_doc As XmlDocumentFragment
                Dim ElementNode As XmlElement

                .Load(xml_filename)
                xml_doc = .CreateDocumentFragment
                xml_doc.InnerXml = xml_add
                Dim sn As XmlNode = .DocumentElement
                ElementNode = .CreateElement(value_name)
                If Not att_name_.Length = 0 Then
                    Dim attElem As XmlElement = Nothing
                    ' The attribute path is resolved inside the fragment before it is appended, so
                    ' only the newly built elements can receive it; an empty att_path, as from a
                    ' predicate on the root, sets nothing.
                    If att_path.Length > 0 Then attElem = TryCast(xml_doc.SelectSingleNode(att_path), XmlElement)
                    If attElem IsNot Nothing Then attElem.SetAttribute(att_name_, att_value)

                End If
                sn.AppendChild(xml_doc)
                .Save(xml_filename)
                add_to_xml = "True"
            End With
        Catch exc As Exception
            add_to_xml = exc.Message
        End Try
    End Function
    ''' <summary>
    ''' The file is loaded before the Try, so a missing or malformed file throws to the caller
    ''' instead of returning "wrong". The first node at xml_path/Value_Name gets Value as its
    ''' content and the document is saved; with no match it returns "wrong" without saving.
    ''' </summary>
    Private Function Edit_XML_Entry(ByVal xml_filename As String, ByVal xml_path As String, ByVal Value_Name As String, ByVal Value As String) As String
        Dim find As XmlNode
        Dim xmlDoc As New XmlDocument
        xmlDoc.Load(xml_filename)

        find = xmlDoc.SelectSingleNode(xml_path & "/" & Value_Name)
        Try
            If find Is Nothing = False Then
                ' InnerXml parses Value as markup. Text that does not parse, such as a bare < or
                ' &, is stored as escaped text instead.
                Try
                    find.InnerXml = Value
                Catch exX As XmlException
                    find.InnerText = Value
                End Try
                Edit_XML_Entry = "True"
                xmlDoc.Save(xml_filename)
            Else
                Edit_XML_Entry = "wrong"
            End If
        Catch ex As Exception
            ' Errors after loading, such as a failed save, are logged and reported as "wrong",
            ' which sends Write_XML_Value and Write_XML_Element on to wrong_co.
            WriteLog("modXML.Edit_XML_Entry: " & Err.Description, logmode, 0, 0, True)
            Edit_XML_Entry = "wrong"
        End Try
    End Function

    ''' <summary>
    ''' When no value_name under the first xml_path match has att_name equal to att_value, appends a
    ''' new empty value_name element with that attribute. Otherwise it sets the attribute on the
    ''' first value_name child. att_value enters the XPath predicate without quotes, so it is
    ''' compared as whatever XPath expression that text forms.
    ''' </summary>
    Private Function add_xml_att(ByVal xml_filename As String,
                                 ByVal xml_path As String,
                                 ByVal value_name As String,
                                 ByVal att_name As String,
                                 ByVal att_value As String) As String
        Dim xn As XmlElement
        Dim node As XmlNode
        Dim xmlDoc As XmlDocument
        Dim n_path As String
        Try
            xmlDoc = New XmlDocument()
            n_path = xml_path
            n_path = AddSlash(n_path, True, "/", False)
            xmlDoc.Load(xml_filename)
            node = xmlDoc.SelectSingleNode(n_path & "/" & value_name & "[@" & att_name & "=" & att_value & "]")
            xn = xmlDoc.CreateElement(value_name)

            If node Is Nothing = True Then
                ' If xml_path itself matches nothing, node is Nothing, AppendChild throws, and the
                ' message is returned.
                node = xmlDoc.SelectSingleNode(n_path)
                xn = xmlDoc.CreateElement(value_name)
                xn.SetAttribute(att_name, att_value)
                node.AppendChild(xn)
            Else
                xn = xmlDoc.SelectSingleNode(n_path & "/" & value_name)
                xn.SetAttribute(att_name, att_value)
            End If
            xmlDoc.Save(xml_filename)
            add_xml_att = "True"
        Catch exc As Exception
            add_xml_att = exc.Message
        End Try
    End Function


    Private Function add_xml_att_(ByVal xml_filename As String,
                                 ByVal xml_path As String,
                                 ByVal value_name As String,
                                 ByVal att_name As String,
                                 ByVal att_value As String) As String
        Dim xmlDoc As XmlDocument
        Dim node As System.Xml.XPath.XPathNavigator
        Try
            xmlDoc = New XmlDocument()
            xml_path = AddSlash(xml_path, False, "/", False)
            xmlDoc.Load(xml_filename)
            node = xmlDoc.CreateNavigator
            node.CreateAttribute(Nothing, att_name, Nothing, att_value)
            xmlDoc.Save(xml_filename)
            add_xml_att_ = "True"
        Catch exc As Exception
            add_xml_att_ = exc.Message
        End Try
    End Function
    ''' <summary>
    ''' Sets att_name on the first value_name child of xml_path that has it. There is no Try, so
    ''' load and save errors reach the caller. With no match, a message box appears, the unchanged
    ''' document is still saved, and "" is returned, which Write_XML_Attribute passes on.
    ''' </summary>
    Private Function update_att(ByVal xml_filename As String,
                                     ByVal xml_path As String,
                                     ByVal value_name As String,
                                     ByVal att_name As String,
                                     ByVal att_value As String) As String
        Dim node As XmlNode
        Dim answer As String = ""
        Dim xmlDoc As XmlDocument
        xmlDoc = New XmlDocument()
        xmlDoc.Load(xml_filename)
        node = xmlDoc.SelectSingleNode(xml_path & "/" & value_name & "[@" & att_name & "]")
        If node Is Nothing = False Then
            node.Attributes.GetNamedItem(att_name).Value = att_value
            answer = "True"
        Else
            MsgBox("Opps")
        End If
        xmlDoc.Save(xml_filename)
        Return answer
    End Function
    ''' <summary>
    ''' Reads att_name from the first value_name under xml_path that carries it, or returns Nothing
    ''' when none does. The document is saved back even though nothing changed, so a read needs
    ''' write access, and a failed save returns the exception message instead of the value.
    ''' </summary>
    Private Function Get_ATT(ByVal xml_Filename As String,
                                    ByVal xml_path As String,
                                    ByVal value_name As String,
                                    ByVal att_name As String) As String
        Dim node As XmlNode
        Dim xmlDoc As Xml.XmlDocument
        Dim attrb As String
        Try
            xmlDoc = New Xml.XmlDocument()
            xmlDoc.Load(xml_Filename)
            node = xmlDoc.SelectSingleNode(xml_path & "/" & value_name & "[@" & att_name & "]")
            If node Is Nothing = False Then
                attrb = node.Attributes.GetNamedItem(att_name).Value
                Get_ATT = attrb
            Else
                Get_ATT = Nothing
            End If
            xmlDoc.Save(xml_Filename)
        Catch exc As Exception
            Get_ATT = exc.Message
        End Try
    End Function
    ''' <summary>
    ''' InnerXml includes child markup as well as text, for example "&lt;b&gt;x&lt;/b&gt;" for an
    ''' element with one child. cvtHtml2Txt then runs on every outcome, error messages included.
    ''' </summary>
    Private Function Get_Val(ByVal xml_filame As String,
                                   ByVal xml_path As String,
                                   ByVal value_name As String) As String
        Dim node As XmlNode
        Dim xmlDoc As Xml.XmlDocument
        Dim xml_value As String

        Try
            xmlDoc = New Xml.XmlDocument()
            ' No resolver means external entities and DTDs in the file are not fetched.
            xmlDoc.XmlResolver = Nothing
            xmlDoc.Load(xml_filame)
            node = xmlDoc.SelectSingleNode(xml_path & "/" & value_name)
            If node Is Nothing = False Then
                xml_value = node.InnerXml
                Get_Val = xml_value
            Else
                Get_Val = ""
            End If
        Catch exc As Exception
            Get_Val = exc.Message
        End Try
        Get_Val = cvtHtml2Txt(Get_Val)
    End Function
    Private Function delete_Element(ByVal xml_filename As String,
                                          ByVal xml_path As String,
                                          ByVal value_name As String) As String
        Try
            Dim m_node As System.Xml.XPath.XPathNavigator
            Dim xmlDoc As Xml.XmlDocument

            xmlDoc = New Xml.XmlDocument()
            xmlDoc.Load(xml_filename)
            m_node = xmlDoc.CreateNavigator
            m_node = m_node.SelectSingleNode(xml_path & "/" & value_name)
            ' DeleteSelf removes the node and its subtree; a Nothing navigator from an unmatched
            ' path throws here and ends in the Catch.
            m_node.DeleteSelf()
            xmlDoc.Save(xml_filename)
            delete_Element = "True"
        Catch ex As Exception
            delete_Element = ex.Message
        End Try
    End Function

    Private Function delete_tree(ByVal xml_filename As String, ByVal xml_path As String) As String
        Try
            Dim m_node As System.Xml.XPath.XPathNavigator
            Dim xmlDoc As XmlDocument
            xmlDoc = New XmlDocument()
            xmlDoc.Load(xml_filename)
            m_node = xmlDoc.CreateNavigator
            m_node = m_node.SelectSingleNode(xml_path)
            m_node.DeleteSelf()
            xmlDoc.Save(xml_filename)
            delete_tree = "True" : Return delete_tree
        Catch original_exception As Exception
            delete_tree = original_exception.Message : Return delete_tree
        End Try
    End Function
    ''' <summary>
    ''' Example: start_at "root/a" and add_these "/b/c/" give trimmed "b/c". b is appended under the
    ''' first root/a, then the navigator moves to root/a/b and c is appended there. Each step
    ''' reselects by path, so an earlier root/a/b is chosen over the one just added, and c can land
    ''' under the older element. An unmatched start_at returns the exception message.
    ''' </summary>
    Private Function create_tree(ByVal xml_filename As String, ByVal start_at As String, ByVal add_these As String) As String
        Dim m_node As System.Xml.XPath.XPathNavigator
        Dim xmlDoc As Xml.XmlDocument
        Dim trimmed As String
        Dim save_path As String
        Try
            xmlDoc = New Xml.XmlDocument()
            xmlDoc.Load(xml_filename)
            m_node = xmlDoc.CreateNavigator
            m_node = m_node.SelectSingleNode(start_at)
            trimmed = add_these.Trim("/")
            save_path = start_at
            For Each element As String In trimmed.Split("/")
                save_path &= "/" & element
                m_node.AppendChildElement(Nothing, element, Nothing, "")
                m_node = m_node.SelectSingleNode(save_path)
            Next
            xmlDoc.Save(xml_filename)
            create_tree = "True" : Return create_tree
        Catch ex_ As Exception
            create_tree = ex_.Message
            Return create_tree
        End Try
    End Function
    ''' <summary>
    ''' Appends value_name with value as escaped text to the first node matching xml_path; a missing
    ''' parent gives a Nothing navigator and returns the exception message.
    ''' </summary>
    Private Function wrong_co(ByVal xml_filename As String, ByVal xml_path As String, ByVal value_name As String,
                              ByVal value As String) As String
        Try
            Dim m_node As System.Xml.XPath.XPathNavigator
            Dim xmlDoc As XmlDocument

            xmlDoc = New XmlDocument
            xmlDoc.Load(xml_filename)
            m_node = xmlDoc.CreateNavigator
            m_node = m_node.SelectSingleNode(xml_path)
            m_node.AppendChildElement(Nothing, value_name, Nothing, value)
            xmlDoc.Save(xml_filename)
            wrong_co = "True" : Return wrong_co
        Catch ex As Exception
            wrong_co = ex.Message
            Return wrong_co
        End Try

    End Function

    ''' <summary>
    ''' Downloads the file at DiaryDBStructURL into MyDocFolder, returns Nothing unless its XML
    ''' signature is valid, and flattens the elements into one path string per distinct entry.
    ''' Attributes appear as ":name=value" after the element name and text as "=value", so &lt;b
    ''' x="1"&gt;t&lt;/b&gt; inside &lt;a&gt; is recorded as "a/b:x=1=t/". Elements named in
    ''' AvailLanguages are entered only when they equal CurrLanguage, and the others' own text is
    ''' skipped. The returned array ends with one unfilled slot, and a read error is logged and
    ''' returns what was collected.
    ''' </summary>
    Function getDBStructFromServer(ByVal what As String,
                                   ByVal DiaryDBStructURL As String,
                                   ByVal MyDocFolder As String) As String()
        Dim xFName As String = GetFileName(DiaryDBStructURL, True, "/", True, 0)
        xFName = clsNetwork.GetHttpFile(DiaryDBStructURL, False, "", 30000, MyDocFolder & xFName)
        ' When GetHttpFile returns a non-empty string, the local name is rebuilt from MyDocFolder
        ' and the URL's file name; an empty return leaves xFName empty.
        If xFName.Length > 0 Then
            xFName = MyDocFolder & GetFileName(DiaryDBStructURL, True, "/", True, 0)
        End If
        Dim retAr() As String
        ReDim retAr(0)
        Dim curPath As String = ""

        Dim cXMLSigned As Boolean = clsCrypto.IsXMLSigned(xFName)
        If Not cXMLSigned Then Return Nothing
        Dim xtr As System.Xml.XmlTextReader = New System.Xml.XmlTextReader(xFName)
        xtr.XmlResolver = Nothing
        Dim curAttVal As String = ""
        Dim curAttName As String = ""
        Dim i As Integer = 0
        Dim lastNode As String = ""
        Try

            Dim inLang, isComment As Boolean
            inLang = False : isComment = False
            Do While (xtr.Read())

                Select Case xtr.NodeType
                    Case XmlNodeType.Comment

                    Case XmlNodeType.Element
                        ' IsEmptyElement and Name are captured before the attribute loop because
                        ' MoveToFirstAttribute repositions the reader, after which both refer to
                        ' an attribute.
                        Dim isEmptyEl As Boolean = xtr.IsEmptyElement
                        Dim emptyElName As String = xtr.Name
                        If IsStrInArray(xtr.Name, AvailLanguages, CompareMethod.Text) Then
                            If Not xtr.Name = CurrLanguage Then inLang = True Else inLang = False : curPath = curPath & xtr.Name & "/"
                        Else
                            inLang = False : curPath = curPath & xtr.Name & "/"
                            If xtr.AttributeCount > 0 Then
                                xtr.MoveToFirstAttribute()

                                For i = 0 To xtr.AttributeCount - 1
                                    curAttName = xtr.Name
                                    curAttVal = xtr.GetAttribute(i)
                                    ' Each attribute turns the trailing separator into ":" and
                                    ' appends "name=value:", and after the loop the final ":"
                                    ' becomes "/". Example: curPath "a/b/" with x="1" becomes
                                    ' "a/b:x=1:" and then "a/b:x=1/".
                                    curPath = Left_(curPath, curPath.Length - 1) & ":"
                                    curPath = curPath & curAttName & "=" & curAttVal & ":"
                                    If i < xtr.AttributeCount - 1 Then xtr.MoveToNextAttribute()
                                Next
                                curPath = Left_(curPath, curPath.Length - 1) & "/"
                            End If
                        End If
                        ' Self-closing elements produce no EndElement, so their path is recorded
                        ' here and trimmed at once.
                        If isEmptyEl Then
                            If Not inLang Then
                                If Not IsStrInArray(curPath, retAr, CompareMethod.Text) Then
                                    retAr(UBound(retAr)) = curPath
                                    ReDim Preserve retAr(UBound(retAr) + 1)
                                End If
                                curPath = SpanS(curPath, emptyElName, CompareMethod.Binary, 1, False)
                            End If
                            inLang = False
                        End If
                    Case XmlNodeType.Text
                        If Not inLang Then
                            ' Text replaces the trailing "/" with "=text/".
                            curPath = Left_(curPath, curPath.Length - 1)
                            curPath = curPath & "=" & xtr.Value & "/"
                        End If
                    Case XmlNodeType.EndElement
                        If Not inLang Then
                            ' Duplicates are detected case-insensitively, and curPath is then cut
                            ' at the element's name with SpanS to step back out of it.
                            If Not IsStrInArray(curPath, retAr, CompareMethod.Text) Then
                                retAr(UBound(retAr)) = curPath
                                ReDim Preserve retAr(UBound(retAr) + 1)
                            End If
                            curPath = SpanS(curPath, xtr.Name, CompareMethod.Binary, 1, False)
                        End If
                        inLang = False
                End Select


            Loop
        Catch ex As Exception
            WriteLog("modXML.getDBStructFromServer: " & ex.StackTrace & vbCrLf & ex.Message, logmode, 0, 0, True)
        Finally
            xtr.Close()
        End Try
        Return retAr
    End Function

    ''' <summary>
    ''' Inserts &lt;!--comment--&gt; before the first line that follows the first run of lines
    ''' containing "&lt;!--". Example: for lines declaration, comment, comment, &lt;root&gt;, it
    ''' goes before &lt;root&gt;, after the existing comments. With no comment lines, the first loop
    ''' stops at the last line and the comment goes before that line. Errors are logged and return
    ''' False.
    ''' </summary>
    Function addXMLComment(ByVal FiNa As String, ByVal comment As String) As Boolean
        Try
            Dim xml() As String
            xml = GetTextFile2Array(FiNa, 8, "")
            Dim i As Integer = 0
            Do Until InStr(xml(i), "<!--") > 0 Or i >= UBound(xml)
                i += 1
            Loop
            Do Until InStr(xml(i), "<!--") = 0 Or i >= UBound(xml)
                i += 1
            Loop
            xml(i) = "<!--" & comment & "-->" & vbCrLf & xml(i)
            PutTextFileFromArray(FiNa, xml, False, 0, False, vbCrLf, "")
            Return True
        Catch ex As Exception
            WriteLog("modXML.addXMLComment: " & ex.StackTrace & vbCrLf & ex.Message, logmode, 0, 0, True)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Lets the user pick an encrypted key file, starting in the folder of the last one picked
    ''' (kept in the local ini under System/loadRSAprvKey), asks for a passphrase and decrypts the
    ''' file text with AES at 256 bits using the passphrase bytes as key. If the plaintext contains
    ''' "PublicKey:", the text after "publickey:" goes to publicKey, and the text after
    ''' "privatekey:" in the part before it is returned. Otherwise the whole plaintext is returned,
    ''' and cancel or an empty passphrase returns "".
    ''' </summary>
    Public Function LoadRSAPrivateKey(Optional ByRef publicKey As String = "") As String
        Dim retVal As String = ""
        Dim GetRSAKeyFile As OpenFileDialog = New OpenFileDialog()
        Dim iniR As String = ReadFromIniFile(localinifile, "System", "loadRSAprvKey", "", IniRetVal.Text, "", 0)
        GetRSAKeyFile.InitialDirectory = GetPath(iniR, True, "\")
        GetRSAKeyFile.Filter = "verschlüsselt (*.cry)|*.cry|Alle - Dateien|*.*"
        GetRSAKeyFile.Title = "Load private RSA key"
        If GetRSAKeyFile.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            Dim kpw As String = InputBox("Geben Sie bitte den Schlüssel ein:")
            Dim aesKy() As Byte = clsCrypto.Txt2Byte(kpw)
            ' The ini entry is updated only when a passphrase was entered.
            If kpw.Length > 0 Then
                retVal = GetTextFile(GetRSAKeyFile.FileName, 8, True, vbCrLf)
                retVal = clsCrypto.DecryptAES(clsCrypto.Txt2Byte(retVal), aesKy, 256)
                ' This InStr is case-sensitive, while the two searches after it ignore case. The
                ' offsets 11 and 13 are one and two more than the label lengths of "publickey:"
                ' (10) and "privatekey:" (11).
                If InStr(retVal, "PublicKey:") > 0 Then
                    publicKey = Mid_(retVal, InStr(retVal, "publickey:", CompareMethod.Text) + 11, 0)
                    retVal = SpanS(retVal, "publickey:", CompareMethod.Text, 1, False)
                    retVal = Mid_(retVal, InStr(retVal, "privatekey:", CompareMethod.Text) + 13, 0)
                End If
                WriteToIniFile(localinifile, "System", "loadRSAprvKey", GetRSAKeyFile.FileName, 3, False, "", 0)
            End If
        End If
        Return retVal
    End Function
    ''' <summary>
    ''' Adds AddProzentPunkte percentage points of the bar's range to its value. Example: value 50
    ''' on a 0 to 200 bar plus 10 gives 50 / 200 + 0.10 = 0.35, so the value becomes 70. A result
    ''' beyond Maximum raises Maximum to fit. The error handler resumes at the next statement, and
    ''' the result is never assigned, so every call returns False.
    ''' </summary>
    Function pBarAdd(ByVal AddProzentPunkte As Single, ByRef pBar As ProgressBar) As Boolean
        On Error GoTo l
        If Not pBar Is Nothing Then
            If pBar.Visible Then
                Dim maxVal, minVal, curVal As Integer
                Dim newPercent As Double = 0
                maxVal = pBar.Maximum : minVal = pBar.Minimum
                curVal = pBar.Value
                newPercent = (curVal / (maxVal - minVal)) + (AddProzentPunkte / 100)
                curVal = (maxVal - minVal) * newPercent
                If curVal > maxVal Then maxVal = curVal
                pBar.Maximum = maxVal : pBar.Value = curVal
            End If
        End If
        Exit Function
l:
        Resume Next
    End Function
End Module
