' Resizes and re-encodes images with GDI+: one opened file gets a live preview, and several files
' are converted in place on worker threads. Opening one file keeps a decoded copy in bmpMag. Each
' change of format, size, aspect or optimize option then runs ProcessBitMap, which resizes it,
' encodes it in memory as gImgType, shows the result and keeps a decoded copy in bmpMagOut for the
' output magnifier. Opening or dropping several files splits them round-robin over gThreadCount
' threads, which save over the source paths and report through gstrStatus. A 250 ms timer copies
' gstrStatus to the status label on the UI thread, and settings are loaded at startup and saved on
' close.
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Diagnostics
Imports System.Threading
Imports System.Timers
Imports Microsoft.Win32
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.ComponentModel

Partial Public Class MainWindow
#Region "Variables"
    Dim bmpSource As BitmapImage
    Dim bmpOutput As BitmapImage

    ''' <summary>
    ''' rbImageType_Checked always sets gResizeType and gImgType together, so the resize kind and
    ''' the encoder format stay in step.
    ''' </summary>
    Dim gResizeType As ImageKind = ImageKind.Jpeg
    Dim gImgType As ImageFormat = ImageFormat.Jpeg
    Dim gMaintainAsp As Boolean = False
    Dim gOptOnly As Boolean = False
    ''' <summary>
    ''' These defaults apply only until Window_Loaded writes the saved sizes into the text boxes,
    ''' whose TextChanged handlers then overwrite them.
    ''' </summary>
    Dim gHeight As Integer = 1000
    Dim gWidth As Integer = 1000
    Dim gOrigWidth As Integer = 0
    Dim gOrigHeight As Integer = 0
    Dim gNewWidth As Integer = 0
    Dim gNewHeight As Integer = 0

    ''' <summary>
    ''' bmpMag is the source for every preview re-render and for the input magnifier, and bmpMagOut
    ''' is the decoded preview output; both are Nothing until a single file is opened.
    ''' </summary>
    Dim bmpMag As Bitmap
    Dim bmpMagOut As Bitmap

    Dim WithEvents FmagIn As MagnifierWindow = New MagnifierWindow
    Dim WithEvents FmagOut As MagnifierWindow = New MagnifierWindow
    Dim WithEvents FstatTimer As Timers.Timer = New Timers.Timer

    ''' <summary>
    ''' Worker threads write this and the timer reads it, so the label shows only the latest write
    ''' at each 250 ms tick.
    ''' </summary>
    Dim gstrStatus As String = String.Empty


    Dim gThreadPool As List(Of Thread) = New List(Of Thread)
    Dim gThreadCount As Integer = 2
    Dim gThreadFiles As Integer = 0
    ''' <summary>
    ''' gCount is the number of files converted in the current bulk run and is incremented with
    ''' Interlocked across threads.
    ''' </summary>
    Dim gCount As Integer = 0
    ''' <summary>
    ''' gProcThreads is seeded with the number of empty file lists and then gains one per finished
    ''' thread, so the run is complete when it reaches gThreadCount.
    ''' </summary>
    Dim gProcThreads As Integer = 0

    ''' <summary>
    ''' gCurFile is the path of the last single file opened, and SaveButton_Click converts that
    ''' file.
    ''' </summary>
    Dim gCurFile As String = String.Empty
    Private Delegate Sub UiRefreshHandler()
#End Region

    Private Sub Window_Closing(sender As System.Object, e As CancelEventArgs) Handles MyBase.Closing
        ' The timer is stopped first so that Elapsed stops marshalling status updates onto the
        ' dispatcher of a closing window.
        FstatTimer.Stop()
        AppSettings.Default.gImgHeight = gHeight
        AppSettings.Default.gImgWidth = gWidth
        AppSettings.Default.gImgFormat = gImgType
        AppSettings.Default.gImgOptOnly = gOptOnly
        AppSettings.Default.gImgMaintainAsp = gMaintainAsp
        AppSettings.Default.gThreadCount = gThreadCount
        AppSettings.Default.Save()


    End Sub
    Private Sub Window_Loaded(sender As System.Object, e As RoutedEventArgs) Handles MyBase.Loaded
        WmfRadio.IsEnabled = False

        'load settings from previous session
        HeightBox.Text = AppSettings.Default.gImgHeight.ToString
        ' Assigning the text raises TextChanged, which is what sets gWidth and gHeight from the
        ' saved values.
        WidthBox.Text = AppSettings.Default.gImgWidth.ToString

        MaintainAspectCheck.IsChecked = AppSettings.Default.gImgMaintainAsp
        OptimizeOnlyCheck.IsChecked = AppSettings.Default.gImgOptOnly

        gThreadCount = AppSettings.Default.gThreadCount
        ' The combo's index is one less than the thread count, and setting it raises
        ' SelectionChanged, which writes gThreadCount back as the index plus one.
        ThreadCountCombo.SelectedIndex = gThreadCount - 1

        ' The saved format is matched by its ToString text, and an unknown value falls back to
        ' JPEG; checking a radio raises rbImageType_Checked, which sets both format fields.
        Select Case AppSettings.Default.gImgFormat.ToString
            Case ImageFormat.Jpeg.ToString : JpgRadio.IsChecked = True
            Case ImageFormat.Bmp.ToString : BmpRadio.IsChecked = True
            Case ImageFormat.Gif.ToString : GifRadio.IsChecked = True
            Case ImageFormat.Png.ToString : PngRadio.IsChecked = True
            Case ImageFormat.Tiff.ToString : TifRadio.IsChecked = True
            Case Else : JpgRadio.IsChecked = True
        End Select

        'Setup the zoom images
        FmagIn.Width = 150
        FmagIn.Height = 150
        FmagOut.Width = 150
        FmagOut.Height = 150

        ' These are called directly because Checked fires only when the state changes, and an
        ' unchanged box would otherwise leave gMaintainAsp and gOptOnly unsynced with the UI.
        chkMaintainAsp_Checked(Nothing, Nothing)
        chkOptimizeOnly_Checked(Nothing, Nothing)

        'setup the status UI timer
        FstatTimer.Interval = 250
        FstatTimer.Start()

    End Sub

    Private Sub getOpenFile(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles OpenButton.Click
        Dim oDlg As New Microsoft.Win32.OpenFileDialog
        With oDlg
            .Filter = "Image files|*.jpg; *.bmp; *.png; *.gif; *.tif; *.wmf"
            .CheckFileExists = True
            .Multiselect = True
            If .ShowDialog = True Then
                ' Exactly one selection is previewed; two or more go straight to bulk conversion,
                ' which writes over the originals.
                If .FileNames.Length = 1 Then

                    Dim oBmp As Bitmap
                    Dim oStrm As Stream
                    gCurFile = .FileName
                    oStrm = .OpenFile()
                    oStrm.Position = 0
                    ' A Bitmap made from a stream needs it for its whole life, so bmpMag keeps a
                    ' copy, which outlives the stream closed below. It is the source for every
                    ' later preview re-render and for the input magnifier.
                    Using bmpFile As New Bitmap(oStrm)
                        oBmp = New Bitmap(bmpFile)
                    End Using
                    bmpMag = oBmp
                    gOrigWidth = oBmp.Width
                    gOrigHeight = oBmp.Height
                    ' Size is bytes divided by 1000 and rounded to one decimal, so 123456 bytes
                    ' shows as 123.5kb.
                    InputDetailsLabel.Content = "Width: " & gOrigWidth.ToString & " Height: " & gOrigHeight.ToString & " Size: " & (Math.Round(oStrm.Length / 1000, 1)).ToString & "kb"

                    ' The Bitmap constructor has read the stream, so it is rewound before WPF
                    ' decodes it again.
                    oStrm.Position = 0
                    Dim bmpImg As BitmapImage = New BitmapImage
                    bmpImg.BeginInit()
                    ' OnLoad makes EndInit read the whole stream, which is why the stream can be
                    ' closed right after the image is assigned.
                    bmpImg.CacheOption = BitmapCacheOption.OnLoad
                    bmpSource = bmpImg
                    bmpImg.StreamSource = oStrm
                    bmpImg.EndInit()
                    InputImage.Source = bmpImg
                    oStrm.Close()
                    ' oBmp is the same object as bmpMag, so the first preview uses the same source
                    ' as every later re-render.
                    ProcessBitMap(oBmp)
                Else
                    ProcessBulkFiles(.FileNames)

                End If
            End If
        End With

    End Sub

    Private Sub ProcessBulkFiles(ByVal listFiles As String())
        ' These counters are reset on the UI thread before any worker starts, so the workers see a
        ' fresh run.
        gThreadFiles = listFiles.Length
        gCount = 0
        gProcThreads = 0
        Dim iNext As Integer
        Dim arrList(gThreadCount) As List(Of String)
        'init our list array
        For iCnt = 0 To gThreadCount - 1
            arrList(iCnt) = New List(Of String)
        Next

        'distribute the files evenly amongst the list array
        iNext = 0
        For iCnt = 0 To listFiles.Length - 1
            arrList(iNext).Add(listFiles(iCnt))
            If iNext + 1 = gThreadCount Then
                iNext = 0
            Else
                iNext += 1
            End If
        Next

        For i As Integer = 0 To gThreadCount - 1
            If arrList(i).Count > 0 Then gProcThreads += 1
        Next
        ' This turns the count of non-empty lists into the count of empty ones. With three threads
        ' and two files, two lists are used, the seed is 1, and the two finishing threads bring it
        ' to 3.
        gProcThreads = gThreadCount - gProcThreads
        For i As Integer = 0 To gThreadCount - 1
            If arrList(i).Count > 0 Then
                Dim thrdCur As New System.Threading.Thread(AddressOf ProcessBulkFilesThread)
                gThreadPool.Add(thrdCur)
                ' Each thread gets its own array copy of its list, so no list is shared between
                ' threads.
                thrdCur.Start(arrList(i).ToArray)
            End If
        Next
    End Sub

    Private Sub ProcessBulkFilesThread(ByVal listFiles As String())
        Dim sFolder As String = String.Empty
        Dim sFilename As String = String.Empty

        Dim iHeight As Integer
        Dim iWidth As Integer
        'While due to the nature of our new vb.net app we should sanity check the string array
        'to make sure there are no duplicate entries and no mountpoints
        'I will trust you that all is well for you for now     

        iWidth = gWidth
        iHeight = gHeight

        For index = 0 To listFiles.Length - 1
            Try
                GetFolderFilename(listFiles(index), sFolder, sFilename)
                'load the file
                Dim bmpSrc As Bitmap = New Bitmap(listFiles(index))
                If gOptOnly Then
                    iWidth = CInt(bmpSrc.PhysicalDimension.Width)
                    iHeight = CInt(bmpSrc.PhysicalDimension.Height)
                End If

                ' In optimize-only mode the requested size equals the source size, so the file is
                ' only re-encoded in the chosen format.
                Dim bmpResized As Bitmap = ImageTools.ResizeBitmap(bmpSrc, iWidth, iHeight, gResizeType, gMaintainAsp)
                ' New Bitmap(path) keeps the file locked until disposed, and the save below replaces it.
                bmpSrc.Dispose()
                ' The result is saved back to the source folder under the source file name,
                ' whatever the new format, so the source file is replaced.
                bmpResized.Save(sFolder & "\" & sFilename, gImgType)
                bmpResized.Dispose()
                ' A file that fails to load, resize or save is skipped by the empty Catch, so
                ' gCount counts only successes and the status shows no error.
                Interlocked.Increment(gCount)
                gstrStatus = gCount.ToString & " of " & gThreadFiles.ToString & " files completed " + listFiles(index) + " " + sFolder + "\" + sFilename
            Catch ex As Exception
            End Try

        Next
        ' The thread that brings gProcThreads up to gThreadCount writes the final summary.
        Interlocked.Increment(gProcThreads)
        If gProcThreads = gThreadCount Then
            gstrStatus = "process completed.  " & gCount.ToString & " files were converted"
        End If
    End Sub

    ''' <summary>
    ''' Splits on every backslash. The text after the last backslash goes to sFileName, and the rest,
    ''' rejoined with backslashes, goes to sFolder. "C:\pics\a.jpg" gives "C:\pics" and "a.jpg". A
    ''' path with no backslash puts the whole string in sFileName and leaves sFolder empty.
    ''' </summary>
    Private Sub GetFolderFilename(ByVal cFileName As String, ByRef sFolder As String, ByRef sFileName As String)
        Dim sArray As String() = cFileName.Split("\")
        sFileName = sArray(sArray.Length - 1)
        sFolder = String.Empty
        For iCnt = 0 To sArray.Length - 2
            If iCnt = sArray.Length - 2 Then
                sFolder = sFolder & sArray(iCnt)
            Else
                sFolder = sFolder & sArray(iCnt) & "\"
            End If
        Next
    End Sub


    ''' <summary>
    ''' Scans the installed GDI+ encoders for the first one whose MIME type matches exactly, and
    ''' returns Nothing if none does.
    ''' </summary>
    Private Shared Function GetEncoderInfo(ByVal mimeType As String) As ImageCodecInfo
        Dim j As Integer
        Dim encoders As ImageCodecInfo()
        encoders = ImageCodecInfo.GetImageEncoders()
        For j = 0 To encoders.Length - 1
            If encoders(j).MimeType = mimeType Then
                Return encoders(j)
            End If
        Next j
        Return Nothing
    End Function

    Private Sub ProcessBitMap(ByVal bmpSrc As System.Drawing.Image)

        ' The last positive size typed, so an empty or zero box keeps it.
        Dim iWidth As Integer = gWidth
        Dim iHeight As Integer = gHeight
        If gOptOnly Then
            iWidth = bmpMag.Width
            iHeight = bmpMag.Height
        End If
        Dim bmpDest As Bitmap = ImageTools.ResizeBitmap(CType(bmpSrc, Bitmap), iWidth, iHeight, gResizeType, gMaintainAsp)

        ' The label reports the resized bitmap's real size, which can differ from the request when
        ' aspect ratio is kept.
        gNewWidth = bmpDest.Width
        gNewHeight = bmpDest.Height

        Dim memStrm As New MemoryStream
        memStrm.Position = 0

        'handle special cases like windows meta file.
        If gImgType Is ImageFormat.Wmf Then
            Dim icf As ImageCodecInfo = GetEncoderInfo("image/wmf")
            bmpDest.Save(memStrm, icf, Nothing)
        Else
            bmpDest.Save(memStrm, gImgType)
        End If


        memStrm.Position = 0
        Dim bmpImg As BitmapImage = New BitmapImage
        bmpImg.BeginInit()
        bmpImg.CacheOption = BitmapCacheOption.OnLoad
        bmpOutput = bmpImg
        bmpImg.StreamSource = memStrm
        bmpImg.EndInit()
        OutputImage.Source = bmpImg

        ' The size shown is the length of the encoded stream, so it reflects the chosen format's
        ' compression, and it is reported in the same units as the input label.
        OutputDetailsLabel.Content = "Width: " & gNewWidth.ToString & " Height: " & gNewHeight.ToString & " Size: " & (Math.Round(memStrm.Length / 1000, 1)).ToString & "kb"

        memStrm.Position = 0
        ' This is decoded from the encoded bytes rather than from bmpDest, so the output magnifier
        ' shows the chosen format's compression result. It is copied, because the decoded bitmap
        ' needs its stream, which is closed below.
        Using bmpDecoded As System.Drawing.Image = Bitmap.FromStream(memStrm)
            bmpMagOut = New Bitmap(bmpDecoded)
        End Using
        memStrm.Close()

    End Sub


    Private Sub rbImageType_Checked(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles JpgRadio.Checked, PngRadio.Checked, BmpRadio.Checked, GifRadio.Checked, TifRadio.Checked, WmfRadio.Checked
        Dim rbThis As RadioButton = CType(sender, RadioButton)

        ' The match is on the control name, and any radio that is not matched, including JpgRadio,
        ' selects JPEG.
        Select Case rbThis.Name
            Case BmpRadio.Name
                gImgType = ImageFormat.Bmp
                gResizeType = ImageKind.Bmp
            Case GifRadio.Name
                gImgType = ImageFormat.Gif
                gResizeType = ImageKind.Gif
            Case PngRadio.Name
                gImgType = ImageFormat.Png
                gResizeType = ImageKind.Png
            Case TifRadio.Name
                gImgType = ImageFormat.Tiff
                gResizeType = ImageKind.Tiff
            Case WmfRadio.Name
                gImgType = ImageFormat.Wmf
                gResizeType = ImageKind.Wmf
            Case Else
                gImgType = ImageFormat.Jpeg
                gResizeType = ImageKind.Jpeg
        End Select
        ' The preview is re-rendered only when a single file has been opened.
        If Not bmpMag Is Nothing Then ProcessBitMap(bmpMag)

    End Sub

    Private Sub Image_MouseEnter(sender As System.Object, e As System.Windows.Input.MouseEventArgs) Handles InputImage.MouseEnter, OutputImage.MouseEnter
        If Not FmagIn.Visible Then
            FmagIn.SetImage(bmpMag)
            FmagOut.SetImage(bmpMagOut)
            Dim iScaleY As Integer
            Dim oComputer As Devices.Computer
            Dim oPos As System.Windows.Point = e.GetPosition(CType(sender, IInputElement))
            Dim iTop, iMid As Integer
            ' These scales are rounded to whole numbers by CInt, so equal-sized controls give 1
            ' and a control under half the other's size gives 0.
            Dim iScaleX As Integer = CInt(InputImage.ActualWidth / OutputImage.ActualWidth)
            iScaleY = CInt(InputImage.ActualHeight / OutputImage.ActualHeight)
            ' The magnifiers start at the entry point with a 200-unit corner offset; the first
            ' MouseMove replaces these regions with bitmap-pixel ones.
            FmagIn.ShowRegion(New System.Drawing.Point(CInt(oPos.X), CInt(oPos.Y)), New System.Drawing.Point(CInt(oPos.X + 200), CInt(oPos.Y + 200)))
            FmagOut.ShowRegion(New System.Drawing.Point(CInt(oPos.X * iScaleX), CInt(oPos.Y * iScaleY)), New System.Drawing.Point(CInt(oPos.X * iScaleX + 200), CInt(oPos.Y * iScaleY + 200)))
            oComputer = New Devices.Computer
            ' The pair sits side by side at the bottom of the screen, meeting at its horizontal
            ' centre, with the input window on the left.
            iTop = oComputer.Screen.Bounds.Bottom - FmagIn.Height
            iMid = CInt(oComputer.Screen.Bounds.Width * 0.5)
            FmagIn.Visible = True
            FmagOut.Visible = True
            FmagIn.Top = iTop
            FmagIn.Left = iMid - FmagIn.Width
            FmagOut.Top = iTop
            FmagOut.Left = iMid
        End If
    End Sub

    Private Sub Image_MouseLeave(sender As System.Object, e As System.Windows.Input.MouseEventArgs) Handles InputImage.MouseLeave, OutputImage.MouseLeave
        FmagIn.Visible = False
        FmagOut.Visible = False
    End Sub

    Private Sub Image_MouseMove(sender As System.Object, e As System.Windows.Input.MouseEventArgs) Handles InputImage.MouseMove, OutputImage.MouseMove
        Dim dRatioY As Double
        Dim oPos As System.Windows.Point = e.GetPosition(CType(sender, IInputElement))
        Dim dRatioX As Double
        Select Case sender.Name
            Case InputImage.Name
                ' The mouse position is scaled from control units to bitmap pixels: a
                ' 2000-pixel-wide bitmap in a 500-wide control maps x = 100 to 400.
                oPos.X = oPos.X * (bmpMag.Width / InputImage.ActualWidth)
                oPos.Y = oPos.Y * (bmpMag.Height / InputImage.ActualHeight)
                ' The ratio carries the same spot into the other bitmap: with a 1000-wide output
                ' and a 2000-wide input it is 0.5, so x 400 becomes 200 and the 50-pixel region
                ' becomes 25.
                dRatioX = bmpMagOut.Width / bmpMag.Width
                dRatioY = bmpMagOut.Height / bmpMag.Height
                FmagIn.ShowRegion(New System.Drawing.Point(CInt(oPos.X), CInt(oPos.Y)), New System.Drawing.Point(CInt(oPos.X + 50), CInt(oPos.Y + 50)))
                FmagOut.ShowRegion(New System.Drawing.Point(CInt(oPos.X * dRatioX), CInt(oPos.Y * dRatioY)), New System.Drawing.Point(CInt(oPos.X * dRatioX + 50 * dRatioX), CInt(oPos.Y * dRatioY + 50 * dRatioY)))
            Case OutputImage.Name
                ' This mirrors the input branch with the roles swapped, so both magnifiers show
                ' the same part of the picture whichever image is hovered.
                oPos.X = oPos.X * (bmpMagOut.Width / OutputImage.ActualWidth)
                oPos.Y = oPos.Y * (bmpMagOut.Height / OutputImage.ActualHeight)
                dRatioX = bmpMag.Width / bmpMagOut.Width
                dRatioY = bmpMag.Height / bmpMagOut.Height
                FmagOut.ShowRegion(New System.Drawing.Point(CInt(oPos.X), CInt(oPos.Y)), New System.Drawing.Point(CInt(oPos.X + 50), CInt(oPos.Y + 50)))
                FmagIn.ShowRegion(New System.Drawing.Point(CInt(oPos.X * dRatioX), CInt(oPos.Y * dRatioY)), New System.Drawing.Point(CInt(oPos.X * dRatioX + 50 * dRatioX), CInt(oPos.Y * dRatioY + 50 * dRatioY)))
        End Select
    End Sub

    Private Sub chkOptimizeOnly_Checked(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles OptimizeOnlyCheck.Checked, OptimizeOnlyCheck.Unchecked
        gOptOnly = CType(OptimizeOnlyCheck.IsChecked, Boolean)
        ShowResizeControls()
        ' The resize boxes are disabled in optimize-only mode because the size then comes from the
        ' source image.
        If bmpMag IsNot Nothing Then ProcessBitMap(bmpMag)
    End Sub
    Private Sub ShowResizeControls()
        Dim bShow As Boolean = Not (gOptOnly)

        HeightBox.IsEnabled = bShow
        WidthBox.IsEnabled = bShow
        MaintainAspectCheck.IsEnabled = bShow

    End Sub
    Private Sub chkMaintainAsp_Checked(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles MaintainAspectCheck.Unchecked, MaintainAspectCheck.Checked
        gMaintainAsp = CType(MaintainAspectCheck.IsChecked, Boolean)
        If Not bmpMag Is Nothing Then ProcessBitMap(bmpMag)
    End Sub
    Private Sub txbWidth_TextChanged(sender As System.Object, e As System.Windows.Controls.TextChangedEventArgs) Handles WidthBox.TextChanged
        ' Typing only stores the size; the preview is re-rendered when the box loses focus.
        Dim iTemp As Integer = 0
        Try
            iTemp = CType(WidthBox.Text, Integer)
            ' Zero, empty or unparseable text keeps the last positive width. Bulk runs, the
            ' preview and the saved settings use this value.
            If (iTemp > 0) Then gWidth = iTemp


        Catch ex As Exception
        End Try

    End Sub

    Private Sub txbHeight_TextChanged(sender As System.Object, e As System.Windows.Controls.TextChangedEventArgs) Handles HeightBox.TextChanged
        Dim iTemp As Integer = 0
        Try
            iTemp = CType(HeightBox.Text, Integer)
            If (iTemp > 0) Then gHeight = iTemp


        Catch ex As Exception
        End Try
    End Sub

    Private Sub CheckProperKeyPressed(sender As System.Object, e As System.Windows.Input.KeyEventArgs) Handles WidthBox.KeyDown, HeightBox.KeyDown
        ' Only the digit keys on the main row and the keypad, plus Backspace, pass through; every
        ' other key, including Delete, arrows and Tab, is swallowed.
        Select Case e.Key
            Case Key.D0, Key.D1, Key.D2, Key.D3, Key.D4, Key.D5, Key.D6, Key.D7, Key.D8, Key.D9
            Case Key.NumPad0, Key.NumPad1, Key.NumPad2, Key.NumPad3, Key.NumPad4, Key.NumPad5, Key.NumPad6, Key.NumPad7, Key.NumPad8, Key.NumPad9
            Case Key.Back
            Case Else
                e.Handled = True
        End Select
    End Sub

    Private Sub Image_MouseDown(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs) Handles InputImage.MouseDown, OutputImage.MouseDown
        ' Clicking either image cycles both through None, then Uniform, then UniformToFill, then
        ' back to None, based on the clicked image's current mode.
        If sender.Stretch = Stretch.None Then
            InputImage.Stretch = Stretch.Uniform
            OutputImage.Stretch = Stretch.Uniform
            gstrStatus = "Fit Image and Maintain Aspect Ratio"
        ElseIf sender.Stretch = Stretch.Uniform Then
            InputImage.Stretch = Stretch.UniformToFill
            OutputImage.Stretch = Stretch.UniformToFill
            gstrStatus = "Fill Image but maintain Aspect Ratio"
        Else
            InputImage.Stretch = Stretch.None
            OutputImage.Stretch = Stretch.None
            gstrStatus = "Display Image at actual size"
        End If
        ' The status is shown straight away rather than at the next timer tick.
        ShowStatus()

    End Sub
    Private Sub onTimeChanged(sender As System.Object, e As System.Timers.ElapsedEventArgs) Handles FstatTimer.Elapsed
        Dim del As UiRefreshHandler = New UiRefreshHandler(AddressOf ShowStatus)
        ' Timers.Timer raises Elapsed on a thread-pool thread, so the label update is marshalled
        ' to the UI thread through the dispatcher.
        Dispatcher.Invoke(del, New Object() {})
    End Sub
    Private Sub ShowStatus()
        StatusLabel.Content = gstrStatus
    End Sub
    Private Sub ThreadCount_SelectionChanged(sender As System.Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles ThreadCountCombo.SelectionChanged
        gThreadCount = ThreadCountCombo.SelectedIndex + 1
    End Sub

    Private Sub OpenButton_Drop(sender As System.Object, e As System.Windows.DragEventArgs) Handles OpenButton.Drop
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            ' Dropped files always go through bulk conversion, even a single file, so they are
            ' converted in place without a preview.
            Dim arrList As String() = CType(e.Data.GetData(DataFormats.FileDrop, True), String())
            ProcessBulkFiles(arrList)
        End If

    End Sub


    Private Sub SaveButton_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles SaveButton.Click
        ' This runs the worker routine on the UI thread for the one opened file, overwriting it
        ' with the current settings and reporting through gstrStatus.
        If File.Exists(gCurFile) Then ProcessBulkFilesThread(New String() {gCurFile})
    End Sub

    Private Sub txbWidth_LostFocus(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles WidthBox.LostFocus
        ' Re-rendering on focus loss means the preview updates once per edit rather than on every
        ' keystroke.
        If bmpMag IsNot Nothing Then ProcessBitMap(bmpMag)
    End Sub

    Private Sub txbHeight_LostFocus(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles HeightBox.LostFocus
        If bmpMag IsNot Nothing Then ProcessBitMap(bmpMag)
    End Sub
End Class
