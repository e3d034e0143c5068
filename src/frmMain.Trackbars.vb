' Handles the form's effect-parameter sliders, the preview-location scroll bar, the output radio
' buttons, and the right-click help for many controls. A change of output re-runs setInterface but
' keeps the slider position and preview state the user had. A move of the preview-location bar
' runs setPrevLocCentre, which calls doGraphHighlight to shade a window on the left and right
' channel pictures and to reset prevLenSeconds and the from/to labels. The five trackbars share
' one value from 0 to 1 through updateTrackbars, with trackbarsAreUpdating set while they are
' written. Right-button MouseDown handlers show help and the matching MouseUp handlers call
' revokeHelp.
Imports System.Math

Partial Public NotInheritable Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Parameter interfaces"


    'Change audio preview output
    Private Sub radOutBitSrc_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radOutBitSrc.CheckedChanged
        ' CheckedChanged also fires when this button is cleared, so the handler returns in that
        ' case and only the newly checked button runs the rest.
        If Not radOutBitSrc.Checked Then Exit Sub
        ' The preview flag and trkParam are captured before setInterface and restored after it, so
        ' switching output keeps the user's slider position and preview state.
        Dim currentPrevPlayStatus As Boolean = userIsPreviewing
        Dim oldSliderValue As Integer = trkParam.Value
        Call setInterface()
        trkParam.Value = oldSliderValue
        userIsPreviewing = currentPrevPlayStatus
        ' If a preview was running, play is clicked again so playback starts with the interface
        ' that was just set.
        If userIsPreviewing Then cmdPreviewPlay.PerformClick()
    End Sub

    ''' <summary>
    ''' Same capture, setInterface, restore and replay sequence as radOutBitSrc_CheckedChanged, for
    ''' radOutCh1.
    ''' </summary>
    Private Sub radOutCh1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radOutCh1.CheckedChanged
        If Not radOutCh1.Checked Then Exit Sub
        Dim currentPrevPlayStatus As Boolean = userIsPreviewing
        Dim oldSliderValue As Integer = trkParam.Value
        Call setInterface()
        trkParam.Value = oldSliderValue
        userIsPreviewing = currentPrevPlayStatus
        If userIsPreviewing Then cmdPreviewPlay.PerformClick()
    End Sub

    ''' <summary>
    ''' Same capture, setInterface, restore and replay sequence as radOutBitSrc_CheckedChanged, for
    ''' radOutCh2.
    ''' </summary>
    Private Sub radOutCh2_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radOutCh2.CheckedChanged
        If Not radOutCh2.Checked Then Exit Sub
        Dim currentPrevPlayStatus As Boolean = userIsPreviewing
        Dim oldSliderValue As Integer = trkParam.Value
        Call setInterface()
        trkParam.Value = oldSliderValue
        userIsPreviewing = currentPrevPlayStatus
        If userIsPreviewing Then cmdPreviewPlay.PerformClick()
    End Sub

    ''' <summary>
    ''' Same capture, setInterface, restore and replay sequence as radOutBitSrc_CheckedChanged, for
    ''' radOutChSrc.
    ''' </summary>
    Private Sub radOutChSrc_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radOutChSrc.CheckedChanged
        If Not radOutChSrc.Checked Then Exit Sub
        Dim currentPrevPlayStatus As Boolean = userIsPreviewing
        Dim oldSliderValue As Integer = trkParam.Value
        Call setInterface()
        trkParam.Value = oldSliderValue
        userIsPreviewing = currentPrevPlayStatus
        If userIsPreviewing Then cmdPreviewPlay.PerformClick()
    End Sub


    'Preview location
    Private Sub resetPrevLocScroll(Optional ByVal scrValPcent As Double = 0.5, Optional ByVal scrMin As Integer = 0, Optional ByVal scrMax As Integer = 100)
        ' The bounds are replaced only when scrMax exceeds scrMin, so an empty or reversed range
        ' keeps the current bounds, but the position below is still applied to them.
        If scrMax > scrMin Then
            scrPreviewLocation.Minimum = scrMin
            scrPreviewLocation.Maximum = scrMax
        End If
        ' The fraction is clamped to 0..1 so the computed Value cannot fall outside
        ' Minimum..Maximum.
        If scrValPcent < 0 Then scrValPcent = 0
        If scrValPcent > 1 Then scrValPcent = 1
        ' 0.5 on 0..100 gives 50 and 1 gives the Maximum. Setting Value raises ValueChanged when it
        ' differs, which runs setPrevLocCentre.
        scrPreviewLocation.Value = scrPreviewLocation.Minimum + CInt(Round(scrValPcent * (scrPreviewLocation.Maximum - scrPreviewLocation.Minimum), 0))
    End Sub

    ''' <summary>
    ''' Turns the scroll position into a centre fraction, shades a window of the preview length
    ''' around it on the channel graphs, and then reapplies the interface.
    ''' </summary>
    Private Sub setPrevLocCentre()
        ' The preview window is 20 seconds, or the whole source when the source is shorter.
        ' doGraphHighlight later overwrites this value with the length it actually drew.
        prevLenSeconds = 20.0#
        If prevLenSeconds > SourceScanInfo.g_Seconds Then prevLenSeconds = SourceScanInfo.g_Seconds
        ' Adding 1 to both parts keeps the centre above zero. On 0..100, Value 0 gives 1/101 ≈
        ' 0.0099, Value 50 gives 51/101 ≈ 0.505 and Value 100 gives 101/101 = 1.
        prevPosCentrePcent = (scrPreviewLocation.Value - scrPreviewLocation.Minimum + 1) / (scrPreviewLocation.Maximum - scrPreviewLocation.Minimum + 1)

        ' The width is the preview length as a fraction of the source. For example, 20 s of a 60 s
        ' source gives a width of 0.333 around the centre.
        If prevLenSeconds <= SourceScanInfo.g_Seconds Then doGraphHighlight(prevPosCentrePcent, prevLenSeconds / SourceScanInfo.g_Seconds)

        Call setInterface() 'don't call updateParamScroll()
    End Sub

    ''' <summary>
    ''' Writes the preview start and end times in seconds, from fractions of the source length,
    ''' through decimalFormat with 4 as its second argument.
    ''' </summary>
    Private Sub updatePrevLocLabel(Optional ByVal PcentFrom As Double = 0R, Optional ByVal PcentTo As Double = 1.0#)
        ' A non-positive end fraction means nothing is selected, so both labels show zero.
        ' doGraphHighlight uses this when neither channel has data.
        If PcentTo <= 0 Then
            labChPrevFrom.Text = decimalFormat("0", 4)
            labChPrevTo.Text = decimalFormat("0", 4)
            Exit Sub
        End If
        If PcentFrom < 0 Then PcentFrom = 0R
        If PcentTo > 1 Then PcentTo = 1.0#
        ' An equal or reversed pair falls back to the whole source. For example, 0.25 and 0.75 of
        ' a 40 s source show 10 and 30, but 0.6 and 0.4 show 0 and 40.
        If PcentTo <= PcentFrom Then PcentFrom = 0R : PcentTo = 1.0#
        labChPrevFrom.Text = decimalFormat(CStr(Round(PcentFrom * SourceScanInfo.g_Seconds, 4)), 4)
        labChPrevTo.Text = decimalFormat(CStr(Round(PcentTo * SourceScanInfo.g_Seconds, 4)), 4)
    End Sub

    ''' <summary>
    ''' Shades the chosen window on each channel picture that has data, and sets prevLenSeconds and
    ''' the from/to labels from the pixels actually shaded.
    ''' </summary>
    Private Sub doGraphHighlight(ByVal highLightCentrePcent As Double, ByVal highLightWidthPcent As Double)

        ' The centre and width are kept inside 0.0001..0.9999, so the window always has some width
        ' and its centre is never exactly on an edge.
        If highLightCentrePcent < 0.0001R Then highLightCentrePcent = 0.0001R
        If highLightCentrePcent > 0.9999R Then highLightCentrePcent = 0.9999R
        If highLightWidthPcent < 0.0001R Then highLightWidthPcent = 0.0001R
        If highLightWidthPcent > 0.9999R Then highLightWidthPcent = 0.9999R

        ' If neither channel is drawn, prevLenSeconds stays at zero. When both are drawn, the
        ' right channel's result replaces the left's.
        prevLenSeconds = 0.0# 'will be set from the following code...

        Dim widthPixels As Integer
        Dim halfWidthOfTrap As Double
        Dim trapTop As Integer
        Dim trapBottom As Integer
        Dim leftKeepOverZero As Integer
        Dim rightKeepUnderMax As Integer

        Dim percentFrom As Double
        Dim percentTo As Double

        'rows form a screen bitmap from the picturebox
        'we then pass this bitmap by reference to the routine

        Dim BmpImageRamL As Bitmap
        Dim BmpImageRamR As Bitmap

        ' The left graph is processed only when the source scan reported nonzero RMS data for the
        ' left channel.
        If SourceScanInfo.i_NonZeroRmsLeft > 0 Then

            ' The picture box contents are copied into a bitmap at its current size. The shading
            ' is then drawn on that bitmap and written back to the picture box.
            BmpImageRamL = SourceImagePlotLeft.fnGfx_PictureBoxToBmpRam(picSrcChL, picSrcChL.Width, picSrcChL.Height)
            trapTop = 0
            trapBottom = BmpImageRamL.Height - 1 'extremeties on the image, not on the screen update.

            ' For example, on a 400-pixel bitmap with centre 0.5 and width 0.333: half is 66.6,
            ' left is Round(133.4) = 133, right is Round(266.6) = 267, and the width is 135
            ' pixels. Math.Round rounds exact halves to even.
            halfWidthOfTrap = highLightWidthPcent * BmpImageRamL.Width / 2R ' two representing being a halfsize - to use about cntr highlight pcent above.
            leftKeepOverZero = Round(highLightCentrePcent * BmpImageRamL.Width - halfWidthOfTrap, 0)
            rightKeepUnderMax = Round(highLightCentrePcent * BmpImageRamL.Width + halfWidthOfTrap, 0)
            widthPixels = rightKeepUnderMax - leftKeepOverZero + 1
            If widthPixels < 1 Then widthPixels = 1
            ' A window that starts before pixel 0 is slid right and keeps its width. With centre
            ' 0.05 in the 400-pixel example, left is -47 and right is 87, so the window becomes
            ' 0..134.
            If leftKeepOverZero < 0 Then leftKeepOverZero = 0 : rightKeepUnderMax = leftKeepOverZero + widthPixels - 1
            ' A window past the right edge is slid left in the same way. If it is wider than the
            ' bitmap, the next line pins the left edge at 0 and the window covers everything.
            If rightKeepUnderMax > BmpImageRamL.Width - 1 Then rightKeepUnderMax = BmpImageRamL.Width - 1 : leftKeepOverZero = rightKeepUnderMax - widthPixels + 1
            If leftKeepOverZero < 0 Then leftKeepOverZero = 0

            ' The left graph sits on a green back colour (the right one on red). The comparison
            ' avoids assigning an unchanged colour.
            If picSrcChL.BackColor <> Color.Green Then picSrcChL.BackColor = Color.Green
            Call SourceImagePlotLeft.fnGfx_BmpRamTransparent(BmpImageRamL, leftKeepOverZero, trapTop, rightKeepUnderMax, trapBottom, 0.666R, True)
            Call SourceImagePlotLeft.fnGfx_BmpRamToPictureBox(BmpImageRamL, picSrcChL)
            ' The width is measured again after the window was moved, so prevLenSeconds matches
            ' the drawn area. For example, 135 of 400 pixels of a 60 s source gives 20.25 s.
            widthPixels = rightKeepUnderMax - leftKeepOverZero + 1
            prevLenSeconds = widthPixels / BmpImageRamL.Width * SourceScanInfo.g_Seconds
            ' Dividing by Width - 1 maps the last pixel to exactly 1. For example, pixels 133 and
            ' 267 of 400 give 0.333 and 0.669.
            percentFrom = leftKeepOverZero / (BmpImageRamL.Width - 1)
            percentTo = rightKeepUnderMax / (BmpImageRamL.Width - 1)
            Call updatePrevLocLabel(percentFrom, percentTo)

        End If

        ' Same steps as the left channel, using the right-channel plot object and picture box.
        If SourceScanInfo.j_NonZeroRmsRight > 0 Then

            BmpImageRamR = SourceImagePlotRight.fnGfx_PictureBoxToBmpRam(picSrcChR, picSrcChR.Width, picSrcChR.Height)
            trapTop = 0
            trapBottom = BmpImageRamR.Height - 1 'extremeties on the image, not on the screen update.

            halfWidthOfTrap = highLightWidthPcent * BmpImageRamR.Width / 2R ' two representing being a halfsize - to use about cntr highlight pcent above.
            leftKeepOverZero = Round(highLightCentrePcent * BmpImageRamR.Width - halfWidthOfTrap, 0)
            rightKeepUnderMax = Round(highLightCentrePcent * BmpImageRamR.Width + halfWidthOfTrap, 0)
            widthPixels = rightKeepUnderMax - leftKeepOverZero + 1
            If widthPixels < 1 Then widthPixels = 1
            If leftKeepOverZero < 0 Then leftKeepOverZero = 0 : rightKeepUnderMax = leftKeepOverZero + widthPixels - 1
            If rightKeepUnderMax > BmpImageRamR.Width - 1 Then rightKeepUnderMax = BmpImageRamR.Width - 1 : leftKeepOverZero = rightKeepUnderMax - widthPixels + 1
            If leftKeepOverZero < 0 Then leftKeepOverZero = 0

            If picSrcChR.BackColor <> Color.Red Then picSrcChR.BackColor = Color.Red
            Call SourceImagePlotRight.fnGfx_BmpRamTransparent(BmpImageRamR, leftKeepOverZero, trapTop, rightKeepUnderMax, trapBottom, 0.666R, True)
            Call SourceImagePlotRight.fnGfx_BmpRamToPictureBox(BmpImageRamR, picSrcChR)
            widthPixels = rightKeepUnderMax - leftKeepOverZero + 1
            prevLenSeconds = widthPixels / BmpImageRamR.Width * SourceScanInfo.g_Seconds
            percentFrom = leftKeepOverZero / (BmpImageRamR.Width - 1)
            percentTo = rightKeepUnderMax / (BmpImageRamR.Width - 1)
            Call updatePrevLocLabel(percentFrom, percentTo)

        End If

        ' With no data on either channel, passing an end fraction of 0 makes updatePrevLocLabel
        ' show zero for both times.
        If SourceScanInfo.i_NonZeroRmsLeft <= 0 AndAlso SourceScanInfo.j_NonZeroRmsRight <= 0 Then
            Call updatePrevLocLabel(0R, 0R)
        End If

    End Sub

    ''' <summary>
    ''' Play restarts only when a scroll gesture ends, not on each step of a drag.
    ''' </summary>
    Private Sub scrPreviewLocation_Scroll(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles scrPreviewLocation.Scroll
        If e.Type = ScrollEventType.EndScroll AndAlso userIsPreviewing Then cmdPreviewPlay.PerformClick()
    End Sub

    Private Sub scrPreviewLocation_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles scrPreviewLocation.ValueChanged
        ' Unlike the output handlers, this handler does not replay the preview itself. The Scroll
        ' handler does that on EndScroll.
        Dim currentPrevPlayStatus As Boolean = userIsPreviewing
        Dim oldSliderValue As Integer = trkParam.Value
        Call setPrevLocCentre()
        ' InitializeComponent sets the scroll bar while trkParam still holds the designer's 666
        ' of 0..1000, and setInterface has since narrowed the range; Mono's TrackBar then refuses
        ' the old value, so it is put back only when it still fits.
        If oldSliderValue >= trkParam.Minimum AndAlso oldSliderValue <= trkParam.Maximum Then trkParam.Value = oldSliderValue
        userIsPreviewing = currentPrevPlayStatus
    End Sub


    'bypass...
    Private Sub chkBypass_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkBypass.CheckedChanged
        'only fire once...
        If chkGimbleBypass.CheckState <> chkBypass.CheckState Then chkGimbleBypass.Checked = chkBypass.Checked
        ' The two bypass boxes mirror each other. The mirrored handler copies back only when the
        ' states differ, so the exchange stops after one hop and updateEffParam runs here for the
        ' change.
        Call updateEffParam()
    End Sub


    'Resize
    Private Sub frmMain_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SizeChanged
        ' Resizing the form refreshes the effect-parameter display through updateEffParam.
        Call updateEffParam()
    End Sub


    'Effect parameters

    'Dither
    Private Sub radInterfaceDither_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radInterfaceDither.CheckedChanged
        If Not radInterfaceDither.Checked Then Exit Sub
        ' setInterface runs before the preset, so the type-2 preset position is computed on the
        ' trkParam range the dither interface sets.
        Call setInterface()
        Call cmdGimbleType2_Click(sender, e)
        ' genericsAreReady is cleared after the dither interface is selected.
        genericsAreReady = False
    End Sub

    Private Sub radInterfaceDither_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles radInterfaceDither.MouseDown
        ' This and the following MouseDown/MouseUp pairs share one pattern: a right-button press
        ' calls invokeHelp with the text and a title, and a right-button release calls revokeHelp.
        If e.Button = Windows.Forms.MouseButtons.Right Then invokeHelp("There are certainly times when carefully shifted noise shaping makes a tail drop out less obviously. It's a trade-off between background noise and drop-off distortion caused by bit reduction damage. Move the slider up to bring more dithering into the audio picture. Listen carefully for the tail you're trying to preserve and find a compromise between noise and crumbled damaged tail signals. This engine requires good speaker equipment at a fairly high level to properly perceive tail distortion. Cheap speakers just won't do the job, although a decent pair of headphones may be ok.", "Dithering interface...")
    End Sub
    Private Sub radInterfaceDither_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles radInterfaceDither.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then revokeHelp()
    End Sub


    'Picture boxes
    Private Sub picSrcChL_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picSrcChL.MouseDown
        ' Help for the left-channel picture, shown on a right-button press.
        If e.Button = Windows.Forms.MouseButtons.Right Then invokeHelp("Sound is an intriguing thing of beauty, especially when viewed as a volume map. This is your audio's left channel, expressed as a picture of volume change over time, smoothed to a nice curve.", "Viewing the left channel's soundscape...")
    End Sub
    Private Sub picSrcChL_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picSrcChL.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then revokeHelp()
    End Sub

    ''' <summary>
    ''' Help for the right-channel picture, shown on a right-button press.
    ''' </summary>
    Private Sub picSrcChR_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picSrcChR.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then invokeHelp("Sound is an intriguing thing of beauty, especially when viewed as a volume map. This is your audio's right channel, expressed as a picture of volume change over time, smoothed to a nice curve.", "Viewing the right channel's soundscape...")
    End Sub
    Private Sub picSrcChR_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picSrcChR.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then revokeHelp()
    End Sub


    'Channel preview from to
    Private Sub labChPrevFrom_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles labChPrevFrom.MouseDown
        ' Help for the preview start-time label, shown on a right-button press.
        If e.Button = Windows.Forms.MouseButtons.Right Then invokeHelp("You're preview begins at the time described here, in seconds.", "Preview from time...")
    End Sub
    Private Sub labChPrevFrom_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles labChPrevFrom.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then revokeHelp()
    End Sub

    ''' <summary>
    ''' Help for the preview end-time label, shown on a right-button press.
    ''' </summary>
    Private Sub labChPrevTo_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles labChPrevTo.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then invokeHelp("You're preview stops at the time described here, in seconds.", "Preview to time...")
    End Sub
    Private Sub labChPrevTo_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles labChPrevTo.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then revokeHelp()
    End Sub


    'Param sliders
    Private Sub updateTrackbars(ByVal dblNewTrackbarValue As Double, ByRef ExcludeObject As System.Windows.Forms.Control)
        ' Squaring and then taking the root gives the absolute value, so -0.4 becomes 0.4. Only
        ' the upper end needs a cap.
        dblNewTrackbarValue = Sqrt(dblNewTrackbarValue ^ 2)
        If dblNewTrackbarValue > 1 Then dblNewTrackbarValue = 1

        Dim newValue As Integer
        ' trkParam_ValueChanged stays out while the sliders are set here, so the slider that raised
        ' the change is not set back from trkParam.
        trackbarsAreUpdating = True

        ' The slider that started the change is skipped by comparing control names. This also
        ' leaves the slider the user is dragging untouched.
        If trkParam.Name <> ExcludeObject.Name Then
            ' The range plus one matches the fraction the Scroll handlers produce. On 0..1000, a
            ' value of 0.5 gives Round(500.5) = 500, and 1.0 gives 1001, which the clamp below
            ' brings down to 1000.
            newValue = trkParam.Minimum + CInt(Round(dblNewTrackbarValue * (trkParam.Maximum - trkParam.Minimum + 1), 0))
            If newValue < trkParam.Minimum Then newValue = trkParam.Minimum
            If newValue > trkParam.Maximum Then newValue = trkParam.Maximum
            ' Value is assigned only when it differs, so an unchanged slider raises no
            ' ValueChanged.
            If trkParam.Value <> newValue Then trkParam.Value = newValue
        End If

        If trkHorizontalA.Name <> ExcludeObject.Name Then
            ' trkHorizontalA and trkVerticalA count down from Maximum, so larger fractions move
            ' them toward Minimum. On 0..100, 0.2 gives 100 - 20 = 80.
            newValue = trkHorizontalA.Maximum - CInt(Round(dblNewTrackbarValue * (trkHorizontalA.Maximum - trkHorizontalA.Minimum + 1), 0))
            If newValue < trkHorizontalA.Minimum Then newValue = trkHorizontalA.Minimum
            If newValue > trkHorizontalA.Maximum Then newValue = trkHorizontalA.Maximum
            If trkHorizontalA.Value <> newValue Then trkHorizontalA.Value = newValue
        End If

        If trkHorizontalB.Name <> ExcludeObject.Name Then
            newValue = trkHorizontalB.Minimum + CInt(Round(dblNewTrackbarValue * (trkHorizontalB.Maximum - trkHorizontalB.Minimum + 1), 0))
            If newValue < trkHorizontalB.Minimum Then newValue = trkHorizontalB.Minimum
            If newValue > trkHorizontalB.Maximum Then newValue = trkHorizontalB.Maximum
            If trkHorizontalB.Value <> newValue Then trkHorizontalB.Value = newValue
        End If

        If trkVerticalA.Name <> ExcludeObject.Name Then
            newValue = trkVerticalA.Maximum - CInt(Round(dblNewTrackbarValue * (trkVerticalA.Maximum - trkVerticalA.Minimum + 1), 0))
            If newValue < trkVerticalA.Minimum Then newValue = trkVerticalA.Minimum
            If newValue > trkVerticalA.Maximum Then newValue = trkVerticalA.Maximum
            If trkVerticalA.Value <> newValue Then trkVerticalA.Value = newValue
        End If

        If trkVerticalB.Name <> ExcludeObject.Name Then
            newValue = trkVerticalB.Minimum + CInt(Round(dblNewTrackbarValue * (trkVerticalB.Maximum - trkVerticalB.Minimum + 1), 0))
            If newValue < trkVerticalB.Minimum Then newValue = trkVerticalB.Minimum
            If newValue > trkVerticalB.Maximum Then newValue = trkVerticalB.Maximum
            If trkVerticalB.Value <> newValue Then trkVerticalB.Value = newValue
        End If

        trackbarsAreUpdating = False
        ' updateParamScroll runs after the flag is cleared, so it sees the finished set of slider
        ' values.
        Call updateParamScroll()
    End Sub

    Private Sub trkParam_Scroll(ByVal sender As Object, ByVal e As System.EventArgs) Handles trkParam.Scroll
        ' The fraction is (Value - Minimum + 1) / (range + 1), so it never reaches 0. On 0..1000,
        ' Value 500 gives 501/1001 ≈ 0.5005, and Value 0 gives 1/1001.
        Call updateTrackbars((trkParam.Value - trkParam.Minimum + 1) / (trkParam.Maximum - trkParam.Minimum + 1), trkParam)
    End Sub

    Private Sub trkHorizontalA_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles trkHorizontalA.MouseDown
        ' Right-clicking any of the four gimble sliders shows the gimble help.
        If e.Button = Windows.Forms.MouseButtons.Right Then invokeHelpGimble()
    End Sub
    Private Sub trkHorizontalA_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles trkHorizontalA.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then revokeHelp()
        ' Effect parameters are refreshed when any mouse button is released on the slider. During
        ' the drag, only the sliders are synchronised.
        Call updateEffParam()
    End Sub
    Private Sub trkHorizontalA_Scroll(ByVal sender As Object, ByVal e As System.EventArgs) Handles trkHorizontalA.Scroll
        ' The inverted form counts from Maximum. On 0..100, Value 100 gives 1/101 and Value 0
        ' gives 101/101 = 1, matching the inverted mapping in updateTrackbars.
        Call updateTrackbars((trkHorizontalA.Maximum - trkHorizontalA.Value + 1) / (trkHorizontalA.Maximum - trkHorizontalA.Minimum + 1), trkHorizontalA)
    End Sub

    Private Sub trkHorizontalB_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles trkHorizontalB.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then invokeHelpGimble()
    End Sub
    Private Sub trkHorizontalB_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles trkHorizontalB.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then revokeHelp()
        Call updateEffParam()
    End Sub
    Private Sub trkHorizontalB_Scroll(ByVal sender As Object, ByVal e As System.EventArgs) Handles trkHorizontalB.Scroll
        ' Direct mapping, the same as trkParam_Scroll.
        Call updateTrackbars((trkHorizontalB.Value - trkHorizontalB.Minimum + 1) / (trkHorizontalB.Maximum - trkHorizontalB.Minimum + 1), trkHorizontalB)
    End Sub

    Private Sub trkVerticalA_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles trkVerticalA.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then invokeHelpGimble()
    End Sub
    Private Sub trkVerticalA_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles trkVerticalA.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then revokeHelp()
        Call updateEffParam()
    End Sub
    Private Sub trkVerticalA_Scroll(ByVal sender As Object, ByVal e As System.EventArgs) Handles trkVerticalA.Scroll
        ' Inverted mapping, the same as trkHorizontalA_Scroll.
        Call updateTrackbars((trkVerticalA.Maximum - trkVerticalA.Value + 1) / (trkVerticalA.Maximum - trkVerticalA.Minimum + 1), trkVerticalA)
    End Sub

    Private Sub trkVerticalB_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles trkVerticalB.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then invokeHelpGimble()
    End Sub
    Private Sub trkVerticalB_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles trkVerticalB.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then revokeHelp()
        Call updateEffParam()
    End Sub
    Private Sub trkVerticalB_Scroll(ByVal sender As Object, ByVal e As System.EventArgs) Handles trkVerticalB.Scroll
        ' Direct mapping, the same as trkParam_Scroll.
        Call updateTrackbars((trkVerticalB.Value - trkVerticalB.Minimum + 1) / (trkVerticalB.Maximum - trkVerticalB.Minimum + 1), trkVerticalB)
    End Sub

    'Effect Gimble
    Private Sub labEffParamPcent_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles labEffParamPcent.TextChanged
        ' The gimble labels copy the effect-parameter labels whenever those change, so both panels
        ' show the same percentage and decibel text.
        labGimblePcent.Text = labEffParamPcent.Text
    End Sub

    Private Sub labEffParamDb_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles labEffParamDb.TextChanged
        labGimbleDbels.Text = labEffParamDb.Text
    End Sub

    Private Sub cmdGimblePlay_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdGimblePlay.Click
        ' The gimble transport buttons run the same handlers as the preview transport buttons,
        ' with the same sender and arguments.
        Call cmdPreviewPlay_Click(sender, e)
    End Sub
    Private Sub cmdGimbleStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdGimbleStop.Click
        Call cmdPreviewStop_Click(sender, e)
    End Sub
    Private Sub cmdGimblePause_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdGimblePause.Click
        Call cmdPreviewPause_Click(sender, e)
    End Sub
    ''' <summary>
    ''' Mirror of chkBypass_CheckedChanged. It does not call updateEffParam itself; that happens in
    ''' chkBypass's handler when the copy changes its state.
    ''' </summary>
    Private Sub chkGimbleBypass_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkGimbleBypass.CheckedChanged
        'only fire once...
        If chkBypass.CheckState <> chkGimbleBypass.CheckState Then chkBypass.Checked = chkGimbleBypass.Checked
    End Sub

    Private Sub cmdGimbleType2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdGimbleType2.Click
        ' On 0..1000, this gives 0 + Round(833.3) = 833. Setting Value raises ValueChanged but not
        ' Scroll, so updateTrackbars is not run from here.
        trkParam.Value = trkParam.Minimum + CInt(Round((trkParam.Maximum - trkParam.Minimum) * 0.8333, 0)) '83%
    End Sub
    Private Sub cmdGimbleType1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdGimbleType1.Click
        ' On 0..1000, this gives 0 + Round(333.3) = 333. As with type 2, Scroll is not raised.
        trkParam.Value = trkParam.Minimum + CInt(Round((trkParam.Maximum - trkParam.Minimum) * 0.3333, 0)) '33%
    End Sub


    'Main icon
    Private Sub picHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picHelp.Click
        Call showHelpFile()
    End Sub

    Private Sub picHelp_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles picHelp.DoubleClick
    End Sub

    ''' <summary>
    ''' Builds a help-file path from fnStereoFromMono pieces around the product name, and a program
    ''' name from another piece. It then launches the program with the path as its argument.
    ''' </summary>
    Public Sub showHelpFile()
        Dim tmpAdobeReaderExeName As String
        Dim tmpHelpFileName As String
        Dim tmpPgmName As String = Application.ProductName
        ' LCase lowers the whole path, including the product name placed inside it.
        tmpHelpFileName = LCase(fnStereoFromMono("05O,pl%Ikjk(3\p\\\00+U{{V") & tmpPgmName & fnStereoFromMono("{2OUU-?0")) 'help file to load.
        tmpAdobeReaderExeName = fnStereoFromMono("klkp2k2O*Ulk")
        Dim tCmdLine As String = tmpAdobeReaderExeName & " " & tmpHelpFileName
        ' Wait is False, so Shell returns at once and the form does not block while the help
        ' program runs.
        Shell(tCmdLine, AppWinStyle.MaximizedFocus, False)
    End Sub

    Private Sub cmdGimbleType2_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles cmdGimbleType2.MouseDown
        ' The preset buttons show the gimble help on a right-button press and clear it on release,
        ' like the sliders.
        If (e.Button = Windows.Forms.MouseButtons.Right) Then invokeHelpGimble()
    End Sub
    Private Sub cmdGimbleType1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles cmdGimbleType1.MouseDown
        If (e.Button = Windows.Forms.MouseButtons.Right) Then invokeHelpGimble()
    End Sub
    Private Sub cmdGimbleType2_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles cmdGimbleType2.MouseUp
        If (e.Button = Windows.Forms.MouseButtons.Right) Then revokeHelp()
    End Sub
    Private Sub cmdGimbleType1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles cmdGimbleType1.MouseUp
        If (e.Button = Windows.Forms.MouseButtons.Right) Then revokeHelp()
    End Sub


    'Help panel
    Private Sub fraHelpPanel_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles fraHelpPanel.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then invokeHelp("", "")
    End Sub
    Private Sub fraHelpPanel_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles fraHelpPanel.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then revokeHelp()
    End Sub


    'labels
    Private Sub labChPrevFromAbout_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles labChPrevFromAbout.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then invokeHelp("", "")
    End Sub
    Private Sub labChPrevFromAbout_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles labChPrevFromAbout.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then revokeHelp()
    End Sub

    Private Sub labChPrevToAbout_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles labChPrevToAbout.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then invokeHelp("", "")
    End Sub
    Private Sub labChPrevToAbout_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles labChPrevToAbout.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then revokeHelp()
    End Sub

    Private Sub labFidelitySpecs_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles labFidelitySpecs.MouseDown
        ' Help for the fidelity label, shown on a right-button press.
        If e.Button = Windows.Forms.MouseButtons.Right Then invokeHelp("While it may be true some systems still run 32 bit chipsets, there are still double-precision 64 bit number types available to the skilled software engineer of today. On a 64 bit architecture such types are trivial and usually faster. In sound processing, 64 bit floating ops give the best trade-off between speed and accuracy. Your audio is processed under highly accurate conditions. In fact the only physical limitation might be your original sampling rate. Feel confident to sample at extremely high definition up to 192 kH on each channel if you like. This software has the power to deliver your desired results fast.", "Impressive ha...")
    End Sub
    Private Sub labFidelitySpecs_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles labFidelitySpecs.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then revokeHelp()
    End Sub


    'folder processing progress
    Private Sub prgFolderProcess_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles prgFolderProcess.MouseDown
        ' Help for the batch progress bar, shown on a right-button press.
        If e.Button = Windows.Forms.MouseButtons.Right Then invokeHelp("As each file is processed, so this bar will increase.", "Batch progress...")
    End Sub
    Private Sub prgFolderProcess_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles prgFolderProcess.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then revokeHelp()
    End Sub


    'analogue simulate dithering clipping
    Private Sub radInterfaceTapeSim_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles radInterfaceTapeSim.MouseDown
        ' Help for the analogue-modelling interface button. Only the dither button's
        ' CheckedChanged is handled here.
        If e.Button = Windows.Forms.MouseButtons.Right Then invokeHelp("Digital audio can often be perceived as being colder than traditional analogue sound. This interface can help reduce the harshness of digital recording by modelling analogue behaviour. Move the slider up for a more pronounced warmth.", "Analogue modeller interface...")
    End Sub
    Private Sub radInterfaceTapeSim_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles radInterfaceTapeSim.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then revokeHelp()
    End Sub

    Private Sub radInterfaceClipper_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles radInterfaceClipper.MouseDown
        ' Help for the saturation interface button, shown on a right-button press.
        If e.Button = Windows.Forms.MouseButtons.Right Then invokeHelp("There are benefits to controlled distortion. Move the slider up to give more growl. Obviously it ain't nice to overdo it.", "Saturation interface...")
    End Sub
    Private Sub radInterfaceClipper_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles radInterfaceClipper.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then revokeHelp()
    End Sub


    'gimble bypass
    Private Sub chkGimbleBypass_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles chkGimbleBypass.MouseDown
        ' The gimble bypass box forwards its mouse events to chkBypass's handlers, so both bypass
        ' boxes react alike.
        Call chkBypass_MouseDown(sender, e)
    End Sub

    Private Sub chkGimbleBypass_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles chkGimbleBypass.MouseUp
        Call chkBypass_MouseUp(sender, e)
    End Sub

    'audio preview controls
    Private Sub cmdPreviewPlay_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles cmdPreviewPlay.MouseDown
        ' Help for the preview play button. The gimble play button reuses this handler below.
        If e.Button = Windows.Forms.MouseButtons.Right Then invokeHelp("If your preview audio isn't currently playing, this button will start it from the beginning. It will play continuously, otherwise known as looping, when it reaches the end.", "Transport play...")
    End Sub
    Private Sub cmdPreviewPlay_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles cmdPreviewPlay.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then revokeHelp()
    End Sub

    Private Sub cmdPreviewStop_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles cmdPreviewStop.MouseDown
        ' Help for the preview stop button. The gimble stop button reuses this handler.
        If e.Button = Windows.Forms.MouseButtons.Right Then invokeHelp("If your audio preview is currently playing, it'll be halted at this point and reset to the start for the next time it plays.", "Transport stop...")
    End Sub
    Private Sub cmdPreviewStop_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles cmdPreviewStop.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then revokeHelp()
    End Sub

    Private Sub cmdPreviewPause_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles cmdPreviewPause.MouseDown
        ' Help for the preview pause button, shown on a right-button press.
        If e.Button = Windows.Forms.MouseButtons.Right Then invokeHelp("If your audio preview is currently playing, it'll be halted at this point and queued for playing again where it left off.", "Transport pause...")
    End Sub
    Private Sub cmdPreviewPause_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles cmdPreviewPause.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then revokeHelp()
    End Sub


    'clickablePRE link
    Private Sub picClickablePre_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picClickablePre.MouseDown
        ' A right-button press shows this control's own help, built in invokeHelpClickablePre.
        If e.Button = Windows.Forms.MouseButtons.Right Then
            invokeHelpClickablePre()
        End If
    End Sub
    Private Sub picClickablePre_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picClickablePre.MouseUp
        ' A right-button release clears the help, and a left-button release calls surfToWebsite,
        ' so the action happens when the button is let go.
        If e.Button = Windows.Forms.MouseButtons.Right Then
            revokeHelp()
        ElseIf e.Button = Windows.Forms.MouseButtons.Left Then
            surfToWebsite()
        End If
    End Sub
    ''' <summary>
    ''' The help text is assembled from fnStereoFromMono pieces around the form's product name, and
    ''' the title comes from a further piece.
    ''' </summary>
    Private Sub invokeHelpClickablePre()
        invokeHelp(fnStereoFromMono("H>I%FH-ORHFC") & Me.ProductName & fnStereoFromMono("pk2-,k?H>I3HkF3?HA{?3FH?[{CHp>23,H{%>k2,H2-ORH>I3HIO%{,kIIO,H{kI2k{I%Hk(%{,3HI3H>kkIH**[-OJHWR3>O{HIO%?2k(H**-FHkV{Hk?3V,2-UHO{Ha,%*,HA*-Fk?-H"), fnStereoFromMono("pppR?3kH>I3Ha,%-tH?%HjI%>32jUg"))
    End Sub


    'to the same as gimbles...
    Private Sub cmdGimblePlay_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles cmdGimblePlay.MouseDown
        ' Gimble play and stop share the preview buttons' help handlers, so each pair shows the
        ' same help text.
        Call cmdPreviewPlay_MouseDown(sender, e)
    End Sub
    Private Sub cmdGimblePlay_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles cmdGimblePlay.MouseUp
        Call cmdPreviewPlay_MouseUp(sender, e)
    End Sub

    Private Sub cmdGimbleStop_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles cmdGimbleStop.MouseDown
        Call cmdPreviewStop_MouseDown(sender, e)
    End Sub
    Private Sub cmdGimbleStop_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles cmdGimbleStop.MouseUp
        Call cmdPreviewStop_MouseUp(sender, e)
    End Sub

#End Region

End Class
