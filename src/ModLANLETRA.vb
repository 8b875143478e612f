' Holds program-wide state for ModLANLETRA: shared fields, file and folder name constants,
' key-file suffixes, GDI index constants and one gdi32 import. No procedures run here, so every
' field keeps its type default (Nothing, 0, False, DateTime.MinValue) until other code assigns it,
' and each member is reachable across the project without qualifying it by the module name.
Imports System.IO
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing

Partial Module ModLANLETRA

    ' ReSharper disable InconsistentNaming
#Region "User Functions API"
    ''' <summary>
    ''' The hDC argument is a device context handle, for example one from Graphics.GetHdc, which
    ''' must be given back with ReleaseHdc after the call. The result is the device attribute chosen
    ''' by nIndex.
    ''' </summary>
    Declare Function GetDeviceCaps Lib "gdi32" (ByVal hDC As IntPtr, ByVal nIndex As Integer) As Integer
#End Region
    Public AlignString As StringAlignment
    Public AlignText As HorizontalAlignment
    Public app4eyesPubRSAKey As String
    Public app4eyesPrvRSAKey As String

    ''' <summary>
    ''' New builds one PrintDocument when the module is initialised, and every caller shares it.
    ''' WithEvents lets procedures in ModLANLETRA attach to its events with Handles clauses.
    ''' </summary>
    Public WithEvents printPicture As New PrintDocument
    Private PicBox2Printer As PictureBox

#Region "declarations for AES encryption"


#End Region

    ''' <summary>
    ''' Dateierweiterung für Standarddateien
    ''' </summary>
    Public Const stdFileExt As String = ".akf"

    ''' <summary>
    ''' The leading dot lets the extension be appended directly, as stdFileExt is: "name" &amp;
    ''' macufixExt gives "name.ak1".
    ''' </summary>
    Public Const macufixExt As String = ".ak1"
    ''' <summary>
    ''' MacuFix files directory, new for LANLETRA V 03.0.10.1
    ''' </summary>
    Public Const macuFolder1 As String = "MacuFix1b\"
    ''' <summary>
    ''' MacuFix files directory, horizontal images
    ''' </summary>
    Public Const macuFolder1h As String = "MacuFix1h\"
    ''' <summary>
    ''' MacuFix files directory, vertical images
    ''' </summary>
    Public Const macuFolder1v As String = "MacuFix1v\"

    Public NetDateTime As DateTime

    Public ScreenDim As Point
    Public mygraphics As Graphics

    Public aktuellesFileFormat As Char

#Region "Variable icon for SNK notations"
    ''' <summary>
    ''' Array fields stay Nothing until ReDim or assignment, so reading Length or an element before
    ''' that throws a NullReferenceException.
    ''' </summary>
    Public UpdateFinas() As String ' Liste der zum Update an gewählten/betroffenen 
#End Region
    Public Patienten() As String

#Region "Name field autocompletion"
#End Region


#Region "Declarations Nr 1"


#Region "API Declarations"
    ''' <summary>
    ''' Index values for GetDeviceCaps under the GDI definitions: the PHYSICALOFFSET pair gives
    ''' printer margins in device units, HORZRES and VERTRES the printable size in pixels, and
    ''' HORZSIZE and VERTSIZE the physical size in millimetres.
    ''' </summary>
    Private Const PHYSICALOFFSETX As Int32 = 112
    Private Const PHYSICALOFFSETY As Int32 = 113
    Private Const HORZRES As Int32 = 8
    Private Const VERTRES As Int32 = 10
    Private Const HORZSIZE As Int32 = 4
    Private Const VERTSIZE As Int32 = 6
    Private Const logAdd As Double = 1.0001
#End Region

#Region "Declarations Nr 2"

    ''' <summary>
    ''' This field is declared without WithEvents, so its events can only be hooked with AddHandler,
    ''' and it stays Nothing until a watcher is created.
    ''' </summary>
    Public watchfolder As FileSystemWatcher
#End Region

#Region "Declarations Nr 3"

#Region "Customer Version"
#End Region

#End Region

#Region "ScotomColors"

#End Region

#Region "Print labels description"
#End Region

    Public addDataLevel As Int32

#Region "declarations for Language Tool"

#End Region
#Region "languages variables"

#End Region

#Region "declarations for sending smtp Mail"
    Public Const minOSVer As String = "06.2.5000.0"
    Public Const lWinOSThres As Int64 = 640000
#End Region

#Region "RSA_AES Declarations: declarations for RSA / AES encryption"

    ' Funktionen hier aufführen: eigentlich immer eins pro Programmteil.
#End Region

#Region "Dropbox transfer options, import"

#End Region

#Region "MailImport"
#End Region

#Region "WorkingFile"
#End Region

#Region "Sys variables"
#End Region

#Region "declaration password encrytion"
#End Region

#Region "Updates gegenprüfen auf Server"

#End Region

#Region "Provider E-Mail Einstellungen"
#End Region

    Public app4eyesURL As String
#Region "Amsler-Scotomexport Wizard URL"
#End Region
#Region "MacuFix-Test Wizard URL"
#End Region

#Region "Ping URL"
#End Region

#Region "Templates"

#End Region


    ''' <summary>
    ''' An event declared in a Module can be raised only from code inside ModLANLETRA. Other code can
    ''' only add or remove handlers.
    ''' </summary>
    Public Event MeinEvent As MeinEventEventHandler

    Public addData3() As String
    Public addData99() As String

#Region "Globals for debug/download/..."
#End Region

#Region "Password check situation"
#End Region
#Region "Autosave"
#End Region

#Region "Mouse Parameters"
#End Region

#Region "Global .. Updates"

#End Region

#Region "Activate Automatic Maiil Import by time"

#End Region

    ''' <summary>
    ''' A Pen holds a GDI object, so whichever code assigns a new pen here decides when the old one
    ''' is disposed.
    ''' </summary>
    Public myBezPen As Pen
    Public myBezPenFat As Pen

#Region "Device - LightSpeed - HSF"
#End Region

#Region " App4Eyes"
    ''' <summary>
    ''' The suffixes are appended to a base name to form key file names: "abc" &amp; SSuffix gives
    ''' "abc01.key", and "abc" &amp; PSuffix gives "abc11.key".
    ''' </summary>
    Public Const SSuffix As String = "01.key"
    Public Const PSuffix As String = "11.key"

    Public MailPro() As String

#End Region

#Region "END Entwickler Versions nummer für die ini Datei"
#End Region

#Region "Onscreen Keyboard Environment"
#End Region

#Region "Preview Zoom checking mouse pointer"

    Public CalibP2 As Point
    Public CalibReferenzPunkt As Point

#End Region

#Region "Treeview import mail handling"
#End Region

#Region "Netzwerkeinstellungen"

#End Region

    Public randomLineType As Boolean

    Public StdBackgroundCol As System.Drawing.Color
    Public StdBackgroundColTreeView As System.Drawing.Color

    Public Const scotomMin As Int32 = 2

#Region "Konstanten für Zeichnen des Scotoms"

#End Region
#Region "Initmyamdaft sub related variables"
#End Region

    Public IComeFrom As IComeFromCtrl

#Region "Deklarationen für die am häufigsten aufgerufenen Funktionen"
    Public StammDatenFile As String ' Enthält den originalen Dateinamen, wenn die Datei im Netzwerk kopiert wurde

#End Region

    Public bAutoLogin As Boolean

#Region "Abstand Output in mm and D(egree)"
#End Region

#Region "Flicker"

#End Region

    Public Picb1Bitmap As Bitmap

    ''' <summary>
    ''' cls Kürzel für Resourceen
    ''' </summary>
    Public clsCryptsMsg As String
    ' ReSharper restore InconsistentNaming

#Region "Diverse globals, variablen, constanten"
#End Region

#Region "Werbung..."
#End Region

    ''' <summary>
    ''' If the reader and writer are both built over TViewFS, they share its Position, so a write
    ''' moves the point where the next read starts.
    ''' </summary>
    Public TViewBW As BinaryWriter
    Public TViewBR As BinaryReader
    Public TViewFS As FileStream
    Public TViewLastrec As Int32

#Region "Initmyamdaft sub related variables"

#End Region


#End Region

#Region "Declarations Nr 4"

    Public Const minAFeldDimV As Double = 0.26


    Public Const MaxPwdCount As Int32 = 1000


    Public ScSize As Point
#End Region

#Region "App4eyes Initialisation test"
#End Region
#Region "Flicker Test"
#End Region


#Region "Declarations Nr 5"

#End Region
#Region "Treeview Permission for Customer"
#End Region

    Public winBorderSize As Size


    ''' <summary>
    ''' The value has seven decimal places. As an example, 90 * pi / 180 gives 1.5707963.
    ''' </summary>
    Public Const pi As Double = 3.1415926

    ''' <summary>
    ''' Divide by this constant to turn centimetres into inches: 10 / 2.54 ≈ 3.937.
    ''' </summary>
    Public Const cm1Zoll As Double = 2.54   ' 2.54 cm = 1 inch (1 Zoll)

#Region "enthält bei jeder VB-Installation die ppix und ppiy Werte für diese Installation"
#End Region
#Region "File for Medication, Patient Details etc.:  enthält auch JPG-Verzeichniss etc."
#End Region

#Region " Eigenschaften des PB1 GrafikFeldes für das Zeichnen der Innen/Außen-Punkte, Vollbild-Modus etc."
    Public GrafikInformation As String()
#End Region
#Region "Verschiedene Extensions für Grafiken"
    ''' <summary>
    ''' Chr(34) is the double-quote character. Because it is a compile-time Char constant, it can be
    ''' concatenated around a value to quote it: JSONDeli &amp; "x" &amp; JSONDeli gives "x" in
    ''' quotes.
    ''' </summary>
    Public Const JSONDeli As Char = Chr(34)

#End Region

#Region "Encrypt or Decrypt File parameters"
#End Region
#Region "Amsler Server"
#End Region
#Region "Limit for Diag. Patternart details"
#End Region

#Region "Class Dimensions"
    Public Const wWidAdd As Int32 = 120
    Public Const wHeiAdd As Int32 = 50
#End Region

#Region "Verzögerung bis zum Start des Timers"
#End Region

#Region "Macufix Tests laden"
#End Region

#Region "Muss fest bleiben, weil in Datei compoiniert"
#End Region

#Region "Auswertung des Macufix, wieviele korrekt,..."

    Public MfcmbResultsFina() As String
#End Region

#Region "RA/LA Ausprägungshäufigkeiten in einer Grafik darstellen"
    Public cmbResultsFinaMacufix() As String
#End Region

    Public DemoSD As StammPatDataStrk

#Region "Demo Darstellung 3D/2D Ansicht"
#End Region
#Region "Key bindings globals"
#End Region
#Region "Calctest & httpreturn methods"
#End Region
#Region "right to left languages"
    ''' <summary>
    ''' These constants alias the RightToLeft enum values, so they can be assigned straight to a
    ''' control's RightToLeft property.
    ''' </summary>
    Public Const r2lyes As RightToLeft = RightToLeft.Yes
    Public Const r2lno As RightToLeft = RightToLeft.No
#End Region

#Region "Data are kept on a webserivce = true or local folder = false"
#End Region


#Region "LastPath for Open OCT"
#End Region
#Region "LastPath for Open LANLETRA if not App4Eyes"
#End Region

#Region "oldind new ones if new patinfo available"

    Public oldInd As LANLETRAIndicies
#End Region

End Module
