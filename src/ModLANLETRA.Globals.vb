' Holds the program's shared state as public module fields: settings, file and folder paths,
' primary and backup service addresses, colours and pens, grid geometry, scotoma buffers,
' test-result arrays and many UI state flags. Because they are Public members of a module, code
' anywhere in the project can read and write them by name without qualification. Within this file
' the initializers run in declaration order when the module is first touched, and several are
' derived from fields declared above them (screen height to field size to cell width, eye length
' to dioptres, colour to pen). Sub New then fills the demo patient record. Two helpers follow: a
' handler that logs unhandled UI-thread exceptions, and a lookup that returns the root index of a
' tree view's selection.
Imports System.Net
Imports System.Xml
Imports System.Threading
Imports System.IO
Imports System.Drawing.Printing
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography.X509Certificates
Imports System.Security.Cryptography
Imports System.DirectoryServices.AccountManagement
Imports System.Net.Security
Imports System.Net.Mail

Partial Module ModLANLETRA

    Public dummycount As Integer = 0
    Public AlteFehlerKorrektur As Boolean = False



    'public RSA key string
    Public Lizenz As String = ""
    ''' <summary>
    ''' The key is held in the XML layout that RSA.FromXmlString reads, with base64 Modulus and
    ''' Exponent elements. Only public parameters are present, so an RSA object loaded from it can
    ''' encrypt or verify signatures but cannot decrypt or sign.
    ''' </summary>
    Public mellanoPubRSAKey As String = "<RSAKeyValue><Modulus>pTfjEzdXRP0H6q5X8fFilNyidRxGNcSzWD+nKx7pDgV5CedXhONTMwWoQsby0m7UEOfB1/kXxO82AZM80C7Q6NPGvqI9A73PSj6PBgWGywci4OILliKPm8rNJMa+s4TMAK7045nS4WChphqd08MjvNZoFNhS6HgVO1CIjqRWQF6xAF7iaLeydbHzfOC7W31MMlB5+Vui3AJv4Sg0MUeTXWd3AtsE26z1CvOSURY5bCBUD9wCoBXybA7iNXL9jmZA8QRkqmjpj+3nGHyhcJvtrj+v2xDjRda/dq7JhxW9LPoDBS5BLfQ4vXXn2UMZIt2sQC/qehx7wbQK5Xfr1blrsQ==</Modulus><Exponent>AQAB</Exponent></RSAKeyValue>"
    'private RSA SEED string
    Public mellanoPrvRSAKey As String = ""

    'one of several (auto-detected)
    Public gemessenTimerVal As Integer = 3

    Public setupExe As String = ""


    Public MyShortTitle As String = ""
    Public strAesKey As String = ""
    Public noAbrechnung As Boolean = False

    ''' <summary>
    ''' The folder name is relative and already ends in a backslash, so a file name can be appended
    ''' directly: macufix1datafolder &amp; "a.xml" gives MacuFix1_data\a.xml.
    ''' </summary>
    Public macufix1datafolder As String = "MacuFix1_data\"

    ''' <summary>
    ''' These are separators and prefixes used when building or splitting text. PDelim and RDelim
    ''' start empty, while MDelim and CusDelim carry fixed prefixes ending in a colon. The
    ''' gemessen/invers strings start as a single "-".
    ''' </summary>
    Public PDelim As String = ""
    Public RDelim As String = ""
    Public MDelim As String = "mes:"
    Public MetaGemessen As String = "-"
    Public ScotomGemessen As String = "-"
    Public scotomInvers As String = "-"
    Public CusDelim As String = "cus:"
    Public DelimNames As String = ", "
    Public DelimDP As String = ": "
    Public MinusDelim As String = " - "


    ''' <summary>
    ''' These are the same "-" starting values, kept separately for the RA and LA variants so that
    ''' each has its own state.
    ''' </summary>
    Public MetaGemessenRA As String = "-"
    Public ScotomGemessenRA As String = "-"
    Public MetaMarkRA As String = "-"
    Public MetaGemessenLA As String = "-"
    Public ScotomGemessenLA As String = "-"
    Public MetaMarkLA As String = "-"
    ''' <summary>
    ''' This separator has a leading space, unlike the "-" values above, so it can be appended
    ''' straight after other text.
    ''' </summary>
    Public ngemDelim As String = " ---"

    Public dLogMode As Integer = 0

    Public StartMouseX As Integer = 0
    Public StartMouseY As Integer = 0
    Public MausRad As Boolean = False
    Public MausAnzahl As Integer = 0

    Public TouchScreen As Boolean = False

    Public DontChangeAFeldDim As Boolean = False
    Public ChgIsFree As Boolean = False

    Public Printer_AktPage As Integer = 0

    Public RTBTxtChanged As Boolean = True
    Public WerbungStr As String = ""
    Public localinifile As String = ""

    'scotome is under cursor, value possible
    Public bDrawScotom As Boolean = False
    Public bMoveScotom As Boolean = False
    Public bRedrawActiv As Boolean = False

    Public UpdateInProgress As Boolean = False

    Public notChangeable As Boolean = False

    ''' <summary>
    ''' The collection is created once here and shared. It is a single reference object, so entries
    ''' added through this field are seen by every holder of the same reference.
    ''' </summary>
    Public PatientenStringCol As New Windows.Forms.AutoCompleteStringCollection()
    ' enthält Id und Nachname aus NetFolder.xml
    Public dontTreeviewDraw As Boolean = False
    Public somethingWrongwithMess As Boolean = False

    Public TVSortOrder() As String = {"1", "2", "3", "4"}

    Public ExcelYesComp As Boolean = True
    Public watchfolderFileChanged As String = ""
    Public watchfolderFileDeleted As String = ""
    Public watchfolderFileCreated As String = ""

    Public localChatFile As String = ""

    Public NewDocFolder As Boolean = False

    Public isTrendWarningShown As Boolean = False

    'Nutzerversion
    Public UserVersion As String = " "

    ''' <summary>
    ''' The ! type character makes the literal a Single, matching the field's type without a
    ''' conversion.
    ''' </summary>
    Public ClickSensitivity As Single = 1.0!

    ''' <summary>
    ''' These default colours are plain values, so reassigning one later affects only code that
    ''' reads the field afterwards.
    ''' </summary>
    Public bkcol As Color = Color.Black                   'Background black
    Public focol As Color = Color.White                   'Foreground White
    Public licol As Color = Color.LightGray               'Lightframes LightGray
    Public oMcol As Color = Color.LightCyan               're- and overdraw
    Public RAcolor As Color = Color.LightGreen            'measured coloful
    Public LAColor As Color = Color.IndianRed
    Public ScotomPen As Pen = New Pen(Brushes.White, 3)
    Public ScotomPenI As Pen = New Pen(Brushes.Black, 3)
    Public ScotomPenL As Pen = New Pen(Brushes.White, 1)
    Public ScotomPenLI As Pen = New Pen(Brushes.Black, 1)

    Public OKBackCol As Color = Color.LightGreen
    Public ErrBackCol As Color = Color.LightSalmon
    Public AttBackCol As Color = Color.LightYellow
    Public RALAFontSize As Integer = 14

    Public ShowGesIndex As Boolean = False
    Public ShowAllFiles As Boolean = False
    Public ShowIndex As Boolean = True

    ''' <summary>
    ''' The separator is read once from the current culture when the module initializes. A culture
    ''' change made later is not reflected here, so number text built with it keeps the startup
    ''' separator, for example "," under a German culture.
    ''' </summary>
    Public decimalSeparator As String = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
    Public showtooltipps As Boolean = True
    Public WinOpacity As Double = 0.98
    Public disableFocusPoint As Boolean = False

    Public MyStdTitle As String = "LANLETRA - A Metamorphopsia Detector®"
    Public OptInt As String = "OptRetina - Interface"
    Public stdFileFilter As String = ""
    ''' <summary>
    ''' Visual Basic array bounds are upper indices, so this gives 100 slots, 0 to 99.
    ''' </summary>
    Public AvailLanguages(99) As String
    Public BiggestScreen As Integer = 0
    'Language----------------
    Public Serials_Text As String = ""
    Public Serials_Label As String = ""
    Public SerialHash As String = ""
    Public SerialsNo As Integer = 0
    Public Serials_MyShortTitle As String = ""

    '-------------------------------------

    Public crypt As New clsCrypto
    ''' <summary>
    ''' Both arrays are sized from VERTRES, so they have VERTRES elements each (indices 0 to VERTRES
    ''' - 1) and line up index for index.
    ''' </summary>
    Public AvailFunct(VERTRES - 1) As Boolean
    Public xmlPublicKey(VERTRES - 1) As String
    Public exDate As String = ""

    ''' <summary>
    ''' Both are String arrays declared by upper bound, giving 501 and 301 elements respectively.
    ''' </summary>
    Public St(500), Sh(300) As String

    '---------------------------------------------------
    Public MyMailAddress As String = ""
    Public myPubKeyFile As String = ""
    Public MyMailHost As String = ""
    Public MyMailPort As Integer = 25
    Public MyIMAPHost As String = ""
    Public MyIMAPPort As Integer = 993

    Public MyMailUser As String = ""
    Public MyMailPwd As String = ""
    Public MyMailSSL As Boolean = True
    Public MyIMAPSSL As Boolean = True
    'default = TLS
    Public MyIMAPTlsSSLVers As Integer = 0

    '-------------------------------------
    Public DisplayKey As String = "CTRL"
    'commandline
    Public inclsub As Boolean = False
    Public stopProgram As Boolean = False
    '--------------------------------------------------

    Public WizardTop As Integer = 0
    Public WizardLeft As Integer = 0

    '-----------------------------------------------
    Public MyDocFolder As String = ""
    Public MyDocFolderLocal As String = ""

    Public TreeViewBackupFile As String = ""
    Public TreeViewLockFile As String = ""
    Public TreeviewselfLock As Boolean = False

    Public TreeViewStammBackupFile As String = ""
    Public TreeViewStammLockFile As String = ""




    '---------------------------------------------
    'tresor - mode
    Public MyAESTresor As String = ""

    Public iniNetFile As String = ""
    Public OCTini As String = ""
    Public NETini As String = ""
    Public Treeini As String = ""
    Public voucherini As String
    Public Hideini As String = ""
    Public HistoryFolder As String = ""

    Public myPartnerMailAddrFiNa As String = ""
    Public tmpCodeFile As String = ""

    Public oldFiNa As String = ""
    Public LastLoadFiNa As String = ""
    Public LastSaveFiNa As String = ""
    Public LastLoadFileFormat As Integer = 0

    Public voucherFile As String = ""

    Public TreeviewIsUpdating As Boolean = False
    Public TreeviewManualHide As Boolean = False
    Public ProtocolEnabled As Boolean = False

    Public typedinPwd As String = ""
    Public typedinPwd2 As String = ""
    Public typedinUsr As String = ""
    Public tmpPwdFile As String = ""

    ''' <summary>
    ''' Each service address has a counterpart whose name ends in bck or Bck. The pairs are matched
    ''' only by name, so a new endpoint needs both fields added together.
    ''' </summary>
    Public uploadURL As String = "https://lanletra-primary.example/cgi-bin/ul2.php"
    Public uploadURLbck As String = "https://lanletra-backup.example/cgi-bin/ul2.php"
    Public smtpURL_bck As String = "https://lanletra-backup.example/cgi-bin/ul3.php"
    Public smtpURL As String = "https://lanletra-primary.example/cgi-bin/ul3.php"

    Public UrlAMDDB As String = "https://lanletra-primary.example/AMDDB/"
    Public UrlAMDDBBck As String = "https://lanletra-backup.example/AMDDB/"
    Public UrlAMDDBSerials As String = "https://lanletra-primary.example/AMDDB/Serials/"
    Public UrlAMDDBSerialsBck As String = "https://lanletra-backup.example/AMDDB/Serials/"
    Public UrlPubKeys As String = "https://lanletra-primary.example/AMDDB/pubkeys/"
    Public UrlPubKeysBck As String = "https://lanletra-backup.example/AMDDB/pubkeys/"
    Public putSerialURL As String = "https://lanletra-primary.example/cgi-bin/putserial.php"
    Public putSerialURLbck As String = "https://lanletra-backup.example/cgi-bin/putserial.php"
    Public TicketsystemURL As String = "https://lanletra-primary.example/osticket/"
    Public putVoucher As String = "https://lanletra-primary.example/cgi-bin/activation.php"
    Public putVoucherBck As String = "https://lanletra-backup.example/cgi-bin/activation.php"
    Public FAQsystemURL As String = "https://lanletra-primary.example/osticket/kb/index.php"

    Public GetExternalIPURL As String = "https://lanletra-primary.example/cgi-bin/chkIP.php"
    Public GetExternalIPURLBck As String = "https://lanletra-backup.example/cgi-bin/chkIP.php"

    Public GetExternalIPlocationURL As String = "https://lanletra-primary.example/cgi-bin/chkIPlocation.php"
    Public GetExternalIPlocationURLBck As String = "https://lanletra-backup.example/cgi-bin/chkIPlocation.php"
    Public setupLocation As String = "https://lanletra-primary.example/AMDDB/"
    Public setupLocationBck As String = "https://lanletra-backup.example/AMDDB/"

    Public DiaryDBStructURL As String = "https://lanletra-primary.example/AMDDB/DiaryStruct.xml"
    Public DiaryDBStructURLBck As String = "https://lanletra-backup.example/AMDDB/DiaryStruct.xml"

    Public orgFileURL As String = "https://lanletra-backup.example/AMDDB/"

    Public smsurl As String = "http://service.gmx.net/de/cgi/g.fcgi/sms?"

    'open youtube
    Public VideosURL As String = "https://www.youtube.com/results?search_query=amslertest"

    'open form
    Public FormsURL As String = "https://lanletra-primary.example/AMDDB/LANLETRAForms/index.html"
    Public FormsURLBck As String = "https://lanletra-backup.example/AMDDB/LANLETRAForms/index.html"
    Public smsmngr As String = "/sms/manager/popup"
    Public smslogin As String = "sms.user@mail.example"
    Public smspasswd As String = "<SMS_PASSWORD>"

    Public MailProviderURL As String = "https://autoconfig.thunderbird.net/v1.1/"
    Public MailProviderFile As String = ""

    Public mellanoURL As String = ""

    Public aboutusURL As String = "https://lanletra-primary.example/LANLETRAHelp/aboutus"
    Public ImportantMsgURL As String = "https://lanletra-primary.example/AMDDB/ImportantAMDmsg"

    Public aboutusURLBck As String = "https://lanletra-backup.example/LANLETRAHelp/aboutus"
    Public ImportantMsgURLBck As String = "https://lanletra-backup.example/AMDDB/ImportantAMDmsg"

    Public wizardURL As String = "https://lanletra-primary.example/LANLETRAHelp/wp1"
    Public wizardURLBck As String = "http://lanletra-backup.example/LANLETRAHelp/wp1"

    Public wizardStdURL As String = "https://lanletra-primary.example/LANLETRAHelp/ws1"
    Public wizardStdURLBck As String = "http://lanletra-backup.example/LANLETRAHelp/ws1"

    Public wizardMFURL As String = "https://lanletra-primary.example/LANLETRAHelp/mf1"
    Public wizardMFURLBck As String = "http://lanletra-backup.example/LANLETRAHelp/mf1"

    Public INetCheckURLstr As String = "http://www.youtube.com"

    Public LanguagesPath As String = ""
    Public LanguageFiNa As String = ""

    Public pingURL As String = "lanletra-primary.example"

    ''' <summary>
    ''' File dialog filters are description|pattern pairs joined by "|". This one therefore has two
    ''' entries: csv files, then everything.
    ''' </summary>
    Public CSVFilter As String = "Comma seperated values (*.csv)|*.csv|all|*.*"

    ''' <summary>
    ''' The concatenation reads CSVFilter while initializing, so CSVFilter must stay declared above
    ''' this line. The result lists four entries: xls, xlsx, csv and all.
    ''' </summary>
    Public ExcelFilter As String = "Excel 97-2003 (*.xls)|*.xls|Excel (*.xlsx)|*.xlsx|" & CSVFilter

    ''' <summary>
    ''' The string begins with "|", so the first pattern group has an empty description unless text
    ''' is put in front of it. GraphFilter_pdfFilter follows the same layout with pdf added.
    ''' </summary>
    Public GraphFilter As String = "|*.jpg;*.jpeg;*.png;*.tiff;*.tif;*.png|(*.jpg)|*.jpg;*.jpeg|(*.tif)|*.tif;*.tiff|(*.png)|*.png"
    Public pdfFilter As String = "(*.pdf)|*.pdf"
    Public GraphFilter_pdfFilter As String = "|*.jpg;*.jpeg;*.png;*.tiff;*.tif;*.png;*.pdf|(*.jpg)|*.jpg;*.jpeg|(*.tif)|*.tif;*.tiff|(*.png)|*.png|(*.pdf)|*.pdf"

    Public NotePadFilter As String = "Rich-Text|*.rtf|Text (*.txt)|*.txt"
    Public TemplateRechStnd As String = "LANLETRA_user_rech.txt"
    Public TemplateRechProf As String = "LANLETRA_prof_rech.txt"

    ''' <summary>
    ''' maxAddFields takes its value from the constant wHeiAdd. The two arrays below use it as an
    ''' upper bound, so each has maxAddFields + 1 elements.
    ''' </summary>
    Public maxAddFields As Integer = wHeiAdd
    Public addData1(maxAddFields) As String
    Public addData2(maxAddFields) As String

    ''' <summary>
    ''' These set the largest and smallest number of grid fields. MaxAnzFelder and AnzFelder further
    ''' down are initialized from the largest value, 60.
    ''' </summary>
    Public maximalesGesichtsfeld As Integer = 60
    Public minimalesGesichtsfeld As Integer = 4
    Public minimalerLinienAbstand As Double = 0.8
    Public kontextHilfe As Boolean = False


    Public PwdIsOk As Boolean = False

    Public AutoSave As Boolean = False
    Public AutoBackup As Boolean = False

    Public SelLineBehave As Boolean = False
    Public SelLineThick As Single = 1.0
    Public normThickness As Single = 0.5!

    Public autoUpdate As Boolean = True
    Public autoMailImport As Boolean = False
    Public autoMailImportTime As Integer = 15
    Public AutoMailImportActive As String = ""

    'Progressbar disable
    Public saveActive As Boolean = False
    Public loadActive As Boolean = False
    Public printActive As Boolean = False
    Public ResizeActive As Boolean = False
    Public UpdateTreeviewActive As Boolean = False
    Public ChatActive As Boolean = False
    Public macufixTestActive As Boolean = False

    Public curEinheit As String = "cm"
    Public CurrentInversStateRA As Boolean = False
    Public CurrentInversStateLA As Boolean = False

    Public ImMaster As Boolean = False
    Public bWatchDistance As Boolean = False
    Public bUseDistance As Boolean = False
    Public bAutoSpacing As Boolean = False
    Public MaskPatName As Boolean = False
    Public UseKdNrInTree As Boolean = True
    Public sDistComPort As String = ""
    Public testStartCount As Integer = 0

    'leerlassen = profifunktionenauswahl
    Public UserDateiname As String = ""
    Public DrMailAddress As String = ""
    Public tmpLangFile As String = ""

    Public forcePrgEnd As Boolean = False

    'Parameter
    Public NewVersionFirstRun As Boolean = False
    Public seperateName As Boolean = False
    Public OnlyNoInPName As Boolean = False

    Public keepMetaDraw As Boolean = False

    '-----------------------------------------------------
    Public MouseCalibX As Integer = 0
    Public MouseCalibY As Integer = 0
    Public LineCalibX As Integer = 0
    Public LineCalibY As Integer = 0

    Public CalibrationMode As Boolean = False
    ''' <summary>
    ''' CalibPen and CalibBrush copy Calibfocol at initialization. Assigning a new colour to
    ''' Calibfocol later does not change either of them.
    ''' </summary>
    Public CalibPointD As Integer = 15
    Public Calibfocol As Color = Color.CornflowerBlue
    Public CalibPen As Pen = New Pen(Calibfocol, 1)
    Public CalibBrush As SolidBrush = New SolidBrush(Calibfocol)

    Public debugMode As Boolean = False

    ' remove in Global After Compile
    Public shortC3 As String = "(C3)"
    Public autoreplyOnImport As Boolean = False

    ' treeview selection
    Public TreeviewSelectCol As Color = Color.Yellow
    ''' <summary>
    ''' Color.Empty carries no colour value (IsEmpty is True), which is distinct from any real
    ''' colour, including transparent black.
    ''' </summary>
    Public TreeviewNormalCol As Color = Color.Empty

    Public SpacingTolYellow As Integer = 20
    ''' <summary>
    ''' The red tolerance is taken from the same constant that sizes the additional-field arrays and
    ''' the scotoma tables.
    ''' </summary>
    Public SpacingTolRed As Integer = wHeiAdd
    Public SpacingKorr As Integer = 0

    Public currentPatValues As String = ""
    Public ignoreNetwork As Boolean = False
    Public ignoreNetworkDefault As String = ""

    Public colHintText As Color = Color.LightGray
    Public colText As Color = Color.Black


    '------------------------------
    Public SmoothMode As System.Drawing.Drawing2D.SmoothingMode =
        Drawing2D.SmoothingMode.HighQuality
    Public LastInversStat As Integer = 0
    Public hFett As Boolean = False
    Public vFett As Boolean = False
    Public mouseClickYes As Boolean = False
    Public LineStep As Integer = 0
    Public MouseDelay As Integer = 500
    ''' <summary>
    ''' getMouseSpeed is called once during module initialization, so the stored speed is the one in
    ''' effect when the module was first touched.
    ''' </summary>
    Public merkMouseSpeed As Double = getMouseSpeed()

    Public LastEditLine As Integer = 0
    Public LastEdLineHValue As Integer = 0
    Public LastEdLineVValue As Integer = 0
    Public LastX As Integer = 0
    Public LastY As Integer = 0

    ''' <summary>
    ''' The value -1 lies below every valid index, so neither line counts as selected at startup.
    ''' </summary>
    Public SelHori As Integer = -1
    Public SelVert As Integer = -1

    Public HasChanged As Boolean = False
    Public HasChangedMacuFix As Boolean = False
    Public FiNa As String = ""
    Public PrivateKeyFile As String = ""
    Public PublicKeyFile As String = ""

    Public SplashScreenTitle As String = ""
    Public SplashScreenMotto As String = ""

    Public MerkLastEye As Boolean = False
    Public MerkInversView As Boolean = False
    ' change By keypress in edit mode of Rechts/Links Edit Line
    Public LastEditLineV As Integer = 0
    Public LastEditLineH As Integer = 0

    Public iDrawScotomCount As Integer = 0
    ''' <summary>
    ''' scotmanuell is declared with iscotomdrawMax as its upper bound, giving 501 points, 0 to 500.
    ''' iDrawScotomCount starts at 0.
    ''' </summary>
    Public iscotomdrawMax As Integer = 500
    Public scotmanuell(iscotomdrawMax) As Point
    Public scotomOverLapCount As Integer = 0
    Public watchlogwaiting As Boolean = False
    Public dontunlockTVlock As Boolean = False

    'AmslerScreenVariables in Mod_10
    Public ZoomFaktorAmsler As Double = 1.0

    Public MyAFeldDim As Integer = 0
    Public MyAnzFelder As Integer = 0
    Public allowDoubleMode As Boolean = False
    Public eyeOverLay As Boolean = True

    ''' <summary>
    ''' The tick value is stored as a Long. lastcheckDiff below is 5 * 60 * 1000 = 300000, read as
    ''' milliseconds per its comment.
    ''' </summary>
    Public lastcheckTick As Long = 0
    'every 5 min
    Public lastcheckDiff As Long = 5 * 60 * 1000
    'one minute
    Public ttAutoPopDelay As Integer = 60000
    'two seconds
    Public ttAutomaticDelay As Integer = 2000
    Public PrgMode As Integer = 0
    ' Amslernetz
    Public LastSelEye As ModLANLETRA.Eye = ModLANLETRA.Eye.none
    Public strAbstand As String = ""
    ''' <summary>
    ''' This is 95 percent of the primary screen height, rounded by CInt. For example, 1080 pixels
    ''' gives 1026.
    ''' </summary>
    Public WorkScreenHeight As Integer = CInt(System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height * 0.95)

    ''' <summary>
    ''' The height is scaled to 90 percent and then truncated down to whole hundreds. For example,
    ''' 1026 * 0.9 / 100 = 9.234, Int gives 9, and 9 * 100 = 900.
    ''' </summary>
    Public AFeldDim As Integer = CInt(Int(WorkScreenHeight * _
                                          0.9 / 100) * 100)

    ''' <summary>
    ''' Both field counts start at the maximum of 60 because maximalesGesichtsfeld is declared and
    ''' initialized earlier in this file.
    ''' </summary>
    Public MaxAnzFelder As Integer = maximalesGesichtsfeld
    Public AnzFelder As Integer = MaxAnzFelder
    ' steuert das loadamslersnetz initialisierung der felder
    Public initAnzFelder As Integer = 0

    ''' <summary>
    ''' Cell width is field size divided by field count, for example 900 / 60 = 15. AnzFelder must
    ''' already be initialized; at 0, the Double division would give Infinity rather than an error.
    ''' </summary>
    Public AFeldBreite As Double = AFeldDim / AnzFelder

    Public AutoLoginFile As String = ""

    Public AmslerDegree As Double = 1.0
    Public MouseFrom As Integer = 0
    Public MinLineAbstand As Double = 0.8   ' Liniendicke + 1 Pixel in Range(0.8 - 3.2)

    'default Adult
    Public EyeLengthAdult As Double = 23.65
    'Child
    Public EyeLengthChild As Double = 23.4
    'vorderkammer
    Public VorderkammerDpt As Double = 20
    ''' <summary>
    ''' This converts eye length in millimetres to dioptres and adds the anterior chamber value.
    ''' Adult: 1000 / 23.65 ≈ 42.28, plus 20 ≈ 62.28. Child: 1000 / 23.4 ≈ 42.74, plus 20 ≈ 62.74.
    ''' The result is fixed at initialization, so later changes to the inputs do not update it.
    ''' </summary>
    Public EyeLengthAdultDpt As Double = 1 / EyeLengthAdult * 1000 + VorderkammerDpt
    Public EyeLengthChildDpt As Double = 1 / EyeLengthChild * 1000 + VorderkammerDpt


    'Flicker----------------------------------
    Public FlickerTimeinSec As Double = 2
    Public flickerMax As Integer = 4
    Public flickerPointer As Integer = 0
    ''' <summary>
    ''' The upper bound is flickerMax - 1, giving exactly four file-name slots, 0 to 3.
    ''' flickerPointer starts at 0, the first slot.
    ''' </summary>
    Public flickerFina(flickerMax - 1) As String
    Public flickerAuto As Boolean = False

    Public MsgRet As Integer = 0
    Public DontAskForPrgEnd As Boolean = False

    ' differenz der durchgestrichenen Scotome im Vergleich zum Vorherigen 
    Public scotdelta As Integer = 0

    Public roundFact As Integer = 1

    ''' <summary>
    ''' A single frmWebHelp instance is created when the module initializes and is shared by all
    ''' code that reaches it through this field.
    ''' </summary>
    Public Werbung As New frmWebHelp
    Public base64cvn As Boolean = True

    '----------------------------------

    ' set in opengraphic als grenzwertbegrenzers ??
    ' bug grösser 5
    Public TView(0) As ModLANLETRA.TreeViewRecord

    'Value of mousepos coming from LineEditmode (ModDraw.EditLine)
    ' must be 0,1,2,3 !!!

    'Mouseposition in mouse_up
    'defines the current start-EndPoint from the last mousedown 
    'to the current MouseUp position

    'must be original from open of a file and not ModEdit based Coordinates !!!


    Public PointP(3) As Point

    ''' <summary>
    ''' The sizes are fixed from AnzFelder's value at initialization, so each array is 60 x 60 cells
    ''' of four points each, with bounds 59, 59, 3. Changing AnzFelder later does not resize them.
    ''' The four points per cell match the four-element PointP.
    ''' </summary>
    Public AmslerBezierFeldH(AnzFelder - 1, AnzFelder - 1, 3) As Point
    Public AmslerBezierFeldV(AnzFelder - 1, AnzFelder - 1, 3) As Point
    Public AmslerBezierFeldHlA(AnzFelder - 1, AnzFelder - 1, 3) As Point
    Public AmslerBezierFeldVlA(AnzFelder - 1, AnzFelder - 1, 3) As Point
    Public AmslerBezierFeldHrA(AnzFelder - 1, AnzFelder - 1, 3) As Point
    Public AmslerBezierFeldVrA(AnzFelder - 1, AnzFelder - 1, 3) As Point
    Public AmslerBezierFeldHd(AnzFelder - 1, AnzFelder - 1, 3) As Point
    Public AmslerBezierFeldVd(AnzFelder - 1, AnzFelder - 1, 3) As Point

    Public scotomaMax As Integer = wHeiAdd
    ''' <summary>
    ''' Each table has scotomaMax rows (0 to scotomaMax - 1) and five integer columns (0 to 4). All
    ''' of them share the same shape, so a row can be copied between them column by column.
    ''' </summary>
    Public scotoma(scotomaMax - 1, 4) As Integer
    Public scotomad(scotomaMax - 1, 4) As Integer
    Public scotomaLA(scotomaMax - 1, 4) As Integer
    Public scotomaRA(scotomaMax - 1, 4) As Integer
    Public scotoma_Meta(scotomaMax - 1, 4) As Integer
    Public scotomad_Meta(scotomaMax - 1, 4) As Integer

    Public scotomaLA_Meta(scotomaMax - 1, 4) As Integer
    Public scotomaRA_Meta(scotomaMax - 1, 4) As Integer

    ''' <summary>
    ''' The current and old counters for the scotoma and _Meta variants all start at 0.
    ''' </summary>
    Public scotomaCur As Integer = 0
    Public scotomaCur_Meta As Integer = 0
    Public scotomaOld As Integer = 0
    Public scotomaOld_Meta As Integer = 0

    Public minAFeldDim As Double = 0

    Public BruteForcePassWordFile As String = ""

    Public iCaptionHeight As Integer = 0

    Public xmlPrv As String = ""
    Public xmlPub As String = ""

    Public Timer5 As Integer = 0

    ' true: BackColor = black, false = white
    Public FlickerMode As Boolean = False
    Public searchStr As String = ""

    Public howToUseLoginFrm As loginas = loginas.login

    Public ShowTreeviewPerm As Boolean = False
    Public LoadOnTreeviewPermAllowed As Boolean = True
    Public winPadding As Integer = 20

    Public FormBorderWidth As Integer = 0
    Public regPath As String = "HKEY_CURRENT_USER\Software"

    Public FormTitlebarHeight As Integer = 0

    ''' <summary>
    ''' Degrees are converted to radians with pi / 180 before taking the tangent. For AmslerDegree =
    ''' 1.0, this gives tan(0.01745) ≈ 0.017455. The value is computed once, so a later change to
    ''' AmslerDegree leaves tanXdeg unchanged.
    ''' </summary>
    Public tanXdeg As Double = Math.Tan(AmslerDegree * pi / 180.0)

    Public iXdpi As Integer = 0
    Public iYdpi As Integer = 0
    Public ppix As Single = 0.0
    Public ppiy As Single = 0.0

    Public AccFile As String = ""
    Public PatDBFile As String = ""
    Public PatNamesFile As String = ""
    Public ProtocolFile As String = ""
    Public ChatFileIni As String = ""
    Public ChatFileRTF As String = ""

    Public NetTreeviewHasChanged As Boolean = False
    Public TreeviewHasChanged As Boolean = False

    ''' <summary>
    ''' Only the variable is declared here; it is Nothing until a dialog is assigned to it.
    ''' </summary>
    Public SaveDlg As SaveFileDialog
    Public bDistincm As Boolean = True

    ''' <summary>
    ''' Both names are read once from Environment when the module initializes. The second joins the
    ''' domain and the user name with a backslash, for example MYDOMAIN\anna.
    ''' </summary>
    Public CurrentUser As String = Environment.UserName
    Public CurrentUserAndHost As String = Environment.UserDomainName.ToString & "\" & Environment.UserName.ToString

    Public sBackupPath As String = ""

    ''' <summary>
    ''' CardDelay starts equal to MaxPwdCount, the same constant that sizes the Mf arrays below.
    ''' </summary>
    Public CardDelay As Integer = MaxPwdCount

    Public EcoPrint As Boolean = False
    Public escKey As Boolean = False

    ''' <summary>
    ''' jpgExt1 and jpgExt2 are full suffixes that include the plain .jpg extension, so they are
    ''' appended to a base name rather than to a name that already ends in .jpg.
    ''' </summary>
    Public jpgExt1 As String = ".RA.jpg"
    Public jpgExt2 As String = ".02.jpg"
    Public jpgExt As String = ".jpg"

    Public EncFrom As Integer = 0

    Public LANLETRAPort As Integer = 13013

    Public cb3DKeySyncVal As Boolean = True

    Public obererGrenzLimit As Integer = 81
    Public TestEndeLimit As Single = 87.0!
    Public classDiff As Integer = 6
    Public startclassDiff As Integer = 5

    Public maxButtons As Integer = 4
    Public meWidth As Integer = 0
    Public meHeight As Integer = 0
    Public bHeight As Integer = 0
    Public bWidth As Integer = 0

    Public btnWidth As String = ""

    Public StartTInterval As Integer = 30000

    Public MfExtrabutton As Integer = 999
    ''' <summary>
    ''' MfCard_Klassen has MaxPwdCount rows by maxButtons columns (4). maxButtons must stay declared
    ''' above this line. The three one-dimensional arrays below have MaxPwdCount elements, index for
    ''' index with the rows.
    ''' </summary>
    Public MfCard_Klassen(MaxPwdCount - 1, maxButtons - 1) As Byte
    ''' <summary>
    ''' The counter starts at -1, one below the first valid index 0.
    ''' </summary>
    Public MfCardcounter As Integer = -1
    Public MfErgebnisse(MaxPwdCount - 1) As Byte
    Public MfErgebnis_Klassen(MaxPwdCount - 1) As Byte

    Public Mfreakt(MaxPwdCount - 1) As Integer
    Public MfreaktMittel As Integer = 0
    Public MfKlasse0 As Integer = 1
    Public MfKlasse1 As Integer = 2
    Public MfImgX As Integer = 0
    Public MfImgY As Integer = 0

    Public MfResCor As Integer = 9
    Public MfResNo As Integer = 5
    Public MfResErr As Integer = 1

    Public MfcSum As Integer = 0
    Public MfnSum As Integer = 0
    Public MfeSum As Integer = 0
    Public MfFPsum As Integer = 0

    Public MfProBarTicks As Integer = 0
    Public MfresKlasse As Integer = 0

    Public MffalsePositiv As Boolean = False
    Public MfnormalMode As Boolean = True
    Public MfimgNoYStandard As Integer = 1

    ' OS - version
    Public OSVers As Version = Nothing


    ''' <summary>
    ''' The folder is copied from ModLANLETRA.macuFolder1 at initialization; later assignments to
    ''' macuFolder1 do not follow through to this field.
    ''' </summary>
    Public MfusedFolder As String = ModLANLETRA.macuFolder1
    Public MfproBarTimer As New MyProgressBar

    Public minimalMacufixRuns As Integer = 30
    Public minimalMacufixKorrekt As Integer = 5

    Public lCheckDone As Boolean = False

    Public Exp3DAnzeige As Boolean = False

    'Key-Settings
    Public kDown As Keys = Keys.Down
    ''' <summary>
    ''' These are the default navigation keys, using the plain arrow and page keys.
    ''' </summary>
    Public kUp As Keys = Keys.Up
    Public kLeft As Keys = Keys.Left
    Public kRight As Keys = Keys.Right
    Public kPageDown As Keys = Keys.PageDown
    Public kPageUp As Keys = Keys.PageUp

    Public CalcMethod As Integer = 0
    Public CalcMax As Integer = 0

    Public DataOnWebDAV As Boolean = False
    Public WebDAVURL As String = ""
    Public WebDAVPort As Integer = 443

    Public LastPathOCT As String = ""
    Public LastPathLANLETRA As String = ""

    Public immedPatStamm As Boolean = False
    Public HandyPort As String = ""

    ''' <summary>
    ''' A .NET tick is 100 nanoseconds, so one millisecond is 10000 ticks, the same value as
    ''' TimeSpan.TicksPerMillisecond. For example, 5 seconds equals 5000 * 10000 = 50,000,000 ticks.
    ''' </summary>
    Public TicksPerMilliSecond As Long = 10000

    ''' <summary>
    ''' A module's Sub New is its shared constructor. It runs once, before the module is first used,
    ''' after the field initializers above have run. It fills DemoSD with fixed demo patient data
    ''' and sets aktuellesFileFormat to the Char "7".
    ''' </summary>
    Sub New()
        DemoSD.KdNr = "1234567890"
        DemoSD.Vorname = "George"
        DemoSD.NachName = "Michael"
        DemoSD.Plz = "1234567890"
        DemoSD.Ort = "Heaven"
        DemoSD.Salutation = "Mr."
        DemoSD.Title = "Dr."
        DemoSD.Sex = "male"
        DemoSD.Strasse = "Main Street"
        DemoSD.BDay = "01.01.1963"
        DemoSD.EMail = "gm@heavens-gate.com"
        DemoSD.Mobile = "+1 000 000 000"
        DemoSD.Tel = "+1 000 000 001"
        aktuellesFileFormat = "7"c
    End Sub

    ''' <summary>
    ''' The signature matches ThreadExceptionEventHandler, so this can be attached to
    ''' Application.ThreadException. It writes the stack trace and message to the log, passing the
    ''' exception's HResult and Err.Erl alongside, and does not rethrow.
    ''' </summary>
    Public Sub GeneralErrorHandler(ByVal sender As Object, ByVal e As ThreadExceptionEventArgs)
        BasicFunc.WriteLog("GeneralErrorHandler: " & e.Exception.StackTrace.ToString & vbCrLf & e.Exception.Message.ToString, BasicFunc.logmode, e.Exception.HResult, Err.Erl, True)
    End Sub

    ''' <summary>
    ''' Returns the position, within TV.Nodes, of the top-level ancestor of the selected node. A
    ''' node at level 2 is climbed two parents and one at level 1 is climbed one; for example, a
    ''' level-2 node under the third root gives 2. The numbered line labels are what Err.Erl can
    ''' report. The result is 0 for no selection, for levels above 2 and on any exception, so 0 does
    ''' not tell these cases apart from the first root.
    ''' </summary>
    Public Function GetTViewSelectedIndex(ByVal TV As TreeView) As Integer
        Try
            ' With no node selected, the whole lookup is skipped and the function falls through to
            ' the final Return 0.
            If Not IsNothing(TV.SelectedNode) Then
10:             Dim rootNode As TreeNode
20:             If TV.SelectedNode.Level = 2 Then
30:                 rootNode = TV.SelectedNode.Parent.Parent
40:                 Return TV.Nodes.IndexOf(rootNode)
                ElseIf TV.SelectedNode.Level = 1 Then
100:                rootNode = TV.SelectedNode.Parent
110:                Return TV.Nodes.IndexOf(rootNode)
                ElseIf TV.SelectedNode.Level = 0 Then
200:                rootNode = TV.SelectedNode
210:                Return TV.Nodes.IndexOf(rootNode)
                End If
                ' This is reached only for nodes deeper than level 2, which are not climbed and
                ' give 0.
                Return 0
            End If
            Return 0
        Catch ex As Exception
            ' Any exception is logged with its stack trace and message, and the function still
            ' returns 0, so callers never see the exception.
            BasicFunc.WriteLog("ModLANLETRA.GetTViewSelectedIndex: " & ex.StackTrace & vbCrLf & ex.Message, BasicFunc.logmode, ex.HResult, Err.Erl, True)
            Return 0
        End Try
    End Function

End Module
