' Needs the stand-ins of stubs/start-devices.sh (distance sensor, GSM modem, CUPS printer PDF).
Public Class DevicesTests
    Private Const DevDir As String = "/var/lib/lanletra-stubs/devices/"
    Private Const SensorPort As String = "/dev/ttyUSB90"
    Private Const ModemPort As String = "/dev/ttyACM90"

    ' The search thread finds the sensor (not the modem, asked first), tells the window
    ' through [System] DevComPort, and the reading comes in the unit shown.
    <Fact>
    Public Sub DistanceSensorIsFoundAndRead()
        localinifile = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".ini")
        File.WriteAllText(DevDir & "distance_mm", "523")
        sDistComPort = ""
        thrDistGetDev()
        Assert.Equal(SensorPort, sDistComPort)
        Assert.True(CBool(ReadFromIniFile(localinifile, "System", "DevComPort", "false", IniRetVal.Logisch, "", 0)))

        bDistincm = True
        Assert.Equal(52.3, clsUSB.GetDistance(sDistComPort, 5), 3)
        bDistincm = False
        Assert.Equal(52.3 / 2.54, clsUSB.GetDistance(sDistComPort, 1), 3)
        bDistincm = True
        ' A port without the sensor gives no reading.
        Assert.False(clsUSB.isDistanceDevAvail(ModemPort, 1))
        Assert.Equal(0.0, clsUSB.GetDistance(ModemPort, 1))
    End Sub

    ' The modem port offered by the settings is in the port list, and the AT dialogue of
    ' clsSMSCom hands the message to the modem.
    <Fact>
    Public Sub SmsReachesTheModem()
        Assert.Contains(ModemPort, Split(clsUSB.rtvComPorts(), dataDelim))
        Dim smsDir As String = DevDir & "sms"
        Dim before As Integer = Directory.GetFiles(smsDir, "*.txt").Length
        Dim text As String = "Termin " & Guid.NewGuid().ToString("N")
        clsSMSCom.SendSmsAT(text, "+4917012345", ModemPort)
        Dim found As String = Nothing
        For i As Integer = 1 To 50
            found = Directory.GetFiles(smsDir, "*.txt").Select(Function(f) File.ReadAllText(f)).FirstOrDefault(Function(s) s.Contains(text))
            If found IsNot Nothing Then Exit For
            Threading.Thread.Sleep(100)
        Next
        Assert.Equal("+4917012345" & vbLf & text, found)
    End Sub

    ' Printer choice (Ctrl+print) and the A4 page of the preview.
    <Fact>
    Public Sub PrinterSelectionHelpers()
        Assert.True(SelPrinterExist("PDF"))
        Assert.False(SelPrinterExist("NoSuchPrinter"))
        Assert.False(SetDefaultPrinter("NoSuchPrinter", "", ""))
        Assert.True(SetDefaultPrinter("PDF", "", ""))
        Assert.Equal("PDF", GetDefaultPrinter())

        SelPrinter = "PDF"
        Dim ps As New Printing.PrinterSettings With {.PrinterName = "PDF"}
        Assert.Equal("A4", ps.PaperSizes(SelPrinterPageSizesExist("A4", True)).PaperName)
        Assert.Equal("B5 (ISO)", ps.PaperSizes(SelPrinterPageSizesExist("b5", False)).PaperName)
        Assert.Equal(0, SelPrinterPageSizesExist("B5", True))
    End Sub
End Class
