<Collection("Program")>
Public Class StartTests
    ' The program starts unlicensed: the licence dialog is shown, the key server refuses, and the main
    ' window comes up with its texts, the three program-mode tabs and a new data folder with its ini file.
    <Fact>
    Public Sub StartsUnlicensedWithDataFolderTextsAndTabs()
        Dim frm As Form1 = ProgramStart.Window()
        Assert.False(AvailFunct(0))
        Assert.Contains(ProgramStart.ClosedDialogs, Function(d) d.StartsWith("Serials"))
        Assert.EndsWith("LANLETRA-Dateien\", MyDocFolder)
        Assert.True(File.Exists(Path.Combine(MyDocFolder, "LANLETRA.ini")))
        Assert.False(String.IsNullOrEmpty(SerialHash))
        OnUi(Sub()
                 Assert.Equal(St(91), frm.DateiToolStripMenuItem.Text)
                 Assert.Equal(St(43), frm.myTabButton(0).VerticalText)
                 Assert.True(frm.myTabButton.All(Function(b) b IsNot Nothing AndAlso frm.Controls.Contains(b)))
             End Sub)
    End Sub

    ' An exam given on the command line is what the window shows when the start has ended. The program
    ' is started as its users start it, with the path of an exam saved here; the licence dialog is closed
    ' as a user closes it.
    <Fact>
    Public Sub ExamOnTheCommandLineIsShownWhenTheStartHasEnded()
        Dim frm As Form1 = ProgramStart.Window()
        Dim fiNa As String = OnUi(Function()
                                      Try
                                          ModLANLETRA.AvailFunct(0) = True
                                          frm.initPatient(False, "")
                                          Dim y4 As Integer = AmslerBezierFeldH(5, 3, 1).Y
                                          frm.PicB1.GetType().GetMethod("OnMouseWheel", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic) _
                                              .Invoke(frm.PicB1, {New MouseEventArgs(MouseButtons.None, 1, CInt(5.3 * AFeldBreite), y4, -120)})
                                          Dim f As String = GetProfSaveFileName(frm, True, "Aufruf, Anton", Date.MinValue)
                                          Assert.True(SaveFile(frm, "Aufruf, Anton", f, True, True, "Aufruf, Anton", True, "", False))
                                          Return f
                                      Finally
                                          ModLANLETRA.AvailFunct(0) = False
                                          frm.initPatient(False, "")
                                      End Try
                                  End Function)
        Dim title As String = GetFileName(fiNa, False, "\", False, 0)
        Dim p As Process = Process.Start(New ProcessStartInfo("mono", """" & GetType(Form1).Assembly.Location & """ """ & fiNa & """") With {.UseShellExecute = False})
        Try
            Dim shown As Date = Nothing, giveUp As Date = Now.AddMinutes(3)
            Do While Now < giveUp AndAlso (shown = Nothing OrElse Now < shown.AddSeconds(10))
                ' The start's questions are answered: licence dialog closed, message OK, update No.
                For Each w As String In Xdo("search --onlyvisible --name ^Serials")
                    Xdo("windowactivate --sync " & w & " key alt+F4")
                Next
                For Each w As String In Xdo("search --onlyvisible --name ^(OK|No)$")
                    Xdo("mousemove --window " & w & " 5 5 click 1")
                Next
                If shown = Nothing AndAlso Xdo("search --name """ & title & """").Length > 0 Then shown = Now
                Assert.False(p.HasExited)
                Threading.Thread.Sleep(1000)
            Loop
            Assert.NotEmpty(Xdo("search --name """ & title & """"))
        Finally
            p.Kill()
        End Try
    End Sub

    Private Shared Function Xdo(args As String) As String()
        Dim x As Process = Process.Start(New ProcessStartInfo("xdotool", args) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Dim o As String = x.StandardOutput.ReadToEnd()
        x.WaitForExit()
        Return o.Split({vbLf}, StringSplitOptions.RemoveEmptyEntries)
    End Function
End Class
