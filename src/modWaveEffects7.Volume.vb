' Adjusts the level of 16-bit interleaved stereo sample arrays (left at even indices, right at
' odd) and folds stereo that is nearly dual mono into two identical channels. Each public function
' scales or merges a fresh copy made with Buffer.BlockCopy, so the shown code never writes the
' caller's array. On any runtime error each one jumps to its handler, which returns another plain
' copy of the input. fnVolMonoSafe needs the table checked by fnIsReadyTableFloat, and
' fnVolumeChangeLegacy needs the one checked by fnIsReadyTableFactor; when the check fails, the
' input comes back unchanged.
Imports System.Buffer

Partial Module modWaveEffects7

    ''' <summary>
    ''' Gain ceiling per amplitude, read only by the protected increase in fnVolumeChangeLegacy. The
    ''' index is a segment's peak sample plus 32768, so it runs from 0 to 65535, and the requested
    ''' factor replaces the entry only when it is smaller.
    ''' </summary>
    Dim TableFactor() As Double

    ''' <summary>
    ''' Counts how left/right pairs relate, then returns a same-length array that is either an
    ''' unmodified copy, one channel duplicated into both, or the per-pair average written to both
    ''' slots. booIsMono becomes False only when the mean difference rejects folding; the copy paths
    ''' and the error handler leave it True.
    ''' </summary>
    Public Function fnVolMonoSafe(ByRef srcSamples() As Short, Optional ByRef booIsMono As Boolean = False) As Short()
        On Error GoTo L1

        'Objective: analize if a stereo wave is a dual mono
        'if it is, it returns half of the samples by making the stereo signal mono
        'if not, it returns the copy of the input data
        'trust booIsMono output as valid only when returning the mono version

        booIsMono = True
        ' A Nothing input returns Nothing, because the function result was never assigned.
        If srcSamples Is Nothing Then Exit Function
        ' Arrays with fewer than three samples go to the handler: two samples come back copied,
        ' and one sample comes back as a single zero.
        If UBound(srcSamples) < 2 Then GoTo L1
        If Not fnIsReadyTableFloat() Then GoTo L1

        ' The output always has the input's length; folding writes the same value into both slots
        ' of a pair instead of halving the array.
        Dim dstSamples(UBound(srcSamples)) As Short

        Dim lngSample As Integer
        Dim lngPairsCount As Integer
        Dim i As Integer
        Dim lngRightOnly As Integer
        Dim lngLeftOnly As Integer
        Dim lngSilence As Integer

        Dim dblPcntLo As Double
        Dim dblPcntIdent As Double
        Dim dblPcntRo As Double
        Dim dblPcntLoRo As Double
        Dim dblPcntSilence As Double
        Dim dblPcntUnconsidered As Double

        Dim lngOpposite As Integer

        Dim dblDifferenceSum As Double
        Dim lngCounter As Integer
        Dim sngMeanDiff As Double

        Dim sngL As Double
        Dim sngR As Double
        Dim sngM As Double
        Dim lngMatching As Integer


        'identify identic counterparts
        lngSample = 0
        lngPairsCount = 0
        lngMatching = 0
        lngCounter = 0
        dblDifferenceSum = 0
        sngL = 0
        sngR = 0
        lngRightOnly = 0
        lngLeftOnly = 0
        lngSilence = 0
        lngOpposite = 0
        i = 0
        ' Each pair lands in exactly one class. Every class except "both nonzero and different"
        ' also increments lngMatching, so only truly differing pairs feed the difference mean.
        For lngSample = 0 To UBound(srcSamples) - 1 Step 2

            sngL = srcSamples(lngSample)
            sngR = srcSamples(lngSample + 1)

            If sngL <> 0 And sngR <> 0 Then 'no null channels
                ' Exact opposites count as matching so they do not raise the difference mean. They
                ' are also counted in lngOpposite to choose phase-aware averaging later.
                If sngL + sngR = 0 Then 'identically opposite phases and area normalized
                    lngOpposite += 1 'reject
                    lngMatching += 1
                ElseIf sngL - sngR = 0 Then 'identic
                    lngMatching += 1
                Else 'unconsidered
                    ' i counts the differing pairs for dblPcntUnconsidered, while lngCounter and
                    ' dblDifferenceSum build the mean absolute L−R over those same pairs.
                    i += 1
                    dblDifferenceSum += Math.Abs(sngL - sngR)
                    lngCounter += 1
                End If
            ElseIf sngL = 0 And sngR <> 0 Then 'right only
                lngRightOnly += 1
                lngMatching += 1
            ElseIf sngL <> 0 And sngR = 0 Then 'left only
                lngLeftOnly += 1
                lngMatching += 1
            Else 'complete silence
                lngSilence += 1
                lngMatching += 1
            End If

            lngPairsCount += 1

        Next lngSample

        ' The loop runs at least once once UBound is 2 or more, so this copy path acts as a guard
        ' against division by zero below.
        If lngPairsCount <= 0 Then
            BlockCopy(srcSamples, 0, dstSamples, 0, ByteLength(srcSamples))
            fnVolMonoSafe = dstSamples
            Exit Function
        End If

        ' The counts are divided by the total number of pairs. Left-only and right-only are
        ' disjoint classes, so their two fractions together never exceed 1.
        dblPcntSilence = lngSilence / lngPairsCount
        dblPcntRo = lngRightOnly / lngPairsCount
        dblPcntLo = lngLeftOnly / lngPairsCount
        dblPcntIdent = lngMatching / lngPairsCount
        dblPcntLoRo = lngOpposite / lngPairsCount
        dblPcntUnconsidered = i / lngPairsCount

        'limit the impact of non meaningful samples
        sngMeanDiff = 0
        ' lngCounter is zero only when every pair with both channels nonzero was equal or exactly
        ' opposite. sngMeanDiff then stays exactly 0, which selects plain averaging below unless
        ' most pairs are opposite.
        If lngCounter > 0 Then
            'calculate semi average difference without allowing octaves
            sngMeanDiff = (dblDifferenceSum / lngCounter) / 2
            ' The difference is an absolute value, so this branch always runs. Example: a mean
            ' |L−R| of 10 halves to 5, and 5/32767 ≈ 0.000153, whose square root ≈ 0.0124 is below
            ' 0.05. A mean of 65535 halves to 32767.5, which exceeds 1 and is clamped to 1.
            If sngMeanDiff >= 0 Then
                sngMeanDiff /= 32767
            Else
                sngMeanDiff /= -32768
            End If
            If sngMeanDiff < 0 Then
                sngMeanDiff = 0
            ElseIf sngMeanDiff > 1 Then
                sngMeanDiff = 1
            Else
                'if there is slighted differences allow for them with a contribuition only of 40% (sqr)
                sngMeanDiff = Math.Sqrt(Math.Abs(sngMeanDiff))
            End If
        End If
        ' Reversing the square root, 0.05² = 0.0025 of 32767 is about 82 after halving. So a mean
        ' |L−R| above roughly 164 among the differing pairs keeps the stereo copy, however few
        ' such pairs there are.
        If sngMeanDiff >= 0.05 Then 'not considered dual mono at all
            booIsMono = False
            ' BlockCopy counts bytes, so ByteLength (twice the element count for Short) is passed
            ' rather than the number of samples.
            BlockCopy(srcSamples, 0, dstSamples, 0, ByteLength(srcSamples))
            fnVolMonoSafe = dstSamples
            Exit Function
        End If

        'verify if only one of the channels carries audio
        If dblPcntLo >= 0.975 Or dblPcntRo >= 0.975 Then
            If dblPcntLo >= 0.975 And dblPcntRo >= 0.975 Then 'original audio pertains to both sides
                BlockCopy(srcSamples, 0, dstSamples, 0, ByteLength(srcSamples))
                fnVolMonoSafe = dstSamples
                Exit Function
            Else
                i = 0
                ' Example: with 1000 pairs of which 980 are left-only, the fraction is 0.98. Every
                ' left sample is then copied into its right slot, and the few nonzero right
                ' samples in other pairs are discarded.
                If dblPcntLo >= 0.975 And dblPcntLo > dblPcntRo Then 'original audio pertains only to the left side
                    For i = 0 To UBound(srcSamples) - 1 Step 2
                        dstSamples(i) = srcSamples(i)
                        dstSamples(i + 1) = dstSamples(i)
                    Next i
                    fnVolMonoSafe = dstSamples
                    Exit Function
                ElseIf dblPcntRo >= 0.975 And dblPcntRo > dblPcntLo Then 'original audio pertains only to the right side
                    ' Mirror of the left-only case. The right sample is written first and then
                    ' copied into the left slot.
                    For i = 0 To UBound(dstSamples) - 1 Step 2
                        dstSamples(i + 1) = srcSamples(i + 1)
                        dstSamples(i) = dstSamples(i + 1)
                    Next i
                    fnVolMonoSafe = dstSamples
                    Exit Function
                End If
            End If
        End If

        'calculate average between identic samples
        i = 0
        sngL = 0
        sngR = 0
        sngM = 0
        ' Plain averaging applies only when no pair differs (mean exactly 0) and at most half of
        ' the pairs are exact opposites. Everything else falls to the Else branch, which chooses
        ' between phase-aware averaging and the same plain average.
        If sngMeanDiff = 0 And dblPcntLoRo <= 0.5 Then
            For i = 0 To UBound(srcSamples) - 1 Step 2
                ' Both samples go through TableFloat at sample + 32768 (0 to 65535) and are
                ' averaged there. The mean is scaled back by 32767 when non-negative and by 32768
                ' when negative, then clamped to smpUpperBound16/smpLowerBound16 before CShort.
                sngL = TableFloat(srcSamples(i) + 32768)
                sngR = TableFloat(srcSamples(i + 1) + 32768)
                sngM = (sngL + sngR) / 2
                'from table float to table short
                If sngM >= 0 Then
                    ' Example: averaging 0.5 and 0.25 gives 0.375, and 0.375 × 32767 rounds to
                    ' 12288. Math.Round with 0 digits uses banker's rounding, so exact .5 results
                    ' round to the even neighbour.
                    sngM = Math.Round(sngM * 32767, 0)
                    If sngM > smpUpperBound16 Then
                        sngM = smpUpperBound16
                    End If
                Else
                    sngM = Math.Round(sngM * 32768, 0)
                    If sngM < smpLowerBound16 Then
                        sngM = smpLowerBound16
                    End If
                End If
                dstSamples(i) = CShort(sngM)
                dstSamples(i + 1) = dstSamples(i)
            Next i
            fnVolMonoSafe = dstSamples
            Exit Function
        Else

            ' This branch is taken when exact opposites make up more than half of the pairs; a
            ' plain average would pull such pairs toward zero.
            If dblPcntLoRo > 0.5 Then
                'avoid phase cancellation

                'calculate average between identic samples paying attention to phase canceling
                For i = 0 To UBound(srcSamples) - 1 Step 2
                    sngL = TableFloat(srcSamples(i) + 32768)
                    sngR = TableFloat(srcSamples(i + 1) + 32768)
                    ' Where the signs differ, the left value is negated to match the right value's
                    ' sign before averaging. For example, 0.4 and −0.4 become −0.4 and −0.4 and
                    ' average to −0.4 instead of 0.
                    If Math.Sign(sngL) <> Math.Sign(sngR) Then
                        sngL = -sngL
                    End If
                    sngM = (sngL + sngR) / 2
                    'from table float to table short
                    If sngM >= 0 Then
                        sngM = Math.Round(sngM * 32767, 0)
                        If sngM > smpUpperBound16 Then
                            sngM = smpUpperBound16
                        End If
                    Else
                        sngM = Math.Round(sngM * 32768, 0)
                        If sngM < smpLowerBound16 Then
                            sngM = smpLowerBound16
                        End If
                    End If
                    dstSamples(i) = CShort(sngM)
                    dstSamples(i + 1) = dstSamples(i)
                Next i

            Else

                'calculate average between identic samples
                For i = 0 To UBound(srcSamples) - 1 Step 2
                    ' Reached when small nonzero differences exist (mean under the 0.05 threshold)
                    ' and opposites are at most half of the pairs. The arithmetic is the same as
                    ' in the first averaging loop.
                    sngL = TableFloat(srcSamples(i) + 32768)
                    sngR = TableFloat(srcSamples(i + 1) + 32768)
                    sngM = (sngL + sngR) / 2
                    'from table float to table short
                    If sngM >= 0 Then
                        sngM = Math.Round(sngM * 32767, 0)
                        If sngM > smpUpperBound16 Then
                            sngM = smpUpperBound16
                        End If
                    Else
                        sngM = Math.Round(sngM * 32768, 0)
                        If sngM < smpLowerBound16 Then
                            sngM = smpLowerBound16
                        End If
                    End If
                    dstSamples(i) = CShort(sngM)
                    dstSamples(i + 1) = dstSamples(i)
                Next i

            End If
            fnVolMonoSafe = dstSamples
            Exit Function

        End If

        fnVolMonoSafe = dstSamples

        Exit Function

' The handler turns off further error trapping and returns a same-length copy of the input. A
' one-sample input comes back as a single zero sample instead.
L1:
        On Error Resume Next
        ReDim fnVolMonoSafe(0)
        If UBound(srcSamples) > 0 Then
            ReDim fnVolMonoSafe(UBound(srcSamples))
            BlockCopy(srcSamples, 0, fnVolMonoSafe, 0, ByteLength(srcSamples))
        End If

    End Function

    ''' <summary>
    ''' Returns a level-adjusted copy. With booIsFactor, dblValue is a gain multiplier. Otherwise,
    ''' booIsLimiter passes it to fnVolLimit, or booIsRmsTarget treats it as a target RMS. Each
    ''' helper receives the copy, and that copy is what gets returned.
    ''' </summary>
    Public Function fnVolumeChange(ByRef srcSamples() As Short, Optional uChannels As udtLxR = udtLxR.b_BothSides, Optional dblValue As Double = 1, Optional booIsFactor As Boolean = True, Optional booIsLimiter As Boolean = False, Optional booIsRmsTarget As Boolean = False, Optional dblLoudestRmsDb As Double = -8.5) As Short()
        On Error GoTo L0

        'to improve streaming while clicking to decrease volume
        'if increasing volume we need all speed and no security checks
        'used by live (while using) playback processing system

        Dim dstSamples(UBound(srcSamples)) As Short
        ' Every branch below works on this copy. When no branch applies, for example a factor of
        ' exactly 1 or all flags False, it is returned untouched.
        BlockCopy(srcSamples, 0, dstSamples, 0, ByteLength(srcSamples))

        Dim dblRmsRatio As Double
        Dim dblOriginalRms As Double

        ' booIsFactor defaults to True and is tested first. Callers must pass False for it before
        ' the limiter or RMS-target paths can run.
        If booIsFactor Then 'Factor indifferent of the level of the signal
            If dblValue > 1 Then
                'it only increases if it is not clipping (with special dB limit) or if it is increasing zeros
                fnVolIncrease(dstSamples, uChannels, dblValue, dblLoudestRmsDb)
            ElseIf dblValue < 1 Then  'audio is not going to saturate
                'it only decreases if it is not too low to be unsignificant or if it is not already zero
                'min limit and no zeros security check
                fnVolDecrease(dstSamples, uChannels, dblValue, dblLoudestRmsDb)
            End If
        ElseIf booIsLimiter Then
            ' The limiter receives the same dblValue and dblLoudestRmsDb. The result is whatever
            ' fnVolLimit leaves in the copy.
            fnVolLimit(dstSamples, uChannels, dblValue, dblLoudestRmsDb)

        ElseIf booIsRmsTarget Then 'returns the equivalent factor to keep the target RMS

            ' A target RMS of zero or below mutes the selected channels instead of computing a
            ' ratio.
            If dblValue <= 0 Then
                fnVolMute(dstSamples, uChannels)
                fnVolumeChange = dstSamples
                Exit Function
            End If

            dblOriginalRms = fnVolRmsGet(dstSamples, uChannels)

            ' A silent selection (RMS 0) gives no ratio, so the copy is returned unchanged rather
            ' than dividing by zero.
            If dblOriginalRms > 0 Then
                dblRmsRatio = dblValue / dblOriginalRms
                If dblRmsRatio > 1 Then
                    ' The target is first capped at the linear level that fnMathDbToPcent gives
                    ' for dblLoudestRmsDb, and the ratio is recomputed. A capped target may no
                    ' longer exceed the current RMS, in which case nothing is done.
                    If dblValue > fnMathDbToPcent(dblLoudestRmsDb) Then dblValue = fnMathDbToPcent(dblLoudestRmsDb) 'do not allow for clipping
                    dblRmsRatio = dblValue / dblOriginalRms
                    If dblRmsRatio > 1 Then
                        ' The increase overshoots by the 1.0618034 multiplier, the real RMS is
                        ' measured again, and only an excess is trimmed back by fnVolDecrease.
                        ' Example: target 0.2 with RMS 0.1 requests ×2.1236; if 0.21 is measured
                        ' afterwards, a ×0.952 decrease follows. A shortfall after the increase is
                        ' left as is.
                        fnVolIncrease(dstSamples, uChannels, dblRmsRatio * 1.0618034, dblLoudestRmsDb)
                        dblOriginalRms = fnVolRmsGet(dstSamples, uChannels) 'verify real RMS
                        dblRmsRatio = dblValue / dblOriginalRms
                        If dblRmsRatio < 1 Then
                            fnVolDecrease(dstSamples, uChannels, dblRmsRatio, dblLoudestRmsDb)
                        End If
                    End If
                ElseIf dblRmsRatio < 1 Then
                    'ensure minimum security limits and zero crossing
                    fnVolDecrease(dstSamples, uChannels, dblRmsRatio, dblLoudestRmsDb)
                End If
            End If

        End If

        fnVolumeChange = dstSamples

        Exit Function

' The same fallback as the other handlers: a plain copy of the input, or one zero sample for a
' single-sample input.
L0:
        On Error Resume Next
        ReDim fnVolumeChange(0)
        If UBound(srcSamples) > 0 Then
            ReDim fnVolumeChange(UBound(srcSamples))
            BlockCopy(srcSamples, 0, fnVolumeChange, 0, ByteLength(srcSamples))
        End If

    End Function

    ''' <summary>
    ''' Scales the selected channels by dblFactor. Attenuation multiplies each sample. Without
    ''' protection, amplification multiplies and clamps. With protection, amplification scales whole
    ''' runs of same-sign samples, using for each run the smaller of the requested factor and that
    ''' run's TableFactor ceiling.
    ''' </summary>
    Public Function fnVolumeChangeLegacy(ByRef srcSamples() As Short, Optional dblFactor As Double = 1, Optional booUseProtection As Boolean = False, Optional uChannels As udtLxR = udtLxR.b_BothSides) As Short()
        On Error GoTo L2

        'warranty output range from -1 to 1 (shout style) and enforcing zero crossing algorithms
        'this way isolated samples won't be amplified disproportionately
        'since these go to a volume peak mode, it is required to operate between zero crossing transitions, in both directions
        'every positive going transition must extend to the next negative one, in both directions
        'to enforce them, replace the values

        If Not fnIsReadyTableFactor() Then GoTo L2
        Dim intProduct As Integer
        Dim lngArray As Integer

        lngArray = UBound(srcSamples) + 1

        Dim dstSamples(UBound(srcSamples)) As Short

        BlockCopy(srcSamples, 0, dstSamples, 0, ByteLength(srcSamples))

        ' A factor of exactly 1 returns the copy without any scaling.
        If dblFactor = 1 Then
            fnVolumeChangeLegacy = dstSamples
            Exit Function
        End If

        Dim shtPos As Short
        Dim shtNeg As Short
        Dim i As Integer
        Dim j As Integer
        Dim m As Integer
        Dim dblSegmentFactor As Double
        Dim randomFactor As Double
        Dim randomAttenuation As Double
        Dim k As Integer
        Dim x As Integer
        If dblFactor < 1 Then 'atenuate

            Dim shtTable() As Short
            shtTable = New Short(0) {}
            Dim booComputeAtenuateTable As Boolean = False
            ' For arrays above 200000 elements, all 65536 possible products are computed once, so
            ' each sample costs one lookup instead of a multiplication. Smaller arrays multiply
            ' directly, which gives the same values.
            If UBound(srcSamples) > 200000 Then 'amortice large data sets 3 seconds or more, compute table once and use it thereafter
                'low volume computation table
                ReDim shtTable(65535)
                For i = 0 To 65535
                    ' Entry i holds the scaled value of sample i − 32768. CShort rounds halves to
                    ' even, so with factor 0.5, sample 3 becomes 2 and sample 5 also becomes 2.
                    shtTable(i) = CShort(dblFactor * (i - 32768))
                Next i
                booComputeAtenuateTable = True
            End If

            Select Case uChannels
                Case udtLxR.a_LeftOnly  'left only (x2 channels)
                    If booComputeAtenuateTable Then
                        For i = 0 To UBound(dstSamples) - 1 Step 2
                            ' Adding 32768 turns the signed sample into a 0 to 65535 table index,
                            ' for example −32768 → 0 and 0 → 32768.
                            dstSamples(i) = shtTable(dstSamples(i) + 32768)
                        Next i
                    Else
                        For i = 0 To UBound(dstSamples) - 1 Step 2
                            dstSamples(i) = CShort(dblFactor * dstSamples(i))
                        Next i
                    End If
                Case udtLxR.b_BothSides  'both
                    If booComputeAtenuateTable Then
                        For i = 0 To UBound(dstSamples)
                            dstSamples(i) = shtTable(dstSamples(i) + 32768)
                        Next i
                    Else
                        For i = 0 To UBound(dstSamples)
                            dstSamples(i) = CShort(dblFactor * dstSamples(i))
                        Next i
                    End If
                Case udtLxR.c_RightOnly  'right only (x2 channels)
                    If booComputeAtenuateTable Then
                        For i = 1 To UBound(dstSamples) Step 2
                            dstSamples(i) = shtTable(dstSamples(i) + 32768)
                        Next i
                    Else
                        For i = 1 To UBound(dstSamples) Step 2
                            dstSamples(i) = CShort(dblFactor * dstSamples(i))
                        Next i
                    End If
                ' Any other channel selector goes to the handler, so the caller gets an unscaled
                ' copy.
                Case Else
                    GoTo L2
            End Select

            fnVolumeChangeLegacy = dstSamples

        ElseIf dblFactor > 1 Then 'increase

            ' Protection scales segment by segment. A segment runs from one sign change to the
            ' next within one channel, where negative means below 0 and positive means 0 or above.
            If booUseProtection Then
                'be sure inversion functions return -1 to 1 and that the random floor is never clipping
                randomFactor = 0.9921568627450981 '  linear scale and extra headroom check, never changes
                If randomFactor < 0.9882352941176471 Then randomFactor = 0.9882352941176471
                If randomFactor > 0.996078431372549 Then randomFactor = 0.996078431372549
                ' The random multiplier below is randomFactor + randomAttenuation × Rnd(), which
                ' lies between about 0.99216 and just under 1. It trims at most about 0.8% from a
                ' table-limited segment.
                randomAttenuation = 1 - randomFactor

                'increase or decrease only means of significant zero transitions if:

                'defines an unbreakable segment of the wave
                '-from negative going zero crossing to next positive going zero crossing
                'or
                '-from positive going zero crossing to next negative going zero crossing
                'these two conditions define a blocking segment, and every segment renders the maximum change required for
                'all of the samples composing it, this way isolated samples won't create extra artifacts in the middle of nowhere

                Select Case uChannels
                    Case udtLxR.a_LeftOnly  'left only (x2 channels)
                        ' Finds the first sign change on the left channel; x is the index just
                        ' after it. Samples before x are never scaled.
                        x = -1
                        For i = 0 To UBound(dstSamples) - 3 Step 2
                            If dstSamples(i) < 0 Then
                                If dstSamples(i + 2) > -1 Then
                                    x = i + 2
                                    Exit For
                                End If
                            ElseIf dstSamples(i) > -1 Then
                                If dstSamples(i + 2) < 0 Then
                                    x = i + 2
                                    Exit For
                                End If
                            End If
                        Next i
                        ' If the channel never changes sign, there is no complete segment, and the
                        ' handler returns the unscaled input.
                        If x < 0 Then GoTo L2
                        j = x
                        ' The loop stops at UBound − 3 so that i + 2 is still a left (even) index.
                        ' A segment closes at k = i when the next sample changes sign, so samples
                        ' after the last sign change stay unscaled.
                        For i = x To UBound(dstSamples) - 3 Step 2
                            If dstSamples(i) < 0 Then 'negative
                                If dstSamples(i + 2) > -1 Then
                                    k = i
                                    ' The negative peak starts at 0 and the positive peak at −1.
                                    ' Any sample in the segment replaces the start value, and an
                                    ' all-zero positive segment ends with peak 0 (index 32768).
                                    shtNeg = 0
                                    For m = j To k Step 2
                                        If dstSamples(m) < shtNeg Then
                                            shtNeg = dstSamples(m)
                                        End If
                                    Next m
                                    ' Example: for a segment whose lowest sample is −20000, the
                                    ' ceiling is TableFactor(12768). A requested factor of 1.2 is
                                    ' used exactly if it is below that entry; otherwise the entry,
                                    ' reduced by the random multiplier, is used.
                                    dblSegmentFactor = TableFactor(shtNeg + 32768)
                                    If dblFactor < dblSegmentFactor Then
                                        dblSegmentFactor = dblFactor
                                    Else
                                        dblSegmentFactor *= (randomFactor + (randomAttenuation * Rnd()))
                                    End If
                                    For m = j To k Step 2
                                        dstSamples(m) = CShort(dblSegmentFactor * dstSamples(m))
                                    Next m
                                    ' The next segment starts at the first sample of the opposite
                                    ' sign. Segments tile the channel from x to the last sign
                                    ' change without overlap.
                                    j = k + 2
                                End If
                            ElseIf dstSamples(i) > -1 Then 'positive
                                If dstSamples(i + 2) < 0 Then
                                    k = i
                                    shtPos = -1
                                    For m = j To k Step 2
                                        If dstSamples(m) > shtPos Then
                                            shtPos = dstSamples(m)
                                        End If
                                    Next m
                                    dblSegmentFactor = TableFactor(shtPos + 32768)
                                    If dblFactor < dblSegmentFactor Then
                                        dblSegmentFactor = dblFactor
                                    Else
                                        dblSegmentFactor *= (randomFactor + (randomAttenuation * Rnd()))
                                    End If
                                    For m = j To k Step 2
                                        dstSamples(m) = CShort(dblSegmentFactor * dstSamples(m))
                                    Next m
                                    j = k + 2
                                End If
                            End If
                        Next i

                    ' The left channel (even indices) is processed completely first, then the
                    ' right channel (odd indices), each with its own first sign change and segment
                    ' start.
                    Case udtLxR.b_BothSides  'both
                        'left
                        x = -1
                        For i = 0 To UBound(dstSamples) - 3 Step 2
                            If dstSamples(i) < 0 Then
                                If dstSamples(i + 2) > -1 Then
                                    x = i + 2
                                    Exit For
                                End If
                            ElseIf dstSamples(i) > -1 Then
                                If dstSamples(i + 2) < 0 Then
                                    x = i + 2
                                    Exit For
                                End If
                            End If
                        Next i
                        If x < 0 Then GoTo L2
                        j = x
                        For i = x To UBound(dstSamples) - 3 Step 2
                            If dstSamples(i) < 0 Then 'negative
                                If dstSamples(i + 2) > -1 Then
                                    k = i
                                    shtNeg = 0
                                    For m = j To k Step 2
                                        If dstSamples(m) < shtNeg Then
                                            shtNeg = dstSamples(m)
                                        End If
                                    Next m
                                    dblSegmentFactor = TableFactor(shtNeg + 32768)
                                    If dblFactor < dblSegmentFactor Then
                                        dblSegmentFactor = dblFactor
                                    Else
                                        dblSegmentFactor *= (randomFactor + (randomAttenuation * Rnd()))
                                    End If
                                    For m = j To k Step 2
                                        dstSamples(m) = CShort(dblSegmentFactor * dstSamples(m))
                                    Next m
                                    j = k + 2
                                End If
                            ElseIf dstSamples(i) > -1 Then 'positive
                                If dstSamples(i + 2) < 0 Then
                                    k = i
                                    shtPos = -1
                                    For m = j To k Step 2
                                        If dstSamples(m) > shtPos Then
                                            shtPos = dstSamples(m)
                                        End If
                                    Next m
                                    dblSegmentFactor = TableFactor(shtPos + 32768)
                                    If dblFactor < dblSegmentFactor Then
                                        dblSegmentFactor = dblFactor
                                    Else
                                        dblSegmentFactor *= (randomFactor + (randomAttenuation * Rnd()))
                                    End If
                                    For m = j To k Step 2
                                        dstSamples(m) = CShort(dblSegmentFactor * dstSamples(m))
                                    Next m
                                    j = k + 2
                                End If
                            End If
                        Next i

                        'right
                        x = -1
                        ' Right indices are odd, so the bound is UBound − 2 to keep i + 2 within
                        ' the array.
                        For i = 1 To UBound(dstSamples) - 2 Step 2
                            If dstSamples(i) < 0 Then
                                If dstSamples(i + 2) > -1 Then
                                    x = i + 2
                                    Exit For
                                End If
                            ElseIf dstSamples(i) > -1 Then
                                If dstSamples(i + 2) < 0 Then
                                    x = i + 2
                                    Exit For
                                End If
                            End If
                        Next i
                        ' A right channel with no sign change sends everything to the handler. The
                        ' returned copy of the input then discards the left channel already scaled
                        ' in dstSamples.
                        If x < 0 Then GoTo L2
                        j = x
                        For i = x To UBound(dstSamples) - 2 Step 2
                            If dstSamples(i) < 0 Then 'negative
                                If dstSamples(i + 2) > -1 Then
                                    k = i
                                    shtNeg = 0
                                    For m = j To k Step 2
                                        If dstSamples(m) < shtNeg Then
                                            shtNeg = dstSamples(m)
                                        End If
                                    Next m
                                    dblSegmentFactor = TableFactor(shtNeg + 32768)
                                    If dblFactor < dblSegmentFactor Then
                                        dblSegmentFactor = dblFactor
                                    Else
                                        dblSegmentFactor *= (randomFactor + (randomAttenuation * Rnd()))
                                    End If
                                    For m = j To k Step 2
                                        dstSamples(m) = CShort(dblSegmentFactor * dstSamples(m))
                                    Next m
                                    j = k + 2
                                End If
                            ElseIf dstSamples(i) > -1 Then 'positive
                                If dstSamples(i + 2) < 0 Then
                                    k = i
                                    shtPos = -1
                                    For m = j To k Step 2
                                        If dstSamples(m) > shtPos Then
                                            shtPos = dstSamples(m)
                                        End If
                                    Next m
                                    dblSegmentFactor = TableFactor(shtPos + 32768)
                                    If dblFactor < dblSegmentFactor Then
                                        dblSegmentFactor = dblFactor
                                    Else
                                        dblSegmentFactor *= (randomFactor + (randomAttenuation * Rnd()))
                                    End If
                                    For m = j To k Step 2
                                        dstSamples(m) = CShort(dblSegmentFactor * dstSamples(m))
                                    Next m
                                    j = k + 2
                                End If
                            End If
                        Next i

                    ' The same segment scaling as the right half of the both-sides case, applied
                    ' to odd indices only.
                    Case udtLxR.c_RightOnly  'right only (x2 channels)
                        x = -1
                        For i = 1 To UBound(dstSamples) - 2 Step 2
                            If dstSamples(i) < 0 Then
                                If dstSamples(i + 2) > -1 Then
                                    x = i + 2
                                    Exit For
                                End If
                            ElseIf dstSamples(i) > -1 Then
                                If dstSamples(i + 2) < 0 Then
                                    x = i + 2
                                    Exit For
                                End If
                            End If
                        Next i
                        If x < 0 Then GoTo L2
                        j = x
                        For i = x To UBound(dstSamples) - 2 Step 2
                            If dstSamples(i) < 0 Then 'negative
                                If dstSamples(i + 2) > -1 Then
                                    k = i
                                    shtNeg = 0
                                    For m = j To k Step 2
                                        If dstSamples(m) < shtNeg Then
                                            shtNeg = dstSamples(m)
                                        End If
                                    Next m
                                    dblSegmentFactor = TableFactor(shtNeg + 32768)
                                    If dblFactor < dblSegmentFactor Then
                                        dblSegmentFactor = dblFactor
                                    Else
                                        dblSegmentFactor *= (randomFactor + (randomAttenuation * Rnd()))
                                    End If
                                    For m = j To k Step 2
                                        dstSamples(m) = CShort(dblSegmentFactor * dstSamples(m))
                                    Next m
                                    j = k + 2
                                End If
                            ElseIf dstSamples(i) > -1 Then 'positive
                                If dstSamples(i + 2) < 0 Then
                                    k = i
                                    shtPos = -1
                                    For m = j To k Step 2
                                        If dstSamples(m) > shtPos Then
                                            shtPos = dstSamples(m)
                                        End If
                                    Next m
                                    dblSegmentFactor = TableFactor(shtPos + 32768)
                                    If dblFactor < dblSegmentFactor Then
                                        dblSegmentFactor = dblFactor
                                    Else
                                        dblSegmentFactor *= (randomFactor + (randomAttenuation * Rnd()))
                                    End If
                                    For m = j To k Step 2
                                        dstSamples(m) = CShort(dblSegmentFactor * dstSamples(m))
                                    Next m
                                    j = k + 2
                                End If
                            End If
                        Next i
                    ' Any other selector returns an unscaled copy through the handler.
                    Case Else
                        GoTo L2
                End Select

            Else

                'do not allow clipping, dstSamples small values could overrun the short type range
                If dblFactor > 255 Then
                    ' Factors above 255 are reduced to 255. Larger requests give the same result
                    ' as 255.
                    dblFactor = 255
                End If
                ' Products are clamped to these limits rather than to the full Short range.
                ' Example: factor 2 turns 20000 into 40000, which is stored as 32439, while −100
                ' simply becomes −200.
                shtPos = 32439
                shtNeg = -32440
                ' This Select has no Case Else, so an unknown selector returns the copy unscaled.
                Select Case uChannels
                    Case udtLxR.a_LeftOnly  'left only (x2 channels)
                        For i = 0 To UBound(dstSamples) - 1 Step 2
                            intProduct = dstSamples(i)
                            ' The product is computed in Integer, then compared before narrowing,
                            ' so CShort only ever receives values inside the clamp limits.
                            intProduct = CInt(intProduct * dblFactor)
                            If intProduct > shtPos Then
                                dstSamples(i) = shtPos
                            ElseIf intProduct < shtNeg Then
                                dstSamples(i) = shtNeg
                            Else
                                dstSamples(i) = CShort(intProduct)
                            End If
                        Next i
                    Case udtLxR.b_BothSides  'both
                        For i = 0 To UBound(dstSamples)
                            intProduct = dstSamples(i)
                            intProduct = CInt(intProduct * dblFactor)
                            If intProduct > shtPos Then
                                dstSamples(i) = shtPos
                            ElseIf intProduct < shtNeg Then
                                dstSamples(i) = shtNeg
                            Else
                                dstSamples(i) = CShort(intProduct)
                            End If
                        Next i
                    Case udtLxR.c_RightOnly  'right only (x2 channels)
                        For i = 1 To UBound(dstSamples) Step 2
                            intProduct = dstSamples(i)
                            intProduct = CInt(intProduct * dblFactor)
                            If intProduct > shtPos Then
                                dstSamples(i) = shtPos
                            ElseIf intProduct < shtNeg Then
                                dstSamples(i) = shtNeg
                            Else
                                dstSamples(i) = CShort(intProduct)
                            End If
                        Next i
                End Select

            End If

            fnVolumeChangeLegacy = dstSamples

        End If

        Exit Function

' Reached on any runtime error, an unknown selector in the attenuation or protected paths, a
' channel with no sign change, or an unready TableFactor. It returns a plain copy of the input, or
' one zero sample for a single-sample input.
L2:
        On Error Resume Next
        ReDim fnVolumeChangeLegacy(0)
        If UBound(srcSamples) > 0 Then
            ReDim fnVolumeChangeLegacy(UBound(srcSamples))
            BlockCopy(srcSamples, 0, fnVolumeChangeLegacy, 0, ByteLength(srcSamples))
        End If

    End Function

End Module
