Imports System.Globalization
Imports Microsoft.Win32

Public Class SystemHelpersTests

    ' The password hash kept in the registry (REG_BINARY) reads back as it was written,
    ' also through the action number 3 that ChangePwd passes; a missing value reads as "".
    <Fact>
    Public Sub PasswordHashRoundTripsThroughTheRegistry()
        Dim subKey As String = "SOFTWARE\mellano\test-" & Guid.NewGuid().ToString("N")
        Try
            Dim hash As String = ByteArray2TextString(clsCrypto.CreateSHA256Hash(TextString2ByteArray("geheim", codepg)), 1, codepg)
            Assert.Equal("", wrkRegEntry(&H80000001, subKey, "PasswordHash", 3, ArbeiteMit.Lesen, "geheim"))
            Assert.Equal(hash, wrkRegEntry(&H80000001, subKey, "PasswordHash", REG_BINARY, ArbeiteMit.Schreiben, hash))
            Assert.Equal(hash, wrkRegEntry(-2147483647, subKey, "PasswordHash", 3, ArbeiteMit.Lesen, ""))
            wrkRegEntry(&H80000001, subKey, "PasswordHash", 3, 3, "neu")
            Assert.Equal("neu", wrkRegEntry(&H80000001, subKey, "PasswordHash", 3, ArbeiteMit.Lesen, ""))
        Finally
            Registry.CurrentUser.DeleteSubKeyTree(subKey, False)
        End Try
    End Sub

    ' A key pressed and let go before the query counts once (the Ctrl+P guard of the
    ' print, the old Escape cleared before the 3D view); ClearKeyBuffer forgets it.
    <Fact>
    Public Sub KeyPressedSinceLastQueryCountsOnce()
        Dim down As Message = Message.Create(IntPtr.Zero, &H100, New IntPtr(Keys.P), IntPtr.Zero)
        Dim up As Message = Message.Create(IntPtr.Zero, &H101, New IntPtr(Keys.P), IntPtr.Zero)
        GetAsyncKeyState_(Keys.P)
        Application.FilterMessage(down)
        Application.FilterMessage(up)
        Assert.True(GetAsyncKeyState_(Keys.P))
        Assert.False(GetAsyncKeyState_(Keys.P))
        Application.FilterMessage(down)
        Application.FilterMessage(up)
        ClearKeyBuffer()
        Assert.False(GetAsyncKeyState_(Keys.P))
    End Sub

    ' The viewing distance is given in cm, and in inches where the country uses them.
    <Fact>
    Public Sub ViewingDistanceInTheCountrysUnit()
        Dim saved As CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Try
            AFeldBreite = 100
            ppix = 10
            ZoomFaktorAmsler = 1
            tanXdeg = 0.35              ' 10 cm grid over 0.35 gives 28.57, so 29 cm
            Threading.Thread.CurrentThread.CurrentCulture = New CultureInfo("de-DE")
            calcDistance(False)
            Assert.True(bDistincm)
            Assert.StartsWith(" 29 ", strAbstand)
            Threading.Thread.CurrentThread.CurrentCulture = New CultureInfo("en-US")
            calcDistance(False)
            Assert.False(bDistincm)
            Assert.StartsWith(" 11 ", strAbstand)
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = saved
        End Try
    End Sub
End Class
