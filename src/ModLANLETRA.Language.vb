Option Strict Off
Option Explicit On
Imports System.Xml
Imports System.Drawing.Drawing2D
Imports System.Globalization

Partial Module ModLANLETRA

    ' Five of these in a row (UTF-8 EF BF BA) join the two parts that RSAAttached looks for.
    Public MyDeli As String = ChrW(&HFFFA)
    ' Separates the fields of a result or tree text; copied to the clipboard as tabs.
    Public dDelim As String = "; "
    ' Separates name and caption in AvailLanguages ("english|English") and the lists in St().
    Public dataDelim As String = "|"

    Public right2left As Boolean = False
    Public CurrLanguage As String = "english"
    ' Suffix of the language's help files (SetupWiz<help_ext>.xml, manual, wizard page).
    Public help_ext As String = ""

    ''' <summary>
    ''' The decimal separator that Format() writes, so zero templates read like real values.
    ''' </summary>
    Public ReadOnly Property deciDelim As String
        Get
            Return decimalSeparator
        End Get
    End Property

    ''' <summary>
    ''' Derives the files and folders of the data folder MyDocFolder (shared by all stations) and of
    ''' MyDocFolderLocal (this machine). Called at start and after the data folder has moved.
    ''' </summary>
    Public Sub setFilesNFolder()
        Try
            StammDatenFile = MyDocFolder & "StammDaten.txt"
            AccFile = MyDocFolder & "Accounting.txt"
            MyAESTresor = MyDocFolder & "Tresor.aes"
            PatNamesFile = MyDocFolder & "PatNames.dat"
            PatDBFile = MyDocFolder & "PatDB.dat"
            Hideini = MyDocFolder & "Hide.ini"
            Treeini = MyDocFolder & "Tree.ini"
            NETini = MyDocFolder & "Net.ini"
            OCTini = MyDocFolder & "OCT.ini"
            ChatFileIni = MyDocFolder & "Chat.ini"
            ChatFileRTF = MyDocFolder & "Chat.rtf"
            localChatFile = ChatFileRTF
            TreeViewBackupFile = MyDocFolder & "TreeView.db"
            TreeViewStammBackupFile = MyDocFolder & "TreeViewStamm.db"
            TreeViewLockFile = MyDocFolder & "TreeView.lck"
            AutoMailImportActive = MyDocFolder & "AutoMailImport.lck"
            ProtocolFile = MyDocFolder & "Protocol.txt"
            PublicKeyFile = MyDocFolder & "Public.key"
            PrivateKeyFile = MyDocFolder & "Private.key"
            myPubKeyFile = MyDocFolder & "PubKeys.ini"
            myPartnerMailAddrFiNa = MyDocFolder & "PartnerMail.txt"
            HistoryFolder = AddSlash(MyDocFolder & "History", False, "\", True)
            macufix1datafolder = AddSlash(MyDocFolder & "MacuFix1_data", False, "\", True)
            ' The auto-login file is encrypted with this machine's SerialHash, so it stays local.
            AutoLoginFile = MyDocFolderLocal & "AutoLogin.aes"
        Catch ex As Exception
            WriteLog("ModLANLETRA.setFilesNFolder: " & ex.StackTrace & vbCrLf & ex.Message, logmode, ex.HResult, Err.Erl, True)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the texts St() (/trans/st[@index=i]/language) and Sh() (/trans/sh[@index=i]/language)
    ''' from the language file (default LanguagesPath & "Languages.xml"), fills AvailLanguages and
    ''' sets CurrLanguage, help_ext and right2left. Without a language the one stored under [View]
    ''' Language is taken ("" or automatic: the system language when the file has it, else english).
    ''' Texts missing in another language are taken from english. The file is not signed.
    ''' </summary>
    Public Sub GetLanguage(ByRef St() As String, ByRef Sh() As String, ByVal MsgBoxO As Form,
                           Optional ByVal language As String = "",
                           Optional ByVal FiNa As String = "",
                           Optional ByRef pBar As ProgressBar = Nothing)
        Try
            Dim i As Integer
            If FiNa.Length = 0 Then FiNa = LanguagesPath & "Languages.xml"
            WriteLog("ModLANLETRA.GetLanguage: " & FiNa, 900, 0, 0, True)
            Dim lng() As String = getAvailLanguages(FiNa, True, MsgBoxO, language.Length = 0)
            If language.Length > 0 Then
                right2left = getLanguageValues(language, help_ext, FiNa)
                CurrLanguage = language
            End If

            Dim subst As String = "english"
            If CurrLanguage = "english" Then subst = ""
            Dim ret() As String = XMLReaderFaster(FiNa, "/trans/st/" & CurrLanguage, UBound(St), MsgBoxO, False, "index", subst, False, pBar, False)
            If UBound(ret) > 0 Then
                For i = 0 To Math.Min(UBound(ret), UBound(St))
                    St(i) = cvtNothingStr(ret(i))
                Next
            Else
                WriteLog("ModLANLETRA.GetLanguage St: " & ret(0), logmode, 0, 0, True)
            End If
            ret = XMLReaderFaster(FiNa, "/trans/sh/" & CurrLanguage, UBound(Sh), MsgBoxO, False, "index", "", False, pBar, False)
            If UBound(ret) > 0 Then
                For i = 0 To Math.Min(UBound(ret), UBound(Sh))
                    Sh(i) = cvtNothingStr(ret(i))
                Next
            Else
                WriteLog("ModLANLETRA.GetLanguage Sh: " & ret(0), logmode, 0, 0, True)
            End If

            ' Entry 0 is the automatic choice; the settings dialog writes "" for it.
            AvailLanguages(0) = "automatic" & dataDelim & St(169)
            For i = 1 To UBound(AvailLanguages)
                AvailLanguages(i) = ""
                If i - 1 <= UBound(lng) Then AvailLanguages(i) = cvtNothingStr(lng(i - 1))
            Next
        Catch ex As Exception
            WriteLog("ModLANLETRA.GetLanguage: " & ex.StackTrace & vbCrLf & ex.Message, logmode, ex.HResult, Err.Erl, True)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the languages the file names under /trans/languages, as "name|caption" (or only the
    ''' name), followed by one empty slot. With setLanguage the stored language ([View] Language)
    ''' becomes CurrLanguage, with its help_ext and direction.
    ''' </summary>
    Public Function getAvailLanguages(ByVal FiNa As String, ByVal inclNodeName As Boolean, ByVal MsgBoxO As Form,
                                      Optional ByVal setLanguage As Boolean = False) As String()
        Dim ret() As String = {""}
        Try
            If Not FileEx(FiNa, False) Then
                WriteLog("ModLANLETRA.getAvailLanguages: missing " & FiNa, logmode, 0, 0, True)
                Return ret
            End If
            ret = XMLReaderFaster(FiNa, "/trans/languages", 0, MsgBoxO, inclNodeName, "", "", False, Nothing, False)
            If setLanguage Then
                Dim lang As String = cvtNothingStr(CStr(ReadFromIniFile(localinifile, "View", "Language", "automatic", IniRetVal.Text, "", 0)))
                right2left = getLanguageValues(lang, help_ext, FiNa)
                CurrLanguage = lang
            End If
        Catch ex As Exception
            WriteLog("ModLANLETRA.getAvailLanguages: " & ex.StackTrace & vbCrLf & ex.Message, logmode, ex.HResult, Err.Erl, True)
        End Try
        Return ret
    End Function

    ''' <summary>
    ''' Reads the values of a language from /trans/languages/language in the language file: sets
    ''' help_ext and returns True for a right-to-left language. "", "automatic" and the caption of
    ''' automatic (St(169)) become the system language when the file has it, else english; the
    ''' chosen name is handed back in language.
    ''' </summary>
    Public Function getLanguageValues(ByRef language As String, ByRef help_ext As String,
                                      Optional ByVal FiNa As String = "") As Boolean
        Try
            If FiNa.Length = 0 Then FiNa = LanguagesPath & "Languages.xml"
            Dim xmlDoc As New XmlDocument()
            xmlDoc.XmlResolver = Nothing
            xmlDoc.Load(FiNa)
            If language = "" OrElse language = "automatic" OrElse language = St(169) Then
                Dim sysLang As String = Split(CultureInfo.CurrentUICulture.EnglishName, " ")(0).ToLower
                language = "english"
                For Each n As XmlNode In xmlDoc.SelectNodes("/trans/languages/*")
                    If n.Name = sysLang Then language = n.Name
                Next
            End If
            Dim node As XmlNode = xmlDoc.SelectSingleNode("/trans/languages/" & language)
            help_ext = ""
            If node Is Nothing Then
                WriteLog("ModLANLETRA.getLanguageValues: missing language " & language, logmode, 0, 0, True)
                Return False
            End If
            If node.Attributes("help_ext") IsNot Nothing Then help_ext = node.Attributes("help_ext").Value
            Return node.Attributes("direction") IsNot Nothing AndAlso node.Attributes("direction").Value = "rtl"
        Catch ex As Exception
            WriteLog("ModLANLETRA.getLanguageValues: " & ex.StackTrace & vbCrLf & ex.Message, logmode, ex.HResult, Err.Erl, True)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' True when the language is written right to left.
    ''' </summary>
    Public Function getFontDirection(ByVal FiNa As String, ByVal language As String) As Boolean
        Return getLanguageValues(language, "", FiNa)
    End Function

    ''' <summary>
    ''' The SmoothingMode of a stored name (the names the settings list offers); HighQuality when the
    ''' name is none of them.
    ''' </summary>
    Public Function getAliasingMode(ByVal mode As String) As SmoothingMode
        Try
            Return CType([Enum].Parse(GetType(SmoothingMode), mode, True), SmoothingMode)
        Catch ex As Exception
            WriteLog("ModLANLETRA.getAliasingMode: " & mode & " " & ex.Message, logmode, 0, 0, True)
            Return SmoothingMode.HighQuality
        End Try
    End Function

    ''' <summary>
    ''' Sets the reading direction of the form and its direct controls from right2left.
    ''' </summary>
    Public Sub r2lControls(ByVal frm As Form)
        Dim dir As RightToLeft = RightToLeft.No
        If right2left Then dir = RightToLeft.Yes
        frm.RightToLeft = dir
        For Each c As Control In frm.Controls
            c.RightToLeft = dir
        Next
    End Sub

    ''' <summary>
    ''' The setup pages end at the first entry left empty by the reader: it is set to Nothing,
    ''' which is what frmSetup counts the pages by.
    ''' </summary>
    Public Sub replaceStrField(ByRef strField() As String)
        For i As Integer = 0 To UBound(strField)
            If strField(i) = "" Then strField(i) = Nothing
        Next
    End Sub

End Module
