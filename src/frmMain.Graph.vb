' Drives the main form's source display: scanning a chosen wave file, showing its format and RMS
' figures, drawing per-channel level graphs, and setting the effect parameter's range and
' trackbar. Control flows from the open-file button and the single/batch radio buttons through
' setControls, which rebuilds visibility and enablement from the label texts and the open path in
' arrayPathOpen. doDetection fills SourceScanInfo and the RMS, amplitude and pip maps through
' fnWrap_WavefileScan, then calls doGraphPlot, SetParamExtremes and resetPrevLocScroll, all of
' which read that shared scan state. arrayPathOpen must hold at least one element before
' setControls or the button handlers run.
Option Explicit On



Partial Public NotInheritable Class frmMain
    Inherits System.Windows.Forms.Form


#Region "Variables"

#End Region


#Region "Graph Function"

    ''' <summary>
    ''' Builds one value per map point for each channel, scales both channels by one shared factor,
    ''' and renders them into picSrcChL and picSrcChR. Mode priority is plotBothAmpRms, then
    ''' plotOnlyRms, then amplitude only. If neither channel has usable data, it draws a ten-point
    ''' zero graph instead. A source length of zero or less draws nothing.
    ''' </summary>
    Private Sub doGraphPlot(ByRef srcRmsValsLeft() As Double, ByRef srcRmsValsRight() As Double, ByRef srcAmpValsLeft() As Double, ByRef srcAmpValsRight() As Double, ByVal srcLengthSeconds As Double, ByVal srcTypicalBpm As Double, Optional ByVal plotOnlyAmp As Boolean = True, Optional ByVal plotOnlyRms As Boolean = False, Optional ByVal plotBothAmpRms As Boolean = False, Optional ByVal normalizedGraph As Boolean = False, Optional ByVal bkgrndRedLeft As Byte = 28, Optional ByVal bkgrndGreenLeft As Byte = 18, Optional ByVal bkgrndBlueLeft As Byte = 38, Optional ByVal bkgrndRedRight As Byte = 28, Optional ByVal bkgrndGreenRight As Byte = 18, Optional ByVal bkgrndBlueRight As Byte = 38, Optional ByVal frgrndRedLeft As Byte = 63, Optional ByVal frgrndGreenLeft As Byte = 255, Optional ByVal frgrndBlueLeft As Byte = 63, Optional ByVal frgrndRedRight As Byte = 255, Optional ByVal frgrndGreenRight As Byte = 63, Optional ByVal frgrndBlueRight As Byte = 63)


        If srcLengthSeconds <= 0.0# Then
            Exit Sub
        End If

        ' Forces exactly one mode flag on, so the loops below never see two modes at once; with
        ' all three False, amplitude-only is used.
        If plotBothAmpRms Then
            plotOnlyRms = False
            plotOnlyAmp = False
        ElseIf plotOnlyRms Then
            plotBothAmpRms = False
            plotOnlyAmp = False
        Else
            plotBothAmpRms = False
            plotOnlyRms = False
        End If

        If bkgrndRedLeft < 0 Then
            bkgrndRedLeft = 0
        ElseIf bkgrndRedLeft > 255 Then
            bkgrndRedLeft = 255
        End If
        If bkgrndGreenLeft < 0 Then
            bkgrndGreenLeft = 0
        ElseIf bkgrndGreenLeft > 255 Then
            bkgrndGreenLeft = 255
        End If
        If bkgrndBlueLeft < 0 Then
            bkgrndBlueLeft = 0
        ElseIf bkgrndBlueLeft > 255 Then
            bkgrndBlueLeft = 255
        End If

        If bkgrndRedRight < 0 Then
            bkgrndRedRight = 0
        ElseIf bkgrndRedRight > 255 Then
            bkgrndRedRight = 255
        End If
        If bkgrndGreenRight < 0 Then
            bkgrndGreenRight = 0
        ElseIf bkgrndGreenRight > 255 Then
            bkgrndGreenRight = 255
        End If
        If bkgrndBlueRight < 0 Then
            bkgrndBlueRight = 0
        ElseIf bkgrndBlueRight > 255 Then
            bkgrndBlueRight = 255
        End If

        If frgrndRedLeft < 0 Then
            frgrndRedLeft = 0
        ElseIf frgrndRedLeft > 255 Then
            frgrndRedLeft = 255
        End If
        If frgrndGreenLeft < 0 Then
            frgrndGreenLeft = 0
        ElseIf frgrndGreenLeft > 255 Then
            frgrndGreenLeft = 255
        End If
        If frgrndBlueLeft < 0 Then
            frgrndBlueLeft = 0
        ElseIf frgrndBlueLeft > 255 Then
            frgrndBlueLeft = 255
        End If

        If frgrndRedRight < 0 Then
            frgrndRedRight = 0
        ElseIf frgrndRedRight > 255 Then
            frgrndRedRight = 255
        End If
        If frgrndGreenRight < 0 Then
            frgrndGreenRight = 0
        ElseIf frgrndGreenRight > 255 Then
            frgrndGreenRight = 255
        End If
        If frgrndBlueRight < 0 Then
            frgrndBlueRight = 0
        ElseIf frgrndBlueRight > 255 Then
            frgrndBlueRight = 255
        End If

        Dim i As Integer = 0


        Dim chanLeftAmpSrcAry() As Double
        ' A channel is used only when its RMS and amplitude maps have the same upper bound and at
        ' least two elements; otherwise it becomes a single zero point.
        If UBound(srcRmsValsLeft) > 0 And UBound(srcRmsValsLeft) = UBound(srcAmpValsLeft) Then
            ReDim chanLeftAmpSrcAry(0 To UBound(srcRmsValsLeft))
            For i = 0 To UBound(srcRmsValsLeft)
                If plotBothAmpRms Then
                    chanLeftAmpSrcAry(i) = 0.0#
                    ' Points where both RMS and amplitude are zero or negative stay at zero.
                    If srcRmsValsLeft(i) > 0.0# Or srcAmpValsLeft(i) > 0.0# Then
                        ' Blends 61.8% peak amplitude with 38.2% RMS, rescaled by 1/sqrt(0.5) so a
                        ' full-scale sine's RMS of about 0.7071 maps to 1.0. For amplitude 0.5 and
                        ' RMS 0.3: (30.9 + 38.2 × 0.4243) / 100 ≈ 0.471.
                        chanLeftAmpSrcAry(i) = (61.8 * srcAmpValsLeft(i) + 38.2 * (srcRmsValsLeft(i) / Math.Sqrt(0.5))) / 100.0#
                    End If
                Else
                    If plotOnlyRms Then
                        ' Same sqrt(0.5) rescaling as the blend, so RMS-only graphs sit on the
                        ' same scale as peak graphs.
                        chanLeftAmpSrcAry(i) = srcRmsValsLeft(i) / Math.Sqrt(0.5)
                    Else
                        chanLeftAmpSrcAry(i) = srcAmpValsLeft(i)
                    End If
                End If
            Next i
        Else
            ReDim chanLeftAmpSrcAry(0 To 0)
            chanLeftAmpSrcAry(0) = 0.0#
        End If

        Dim chanRightAmpSrcAry() As Double
        If UBound(srcRmsValsRight) > 0 And UBound(srcRmsValsRight) = UBound(srcAmpValsRight) Then
            ReDim chanRightAmpSrcAry(0 To UBound(srcRmsValsRight))
            For i = 0 To UBound(srcRmsValsRight)
                If plotBothAmpRms Then
                    chanRightAmpSrcAry(i) = 0.0#
                    If srcRmsValsRight(i) > 0.0# Or srcAmpValsRight(i) > 0.0# Then
                        chanRightAmpSrcAry(i) = (61.8 * srcAmpValsRight(i) + 38.2 * (srcRmsValsRight(i) / Math.Sqrt(0.5))) / 100.0#
                    End If
                Else
                    If plotOnlyRms Then
                        chanRightAmpSrcAry(i) = srcRmsValsRight(i) / Math.Sqrt(0.5)
                    Else
                        chanRightAmpSrcAry(i) = srcAmpValsRight(i)
                    End If
                End If
            Next i
        Else
            ReDim chanRightAmpSrcAry(0 To 0)
            chanRightAmpSrcAry(0) = 0.0#
        End If

        ' When only one channel has data, the empty one is resized to the same length, and ReDim
        ' without Preserve fills it with zeros. After this, an upper bound of zero on the left
        ' means both channels were empty.
        If UBound(chanLeftAmpSrcAry) > 0 And UBound(chanRightAmpSrcAry) <= 0 Then
            ReDim chanRightAmpSrcAry(0 To UBound(chanLeftAmpSrcAry))
        ElseIf UBound(chanLeftAmpSrcAry) <= 0 And UBound(chanRightAmpSrcAry) > 0 Then
            ReDim chanLeftAmpSrcAry(0 To UBound(chanRightAmpSrcAry))
        End If

        Dim numBeats As Integer
        ' Converts tempo and length to a beat count, then folds it into the range 45 to 105 in
        ' steps of 60. For example, 120 bpm over 180 s gives 360, which steps down to 60; a tempo
        ' of zero gives 1, which becomes 61.
        If srcTypicalBpm <= 0.0# Then
            numBeats = 1
        Else
            numBeats = srcTypicalBpm * (srcLengthSeconds / 60.0#)
        End If
        While numBeats > 105
            numBeats = numBeats - 60
        End While
        While numBeats < 45
            numBeats = numBeats + 60
        End While

        Dim chanLeftAmpPlotAry() As Double
        Dim chanRightAmpPlotAry() As Double
        Dim plotZeroAry() As Double

        If chanLeftAmpSrcAry Is Nothing Then
        Else

            ' A single-point array means no channel had data, so control drops to the fallback
            ' drawing at the end.
            If UBound(chanLeftAmpSrcAry) = 0 Then
            Else

                ReDim chanLeftAmpPlotAry(0 To UBound(chanLeftAmpSrcAry))
                ReDim chanRightAmpPlotAry(0 To UBound(chanRightAmpSrcAry))
                ' The zero array takes the longer channel's length, so a silent channel is drawn
                ' across the same width as the other.
                ReDim plotZeroAry(0 To UBound(chanLeftAmpSrcAry))
                If UBound(chanLeftAmpSrcAry) < UBound(chanRightAmpSrcAry) Then
                    ReDim plotZeroAry(0 To UBound(chanRightAmpSrcAry))
                End If

                Dim maxAmpLeft As Double = findMaxDouble(chanLeftAmpSrcAry)
                Dim maxAmpRight As Double = findMaxDouble(chanRightAmpSrcAry)
                Dim maxAmpBoth As Double = maxAmpLeft
                If maxAmpRight > maxAmpBoth Then
                    maxAmpBoth = maxAmpRight
                End If
                ' If every value in both channels is zero or negative, nothing is drawn and the
                ' previous images stay.
                If maxAmpBoth <= 0.0# Then
                    Exit Sub
                End If

                ' One scale for both channels keeps their relative levels. By default only peaks
                ' above 1.0 are scaled down, so a maximum of 2.0 gives 0.5. With normalizedGraph
                ' the highest point always reaches 1.0, so a maximum of 0.5 gives a scale of 2.0.
                Dim Scale As Double = 1.0#
                If maxAmpBoth > 1.0# Then
                    Scale = 1.0# / maxAmpBoth
                End If
                If normalizedGraph Then
                    If maxAmpBoth > 0.0# Then
                        Scale = 1.0# / maxAmpBoth
                    Else
                        Scale = 1.0#
                    End If
                End If

                If maxAmpLeft > 0.0# Then
                    For i = 0 To UBound(chanLeftAmpSrcAry)
                        ' Guards against writing past the plot array, which was sized from this
                        ' same source array.
                        If i > UBound(chanLeftAmpPlotAry) Then
                            Exit For
                        End If
                        chanLeftAmpPlotAry(i) = chanLeftAmpSrcAry(i) * Scale
                    Next i
                    ' Renders into the left bitmap buffer, then copies it to its picture box. The
                    ' right-channel calls pass True as the last argument where the left-channel
                    ' calls pass False; the other flags match.
                    Me.SourceImagePlotLeft.fnGfx_BmpRamToPictureBox(Me.SourceImagePlotLeft.fnGfx_BmpRamPlot(chanLeftAmpPlotAry, False, Me.picSrcChL.Width, Me.picSrcChL.Height, bkgrndRedLeft, bkgrndGreenLeft, bkgrndBlueLeft, False, frgrndRedLeft, frgrndGreenLeft, frgrndBlueLeft, False, True, False, False), Me.picSrcChL)
                Else
                    ' A channel whose maximum is not positive is drawn from the zero array, using
                    ' the same colours and flags as a real graph.
                    Me.SourceImagePlotLeft.fnGfx_BmpRamToPictureBox(Me.SourceImagePlotLeft.fnGfx_BmpRamPlot(plotZeroAry, False, Me.picSrcChL.Width, Me.picSrcChL.Height, bkgrndRedLeft, bkgrndGreenLeft, bkgrndBlueLeft, False, frgrndRedLeft, frgrndGreenLeft, frgrndBlueLeft, False, True, False, False), Me.picSrcChL)
                End If


                If maxAmpRight > 0.0# Then
                    For i = 0 To UBound(chanRightAmpSrcAry)
                        If i > UBound(chanRightAmpPlotAry) Then
                            Exit For
                        End If
                        chanRightAmpPlotAry(i) = chanRightAmpSrcAry(i) * Scale
                    Next i
                    Me.SourceImagePlotRight.fnGfx_BmpRamToPictureBox(Me.SourceImagePlotRight.fnGfx_BmpRamPlot(chanRightAmpPlotAry, False, Me.picSrcChR.Width, Me.picSrcChR.Height, bkgrndRedRight, bkgrndGreenRight, bkgrndBlueRight, False, frgrndRedRight, frgrndGreenRight, frgrndBlueRight, False, True, False, True), Me.picSrcChR)
                Else
                    Me.SourceImagePlotRight.fnGfx_BmpRamToPictureBox(Me.SourceImagePlotRight.fnGfx_BmpRamPlot(plotZeroAry, False, Me.picSrcChR.Width, Me.picSrcChR.Height, bkgrndRedRight, bkgrndGreenRight, bkgrndBlueRight, False, frgrndRedRight, frgrndGreenRight, frgrndBlueRight, False, True, False, True), Me.picSrcChR)
                End If

                ' Recentres the preview position after both channels are drawn, then leaves so the
                ' fallback below does not overwrite the graphs.
                setPrevLocCentre()
                Exit Sub

            End If
        End If

        ' Fallback for no data. Errors while drawing are ignored, and the fourteenth argument is
        ' True here where the data path passes False.
        On Error Resume Next
        ReDim plotZeroAry(0 To 9)
        Me.SourceImagePlotLeft.fnGfx_BmpRamToPictureBox(Me.SourceImagePlotLeft.fnGfx_BmpRamPlot(plotZeroAry, False, Me.picSrcChL.Width, Me.picSrcChL.Height, bkgrndRedLeft, bkgrndGreenLeft, bkgrndBlueLeft, False, frgrndRedLeft, frgrndGreenLeft, frgrndBlueLeft, False, True, True, False), Me.picSrcChL)
        Me.SourceImagePlotRight.fnGfx_BmpRamToPictureBox(Me.SourceImagePlotRight.fnGfx_BmpRamPlot(plotZeroAry, False, Me.picSrcChR.Width, Me.picSrcChR.Height, bkgrndRedRight, bkgrndGreenRight, bkgrndBlueRight, False, frgrndRedRight, frgrndGreenRight, frgrndBlueRight, False, True, True, True), Me.picSrcChR)

    End Sub

#End Region


#Region "Radio Buttons"

    ''' <summary>
    ''' Switching between batch and single mode discards the chosen source path. The one-element
    ''' array must exist before setControls reads arrayPathOpen(0).
    ''' </summary>
    Private Sub radFileBatch_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radFileBatch.CheckedChanged

        ReDim arrayPathOpen(0)
        arrayPathOpen(0) = ""
        Me.SourceScanInfo.a_Filepath = arrayPathOpen(0)
        setControls()

    End Sub

    Private Sub radFileSingle_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radFileSingle.CheckedChanged

        ReDim arrayPathOpen(0)
        arrayPathOpen(0) = ""
        Me.SourceScanInfo.a_Filepath = arrayPathOpen(0)
        setControls()

    End Sub

#End Region


#Region "Folder Selection"

    ''' <summary>
    ''' Recomputes which controls are visible and enabled. Batch mode is taken from
    ''' radFileBatch.Checked, and the label texts serve as the record of chosen paths. Processing is
    ''' enabled only when both a source label and a destination label are non-empty for the current
    ''' mode.
    ''' </summary>
    Private Sub setControls()

        ' An empty source path also clears the destination filename and the detection labels, so
        ' no stale save target survives a reset.
        If arrayPathOpen(0) = "" Then
            Me.SourceScanInfo.a_Filepath = arrayPathOpen(0)

            Me.labOpenFile.Text = ""

            ReDim arrayPathSave(0)
            Me.DestinationFilename = arrayPathSave(0)

            Me.labSaveFileAs.Text = ""
            resetDetLabels()
        End If

        labOpenFolder.Visible = radFileBatch.Checked
        labSaveFolder.Visible = labOpenFolder.Visible
        cmdOpenFolder.Visible = labOpenFolder.Visible
        cmdSaveFolder.Visible = labOpenFolder.Visible
        prgFolderProcess.Visible = labOpenFolder.Visible

        ' In single-file mode the file progress bar grows to the process button's height, because
        ' the folder bar is hidden. In batch mode it copies the folder bar's height and style.
        If Not prgFolderProcess.Visible Then
            prgFileProcess.Height = cmdProcess.Height
            prgFileProcess.Style = ProgressBarStyle.Blocks
        Else
            prgFileProcess.Height = prgFolderProcess.Height
            prgFileProcess.Style = prgFolderProcess.Style
        End If

        labOpenFile.Visible = Not labOpenFolder.Visible
        labSaveFileAs.Visible = labOpenFile.Visible
        picSpkOpen.Visible = labOpenFile.Visible
        picSpkSave.Visible = labSaveFileAs.Visible
        cmdOpenFile.Visible = labOpenFile.Visible
        cmdSaveFileAs.Visible = labOpenFile.Visible
        ' The source time, RMS and format frames are enabled only in single-file mode, since batch
        ' mode has no single file to describe.
        fraSrcTime.Enabled = labOpenFile.Visible
        fraSrcRMS.Enabled = labOpenFile.Visible
        fraSrcBitChanRate.Enabled = labOpenFile.Visible

        cmdProcess.Enabled = False
        If radFileSingle.Checked Then
            cmdSaveFileAs.Enabled = False
            chkBatchSubs.Enabled = False
            labOpenFolder.Text = ""
            labSaveFolder.Text = ""
            If labOpenFile.Text <> "" Then
                cmdSaveFileAs.Enabled = True
                If labSaveFileAs.Text <> "" Then
                    cmdProcess.Enabled = True
                End If
            End If
        Else
            ' Entering batch mode clears the single-file labels, so returning to single mode
            ' starts with processing disabled.
            resetDetLabels()
            cmdSaveFolder.Enabled = False
            labOpenFile.Text = ""
            labSaveFileAs.Text = ""
            chkBatchSubs.Enabled = True
            If labOpenFolder.Text <> "" Then
                cmdSaveFolder.Enabled = True
                If labSaveFolder.Text <> "" Then
                    cmdProcess.Enabled = True
                End If
            End If
        End If

    End Sub

#End Region


#Region "File Selection"

    ''' <summary>
    ''' Scans the file, fills the detection labels, and, when either RMS map has at least two
    ''' points, draws the graph and resets the parameter range and preview scroll. The scan result
    ''' replaces SourceScanInfo, and the later steps read the form's map fields passed into the
    ''' scan.
    ''' </summary>
    Private Sub doDetection(ByVal FilePath As String)

        resetDetLabels()


        Me.SourceScanInfo = fnWrap_WavefileScan(FilePath, Me, Me.prgFileProcess, Me.SourceRmsMapL, Me.SourceRmsMapR, Me.SourceAmpMapL, Me.SourceAmpMapR, Me.SourcePipSecsL, Me.SourcePipSecsR)

        Me.labDetBitdepth.Text = Me.SourceScanInfo.b_Bitdepth & " bits"
        Me.labDetRate.Text = Me.SourceScanInfo.d_Samplerate & " hz"
        ' A channel count of 0 leaves the channel label as resetDetLabels left it.
        Select Case Me.SourceScanInfo.c_Channels
            Case 0
            Case 1
                Me.labDetChannels.Text = "Mono"
            Case 2
                Me.labDetChannels.Text = "Stereo"
            Case Else
                Me.labDetChannels.Text = Me.SourceScanInfo.c_Channels & " channels"
        End Select
        positionDepthChanRate()

        Me.labDetLength.Text = Me.SourceScanInfo.h_TimeString
        setRmsBarValue(Me.SourceScanInfo.i_NonZeroRmsLeft, Me.SourceScanInfo.j_NonZeroRmsRight)
        Dim RmsLeftDb As Double = Math.Round(fnMathPcentToDb(Me.SourceScanInfo.i_NonZeroRmsLeft), 2)
        Dim RmsRightDb As Double = Math.Round(fnMathPcentToDb(Me.SourceScanInfo.j_NonZeroRmsRight), 2)
        ' Display uses the RMS fraction rounded to 4 decimals. If that rounds to zero, the text
        ' shows "-inf." dB and 0 %, so the decibel conversion result is not shown for silence. For
        ' example, 0.25 shows as 25.00 %.
        Dim RmsLeftPc As Double = Math.Round(Me.SourceScanInfo.i_NonZeroRmsLeft, 4)
        Dim RmsRightPc As Double = Math.Round(Me.SourceScanInfo.j_NonZeroRmsRight, 4)
        Dim rmsPcTextLeft As String = " %"
        Dim rmsPcTextRight As String = " %"
        Dim rmsDbTextLeft As String = " dB"
        Dim rmsDbTextRight As String = " dB"
        If RmsLeftPc = 0.0# Then
            rmsDbTextLeft = "-inf." & rmsDbTextLeft
            rmsPcTextLeft = decimalFormat("0", 2) & rmsPcTextLeft
        Else
            rmsDbTextLeft = decimalFormat(CStr(RmsLeftDb), 2) & rmsDbTextLeft
            rmsPcTextLeft = decimalFormat(CStr(100.0# * RmsLeftPc), 2) & rmsPcTextLeft
        End If
        labDetRmsLeft.Text = "Left: " & rmsDbTextLeft & " = " & rmsPcTextLeft
        If RmsRightPc = 0.0# Then
            rmsDbTextRight = "-inf." & rmsDbTextRight
            rmsPcTextRight = decimalFormat("0", 2) & rmsPcTextRight
        Else
            rmsDbTextRight = decimalFormat(CStr(RmsRightDb), 2) & rmsDbTextRight
            rmsPcTextRight = decimalFormat(CStr(100.0# * RmsRightPc), 2) & rmsPcTextRight
        End If
        labDetRmsRight.Text = "Right: " & rmsDbTextRight & " = " & rmsPcTextRight

        If UBound(Me.SourceRmsMapL) > 0 Or UBound(Me.SourceRmsMapR) > 0 Then
            ' The lower-cased product name is tested against strings produced by fnStereoFromMono.
            ' Each match selects a different background colour per channel, with the same
            ' foreground colours and the blended amplitude/RMS mode without normalisation. If
            ' nothing matches, no graph is drawn, but the parameter range and scroll are still
            ' reset.
            If InStr(LCase(Application.ProductName), fnStereoFromMono("O%>-{")) > 0 Then
                doGraphPlot(Me.SourceRmsMapL, Me.SourceRmsMapR, Me.SourceAmpMapL, Me.SourceAmpMapR, Me.SourceScanInfo.g_Seconds, Me.SourceScanInfo.q_AverageBpmBoth, False, False, True, False, 18, 28, 38, 18, 28, 38, 63, 255, 63, 255, 63, 63)
            ElseIf InStr(LCase(Application.ProductName), fnStereoFromMono("k{%-?")) > 0 Then
                doGraphPlot(Me.SourceRmsMapL, Me.SourceRmsMapR, Me.SourceAmpMapL, Me.SourceAmpMapR, Me.SourceScanInfo.g_Seconds, Me.SourceScanInfo.q_AverageBpmBoth, False, False, True, False, 28, 18, 38, 28, 18, 38, 63, 255, 63, 255, 63, 63)
            ElseIf InStr(LCase(Application.ProductName), fnStereoFromMono(",%j35")) > 0 Then
                doGraphPlot(Me.SourceRmsMapL, Me.SourceRmsMapR, Me.SourceAmpMapL, Me.SourceAmpMapR, Me.SourceScanInfo.g_Seconds, Me.SourceScanInfo.q_AverageBpmBoth, False, False, True, False, 28, 38, 18, 28, 38, 18, 63, 255, 63, 255, 63, 63)
            ElseIf InStr(LCase(Application.ProductName), fnStereoFromMono("?k%2k")) > 0 Then
                doGraphPlot(Me.SourceRmsMapL, Me.SourceRmsMapR, Me.SourceAmpMapL, Me.SourceAmpMapR, Me.SourceScanInfo.g_Seconds, Me.SourceScanInfo.q_AverageBpmBoth, False, False, True, False, 38, 18, 18, 38, 18, 18, 63, 255, 63, 255, 63, 63)
            ElseIf InStr(LCase(Application.ProductName), fnStereoFromMono("k(%2>")) > 0 Then
                doGraphPlot(Me.SourceRmsMapL, Me.SourceRmsMapR, Me.SourceAmpMapL, Me.SourceAmpMapR, Me.SourceScanInfo.g_Seconds, Me.SourceScanInfo.q_AverageBpmBoth, False, False, True, False, 38, 33, 18, 38, 33, 18, 63, 255, 63, 255, 63, 63)
            End If
            SetParamExtremes(0)
            resetPrevLocScroll(0.5, 0, Me.SourceScanInfo.g_Seconds)
        End If

    End Sub

#End Region


#Region "Effect Param"

    ''' <summary>
    ''' Derives the effect parameter's minimum, maximum and default from the scan figures and the
    ''' visible effect frame, then maps them onto the trackbar. A chanSide of 0 combines both
    ''' channels, a positive value uses the right channel, and a negative value keeps the
    ''' left-channel figures loaded first.
    ''' </summary>
    Private Sub SetParamExtremes(Optional ByVal chanSide As Short = 0)

        Dim currentMaxAmp, currentRms, currentNoise As Double
        Dim loudestRmsFactor, compressFactorReduce As Double
        currentMaxAmp = Me.SourceScanInfo.l_MaxAmplitudeLeft
        currentRms = Me.SourceScanInfo.i_NonZeroRmsLeft
        currentNoise = Me.SourceScanInfo.r_NoiseRmsLeft

        ' For both channels, it takes the shared peak and the larger of each channel's RMS and
        ' noise, so the range fits the louder side.
        If chanSide = 0 Then
            currentMaxAmp = Me.SourceScanInfo.n_MaxAmplitudeBoth
            If Me.SourceScanInfo.j_NonZeroRmsRight > currentRms Then
                currentRms = Me.SourceScanInfo.j_NonZeroRmsRight
            End If
            If Me.SourceScanInfo.s_NoiseRmsRight > currentNoise Then
                currentNoise = Me.SourceScanInfo.s_NoiseRmsRight
            End If
        ElseIf chanSide > 0 Then
            currentMaxAmp = Me.SourceScanInfo.m_MaxAmplitudeRight
            currentRms = Me.SourceScanInfo.j_NonZeroRmsRight
            currentNoise = Me.SourceScanInfo.s_NoiseRmsRight
        End If

        loudestRmsFactor = fnWrap_LoudestFactor(currentRms)
        compressFactorReduce = fnWrap_LowestCeiling(currentRms)

        ' The frames are tested in order and each visible one overwrites the bounds, so if several
        ' were visible the last one tested would win.
        Me.DestinationParameterMin = 0.0#
        Me.DestinationParameterMax = 1.0#

        If Me.fraIfaceAmp.Visible Then
            Me.DestinationParameterMin = 0.001
            Me.DestinationParameterMax = 1.0#
            ' Silent input has no RMS to derive a factor from, so the amplitude range opens up to
            ' 10.
            If currentRms = 0.0# Then
                Me.DestinationParameterMax = 10.0#
            End If
            If loudestRmsFactor > Me.DestinationParameterMax Then
                Me.DestinationParameterMax = loudestRmsFactor
            End If
        End If
        If Me.fraIfaceClipper.Visible Then
            Me.DestinationParameterMin = 0.001
            Me.DestinationParameterMax = 0.999
        End If
        If Me.fraIfaceDither.Visible Then
            Me.DestinationParameterMin = 0.001
            Me.DestinationParameterMax = 0.999
        End If
        If Me.fraIfaceLimit.Visible Then
            Me.DestinationParameterMax = 0.999
            ' The limiter floor comes from fnWrap_LowestCeiling when it is below 1.0, but never
            ' drops under 0.001.
            If compressFactorReduce < 1.0# Then
                Me.DestinationParameterMin = compressFactorReduce
            End If
            If Me.DestinationParameterMin < 0.001 Then
                Me.DestinationParameterMin = 0.001
            End If
        End If
        If Me.fraIfaceNoise.Visible Then
            Me.DestinationParameterMin = 0.001
            ' The noise range is at least 0.001 to 0.002, widened to twice the measured noise RMS.
            ' For example, noise 0.01 gives a maximum of 0.02.
            Me.DestinationParameterMax = Me.DestinationParameterMin * 2.0#
            If currentNoise * 2.0# > Me.DestinationParameterMax Then
                Me.DestinationParameterMax = currentNoise * 2.0#
            End If
        End If
        If Me.fraIfaceReverb.Visible Then
            Me.DestinationParameterMin = 0.001
            Me.DestinationParameterMax = 0.999
        End If
        If Me.fraIfaceRMS.Visible Then
            Me.DestinationParameterMin = 0.001
            ' The RMS target maximum is the current RMS scaled by the loudness factor, but never
            ' below the current RMS. Batch mode caps it at 0.3535 because no single file's level
            ' applies.
            If loudestRmsFactor > 1.0# Then
                Me.DestinationParameterMax = loudestRmsFactor * currentRms
            End If
            If Me.DestinationParameterMax < currentRms Then
                Me.DestinationParameterMax = currentRms
            End If
            If Me.radFileBatch.Checked Then
                If Me.DestinationParameterMax > 0.3535 Then
                    Me.DestinationParameterMax = 0.3535
                End If
            End If
        End If
        If Me.fraIfaceWarmth.Visible Then
            Me.DestinationParameterMin = 0.001
            Me.DestinationParameterMax = 0.999
        End If
        If Me.fraIfaceWidth.Visible Then
            Me.DestinationParameterMin = 0.001
            Me.DestinationParameterMax = 0.999
        End If

        ' The default sits two thirds of the way up the range. For 0.001 to 0.999 that is 0.001 +
        ' 0.998 × 2/3 ≈ 0.6663.
        Me.DestinationParameter = Me.DestinationParameterMin + ((Me.DestinationParameterMax - Me.DestinationParameterMin) * (2.0# / 3.0#))

        ' The square root of a square is the absolute width; its reciprocal makes the trackbar
        ' span about 100 steps for any range. A zero width uses a scale of 1, avoiding a division
        ' by zero.
        Me.DestinationParameterScale = Math.Sqrt((Me.DestinationParameterMax - Me.DestinationParameterMin) ^ 2.0#)
        If Me.DestinationParameterScale > 0.0# Then
            Me.DestinationParameterScale = 1.0# / Me.DestinationParameterScale
        Else
            Me.DestinationParameterScale = 1.0#
        End If

        Dim needUpdateScroll As Boolean = False
        Dim MinTrackValue, MaxTrackValue, CurTrackValue As Integer
        ' Integer assignment rounds. For 0.001 to 0.999 the scale is about 1.002, giving a minimum
        ' of 0, a maximum of 100 and a current value of 67.
        MinTrackValue = 100.0# * Me.DestinationParameterMin * Me.DestinationParameterScale
        MaxTrackValue = 100.0# * Me.DestinationParameterMax * Me.DestinationParameterScale
        CurTrackValue = 100.0# * Me.DestinationParameter * Me.DestinationParameterScale

        If Me.trkParam.Minimum <> MinTrackValue Then
            Me.trkParam.Minimum = MinTrackValue
            needUpdateScroll = True
        End If
        If Me.trkParam.Maximum <> MaxTrackValue Then
            Me.trkParam.Maximum = MaxTrackValue
            needUpdateScroll = True
        End If
        If Me.trkParam.Value <> CurTrackValue Then
            Me.trkParam.Value = CurTrackValue
            needUpdateScroll = True
        End If
        ' The dependent scroll and effect updates run only when a trackbar property actually
        ' changed, which avoids redundant refreshes.
        If needUpdateScroll Then
            updateParamScroll()
            updateEffParam()
        End If

    End Sub

#End Region


#Region "Buttons"

    Private Sub cmdOpenFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOpenFile.Click

        ' A changed source path sets the default save name from the new source path, then runs the
        ' cmdGimbleType2 click handler with this event's arguments. If the path is unchanged, the
        ' save name and effect selection are left as they were.
        Dim openFilePathOld As String = arrayPathOpen(0)
        AssignOpenFile("")
        If arrayPathOpen(0) <> openFilePathOld Then
            AssignSaveFileAs(arrayPathOpen(0))
            cmdGimbleType2_Click(sender, e)
        End If

    End Sub

    ''' <summary>
    ''' Passes an empty string to AssignSaveFileAs; the source path is not consulted here.
    ''' </summary>
    Private Sub cmdSaveFileAs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSaveFileAs.Click

        AssignSaveFileAs("")

    End Sub

#End Region


End Class
