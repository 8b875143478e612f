Imports System.Drawing.Printing
Imports System.Globalization
Imports System.IO
Imports Microsoft.Win32

Partial Public Module BasicFunc

#Region "Globals"
    ''' <summary>
    ''' Set to stop a running loop (tree update, download, MacuFix run); each loop resets it.
    ''' </summary>
    Public Abbruch As Boolean = False
    ''' <summary>
    ''' Version of the operating system as one number, see GetOSVersion.
    ''' </summary>
    Public lWinOs As Long = 0
    ''' <summary>
    ''' Culture of the birthday field in StammPat.
    ''' </summary>
    Public cult As CultureInfo = CultureInfo.CurrentCulture
    ''' <summary>
    ''' Printer chosen in the settings or in frmParameter; empty means the default printer.
    ''' </summary>
    Public SelPrinter As String = ""
    ''' <summary>
    ''' Page size chosen in frmParameter, as "Name (Height x Width)".
    ''' </summary>
    Public SelPrinterPageSize As String = ""

    Public Const VK_ESCAPE As Integer = &H1B
    Public Const vbKeyEscape As Integer = &H1B
    Public Const REG_BINARY As Integer = 3

    Public Enum ArbeiteMit
        Lesen = 1
        Schreiben = 3
    End Enum

    Public Enum USER_Infos
        BenutzerName = 0
    End Enum

    ''' <summary>
    ''' Mode of GetTextFile2Array: enc_aes decrypts the file with the key given (the value the
    ''' other callers pass as 8).
    ''' </summary>
    Public Enum enumEncryption
        enc_aes = 8
    End Enum

    ''' <summary>
    ''' There is no system mouse speed on X11: the value the program sets is kept here and read
    ''' back. 10 is the middle of the 1 to 20 scale.
    ''' </summary>
    Private curMouseSpeed As Double = 10
#End Region

#Region "Wait, time"
    ''' <summary>
    ''' Blocks the calling thread for ms milliseconds.
    ''' </summary>
    Public Sub Pause(ByVal ms As Integer)
        Threading.Thread.Sleep(Math.Max(ms, 0))
    End Sub

    ''' <summary>
    ''' Waits ms milliseconds while the window keeps handling its events.
    ''' </summary>
    Public Sub Pause2(Optional ByVal ms As Integer = 100)
        Dim sw As Stopwatch = Stopwatch.StartNew()
        Do
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop While sw.ElapsedMilliseconds < ms
    End Sub

    Public Function GetTickCount() As Integer
        Return Environment.TickCount
    End Function

    ''' <summary>
    ''' Milliseconds in Einheit: 0 seconds, 1 milliseconds, 2 minutes; two decimals.
    ''' </summary>
    Public Function ticks2Sec(ByVal ticks As Long, Optional ByVal Einheit As Integer = 0) As Double
        Select Case Einheit
            Case 1
                Return ticks
            Case 2
                Return Math.Round(ticks / 60000, 2)
            Case Else
                Return Math.Round(ticks / 1000, 2)
        End Select
    End Function
#End Region

#Region "Keys"
    ''' <summary>
    ''' Holds the state of the ordinary keys (Windows Forms tells only the modifier keys and the
    ''' mouse buttons): down now, and pressed since the last query, as GetAsyncKeyState did.
    ''' </summary>
    Private Class KeyStateFilter
        Implements IMessageFilter
        Public ReadOnly Down(255) As Boolean
        Public ReadOnly Pressed(255) As Boolean

        Public Function PreFilterMessage(ByRef m As Message) As Boolean Implements IMessageFilter.PreFilterMessage
            Dim k As Integer = m.WParam.ToInt32() And &HFF
            Select Case m.Msg
                Case &H100, &H104 ' WM_KEYDOWN, WM_SYSKEYDOWN
                    Down(k) = True
                    Pressed(k) = True
                Case &H101, &H105 ' WM_KEYUP, WM_SYSKEYUP
                    Down(k) = False
            End Select
            Return False
        End Function
    End Class

    Private ReadOnly KeyState As KeyStateFilter = AddKeyFilter()

    Private Function AddKeyFilter() As KeyStateFilter
        Dim f As New KeyStateFilter
        Application.AddMessageFilter(f)
        Return f
    End Function

    ''' <summary>
    ''' True while the key is down or when it was pressed since the last query of that key.
    ''' </summary>
    Public Function GetAsyncKeyState_(ByVal vKey As Integer) As Boolean
        Select Case vKey
            Case Keys.ControlKey, Keys.LControlKey, Keys.RControlKey
                Return (Control.ModifierKeys And Keys.Control) = Keys.Control
            Case Keys.ShiftKey, Keys.LShiftKey, Keys.RShiftKey
                Return (Control.ModifierKeys And Keys.Shift) = Keys.Shift
            Case Keys.Menu, Keys.LMenu, Keys.RMenu
                Return (Control.ModifierKeys And Keys.Alt) = Keys.Alt
            Case Keys.LButton
                Return (Control.MouseButtons And MouseButtons.Left) = MouseButtons.Left
            Case Keys.RButton
                Return (Control.MouseButtons And MouseButtons.Right) = MouseButtons.Right
            Case Keys.MButton
                Return (Control.MouseButtons And MouseButtons.Middle) = MouseButtons.Middle
        End Select
        Dim k As Integer = vKey And &HFF
        Dim ret As Boolean = KeyState.Down(k) Or KeyState.Pressed(k)
        KeyState.Pressed(k) = False
        Return ret
    End Function

    ''' <summary>
    ''' Forgets the keys pressed so far.
    ''' </summary>
    Public Sub ClearKeyBuffer()
        Array.Clear(KeyState.Pressed, 0, KeyState.Pressed.Length)
    End Sub

    ''' <summary>
    ''' The modifier key held down: "CTRL", "SHIFT", "AALT" (Alt) or "". Ctrl wins over the
    ''' others. With bAsync the key state now, else the state of the last key message: Windows
    ''' Forms has one state for both.
    ''' </summary>
    Public Function WinKey(Optional ByVal bAsync As Boolean = True) As String
        Dim m As Keys = Control.ModifierKeys
        If (m And Keys.Control) = Keys.Control Then Return "CTRL"
        If (m And Keys.Shift) = Keys.Shift Then Return "SHIFT"
        If (m And Keys.Alt) = Keys.Alt Then Return "AALT"
        Return ""
    End Function

    ''' <summary>
    ''' Handle of the active form of this program, IntPtr.Zero when none is active.
    ''' </summary>
    Public Function GetActiveWindow() As IntPtr
        If Form.ActiveForm Is Nothing Then Return IntPtr.Zero
        Return Form.ActiveForm.Handle
    End Function
#End Region

#Region "Mouse, screen"
    Public Sub setMouseSpeed(ByVal Speed As Double)
        curMouseSpeed = Speed
    End Sub

    Public Function getMouseSpeed() As Double
        Return curMouseSpeed
    End Function

    ''' <summary>
    ''' Puts the mouse pointer on the screen point x, y.
    ''' </summary>
    Public Sub SetCursorPos(ByVal x As Integer, ByVal y As Integer)
        Cursor.Position = New Point(x, y)
    End Sub

    Public Sub SetMousePosition(ByVal x As Integer, ByVal y As Integer)
        SetCursorPos(x, y)
    End Sub

    ''' <summary>
    ''' System metric nIndex; 4 (SM_CYCAPTION) is the height of a window's title bar.
    ''' </summary>
    Public Function GetSystemMetrics(ByVal nIndex As Integer) As Integer
        Select Case nIndex
            Case 4
                Return SystemInformation.CaptionHeight
            Case Else
                Return 0
        End Select
    End Function

    ''' <summary>
    ''' Width (X) and height (Y) of the screen that shows frm.
    ''' </summary>
    Public Function ScreenSize(ByVal frm As Form) As Point
        Dim r As Rectangle = Screen.FromControl(frm).Bounds
        Return New Point(r.Width, r.Height)
    End Function

    ''' <summary>
    ''' Index in Screen.AllScreens of the screen with the largest area. A valid index in
    ''' ScreenNo is returned as it is.
    ''' </summary>
    Public Function GetBiggestScreen(Optional ByVal ScreenNo As Integer = -2) As Integer
        Dim scr() As Screen = Screen.AllScreens
        If ScreenNo >= 0 And ScreenNo < scr.Length Then Return ScreenNo
        Dim best As Integer = 0
        For i As Integer = 1 To scr.Length - 1
            If scr(i).Bounds.Width * scr(i).Bounds.Height > scr(best).Bounds.Width * scr(best).Bounds.Height Then best = i
        Next
        Return best
    End Function

    ''' <summary>
    ''' Clips rect to the bitmap; False when nothing of it lies on the bitmap.
    ''' </summary>
    Public Function Adjust_Rect(ByVal bm As Bitmap, ByRef rect As Rectangle) As Boolean
        rect = Rectangle.Intersect(rect, New Rectangle(0, 0, bm.Width, bm.Height))
        Return rect.Width > 0 And rect.Height > 0
    End Function

    ''' <summary>
    ''' Gives dest the aspect ratio of src, shrinking it around its centre; False when one of
    ''' them is empty.
    ''' </summary>
    Public Function Zoom_Rect(ByVal src As Rectangle, ByRef dest As Rectangle) As Boolean
        If src.Width <= 0 Or src.Height <= 0 Or dest.Width <= 0 Or dest.Height <= 0 Then Return False
        Dim f As Double = Math.Min(dest.Width / src.Width, dest.Height / src.Height)
        Dim w As Integer = CInt(src.Width * f), h As Integer = CInt(src.Height * f)
        dest = New Rectangle(dest.X + (dest.Width - w) \ 2, dest.Y + (dest.Height - h) \ 2, w, h)
        Return True
    End Function

    ''' <summary>
    ''' True when an input device of the machine is a touch screen (input property DIRECT).
    ''' </summary>
    Public Function TouchScreenAvail() As Boolean
        Try
            If Not File.Exists("/proc/bus/input/devices") Then Return False
            For Each line As String In File.ReadAllLines("/proc/bus/input/devices")
                If line.StartsWith("B: PROP=") Then
                    If (Convert.ToInt64(line.Substring(8).Trim, 16) And 2) = 2 Then Return True
                End If
            Next
        Catch ex As Exception
            WriteLog("BasicFunc.TouchScreenAvail: " & ex.Message, logmode, 0, 0, True)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Draws an item of an owner-drawn combo box in foreCol on backCol (Empty: the usual
    ''' colours); an empty box shows Hint in grey.
    ''' </summary>
    Public Sub ComboBoxColor(ByVal cmb As ComboBox, ByVal sender As Object, ByVal e As DrawItemEventArgs, ByVal foreCol As Color, ByVal backCol As Color, ByVal Hint As String)
        Try
            Dim txt As String = Hint
            Dim fc As Color = SystemColors.GrayText
            If e.Index >= 0 Then
                txt = cmb.GetItemText(cmb.Items(e.Index))
                fc = If(foreCol.IsEmpty, e.ForeColor, foreCol)
            End If
            Using b As New SolidBrush(If(backCol.IsEmpty Or (e.State And DrawItemState.Selected) = DrawItemState.Selected, e.BackColor, backCol))
                e.Graphics.FillRectangle(b, e.Bounds)
            End Using
            TextRenderer.DrawText(e.Graphics, txt, cmb.Font, e.Bounds, fc, TextFormatFlags.Left Or TextFormatFlags.VerticalCenter)
            e.DrawFocusRectangle()
        Catch ex As Exception
            WriteLog("BasicFunc.ComboBoxColor: " & ex.Message, logmode, 0, 0, True)
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors every item of the menu, its submenus included, for right-to-left languages.
    ''' </summary>
    Public Sub SetMenuStripItem(ByVal ms As ToolStrip, ByVal r2l As Boolean)
        For Each it As ToolStripItem In ms.Items
            SetMenuItemR2L(it, r2l)
        Next
    End Sub

    Private Sub SetMenuItemR2L(ByVal it As ToolStripItem, ByVal r2l As Boolean)
        it.RightToLeft = If(r2l, RightToLeft.Yes, RightToLeft.No)
        If TypeOf it Is ToolStripDropDownItem Then
            For Each sub1 As ToolStripItem In CType(it, ToolStripDropDownItem).DropDownItems
                SetMenuItemR2L(sub1, r2l)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Shows the grid as CheckBox2 says: dark lines on a light ground when checked. Outside
    ''' printing the state is kept for the eye shown (saved with the exam).
    ''' </summary>
    Public Sub InversColor()
        Dim inv As Boolean = Form1.CheckBox2.Checked
        If inv <> MerkInversView Then
            Dim c As Color = bkcol
            bkcol = focol
            focol = c
            MerkInversView = inv
        End If
        If Not printActive Then
            If Form1.RA.Checked Then CurrentInversStateRA = inv Else CurrentInversStateLA = inv
        End If
        Form1.PicB1.BackColor = bkcol
        Form1.PicB1.Invalidate()
    End Sub

    ''' <summary>
    ''' Folder chosen by the user, "" when cancelled.
    ''' </summary>
    Public Function BrowseForFolder(ByVal Title As String) As String
        Using fb As New FolderBrowserDialog
            fb.Description = Title
            If fb.ShowDialog() = DialogResult.OK Then Return fb.SelectedPath
        End Using
        Return ""
    End Function
#End Region

#Region "System"
    ''' <summary>
    ''' The OS version as one number: major, minor and build written one after the other, e.g.
    ''' 6.3.9600 gives 639600 and 10.0.19045 gives 10019045. OSName gets the version text.
    ''' Off Windows (Mono) the version is the kernel's, which the Windows thresholds (lWinOSThres,
    ''' 10000000) would take for an old Windows: there it counts as the first Windows 10, 10.0.10240.
    ''' </summary>
    Public Function GetOSVersion(ByRef OSName As Object) As Long
        Dim v As Version = Environment.OSVersion.Version
        If Environment.OSVersion.Platform <> PlatformID.Win32NT Then v = New Version(10, 0, 10240)
        OSName = Environment.OSVersion.VersionString
        Return CLng(v.Major & v.Minor & Math.Max(v.Build, 0))
    End Function

    ''' <summary>
    ''' True when another process of this program (or of ProcName) runs on this machine.
    ''' </summary>
    Public Function isInstanceRunning(ByVal ProcName As String) As Boolean
        Try
            Dim me1 As Process = Process.GetCurrentProcess()
            If ProcName.Length = 0 Then ProcName = me1.ProcessName
            For Each p As Process In Process.GetProcessesByName(ProcName)
                If p.Id <> me1.Id Then
                    WriteLog("BasicFunc.isInstanceRunning: " & ProcName & " runs already (" & p.Id & ")", 0, 0, 0, True)
                    Return True
                End If
            Next
        Catch ex As Exception
            WriteLog("BasicFunc.isInstanceRunning: " & ex.Message, logmode, 0, 0, True)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Serial number of the main board, else the machine's product UUID, else "".
    ''' </summary>
    Public Function GetMBSerialNumber() As String
        For Each f As String In {"/sys/class/dmi/id/board_serial", "/sys/class/dmi/id/product_uuid"}
            Try
                Dim s As String = File.ReadAllText(f).Trim
                If s.Length > 0 Then Return s
            Catch ex As Exception
                ' not there or not readable: the next source
            End Try
        Next
        Return ""
    End Function

    ''' <summary>
    ''' UUID (serial) of the file system mounted at / as udev recorded it, "" when it has none.
    ''' With bLog the value is written to the log.
    ''' </summary>
    Public Function rtvVolumeInformation(Optional ByVal bLog As Boolean = False) As String
        Dim ret As String = ""
        Try
            ' /proc/self/mountinfo: "id parent major:minor root mountpoint ..."
            For Each line As String In File.ReadAllLines("/proc/self/mountinfo")
                Dim p() As String = line.Split(" "c)
                If p.Length > 4 AndAlso p(4) = "/" AndAlso File.Exists("/run/udev/data/b" & p(2)) Then
                    For Each u As String In File.ReadAllLines("/run/udev/data/b" & p(2))
                        If u.StartsWith("E:ID_FS_UUID=") Then ret = u.Substring(13)
                    Next
                End If
            Next
        Catch ex As Exception
            WriteLog("BasicFunc.rtvVolumeInformation: " & ex.Message, logmode, 0, 0, True)
        End Try
        If bLog Then WriteLog("Volume serial: " & ret, 0, 0, 0, True)
        Return ret
    End Function

    ''' <summary>
    ''' Two-letter code of the user's country (e.g. "DE"), "" when the culture names none.
    ''' </summary>
    Public Function GetLocalCountry() As String
        Try
            Dim c As CultureInfo = CultureInfo.CurrentCulture
            If c.IsNeutralCulture Or c.Name.Length = 0 Then Return ""
            Return New RegionInfo(c.Name).TwoLetterISORegionName
        Catch ex As Exception
            WriteLog("BasicFunc.GetLocalCountry: " & ex.Message, logmode, 0, 0, True)
            Return ""
        End Try
    End Function
#End Region

#Region "Registry"
    ''' <summary>
    ''' Reads or writes the value Name under hKey\SubKey (hKey as the Windows hive number, e.g.
    ''' &amp;H80000001 for the current user; Mono keeps the registry in files). RegTyp REG_BINARY
    ''' stores the text as its bytes in the code page codepg, any other type as text. Lesen gives
    ''' the value or "" when there is none; Schreiben writes Wert and gives the value then
    ''' stored.
    ''' </summary>
    Public Function wrkRegEntry(ByVal hKey As Integer, ByVal SubKey As String, ByVal Name As String, ByVal RegTyp As Integer,
                                ByVal Aktion As ArbeiteMit, ByVal Wert As String) As String
        Try
            Using root As RegistryKey = RegistryKey.OpenBaseKey(CType(hKey, RegistryHive), RegistryView.Default)
                If Aktion = ArbeiteMit.Schreiben Then
                    Using k As RegistryKey = root.CreateSubKey(SubKey)
                        If RegTyp = REG_BINARY Then
                            k.SetValue(Name, TextString2ByteArray(Wert, codepg), RegistryValueKind.Binary)
                        Else
                            k.SetValue(Name, Wert, RegistryValueKind.String)
                        End If
                    End Using
                End If
                Using k As RegistryKey = root.OpenSubKey(SubKey)
                    If k Is Nothing Then Return ""
                    Dim v As Object = k.GetValue(Name)
                    If v Is Nothing Then Return ""
                    If TypeOf v Is Byte() Then
                        If CType(v, Byte()).Length = 0 Then Return ""
                        Return ByteArray2TextString(CType(v, Byte()), 1, codepg)
                    End If
                    Return v.ToString
                End Using
            End Using
        Catch ex As Exception
            WriteLog("BasicFunc.wrkRegEntry: " & SubKey & "\" & Name & ": " & ex.Message, logmode, 0, 0, True)
            Return ""
        End Try
    End Function
#End Region

#Region "Printer"
    ''' <summary>
    ''' True when a printer of that name is installed.
    ''' </summary>
    Public Function SelPrinterExist(ByVal PrinterName As String) As Boolean
        For Each p As String In PrinterSettings.InstalledPrinters
            If String.Equals(p, PrinterName, StringComparison.OrdinalIgnoreCase) Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Index of the paper size PaperName among those of SelPrinter (the default printer when
    ''' empty): the exact name with Exact, else the first name that begins with it. 0 (the first
    ''' size) when none fits.
    ''' </summary>
    Public Function SelPrinterPageSizesExist(ByVal PaperName As String, Optional ByVal Exact As Boolean = False) As Integer
        Try
            Dim ps As New PrinterSettings
            If SelPrinter.Length > 0 Then ps.PrinterName = SelPrinter
            For i As Integer = 0 To ps.PaperSizes.Count - 1
                Dim n As String = ps.PaperSizes(i).PaperName
                If String.Equals(n, PaperName, StringComparison.OrdinalIgnoreCase) Or
                   (Not Exact And n.StartsWith(PaperName, StringComparison.OrdinalIgnoreCase)) Then Return i
            Next
            WriteLog("BasicFunc.SelPrinterPageSizesExist: no " & PaperName & " on " & ps.PrinterName, logmode, 0, 0, True)
        Catch ex As Exception
            WriteLog("BasicFunc.SelPrinterPageSizesExist: " & ex.Message, logmode, 0, 0, True)
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Name of the default printer, "" when there is none.
    ''' </summary>
    Public Function GetDefaultPrinter() As String
        Dim ps As New PrinterSettings
        If ps.IsValid Then Return ps.PrinterName
        Return ""
    End Function

    ''' <summary>
    ''' Makes the installed printer PrinterName the user's default printer (CUPS, lpoptions -d).
    ''' Driver and Port are not needed there. False when it is not installed or not set.
    ''' </summary>
    Public Function SetDefaultPrinter(ByVal PrinterName As String, Optional ByVal Driver As String = "", Optional ByVal Port As String = "") As Boolean
        If Not SelPrinterExist(PrinterName) Then Return False
        Try
            Using p As Process = Process.Start(New ProcessStartInfo("lpoptions", "-d """ & PrinterName & """") With {.UseShellExecute = False, .RedirectStandardOutput = True})
                p.StandardOutput.ReadToEnd()
                p.WaitForExit()
                Return p.ExitCode = 0
            End Using
        Catch ex As Exception
            WriteLog("BasicFunc.SetDefaultPrinter: " & ex.Message, logmode, 0, 0, True)
            Return False
        End Try
    End Function
#End Region

End Module
