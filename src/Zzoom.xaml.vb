' Keeps a System.Drawing bitmap and, each time Bitmap is set, converts it through an in-memory PNG
' into a WPF BitmapImage shown in PreviewImage.
Imports System.Windows.Media.Imaging

Public NotInheritable Class Zzoom

    Private mBitmap As System.Drawing.Bitmap
    Private mBitmapImage As BitmapImage

    Public Property Bitmap() As System.Drawing.Bitmap
        Get
            Return mBitmap
        End Get
        Set(ByVal value As System.Drawing.Bitmap)
            mBitmap = value
            Dim ms As New System.IO.MemoryStream()
            ' PNG has an encoder for every bitmap, also one made in memory, and loses nothing.
            mBitmap.Save(ms, System.Drawing.Imaging.ImageFormat.Png)
            ' Rewinds past the bytes Save wrote, so decoding starts at the image header.
            ms.Position = 0
            mBitmapImage = New BitmapImage()
            ' OnLoad reads the whole stream during EndInit, which lets the stream close straight
            ' after.
            mBitmapImage.CacheOption = BitmapCacheOption.OnLoad
            mBitmapImage.BeginInit()
            mBitmapImage.StreamSource = ms
            mBitmapImage.EndInit()
            ms.Close()
            PreviewImage.Source = mBitmapImage
        End Set
    End Property

End Class
