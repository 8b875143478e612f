' Inverts the colours of a bitmap in two ways. One reads and writes each pixel through
' GetPixel/SetPixel on a copy. The other draws the image into a 32-bit buffer and flips the colour
' bytes in one array.
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices

Public Class clsBitmaps

    Public Shared Function invertBitmapSlow(bms As System.Drawing.Bitmap) As Bitmap

        Dim sTime1 As Integer
        Dim sc As System.Drawing.Bitmap
        Dim x As Integer
        Dim y As Integer
        Dim p As System.Drawing.Color

        sTime1 = GetTickCount

        ' Works on a copy, so the caller's bitmap is left unchanged.
        sc = New System.Drawing.Bitmap(bms)
        For y = 0 To sc.Height - 1
            For x = 0 To sc.Width - 1
                p = sc.GetPixel(x, y)
                ' Each channel becomes 255 minus its value (R 200 becomes 55), and alpha is forced
                ' to fully opaque.
                p = System.Drawing.Color.FromArgb(255, 255 - p.R, 255 - p.G, 255 - p.B)
                sc.SetPixel(x, y, p)
            Next
        Next

        Return sc

    End Function

    Public Shared Function invertBitmap(bms As System.Drawing.Bitmap) As Bitmap
        On Error GoTo errHandler

        Dim sTime1 As Integer
        Dim szc As System.Drawing.Bitmap
        Dim bits() As Byte
        Dim lockedBits As BitmapData
        Dim g As Graphics

        Dim count As Integer
        Dim x As Integer
        Dim y As Integer

        sTime1 = GetTickCount
        szc = New Bitmap(bms.Width, bms.Height, Imaging.PixelFormat.Format32bppRgb)

        g = Graphics.FromImage(szc)
        ' VB ReDim takes an upper bound, so the array holds Width*4*Height+1 bytes.
        ReDim bits(bms.Width * 4 * bms.Height)
        g.DrawImage(bms, 0, 0)
        g.Dispose()

        lockedBits = szc.LockBits(New Rectangle(0, 0, bms.Width, bms.Height), Imaging.ImageLockMode.ReadWrite, Imaging.PixelFormat.Format32bppArgb)
        Marshal.Copy(lockedBits.Scan0, bits, 0, bms.Width * 4 * bms.Height)

        count = 0

        For y = 0 To bms.Height - 1
            For x = 0 To UBound(bits) / 4 / bms.Height - 1
                ' In 32-bit GDI+ memory each pixel is stored as B, G, R, A, so the first three
                ' bytes are flipped with Not (200 becomes 55) and the fourth is skipped.
                bits(count) = Not bits(count)
                bits(count + 1) = Not bits(count + 1)
                bits(count + 2) = Not bits(count + 2)
                count = count + 4
            Next x
        Next y

        Marshal.Copy(bits, 0, lockedBits.Scan0, bms.Width * 4 * bms.Height)
        szc.UnlockBits(lockedBits)

        ' The input bitmap is disposed on the success path, so callers must not use it after this
        ' call.
        bms.Dispose()

        invertBitmap = New Bitmap(szc)
        szc.Dispose()
        Exit Function

errHandler:
        WriteLog("clsBitmap.invertBitmap: " & Err.Description, logmode, Err.Number, Err.Erl, True)
        ' On any error the message is logged and the working bitmap is returned instead of a copy.
        Return szc

    End Function
End Class
