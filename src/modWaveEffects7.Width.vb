' Reshapes interleaved 16-bit stereo sample arrays, with left samples at even indices and right
' samples at odd ones. One routine overlays half-sine arcs on mid-level peak segments. The three
' width routines widen or narrow the stereo image by blending mid, side, inverted crossfeed and
' beat-delayed copies with the dry signal. None of them writes to srcSamples itself. Every routine
' sends runtime errors through On Error to a label that returns a fresh copy of the source. In the
' width routines, strength or width below 0.5 picks a narrowing path and above 0.5 a widening
' path, with wet and dry weights taken from the distance to 0.5.
Partial Module modWaveEffects7

    ''' <summary>
    ''' Lookup table read at a sample value plus 32768, so it needs an entry for every index from 0
    ''' to 65535. It is read only after fnIsReadyTableHalf and fnIsReadyTableThird both report
    ''' ready.
    ''' </summary>
    Private TableHalf() As Short

    ''' <summary>
    ''' Replaces each qualifying peak segment from fnCrossingsPeakwise with a half-sine arc of
    ''' matching sign and span, cross-faded with the source by dblStrength. Samples outside
    ''' qualifying segments keep their source values.
    ''' </summary>
    Public Function fnSynthesis(ByRef srcSamples() As Short, _
    Optional ByVal dblStrength As Double = 0.5, _
    Optional ByVal uChannels As udtLxR = udtLxR.b_BothSides) As Short()

        Dim dblAmplitude As Double
        Dim dblPhase As Double
        On Error GoTo L1
        Dim dstSamples As Short()
        ' The result starts as a full copy, so only the sample indices inside accepted segments
        ' are ever overwritten.
        ReDim dstSamples(UBound(srcSamples))
        Buffer.BlockCopy(srcSamples, 0, dstSamples, 0, Buffer.ByteLength(srcSamples))
        ' Only segments whose b_AbsoluteMax lies strictly between 1/3 and 2/3 are rewritten.
        ' Quieter segments and louder ones are left as they are.
        Dim dblLevelMin As Double = 3 / 9 '0.3333333
        Dim dblLevelMax As Double = 1 - dblLevelMin
        Dim dblTwoPi As Double = 2 * Math.PI
        ' A strength of zero or below, or above 1, skips all work and returns the unchanged copy.
        If dblStrength > 0 Then
            If dblStrength <= 1 Then
                ' dblMul is the share of the source kept. For example, a strength of 0.75 gives
                ' 75% arc and 25% original at each rewritten sample.
                Dim dblMul As Double = 1 - dblStrength
                Select Case uChannels
                    Case udtLxR.a_LeftOnly
                        ' Crossings are taken from the copy. At this point the copy still equals
                        ' the source.
                        Dim uCrossings() As udtCrossingXY = fnCrossingsPeakwise(dstSamples, udtChannelSelect.a_Only_Channel_Left)
                        ' UBound must exceed 0, so a channel that yields a single crossing is left
                        ' untouched.
                        If UBound(uCrossings) > 0 Then
                            Dim i As Integer
                            Dim dblLevel As Double
                            Dim intSpan As Integer
                            Dim dblPhaseStep As Double
                            For i = 0 To UBound(uCrossings)
                                dblLevel = uCrossings(i).b_AbsoluteMax
                                If dblLevel > dblLevelMin Then
                                    If dblLevel < dblLevelMax Then '7/8 7/9
                                        intSpan = uCrossings(i).a_IndexAmp.b_Index_To - (uCrossings(i).a_IndexAmp.a_Index_From) + 1
                                        ' A one-sample segment cannot hold an arc and is skipped.
                                        If intSpan > 1 Then
                                            dblPhaseStep = 1 / intSpan
                                            ' A positive segment starts the arc at phase 0, so the
                                            ' sine rises and falls above zero. A negative segment
                                            ' starts at 1/2, which is pi, so the arc stays below
                                            ' zero. The amplitude is dblLevel of full scale trimmed
                                            ' by 31/32; dblLevel = 0.5 gives 32767 * 0.5 * 31 / 32,
                                            ' about 15872.
                                            If uCrossings(i).a_IndexAmp.c_Amp_Max > 0 Then
                                                dblPhase = 0
                                                dblAmplitude = 32767 * (dblLevel * 31 / 32)
                                            ElseIf uCrossings(i).a_IndexAmp.d_Amp_Min < 0 Then
                                                dblPhase = 1 / 2
                                                ' The negative arc scales by 32768 rather than
                                                ' 32767. This matches the wider negative range of a
                                                ' Short.
                                                dblAmplitude = 32768 * (dblLevel * 31 / 32)
                                            End If
                                            Dim j As Integer
                                            ' Stepping by 2 keeps j on the channel of
                                            ' a_Index_From, because samples interleave L,R.
                                            ' dblPhase grows by 1/intSpan per visited sample, so
                                            ' about intSpan/2 steps sweep half a sine cycle.
                                            ' Example: indices 100..110 give intSpan = 11 and six
                                            ' steps with dblPhase = 0, 1/11 ... 5/11.
                                            For j = uCrossings(i).a_IndexAmp.a_Index_From To uCrossings(i).a_IndexAmp.b_Index_To Step 2
                                                ' The Double product is converted to Short here. Its
                                                ' largest magnitude, about 32768 * 2/3 * 31/32 ≈
                                                ' 21163, stays within range.
                                                dstSamples(j) = dblAmplitude * Math.Sin(dblTwoPi * dblPhase)
                                                ' Both terms are weighted and summed in Double, then
                                                ' stored back as Short.
                                                dstSamples(j) = dstSamples(j) * dblStrength + srcSamples(j) * dblMul
                                                dblPhase += dblPhaseStep
                                            Next
                                        End If
                                    End If
                                End If
                            Next
                        End If
                    Case udtLxR.b_BothSides
                        ' The both-sides case repeats the left-only pass and then runs the same
                        ' pass on the right channel.
                        Dim uCrossings() As udtCrossingXY = fnCrossingsPeakwise(dstSamples, udtChannelSelect.a_Only_Channel_Left)
                        If UBound(uCrossings) > 0 Then
                            Dim i As Integer
                            Dim dblLevel As Double
                            Dim intSpan As Integer
                            Dim dblPhaseStep As Double
                            For i = 0 To UBound(uCrossings)
                                dblLevel = uCrossings(i).b_AbsoluteMax
                                If dblLevel > dblLevelMin Then
                                    If dblLevel < dblLevelMax Then '7/8 7/9
                                        intSpan = uCrossings(i).a_IndexAmp.b_Index_To - (uCrossings(i).a_IndexAmp.a_Index_From) + 1
                                        If intSpan > 1 Then
                                            dblPhaseStep = 1 / intSpan
                                            If uCrossings(i).a_IndexAmp.c_Amp_Max > 0 Then
                                                dblPhase = 0
                                                dblAmplitude = 32767 * (dblLevel * 31 / 32)
                                            ElseIf uCrossings(i).a_IndexAmp.d_Amp_Min < 0 Then
                                                dblPhase = 1 / 2
                                                dblAmplitude = 32768 * (dblLevel * 31 / 32)
                                            End If
                                            Dim j As Integer
                                            For j = uCrossings(i).a_IndexAmp.a_Index_From To uCrossings(i).a_IndexAmp.b_Index_To Step 2
                                                dstSamples(j) = dblAmplitude * Math.Sin(dblTwoPi * dblPhase)
                                                dstSamples(j) = dstSamples(j) * dblStrength + srcSamples(j) * dblMul
                                                dblPhase += dblPhaseStep
                                            Next
                                        End If
                                    End If
                                End If
                            Next
                        End If
                        ' The right-channel scan runs on dstSamples after the left pass has
                        ' rewritten it.
                        uCrossings = fnCrossingsPeakwise(dstSamples, udtChannelSelect.b_Only_Channel_Right)
                        If UBound(uCrossings) > 0 Then
                            Dim i As Integer
                            Dim dblLevel As Double
                            Dim intSpan As Integer
                            Dim dblPhaseStep As Double
                            For i = 0 To UBound(uCrossings)
                                dblLevel = uCrossings(i).b_AbsoluteMax
                                If dblLevel > dblLevelMin Then
                                    If dblLevel < dblLevelMax Then '7/8 7/9
                                        intSpan = uCrossings(i).a_IndexAmp.b_Index_To - (uCrossings(i).a_IndexAmp.a_Index_From) + 1
                                        If intSpan > 1 Then
                                            dblPhaseStep = 1 / intSpan
                                            If uCrossings(i).a_IndexAmp.c_Amp_Max > 0 Then
                                                dblPhase = 0
                                                dblAmplitude = 32767 * (dblLevel * 31 / 32)
                                            ElseIf uCrossings(i).a_IndexAmp.d_Amp_Min < 0 Then
                                                dblPhase = 1 / 2
                                                dblAmplitude = 32768 * (dblLevel * 31 / 32)
                                            End If
                                            Dim j As Integer
                                            For j = uCrossings(i).a_IndexAmp.a_Index_From To uCrossings(i).a_IndexAmp.b_Index_To Step 2
                                                dstSamples(j) = dblAmplitude * Math.Sin(dblTwoPi * dblPhase)
                                                dstSamples(j) = dstSamples(j) * dblStrength + srcSamples(j) * dblMul
                                                dblPhase += dblPhaseStep
                                            Next
                                        End If
                                    End If
                                End If
                            Next
                        End If

                    Case udtLxR.c_RightOnly
                        Dim uCrossings() As udtCrossingXY = fnCrossingsPeakwise(dstSamples, udtChannelSelect.b_Only_Channel_Right)
                        If UBound(uCrossings) > 0 Then
                            Dim i As Integer
                            Dim dblLevel As Double
                            Dim intSpan As Integer
                            Dim dblPhaseStep As Double
                            For i = 0 To UBound(uCrossings)
                                dblLevel = uCrossings(i).b_AbsoluteMax
                                If dblLevel > dblLevelMin Then
                                    If dblLevel < dblLevelMax Then '7/8 7/9
                                        intSpan = uCrossings(i).a_IndexAmp.b_Index_To - (uCrossings(i).a_IndexAmp.a_Index_From) + 1
                                        If intSpan > 1 Then
                                            dblPhaseStep = 1 / intSpan
                                            If uCrossings(i).a_IndexAmp.c_Amp_Max > 0 Then
                                                dblPhase = 0
                                                dblAmplitude = 32767 * (dblLevel * 31 / 32)
                                            ElseIf uCrossings(i).a_IndexAmp.d_Amp_Min < 0 Then
                                                dblPhase = 1 / 2
                                                dblAmplitude = 32768 * (dblLevel * 31 / 32)
                                            End If
                                            Dim j As Integer
                                            For j = uCrossings(i).a_IndexAmp.a_Index_From To uCrossings(i).a_IndexAmp.b_Index_To Step 2
                                                dstSamples(j) = dblAmplitude * Math.Sin(dblTwoPi * dblPhase)
                                                dstSamples(j) = dstSamples(j) * dblStrength + srcSamples(j) * dblMul
                                                dblPhase += dblPhaseStep
                                            Next
                                        End If
                                    End If
                                End If
                            Next
                        End If
                    ' An unrecognised channel choice jumps to the error label, so the caller gets
                    ' an unchanged copy of the source.
                    Case Else
                        GoTo L1
                End Select
            End If
        End If
        Return dstSamples
' Any runtime error also lands here, and partial work in dstSamples is discarded.
L1:
        On Error Resume Next
        ' The result is first a single zero and is replaced by a copy only when the source has two
        ' or more elements. A one-element source therefore returns {0}.
        fnSynthesis = New Short() {0}
        If UBound(srcSamples) > 0 Then
            ReDim fnSynthesis(UBound(srcSamples))
            Buffer.BlockCopy(srcSamples, 0, fnSynthesis, 0, Buffer.ByteLength(srcSamples))
        End If
    End Function

    ''' <summary>
    ''' Widens the image with a beat-long delayed crossfeed and a slow three-cosine left/right gain
    ''' wobble, or narrows it toward mono. The result is then blended with the dry signal by weights
    ''' taken from dblStrength.
    ''' </summary>
    Public Function fnStereoWidthDelay(ByRef srcSamples() As Short, _
    ByVal intSampleRate As Integer, ByVal dblBpmChLeft As Double, ByVal dblBpmChRight As Double, _
    Optional ByVal dblStrength As Double = 0.5, _
    Optional ByVal booDetectBPMs As Boolean = False, _
    Optional ByVal bMatchRms As Boolean = False) As Short()

        On Error GoTo L0
        ' The returned array starts as a copy of the source. dstDelay, assigned below, refers to
        ' this same array.
        ReDim fnStereoWidthDelay(UBound(srcSamples))
        Buffer.BlockCopy(srcSamples, 0, fnStereoWidthDelay, 0, Buffer.ByteLength(srcSamples))
        ' Indexing the function's own name would read as a call, so the work indexes this local
        ' array, which holds the same copy as the result.
        Dim dstDelay() As Short = fnStereoWidthDelay
        ' A strength of 0.5 is neutral and returns the plain copy. Other values are clamped into
        ' [0, 1].
        If dblStrength = 0.5 Then
            Exit Function
        Else
            If dblStrength < 0 Then
                dblStrength = 0
            End If
            If dblStrength > 1 Then
                dblStrength = 1
            End If
        End If
        Dim packSize As Integer = 2
        Dim i As Integer = 0 'if i look at just to the left 0, it equals both channels to my left., 2= allows me to look in between channels
        Dim dblDryWeight As Double = 0
        Dim dblWetWeight As Double = 0
        Dim ihl As Short = 0
        Dim ihr As Short = 0
        If dblStrength > 0.5 Then
            ' A strength of 0.75 gives wet = sqrt(0.5) ≈ 0.707 and dry ≈ 0.293, while a strength
            ' of 1 gives a fully wet result. Near 0.5 the wet share approaches 0, so output
            ' changes smoothly around the neutral point.
            dblWetWeight = (dblStrength - 0.5) / 0.5
            dblWetWeight = Math.Sqrt(dblWetWeight)
            dblDryWeight = 1 - dblWetWeight
            Dim ihl1 As Short = 0
            Dim ihl2 As Short = 0
            ' Geometric mean of the two channel tempos. For example, 90 and 160 BPM give 120.
            Dim dblAverageBPMs As Double = Math.Pow(dblBpmChLeft * dblBpmChRight, 1.0! / 2.0!)
            If dblAverageBPMs < 30 Then
                dblAverageBPMs = 30
            End If
            If dblAverageBPMs > 480 Then
                dblAverageBPMs = 480
            End If
            ' The tempo is folded by octaves into 60–240 BPM after clamping to 30–480. For
            ' example, 50 becomes 100 and 300 becomes 150.
            Do While dblAverageBPMs < 60
                dblAverageBPMs = dblAverageBPMs * 2
            Loop
            Do While dblAverageBPMs > 240
                dblAverageBPMs = dblAverageBPMs / 2
            Loop
            Dim dblBeatsPerSec As Double = dblAverageBPMs / 60
            If intSampleRate < 1 Then
                intSampleRate = 1
            End If
            ' At 44100 Hz and 120 BPM this gives 22050 frames, which is 44100 interleaved elements.
            Dim intBeatDuration As Integer = CInt(Math.Round(intSampleRate / dblBeatsPerSec, 0)) * packSize '1 Beat in samples
            'a beat of delay
            Dim intLag As Integer = intBeatDuration * packSize \ packSize

            ' The delay stage runs only when one beat fits inside the buffer. Otherwise dstDelay
            ' keeps the dry copy for the stages below.
            If intLag < UBound(srcSamples) Then
                For i = intLag To UBound(fnStereoWidthDelay) - 1 Step 2
                    ' With an even lag and an even i, the first read is the right sample of the
                    ' frame one beat back, and the second is the left sample of the frame after
                    ' it. Each read is halved with rounding.
                    ihl = (srcSamples(i - intLag + 1) / 2) 'get the average
                    ihr = (srcSamples(i + 1 - intLag + 1) / 2) 'get the average
                    ihl1 = (ihl \ 2) + (ihr \ 2)
                    ihl2 = -ihl1
                    ' Each current sample drops to about 2/3, and a third of the delayed
                    ' quarter-sum is added on the left and subtracted on the right. For example, L
                    ' = R = 900 with delayed samples of 800 gives ihl1 = 400, so left becomes 600
                    ' + 133 = 733 and right becomes 600 − 133 = 467.
                    ihl = 2 * (srcSamples(i) \ 3)
                    ihr = 2 * (srcSamples(i + 1) \ 3)
                    dstDelay(i) = ihl + (ihl1 \ 3)
                    dstDelay(i + 1) = ihr + (ihl2 \ 3)
                Next
            End If
            Dim dblTimeDelta As Double = 1 / (intSampleRate * packSize)
            Dim dblCurrentTime As Double = 0
            Dim dblBeatFrequency As Double = dblAverageBPMs / 60
            ' 6.28318 approximates 2π. Two more partials sit a factor of 1.49 below and above the
            ' beat frequency, and the three are weighted 2:1:1 and divided by 4.
            Dim dblAngularFreq1 As Double = 6.28318 * dblBeatFrequency
            Dim dblAngularFreq2 As Double = (dblAngularFreq1 / 1.49)
            Dim dblAngularFreq3 As Double = (dblAngularFreq1 * 1.49)
            Dim dblMusicWave As Double = 0
            Dim dblWeightPrimary As Double = 0
            Dim dblWeightSecondary As Double = 0
            Dim ihe As Short = 0
            Dim ihn As Short = 0
            Dim dblMusicWaveMaximum As Double = 0
            Dim dblMusicWaveMinimum As Double = 0
            dblCurrentTime = 0
            ' This loop scans one second in half-frame steps to find the wave's extremes. At t = 0
            ' all cosines are 1, so the maximum is exactly 1. The minimum starts at 0, so the
            ' range used below is always at least 1 and cannot divide by zero.
            For i = 0 To (intSampleRate * packSize) - 1
                dblMusicWave = (2 * Math.Cos(dblAngularFreq1 * dblCurrentTime) + Math.Cos(dblAngularFreq2 * dblCurrentTime) + Math.Cos(dblAngularFreq3 * dblCurrentTime)) / 4
                dblCurrentTime = dblCurrentTime + dblTimeDelta
                If dblMusicWave > dblMusicWaveMaximum Then
                    dblMusicWaveMaximum = dblMusicWave
                ElseIf dblMusicWave < dblMusicWaveMinimum Then
                    dblMusicWaveMinimum = dblMusicWave
                End If
            Next
            dblCurrentTime = 0
            ' Each frame is processed in place from the output of the delay stage when that stage
            ' ran.
            For i = 0 To UBound(fnStereoWidthDelay) - 1 Step 2
                ihl = dstDelay(i) \ 2
                ihr = dstDelay(i + 1) \ 2


                ' The first crossfeed pass halves both channels and subtracts a sixth of the other
                ' channel's half.
                ihe = -(ihr \ 6)
                ihn = -(ihl \ 6)

                dstDelay(i) = ihl + ihe 'set first pass
                dstDelay(i + 1) = ihr + ihn

                dblMusicWave = (2 * Math.Cos(dblAngularFreq1 * dblCurrentTime) + Math.Cos(dblAngularFreq2 * dblCurrentTime) + Math.Cos(dblAngularFreq3 * dblCurrentTime)) / 4
                ' The wave is normalised with the extremes found in the first second only. Values
                ' from later seconds are not clamped into 0–1.
                dblMusicWave = (dblMusicWave - dblMusicWaveMinimum) / (dblMusicWaveMaximum - dblMusicWaveMinimum)
                dblMusicWave = 0.0618034 * dblMusicWave
                ' The wave, scaled to 0–0.0618, raises the left weight from about 0.938 toward 1
                ' and lowers the right weight from 1 toward 0.938. This makes the two gains move
                ' in opposite directions.
                dblWeightPrimary = 1 - (0.0618034) + dblMusicWave
                dblWeightSecondary = 1 - (dblMusicWave)
                ' Time advances 1/intSampleRate per frame, so dblCurrentTime is real seconds from
                ' the start of the buffer.
                dblCurrentTime = dblCurrentTime + dblTimeDelta * packSize

                ' Worked frame: L = R = 1200 at t = 0 becomes 500 and 500 after the first pass,
                ' then 500 and 469 after the weights. The second pass gives 172 and 151, so
                ' matching (mid) content shrinks strongly.
                dstDelay(i) = dstDelay(i) * dblWeightPrimary
                dstDelay(i + 1) = dstDelay(i + 1) * dblWeightSecondary
                ihl = dstDelay(i) \ 2
                ihr = dstDelay(i + 1) \ 2
                ihe = -(ihr \ 3)
                ihn = -(ihl \ 3)

                dstDelay(i) = ihl + ihe 'set first pass
                dstDelay(i + 1) = ihr + ihn
                ' The processed frame is blended with the original source samples, not with the
                ' delay stage's output.
                dstDelay(i) = dblDryWeight * srcSamples(i) + dblWetWeight * dstDelay(i)
                dstDelay(i + 1) = dblDryWeight * srcSamples(i + 1) + dblWetWeight * dstDelay(i + 1)
            Next
        Else 'fill in the blanks on the area.
            ' The narrowing side measures the wet share from the other direction. A strength of 0
            ' gives a fully mono result, and 0.25 gives wet ≈ 0.707.
            dblWetWeight = 1 - (dblStrength / 0.5)
            dblWetWeight = Math.Sqrt(dblWetWeight)
            dblDryWeight = 1 - dblWetWeight
            For i = 0 To UBound(fnStereoWidthDelay) - 1 Step 2
                ' Both channels become L\3 + R\3. For example, L = R = 900 gives 600 each, so mono
                ' content ends at about 2/3 of its level.
                ihl = srcSamples(i) \ 3
                ihr = srcSamples(i + 1) \ 3
                dstDelay(i) = ihl + ihr
                dstDelay(i + 1) = dstDelay(i)
                dstDelay(i) = dblDryWeight * srcSamples(i) + dblWetWeight * dstDelay(i)
                dstDelay(i + 1) = dblDryWeight * srcSamples(i + 1) + dblWetWeight * dstDelay(i + 1)
            Next
        End If
        ' Optional level restore: each output channel is driven toward that channel's RMS in the
        ' source.
        If bMatchRms Then
            Dim dblLeftRms As Double = fnVolRmsGet(srcSamples, udtLxR.a_LeftOnly)
            Dim dblRightrms As Double = fnVolRmsGet(srcSamples, udtLxR.c_RightOnly)
            ' fnStereoWidthDelay and dstDelay are the same array here, so both calls see the
            ' processed samples. Only the left samples of vL and the right samples of vR are kept.
            Dim vL() As Short = fnVolumeChange(fnStereoWidthDelay, udtLxR.a_LeftOnly, dblLeftRms, False, False, True, MaxSensibleRmsDb)
            Dim vR() As Short = fnVolumeChange(fnStereoWidthDelay, udtLxR.c_RightOnly, dblRightrms, False, False, True, MaxSensibleRmsDb)

            For i = 0 To UBound(fnStereoWidthDelay) - 1 Step 2 'go through both channels
                dstDelay(i) = vL(i)
                dstDelay(i + 1) = vR(i + 1)
            Next
        End If
        fnStereoWidthDelay = dstDelay
        Exit Function
' The error path returns a fresh copy of the source. A one-element source comes back as {0}.
L0:
        On Error Resume Next
        fnStereoWidthDelay = New Short() {0}
        If UBound(srcSamples) > 0 Then
            ReDim fnStereoWidthDelay(UBound(srcSamples))
            Buffer.BlockCopy(srcSamples, 0, fnStereoWidthDelay, 0, Buffer.ByteLength(srcSamples))
        End If
    End Function


    ''' <summary>
    ''' Narrows toward mono below a width of 0.5, or adds a level-matched side signal above it. The
    ''' result is then brought back to the dry RMS through fnProcessDynamics.
    ''' </summary>
    Public Function fnStereoWidth( _
    ByRef srcSamples() As Short, _
    Optional ByVal dblWidth As Double = 1, _
    Optional ByVal intSampleRate As Integer = 44100) As Short()

        On Error GoTo L0

        ' With fewer than three elements this block is skipped, and execution falls through into
        ' the L0 code. That code returns a copy of the source.
        If UBound(srcSamples) > 1 Then
            'ensure that both channels are set to positive and negative.
            Dim dblChL As Double
            Dim dblChR As Double

            Dim i As Integer = 0
            Dim bS() As Short
            ReDim bS(UBound(srcSamples))
            Buffer.BlockCopy(srcSamples, 0, bS, 0, Buffer.ByteLength(srcSamples))
            ' Per-channel RMS levels decide below whether a silent channel must first be filled
            ' from the other.
            dblChL = fnRmsScan(srcSamples, udtLxR.a_LeftOnly, False, 0).a_Percent
            dblChR = fnRmsScan(srcSamples, udtLxR.c_RightOnly, False, 0).a_Percent

            ' When both channels are silent, the copy is returned without further work.
            If dblChL <= 0 And dblChR <= 0 Then
                Return bS
            ElseIf dblChL > 0 And dblChR <= 0 Then
                ' Only the left channel has level, so every right sample takes the left sample of
                ' its frame.
                For i = 1 To UBound(srcSamples) Step 2
                    bS(i) = bS(i - 1)
                Next

                dblChR = dblChL
            ElseIf dblChL <= 0 And dblChR > 0 Then
                For i = 0 To UBound(srcSamples) - 1 Step 2
                    bS(i) = bS(i + 1)
                Next
                dblChL = dblChR
            End If

            'We preserve an inverted copy of the current settings so that the we can take advantage 
            'of the manipulation of the decibel settings.
            Dim bDry() As Short
            ' bDry holds the dry signal after the silent-channel fill; every later blend and the
            ' target RMS read from it.
            ReDim bDry(UBound(bS))
            Buffer.BlockCopy(bS, 0, bDry, 0, Buffer.ByteLength(bS))


            Dim dblStrFactor As Double

            'Check for boundaries
            If dblWidth <= 0 Then
                dblWidth = 0.001
            End If
            If dblWidth >= 1 Then
                dblWidth = 0.999
            End If


            'calculate and match RMS between two channels by manipulating channels.

            Dim dblRmsPre As Double
            Dim dblRmsPost As Double
            Dim dblMul As Double
            Dim dblStrength As Double
            Dim L As Integer
            Dim ihl As Short


            If dblWidth < 0.5 Then
                'get the left side.  we decrease the voice cancellation accentuation and increase the stereo similarities
                dblRmsPre = fnRmsScan(bS, udtLxR.b_BothSides, False, 0).a_Percent

                ' For example, a width of 0.25 gives dblStrength 0.5 and dblStrFactor 0.5, so each
                ' channel becomes half mono and half dry.
                dblStrength = dblWidth / 0.5 'get the proportionality of the perapan to the stereo width.
                dblStrFactor = 1 - dblStrength

                For L = 0 To UBound(bS) - 1 Step 2
                    'get the mono first of this
                    ihl = bS(L) \ 2 + bS(L + 1) \ 2 'the mono
                    bS(L) = CShort(ihl * dblStrFactor + bDry(L) * dblStrength)
                    bS(L + 1) = CShort(ihl * dblStrFactor + bDry(L + 1) * dblStrength) 'assign to the cancellation and delay source equation
                Next
                dblRmsPost = fnRmsScan(bS, udtLxR.b_BothSides, False, 0).a_Percent
                'match rms
                If dblRmsPost > 0 Then 'prevent division by 0.
                    ' Narrowing cancels opposite content. For example, L = 1000 and R = −1000 at
                    ' width 0.25 become 500 and −500, halving the RMS and giving dblMul = 2.
                    dblMul = dblRmsPre / dblRmsPost
                    If dblMul <> 1 Then
                        'if there's no change to the levels, then there's no need to reassign.
                        Dim bMatched() As Short
                        ReDim bMatched(0)
                        Dim uF As udtFactor
                        uF.a_Channels = udtLxR.b_BothSides
                        uF.c_Factor.a_Percent = dblMul
                        ' A uniform gain of dblMul over both channels is applied by
                        ' fnProcessDynamics. Its result replaces bS sample by sample.
                        bMatched = fnProcessDynamics(bS, uF, intSampleRate)
                        For L = 0 To UBound(bS) - 1 Step 2
                            bS(L) = bMatched(L)
                            bS(L + 1) = bMatched(L + 1)
                        Next
                    End If
                End If
            Else
                ' bS still equals bDry at this point, so both branches measure the dry level.
                dblRmsPre = fnRmsScan(bDry, udtLxR.b_BothSides, False, 0).a_Percent
                'Right
                dblStrFactor = (dblWidth - 0.5) / 0.5
                dblStrength = 1 - dblStrFactor

                'using conviential methods... as far as delay goes
                For L = 0 To UBound(bS) - 1 Step 2
                    ' Side signal: each channel holds half the channel difference, with opposite
                    ' signs in left and right.
                    bS(L) = bDry(L) \ 2 - bDry(L + 1) \ 2
                    bS(L + 1) = bDry(L + 1) \ 2 - bDry(L) \ 2
                Next
                dblRmsPost = fnRmsScan(bS, udtLxR.b_BothSides, False, 0).a_Percent

                ' When the side RMS is zero, as with identical channels, bS stays pure side and
                ' goes straight to the blend below.
                If dblRmsPost > 0 Then
                    dblMul = dblRmsPre / dblRmsPost
                    ' Whichever is louder, side or dry, is scaled to the quieter one's level
                    ' before the halves are summed. A dblMul below 1 means the side is louder.
                    If dblMul = 1 Then
                        For L = 0 To UBound(bS)
                            bS(L) = bS(L) \ 2 + bDry(L) \ 2
                        Next
                    ElseIf dblMul < 1 Then
                        For L = 0 To UBound(bS)
                            bS(L) = (bS(L) \ 2) * dblMul + bDry(L) \ 2
                        Next
                    Else
                        For L = 0 To UBound(bS)
                            bS(L) = bS(L) \ 2 + (bDry(L) \ 2) / dblMul
                        Next
                    End If
                End If

                ' This loop and the final correction run over every element, including a trailing
                ' unpaired one.
                For L = 0 To UBound(bS)
                    bS(L) = bS(L) * dblStrFactor + bDry(L) * dblStrength
                Next


                'match RMS
                dblRmsPost = fnRmsScan(bS, udtLxR.b_BothSides, False, 0).a_Percent

                If dblRmsPost > 0 Then 'prevent division by 0.
                    dblMul = dblRmsPre / dblRmsPost
                    If dblMul <> 1 Then
                        'if there's no change to the levels, then there's no need to reassign.
                        Dim bMatched() As Short
                        ReDim bMatched(0)
                        Dim uF As udtFactor
                        uF.a_Channels = udtLxR.b_BothSides
                        uF.c_Factor.a_Percent = dblMul
                        bMatched = fnProcessDynamics(bS, uF, intSampleRate)
                        For L = 0 To UBound(bS)
                            bS(L) = bMatched(L)
                        Next
                    End If
                End If
            End If
            Return bS

        End If
' Reached by runtime errors and by the short-input fall-through above. A one-element source yields
' {0}.
L0:
        On Error Resume Next

        fnStereoWidth = New Short() {0}
        If UBound(srcSamples) > 0 Then
            ReDim fnStereoWidth(UBound(srcSamples))
            Buffer.BlockCopy(srcSamples, 0, fnStereoWidth, 0, Buffer.ByteLength(srcSamples))
        End If

    End Function

    ''' <summary>
    ''' Builds a stereo result from fnVolMonoSafe's output. Above a strength of 0.5 it uses inverted
    ''' crossfeed, plus a beat-derived lag when CritWarn is set. Below 0.5 it uses a mono sum. Each
    ''' channel is then matched to the RMS of that output.
    ''' </summary>
    Public Function fnStereoWidthModified( _
    ByRef srcSamples() As Short, _
    ByVal intSampleRate As Integer, _
    ByVal dblBpmChLeft As Double, _
    ByVal dblBpmChRight As Double, _
    Optional ByVal dblStrength As Double = 0.5, _
    Optional ByVal booDetectBPMs As Boolean = False) As Short()

        On Error GoTo L0
        Dim dblMasterVolumeL As Double
        Dim dblMasterVolumeR As Double
        Dim bL() As Short
        Dim bR() As Short
        Dim CritWarn As Boolean = True
        ' CritWarn starts True and is handed to fnVolMonoSafe. Its value afterwards picks the
        ' widening method below.
        Dim bMono() As Short = fnVolMonoSafe(srcSamples, CritWarn)
        ' A missing result or one with fewer than two elements goes to the error path, which
        ' returns a copy of the source.
        If bMono Is Nothing Then
            GoTo L0
        ElseIf UBound(bMono) < 1 Then
            GoTo L0
        End If

        ' At the neutral strength the mono-safe array itself is returned, not a copy of
        ' srcSamples.
        If dblStrength = 0.5 Then
            Return bMono 'exit here since mono seems like it was no  blending of anychannel.
        Else
            If dblStrength < 0 Then
                dblStrength = 0
            End If
            If dblStrength > 1 Then
                dblStrength = 1
            End If
        End If

        Dim bS() As Short
        ' bS starts as all zeros and is filled by whichever branch runs.
        ReDim bS(UBound(bMono))
        Dim packSize As Integer = 2
        Dim i As Integer = 0 'if i look at just to the left 0, it equals both channels to my left., 2= allows me to look in between channels
        Dim dblDryWeight As Double = 0
        Dim dblWetWeight As Double = 0
        Dim ihl As Short = 0
        Dim ihr As Short = 0
        Dim ihl1 As Short = 0
        Dim ihl2 As Short = 0
        If dblStrength > 0.5 Then
            dblWetWeight = (dblStrength - 0.5) / 0.5
            dblWetWeight = Math.Sqrt(dblWetWeight)
            dblDryWeight = 1 - dblWetWeight

            ' Each pass maps roughly L to 0.75L − 0.25R. Run twice, L = R = 1200 falls to 600 and
            ' then 300. L = 1200, R = −1200 stays at 1200 and −1200, so mid content is cut to a
            ' quarter and side content is kept.
            If Not CritWarn Then
                For i = 0 To UBound(bS) - 1 Step 2
                    ihl = (bMono(i) \ 2) 'get the average
                    ihr = (bMono(i + 1) \ 2) 'get the average
                    ihl1 = -(ihr \ 3)
                    ihl2 = -(ihl \ 3)
                    'go over twice to ensure that the vocals are muffled and we have basslines.

                    bS(i) = 3 * (ihl \ 2 + ihl1 \ 2) 'set first pass
                    bS(i + 1) = 3 * (ihr \ 2 + ihl2 \ 2)
                Next

                For i = 0 To UBound(bS) - 1 Step 2
                    ihl = (bS(i) \ 2) 'get the average
                    ihr = (bS(i + 1) \ 2) 'get the average

                    ihl1 = -(ihr \ 3)
                    ihl2 = -(ihl \ 3)

                    bS(i) = 3 * (ihl \ 2 + ihl1 \ 2) 'set first pass
                    bS(i + 1) = 3 * (ihr \ 2 + ihl2 \ 2)

                Next
            Else
                Dim dblSamplesPerBeat As Double = fnVolGapGet(bMono, udtChannelSelect.a_Only_Channel_Left, False)
                If dblSamplesPerBeat < 1 Then
                    dblSamplesPerBeat = 1
                End If

                If intSampleRate < 1 Then
                    intSampleRate = 1
                End If

                Dim dblSecPerBeat As Double = dblSamplesPerBeat / intSampleRate
                ' The lag is the whole number of beats nearest to 22 ms plus a quarter beat, in
                ' frames, then doubled for interleaving. At 44100 Hz with 22050 samples per beat,
                ' the whole-beat part rounds to 0. The lag is then 22050 \ 4 = 5512 frames, or
                ' 11024 elements.
                Dim dblHeartBeats As Double = Math.Round(11 / 500 / dblSecPerBeat, 0)
                Dim intLag As Integer = Math.Round(intSampleRate * (dblHeartBeats * dblSecPerBeat), 0) '1 quarter beat
                intLag = intLag + (dblSamplesPerBeat \ 4)
                intLag *= 2
                Dim ihLagL As Short = 0
                Dim ihLagR As Short = 0
                ' If the lag does not fit, bS stays all zeros. The blend below then yields only
                ' the dry-weighted mono, and the RMS match restores its level.
                If UBound(bS) > intLag Then
                    'one full 2/4  4/4 4/8 4/16 beat channels are being forced to the side to make stereo.
                    For i = 0 To intLag - 1 Step 2
                        ihl = (bMono(i) \ 2) 'get the average
                        ihr = (bMono(i + 1) \ 2) 'get the average
                        ihLagL = bMono(0) \ 2
                        ihLagR = -(bMono(1) \ 2)
                        bS(i) = ihl + ihLagL
                        bS(i + 1) = ihr + ihLagR
                    Next
                    ' Half the current frame plus half the frame one lag back. The delayed right
                    ' sample is subtracted rather than added.
                    For i = intLag To UBound(bS) - 1 Step 2
                        ihl = (bMono(i) \ 2) 'get the average
                        ihr = (bMono(i + 1) \ 2) 'get the average
                        ihLagL = bMono(i - intLag) \ 2
                        ihLagR = -(bMono(i + 1 - intLag) \ 2)
                        bS(i) = ihl + ihLagL
                        bS(i + 1) = ihr + ihLagR
                    Next
                    For i = 0 To UBound(bS) - 1 Step 2
                        ihl = (bS(i) \ 2) 'get the average
                        ihr = (bS(i + 1) \ 2) 'get the average
                        ihl1 = -(ihr \ 3)
                        ihl2 = -(ihl \ 3)
                        'go over twice to ensure that the vocals are muffled and we have basslines.

                        bS(i) = 3 * (ihl \ 2 + ihl1 \ 2) 'set first pass
                        bS(i + 1) = 3 * (ihr \ 2 + ihl2 \ 2)

                    Next
                    Dim dblTchange As Double = 0
                    'get back inside the boundary to prevent clipping
                    For i = 1 To UBound(bS) Step 2
                        dblTchange = -CDbl(bS(i))
                        If dblTchange > smpUpperBound16 Then
                            dblTchange = smpUpperBound16
                        ElseIf dblTchange < smpLowerBound16 Then
                            dblTchange = smpLowerBound16
                        End If
                        bS(i) = dblTchange
                    Next
                End If

            End If
        Else 'fill in the blanks on the area.
            dblWetWeight = 1 - (dblStrength / 0.5)
            dblWetWeight = Math.Sqrt(dblWetWeight)
            dblDryWeight = 1 - dblWetWeight

            ' Without ready tables, each channel gets L\2 + R\2. With them, the halves come from
            ' TableHalf.
            If Not fnIsReadyTableHalf() Or Not fnIsReadyTableThird() Then
                For i = 0 To UBound(bS) - 1 Step 2
                    ihl = bMono(i) \ 2
                    ihr = bMono(i + 1) \ 2
                    bS(i) = ihl + ihr
                    bS(i + 1) = bS(i)
                Next
            Else
                For i = 0 To UBound(bS) - 1 Step 2
                    ' Adding 32768 moves the sample range −32768..32767 onto table indices
                    ' 0..65535.
                    ihl = TableHalf(bMono(i) + 32768)
                    ihr = TableHalf(bMono(i + 1) + 32768)
                    bS(i) = ihl + ihr
                    bS(i + 1) = bS(i)
                Next
            End If

        End If
        ' Scaling both weights by 0.999 makes dry plus wet sum to 0.999 rather than 1.
        dblDryWeight *= 0.999
        dblWetWeight *= 0.999
        For i = 0 To UBound(bS) - 1 Step 2
            ' Math.Round uses banker's rounding here before the value is stored as Short.
            bS(i) = Math.Round(dblDryWeight * bMono(i) + dblWetWeight * bS(i), 0)
            bS(i + 1) = Math.Round(dblDryWeight * bMono(i + 1) + dblWetWeight * bS(i + 1), 0)

        Next

        ' Targets come from the mono-safe array, so each output channel is driven back to that
        ' channel's RMS. The left values are taken from bL and the right values from bR.
        dblMasterVolumeL = fnVolRmsGet(bMono, udtLxR.a_LeftOnly)
        dblMasterVolumeR = fnVolRmsGet(bMono, udtLxR.c_RightOnly)

        bL = fnVolumeChange(bS, udtLxR.a_LeftOnly, dblMasterVolumeL, False, False, True, MaxSensibleRmsDb)
        bR = fnVolumeChange(bS, udtLxR.c_RightOnly, dblMasterVolumeR, False, False, True, MaxSensibleRmsDb)

        For i = 0 To UBound(bS) - 1 Step 2 'go through both channels
            bS(i) = bL(i)
            bS(i + 1) = bR(i + 1)
        Next

        Return bS
' The error path returns a fresh copy of srcSamples. A one-element source comes back as {0}.
L0:
        On Error Resume Next
        fnStereoWidthModified = New Short() {0}
        If UBound(srcSamples) > 0 Then
            ReDim fnStereoWidthModified(UBound(srcSamples))
            Buffer.BlockCopy(srcSamples, 0, fnStereoWidthModified, 0, Buffer.ByteLength(srcSamples))
        End If

    End Function


End Module
