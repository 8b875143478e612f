' Prints or previews an image of a Windows form. The constructor stores margins, header text, font
' and orientation and links the PrintDocument to the preview dialog, while Print sets the zoom and
' centring and then either shows the preview or prints at once. Each page is drawn in
' Doc_PrintPage, which renders the form and its visible child controls to a bitmap, adds an
' optional header with today's date and scales the image to the page. SaveAsJpg writes a form
' snapshot as a JPEG using the encoder found by GetEncoderInfo.
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Drawing.Printing
Imports System.Windows.Forms
Imports System.Runtime.InteropServices


Public Class clsPrintForm

    ''' <summary>
    ''' Declared WithEvents so that Doc.PrintPage and PrnPreview.Load reach the handlers below.
    ''' </summary>
    Private WithEvents Doc As New PrintDocument
    Private WithEvents PrnPreview As New PrintPreviewDialog

    Private m_Frm As Form
    Private m_LeftMargin As Single
    Private m_TopMargin As Single
    Private m_Header As String
    Private m_Zoom As Single
    Private m_AutoZoom As Boolean = True
    Private m_Preview As Boolean
    Private m_FontName As String
    Private m_FontSize As Integer
    Private m_FontBold As Boolean
    Private m_ImageHorizontalCenter As Boolean
    Private m_NoBorder As Boolean


    Public Sub New(ByVal mFrm As Form,
                   Optional ByVal mLeftMargin As Single = 20,
                   Optional ByVal mTopMargin As Single = 30,
                   Optional ByVal mLandscape As Boolean = False,
                   Optional ByVal mHeader As String = Nothing,
                   Optional ByVal mHeaderFontName As String = "Arial",
                   Optional ByVal mHeaderFontSize As Integer = 10,
                   Optional ByVal mHeaderFontBold As Boolean = True,
                   Optional ByVal mDocumentName As String = "PrintForm_",
                   Optional ByVal mNoBorder As Boolean = False)


        m_Frm = mFrm
        ' Dividing by 0.254 turns millimetres into hundredths of an inch, the print unit, so the
        ' default of 20 becomes about 78.7.
        m_LeftMargin = mLeftMargin / 0.254
        m_TopMargin = mTopMargin / 0.254
        m_Header = mHeader
        m_FontName = mHeaderFontName
        m_FontSize = mHeaderFontSize
        m_FontBold = mHeaderFontBold
        m_NoBorder = mNoBorder

        With Doc.DefaultPageSettings
            .Landscape = mLandscape
        End With
        Doc.DocumentName = mDocumentName
        ' Because Doc is linked here, the preview renders through the same PrintPage handler as
        ' real printing.
        PrnPreview.Document = Doc
    End Sub


    Private Sub PrnPreview_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles PrnPreview.Load
        ' The preview opens maximized at 100% with AutoZoom off; the mZoom given to Print scales
        ' only the image on the page.
        PrnPreview.WindowState = FormWindowState.Maximized
        PrnPreview.PrintPreviewControl.Zoom = 1
        PrnPreview.PrintPreviewControl.AutoZoom = False
    End Sub


    Public Sub Print(Optional ByVal mZoom As Single = 100,
                     Optional ByVal mZoomAutomatic As Boolean = True,
                     Optional ByVal mImageHorizontalCenter As Boolean = True,
                     Optional ByVal AsPreview As Boolean = False,
                     Optional ByVal PrinterName As String = Nothing)

        ' These fields must be set before ShowDialog or Print, because Doc_PrintPage reads them
        ' while it renders.
        m_Preview = AsPreview
        m_Zoom = mZoom
        m_AutoZoom = mZoomAutomatic
        m_ImageHorizontalCenter = mImageHorizontalCenter

        If Not String.IsNullOrEmpty(PrinterName) Then
            Doc.PrinterSettings.PrinterName = PrinterName
        End If

        If AsPreview = True Then
            PrnPreview.ShowDialog()
        Else
            Doc.Print()
            ' DoEvents lets pending window messages run once printing has been handed off.
            Windows.Forms.Application.DoEvents()
        End If
    End Sub


    Private Sub Doc_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles Doc.PrintPage
        Dim g As Graphics = e.Graphics
        ' For printer graphics the Display unit is a hundredth of an inch, which matches the
        ' margins and the page Bounds.
        g.PageUnit = GraphicsUnit.Display
        Dim HMX As Single = Doc.DefaultPageSettings.HardMarginX
        Dim HMY As Single = Doc.DefaultPageSettings.HardMarginY
        ' Hard margins correct for the printer's unprintable edge; the preview draws from the
        ' paper corner, so there they are zeroed.
        If m_Preview Then
            HMX = 0
            HMY = 0
        End If
        Dim r As Rectangle = Doc.DefaultPageSettings.Bounds
        Dim mFontStyle As FontStyle
        If m_FontBold Then
            mFontStyle = FontStyle.Bold
        End If
        Using Fnt As New Font(m_FontName, m_FontSize, mFontStyle)


            'Header und Datum oben links und rechts schreiben

            Dim HeaderHight As Single = 0
            If Not String.IsNullOrEmpty(m_Header) Then
                g.DrawString(m_Header, Fnt, Brushes.Black, m_LeftMargin - HMX, m_TopMargin - HMY)
                ' Header space is three line heights of the font, which pushes the image down.
                HeaderHight = g.MeasureString("x", Fnt).Height * 3
                Dim st As String = Date.Now.ToString("dd.MM.yyyy")
                ' The date is right-aligned at the page width minus its text width, then moved in
                ' by the left margin so both side margins match.
                Dim lTexLen As Single = r.Width - g.MeasureString(st, Fnt).Width
                g.DrawString(st, Fnt, Brushes.Black, lTexLen - m_LeftMargin - HMX, m_TopMargin - HMY)
            End If


            'Image in seitenbreite zeichnen
            Using bmp As Bitmap = New Bitmap(m_Frm.Width, m_Frm.Height)
                Dim Rect As New Rectangle
                Rect.Size = m_Frm.Size
                m_Frm.DrawToBitmap(bmp, Rect)
                ' Mono's DrawToBitmap leaves out the child controls: each is drawn at its place, the
                ' top one last.
                For i As Integer = m_Frm.Controls.Count - 1 To 0 Step -1
                    If m_Frm.Controls(i).Visible Then m_Frm.Controls(i).DrawToBitmap(bmp, m_Frm.Controls(i).Bounds)
                Next

                ' m_Zoom is a percentage, so 50 halves both sides of the image.
                Dim lImgWidth As Single = bmp.Width * (m_Zoom / 100)
                Dim lImgHeight As Single = bmp.Height * (m_Zoom / 100)
                ' The factor is set from the width when the image is too wide, and it is replaced
                ' by the height factor when that one is smaller; 0.02 is then taken off. For 850
                ' wide with margins of 78.7, 692.6 is free, so a 1000-pixel form gets 0.6926 -
                ' 0.02 = 0.6726. If the image fits, the factor stays 0 and the m_Zoom size is
                ' kept.
                If m_AutoZoom Then
                    Dim lZoomFaktor As Single = 0.0
                    If lImgWidth > (r.Width - m_LeftMargin * 2) Then
                        lZoomFaktor = (r.Width - m_LeftMargin * 2) / bmp.Width
                    End If
                    ' Besides the top margin and header, 50 more units are held free at the
                    ' bottom.
                    Dim CanvasHeigth As Single = r.Height - m_TopMargin - HeaderHight - 50
                    If lImgHeight > CanvasHeigth AndAlso (lZoomFaktor = 0! Or CanvasHeigth / bmp.Height < lZoomFaktor) Then
                        lZoomFaktor = CanvasHeigth / bmp.Height
                    End If
                    If lZoomFaktor > 0 Then
                        lZoomFaktor = lZoomFaktor - 0.02
                        lImgWidth = bmp.Width * lZoomFaktor
                        lImgHeight = bmp.Height * lZoomFaktor
                    End If
                End If
                Dim lLeftMargin As Single = m_LeftMargin - HMX
                If m_ImageHorizontalCenter Then
                    ' Centring uses the whole page width and ignores m_LeftMargin.
                    lLeftMargin = (r.Width - lImgWidth) / 2 - HMX
                End If
                g.DrawImage(bmp, lLeftMargin, m_TopMargin - HMY + HeaderHight, lImgWidth, lImgHeight)

            End Using

        End Using
    End Sub

    ''' <summary>
    ''' Ratio is passed as the JPEG Quality encoder parameter, and 85 is the default.
    ''' </summary>
    Public Sub SaveAsJpg(ByVal mFrm As Form, ByVal Filename As String, Optional ByVal Ratio As Integer = 85)
        Try
            Using img As Bitmap = New Bitmap(m_Frm.Width, m_Frm.Height)
                Dim bounds As Rectangle
                bounds.Size = m_Frm.Size
                mFrm.DrawToBitmap(img, bounds)

                Dim encoderParams As EncoderParameters = New EncoderParameters(1)
                encoderParams.Param(0) = New EncoderParameter(Imaging.Encoder.Quality, Ratio)
                Dim MyCodecInfo As Imaging.ImageCodecInfo = GetEncoderInfo("image/jpeg")
                img.Save(Filename, MyCodecInfo, encoderParams)
            End Using

        Catch ex As Exception
            ' Failures are logged and shown in a message box, not rethrown.
            WriteLog("error in clsPrintForm.ReadPINCode: " & ex.StackTrace & vbCrLf & ex.Message, logmode, Err.Number, 0, True)
            MessageBox.Show(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the first installed encoder whose MimeType exactly equals mimeType.
    ''' </summary>
    Private Function GetEncoderInfo(ByVal mimeType As String) As Imaging.ImageCodecInfo
        Dim j As Integer
        Dim encoders As Imaging.ImageCodecInfo() = Imaging.ImageCodecInfo.GetImageEncoders()
        For j = 0 To encoders.Length()
            If encoders(j).MimeType = mimeType Then
                Return encoders(j)
            End If
        Next j
        Return Nothing
    End Function

End Class
