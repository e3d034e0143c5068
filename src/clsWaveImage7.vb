' Loads, stretches, saves, blends and recolours bitmaps with GDI+, and renders a numeric series as
' a filled waveform image. Most routines share one pattern: take a source from a file, a
' PictureBox or memory, create a destination Bitmap at the requested or source size, draw into it
' through a Graphics set to high-quality bicubic interpolation, then give the result to a
' PictureBox, a file or the caller. Failures are caught by On Error handlers: Bitmap-returning
' routines then hand back a 1x1 bitmap, or a blank background-coloured one from fnGfx_BmpRamPlot,
' while routines with no return value simply stop. fnGfx_BmpRamPlot is the main pipeline, calling
' fnGfx_ColorBlend for its gradient, fnGfx_BmpRamResize for smoothing and final sizing, and
' fnGfx_BmpRamBlank for its fallback. The only instance state is the rectangle remembered between
' calls to fnGfx_BmpRamTransparent.
Option Strict Off
Option Explicit On

Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.IO

Public Class clsWaveImage7

    ''' <summary>
    ''' The four Prev fields hold the inclusive rectangle last faded by fnGfx_BmpRamTransparent,
    ''' kept across calls on this instance so a later call can restore it to opaque. They start at
    ''' zero, which that routine reads as an empty rectangle and widens to the whole bitmap.
    ''' </summary>
    Private PrevXupperL As Integer = 0
    Private PrevXlowerR As Integer = 0
    Private PrevYupperL As Integer = 0
    Private PrevYlowerR As Integer = 0

    Private Structure dataXY
        Dim a_xIndex As Integer
        Dim b_yValue As Double
    End Structure
    Private Structure dataHiLo
        Dim a_yValueHi As Double
        Dim b_yValueMedian As Double
        Dim c_yValueLo As Double
        Dim d_yAverage As Double
        Dim e_xItems As Integer
    End Structure
    Private Structure OHMLC
        Dim a_OpenX As Double
        Dim b_OpenY As Double
        Dim c_HighX As Double
        Dim d_HighY As Double
        Dim e_MediumX As Double
        Dim f_MediumY As Double
        Dim g_LowX As Double
        Dim h_LowY As Double
        Dim i_CloseX As Double
        Dim j_CloseY As Double
    End Structure

    ''' <summary>
    ''' Stretches the file's picture to the PictureBox's current Width and Height, ignoring aspect
    ''' ratio, and hands the new bitmap to the box. A blank or missing path returns without touching
    ''' the box, and any load or draw failure is swallowed the same way, so the box keeps its
    ''' previous image.
    ''' </summary>
    Public Sub fnGfx_BmpFileToPictureBox(ByVal SourceImageFilePath As String, ByRef DestinationPictureBox As PictureBox)
        '------------------------------------------------
        'VERIFIED
        'DESCRIPTION:
        'Load the BMP image file
        'Resize the image to fit exactly into the PictureBox
        'Put image into PictureBox
        'DEPENDENCIES:
        'Imports System.Drawing
        'Imports System.Drawing.Drawing2D
        'Imports System.Drawing.Imaging
        'EXAMPLE:
        'objImage.fnGfx_BmpFileToPictureBox(strImagePath, PictureBox2)
        'NOTES:
        'HISTORY:
        '-Function written, 06-AUG-2004
        '------------------------------------------------
        'DECLARATIONS
        Dim sourceImageBitmap As Bitmap
        Dim destImageBitmap As Bitmap
        Dim destGraphics As Graphics
        Dim destLeft As Integer
        Dim destTop As Integer
        Dim destWidth As Integer
        Dim destHeight As Integer
        'CALCULATIONS
        On Error GoTo ErrorHandler
        ' Spaces are removed before both the existence check and the load, so both see the same
        ' path.
        SourceImageFilePath = Trim(SourceImageFilePath)
        If (File.Exists(SourceImageFilePath) = False) Then Exit Sub
        ' GDI+ keeps a file-backed Bitmap's file locked until it is disposed; drawing into a
        ' separate bitmap and disposing this one at the end leaves the file free while the box
        ' shows the copy.
        sourceImageBitmap = New Bitmap(SourceImageFilePath)
        destLeft = 0 : destTop = 0
        destWidth = DestinationPictureBox.Width
        destHeight = DestinationPictureBox.Height
        ' A PictureBox with zero width or height makes this constructor throw, which ends the call
        ' through the handler with the box unchanged.
        destImageBitmap = New Bitmap(destWidth, destHeight)
        destGraphics = Graphics.FromImage(destImageBitmap)
        destGraphics.InterpolationMode = InterpolationMode.HighQualityBicubic
        destGraphics.SmoothingMode = SmoothingMode.HighQuality
        destGraphics.DrawImage(sourceImageBitmap, destLeft, destTop, destWidth, destHeight)
        'CLEAN UP
        DestinationPictureBox.Image = destImageBitmap
        DestinationPictureBox.Refresh()
        ' The new bitmap is not disposed because the PictureBox now references it; only the
        ' Graphics and the file-backed source are released.
        destGraphics.Dispose() : destGraphics = Nothing
        sourceImageBitmap.Dispose()
        Exit Sub
ErrorHandler:
        On Error Resume Next 'IGNORE ERRORS
    End Sub
    ''' <summary>
    ''' Returns a new bitmap loaded from the file, optionally stretched. Each dimension is decided
    ''' on its own: zero or negative keeps the source size, 1 to 32766 replaces it, 32767 or more is
    ''' ignored. Example: a 640x480 file with (320, 0) yields 320x480. The caller receives a fresh
    ''' bitmap and is responsible for disposing it.
    ''' </summary>
    Public Function fnGfx_BmpFileToBmpRam(ByVal SourceImageFilePath As String, Optional ByVal DestinationWidth As Integer = 0, Optional ByVal DestinationHeight As Integer = 0) As Bitmap
        '------------------------------------------------
        'VERIFIED
        'DESCRIPTION:
        'Load the BMP image file
        'Resize the image to fit given parameters (optional)
        'Put image into BMP Ram object
        'DEPENDENCIES:
        'Imports System.Drawing
        'Imports System.Drawing.Drawing2D
        'Imports System.Drawing.Imaging
        'EXAMPLE:
        'imgImage = objImage.fnGfx_BmpFileToBmpRam(strImagePath)
        'NOTES:
        'HISTORY:
        '-Function written, 06-AUG-2004
        '------------------------------------------------
        'DECLARATIONS
        Dim srcBitmap As Bitmap
        Dim dstBitmap As Bitmap
        Dim dstGraphics As Graphics
        Dim dstLeft As Integer
        Dim dstTop As Integer
        Dim dstWidth As Integer
        Dim dstHeight As Integer
        'CALCULATION
        On Error GoTo ErrorHandler
        SourceImageFilePath = Trim(SourceImageFilePath)
        ' A missing file is routed to the handler so the caller gets a 1x1 bitmap rather than
        ' Nothing.
        If (File.Exists(SourceImageFilePath) = False) Then GoTo ErrorHandler
        srcBitmap = New Bitmap(SourceImageFilePath)
        dstWidth = srcBitmap.Width : dstHeight = srcBitmap.Height
        If (DestinationWidth > 0) Then
            If (DestinationWidth < 32767) Then dstWidth = DestinationWidth
        End If
        If (DestinationHeight > 0) Then
            If (DestinationHeight < 32767) Then dstHeight = DestinationHeight
        End If
        dstLeft = 0 : dstTop = 0
        dstBitmap = New Bitmap(dstWidth, dstHeight)
        dstGraphics = Graphics.FromImage(dstBitmap)
        dstGraphics.InterpolationMode = InterpolationMode.HighQualityBicubic
        dstGraphics.SmoothingMode = SmoothingMode.HighQuality
        ' Drawing to the destination's own Width and Height stretches the whole source onto it
        ' without cropping.
        dstGraphics.DrawImage(srcBitmap, dstLeft, dstTop, dstBitmap.Width, dstBitmap.Height)
        'CLEAN UP
        fnGfx_BmpFileToBmpRam = dstBitmap
        dstGraphics.Dispose() : dstGraphics = Nothing
        srcBitmap.Dispose()
        Exit Function
ErrorHandler:
        On Error Resume Next 'IGNORE ERRORS
        ' Fallback result for a missing file or any failure along the way.
        fnGfx_BmpFileToBmpRam = New Bitmap(1, 1)
    End Function
    ''' <summary>
    ''' Same stretch-to-box as fnGfx_BmpFileToPictureBox but from a bitmap already in memory; the
    ''' caller's bitmap is only read, since all work is done on a copy made first.
    ''' </summary>
    Public Sub fnGfx_BmpRamToPictureBox(ByRef SourceImageBitmap As Bitmap, ByRef DestinationPictureBox As PictureBox)
        '------------------------------------------------
        'VERIFIED
        'DESCRIPTION:
        'Load the given BMP Ram object
        'Resize the image to fit exactly into the PictureBox
        'Put image into PictureBox
        'DEPENDENCIES:
        'Imports System.Drawing
        'Imports System.Drawing.Drawing2D
        'Imports System.Drawing.Imaging
        'EXAMPLE:
        'objImage.fnGfx_BmpRamToPictureBox(imgSource, PictureBox1)
        'objImage.fnGfx_BmpRamToPictureBox(imgSource, Picture1)
        'NOTES:
        'HISTORY:
        '-Function written, 06-AUG-2004
        '------------------------------------------------
        'DECLARATIONS
        Dim srcBitmap As Bitmap
        Dim destImageBitmap As Bitmap
        Dim destGraphics As Graphics
        Dim destLeft As Integer
        Dim destTop As Integer
        Dim destWidth As Integer
        Dim destHeight As Integer
        'CALCULATIONS
        On Error GoTo ErrorHandler
        ' The copy constructor gives a separate bitmap of the same size, so nothing below draws on
        ' the caller's image.
        srcBitmap = New Bitmap(SourceImageBitmap)
        destLeft = 0 : destTop = 0
        destWidth = DestinationPictureBox.Width
        destHeight = DestinationPictureBox.Height
        destImageBitmap = New Bitmap(destWidth, destHeight)
        destGraphics = Graphics.FromImage(destImageBitmap)
        destGraphics.InterpolationMode = InterpolationMode.HighQualityBicubic
        destGraphics.SmoothingMode = SmoothingMode.HighQuality
        destGraphics.DrawImage(srcBitmap, destLeft, destTop, destWidth, destHeight)
        'CLEAN UP
        DestinationPictureBox.Image = destImageBitmap
        DestinationPictureBox.Refresh()
        destGraphics.Dispose() : destGraphics = Nothing
        Exit Sub
ErrorHandler:
        On Error Resume Next 'IGNORE ERRORS
    End Sub

    ''' <summary>
    ''' Returns a new bitmap copied from the PictureBox's current Image, with the same per-dimension
    ''' size rule as fnGfx_BmpFileToBmpRam. A box with no Image makes the copy throw, and the caller
    ''' then receives a 1x1 bitmap.
    ''' </summary>
    Public Function fnGfx_PictureBoxToBmpRam(ByRef SourcePictureBox As PictureBox, Optional ByVal DestinationWidth As Integer = 0, Optional ByVal DestinationHeight As Integer = 0) As Bitmap
        '------------------------------------------------
        'VERIFIED
        'DESCRIPTION:
        'Resize the image to fit given parameters (optional)
        'Put image into BMP Ram object
        'DEPENDENCIES:
        'Imports System.Drawing
        'Imports System.Drawing.Drawing2D
        'Imports System.Drawing.Imaging
        'EXAMPLE:
        'imgDestination = objWaveImage.fnGfx_PictureBoxToBmpRam(PictureBox1)
        'NOTES:
        'HISTORY:
        '-Function written, 06-AUG-2004
        '------------------------------------------------
        'DECLARATIONS
        Dim srcBitmap As Bitmap
        Dim dstBitmap As Bitmap
        Dim dstGraphics As Graphics
        Dim dstLeft As Integer
        Dim dstTop As Integer
        Dim dstWidth As Integer
        Dim dstHeight As Integer
        'CALCULATION
        On Error GoTo ErrorHandler
        srcBitmap = New Bitmap(SourcePictureBox.Image)
        dstWidth = srcBitmap.Width : dstHeight = srcBitmap.Height
        If (DestinationWidth > 0) Then
            If (DestinationWidth < 32767) Then dstWidth = DestinationWidth
        End If
        If (DestinationHeight > 0) Then
            If (DestinationHeight < 32767) Then dstHeight = DestinationHeight
        End If
        dstLeft = 0 : dstTop = 0
        dstBitmap = New Bitmap(dstWidth, dstHeight)
        dstGraphics = Graphics.FromImage(dstBitmap)
        dstGraphics.InterpolationMode = InterpolationMode.HighQualityBicubic
        dstGraphics.SmoothingMode = SmoothingMode.HighQuality
        dstGraphics.DrawImage(srcBitmap, dstLeft, dstTop, dstBitmap.Width, dstBitmap.Height)
        'CLEAN UP
        fnGfx_PictureBoxToBmpRam = dstBitmap
        dstGraphics.Dispose() : dstGraphics = Nothing
        Exit Function
ErrorHandler:
        On Error Resume Next 'IGNORE ERRORS
        fnGfx_PictureBoxToBmpRam = New Bitmap(1, 1)
    End Function
    ''' <summary>
    ''' Writes the bitmap, optionally stretched with the same per-dimension size rule, to a file.
    ''' Failures, such as an unwritable folder, end in the handler with no message and no file.
    ''' </summary>
    Public Sub fnGfx_BmpRamToBmpFile(ByRef SourceImageBitmap As Bitmap, ByVal ImageFilePath As String, Optional ByVal DestinationWidth As Integer = 0, Optional ByVal DestinationHeight As Integer = 0)
        '------------------------------------------------
        'VERIFIED
        'DESCRIPTION:
        'Load the given BMP Ram Object
        'Resize the image to fit given parameters (optional)
        'Save to image file to specified location.
        'DEPENDENCIES:
        'Imports System.Drawing
        'Imports System.Drawing.Drawing2D
        'Imports System.Drawing.Imaging
        'EXAMPLE:
        'objImage.fnGfx_BmpRamToBmpFile(imgScreenshot, strImagePath)
        'NOTES:
        'HISTORY:
        '-Function written, 09-SEP-2004
        '------------------------------------------------
        'DECLARATIONS
        Dim srcBitmap As Bitmap
        Dim dstBitmap As Bitmap
        Dim dstGraphics As Graphics
        Dim imageExt As String
        Dim dstLeft As Integer
        Dim dstTop As Integer
        Dim dstWidth As Integer
        Dim dstHeight As Integer
        'CALCULATIONS
        On Error GoTo ErrorHandler
        ImageFilePath = Trim(ImageFilePath) 'Cleanup
        ' The check is on the last four characters, case-insensitive, so "Shot.BMP" is kept as is
        ' while "shot.png" becomes "shot.png.bmp" and "shot" becomes "shot.bmp".
        imageExt = Right(LCase(ImageFilePath), 4)
        If (imageExt <> ".bmp") Then ImageFilePath = ImageFilePath & ".bmp"
        ' Working on a copy leaves the caller's bitmap unchanged whatever size is requested.
        srcBitmap = New Bitmap(SourceImageBitmap)
        dstWidth = srcBitmap.Width : dstHeight = srcBitmap.Height
        If (DestinationWidth > 0) Then
            If (DestinationWidth < 32767) Then dstWidth = DestinationWidth
        End If
        If (DestinationHeight > 0) Then
            If (DestinationHeight < 32767) Then dstHeight = DestinationHeight
        End If
        dstBitmap = New Bitmap(dstWidth, dstHeight)
        dstGraphics = Graphics.FromImage(dstBitmap)
        dstGraphics.InterpolationMode = InterpolationMode.HighQualityBicubic
        dstGraphics.SmoothingMode = SmoothingMode.HighQuality
        dstLeft = 0 : dstTop = 0
        dstGraphics.DrawImage(srcBitmap, dstLeft, dstTop, dstBitmap.Width, dstBitmap.Height)
        'EXTENSION CHECK
        imageExt = LCase(Right(Trim(ImageFilePath), 4))
        If (imageExt = ".bmp") Then
            dstBitmap.Save(ImageFilePath)
        ElseIf (imageExt = ".jpg") Then
            GoTo CleanUp
        Else
            MsgBox("Saving to unsupported format (*" & UCase(imageExt) & ") is not possible.", MsgBoxStyle.Exclamation, "Output error...")
        End If
        'CLEAN UP
CleanUp:
        dstGraphics.Dispose() : dstGraphics = Nothing
        Exit Sub
ErrorHandler:
        On Error Resume Next 'IGNORE ERRORS
    End Sub
    ''' <summary>
    ''' Same as fnGfx_BmpRamToBmpFile but the source is the PictureBox's Image and the save is
    ''' unconditional once the ".bmp" suffix is ensured. A box without an Image ends in the handler
    ''' with nothing written.
    ''' </summary>
    Public Sub fnGfx_PictureBoxToBmpFile(ByRef SourcePictureBox As PictureBox, ByVal ImageFilePath As String, Optional ByVal DestinationWidth As Integer = 0, Optional ByVal DestinationHeight As Integer = 0)
        '------------------------------------------------
        'VERIFIED
        'DESCRIPTION:
        'Resize the image to fit given parameters (optional)
        'Save image file to specified location.
        'DEPENDENCIES:
        'Imports System.Drawing
        'Imports System.Drawing.Drawing2D
        'Imports System.Drawing.Imaging
        'EXAMPLE:
        'objWaveImage.fnGfx_PictureBoxToBmpFile(PictureBox1, strImageFilePath, intEnlargeFrom - intEnlargeTo)
        'NOTES:
        'HISTORY:
        '-Function written, 06-AUG-2004
        '------------------------------------------------
        'DECLARATIONS
        Dim srcBitmap As Bitmap
        Dim dstBitmap As Bitmap
        Dim dstGraphics As Graphics
        Dim imageExt As String
        Dim dstWidth As Integer
        Dim dstHeight As Integer
        'CALCULATIONS
        On Error GoTo ErrorHandler
        ImageFilePath = Trim(ImageFilePath) 'Cleanup
        imageExt = Right(LCase(ImageFilePath), 4)
        If (imageExt <> ".bmp") Then ImageFilePath = ImageFilePath & ".bmp"
        srcBitmap = New Bitmap(SourcePictureBox.Image)
        dstWidth = srcBitmap.Width : dstHeight = srcBitmap.Height
        If (DestinationWidth > 0) Then
            If (DestinationWidth < 32767) Then dstWidth = DestinationWidth
        End If
        If (DestinationHeight > 0) Then
            If (DestinationHeight < 32767) Then dstHeight = DestinationHeight
        End If

        dstBitmap = New Bitmap(dstWidth, dstHeight)
        dstGraphics = Graphics.FromImage(dstBitmap)
        dstGraphics.InterpolationMode = InterpolationMode.HighQualityBicubic
        dstGraphics.SmoothingMode = SmoothingMode.HighQuality
        dstGraphics.DrawImage(srcBitmap, 0, 0, dstBitmap.Width, dstBitmap.Height)

        dstBitmap.Save(ImageFilePath) 'OUTPUT

        'CLEAN UP
        dstGraphics.Dispose() : dstGraphics = Nothing
        Exit Sub
ErrorHandler:
        On Error Resume Next 'IGNORE ERRORS
    End Sub
    ''' <summary>
    ''' Returns a new bitmap scaled by the two factors, which are multipliers rather than
    ''' percentages: 1 keeps a dimension, 0.5 halves it, 2 doubles it. The source is only read and
    ''' is not disposed. fnGfx_BmpRamPlot and fnGfx_BmpRamToJpgFile rely on this for smoothing and
    ''' resizing.
    ''' </summary>
    Public Function fnGfx_BmpRamResize(ByRef SourceImageBitmap As Bitmap, _
                                       Optional ByVal PercentScaleWidth As Double = 1, _
                                       Optional ByVal PercentScaleHeight As Double = 1) As Bitmap
        '------------------------------------------------
        'VERIFIED
        'DESCRIPTION:
        'Load the given BMP Ram Object
        'Resize the image by the given width and height scale factors.
        'DEPENDENCIES:
        'Imports System.Drawing
        'Imports System.Drawing.Drawing2D
        'Imports System.Drawing.Imaging
        'EXAMPLE:
        'NOTES:
        'HISTORY:
        '-Function written, 06-AUG-2004
        '------------------------------------------------
        'DECLARATIONS
        Dim dstWidth As Integer
        Dim dstHeight As Integer
        Dim dstBitmap As Bitmap
        Dim dstGraphics As Graphics
        Dim srcWidth As Integer
        Dim srcHeight As Integer
        'CALCULATIONS
        On Error GoTo ErrorHandler
        srcWidth = SourceImageBitmap.Width : srcHeight = SourceImageBitmap.Height

        ' Math.Round with no mode rounds halves to even, so an 801-pixel width at 0.5 (400.5)
        ' becomes 400, not 401; Option Strict Off lets the Double result go straight into the
        ' Integer.
        dstWidth = Math.Round(srcWidth * PercentScaleWidth, 0)
        dstHeight = Math.Round(srcHeight * PercentScaleHeight, 0)


        ' Clamping keeps the Bitmap constructor valid for zero, negative or tiny factors: any size
        ' that rounds below 1 becomes a 1-pixel dimension.
        If (dstWidth < 1) Then dstWidth = 1
        If (dstWidth > 32767) Then dstWidth = 32767
        If (dstHeight < 1) Then dstHeight = 1
        If (dstHeight > 32767) Then dstHeight = 32767
        dstBitmap = New Bitmap(dstWidth, dstHeight)
        dstGraphics = Graphics.FromImage(dstBitmap)
        dstGraphics.InterpolationMode = InterpolationMode.HighQualityBicubic
        dstGraphics.SmoothingMode = SmoothingMode.HighQuality
        dstGraphics.DrawImage(SourceImageBitmap, 0, 0, dstBitmap.Width, dstBitmap.Height)
        'CLEAN UP
        fnGfx_BmpRamResize = dstBitmap
        dstGraphics.Dispose() : dstGraphics = Nothing
        Exit Function
ErrorHandler:
        On Error Resume Next 'IGNORE ERRORS
        fnGfx_BmpRamResize = New Bitmap(1, 1)
    End Function

    ''' <summary>
    ''' Returns a new bitmap the size of the back image, with the front image stretched into the
    ''' inclusive rectangle from (UpperLeftX, UpperLeftY) to (LowerRightX, LowerRightY) and drawn
    ''' over it at the given opacity, a fraction from 0 to 1. Neither input bitmap is drawn on.
    ''' </summary>
    Public Function fnGfx_BmpRamComposite(ByRef SourceImageBitmapBack As Bitmap, _
                                          ByRef SourceImageBitmapFront As Bitmap, _
                                          Optional ByVal UpperLeftX As Integer = 0, _
                                          Optional ByVal UpperLeftY As Integer = 0, _
                                          Optional ByVal LowerRightX As Integer = 0, _
                                          Optional ByVal LowerRightY As Integer = 0, _
                                          Optional ByVal OpacityPercentFront As Double = 0.5) As Bitmap
        '------------------------------------------------
        'VERIFIED
        'DESCRIPTION:
        'Create two BMP Ram Objects from image files
        'Composite a new image by overlaying one image on top of the other image via the given criteria
        'Return the new image
        'DEPENDENCIES:
        'Imports System.Drawing
        'Imports System.Drawing.Drawing2D
        'Imports System.Drawing.Imaging
        'EXAMPLE:
        'imgComposite = fnGfx_BmpRamComposite(storeImageBack, storeImageFront, 0, 0, 100, 100, 50.15)
        'NOTES:
        'HISTORY:
        '-Function written, 06-AUG-2004
        '------------------------------------------------
        'DECLARATIONS
        Dim graphicalDraw As Graphics
        Dim bmpComposite As Bitmap
        Dim bmpFrontCopy As Bitmap
        Dim widthBack As Integer
        Dim heightBack As Integer
        Dim widthDest As Integer
        Dim heightDest As Integer
        'CALCULATIONS
        On Error GoTo ErrorHandler
        widthBack = SourceImageBitmapBack.Width : heightBack = SourceImageBitmapBack.Height
        If (UpperLeftX < 0) Then UpperLeftX = 0
        If (UpperLeftY < 0) Then UpperLeftY = 0
        ' Only the lower-right corner is clamped to the back image's last pixel; the upper-left
        ' corner is only kept non-negative.
        If (LowerRightX >= widthBack) Then LowerRightX = widthBack - 1
        If (LowerRightY >= heightBack) Then LowerRightY = heightBack - 1
        widthDest = LowerRightX - UpperLeftX + 1
        heightDest = LowerRightY - UpperLeftY + 1
        ' A width or height of 1 or less falls back to the full back dimension. With the default
        ' all-zero corners, widthDest = 0 - 0 + 1 = 1, so the front is stretched over the whole
        ' back image.
        If (widthDest <= 1) Then widthDest = widthBack
        If (heightDest <= 1) Then heightDest = heightBack
        ' The back bitmap itself is returned, not a copy, so the result and the back argument are
        ' the same object and disposing one disposes the other.
        If (OpacityPercentFront <= 0) Then 'BACK TOTALLY VISIBLE, FRONT TOTALLY INVISIBLE
            fnGfx_BmpRamComposite = SourceImageBitmapBack
            Exit Function
        End If
        'SET OPACITY OF SOURCE IMAGE (Make transparent)
        bmpFrontCopy = New Bitmap(SourceImageBitmapFront.Width, _
                                  SourceImageBitmapFront.Height)
        bmpComposite = New Bitmap(SourceImageBitmapBack.Width, _
                                  SourceImageBitmapBack.Height)

        '-Set opacity of source data
        graphicalDraw = Graphics.FromImage(bmpFrontCopy)
        graphicalDraw.InterpolationMode = InterpolationMode.HighQualityBicubic
        graphicalDraw.SmoothingMode = SmoothingMode.HighQuality
        graphicalDraw.CompositingMode = CompositingMode.SourceOver
        graphicalDraw.CompositingQuality = CompositingQuality.HighQuality
        ' The front is redrawn into its own bitmap so the per-pixel alpha change below never
        ' alters the caller's front image.
        graphicalDraw.DrawImage(SourceImageBitmapFront, 0, 0, bmpFrontCopy.Width, bmpFrontCopy.Height)
        ' Opacity of 1 or more skips the fade and keeps the front's own alpha, so a value such as
        ' 50.15 draws the front unfaded.
        If (OpacityPercentFront < 1) Then
            Dim opacityInt As Integer
            Dim pixelFaded As Color
            Dim pixelFront As Color
            Dim swX As Integer
            Dim swY As Integer
            ' Example: 0.5 gives 255 x 0.5 = 127.5, which rounds to even as 128.
            opacityInt = Math.Round(255 * OpacityPercentFront, 0)
            For swX = 0 To bmpFrontCopy.Width - 1 Step 1
                For swY = 0 To bmpFrontCopy.Height - 1 Step 1
                    pixelFront = bmpFrontCopy.GetPixel(swX, swY)
                    ' The alpha is replaced, not multiplied, so any transparency already in the
                    ' front image becomes the same uniform alpha.
                    pixelFaded = Color.FromArgb(opacityInt, pixelFront)
                    bmpFrontCopy.SetPixel(swX, swY, pixelFaded)
                Next
            Next
        End If
        'IMPOSE ONE IMAGE ONTO ANOTHER VIA NEW IMAGE FILE
        graphicalDraw.Dispose()
        graphicalDraw = Graphics.FromImage(bmpComposite)
        graphicalDraw.DrawImage(SourceImageBitmapBack, 0, 0, bmpComposite.Width, bmpComposite.Height)
        ' The new Graphics uses source-over blending by default, so the faded front mixes with the
        ' back image drawn just before it.
        graphicalDraw.DrawImage(bmpFrontCopy, UpperLeftX, UpperLeftY, widthDest, heightDest)
        'CLEAN UP
        fnGfx_BmpRamComposite = bmpComposite
        graphicalDraw.Dispose() : graphicalDraw = Nothing
        Exit Function
ErrorHandler:
        On Error Resume Next 'IGNORE ERRORS
        fnGfx_BmpRamComposite = New Bitmap(1, 1)
    End Function

    ''' <summary>
    ''' Sets the alpha of every pixel in an inclusive rectangle of the caller's bitmap to the given
    ''' opacity, working in place; colour channels are kept. With UndoPrevious, the rectangle stored
    ''' by the last successful call is first reset to full alpha, so repeated calls can move a faded
    ''' region without leaving earlier fades behind.
    ''' </summary>
    Public Sub fnGfx_BmpRamTransparent(ByRef DestinationImageBitmap As Bitmap, _
                                          Optional ByVal UpperLeftX As Integer = 0, _
                                          Optional ByVal UpperLeftY As Integer = 0, _
                                          Optional ByVal LowerRightX As Integer = 0, _
                                          Optional ByVal LowerRightY As Integer = 0, _
                                          Optional ByVal OpacityPercent As Double = 0.5, _
                                          Optional ByVal UndoPrevious As Boolean = False)
        '------------------------------------------------
        'DIFFERENCE FROM fnGfx_BmpRamOpacify: RETAINS SELF-REVERSION CAPABILITY
        'VERIFIED
        'DESCRIPTION:
        'Grab an existing bmpRam and make it transparent to, by a gradation %.
        'UR WorkArea, make it transparent by %, and return the result.
        'ie 20% transparent -- see 20% through
        'DEPENDENCIES: None
        'EXAMPLE:
        'NOTES:
        'HISTORY:
        '-Function written, 06-AUG-2004
        '------------------------------------------------
        'DECLARATIONS
        Dim swX As Integer
        Dim swY As Integer
        Dim pixelB As Color
        Dim pixelF As Color
        'CALCULATIONS
        On Error GoTo ErrorHandler
        If (UpperLeftX < 0) Then UpperLeftX = 0
        If (UpperLeftY < 0) Then UpperLeftY = 0
        If (LowerRightX >= DestinationImageBitmap.Width) Then LowerRightX = DestinationImageBitmap.Width - 1
        If (LowerRightY >= DestinationImageBitmap.Height) Then LowerRightY = DestinationImageBitmap.Height - 1
        ' The rectangle must span at least two pixels each way; the default all-zero corners exit
        ' here, so callers must pass real corners.
        If (LowerRightX <= UpperLeftX Or LowerRightY <= UpperLeftY) Then Exit Sub
        ' Opacity is a fraction; values outside 0..1 change nothing and leave the stored rectangle
        ' as it was.
        If (OpacityPercent < 0 Or OpacityPercent > 1) Then Exit Sub
        'UNDO TO FORMER TRANSPARENCY
        If (PrevXlowerR <= PrevXupperL) Then 'ERROR CHECK
            PrevXupperL = 0 : PrevYupperL = 0
            PrevXlowerR = DestinationImageBitmap.Width - 1
            PrevYlowerR = DestinationImageBitmap.Height - 1
        End If
        If (PrevYlowerR <= PrevYupperL) Then 'ERROR CHECK
            PrevXupperL = 0 : PrevYupperL = 0
            PrevXlowerR = DestinationImageBitmap.Width - 1
            PrevYlowerR = DestinationImageBitmap.Height - 1
        End If
        If (UndoPrevious = True) Then
            Dim pValue As Integer
            pValue = 255 'SOLID
            ' The stored rectangle belongs to whichever bitmap was processed last and is not
            ' clamped again; if this bitmap is smaller, GetPixel throws and the handler ends the
            ' call with only part of the pixels changed.
            For swX = PrevXupperL To PrevXlowerR Step 1
                For swY = PrevYupperL To PrevYlowerR Step 1
                    pixelF = DestinationImageBitmap.GetPixel(swX, swY)
                    pixelB = Color.FromArgb(pValue, pixelF)
                    DestinationImageBitmap.SetPixel(swX, swY, pixelB)
                Next
            Next
        End If

        'SET TO NEW TRANSPARENCY
        Dim pOpacity As Integer
        ' Example: 0.2 gives 255 x 0.2 = 51 as the alpha, so these pixels keep about a fifth of
        ' their weight when drawn over something else.
        pOpacity = Math.Round(255 * OpacityPercent, 0)
        For swX = UpperLeftX To LowerRightX Step 1
            For swY = UpperLeftY To LowerRightY Step 1
                pixelF = DestinationImageBitmap.GetPixel(swX, swY)
                pixelB = Color.FromArgb(pOpacity, pixelF)
                DestinationImageBitmap.SetPixel(swX, swY, pixelB)
            Next
        Next

        'SET NEW TRANS AS OLD TRANS FOR UNDO CAPABILITY
        PrevXupperL = UpperLeftX : PrevYupperL = UpperLeftY
        ' Stored only after the whole rectangle was faded, so an early exit leaves the previous
        ' rectangle available for the next undo.
        PrevXlowerR = LowerRightX : PrevYlowerR = LowerRightY

        Exit Sub
ErrorHandler:
        On Error Resume Next 'IGNORE ERRORS
    End Sub

    ''' <summary>
    ''' Returns a new opaque bitmap filled with one colour, each size clamped to 1..32767; the
    ''' defaults give a 1x1 black bitmap. fnGfx_BmpRamPlot uses it for its fallback image.
    ''' </summary>
    Public Function fnGfx_BmpRamBlank(Optional ByVal DestinationWidth As Integer = 1, _
                                      Optional ByVal DestinationHeight As Integer = 1, _
                                      Optional ByVal DestinationColorRed As Byte = 0, _
                                      Optional ByVal DestinationColorGreen As Byte = 0, _
                                      Optional ByVal DestinationColorBlue As Byte = 0) As Bitmap
        '------------------------------------------------
        'VERIFIED
        'DESCRIPTION:
        'Create BMP Ram Object of specified area and fill with specified color.
        'DEPENDENCIES:
        'Imports System.Drawing
        'Imports System.Drawing.Drawing2D
        'Imports System.Drawing.Imaging
        'EXAMPLE:
        'imgWork = fnGfx_BmpRamBlank(800, 200, 0, 0, 0)
        'NOTES:
        'HISTORY:
        '-Function written, 13-SEP-2004
        '------------------------------------------------
        'DECLARATIONS
        Dim dstBitmap As Bitmap
        Dim dstColor As Color
        Dim swColumn As Integer
        Dim swRow As Integer
        'CALCULATIONS
        On Error GoTo ErrorHandler
        If (DestinationWidth < 1) Then DestinationWidth = 1
        If (DestinationWidth > 32767) Then DestinationWidth = 32767
        If (DestinationHeight < 1) Then DestinationHeight = 1
        If (DestinationHeight > 32767) Then DestinationHeight = 32767
        dstBitmap = New Bitmap(DestinationWidth, DestinationHeight)
        dstColor = Color.FromArgb(255, DestinationColorRed, DestinationColorGreen, DestinationColorBlue)
        ' Every pixel is set individually to the opaque colour, column by column.
        For swColumn = 0 To dstBitmap.Width - 1 Step 1
            For swRow = 0 To dstBitmap.Height - 1 Step 1
                dstBitmap.SetPixel(swColumn, swRow, dstColor)
            Next
        Next
        fnGfx_BmpRamBlank = dstBitmap
        Exit Function
ErrorHandler:
        On Error Resume Next 'IGNORE ERRORS
        fnGfx_BmpRamBlank = New Bitmap(1, 1)
    End Function

    ''' <summary>
    ''' Changes colour saturation in place. Each channel moves relative to the pixel's grey average:
    ''' new = avg + (channel - avg) x k, with k = StrengthPercent / 0.5 after clamping to
    ''' 0.0001..0.9999. So 0.5 leaves colours as they are, lower values pull toward grey, and higher
    ''' values push up to almost twice as far from grey. Every output pixel is fully opaque,
    ''' whatever its alpha was.
    ''' </summary>
    Public Sub fnGfx_BmpRamIntensify(ByRef DestinationImageBitmap As Bitmap, _
                                      Optional ByVal StrengthPercent As Double = 0.5)
        '------------------------------------------------
        'VERIFIED
        'DESCRIPTION:
        'Grab an existing bmpRam and apply a pixel value intensifier algorithm.
        'UR WorkArea, apply a pixel value intensifier algorithm and return the result.
        'DEPENDENCIES: None
        'EXAMPLE:
        'Call fnGfx_BmpRamIntensify(imgSource,0.90) 'Maximum brightening on source data
        'NOTES:
        'HISTORY:
        '-Function written, 06-AUG-2004
        '------------------------------------------------
        'DECLARATIONS
        Dim swColumn As Integer
        Dim swRow As Integer
        Dim avg As Double
        Dim valR As Integer
        Dim valG As Integer
        Dim valB As Integer
        Dim valDelta As Double
        Dim colorIN As Color
        Dim colorOUT As Color
        'Allow for better looking effect than with Color Adjustments only
        On Error GoTo ErrorHandler
        ' Clamping keeps k strictly between 0 and 2, so even the smallest strength keeps a trace
        ' of the colour differences.
        If (StrengthPercent < 0.0001) Then StrengthPercent = 0.0001
        If (StrengthPercent > 0.9999) Then StrengthPercent = 0.9999
        'CONVERT 50% INTO 100% FOR BETTER CALCULATION
        StrengthPercent = StrengthPercent / 0.5
        For swColumn = 0 To DestinationImageBitmap.Width - 1 Step 1
            For swRow = 0 To DestinationImageBitmap.Height - 1 Step 1
                colorIN = DestinationImageBitmap.GetPixel(swColumn, swRow)
                valR = colorIN.R : valG = colorIN.G : valB = colorIN.B
                ' Example: pixel (200, 100, 0) has avg 100; with strength 0.75, k = 1.5, giving R
                ' = 100 + 150 = 250, G = 100 and B = 100 - 150 = -50, which is clamped to 0.
                avg = (valR + valG + valB) / 3
                valDelta = valR - avg
                valDelta = valDelta * StrengthPercent
                ' Assigning the Double to an Integer under Option Strict Off rounds halves to even
                ' before the 0..255 clamp.
                valR = valDelta + avg
                If (valR < 0) Then valR = 0
                If (valR > 255) Then valR = 255

                valDelta = valG - avg
                valDelta = valDelta * StrengthPercent
                valG = valDelta + avg
                If (valG < 0) Then valG = 0
                If (valG > 255) Then valG = 255

                valDelta = valB - avg
                valDelta = valDelta * StrengthPercent
                valB = valDelta + avg
                If (valB < 0) Then valB = 0
                If (valB > 255) Then valB = 255

                ' The three-argument FromArgb sets alpha to 255, which is where the original
                ' transparency is lost.
                colorOUT = Color.FromArgb(valR, valG, valB)
                DestinationImageBitmap.SetPixel(swColumn, swRow, colorOUT)
            Next
        Next

        Exit Sub
ErrorHandler:
        On Error Resume Next 'IGNORE ERRORS
    End Sub

    ''' <summary>
    ''' Renders the series as a filled waveform of DestinationWidth x DestinationHeight. The data is
    ''' resampled to three samples per output column and drawn into a working bitmap enlarged by the
    ''' same factor. Each column is filled either in the foreground colour or with a gradient from
    ''' black at the baseline, the shape is outlined, optionally smoothed and flipped, and the
    ''' result is resized to the requested size. Any failure returns a blank bitmap in the
    ''' background colour.
    ''' </summary>
    Public Function fnGfx_BmpRamPlot(ByRef SourceData() As Double, _
                                     ByVal MaximizeData As Boolean, _
                                     ByVal DestinationWidth As Integer, _
                                     ByVal DestinationHeight As Integer, _
                                     Optional ByVal ColorBackRed As Byte = 0, _
                                     Optional ByVal ColorBackGreen As Byte = 0, _
                                     Optional ByVal ColorBackBlue As Byte = 0, _
                                     Optional ByVal ForeIsInvertedBack As Boolean = True, _
                                     Optional ByVal ColorForeRed As Byte = 255, _
                                     Optional ByVal ColorForeGreen As Byte = 255, _
                                     Optional ByVal ColorForeBlue As Byte = 255, _
                                     Optional ByVal BackIsInvertedFore As Boolean = False, _
                                     Optional ByVal UseGradientBlending As Boolean = True, _
                                     Optional ByVal UseSmoothing As Boolean = True, _
                                     Optional ByVal FlipImage As Boolean = False) As Bitmap
        '------------------------------------------------
        'DESCRIPTION:
        'Plot a series of double values as a filled waveform in a bitmap object.
        'Will Zero - scale (OutMax - OutMin) the data and scale (DestMax - DestMin) it as well.
        'DEPENDENCIES:
        'Imports System.Drawing
        'EXAMPLE:
        'HISTORY:
        'fnGfx_BmpRamPlot: 19-SEP-2004
        '------------------------------------------------
        'DECLARATIONS
        'LOCAL
        Dim swColumn As Integer
        Dim colorForeGround As Color
        Dim colorBackGround As Color
        Dim bmpImage As Bitmap
        Dim bmpData() As Double
        Dim destvectorLen As Integer
        Dim bmpFinal As Bitmap
        'CALCULATIONS
        On Error GoTo ErrorHandler
        ' ForeIsInvertedBack is checked first and defaults to True, so by default the foreground
        ' arguments are ignored and the waveform colour is the complement of the background, e.g.
        ' background (0, 0, 64) gives (255, 255, 191). BackIsInvertedFore applies only when
        ' ForeIsInvertedBack is False. This runs before the data checks, so the fallback blank
        ' also uses the adjusted background.
        If (ForeIsInvertedBack) Then 'CREATE FORECOLOR (WAVEFORM COLOR) FROM BACKGROUND COLOR
            ColorForeRed = 255 - ColorBackRed
            ColorForeGreen = 255 - ColorBackGreen
            ColorForeBlue = 255 - ColorBackBlue
        ElseIf (BackIsInvertedFore) Then 'CREATE BACKCOLOR (BACKGROUND COLOR) FROM FORECOLOR (WAVEFORM COLOR)
            ColorBackRed = 255 - ColorForeRed
            ColorBackGreen = 255 - ColorForeGreen
            ColorBackBlue = 255 - ColorForeBlue
        End If
        If (SourceData Is Nothing) = True Then GoTo ErrorHandler
        ' At least two samples are needed; a shorter array goes straight to the blank fallback.
        If (UBound(SourceData, 1) < 1) Then GoTo ErrorHandler
        colorForeGround = Color.FromArgb(255, ColorForeRed, ColorForeGreen, ColorForeBlue)
        colorBackGround = Color.FromArgb(255, ColorBackRed, ColorBackGreen, ColorBackBlue)
        If (DestinationWidth < 1) Then DestinationWidth = 1
        If (DestinationHeight < 1) Then DestinationHeight = 1
        ReDim bmpData(0)
        'CALCULATE BMP WIDTH
        destvectorLen = DestinationWidth * 3
        ' Three samples per output column give the working image extra resolution that the final
        ' downscale turns into smoother edges. MaximizeData picks which resampling path prepares
        ' the series; the plotting below reads each value as a fraction of the image height, so
        ' the series is expected to lie between 0 and 1.
        If (MaximizeData = True) Then
            bmpData = fnNum_ArrayResizeY(fnNum_ArrayResizeX(SourceData, destvectorLen, False, False), 1, 0)
        Else
            bmpData = fnNum_ArrayResizeX(SourceData, destvectorLen, False, True)
        End If
        If (bmpData Is Nothing) = True Then GoTo ErrorHandler
        If (UBound(bmpData, 1) = 0) Then GoTo ErrorHandler

        'PLOT DATA SERIES
        Dim stepRatio As Double
        Dim bmpHandle As Graphics
        Dim pointRam() As Point
        Dim penFore As Pen
        Dim penBack As Pen
        Dim ptrSwitch As Integer
        Dim yMax As Double
        Dim swZero As Integer
        Dim colorArray() As Color
        Dim gradStep As Double
        Dim ptrGradient As Double
        Dim bmpHalf As Bitmap
        Dim swRow As Integer

        ' stepRatio is about 3, and scaling the height by it keeps the working image's aspect
        ' equal to the requested one. Example: 600 samples for width 200 and height 50 give ratio
        ' 3 and a 600x150 working image.
        stepRatio = (UBound(bmpData, 1) + 1) / DestinationWidth
        bmpImage = New Bitmap(UBound(bmpData, 1) + 1, _
                              CInt(Math.Round(DestinationHeight * stepRatio, 0)))
        bmpHandle = Graphics.FromImage(bmpImage)
        bmpHandle.InterpolationMode = InterpolationMode.HighQualityBicubic
        bmpHandle.SmoothingMode = SmoothingMode.HighQuality
        ' One point per sample plus a baseline anchor at each end, so the points form a closed
        ' shape for the outline drawn later.
        ReDim pointRam(UBound(bmpData, 1) + 2)
        yMax = bmpImage.Height
        For swColumn = 1 To UBound(pointRam, 1) - 1 Step 1
            pointRam(swColumn).X = swColumn
            ' Sample k sits at X = k + 1; a value of 1 reaches row 0 at the top, and 0 maps to Y =
            ' Height, just below the last row.
            pointRam(swColumn).Y = bmpImage.Height - CInt(bmpData(swColumn - 1) * yMax)
        Next
        ' Point 0 is the bottom-left anchor on the last row, the baseline used by every fill
        ' below.
        pointRam(0).X = 0 : pointRam(0).Y = bmpImage.Height - 1
        ' The first sample point is moved onto the left edge, directly above the anchor.
        pointRam(1).X = 0

        ' At X = k + 1 the last sample would land at X = Width, one past the right edge, so it is
        ' pulled back to Width - 1.
        pointRam(UBound(pointRam, 1) - 1).X = bmpImage.Width - 1

        ' The bottom-right anchor mirrors point 0, closing the shape along the baseline.
        pointRam(UBound(pointRam, 1)).Y = pointRam(0).Y
        pointRam(UBound(pointRam, 1)).X = bmpImage.Width - 1
        bmpHandle.Clear(colorBackGround)
        swZero = bmpImage.Height - 1
        penFore = New Pen(colorForeGround)
        penBack = New Pen(colorBackGround)
        If (UseGradientBlending = False) Then
            For swColumn = 0 To UBound(pointRam, 1) Step 1
                ' Without gradients each point gets a one-pixel-wide vertical line from its height
                ' down to the baseline row swZero.
                bmpHandle.DrawLine(penFore, pointRam(swColumn).X, pointRam(swColumn).Y, pointRam(swColumn).X, swZero)
            Next
        Else
            ' The palette has one colour per working-image row, from black to the foreground
            ' colour.
            colorArray = fnGfx_ColorBlend(Color.Black, colorForeGround, bmpImage.Height)
            For ptrSwitch = 0 To UBound(pointRam, 1) Step 1
                ' gradStep stretches the whole palette over this column's filled height, so every
                ' column runs from black at the baseline to nearly the full foreground colour at
                ' its top. Example: a palette of 150, a peak at Y = 100 and swZero 149 give 50
                ' rows and a step of 3, using entries 0, 3, ..., 147.
                gradStep = (UBound(colorArray, 1) + 1) / ((swZero + 1) - pointRam(ptrSwitch).Y)
                ptrGradient = 0
                For swRow = swZero To pointRam(ptrSwitch).Y Step -1
                    bmpImage.SetPixel(pointRam(ptrSwitch).X, swRow, colorArray(CInt((ptrGradient))))
                    ptrGradient = ptrGradient + gradStep
                Next swRow
            Next
        End If

        'CLEAN UP
        bmpHandle.DrawPolygon(penBack, pointRam)
        ' The closed outline drawn just above in the background colour covers the border pixels of
        ' the filled shape before the pens and Graphics are released.
        penBack.Dispose()
        penFore.Dispose()
        bmpHandle.Dispose()

        'NOW WORK WAVEFORM AND OVERSAMPLE
        If (UseSmoothing = True) Then
            ' Halving then doubling with bicubic interpolation blurs hard pixel steps. A size can
            ' lose a pixel: an odd width of 601 halves to 300 (the half rounds to even) and
            ' doubles back to 600; the final resize then sets the exact size.
            bmpHalf = fnGfx_BmpRamResize(bmpImage, 0.5, 0.5) 'DOWNSAMPLE
            bmpImage.Dispose()
            bmpImage = fnGfx_BmpRamResize(bmpHalf, 2, 2) 'UPSAMPLE
            bmpHalf.Dispose()
        End If
        If (FlipImage) Then 'USED FOR SHOWING INVERSE NORMAL WAVEFORMS
            ' Rotate180FlipX equals a vertical flip, so the fill hangs from the top edge while the
            ' left-to-right order of samples is kept.
            bmpImage.RotateFlip(RotateFlipType.Rotate180FlipX)
        End If

        'PREPARE FINAL PRODUCT
        bmpFinal = fnGfx_BmpRamResize(bmpImage, DestinationWidth / bmpImage.Width, DestinationHeight / bmpImage.Height)
        ' The final resize used requested size over working size as its factors, e.g. 600x150 to
        ' 200x50 uses 1/3 on both axes, so the result matches the destination size up to rounding.
        bmpImage.Dispose()
        fnGfx_BmpRamPlot = bmpFinal
        Exit Function

ErrorHandler:
        On Error Resume Next 'IGNORE ERRORS
        ' The fallback uses the background after the inversion step above, and the clamped sizes
        ' when the failure came after clamping.
        fnGfx_BmpRamPlot = fnGfx_BmpRamBlank(DestinationWidth, DestinationHeight, ColorBackRed, ColorBackGreen, ColorBackBlue)
    End Function

    ''' <summary>
    ''' Returns DesiredIndexes colours, linearly interpolated per channel from ColorFrom at index 0
    ''' to ColorTo at the last index, all opaque. Example: black to white with 4 indexes steps by
    ''' 85, giving 0, 85, 170 and 255 in each channel. Fewer than 3 indexes returns a one-element
    ''' array holding an unset Color.
    ''' </summary>
    Public Function fnGfx_ColorBlend(ByVal ColorFrom As Color, ByVal ColorTo As Color, ByVal DesiredIndexes As Integer) As Color()
        '------------------------------------------------
        'DESCRIPTION: Build a gradient fill of colors based on two endpoint colors and a given number of desired indexes.
        'DEPENDENCIES: Imports System.Drawing
        'EXAMPLE:
        'NOTES: Early version 2,045 lines of code, obsolete as of 17-SEP-2004, use clsWaveImage4
        'HISTORY:
        '-Function Edit, 15-OCT-2004
        '------------------------------------------------
        On Error GoTo ErrorHandler
        'DECLARATIONS
        Dim arrayColorR() As Integer
        Dim arrayColorG() As Integer
        Dim arrayColorB() As Integer
        Dim swColumn As Integer
        Dim stepX As Double
        Dim equation As Double
        Dim arrayColor() As Color
        'CALCULATIONS
        If (DesiredIndexes < 3) Then GoTo ErrorHandler
        ReDim arrayColorR(DesiredIndexes - 1)
        ReDim arrayColorG(DesiredIndexes - 1)
        ReDim arrayColorB(DesiredIndexes - 1)
        arrayColorR(0) = ColorFrom.R : arrayColorR(UBound(arrayColorR, 1)) = ColorTo.R
        arrayColorG(0) = ColorFrom.G : arrayColorG(UBound(arrayColorG, 1)) = ColorTo.G
        arrayColorB(0) = ColorFrom.B : arrayColorB(UBound(arrayColorB, 1)) = ColorTo.B

        ' The step is the channel difference over the number of gaps, DesiredIndexes - 1; the
        ' running Double sum is rounded into each Integer slot, while the endpoints were set
        ' directly so they stay exact.
        stepX = (arrayColorR(UBound(arrayColorR, 1)) - arrayColorR(0)) / UBound(arrayColorR, 1)
        equation = arrayColorR(0)
        For swColumn = 1 To UBound(arrayColorR, 1) - 1 Step 1
            equation = equation + stepX
            arrayColorR(swColumn) = equation
        Next

        stepX = (arrayColorG(UBound(arrayColorG, 1)) - arrayColorG(0)) / UBound(arrayColorG, 1)
        equation = arrayColorG(0)
        For swColumn = 1 To UBound(arrayColorG, 1) - 1 Step 1
            equation = equation + stepX
            arrayColorG(swColumn) = equation
        Next

        stepX = (arrayColorB(UBound(arrayColorB, 1)) - arrayColorB(0)) / UBound(arrayColorB, 1)
        equation = arrayColorB(0)
        For swColumn = 1 To UBound(arrayColorB, 1) - 1 Step 1
            equation = equation + stepX
            arrayColorB(swColumn) = equation
        Next

        ReDim arrayColor(DesiredIndexes - 1)
        For swColumn = 0 To UBound(arrayColor, 1) Step 1
            arrayColor(swColumn) = Color.FromArgb(255, arrayColorR(swColumn), arrayColorG(swColumn), arrayColorB(swColumn))
        Next
        fnGfx_ColorBlend = arrayColor
        Exit Function
ErrorHandler:
        On Error Resume Next
        ReDim fnGfx_ColorBlend(0)
        Exit Function
    End Function

    ''' <summary>
    ''' Maps the series linearly so its minimum becomes MinimumValue and its maximum becomes
    ''' MaximumValue. Example: {2, 4, 6} to 0..100 gives a step of 25 and {0, 50, 100}; swapped
    ''' bounds (100, 0) give {100, 50, 0}. Equal bounds, Nothing, or data with no spread return a
    ''' one-element array holding 0, and so does an empty array, which fails when element 0 is read.
    ''' </summary>
    Public Function fnNum_NormalizeToInteger(ByRef SourceData() As Double, _
                                             Optional ByVal MinimumValue As Integer = 0, _
                                             Optional ByVal MaximumValue As Integer = 100) As Integer()
        '------------------------------------------------
        'DESCRIPTION: Normalize data to N-bit Integer (32-bit = 2147483647)
        'DEPENDENCIES: Imports System.Drawing
        'EXAMPLE:
        'NOTES: Early version 4,445 lines of code, obsolete as of 17-SEP-2004, use clsMath4
        'HISTORY:
        '-Function Written, 9/11/2004 FUNC, MATH, NORMALIZE TO INTEGER
        '------------------------------------------------
        'DECLARATIONS
        Dim returnData() As Integer
        Dim N As Integer
        Dim dataMin As Double
        Dim dataMax As Double
        Dim calc As Double
        Dim stepN As Double
        Dim outMAX As Double
        'CALCULATIONS
        On Error GoTo ErrorHandler
        If (MinimumValue = MaximumValue) Then GoTo ErrorHandler
        If (SourceData Is Nothing) Then GoTo ErrorHandler

        outMAX = MaximumValue - MinimumValue
        ReDim returnData(UBound(SourceData, 1))
        dataMin = SourceData(0) : dataMax = dataMin
        For N = 0 To UBound(SourceData, 1)
            If (SourceData(N) < dataMin) Then dataMin = SourceData(N)
            If (SourceData(N) > dataMax) Then dataMax = SourceData(N)
        Next
        calc = dataMax - dataMin
        If (calc = 0) Then GoTo ErrorHandler
        stepN = outMAX / calc
        For N = 0 To UBound(SourceData, 1)
            ' CInt rounds halves to even, so a scaled value of 12.5 becomes 12.
            returnData(N) = MinimumValue + CInt((SourceData(N) - dataMin) * stepN)
        Next
        fnNum_NormalizeToInteger = returnData
        Exit Function
ErrorHandler:
        On Error Resume Next
        ReDim fnNum_NormalizeToInteger(0)
        Exit Function
    End Function

    ''' <summary>
    ''' Shifts data whose minimum is negative up so that minimum becomes 0, then divides by the
    ''' shifted maximum; a positive minimum is not shifted. With PulldownOnly, the default, the
    ''' division happens only when the maximum exceeds 1, so data already inside 0..1 comes back
    ''' unchanged. Example: {-2, 0, 6} shifts to {0, 2, 8} and divides by 8 to {0, 0.25, 1}; {2, 4}
    ''' without PulldownOnly gives {0.5, 1}.
    ''' </summary>
    Public Function fnNum_NormalizeZeroToOne(ByRef SourceData() As Double, Optional ByVal PulldownOnly As Boolean = True) As Double()
        '------------------------------------------------
        'DESCRIPTION: Normalize to Zero-Scale (OutMin) 0 to One (OutMax)
        'DEPENDENCIES: Imports System.Drawing
        'EXAMPLE:
        'NOTES: Early version 4,445 lines of code, obsolete as of 17-SEP-2004, use clsMath4
        'HISTORY:
        '-Function Written, 9/11/2004 FUNC, MATH, NORMALIZE TO 1, ZERO-MIN
        '------------------------------------------------
        'DECLARATIONS
        Dim returnData() As Double
        Dim N As Integer
        Dim dataMin As Double
        Dim dataMax As Double
        Dim calc As Double
        Dim zeroValue As Double 'USED TO SHIFT ANY MINUS VALUES TO ZERO FOR NORMALIZED SCALE
        Dim stepN As Double
        'CALCULATIONS
        On Error GoTo ErrorHandler
        If (SourceData Is Nothing) Then GoTo ErrorHandler
        ReDim returnData(UBound(SourceData, 1))
        dataMin = SourceData(0) : dataMax = dataMin
        For N = 0 To UBound(SourceData, 1)
            If (SourceData(N) < dataMin) Then dataMin = SourceData(N)
            If (SourceData(N) > dataMax) Then dataMax = SourceData(N)
            returnData(N) = SourceData(N)
        Next
        'PERFORM ZERO SCALE OF ANY ARRAY VALUES EQUALLING LESS THAN ZERO
        zeroValue = 0
        If (dataMin < 0) Then
            zeroValue = -dataMin
            For N = 0 To UBound(SourceData, 1)
                returnData(N) = zeroValue + returnData(N)
            Next
            dataMax = dataMax + zeroValue
        End If
        ' When the shifted maximum equals the unshifted minimum, control goes to the handler,
        ' which returns a one-element array holding 0.
        calc = dataMax - dataMin : If (calc = 0) Then GoTo ErrorHandler
        stepN = 1 / dataMax
        If (PulldownOnly = True) Then
            If (dataMax > 1) Then
                For N = 0 To UBound(returnData, 1) Step 1
                    returnData(N) = returnData(N) * stepN
                Next
            End If
        Else
            For N = 0 To UBound(returnData, 1) Step 1
                returnData(N) = returnData(N) * stepN
            Next
        End If
        fnNum_NormalizeZeroToOne = returnData
        Exit Function
ErrorHandler:
        On Error Resume Next
        ReDim fnNum_NormalizeZeroToOne(0)
    End Function

    ''' <summary>
    ''' Saves the bitmap as a JPEG, optionally resized per axis. ".jpg" is appended unless the path
    ''' already ends with it, so "photo.jpeg" becomes "photo.jpeg.jpg". Quality is 100 or 50 on the
    ''' encoder's 0..100 scale. The caller's bitmap is not disposed; only a temporary resized copy
    ''' is.
    ''' </summary>
    Public Sub fnGfx_BmpRamToJpgFile(ByRef SourceImageBitmap As Bitmap, _
                               ByVal ImageFilePath As String, _
                               Optional ByVal IsHighQuality As Boolean = True, _
                               Optional ByVal DestinationWidth As Integer = 0, _
                               Optional ByVal DestinationHeight As Integer = 0)
        '------------------------------------------------
        'VERIFIED
        'DESCRIPTION:
        'Load the given BMP Ram Object
        'Resize the image to fit given parameters (optional)
        'Save to image file to specified location.
        'DEPENDENCIES:
        'Imports System.Drawing
        'Imports System.Drawing.Drawing2D
        'Imports System.Drawing.Imaging
        'EXAMPLE:
        'objImage.fnGfx_BmpRamToJpgFile(Me.pnlScreenWorkArea.Image, strImagePath)
        'NOTES:
        'HISTORY:
        '-Function written, 09-SEP-2004
        '------------------------------------------------
        'DECLARATIONS
        Dim imageExt As String
        Dim getCode As Imaging.ImageCodecInfo
        Dim getEncoder As System.Drawing.Imaging.Encoder
        Dim ePars As EncoderParameters
        Dim ePar As EncoderParameter
        Dim dstBitmap As Bitmap
        Dim flagResize As Boolean
        Dim ratioStretchWidth As Double
        Dim ratioStretchHeight As Double
        'CALCULATIONS
        On Error GoTo ErrorHandler
        If (SourceImageBitmap.Width < 1) Then Exit Sub
        If (SourceImageBitmap.Height < 1) Then Exit Sub
        ImageFilePath = Trim(ImageFilePath) 'CLEANUP
        imageExt = Right(LCase(ImageFilePath), 4)
        If (imageExt <> ".jpg") Then ImageFilePath = ImageFilePath & ".jpg"

        'PERFORM RESIZE IF NECESSARY
        flagResize = False
        ratioStretchWidth = 1 : ratioStretchHeight = 1
        ' A positive size that differs from the source sets a stretch ratio for that axis; zero,
        ' negative or equal sizes leave it at 1. Example: 800x600 with (400, 0) gives ratios 0.5
        ' and 1 and is saved at 400x600.
        If (DestinationWidth > 0) Then
            If (DestinationWidth <> SourceImageBitmap.Width) Then _
            ratioStretchWidth = DestinationWidth / SourceImageBitmap.Width
        End If
        If (ratioStretchWidth <> 1) Then flagResize = True
        If (DestinationHeight > 0) Then
            If (DestinationHeight <> SourceImageBitmap.Height) Then _
            ratioStretchHeight = DestinationHeight / SourceImageBitmap.Height
        End If
        If (ratioStretchHeight <> 1) Then flagResize = True
        ' Without a resize the caller's bitmap is saved directly, which is why the dispose below
        ' depends on flagResize.
        dstBitmap = SourceImageBitmap
        If (flagResize = True) Then dstBitmap = fnGfx_BmpRamResize(SourceImageBitmap, ratioStretchWidth, ratioStretchHeight)

        ' This Save overload takes the codec object together with the quality parameter, so the
        ' JPEG codec is looked up by its format GUID first.
        getCode = fnGfx_EncoderGetInfo(Imaging.ImageFormat.Jpeg)
        getEncoder = Encoder.Quality
        ePars = New EncoderParameters(1)
        If (IsHighQuality = True) Then
            ePar = New EncoderParameter(getEncoder, 100L)
        Else
            ePar = New EncoderParameter(getEncoder, 50L)
        End If
        ePars.Param(0) = ePar
        dstBitmap.Save(ImageFilePath, getCode, ePars)
        If (flagResize = True) Then dstBitmap.Dispose()
' Success also falls through to this label; On Error Resume Next here just lets the sub end.
ErrorHandler:
        On Error Resume Next 'IGNORE ERRORS
    End Sub
    ''' <summary>
    ''' Linear search of the installed GDI+ encoders for the one whose FormatID matches the format's
    ''' GUID, returning Nothing when none matches.
    ''' </summary>
    Private Function fnGfx_EncoderGetInfo(ByVal DestinationFormat As Imaging.ImageFormat) As Imaging.ImageCodecInfo
        'VERIFIED
        'get a collection of all image codecs for all image formats
        On Error GoTo ErrorHandler
        Dim j As Integer
        Dim encoders() As Imaging.ImageCodecInfo
        encoders = Imaging.ImageCodecInfo.GetImageEncoders()
        j = 0
        While j < encoders.Length
            If encoders(j).FormatID = DestinationFormat.Guid Then
                Return encoders(j)
            End If
            j += 1
        End While
        Return Nothing
ErrorHandler:
        On Error Resume Next
    End Function
End Class
