' Applies stereo effects to interleaved 16-bit sample arrays, where even indices hold the left
' channel and odd indices the right: a neighbour-averaging smoother, a peak clipper for detected
' peak regions, and two beat-timed echo effects. Each function copies its input and processes the
' copy. It then blends the processed signal with the dry signal by a strength that runs from 0 to
' 1. The smoother, the peak clipper and fnReverbNew then rescale each channel to the level it had
' before processing, using fnRmsScan with fnProcessDynamics or fnPeakScan with fnVolumeChange. Any
' error jumps to PROC_ERR, which returns an unmodified copy of the input.
Option Strict Off
Option Explicit On

Partial Module modWaveEffects7

    ''' <summary>
    ''' Lookup tables shared by fnReverbX and indexed by sample + 32768, so index 0 stands for
    ''' Short.MinValue and index 65535 for Short.MaxValue. fnReverbX uses them only after
    ''' fnIsReadyTable382 and fnIsReadyTable618 both return True.
    ''' </summary>
    Private Table382() As Short
    Private Table618() As Short

    ''' <summary>
    ''' Smooths the chosen channel by repeated neighbour averaging, blends the result with the dry
    ''' signal, and then restores the channel's measured level. A channel with a level of 0 or less
    ''' is left unchanged.
    ''' </summary>
    Function fnSmoothOld(ByRef srcSamples() As Short, _
     Optional ByVal dblStrength As Double = 0.5, _
             Optional ByVal uChannels As udtLxR = udtLxR.b_BothSides, _
            Optional ByVal intSampleRate As Integer = 44100) As Short()

        On Error GoTo PROC_ERR
        Dim dblOldSidePcnt As Double
        Dim dblNewSidePcnt As Double
        Dim intPasses As Integer
        Dim intPass As Integer
        Dim intX As Integer
        Dim dblM As Double
        Dim vReturn() As Short
        Dim srcReturned() As Short
        Dim dbReduction As Double
        Dim srcNew() As Short
        Dim uFactor As udtFactor

        ' The smoother works on this copy, so srcSamples stays available as the dry signal for the
        ' blend.
        ReDim srcNew(0 To UBound(srcSamples))
        Call Buffer.BlockCopy(srcSamples, 0, srcNew, 0, Buffer.ByteLength(srcSamples))

        ' Strength outside the range (0, 1] returns the unmodified copy.
        If dblStrength <= 0 Then GoTo PROC_EXIT
        If dblStrength > 1 Then GoTo PROC_EXIT

        ' Strength is scaled to at most 2/3, so the dry signal always keeps at least 1/3. For
        ' example, 0.5 becomes 0.3333, which gives a dry weight of 0.6667.
        dblStrength = dblStrength * (2 / 3)
        dbReduction = 1 - dblStrength

        ' For strength 0.5 this gives 5 + Round(1.667) = 7 passes, and at strength 1 it gives 5 +
        ' Round(3.333) = 8.
        intPasses = 5 + CInt(Math.Round(dblStrength * 5, 0))

        Select Case uChannels

            Case udtLxR.a_LeftOnly

                dblOldSidePcnt = fnRmsScan(srcNew, udtLxR.a_LeftOnly, False, 0).a_Percent

                ' A silent or unmeasurable left channel would give a ratio with zero on top, so it
                ' is returned untouched.
                If dblOldSidePcnt <= 0 Then GoTo PROC_EXIT

                For intPass = 1 To intPasses

                    ' Each interior left sample is replaced by the mean of the left samples one
                    ' frame before and after it, and its own value is dropped. Halving each
                    ' neighbour before adding keeps the sum inside the Short range. The first and
                    ' last left samples are never rewritten.
                    For intX = 2 To UBound(srcNew) - 3 Step 2
                        srcNew(intX) = (srcNew(intX - 2) \ 2) + (srcNew(intX + 2) \ 2)
                    Next

                    ' The sweep runs in place, so each new value feeds the next one. The backward
                    ' sweep spreads the smoothing in the other direction, so the drift does not
                    ' all run one way.
                    For intX = UBound(srcNew) - 3 To 2 Step -2
                        srcNew(intX) = (srcNew(intX - 2) \ 2) + (srcNew(intX + 2) \ 2)
                    Next

                Next

                For intX = 0 To UBound(srcNew) - 1 Step 2
                    ' Weighted blend with the dry input. Assigning the Double to a Short rounds
                    ' it, and the result cannot overflow because the two weights sum to 1.
                    srcNew(intX) = srcNew(intX) * dblStrength + srcSamples(intX) * dbReduction
                Next

                dblNewSidePcnt = fnRmsScan(srcNew, udtLxR.a_LeftOnly, False, 0).a_Percent

                dblM = 1
                If dblNewSidePcnt > 0 Then

                    ' Ratio of the old level to the new level. For example, an old level of 40 and
                    ' a new level of 32 give 1.25, which is passed to fnProcessDynamics as the
                    ' factor.
                    dblM = dblOldSidePcnt / dblNewSidePcnt

                    If dblM <> 1 Then
                        uFactor.a_Channels = udtLxR.a_LeftOnly
                        uFactor.c_Factor.a_Percent = dblM
                        ' Only the left samples are copied back from the returned array, so the
                        ' other channel keeps its current values.
                        vReturn = fnProcessDynamics(srcNew, uFactor, intSampleRate)
                        For intX = 0 To UBound(srcNew) - 1 Step 2
                            srcNew(intX) = vReturn(intX)
                        Next
                    End If

                End If

            Case udtLxR.b_BothSides

                ' In the both-sides case each channel is handled on its own. A silent left channel
                ' skips only the left stage and does not exit early.
                dblOldSidePcnt = fnRmsScan(srcNew, udtLxR.a_LeftOnly, False, 0).a_Percent

                If dblOldSidePcnt > 0 Then

                    For intPass = 1 To intPasses

                        For intX = 2 To UBound(srcNew) - 3 Step 2
                            srcNew(intX) = (srcNew(intX - 2) \ 2) + (srcNew(intX + 2) \ 2)
                        Next

                        For intX = UBound(srcNew) - 3 To 2 Step -2
                            srcNew(intX) = (srcNew(intX - 2) \ 2) + (srcNew(intX + 2) \ 2)
                        Next

                    Next

                    For intX = 0 To UBound(srcNew) - 1 Step 2
                        srcNew(intX) = srcNew(intX) * dblStrength + srcSamples(intX) * dbReduction
                    Next

                    dblNewSidePcnt = fnRmsScan(srcNew, udtLxR.a_LeftOnly, False, 0).a_Percent

                    dblM = 1
                    If dblNewSidePcnt > 0 Then
                        dblM = dblOldSidePcnt / dblNewSidePcnt
                        If dblM <> 1 Then
                            uFactor.a_Channels = udtLxR.a_LeftOnly
                            uFactor.c_Factor.a_Percent = dblM
                            vReturn = fnProcessDynamics(srcNew, uFactor, intSampleRate)
                            For intX = 0 To UBound(srcNew) - 1 Step 2
                                srcNew(intX) = vReturn(intX)
                            Next
                        End If

                    End If

                End If


                ' Measured after the left stage, which changed only even indices, so the right
                ' channel is still as it was on input.
                dblOldSidePcnt = fnRmsScan(srcNew, udtLxR.c_RightOnly, False, 0).a_Percent

                If dblOldSidePcnt > 0 Then

                    For intPass = 1 To intPasses

                        ' These are the odd-index versions of the left loops. The first and last
                        ' right samples (index 1 and UBound) are never rewritten.
                        For intX = 3 To UBound(srcNew) - 2 Step 2
                            srcNew(intX) = (srcNew(intX - 2) \ 2) + (srcNew(intX + 2) \ 2)
                        Next

                        For intX = UBound(srcNew) - 2 To 3 Step -2
                            srcNew(intX) = (srcNew(intX - 2) \ 2) + (srcNew(intX + 2) \ 2)
                        Next

                    Next

                    For intX = 1 To UBound(srcNew) Step 2
                        srcNew(intX) = srcNew(intX) * dblStrength + srcSamples(intX) * dbReduction
                    Next

                    dblNewSidePcnt = fnRmsScan(srcNew, udtLxR.c_RightOnly, False, 0).a_Percent

                    dblM = 1
                    If dblNewSidePcnt > 0 Then
                        dblM = dblOldSidePcnt / dblNewSidePcnt
                        If dblM <> 1 Then
                            uFactor.a_Channels = udtLxR.c_RightOnly
                            uFactor.c_Factor.a_Percent = dblM
                            vReturn = fnProcessDynamics(srcNew, uFactor, intSampleRate)
                            For intX = 1 To UBound(srcNew) Step 2
                                srcNew(intX) = vReturn(intX)
                            Next
                        End If

                    End If

                End If

            Case udtLxR.c_RightOnly

                dblOldSidePcnt = fnRmsScan(srcNew, udtLxR.c_RightOnly, False, 0).a_Percent

                If dblOldSidePcnt > 0 Then

                    For intPass = 1 To intPasses

                        For intX = 3 To UBound(srcNew) - 2 Step 2
                            srcNew(intX) = (srcNew(intX - 2) \ 2) + (srcNew(intX + 2) \ 2)
                        Next

                        For intX = UBound(srcNew) - 2 To 3 Step -2
                            srcNew(intX) = (srcNew(intX - 2) \ 2) + (srcNew(intX + 2) \ 2)
                        Next

                    Next

                    For intX = 1 To UBound(srcNew) Step 2
                        srcNew(intX) = srcNew(intX) * dblStrength + srcSamples(intX) * dbReduction
                    Next

                    dblNewSidePcnt = fnRmsScan(srcNew, udtLxR.c_RightOnly, False, 0).a_Percent

                    dblM = 1
                    If dblNewSidePcnt > 0 Then
                        dblM = dblOldSidePcnt / dblNewSidePcnt
                        If dblM <> 1 Then
                            uFactor.a_Channels = udtLxR.c_RightOnly
                            uFactor.c_Factor.a_Percent = dblM
                            vReturn = fnProcessDynamics(srcNew, uFactor, intSampleRate)
                            For intX = 1 To UBound(srcNew) Step 2
                                srcNew(intX) = vReturn(intX)
                            Next
                        End If

                    End If

                End If

            Case Else
                ' An unknown channel selection returns an unmodified copy of the input through
                ' PROC_ERR.
                GoTo PROC_ERR
        End Select


PROC_EXIT:
        Return srcNew

PROC_ERR:
        On Error Resume Next
        ' A one-element input yields the single-element array created here, holding 0, because the
        ' copy below runs only when UBound is above 0.
        ReDim srcReturned(0)

        If UBound(srcSamples) > 0 Then
            ReDim srcReturned(0 To UBound(srcSamples))
            Call Buffer.BlockCopy(srcSamples, 0, srcReturned, 0, Buffer.ByteLength(srcSamples))
        End If

        Return srcReturned

    End Function

    ''' <summary>
    ''' Pushes the samples inside each detected peak region to full scale with the original sign and
    ''' blends this with the dry signal. It can optionally narrow the common part of the two
    ''' channels, and it then rescales each channel to its original fnPeakScan level.
    ''' </summary>
    Function fnPeakRestoration(ByRef srcSamples() As Short, ByVal intSampleRate As Integer, _
        Optional ByVal dblStrength As Double = 0.5, _
        Optional ByVal uChannels As udtLxR = udtLxR.b_BothSides, _
        Optional ByVal booWiden As Boolean = False) As Short()

        On Error GoTo PROC_ERR

        Dim peakAllLeft() As udtPeak
        Dim peakAllRight() As udtPeak
        Dim dblLeftYRms As Double
        Dim dblRightYRms As Double
        Dim dblLeftNewYRms As Double, dblRightNewYRms As Double
        Dim dblStrengthCentre As Double
        Dim dblM1 As Double
        Dim dblM2 As Double
        Dim vReturn() As Short
        Dim srcReturned() As Short
        Dim intX As Integer
        Dim uPeak() As udtPeak
        Dim intCount As Integer
        Dim srcNew() As Short
        Dim intX1 As Integer
        Dim shtMidl As Short, shtMidr As Short
        Dim shtSidel As Short, shtSider As Short

        peakAllLeft = fnPeakScan(srcSamples, intSampleRate, udtChannelSelect.a_Only_Channel_Left, MaxSensibleRmsDb, False)
        peakAllRight = fnPeakScan(srcSamples, intSampleRate, udtChannelSelect.b_Only_Channel_Right, MaxSensibleRmsDb, False)

        ' Element 0 of each fnPeakScan result supplies the reference f_yRms that both channels are
        ' restored to at the end.
        dblLeftYRms = peakAllLeft(0).f_yRms
        dblRightYRms = peakAllRight(0).f_yRms

        ' If either channel has no positive level, a copy is returned, even when only the other
        ' channel was selected.
        If dblLeftYRms <= 0 Or dblRightYRms <= 0 Then
            ReDim srcNew(0 To UBound(srcSamples))
            Call Buffer.BlockCopy(srcSamples, 0, srcNew, 0, Buffer.ByteLength(srcSamples))
            Return srcNew
        End If

        dblLeftNewYRms = 0
        dblRightNewYRms = 0
        intCount = 0

        ReDim srcNew(0 To UBound(srcSamples))
        Call Buffer.BlockCopy(srcSamples, 0, srcNew, 0, Buffer.ByteLength(srcSamples))

        If dblStrength <= 0 Then GoTo PROC_EXIT
        If dblStrength > 1 Then GoTo PROC_EXIT

        dblStrengthCentre = 1 - dblStrength

        If uChannels = udtLxR.a_LeftOnly Or uChannels = udtLxR.b_BothSides Then

            For intX = 0 To UBound(peakAllLeft)
                ' Regions whose b_xTo - a_xFrom is below 2 give intCount 0 and are skipped.
                intCount = (peakAllLeft(intX).b_xTo - peakAllLeft(intX).a_xFrom) \ 2
                If intCount > 0 Then
                    ' The loop steps by 2 from a_xFrom, so it touches every index with the same
                    ' parity as a_xFrom up to b_xTo.
                    For intX1 = peakAllLeft(intX).a_xFrom To peakAllLeft(intX).b_xTo Step 2
                        ' Positive samples go to Short.MaxValue. Zero and negative samples go to
                        ' Short.MinValue.
                        If srcSamples(intX1) > 0 Then
                            srcNew(intX1) = Short.MaxValue
                        Else
                            srcNew(intX1) = Short.MinValue
                        End If
                    Next
                End If
            Next
            For intX = 0 To UBound(srcNew) - 1 Step 2
                ' For example, with strength 0.5 a clipped sample whose dry value is 10000 becomes
                ' 0.5 × 32767 + 0.5 × 10000 = 21383.5, which rounds to 21384.
                srcNew(intX) = srcNew(intX) * dblStrength + srcSamples(intX) * dblStrengthCentre
            Next
        End If

        If uChannels = udtLxR.b_BothSides Or uChannels = udtLxR.c_RightOnly Then

            For intX = 0 To UBound(peakAllRight)
                intCount = (peakAllRight(intX).b_xTo - peakAllRight(intX).a_xFrom) \ 2
                If intCount > 0 Then
                    For intX1 = peakAllRight(intX).a_xFrom To peakAllRight(intX).b_xTo Step 2
                        If srcSamples(intX1) > 0 Then
                            srcNew(intX1) = Short.MaxValue
                        Else
                            srcNew(intX1) = Short.MinValue
                        End If
                    Next
                End If
            Next
            For intX = 1 To UBound(srcNew) Step 2
                srcNew(intX) = srcNew(intX) * dblStrength + srcSamples(intX) * dblStrengthCentre
            Next
        End If

        ' Halves each channel and adds a third of the other channel's half with the sign flipped.
        ' For example, L = R = 6000 gives 3000 - 1000 = 2000 on each side, while L = 6000, R =
        ' -6000 gives 4000 and -4000. Shared content is therefore cut more than opposing content,
        ' and the magnitude cannot exceed 21845.
        If booWiden = True Then
            For intX = 0 To UBound(srcNew) - 1 Step 2
                shtMidl = srcNew(intX) \ 2
                shtMidr = srcNew(intX + 1) \ 2
                shtSidel = -(shtMidr \ 3)
                shtSider = -(shtMidl \ 3)
                srcNew(intX) = shtMidl + shtSidel
                srcNew(intX + 1) = shtMidr + shtSider
            Next
        End If

        ' Each channel is rescaled even when it was not selected, because widening may have
        ' changed it.
        uPeak = fnPeakScan(srcNew, intSampleRate, udtChannelSelect.a_Only_Channel_Left, MaxSensibleRmsDb, False)
        dblLeftNewYRms = uPeak(0).f_yRms
        dblM1 = 1
        If dblLeftNewYRms > 0 Then
            dblM1 = dblLeftYRms / dblLeftNewYRms
            If dblM1 <> 1 Then
                ' fnVolumeChange returns a full array, but only the left samples are copied back.
                vReturn = fnVolumeChange(srcNew, udtLxR.a_LeftOnly, dblM1, True, False, False, MaxSensibleRmsDb)
                For intX = 0 To UBound(srcNew) - 1 Step 2
                    srcNew(intX) = vReturn(intX)
                Next
            End If
        End If

        uPeak = fnPeakScan(srcNew, intSampleRate, udtChannelSelect.b_Only_Channel_Right, MaxSensibleRmsDb, False)
        dblRightNewYRms = uPeak(0).f_yRms
        dblM2 = 1
        If dblRightNewYRms > 0 Then
            dblM2 = dblRightYRms / dblRightNewYRms
            If dblM2 <> 1 Then
                vReturn = fnVolumeChange(srcNew, udtLxR.c_RightOnly, dblM2, True, False, False, MaxSensibleRmsDb)
                For intX = 1 To UBound(srcNew) Step 2
                    srcNew(intX) = vReturn(intX)
                Next
            End If
        End If

PROC_EXIT:
        Return srcNew

PROC_ERR:
        On Error Resume Next
        ReDim srcReturned(0)

        If UBound(srcSamples) > 0 Then
            ReDim srcReturned(0 To UBound(srcSamples))
            Call Buffer.BlockCopy(srcSamples, 0, srcReturned, 0, Buffer.ByteLength(srcSamples))
        End If
        Return srcReturned

    End Function

    ''' <summary>
    ''' Builds a beat-delayed feedback echo per channel from the fnVolMonoSafe output, keeps only
    ''' the difference from that signal, passes it through fnAnalogue and mixes it back through the
    ''' lookup tables. It then blends the result with the dry signal by strength. When the two BPMs
    ''' are equal the result is not repeatable, because they are detuned at random.
    ''' </summary>
    Function fnReverbX(ByRef srcSamples() As Short, _
            ByVal intSampleRate As Integer, _
            ByVal dblBpmChLeft As Double, _
            ByVal dblBpmChRight As Double, _
            Optional ByVal uChannels As udtLxR = udtLxR.b_BothSides, _
            Optional ByVal dblStrength As Double = 0.5, _
            Optional ByVal booDetectBPMs As Boolean = False) As Short()

        On Error GoTo PROC_ERR

        ' Both lookup tables must be ready, or an unmodified copy is returned.
        If fnIsReadyTable382() = False Then GoTo PROC_ERR
        If fnIsReadyTable618() = False Then GoTo PROC_ERR

        Dim srcMono() As Short
        Dim extendedMono() As Short

        ' -- convert to mono.
        Dim booSafetyEnabled As Boolean

        Dim dblThisBpmLeft As Double
        Dim dblThisBpmRight As Double

        Dim intSpreadR As Integer, intSpreadL As Integer, vAddDelay() As Short
        booSafetyEnabled = False
        ' The fnVolMonoSafe output serves as the dry signal throughout, and it must hold at least
        ' two elements.
        srcMono = fnVolMonoSafe(srcSamples, booSafetyEnabled)
        If srcMono Is Nothing Then GoTo PROC_ERR
        If UBound(srcMono) < 1 Then GoTo PROC_ERR
        ReDim extendedMono(0 To UBound(srcMono))
        Call Buffer.BlockCopy(srcMono, 0, extendedMono, 0, Buffer.ByteLength(srcMono))

        dblThisBpmLeft = dblBpmChLeft
        dblThisBpmRight = dblBpmChRight

        ' A missing BPM takes the other channel's value, or 480 if both are missing.
        If dblThisBpmLeft <= 0 Then
            dblThisBpmLeft = 480
            If dblThisBpmRight > 0 Then dblThisBpmLeft = dblThisBpmRight
        End If
        If dblThisBpmRight <= 0 Then
            dblThisBpmRight = 480
            If dblThisBpmLeft > 0 Then dblThisBpmRight = dblThisBpmLeft
        End If

        ' Equal BPMs are detuned so the two channels' echoes do not line up. For example, with 120
        ' on both channels, one coin flip gives left 120 × 0.987654321 × 2 ≈ 237.04 and right 120
        ' / 0.987654321 ≈ 121.5.
        If dblThisBpmLeft = dblThisBpmRight Then
            If Rnd(1) < 0.5 Then
                dblThisBpmRight = dblThisBpmRight / 0.987654321
                dblThisBpmLeft = dblThisBpmLeft * 0.987654321
                dblThisBpmLeft = dblThisBpmLeft * 2
            Else
                dblThisBpmLeft = dblThisBpmLeft / 0.987654321
                dblThisBpmRight = dblThisBpmRight * 0.987654321
                dblThisBpmRight = dblThisBpmRight * 2
            End If
        End If

        If intSampleRate < 1 Then intSampleRate = 1
        ' The delay is one beat in interleaved indices and is always even, so it stays on the same
        ' channel. For example, 44100 Hz at 120 BPM gives 2 × 22050 = 44100.
        intSpreadL = 2 * CInt(Math.Round(intSampleRate * 60 / dblThisBpmLeft, 0))
        intSpreadR = 2 * CInt(Math.Round(intSampleRate * 60 / dblThisBpmRight, 0))

        ' Each delay must be at least one frame and shorter than the buffer, or an unmodified copy
        ' is returned.
        If intSpreadL < 2 Then GoTo PROC_ERR
        If intSpreadR < 2 Then GoTo PROC_ERR
        If intSpreadL >= UBound(srcMono) - 1 Then GoTo PROC_ERR
        If intSpreadR >= UBound(srcMono) Then GoTo PROC_ERR

        Dim dblDelayStep As Double

        Dim intX As Integer
        Dim dblDelay As Double
        Dim dblDelayLoop As Double

        dblDelayStep = 0
        dblDelayLoop = 0

        dblDelayStep = 1 / (intSpreadL / 2)
        dblDelayLoop = 0
        ' The head before the first echo ramps from the first left sample toward the real signal.
        ' The weight rises by 1/(spread/2) per frame, so with a spread of 4 index 2 becomes the
        ' mean of samples 0 and 2.
        For intX = 0 To intSpreadL - 2 Step 2
            extendedMono(intX) = (1 - dblDelayLoop) * extendedMono(0) + dblDelayLoop * extendedMono(intX)
            dblDelayLoop = dblDelayLoop + dblDelayStep
        Next

        dblDelayStep = 1 / (intSpreadR / 2)
        dblDelayLoop = 0
        For intX = 1 To intSpreadR + 1 - 2 Step 2
            extendedMono(intX) = (1 - dblDelayLoop) * extendedMono(1) + dblDelayLoop * extendedMono(intX)
            dblDelayLoop = dblDelayLoop + dblDelayStep
        Next

        ' apply to samples
        For intX = intSpreadL To UBound(extendedMono) - 1 Step 2
            ' This runs in place in ascending order, so once intX reaches twice the spread the
            ' delayed sample has itself already been processed, and the echo feeds back into later
            ' echoes.
            extendedMono(intX) = Table618(extendedMono(intX) + 32768) + Table382(extendedMono(intX - intSpreadL) + 32768)
        Next

        For intX = intSpreadR + 1 To UBound(extendedMono) Step 2
            extendedMono(intX) = Table618(extendedMono(intX) + 32768) + Table382(extendedMono(intX - intSpreadR) + 32768)
        Next

        ' obtain discords
        ReDim vAddDelay(0 To UBound(extendedMono))
        dblDelay = 0
        For intX = 0 To UBound(extendedMono)
            ' Keeps only what the echo stage added, clamped to the Short range, as the wet signal
            ' for fnAnalogue.
            dblDelay = CDbl(extendedMono(intX)) - CDbl(srcMono(intX))
            If dblDelay > Short.MaxValue Then dblDelay = Short.MaxValue
            If dblDelay < Short.MinValue Then dblDelay = Short.MinValue
            vAddDelay(intX) = dblDelay
        Next

        ' apply echoes
        Dim vAudible() As Short
        vAudible = fnAnalogue(vAddDelay, intSampleRate, uChannels, 1)

        Dim dblMix As Double
        dblMix = 0

        For intX = 0 To UBound(extendedMono)
            ' The sum is done in Double and clamped, so the two table values cannot overflow a
            ' Short.
            dblMix = CDbl(Table382(srcMono(intX) + 32768)) + CDbl(Table618(vAudible(intX) + 32768))
            If dblMix > Short.MaxValue Then dblMix = Short.MaxValue
            If dblMix < Short.MinValue Then dblMix = Short.MinValue
            extendedMono(intX) = dblMix
        Next

        If dblStrength < 1 Then
            Dim dblStrengthCentre As Double
            dblStrengthCentre = 1 - dblStrength

            ' solve precision issue
            dblStrength = dblStrength * 0.999
            dblStrengthCentre = dblStrengthCentre * 0.999

            ' Uses the TableMixA and TableMixB lookup tables when fnIsReadyTableMix accepts these
            ' weights, and otherwise computes the same blend directly. For example, strength 0.5
            ' gives both weights 0.4995, so two full-scale inputs yield about 32734.7. A strength
            ' of 1 or more skips the blend and keeps the fully processed signal.
            If fnIsReadyTableMix(dblStrengthCentre, dblStrength) = True Then
                For intX = 0 To UBound(extendedMono)
                    extendedMono(intX) = TableMixA(srcMono(intX) + 32768) + TableMixB(extendedMono(intX) + 32768)
                Next
            Else
                For intX = 0 To UBound(extendedMono)
                    extendedMono(intX) = (dblStrengthCentre * srcMono(intX)) + (dblStrength * extendedMono(intX))
                Next
            End If
        End If


        ' For a one-sided selection, the other channel is reset to the fnVolMonoSafe output, not
        ' to srcSamples.
        If uChannels = udtLxR.a_LeftOnly Then
            For intX = 1 To UBound(extendedMono) Step 2
                extendedMono(intX) = srcMono(intX)
            Next
        End If

        If uChannels = udtLxR.c_RightOnly Then
            For intX = 0 To UBound(extendedMono) - 1 Step 2
                extendedMono(intX) = srcMono(intX)
            Next
        End If


        Return extendedMono

PROC_ERR:
        On Error Resume Next
        ' srcMono is reused here to hold the returned copy of the input.
        ReDim srcMono(0)

        If UBound(srcSamples) > 0 Then
            ReDim srcMono(0 To UBound(srcSamples))
            Call Buffer.BlockCopy(srcSamples, 0, srcMono, 0, Buffer.ByteLength(srcSamples))
        End If
        Return srcMono

    End Function

    ''' <summary>
    ''' Adds three passes of feedback echoes to each channel, with a near delay of one beat on the
    ''' same channel and a far delay taken from the opposite channel. It then blends with the dry
    ''' signal by strength, narrows the common part and rescales both channels to their original
    ''' fnRmsScan levels.
    ''' </summary>
    Function fnReverbNew(ByRef srcSamples() As Short, _
            ByVal intSampleRate As Integer, _
            ByVal dblBpmChLeft As Double, _
            ByVal dblBpmChRight As Double, _
            Optional ByVal dblStrength As Double = 0.5, _
            Optional ByVal booDetectBPMs As Boolean = False) As Short()

        On Error GoTo PROC_ERR

        Dim dblThisBpmLeft As Double
        Dim dblThisBpmRight As Double

        Dim intBpmSpreadCompensation As Integer
        Dim intSpreadR As Integer
        Dim intSpreadL As Integer
        Dim src() As Short
        ' Inputs with fewer than three elements skip processing and fall through to PROC_ERR.
        If UBound(srcSamples) > 1 Then
            Dim intX As Integer, intX1 As Integer
            Dim srcNew() As Short
            Dim dblPercentRightOrig As Double
            Dim dblPercentLeftOrig As Double
            Dim dblLeftNewSidePcnt As Double
            Dim dblRightNewSidePcnt As Double
            Dim dblM As Double
            Dim dblM2 As Double
            Dim shtMidl As Short
            Dim shtMidr As Short
            Dim shtSidel As Short
            Dim shtSider As Short
            Dim vReturnF() As Short
            Dim uFactor As udtFactor
            Dim uFactorRight As udtFactor
            Dim intSpreadLcalc As Integer
            Dim intSpreadRcalc As Integer
            Dim dblPercentRightCentre As Double
            Dim dblPercentLeftCentre As Double
            Dim dblStrengthCentre As Double
            Dim intDelayNear As Integer
            Dim intDelayFar As Integer
            Dim intPass As Integer
            Dim intTimes As Integer

            intX = 0
            ReDim srcNew(0 To UBound(srcSamples))
            Call Buffer.BlockCopy(srcSamples, 0, srcNew, 0, Buffer.ByteLength(srcSamples))

            dblPercentLeftOrig = fnRmsScan(srcSamples, udtLxR.a_LeftOnly, False, 0).a_Percent
            dblPercentRightOrig = fnRmsScan(srcSamples, udtLxR.c_RightOnly, False, 0).a_Percent


            ' If one channel is silent, the other channel is copied into it and that channel's
            ' level becomes the target for both. If both are silent, the copy is returned.
            If dblPercentLeftOrig <= 0 And dblPercentRightOrig <= 0 Then
                Return srcNew
            ElseIf dblPercentLeftOrig > 0 And dblPercentRightOrig <= 0 Then
                For intX = 1 To UBound(srcSamples) Step 2
                    srcNew(intX) = srcNew(intX - 1)
                Next
                dblPercentRightOrig = dblPercentLeftOrig
            ElseIf dblPercentLeftOrig <= 0 And dblPercentRightOrig > 0 Then
                For intX = 0 To UBound(srcSamples) - 1 Step 2
                    srcNew(intX) = srcNew(intX + 1)
                Next
                dblPercentLeftOrig = dblPercentRightOrig
            End If

            ' A snapshot taken after any channel filling, used as the dry signal in the strength
            ' blends.
            ReDim src(0 To UBound(srcNew))
            Call Buffer.BlockCopy(srcNew, 0, src, 0, Buffer.ByteLength(srcNew))

            dblThisBpmLeft = dblBpmChLeft
            dblThisBpmRight = dblBpmChRight
            ' BPMs are capped at 480 and a missing value becomes 480. If only one side sits at
            ' 480, it takes the other side's value. For example, left 0 and right 120 become 120
            ' and 120.
            If dblThisBpmLeft > 480 Then dblThisBpmLeft = 480
            If dblThisBpmRight > 480 Then dblThisBpmRight = 480
            If dblThisBpmLeft <= 0 Then dblThisBpmLeft = 480
            If dblThisBpmRight <= 0 Then dblThisBpmRight = 480
            If dblThisBpmLeft >= 480 And dblThisBpmRight < 480 Then
                dblThisBpmLeft = dblThisBpmRight
            ElseIf dblThisBpmRight >= 480 And dblThisBpmLeft < 480 Then
                dblThisBpmRight = dblThisBpmLeft
            End If

            Dim dblSecondsRight As Double
            Dim dblSecondsLeft As Double
            Dim dblPeakSpread As Double
            If intSampleRate < 1 Then intSampleRate = 1
            ' 60 / bpm = beat
            dblSecondsLeft = 60 / dblThisBpmLeft
            dblSecondsRight = 60 / dblThisBpmRight


            ' beat * samplespersec = samplepacket
            '      2.00 * 44100 = 88200
            intSpreadL = Int(dblSecondsLeft * (intSampleRate * 2) / 2) * 2
            ' This is 2 × floor(seconds × rate), which is always even. For example, 44100 Hz at
            ' 120 BPM gives 44100, and at 480 BPM it gives 2 × 5512 = 11024.
            intSpreadR = Int(dblSecondsRight * (intSampleRate * 2) / 2) * 2

            ' 1 / 32767 = 0.000030518509476
            dblPeakSpread = 0.618
            If dblPeakSpread < 0.00003051850947599719 Then dblPeakSpread = 0.00003051850947599719
            If dblPeakSpread > 0.999969481490524 Then dblPeakSpread = 0.999969481490524

            ' 0.618 × 0.499 = 0.308382 is the echo share. Each sample keeps 0.691618 of itself and
            ' adds 0.190580 of the near echo and 0.117802 of the far echo. These three weights sum
            ' to 1, so repeated passes do not raise the level.
            dblPeakSpread = dblPeakSpread * 0.499
            dblPercentLeftCentre = dblPeakSpread
            dblPercentRightCentre = dblPeakSpread

            intSpreadLcalc = intSpreadL
            intSpreadRcalc = intSpreadR

            ' Either delay must be at least one sample and shorter than the buffer, or the filled
            ' copy is returned.
            If intSpreadLcalc < 1 Then Return srcNew
            If intSpreadRcalc < 1 Then Return srcNew
            If intSpreadLcalc >= UBound(srcNew) - 1 Then Return srcNew
            If intSpreadRcalc >= UBound(srcNew) Then Return srcNew

            ' ((L + R) * 2) \ 2 equals L + R, e.g. 44100 + 44100 = 88200. The checks above test
            ' each spread alone, so on a buffer shorter than this sum the head loops stop at its
            ' end, and a pass whose far delay passes the end adds no echoes.
            intBpmSpreadCompensation = ((intSpreadLcalc + intSpreadRcalc) * 2) \ 2

            intDelayNear = 0
            intDelayFar = 0
            intPass = 0
            intTimes = 3

            ' An out-of-range strength returns srcNew through PROC_EXIT, which includes any
            ' channel filling done above.
            If dblStrength <= 0 Then GoTo PROC_EXIT
            If dblStrength > 1 Then GoTo PROC_EXIT

            dblStrengthCentre = 1 - dblStrength

            ' left channel echoes
            intDelayNear = intSpreadLcalc \ 2
            intDelayFar = intBpmSpreadCompensation \ 2
            ' Pass p divides both delays by p and rounds each down to an even number. For example,
            ' with L = R = 44100 the near/far pairs are 14700/29400, then 22050/44100, then
            ' 44100/88200. Because far ≥ near, the echo indices never go below zero.
            For intPass = intTimes To 1 Step -1
                intDelayNear = (CInt(intSpreadLcalc / intPass) \ 2) * 2
                intDelayFar = (CInt(intBpmSpreadCompensation / intPass) \ 2) * 2
                ' Head samples blend toward the first left sample. Index 0 blends with itself, so
                ' it is unchanged.
                For intX1 = 0 To Math.Min(intDelayFar - 2, UBound(srcNew) - 1) Step 2
                    srcNew(intX1) = srcNew(intX1) * (1 - dblPercentLeftCentre) + srcNew(0) * dblPercentLeftCentre
                Next
                For intX1 = intDelayFar To UBound(srcNew) - 1 Step 2
                    ' Index intX1 - intDelayFar + 1 is odd, so the far echo for the left channel
                    ' comes from the right channel. The loop runs in place, so earlier echoes feed
                    ' back.
                    srcNew(intX1) = srcNew(intX1) * (1 - dblPercentLeftCentre) + srcNew(intX1 - intDelayNear) * (0.618 * dblPercentLeftCentre) + srcNew(intX1 - intDelayFar + 1) * (0.382 * dblPercentLeftCentre)
                Next
            Next

            For intX1 = 0 To UBound(srcNew) - 1 Step 2
                ' Blends the echoed left channel with the dry snapshot by strength before the
                ' right channel is processed.
                srcNew(intX1) = srcNew(intX1) * dblStrength + src(intX1) * dblStrengthCentre
            Next

            ' right channel echoes
            intDelayNear = intSpreadRcalc \ 2
            intDelayFar = intBpmSpreadCompensation \ 2
            For intPass = intTimes To 1 Step -1
                intDelayNear = (CInt(intSpreadRcalc / intPass) \ 2) * 2
                intDelayFar = (CInt(intBpmSpreadCompensation / intPass) \ 2) * 2
                ' The head loop for the right channel, which blends toward sample 1.
                For intX1 = 1 To Math.Min(intDelayFar - 1, UBound(srcNew)) Step 2
                    srcNew(intX1) = srcNew(intX1) * (1 - dblPercentRightCentre) + srcNew(1) * dblPercentRightCentre
                Next
                For intX1 = 1 + intDelayFar To UBound(srcNew) Step 2
                    ' Index intX1 - intDelayFar - 1 is even, so the far echo for the right channel
                    ' comes from the left channel. At the loop start this index is 0.
                    srcNew(intX1) = srcNew(intX1) * (1 - dblPercentRightCentre) + srcNew(intX1 - intDelayNear) * (0.618 * dblPercentRightCentre) + srcNew(intX1 - intDelayFar - 1) * (0.382 * dblPercentRightCentre)
                Next
            Next

            For intX1 = 1 To UBound(srcNew) Step 2
                srcNew(intX1) = srcNew(intX1) * dblStrength + src(intX1) * dblStrengthCentre
            Next

            ' widen
            For intX1 = 0 To UBound(srcNew) - 1 Step 2
                ' Uses the same narrowing as fnPeakRestoration, applied here on every call. For
                ' example, L = R = 6000 becomes 2000 on each side.
                shtMidl = srcNew(intX1) \ 2
                shtMidr = srcNew(intX1 + 1) \ 2
                shtSidel = -(shtMidr \ 3)
                shtSider = -(shtMidl \ 3)
                srcNew(intX1) = shtMidl + shtSidel
                srcNew(intX1 + 1) = shtMidr + shtSider
            Next

            ' restore loudness of each channel
            dblLeftNewSidePcnt = fnRmsScan(srcNew, udtLxR.a_LeftOnly, False, 0).a_Percent
            ' fnProcessDynamics receives the ratio of the original level to the new level. For
            ' example, 40 against 32 gives 1.25, and only this channel's samples are copied back.
            dblM = 1
            If dblLeftNewSidePcnt > 0 Then
                dblM = dblPercentLeftOrig / dblLeftNewSidePcnt
                If dblM <> 1 Then
                    uFactor.a_Channels = udtLxR.a_LeftOnly
                    uFactor.c_Factor.a_Percent = dblM
                    vReturnF = fnProcessDynamics(srcNew, uFactor, intSampleRate)
                    For intX1 = 0 To UBound(srcNew) - 1 Step 2
                        srcNew(intX1) = vReturnF(intX1)
                    Next
                End If
            End If

            dblRightNewSidePcnt = fnRmsScan(srcNew, udtLxR.c_RightOnly, False, 0).a_Percent
            dblM2 = 1
            If dblRightNewSidePcnt > 0 Then
                dblM2 = dblPercentRightOrig / dblRightNewSidePcnt
                If dblM2 <> 1 Then
                    uFactorRight.a_Channels = udtLxR.c_RightOnly
                    uFactorRight.c_Factor.a_Percent = dblM2
                    vReturnF = fnProcessDynamics(srcNew, uFactorRight, intSampleRate)
                    For intX1 = 1 To UBound(srcNew) Step 2
                        srcNew(intX1) = vReturnF(intX1)
                    Next
                End If
            End If

PROC_EXIT:
            Return srcNew

        End If

PROC_ERR:
        On Error Resume Next

        ReDim src(0)
        ' Returns a copy of the input, or a single 0 for inputs with one element or fewer.
        If UBound(srcSamples) > 0 Then
            ReDim src(0 To UBound(srcSamples))
            Call Buffer.BlockCopy(srcSamples, 0, src, 0, Buffer.ByteLength(srcSamples))
        End If
        Return src

    End Function

End Module
