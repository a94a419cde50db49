Imports System.Drawing
Imports System.Drawing.Imaging
Imports PictureGirdle_3._0
Imports Xunit

''' <summary>
''' Checks the output size of ResizeBitmap with and without keeping the ratio, that the source keeps
''' its size, and how Jpeg and Png differ in pixel format and background.
''' </summary>
Public Class ImageToolsTests

    ''' <summary>
    ''' With the 100 x 100 box, a 400 x 200 source scales by Min(0.25, 0.5) = 0.25 to 100 x 50.
    ''' </summary>
    <Theory>
    <InlineData(400, 200, False, 100, 100)>
    <InlineData(400, 200, True, 100, 50)>
    <InlineData(200, 400, True, 50, 100)>
    Public Sub ResizeKeepsTheBoxOrTheRatio(iSrcWidth As Integer, iSrcHeight As Integer, bMaintainAsp As Boolean, iWidth As Integer, iHeight As Integer)
        Using bmpSrc As New Bitmap(iSrcWidth, iSrcHeight), bmpDest As Bitmap = ImageTools.ResizeBitmap(bmpSrc, 100, 100, ImageKind.Png, bMaintainAsp)
            Assert.Equal(New Size(iWidth, iHeight), bmpDest.Size)
            Assert.Equal(New Size(iSrcWidth, iSrcHeight), bmpSrc.Size)
        End Using
    End Sub

    <Fact>
    Public Sub JpegHoldsNoAlphaAndPngKeepsIt()
        ' A new 32-bit bitmap is fully transparent.
        Using bmpSrc As New Bitmap(8, 8, PixelFormat.Format32bppArgb),
              bmpJpeg As Bitmap = ImageTools.ResizeBitmap(bmpSrc, 4, 4, ImageKind.Jpeg, False),
              bmpPng As Bitmap = ImageTools.ResizeBitmap(bmpSrc, 4, 4, ImageKind.Png, False)
            Assert.Equal(PixelFormat.Format24bppRgb, bmpJpeg.PixelFormat)
            ' The transparent source drawn onto the white-cleared 24-bit bitmap leaves white.
            Assert.Equal(Color.White.ToArgb(), bmpJpeg.GetPixel(2, 2).ToArgb())
            Assert.Equal(PixelFormat.Format32bppArgb, bmpPng.PixelFormat)
            ' The Png bitmap keeps the source's zero alpha.
            Assert.Equal(0, bmpPng.GetPixel(2, 2).A)
        End Using
    End Sub

End Class
