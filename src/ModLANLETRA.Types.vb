' Holds plain structures, enums and one delegate that other parts of the module share. None of
' them carries logic, so callers fill and read their fields directly.
Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports WindowsApplication1.BasicFunc
Imports WindowsApplication1.ModLANLETRA
Imports System.Runtime.CompilerServices
Imports System.Net.NetworkInformation
Imports System.Math
Imports System.Web

Partial Module ModLANLETRA

    Public Structure POINTAPI
        Dim X As Integer
        Dim Y As Integer
    End Structure

    ''' <summary>
    ''' Numbering starts at 4, so a DInterval cast from 0 to 3 has no named member.
    ''' </summary>
    Public Enum DInterval
        sekunden = 4
        minuten = 5
        stunde = 6
        tag = 7
        monat = 8
        jahr = 9
    End Enum

    Public Enum Eye
        none = 0 'ohne Spezifikation, beide
        Right = 1 'rechts
        Left = 2 'links
    End Enum

    ''' <summary>
    ''' Form1 and PicB1 have no explicit values, so they follow Null = 0 and become 1 and 2.
    ''' </summary>
    Public Enum IComeFromCtrl
        Null = 0
        Form1       ''Ich bin im form
        PicB1       ''Ich liegt in der Picturebox
    End Enum

    Public Structure TreeViewRecord
        Dim PatName As String
        Dim PatVorname As String
        Dim PatKey As String
        Dim MessDate As Date
        ''' <summary>
        ''' This field is Int16 rather than the Eye enum, so comparing it with Eye members needs a
        ''' conversion.
        ''' </summary>
        Dim Eye As Int16
        Dim MetaGes As Double
        Dim MetaD As Double
        Dim MetaE As Double
        Dim MetaA As Double

        Dim Scotom As Double
        Dim ScotomEps As Double
        Dim ScotomA As Double

        Dim Spacing As Double
        Dim FileName As String
        Dim Remark As String
    End Structure

    Public Structure StammPatDataStrk
        Dim KdNr As String          '=EncPatNr
        Dim Salutation As String    'Anrede
        Dim Title As String
        Dim Vorname As String
        Dim NachName As String
        Dim BDay As String          '="Geburtsdatum" Format("dd.MM.yyyy");
        Dim Sex As String           ' m/f
        Dim Strasse As String
        Dim Plz As String
        Dim Ort As String
        Dim EMail As String
        Dim Tel As String
        Dim Mobile As String
        Dim deleted As Boolean
        Dim reminderlevel As Integer   'aus GetpatData/UserData ersetzt
    End Structure

    ''' <summary>
    ''' The RA and LA groups mirror each other field for field, with five values each.
    ''' </summary>
    Public Structure LANLETRAIndicies
        Dim SumIndexRA As Double
        Dim dIndexRA As Double
        Dim eIndexRA As Double
        Dim aIndexRA As Double
        Dim scotomaIndexRA As Double

        Dim SumIndexLA As Double
        Dim dIndexLA As Double
        Dim eIndexLA As Double
        Dim aIndexLA As Double
        Dim scotomaIndexLA As Double
    End Structure

    ''' <summary>
    ''' A loginas variable that is never assigned equals login, because login is 0.
    ''' </summary>
    Public Enum loginas
        login = 0
        chgPwd = 1
        newPwd = 2
        chgDatafolder = 3
        set1stPwd = 4
    End Enum

    '+++ form remote ++++
    Public Enum NotePadUses
        ''' <summary>
        ''' The values are not contiguous (1 to 7, then 10, 30 and 99), so an integer such as 8 maps
        ''' to no named use.
        ''' </summary>
        ReminderTemplate = 1 ' RichTextBox1, npFileName ist die verwendete Template-Datei 
        TrendTemplate = 2 'Bsp:RichTextBox1, und npFileName ist die verwendete Template-Datei
        InvitationTemplate = 3
        EMailTemplate = 4
        EncryptedFiles = 5 'encrypted files, context 
        SMSTemplate = 6
        EMailRepTemplate = 7
        OutputBox = 10
        Chat = 30
        InputBox = 99
    End Enum

    Public Enum ProgramMode
        ''' <summary>
        ''' A new ProgramMode variable defaults to none, since none is 0.
        ''' </summary>
        none = 0
        LANLETRA = 1
        Skotom = 2
        MacuFix = 3
    End Enum

    ''' <summary>
    ''' Any Sub that takes one String and returns nothing matches this delegate.
    ''' </summary>
    Public Delegate Sub MeinEventEventHandler(irgendwas As String)

    Public Enum SmoothModes
        HighQuality = 9
        AntiAlias = 5
        HighSpeed = 3
        none = 2
        ''' <summary>
        ''' An uninitialised SmoothModes variable equals invalid, because enum defaults are 0.
        ''' </summary>
        invalid = 0
    End Enum
End Module
