Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging

''' <summary>
''' The output format that a resize is made for. The format radios set it together with the encoder's
''' ImageFormat.
''' </summary>
Friend Enum ImageKind
    Jpeg
    Bmp
    Gif
    Png
    Tiff
    Wmf
End Enum

Friend Module ImageTools

    ''' <summary>
    ''' Returns a new bitmap that holds bmpSrc drawn at iWidth x iHeight, or with bMaintainAsp at the
    ''' largest size inside that box with the source's ratio. Jpeg and Bmp hold no alpha, so they get a
    ''' 24-bit bitmap on white, and the other kinds keep alpha. bmpSrc is neither changed nor disposed.
    ''' </summary>
    Friend Function ResizeBitmap(bmpSrc As Bitmap, iWidth As Integer, iHeight As Integer, eKind As ImageKind, bMaintainAsp As Boolean) As Bitmap
        If bMaintainAsp Then
            Dim dScale As Double = Math.Min(iWidth / bmpSrc.Width, iHeight / bmpSrc.Height)
            iWidth = Math.Max(1, CInt(bmpSrc.Width * dScale))
            iHeight = Math.Max(1, CInt(bmpSrc.Height * dScale))
        End If

        Dim bNoAlpha As Boolean = (eKind = ImageKind.Jpeg OrElse eKind = ImageKind.Bmp)
        Dim bmpDest As New Bitmap(iWidth, iHeight, If(bNoAlpha, PixelFormat.Format24bppRgb, PixelFormat.Format32bppArgb))
        Using oGraphics As Graphics = Graphics.FromImage(bmpDest), oAttributes As New ImageAttributes
            If bNoAlpha Then oGraphics.Clear(Color.White)
            oGraphics.InterpolationMode = InterpolationMode.HighQualityBicubic
            ' Mirrors the source past its edges, so the bicubic filter does not fade the border.
            oAttributes.SetWrapMode(WrapMode.TileFlipXY)
            oGraphics.DrawImage(bmpSrc, New Rectangle(0, 0, iWidth, iHeight), 0, 0, bmpSrc.Width, bmpSrc.Height, GraphicsUnit.Pixel, oAttributes)
        End Using
        Return bmpDest
    End Function

End Module
