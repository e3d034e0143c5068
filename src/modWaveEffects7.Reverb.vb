' Applies three stereo effects to interleaved 16-bit sample arrays, where even indices hold the
' left channel and odd indices the right. Each function works on a copy, edits that copy in place
' through a fixed chain of stages, and uses dblStrength to weight the effect against the signal it
' started from. A runtime error in any of them goes to a local ErrHandler, which returns a copy of
' the input. The two reverbs turn the caller's left and right BPM values into an even delay length
' in elements, mix delayed and cross-channel samples, and then restore each channel's RMS level
' through the RMS, volume and dynamics helpers. fnSynthetic smooths the signal, finds peaks and
' troughs with fnPeakScan, pulls each span between a peak and a trough toward a raised-cosine
' curve, and then restores levels.
Option Strict On
Option Explicit On
Option Infer Off

Partial Module modWaveEffects7

    'Great Reverb Tempos:
    '3/5 time for heavy fast kicks like rave
    '4/4 or two taps heavier for 4/4 disco kicks
    '6/8 buddha grooves are no reverb. Extreme sparse hypnotic effect
    Public Function fnReverbStereo(ByRef srcSamples() As Short, intSampleRate As Integer, dblBpmChLeft As Double, dblBpmChRight As Double, Optional dblStrength As Double = 0.5, Optional booDetectBPMs As Boolean = False) As Short()
        ' fnReverbStereo builds a single beat-synced echo from the geometric mean of the two
        ' tempos. It then runs a cross-channel subtraction, an opposite-phase tremolo and a second
        ' subtraction. After that it restores each channel to the input's RMS level and blends the
        ' result with the source by dblStrength.
        Dim dblMixStrength As Double = 1
        On Error GoTo ErrHandler

        Dim intChannels As Integer
        Dim intStart As Integer
        Dim dblBeatsPerSec As Double
        Dim dblDryWeight As Double
        Dim dblWetWeight As Double
        Dim xL As Short
        Dim xR As Short
        Dim xLx As Short
        Dim xRx As Short
        Dim xLx0 As Short
        Dim xRx0 As Short

        Dim intSampleDelay As Integer

        Dim dblModWave As Double
        Dim dblGainL As Double
        Dim dblGainR As Double
        Dim decStrengthRev As Double

        Dim dblBpmCh As Double

        Dim srcSamplesProcessed() As Short
        Dim srcSamplesMuted() As Short
        ' The copy is both the early result for a zero strength and the buffer that every later
        ' stage edits in place, so srcSamples stays available as the dry reference for the
        ' mix-back and the final blend.
        ReDim srcSamplesProcessed((UBound(srcSamples)))
        System.Buffer.BlockCopy(srcSamples, 0, srcSamplesProcessed, 0, Buffer.ByteLength(srcSamples))

        ' A strength at or below 0 returns the untouched copy. A strength above 1 is capped, so
        ' the final blend weights stay within 0..1.
        If dblStrength <= 0 Then
            fnReverbStereo = srcSamplesProcessed
            Exit Function
        End If
        If dblStrength > 1 Then dblStrength = 1

        intChannels = 2
        intStart = 0
        dblDryWeight = 0
        dblWetWeight = 0
        xL = 0
        xR = 0

        ' With dblMixStrength at 1, dblWetWeight is 1 and dblDryWeight is 0, so the mix-back at
        ' the end of the main loop keeps only the processed value.
        dblWetWeight = (dblMixStrength - 0.5) / 0.5
        dblWetWeight = Math.Sqrt(dblWetWeight)
        dblDryWeight = 1 - dblWetWeight

        xLx0 = 0
        xRx0 = 0

        ' The geometric mean of 120 and 135 is about 127.3. A 0 on either side gives 0, which the
        ' clamp below raises to 30.
        dblBpmCh = (dblBpmChLeft * dblBpmChRight) ^ 0.5 'altered from plain average for low mids and highs as a reverb artifact this works like a lucky accident
        If dblBpmCh < 30 Then dblBpmCh = 30
        If dblBpmCh > 480 Then dblBpmCh = 480
        ' Folding by octaves keeps the tempo's pulse while bringing it into 60..240. For example,
        ' 30 doubles to 60, 50 becomes 100, 300 halves to 150 and 480 halves to 240.
        Do While dblBpmCh < 60
            dblBpmCh = dblBpmCh * 2
        Loop
        Do While dblBpmCh > 240
            dblBpmCh = dblBpmCh / 2
        Loop
        dblBeatsPerSec = dblBpmCh / 60
        If intSampleRate < 1 Then intSampleRate = 1
        '*2 / 2 is to properly grab the active waveform
        Dim intReverbDelayLength As Integer
        ' The delay is one beat of frames times two channels. At 44100 Hz and 120 BPM there are 2
        ' beats per second, so 22050 frames or 44100 elements, and the doubling keeps the value
        ' even.
        intReverbDelayLength = CType(Math.Round(intSampleRate / dblBeatsPerSec, 0), Integer) * intChannels

        ' (x*2)\2 leaves the value equal to intReverbDelayLength, so it stays even and intStart
        ' below stays on even indices.
        intSampleDelay = (intReverbDelayLength * intChannels) \ intChannels

        ' The echo stage runs only when the buffer is longer than the delay. Shorter input goes on
        ' to the modulation stage with its samples unchanged.
        If intSampleDelay < UBound(srcSamples) Then
            For intStart = intSampleDelay To UBound(srcSamplesProcessed) - 1 Step 2
                ' Because intStart and the delay are both even, this index is odd: xL takes the
                ' delayed frame's right sample, and xR takes the left sample of the frame after
                ' it, both halved. Every read comes from srcSamples, so the echo does not feed
                ' back on itself.
                xL = CType(srcSamples(intStart - intSampleDelay + 1) / 2, Short)
                xR = CType(srcSamples(intStart + 1 - intSampleDelay + 1) / 2, Short)
                ' The two delayed samples are averaged into a quarter-level mono value. The right
                ' channel gets its negation, so the echo is added in opposite polarity on the two
                ' sides.
                xLx0 = CType(xL \ 2 + xR \ 2, Short)
                xRx0 = -xLx0
                ' The current sample is cut to two thirds by integer division first, so 32767
                ' becomes 21844. Adding a third of the delayed mono value (at most 16384\3 = 5461)
                ' peaks at ±27305, so the Short sums cannot overflow.
                xL = CType(2 * (srcSamples(intStart) \ 3), Short)
                xR = CType(2 * (srcSamples(intStart + 1) \ 3), Short)
                srcSamplesProcessed(intStart) = CType(xL + xLx0 \ 3, Short)
                srcSamplesProcessed(intStart + 1) = CType(xR + xRx0 \ 3, Short)
            Next
        End If

        '2 peak shape test
        Dim dblModFrequency As Double
        Dim dblAngle As Double
        Dim intPosition As Integer
        Dim dblAngleIncrement As Double
        Dim dblAngularFreq0 As Double
        Dim dblAngularFreq1 As Double
        Dim dblAngularFreq2 As Double
        ' The angle advances by 1/(rate*2) per loop turn. The prescan turns rate*2 times, covering
        ' angles from 0 to just under 1. The main loop turns once per frame, so one second of
        ' audio advances the angle by 0.5.
        dblAngleIncrement = 1 / (intSampleRate * intChannels)
        dblAngle = 0
        ' The modulation frequency equals the folded beat rate. At 120 BPM it is 2, giving an
        ' angular rate of 12.566 for the main term and about 8.43 and 18.72 for the terms divided
        ' and multiplied by 1.49.
        dblModFrequency = dblBpmCh / 60
        dblAngularFreq0 = 6.28318 * dblModFrequency
        dblAngularFreq1 = dblAngularFreq0 / 1.49
        dblAngularFreq2 = dblAngularFreq0 * 1.49
        dblModWave = 0
        dblGainL = 0
        dblGainR = 0
        xLx = 0
        xRx = 0

        Dim dblModMin As Double
        Dim dblModMax As Double
        dblModMax = 0
        dblModMin = 0
        dblAngle = 0
        ' The maximum is 1, taken at angle 0, and no later angle can exceed it. The minimum comes
        ' only from this first unit of angle, and both values set the normalisation in the main
        ' loop.
        For intPosition = 0 To intSampleRate * intChannels - 1
            ' At angle 0 the sum is 4/4 = 1, so dblModMax becomes 1. Because dblModMin starts at 0,
            ' the divisor in the normalisation below is at least 1.
            dblModWave = (2 * Math.Cos(dblAngularFreq0 * dblAngle) + Math.Cos(dblAngularFreq1 * dblAngle) + Math.Cos(dblAngularFreq2 * dblAngle)) / 4
            dblAngle += dblAngleIncrement
            If dblModWave > dblModMax Then
                dblModMax = dblModWave
            ElseIf dblModWave < dblModMin Then
                dblModMin = dblModWave
            End If
        Next

        dblAngle = 0
        ' Each frame goes through four stages: cross-channel subtraction, tremolo gain, a second
        ' cross-channel subtraction, and the dry/wet mix. Each stage reads the previous stage's
        ' result from the same slots. First-stage example: L=6000 and R=1200 give xL 3000 and xR
        ' 600, so left becomes 3000-100 = 2900 and right becomes 600-500 = 100.
        For intPosition = 0 To UBound(srcSamplesProcessed) - 1 Step 2
            'this is change mute
            xL = CType(srcSamplesProcessed(intPosition) \ 2, Short)
            xR = CType(srcSamplesProcessed(intPosition + 1) \ 2, Short)
            xLx = CType(-(xR \ 6), Short) '0.1666
            xRx = CType(-(xL \ 6), Short) '0.1666
            srcSamplesProcessed(intPosition) = xL + xLx
            srcSamplesProcessed(intPosition + 1) = xR + xRx
            'end change mute

            'this is mod shaping
            dblModWave = (2 * Math.Cos(dblAngularFreq0 * dblAngle) + Math.Cos(dblAngularFreq1 * dblAngle) + Math.Cos(dblAngularFreq2 * dblAngle)) / 4
            'this is mod norm 1.00x to 1.0618034x
            dblModWave = (dblModWave - dblModMin) / (dblModMax - dblModMin)
            ' A normalised value of 1 gives a left gain of 1 and a right gain of 0.9381966, and 0
            ' gives the reverse. At 0.5 both gains are 0.9690983, so the two channels swing in
            ' opposite directions.
            dblModWave = dblModWave * 0.0618034
            dblGainL = 0.9381966 + dblModWave
            dblGainR = 1 - dblModWave
            dblAngle += dblAngleIncrement
            'end shaping

            'this is mod application
            srcSamplesProcessed(intPosition) = CType(srcSamplesProcessed(intPosition) * dblGainL, Short)
            srcSamplesProcessed(intPosition + 1) = CType(srcSamplesProcessed(intPosition + 1) * dblGainR, Short)
            'end application

            'this is noise hi pass
            xL = CType(srcSamplesProcessed(intPosition) \ 2, Short)
            ' Both products are taken before either slot changes, so left becomes about L/2 - R/6.
            ' Example: L=2900 and R=100 give xL 1450 and xR 50, so left becomes 1450-16 = 1434 and
            ' right becomes 50-483 = -433.
            xR = CType(srcSamplesProcessed(intPosition + 1) \ 2, Short)
            xLx = CType(-(xR \ 3), Short)
            xRx = CType(-(xL \ 3), Short)
            srcSamplesProcessed(intPosition) = xL + xLx
            srcSamplesProcessed(intPosition + 1) = xR + xRx

            'this is mix back to current peak
            srcSamplesProcessed(intPosition) = CType(dblDryWeight * srcSamples(intPosition) + dblWetWeight * srcSamplesProcessed(intPosition), Short)
            srcSamplesProcessed(intPosition + 1) = CType(dblDryWeight * srcSamples(intPosition + 1) + dblWetWeight * srcSamplesProcessed(intPosition + 1), Short)
        Next

        Dim dblVolRmsPercent0 As Double
        ' The level references come from srcSamples before any processing, one reading per
        ' channel. Each fnVolumeChange call gets the whole processed array and one channel's
        ' reading, and the loop below copies back only the matching channel from each returned
        ' array.
        dblVolRmsPercent0 = fnVolRmsGet(srcSamples, udtLxR.a_LeftOnly)
        Dim dblVolRmsPercent1 As Double
        dblVolRmsPercent1 = fnVolRmsGet(srcSamples, udtLxR.c_RightOnly)
        Dim srcSamplesProcessedL() As Short
        srcSamplesProcessedL = fnVolumeChange(srcSamplesProcessed, udtLxR.a_LeftOnly, dblVolRmsPercent0, False, False, True, MaxSensibleRmsDb)
        Dim srcSamplesProcessedR() As Short
        srcSamplesProcessedR = fnVolumeChange(srcSamplesProcessed, udtLxR.c_RightOnly, dblVolRmsPercent1, False, False, True, MaxSensibleRmsDb)

        For intPosition = 0 To UBound(srcSamplesProcessed) - 1 Step 2
            srcSamplesProcessed(intPosition) = srcSamplesProcessedL(intPosition)
            srcSamplesProcessed(intPosition + 1) = srcSamplesProcessedR(intPosition + 1)
        Next

        ' The final blend covers every element, including a trailing unpaired one. With
        ' dblStrength 0.5, a processed 1000 and a source 2000 give 1500. The weights add to 1, so
        ' the result lies between the two inputs.
        decStrengthRev = 1 - dblStrength
        For intPosition = 0 To UBound(srcSamplesProcessed)
            srcSamplesProcessed(intPosition) = CType(srcSamplesProcessed(intPosition) * dblStrength + (srcSamples(intPosition) * decStrengthRev), Short)
        Next

        Return srcSamplesProcessed
        'Process complete.

ErrHandler:
        ' The handler returns a fresh copy of the input, and a one-element input yields a single
        ' zero. On Error Resume Next stops a second error during the copy from leaving the
        ' function.
        On Error Resume Next
        ReDim srcSamplesMuted(0)
        If UBound(srcSamples) > 0 Then
            ReDim srcSamplesMuted(UBound(srcSamples))
            System.Buffer.BlockCopy(srcSamples, 0, srcSamplesMuted, 0, Buffer.ByteLength(srcSamples))
        End If
        Return srcSamplesMuted
    End Function

    ''' <summary>
    ''' fnReverbModified is a feedback reverb that runs per channel. Each channel gets three
    ''' in-place passes whose taps grow from a third of the delay to the full delay, mixing a
    ''' same-channel tap with a cross-channel tap. Each channel is then blended with a pre-reverb
    ''' snapshot. A final cross-channel subtraction follows, and each channel's RMS is pulled back
    ''' to its starting level through fnProcessDynamics.
    ''' </summary>
    Public Function fnReverbModified(ByRef srcSamples() As Short, intSampleRate As Integer, dblBpmChLeft As Double, dblBpmChRight As Double, Optional dblStrength As Double = 0.5, Optional booDetectBPMs As Boolean = False) As Short()
        Dim udtDecaySmall0 As udtFactor
        Dim udtDecaySmall1 As udtFactor
        On Error GoTo ErrHandler

        Dim udtChRms As udtDbPercent
        Dim dblRms0 As Double
        Dim dblRms1 As Double

        ' Arrays of at most two elements go straight to the handler, which returns a copy of the
        ' input.
        If UBound(srcSamples) <= 1 Then GoTo ErrHandler

        Dim intStart As Integer
        intStart = 0
        Dim srcSamplesProcessed() As Short
        Dim srcSamplesVerb() As Short
        Dim srcSamplesMuted() As Short
        ReDim srcSamplesProcessed((UBound(srcSamples)))
        System.Buffer.BlockCopy(srcSamples, 0, srcSamplesProcessed, 0, Buffer.ByteLength(srcSamples))
        udtChRms = fnRmsScan(srcSamples, udtLxR.a_LeftOnly, False, 0)
        dblRms0 = udtChRms.a_Percent
        udtChRms = fnRmsScan(srcSamples, udtLxR.c_RightOnly, False, 0)
        dblRms1 = udtChRms.a_Percent
        ' When both channels measure silent, the copy is returned unchanged. When only one is
        ' silent, it is filled from the other channel and takes that channel's RMS as its target,
        ' so both channels carry the same signal into the reverb.
        If dblRms0 <= 0 And dblRms1 <= 0 Then
            Return srcSamplesProcessed
        ElseIf dblRms0 > 0 And dblRms1 <= 0 Then
            For intStart = 1 To UBound(srcSamples) Step 2
                srcSamplesProcessed(intStart) = srcSamplesProcessed(intStart - 1)
            Next
            dblRms1 = dblRms0
        ElseIf dblRms0 <= 0 And dblRms1 > 0 Then
            For intStart = 0 To UBound(srcSamples) - 1 Step 2
                srcSamplesProcessed(intStart) = srcSamplesProcessed(intStart + 1)
            Next
            dblRms0 = dblRms1
        End If
        ' This snapshot holds the channel-filled signal before any reverb, and it is the dry side
        ' of each channel's strength blend.
        ReDim srcSamplesVerb(UBound(srcSamplesProcessed))
        System.Buffer.BlockCopy(srcSamplesProcessed, 0, srcSamplesVerb, 0, Buffer.ByteLength(srcSamplesProcessed))

        Dim dblBpmChL As Double
        Dim dblBpmChR As Double

        dblBpmChL = dblBpmChLeft
        dblBpmChR = dblBpmChRight
        ' Tempos above 480 or at or below 0 become 480. When only one side is then at 480, it
        ' takes the other side's value, so a single valid tempo drives both channels; for example,
        ' 0 and 128 become 128 and 128.
        If dblBpmChL > 480 Then dblBpmChL = 480
        If dblBpmChR > 480 Then dblBpmChR = 480
        If dblBpmChL <= 0 Then dblBpmChL = 480
        If dblBpmChR <= 0 Then dblBpmChR = 480
        ' Adjustment distortion effect / hiss up.
        If dblBpmChL >= 480 And dblBpmChR < 480 Then
            dblBpmChL = dblBpmChR
        ElseIf dblBpmChR >= 480 And dblBpmChL < 480 Then
            dblBpmChR = dblBpmChL
        End If

        ' The fold doubles until the value reaches 330, halves until it is below 110, then doubles
        ' once, landing in 110..220. Examples: 120 → 480 → 60 → 120; 100 → 400 → 100 → 200; 480 →
        ' 60 → 120.
        If dblBpmChL > 0 Then
            Do While dblBpmChL < 330
                dblBpmChL = dblBpmChL * 2
            Loop
            Do While dblBpmChL >= 110
                dblBpmChL = dblBpmChL / 2
            Loop
            dblBpmChL = dblBpmChL * 2 '6/4 reverb
        End If
        If dblBpmChR > 0 Then
            Do While dblBpmChR < 330
                dblBpmChR = dblBpmChR * 2
            Loop
            Do While dblBpmChR >= 110
                dblBpmChR = dblBpmChR / 2
            Loop
            dblBpmChR = dblBpmChR * 2 '6/4 reverb
        End If

        Dim dblBpmWavelengthL As Double
        Dim dblBpmWavelengthR As Double
        ' These are seconds per beat, so 120 BPM gives 0.5.
        dblBpmWavelengthL = 60 / dblBpmChL
        dblBpmWavelengthR = 60 / dblBpmChR

        Dim hRevLPL As Double
        hRevLPL = 0.666

        If intSampleRate < 1 Then intSampleRate = 1

        Dim intSampleDelayVarL As Integer
        ' The delay is floor(seconds × rate) frames, times 2 for interleaving. For example, 0.5 s
        ' at 44100 Hz gives 22050 frames, or 44100 elements. The result is always even, so a tap
        ' lands on the same channel as the sample it feeds.
        intSampleDelayVarL = CInt(Math.Floor(dblBpmWavelengthL * (intSampleRate * 2.0) / 2) * 2)
        Dim intSampleDelayVarR As Integer
        intSampleDelayVarR = CInt(Math.Floor(dblBpmWavelengthR * (intSampleRate * 2.0) / 2) * 2)

        ' The clamp leaves 0.666 unchanged, and the 0.499 factor makes the feedback weight
        ' 0.332334 for both channels.
        If hRevLPL < 3.0518509475997192E-05 Then hRevLPL = 3.0518509475997192E-05
        If hRevLPL > 0.999969481490524 Then hRevLPL = 0.999969481490524
        hRevLPL = hRevLPL * 0.499
        Dim hRevLowLeft As Double
        hRevLowLeft = hRevLPL
        Dim hRevLowRight As Double
        hRevLowRight = hRevLPL

        Dim intSampleDelayL As Integer
        intSampleDelayL = intSampleDelayVarL
        Dim intSampleDelayR As Integer
        intSampleDelayR = intSampleDelayVarR
        ' A delay under one element, or one too long for the buffer, returns the channel-filled
        ' copy with no reverb.
        If intSampleDelayL < 1 Then
            Return srcSamplesProcessed
        End If
        If intSampleDelayR < 1 Then
            Return srcSamplesProcessed
        End If
        If intSampleDelayL >= (UBound(srcSamplesProcessed) - 1) Then
            Return srcSamplesProcessed
        End If
        If intSampleDelayR >= (UBound(srcSamplesProcessed)) Then
            Return srcSamplesProcessed
        End If

        Dim intDelayLengthTopFixed As Integer
        ' (a+b)*2\2 equals a+b, so the cross tap spans both channel delays together; for example,
        ' 44100 + 44100 gives 88200.
        intDelayLengthTopFixed = (intSampleDelayL + intSampleDelayR) * 2 \ 2

        Dim intDelaySameTap As Integer
        Dim intDelayCrossTap As Integer
        Dim intIndexCnt As Integer
        Dim intPassCount As Integer
        intDelaySameTap = 0
        intDelayCrossTap = 0
        intIndexCnt = 0
        intPassCount = 3

        Dim intSamplePos As Integer
        Dim dblStrengthRev As Double
        Dim dblDecaySmall00 As Double
        Dim dblDecaySmall01 As Double
        Dim dblRms2L As Double
        Dim dblRms2R As Double
        Dim srcSamplesProcessedRms As Short()

        Dim xL As Short
        Dim xR As Short
        Dim xLx As Short
        Dim xRx As Short

        ' Strengths at or below 0, or above 1, skip every stage below and return the
        ' channel-filled copy. Values above 1 are not capped here.
        If dblStrength > 0 Then
            If dblStrength <= 1 Then
                dblStrengthRev = 1 - dblStrength

                'left channel
                intDelaySameTap = intSampleDelayL \ 2
                intDelayCrossTap = intDelayLengthTopFixed \ 2
                intIndexCnt = intPassCount
                Do While intIndexCnt >= 1
                    ' The passes use divisors 3, 2 and 1, so the taps grow with each pass. Both
                    ' taps are rounded and then forced even. With both delays at 44100, the
                    ' same-channel taps are 14700, 22050 and 44100, and the cross taps are 29400,
                    ' 44100 and 88200.
                    intDelaySameTap = (CType(intSampleDelayL / intIndexCnt, Integer) \ 2) * 2
                    intDelayCrossTap = (CType(intDelayLengthTopFixed / intIndexCnt, Integer) \ 2) * 2
                    ' Positions before the cross tap lack a full history, so they are only drawn
                    ' toward the first left sample by the feedback weight.
                    For intSamplePos = 0 To Math.Min(intDelayCrossTap - 2, UBound(srcSamplesProcessed) - 1) Step 2
                        srcSamplesProcessed(intSamplePos) = CType((srcSamplesProcessed(intSamplePos) * (1 - hRevLowLeft)) + (srcSamplesProcessed(0) * hRevLowLeft), Short)
                    Next
                    ' Starting at intDelayCrossTap keeps both taps in range, because it is never
                    ' below intDelaySameTap.
                    For intSamplePos = intDelayCrossTap To UBound(srcSamplesProcessed) - 1 Step 2
                        ' Writing in place in ascending order means both taps read values already
                        ' updated in this pass, so the echo recirculates. The cross-tap index is
                        ' odd, so it reads the right channel. The weights 0.667666, 0.221334 and
                        ' 0.110667 sum to about 0.99967, keeping each result within Short range.
                        srcSamplesProcessed(intSamplePos) = CType((srcSamplesProcessed(intSamplePos) * (1 - hRevLowLeft)) + (srcSamplesProcessed(intSamplePos - intDelaySameTap) * (0.666 * hRevLowLeft)) + (srcSamplesProcessed(intSamplePos - intDelayCrossTap + 1) * (0.333 * hRevLowLeft)), Short)
                    Next
                    intIndexCnt -= 1
                Loop
                For intSamplePos = 0 To UBound(srcSamplesProcessed) - 1 Step 2
                    ' The left channel is finished before the right passes run, so the right
                    ' channel's cross tap reads the reverberated and blended left channel.
                    srcSamplesProcessed(intSamplePos) = CType(srcSamplesProcessed(intSamplePos) * dblStrength + srcSamplesVerb(intSamplePos) * dblStrengthRev, Short)
                Next

                'right channel
                intDelaySameTap = intSampleDelayR \ 2
                intDelayCrossTap = intDelayLengthTopFixed \ 2
                intIndexCnt = intPassCount
                Do While intIndexCnt >= 1
                    intDelaySameTap = (CType(intSampleDelayR / intIndexCnt, Integer) \ 2) * 2
                    intDelayCrossTap = (CType(intDelayLengthTopFixed / intIndexCnt, Integer) \ 2) * 2
                    ' This mirrors the left pass on odd indices. The warm-up range is drawn toward
                    ' element 1, and from 1 + cross tap onward the cross read at pos - cross - 1
                    ' is even, so it reads the left channel.
                    For intSamplePos = 1 To Math.Min(intDelayCrossTap - 1, UBound(srcSamplesProcessed)) Step 2
                        srcSamplesProcessed(intSamplePos) = CType((srcSamplesProcessed(intSamplePos) * (1 - hRevLowRight)) + (srcSamplesProcessed(1) * hRevLowRight), Short)
                    Next
                    For intSamplePos = 1 + intDelayCrossTap To UBound(srcSamplesProcessed) Step 2
                        srcSamplesProcessed(intSamplePos) = CType((srcSamplesProcessed(intSamplePos) * (1 - hRevLowRight)) + (srcSamplesProcessed(intSamplePos - intDelaySameTap) * (0.666 * hRevLowRight)) + (srcSamplesProcessed(intSamplePos - intDelayCrossTap - 1) * (0.333 * hRevLowRight)), Short)
                    Next
                    intIndexCnt -= 1
                Loop
                For intSamplePos = 1 To UBound(srcSamplesProcessed) Step 2
                    srcSamplesProcessed(intSamplePos) = CType(srcSamplesProcessed(intSamplePos) * dblStrength + srcSamplesVerb(intSamplePos) * dblStrengthRev, Short)
                Next

                'this is noise hi pass
                For intSamplePos = 0 To UBound(srcSamplesProcessed) - 1 Step 2
                    ' Both products are taken before either slot changes, so left becomes about
                    ' L/2 - R/6 and right about R/2 - L/6. Example: L=3000 and R=600 give 1500-100
                    ' = 1400 on the left and 300-500 = -200 on the right.
                    xL = CType(srcSamplesProcessed(intSamplePos) \ 2, Short)
                    xR = CType(srcSamplesProcessed(intSamplePos + 1) \ 2, Short)
                    xLx = CType(-(xR \ 3), Short)
                    xRx = CType(-(xL \ 3), Short)
                    srcSamplesProcessed(intSamplePos) = xL + xLx
                    srcSamplesProcessed(intSamplePos + 1) = xR + xRx
                Next

                ' The factor is the level before the reverb (after any silent-channel fill)
                ' divided by the level now; for example, 20 before and 10 now give 2. The step is
                ' skipped when the current level is 0 or the factor is exactly 1, and only left
                ' slots of the fnProcessDynamics result are copied back.
                udtChRms = fnRmsScan(srcSamplesProcessed, udtLxR.a_LeftOnly, False, 0)
                dblRms2L = udtChRms.a_Percent
                dblDecaySmall00 = 1
                If dblRms2L > 0 Then
                    dblDecaySmall00 = dblRms0 / dblRms2L
                    If dblDecaySmall00 <> 1 Then
                        udtDecaySmall0.a_Channels = udtLxR.a_LeftOnly
                        udtDecaySmall0.c_Factor.a_Percent = dblDecaySmall00
                        srcSamplesProcessedRms = fnProcessDynamics(srcSamplesProcessed, udtDecaySmall0, intSampleRate)
                        For intSamplePos = 0 To UBound(srcSamplesProcessed) - 1 Step 2
                            srcSamplesProcessed(intSamplePos) = srcSamplesProcessedRms(intSamplePos)
                        Next
                    End If
                End If

                ' The right channel is measured after the left correction, and that correction
                ' touched only left slots, so this reading reflects the right channel as the
                ' reverb left it.
                udtChRms = fnRmsScan(srcSamplesProcessed, udtLxR.c_RightOnly, False, 0)
                dblRms2R = udtChRms.a_Percent
                dblDecaySmall01 = 1
                If dblRms2R > 0 Then
                    dblDecaySmall01 = dblRms1 / dblRms2R
                    If dblDecaySmall01 <> 1 Then
                        udtDecaySmall1.a_Channels = udtLxR.c_RightOnly
                        udtDecaySmall1.c_Factor.a_Percent = dblDecaySmall01
                        srcSamplesProcessedRms = fnProcessDynamics(srcSamplesProcessed, udtDecaySmall1, intSampleRate)
                        For intSamplePos = 1 To UBound(srcSamplesProcessed) Step 2
                            srcSamplesProcessed(intSamplePos) = srcSamplesProcessedRms(intSamplePos)
                        Next
                    End If
                End If
            End If
        End If
        Return srcSamplesProcessed

ErrHandler:
        On Error Resume Next
        ReDim srcSamplesMuted(0)
        If UBound(srcSamples) > 0 Then
            ReDim srcSamplesMuted(UBound(srcSamples))
            System.Buffer.BlockCopy(srcSamples, 0, srcSamplesMuted, 0, Buffer.ByteLength(srcSamples))
        End If
        Return srcSamplesMuted
    End Function

    ''' <summary>
    ''' fnSynthetic smooths the input, then, between each adjacent peak and trough, replaces samples
    ''' with a blend of the smoothed value and a half raised-cosine running from one extreme to the
    ''' other. It then restores each channel's level. uChannels chooses which channels are reshaped.
    ''' </summary>
    Public Function fnSynthetic(ByRef srcSamples() As Short, intSampleRate As Integer, Optional dblStrength As Double = 0.5, Optional uChannels As udtLxR = udtLxR.b_BothSides) As Short() 'Fmdrive
        On Error GoTo ErrHandler
        Dim dblVolRmsFct0 As Double
        Dim dblVolRmsFct1 As Double
        Dim dblStrengthRev As Double
        Dim dblRmsPost0 As Double
        Dim dblRmsPost1 As Double
        Dim dblRmsOrig0 As Double
        Dim dblRmsOrig1 As Double
        Dim srcSamplesRms() As Short
        Dim srcSamplesProcessed() As Short
        Dim srcSamplesMuted() As Short
        Dim dblRadians As Double
        Dim dblRaisedCos As Double

        ' Fewer than six elements, a sample rate below 1, or an unready float table sends control
        ' to the handler, which returns a copy of the raw input. The strength is clamped to 0..1.
        If UBound(srcSamples) < 5 Then GoTo ErrHandler
        If intSampleRate < 1 Then GoTo ErrHandler
        If dblStrength < 0 Then dblStrength = 0
        If dblStrength > 1 Then dblStrength = 1
        If fnIsReadyTableFloat() = False Then GoTo ErrHandler

        Dim intPos As Integer
        Dim udtAryPeakL() As udtPeak
        Dim udtAryPeakLpost() As udtPeak
        Dim udtAryPeakR() As udtPeak
        Dim udtAryPeakRpost() As udtPeak
        Dim srcSamplesSmoothed() As Short
        ReDim srcSamplesSmoothed(0)
        srcSamplesSmoothed = fnSmooth(srcSamples, dblStrength, uChannels, intSampleRate, False)
        'careful with noise pattern next bump pause same coin boost

        udtAryPeakL = fnPeakScan(srcSamplesSmoothed, intSampleRate, udtChannelSelect.a_Only_Channel_Left, MaxSensibleRmsDb, False)
        udtAryPeakR = fnPeakScan(srcSamplesSmoothed, intSampleRate, udtChannelSelect.b_Only_Channel_Right, MaxSensibleRmsDb, False)
        ' Each peak list needs at least four entries: entry 0 supplies the channel RMS, and the
        ' span loop reads pairs from entry 1 on. If either channel reads zero RMS, the smoothed
        ' copy is returned without reshaping.
        If UBound(udtAryPeakL) < 3 Then GoTo ErrHandler
        If UBound(udtAryPeakR) < 3 Then GoTo ErrHandler

        dblRmsOrig0 = udtAryPeakL(0).f_yRms
        dblRmsOrig1 = udtAryPeakR(0).f_yRms
        If dblRmsOrig0 <= 0 Or dblRmsOrig1 <= 0 Then
            ReDim srcSamplesProcessed(UBound(srcSamplesSmoothed))
            System.Buffer.BlockCopy(srcSamplesSmoothed, 0, srcSamplesProcessed, 0, Buffer.ByteLength(srcSamplesSmoothed))
            Return srcSamplesProcessed
        End If

        dblRmsPost0 = 0
        dblRmsPost1 = 0
        Dim dblRevRate As Double
        Dim dblRevCycle As Double
        Dim intIndexCnt As Integer
        Dim intSpanFrom As Integer
        intSpanFrom = 0
        Dim dblAngleStep As Double
        Dim intSpanCount As Integer
        Dim dblAngle As Double
        Dim intSpanTo As Integer
        intSpanTo = 0
        intSpanCount = 0
        Dim dblCurveValue As Double
        Dim dblHalfHeight As Double
        Dim dblSpanHeight As Double
        Dim dblLeftImpRmsAmt As Double
        Dim dblTroughOffset As Double
        Dim intArrayIndex As Integer
        Dim dblSpanValues(1) As Double
        intArrayIndex = 0
        dblSpanHeight = 0
        dblLeftImpRmsAmt = 0
        dblHalfHeight = 0
        dblTroughOffset = 0
        dblAngleStep = 0
        dblAngle = 0
        dblRevRate = (2 * Math.PI)
        dblRevCycle = dblRevRate * 1
        dblRaisedCos = 0
        dblRadians = 0
        dblCurveValue = 0

        ReDim srcSamplesProcessed(UBound(srcSamplesSmoothed))
        System.Buffer.BlockCopy(srcSamplesSmoothed, 0, srcSamplesProcessed, 0, Buffer.ByteLength(srcSamplesSmoothed))

        ' Because the strength was clamped above, this holds for every strength above 0. At 0 the
        ' smoothed copy is returned.
        If dblStrength > 0 Then
            If dblStrength <= 1 Then
                dblStrengthRev = 1 - dblStrength

                'Left oscillator
                If uChannels = udtLxR.a_LeftOnly Or uChannels = udtLxR.b_BothSides Then

                    ' The loop stops at UBound-1, so entry intIndexCnt+1 always exists. Only
                    ' peak→trough or trough→peak neighbours form a span; other pairs leave their
                    ' samples as smoothed.
                    For intIndexCnt = 1 To UBound(udtAryPeakL) - 1

                        If udtAryPeakL(intIndexCnt).e_yStyle = udtBumpStyle.b_PeakPos And udtAryPeakL(intIndexCnt + 1).e_yStyle = udtBumpStyle.d_TroughNeg Then
                            intSpanFrom = udtAryPeakL(intIndexCnt).c_xMaxMin
                            intSpanTo = udtAryPeakL(intIndexCnt + 1).c_xMaxMin
                            ' This counts the points inclusively: from 100 to 120 in steps of 2
                            ' gives 11. If the end is not past the start, the count is 1 or less
                            ' and the span is skipped.
                            intSpanCount = (intSpanTo - intSpanFrom) \ 2 + 1
                            If intSpanCount > 1 Then
                                dblSpanHeight = udtAryPeakL(intIndexCnt).d_yAbsMax + udtAryPeakL(intIndexCnt + 1).d_yAbsMax
                                dblHalfHeight = dblSpanHeight / 2
                                dblTroughOffset = -(udtAryPeakL(intIndexCnt + 1).d_yAbsMax)
                                ReDim dblSpanValues(intSpanCount - 1)
                                intArrayIndex = -1
                                For intPos = intSpanFrom To intSpanTo Step 2
                                    intArrayIndex = intArrayIndex + 1
                                    ' Adding 32768 turns the Short range -32768..32767 into table
                                    ' indices 0..65535. Reads come from the smoothed array, so
                                    ' earlier spans never feed later ones.
                                    dblSpanValues(intArrayIndex) = TableFloat(srcSamplesSmoothed(intPos) + 32768)
                                Next
                                ' The angle climbs by 1/(2·count) from 0, so the last point sits
                                ' just short of half a turn. The curve therefore starts at
                                ' spanHeight + troughOffset, which is the peak's d_yAbsMax, and
                                ' falls toward minus the trough's value. Example: a peak of 0.6
                                ' and a trough of 0.4 give a half height of 0.5 and a curve from
                                ' 0.6 down toward -0.4.
                                dblAngleStep = 1 / (intSpanCount * 2)
                                dblAngle = 0
                                For intArrayIndex = 0 To UBound(dblSpanValues)
                                    dblRadians = dblRevCycle * dblAngle
                                    dblRaisedCos = (Math.Cos(dblRadians) + 1) * dblHalfHeight
                                    dblCurveValue = dblRaisedCos + dblTroughOffset
                                    ' Example blend: strength 0.25 with a smoothed value of 0.2
                                    ' and a curve value of 0.6 gives 0.15 + 0.15 = 0.3.
                                    dblSpanValues(intArrayIndex) = dblSpanValues(intArrayIndex) * dblStrengthRev + dblCurveValue * dblStrength
                                    dblAngle = dblAngle + dblAngleStep
                                Next

                                intArrayIndex = -1 'converting to sinusoidal #s only
                                ' Stops one point short, so the sample at intSpanTo is left to
                                ' the next span, which starts there.
                                For intPos = intSpanFrom To intSpanTo - 2 Step 2
                                    intArrayIndex = intArrayIndex + 1
                                    ' This maps -1..1 back to the Short range: -1 becomes -32768
                                    ' and 1 becomes 32767. For 0, Math.Round rounds 32767.5 to
                                    ' even, giving 32768 - 32768 = 0.
                                    dblSpanValues(intArrayIndex) = Math.Round(((dblSpanValues(intArrayIndex) / 2) + 0.5) * 65535) - 32768
                                    srcSamplesProcessed(intPos) = CType(dblSpanValues(intArrayIndex), Short)
                                Next
                            End If
                        ElseIf udtAryPeakL(intIndexCnt).e_yStyle = udtBumpStyle.d_TroughNeg And udtAryPeakL(intIndexCnt + 1).e_yStyle = udtBumpStyle.b_PeakPos Then
                            intSpanFrom = udtAryPeakL(intIndexCnt).c_xMaxMin
                            intSpanTo = udtAryPeakL(intIndexCnt + 1).c_xMaxMin
                            intSpanCount = (intSpanTo - intSpanFrom) \ 2 + 1
                            If intSpanCount > 1 Then
                                dblSpanHeight = udtAryPeakL(intIndexCnt).d_yAbsMax + udtAryPeakL(intIndexCnt + 1).d_yAbsMax
                                dblHalfHeight = dblSpanHeight / 2
                                dblTroughOffset = -(udtAryPeakL(intIndexCnt).d_yAbsMax)
                                ReDim dblSpanValues(intSpanCount - 1)
                                intArrayIndex = -1
                                For intPos = intSpanFrom To intSpanTo Step 2
                                    intArrayIndex = intArrayIndex + 1
                                    dblSpanValues(intArrayIndex) = TableFloat(srcSamplesSmoothed(intPos) + 32768)
                                Next
                                dblAngleStep = 1 / (intSpanCount * 2)
                                ' For trough→peak, starting at half a turn puts the curve first at
                                ' minus the trough's level and then rising toward the peak's level
                                ' near a full turn. dblTroughOffset comes from the first entry
                                ' here because that entry is the trough.
                                dblAngle = 0.5
                                For intArrayIndex = 0 To UBound(dblSpanValues)
                                    dblRadians = dblRevCycle * dblAngle
                                    dblRaisedCos = (Math.Cos(dblRadians) + 1) * dblHalfHeight
                                    dblCurveValue = dblRaisedCos + dblTroughOffset
                                    dblSpanValues(intArrayIndex) = dblSpanValues(intArrayIndex) * dblStrengthRev + dblCurveValue * dblStrength
                                    dblAngle = dblAngle + dblAngleStep
                                Next

                                intArrayIndex = -1 'converting to sinusoidal #s only
                                For intPos = intSpanFrom To intSpanTo - 2 Step 2
                                    intArrayIndex = intArrayIndex + 1
                                    dblSpanValues(intArrayIndex) = Math.Round(((dblSpanValues(intArrayIndex) / 2) + 0.5) * 65535) - 32768
                                    srcSamplesProcessed(intPos) = CType(dblSpanValues(intArrayIndex), Short)
                                Next
                            End If
                        End If
                    Next intIndexCnt
                End If

                'Right oscillator
                If uChannels = udtLxR.b_BothSides Or uChannels = udtLxR.c_RightOnly Then

                    ' The right block works like the left block on udtAryPeakR. Both blocks read
                    ' srcSamplesSmoothed, so neither channel's reshaping affects the other.
                    For intIndexCnt = 1 To UBound(udtAryPeakR) - 1

                        If udtAryPeakR(intIndexCnt).e_yStyle = udtBumpStyle.b_PeakPos And udtAryPeakR(intIndexCnt + 1).e_yStyle = udtBumpStyle.d_TroughNeg Then
                            intSpanFrom = udtAryPeakR(intIndexCnt).c_xMaxMin
                            intSpanTo = udtAryPeakR(intIndexCnt + 1).c_xMaxMin
                            intSpanCount = (intSpanTo - intSpanFrom) \ 2 + 1
                            If intSpanCount > 1 Then
                                dblSpanHeight = udtAryPeakR(intIndexCnt).d_yAbsMax + udtAryPeakR(intIndexCnt + 1).d_yAbsMax
                                dblHalfHeight = dblSpanHeight / 2
                                dblTroughOffset = -(udtAryPeakR(intIndexCnt + 1).d_yAbsMax)
                                ReDim dblSpanValues(intSpanCount - 1)
                                intArrayIndex = -1
                                For intPos = intSpanFrom To intSpanTo Step 2
                                    intArrayIndex = intArrayIndex + 1
                                    dblSpanValues(intArrayIndex) = TableFloat(srcSamplesSmoothed(intPos) + 32768)
                                Next
                                dblAngleStep = 1 / (intSpanCount * 2)
                                dblAngle = 0
                                For intArrayIndex = 0 To UBound(dblSpanValues)
                                    dblRadians = dblRevCycle * dblAngle
                                    dblRaisedCos = (Math.Cos(dblRadians) + 1) * dblHalfHeight
                                    dblCurveValue = dblRaisedCos + dblTroughOffset
                                    dblSpanValues(intArrayIndex) = dblSpanValues(intArrayIndex) * dblStrengthRev + dblCurveValue * dblStrength
                                    dblAngle = dblAngle + dblAngleStep
                                Next

                                intArrayIndex = -1 'converting to sinusoidal #s only
                                For intPos = intSpanFrom To intSpanTo - 2 Step 2
                                    intArrayIndex = intArrayIndex + 1
                                    dblSpanValues(intArrayIndex) = Math.Round(((dblSpanValues(intArrayIndex) / 2) + 0.5) * 65535) - 32768
                                    srcSamplesProcessed(intPos) = CType(dblSpanValues(intArrayIndex), Short)
                                Next
                            End If
                        ElseIf udtAryPeakR(intIndexCnt).e_yStyle = udtBumpStyle.d_TroughNeg And udtAryPeakR(intIndexCnt + 1).e_yStyle = udtBumpStyle.b_PeakPos Then
                            intSpanFrom = udtAryPeakR(intIndexCnt).c_xMaxMin
                            intSpanTo = udtAryPeakR(intIndexCnt + 1).c_xMaxMin
                            intSpanCount = (intSpanTo - intSpanFrom) \ 2 + 1
                            If intSpanCount > 1 Then
                                dblSpanHeight = udtAryPeakR(intIndexCnt).d_yAbsMax + udtAryPeakR(intIndexCnt + 1).d_yAbsMax
                                dblHalfHeight = dblSpanHeight / 2
                                dblTroughOffset = -(udtAryPeakR(intIndexCnt).d_yAbsMax)
                                ReDim dblSpanValues(intSpanCount - 1)
                                intArrayIndex = -1
                                For intPos = intSpanFrom To intSpanTo Step 2
                                    intArrayIndex = intArrayIndex + 1
                                    dblSpanValues(intArrayIndex) = TableFloat(srcSamplesSmoothed(intPos) + 32768)
                                Next
                                dblAngleStep = 1 / (intSpanCount * 2)
                                dblAngle = 0.5
                                For intArrayIndex = 0 To UBound(dblSpanValues)
                                    dblRadians = dblRevCycle * dblAngle
                                    dblRaisedCos = (Math.Cos(dblRadians) + 1) * dblHalfHeight
                                    dblCurveValue = dblRaisedCos + dblTroughOffset
                                    dblSpanValues(intArrayIndex) = dblSpanValues(intArrayIndex) * dblStrengthRev + dblCurveValue * dblStrength
                                    dblAngle = dblAngle + dblAngleStep
                                Next

                                intArrayIndex = -1 'converting to sinusoidal #s only
                                For intPos = intSpanFrom To intSpanTo - 2 Step 2
                                    intArrayIndex = intArrayIndex + 1
                                    dblSpanValues(intArrayIndex) = Math.Round(((dblSpanValues(intArrayIndex) / 2) + 0.5) * 65535) - 32768
                                    srcSamplesProcessed(intPos) = CType(dblSpanValues(intArrayIndex), Short)
                                Next
                            End If
                        End If
                    Next intIndexCnt
                End If

                ' The processed left channel is rescanned, and the factor is its original RMS
                ' divided by its new RMS; for example, 0.3 / 0.2 gives 1.5. The step is skipped
                ' when the new RMS is 0 or the factor is exactly 1, and only left slots are copied
                ' back from the fnVolumeChange result.
                udtAryPeakLpost = fnPeakScan(srcSamplesProcessed, intSampleRate, udtChannelSelect.a_Only_Channel_Left, MaxSensibleRmsDb, False)
                dblRmsPost0 = udtAryPeakLpost(0).f_yRms
                dblVolRmsFct0 = 1
                If dblRmsPost0 > 0 Then
                    dblVolRmsFct0 = dblRmsOrig0 / dblRmsPost0
                    If dblVolRmsFct0 <> 1 Then
                        srcSamplesRms = fnVolumeChange(srcSamplesProcessed, udtLxR.a_LeftOnly, dblVolRmsFct0, True, False, False, MaxSensibleRmsDb)
                        For intPos = 0 To UBound(srcSamplesProcessed) - 1 Step 2
                            srcSamplesProcessed(intPos) = srcSamplesRms(intPos)
                        Next
                    End If
                End If

                ' The right channel is rescanned after the left correction, and only right slots
                ' are taken from the returned array.
                udtAryPeakRpost = fnPeakScan(srcSamplesProcessed, intSampleRate, udtChannelSelect.b_Only_Channel_Right, MaxSensibleRmsDb, False)
                dblRmsPost1 = udtAryPeakRpost(0).f_yRms
                dblVolRmsFct1 = 1
                If dblRmsPost1 > 0 Then
                    dblVolRmsFct1 = dblRmsOrig1 / dblRmsPost1
                    If dblVolRmsFct1 <> 1 Then
                        srcSamplesRms = fnVolumeChange(srcSamplesProcessed, udtLxR.c_RightOnly, dblVolRmsFct1, True, False, False, MaxSensibleRmsDb)
                        For intPos = 1 To UBound(srcSamplesProcessed) Step 2
                            srcSamplesProcessed(intPos) = srcSamplesRms(intPos)
                        Next
                    End If
                End If
            End If
        End If

        Return srcSamplesProcessed
        'Process complete.

ErrHandler:
        ' The handler copies srcSamples, not the smoothed array, so a failure after smoothing also
        ' discards the smoothing. A one-element input returns a single zero.
        On Error Resume Next
        ReDim srcSamplesMuted(0)
        If UBound(srcSamples) > 0 Then
            ReDim srcSamplesMuted(UBound(srcSamples))
            System.Buffer.BlockCopy(srcSamples, 0, srcSamplesMuted, 0, Buffer.ByteLength(srcSamples))
        End If
        Return srcSamplesMuted
    End Function

End Module
