Imports System.Windows
Imports System.Windows.Media.Imaging

''' <summary>
''' A small borderless window whose Zzoom shows a region of one picture, enlarged to fill it.
''' </summary>
Public Class MagnifierWindow

    ''' <summary>
    ''' The whole picture as Zzoom made it, which every region is cut from.
    ''' </summary>
    Private mImage As BitmapSource

    Public Property Visible As Boolean
        Get
            Return IsVisible
        End Get
        Set(value As Boolean)
            If value Then Show() Else Hide()
        End Set
    End Property

    Public Sub SetImage(bmp As System.Drawing.Bitmap)
        Zoom.Bitmap = bmp
        mImage = CType(Zoom.PreviewImage.Source, BitmapSource)
    End Sub

    ''' <summary>
    ''' Shows the region from ptFrom to ptTo, in pixels of the picture, kept inside the picture.
    ''' </summary>
    Public Sub ShowRegion(ptFrom As System.Drawing.Point, ptTo As System.Drawing.Point)
        Dim iLeft As Integer = Math.Max(0, Math.Min(ptFrom.X, mImage.PixelWidth - 1))
        Dim iTop As Integer = Math.Max(0, Math.Min(ptFrom.Y, mImage.PixelHeight - 1))
        Dim iRight As Integer = Math.Max(iLeft + 1, Math.Min(ptTo.X, mImage.PixelWidth))
        Dim iBottom As Integer = Math.Max(iTop + 1, Math.Min(ptTo.Y, mImage.PixelHeight))
        Zoom.PreviewImage.Source = New CroppedBitmap(mImage, New Int32Rect(iLeft, iTop, iRight - iLeft, iBottom - iTop))
    End Sub

End Class
