Imports System.Drawing.Imaging
Imports PictureGirdle_3._0
Imports Xunit

''' <summary>
''' Checks that AppSettings gives its default values, that values saved by one instance are read
''' back by a new one, and that Reset restores the defaults.
''' </summary>
Public Class AppSettingsTests

    <Fact>
    Public Sub DefaultsThenSavedValuesAreReadBack()
        Dim oSettings As New AppSettings
        Assert.Equal(1024, oSettings.gImgWidth)
        Assert.Equal(768, oSettings.gImgHeight)
        Assert.Equal(ImageFormat.Jpeg.ToString, oSettings.gImgFormat.ToString)
        Assert.False(oSettings.gImgOptOnly)
        Assert.True(oSettings.gImgMaintainAsp)
        Assert.Equal(2, oSettings.gThreadCount)

        Try
            oSettings.gImgWidth = 640
            oSettings.gImgFormat = ImageFormat.Png
            oSettings.gImgOptOnly = True
            oSettings.gThreadCount = 5
            oSettings.Save()

            ' A new instance remaps its settings to the same keys in its constructor, so it reads
            ' the values that Save wrote.
            Dim oNext As New AppSettings
            Assert.Equal(640, oNext.gImgWidth)
            Assert.Equal(ImageFormat.Png.ToString, oNext.gImgFormat.ToString)
            Assert.True(oNext.gImgOptOnly)
            Assert.Equal(5, oNext.gThreadCount)
            ' gImgHeight was never set, so it keeps its default after the save.
            Assert.Equal(768, oNext.gImgHeight)
        Finally
            ' Reset runs in Finally so that the saved values do not carry over into later runs.
            oSettings.Reset()
        End Try
        Assert.Equal(1024, New AppSettings().gImgWidth)
    End Sub

End Class
