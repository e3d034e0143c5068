' Splits one channel of an interleaved 16-bit sample buffer into runs of positive, negative and
' zero samples, then measures each run's loudness. fnDescribeSamples labels each sample of the
' chosen channel from its own sign and the signs of its same-channel neighbours. fnPeakScan turns
' changes of label into segments, can merge a positive run with the negative run after it into one
' cycle, and records each segment's peak position, peak amplitude and RMS. fnPeakRmsAverage then
' smooths those RMS values across neighbouring segments before fnFractals runs. Slot 0 of the
' result is written last, as a summary of the whole channel with gain limits, and both public
' functions return a one-slot fallback instead of raising errors.
Partial Module modWaveEffects7


    ''' <summary>
    ''' Upper loudness limit in dB. fnPeakScan substitutes it for a non-negative dLoudestRmsDb, and
    ''' converts it with fnMathDbToPcent to cap the whole-channel gain against the overall RMS.
    ''' </summary>
    Public MaxSensibleRmsDb As Double
    ''' <summary>
    ''' Lookup table indexed by 32768 plus a sample value, so samples -32768 to 32767 use indices 0
    ''' to 65535. fnPeakScan treats each entry as that sample's power and checks
    ''' fnIsReadyTableSquare before reading it.
    ''' </summary>
    Private TableSquare() As Double

    ''' <summary>
    ''' Only the chosen channel's indices are written: right uses odd indices, and any other
    ''' selection uses even ones. A nonzero sample takes its own sign. A zero sample takes the sign
    ''' its two neighbours share, is a crossing when they have opposite signs, and is flatlining
    ''' otherwise. With booOnly3types set, crossings fold into the sign of the earlier neighbour, so
    ''' only Positive, ZeroFlatlining and Negative appear.
    ''' </summary>
    Public Function fnDescribeSamples(ByRef srcSamples() As Short, ByVal uChannelToScan As udtChannelSelect, Optional ByVal booOnly3types As Boolean = True) As udtSampleDescription()
        On Error GoTo ErrHand
        ' At least six samples (three per channel) are needed so that both channel ends and one
        ' interior sample exist; shorter input falls through to the fallback below.
        If UBound(srcSamples) >= 5 Then
            ' destDescribe has the same upper bound as srcSamples, so its indices line up one to
            ' one with the samples.
            Dim destDescribe((UBound(srcSamples))) As udtSampleDescription
            Dim xOffset As Integer = 0
            ' Right-channel samples sit at odd indices, so every index below is shifted by one for
            ' that channel.
            If uChannelToScan = udtChannelSelect.b_Only_Channel_Right Then xOffset = 1
            Dim sPrev As Short = 0
            Dim sCurr As Short = 0
            Dim sNext As Short = 0
            ' Visits interior samples only, so x-2 and x+2 stay in range. For 8 samples (UBound
            ' 7), left visits 2 and 4 and right visits 3 and 5; the end samples 0/6 or 1/7 are
            ' handled after the loop.
            For x As Integer = 2 + xOffset To (UBound(srcSamples) - 3 + xOffset) Step 2
                sPrev = srcSamples(x - 2)
                sCurr = srcSamples(x + 0)
                sNext = srcSamples(x + 2)
                If sPrev > 0 Then
                    If sCurr > 0 Then
                        If sNext > 0 Then
                            destDescribe(x) = udtSampleDescription.a_Positive
                        ElseIf sNext = 0 Then
                            destDescribe(x) = udtSampleDescription.a_Positive
                        Else
                            destDescribe(x) = udtSampleDescription.a_Positive
                        End If
                    ElseIf sCurr = 0 Then
                        ' A zero after a positive sample stays Positive if the next sample is
                        ' positive too, flatlines if the next is zero, and is a downward crossing
                        ' if the next is negative.
                        If sNext > 0 Then
                            destDescribe(x) = udtSampleDescription.a_Positive
                        ElseIf sNext = 0 Then
                            destDescribe(x) = udtSampleDescription.c_ZeroFlatlining
                        Else
                            destDescribe(x) = udtSampleDescription.d_ZeroCrossingDownward
                            ' In three-type mode the downward crossing joins the positive run it
                            ' ends, so the negative run starts on the following sample.
                            If booOnly3types Then destDescribe(x) = udtSampleDescription.a_Positive
                        End If
                    Else
                        If sNext > 0 Then
                            destDescribe(x) = udtSampleDescription.e_Negative
                        ElseIf sNext = 0 Then
                            destDescribe(x) = udtSampleDescription.e_Negative
                        Else
                            destDescribe(x) = udtSampleDescription.e_Negative
                        End If
                    End If
                ElseIf sPrev = 0 Then
                    If sCurr > 0 Then
                        If sNext > 0 Then
                            destDescribe(x) = udtSampleDescription.a_Positive
                        ElseIf sNext = 0 Then
                            destDescribe(x) = udtSampleDescription.a_Positive
                        Else
                            destDescribe(x) = udtSampleDescription.a_Positive
                        End If
                    ElseIf sCurr = 0 Then
                        ' A zero preceded by zero is flatlining whatever follows, so a rise out of
                        ' silence is labelled from the first nonzero sample onward.
                        If sNext > 0 Then
                            destDescribe(x) = udtSampleDescription.c_ZeroFlatlining
                        ElseIf sNext = 0 Then
                            destDescribe(x) = udtSampleDescription.c_ZeroFlatlining
                        Else
                            destDescribe(x) = udtSampleDescription.c_ZeroFlatlining
                        End If
                    Else
                        If sNext > 0 Then
                            destDescribe(x) = udtSampleDescription.e_Negative
                        ElseIf sNext = 0 Then
                            destDescribe(x) = udtSampleDescription.e_Negative
                        Else
                            destDescribe(x) = udtSampleDescription.e_Negative
                        End If
                    End If
                Else
                    If sCurr > 0 Then
                        If sNext > 0 Then
                            destDescribe(x) = udtSampleDescription.a_Positive
                        ElseIf sNext = 0 Then
                            destDescribe(x) = udtSampleDescription.a_Positive
                        Else
                            destDescribe(x) = udtSampleDescription.a_Positive
                        End If
                    ElseIf sCurr = 0 Then
                        If sNext > 0 Then
                            destDescribe(x) = udtSampleDescription.b_ZeroCrossingUpward
                            ' In three-type mode an upward crossing likewise joins the negative
                            ' run before it.
                            If booOnly3types Then destDescribe(x) = udtSampleDescription.e_Negative
                        ElseIf sNext = 0 Then
                            destDescribe(x) = udtSampleDescription.c_ZeroFlatlining
                        Else
                            destDescribe(x) = udtSampleDescription.e_Negative
                        End If
                    Else
                        If sNext > 0 Then
                            destDescribe(x) = udtSampleDescription.e_Negative
                        ElseIf sNext = 0 Then
                            destDescribe(x) = udtSampleDescription.e_Negative
                        Else
                            destDescribe(x) = udtSampleDescription.e_Negative
                        End If
                    End If
                End If
            Next x
            destDescribe(0 + xOffset) = destDescribe(2 + xOffset)
            ' The channel's first sample has no earlier neighbour, so a zero there is judged only
            ' by the sample after it: a rise makes it an upward crossing and a fall a downward
            ' one, folded the same way as in the loop.
            sPrev = srcSamples(0 + xOffset)
            If sPrev > 0 Then
                destDescribe(0 + xOffset) = udtSampleDescription.a_Positive
            ElseIf sPrev = 0 Then
                destDescribe(0 + xOffset) = udtSampleDescription.c_ZeroFlatlining
                sNext = srcSamples(2 + xOffset)
                If sNext > 0 Then
                    destDescribe(0 + xOffset) = udtSampleDescription.b_ZeroCrossingUpward
                    If booOnly3types Then destDescribe(0 + xOffset) = udtSampleDescription.e_Negative
                ElseIf sNext = 0 Then
                    destDescribe(0 + xOffset) = udtSampleDescription.c_ZeroFlatlining
                Else
                    destDescribe(0 + xOffset) = udtSampleDescription.d_ZeroCrossingDownward
                    If booOnly3types Then destDescribe(0 + xOffset) = udtSampleDescription.a_Positive
                End If
            Else
                destDescribe(0 + xOffset) = udtSampleDescription.e_Negative
            End If
            destDescribe(UBound(destDescribe) - 1 + xOffset) = destDescribe(UBound(destDescribe) - 3 + xOffset)
            ' The channel's last sample is at UBound-1 for the left channel and at UBound for the
            ' right one; a zero there is judged only by the sample before it.
            sNext = srcSamples(UBound(srcSamples) - 1 + xOffset)
            If sNext > 0 Then
                destDescribe(UBound(destDescribe) - 1 + xOffset) = udtSampleDescription.a_Positive
            ElseIf sNext = 0 Then
                destDescribe(UBound(destDescribe) - 1 + xOffset) = udtSampleDescription.c_ZeroFlatlining
                sPrev = srcSamples(UBound(srcSamples) - 3 + xOffset)
                If sPrev > 0 Then
                    destDescribe(UBound(destDescribe) - 1 + xOffset) = udtSampleDescription.d_ZeroCrossingDownward
                    If booOnly3types Then destDescribe(UBound(destDescribe) - 1 + xOffset) = udtSampleDescription.a_Positive
                ElseIf sPrev = 0 Then
                    destDescribe(UBound(destDescribe) - 1 + xOffset) = udtSampleDescription.c_ZeroFlatlining
                Else
                    destDescribe(UBound(destDescribe) - 1 + xOffset) = udtSampleDescription.b_ZeroCrossingUpward
                    If booOnly3types Then destDescribe(UBound(destDescribe) - 1 + xOffset) = udtSampleDescription.e_Negative
                End If
            Else
                destDescribe(UBound(destDescribe) - 1 + xOffset) = udtSampleDescription.e_Negative
            End If
            Return destDescribe
        End If
' Reached both on a run-time error and by falling through on too-short input; callers can
' recognise this result by its upper bound of 0.
ErrHand:
        On Error Resume Next
        Dim uaFallback((0)) As udtSampleDescription
        uaFallback(0) = udtSampleDescription.c_ZeroFlatlining
        Return uaFallback
    End Function

    ''' <summary>
    ''' Slot 0 is a whole-channel summary. Slots 1 onward are consecutive segments in sample order,
    ''' each with start and end indices into srcSamples, peak index and amplitude, RMS, smoothed RMS
    ''' and gain limits.
    ''' </summary>
    Public Function fnPeakScan(ByRef srcSamples() As Short, ByVal iRateHz As Integer, ByVal uChannelToScan As udtChannelSelect, Optional ByVal dLoudestRmsDb As Double = 0.0, Optional ByVal includeCycles As Boolean = True) As udtPeak()
        On Error GoTo ErrHand
        ' Called in three-type mode, so every label is Positive, ZeroFlatlining or Negative, and
        ' the Else branch further down means Negative.
        Dim yDescribe = fnDescribeSamples(srcSamples, uChannelToScan)
        ' The fallback description has upper bound 0, so a failed or too-short description leads
        ' to the fallback result.
        If UBound(yDescribe) >= 1 Then
            Dim xPk As Integer
            Dim uaPeaks() As udtPeak
            ' iRateHz is clamped to 1..192000 before it is passed to fnFractals.
            If iRateHz < 1 Then iRateHz = 1
            If iRateHz > 192000 Then iRateHz = 192000
            If dLoudestRmsDb >= 0 Then dLoudestRmsDb = MaxSensibleRmsDb
            If dLoudestRmsDb > -7 Then dLoudestRmsDb = -6.5
            If dLoudestRmsDb < -96 Then dLoudestRmsDb = -96
            Dim xOffset As Integer = 0
            If uChannelToScan = udtChannelSelect.b_Only_Channel_Right Then xOffset = 1
            xPk = 0
            Dim iMax = 0
            Dim peakStyleCounterPositive As Double = 0.0
            Dim peakStyleCounterNegative As Double = 0.0
            Dim peakStyleCounterSilence As Double = 0.0
            Dim peakStyleCounterCycles As Double = 0.0
            Dim peakStyleCounterTotal As Double = 0.0
            Dim thisPeakStyle As udtBumpStyle = udtBumpStyle.f_Unknown
            Dim dblSamplePower As Double = 0
            Dim dblPeakPowerSum As Double = 0
            Dim dblPeakPowerMax As Double = 0
            Dim intNonzeroCount As Integer = 0
            Dim xLoudest As Integer = 0
            Dim dblLoudest As Double = 0
            Dim dblPowerTotal As Double = 0
            Dim intNonzeroTotal = 0
            ' This first pass only counts label changes between consecutive same-channel samples,
            ' to size the array. n changes give n+1 segments in slots 1 to n+1, with slot 0 kept
            ' for the summary.
            For x As Integer = (0 + xOffset) To (UBound(srcSamples) - 3 + xOffset) Step 2
                If yDescribe(x + 0) <> yDescribe(x + 2) Then
                    xPk = xPk + 1
                End If
            Next x
            ' With no label change the whole channel carries one label, and control skips to the
            ' fallback result instead of returning a single segment.
            If xPk >= 1 Then
                ReDim uaPeaks(xPk + 1)
                xPk = 1
                uaPeaks(xPk).a_xFrom = (0 + xOffset)
                ' This second pass closes the current segment at x, the last sample before a
                ' change, takes its style from x's label, and opens the next segment at x+2.
                For x As Integer = (0 + xOffset) To (UBound(srcSamples) - 3 + xOffset) Step 2
                    If yDescribe(x + 0) <> yDescribe(x + 2) Then
                        uaPeaks(xPk).e_yStyle = udtBumpStyle.f_Unknown
                        If yDescribe(x + 0) = udtSampleDescription.a_Positive Then
                            uaPeaks(xPk).e_yStyle = udtBumpStyle.b_PeakPos
                        ElseIf yDescribe(x + 0) = udtSampleDescription.c_ZeroFlatlining Then
                            uaPeaks(xPk).e_yStyle = udtBumpStyle.c_SilenceZero
                        Else
                            uaPeaks(xPk).e_yStyle = udtBumpStyle.d_TroughNeg
                            ' Example with sample labels P,P,N,N,Z. The change after the second
                            ' sample closes segment 1 as PeakPos. At the next change segment 2 is
                            ' Negative, so xPk steps back, segment 1 becomes a cycle over the
                            ' first four samples, and segment 2 restarts at the fifth. A merged
                            ' cycle is no longer PeakPos, so it never absorbs a second negative
                            ' run, and a negative run after silence stays a trough.
                            If includeCycles Then
                                If xPk > 1 Then
                                    If uaPeaks(xPk - 1).e_yStyle = udtBumpStyle.b_PeakPos Then
                                        xPk = xPk - 1
                                        uaPeaks(xPk).e_yStyle = udtBumpStyle.a_CyclePosNeg
                                    End If
                                End If
                            End If
                        End If
                        uaPeaks(xPk).b_xTo = x
                        xPk = xPk + 1
                        uaPeaks(xPk).a_xFrom = x + 2
                    End If
                Next x
                ' The last segment always ends at the channel's final sample and takes its style
                ' from that sample's label.
                uaPeaks(xPk).b_xTo = UBound(srcSamples) - (1 - xOffset)
                If yDescribe(uaPeaks(xPk).b_xTo) = udtSampleDescription.a_Positive Then
                    uaPeaks(xPk).e_yStyle = udtBumpStyle.b_PeakPos
                ElseIf yDescribe(uaPeaks(xPk).b_xTo) = udtSampleDescription.c_ZeroFlatlining Then
                    uaPeaks(xPk).e_yStyle = udtBumpStyle.c_SilenceZero
                Else
                    uaPeaks(xPk).e_yStyle = udtBumpStyle.d_TroughNeg
                End If
                ' Without merges xPk ends equal to the allocated bound. Each merge leaves one
                ' unused slot at the end, which this trims.
                If includeCycles Then
                    If xPk > 0 Then
                        ReDim Preserve uaPeaks(xPk)
                    End If
                End If
                thisPeakStyle = udtBumpStyle.f_Unknown
                peakStyleCounterPositive = 0
                peakStyleCounterNegative = 0
                peakStyleCounterSilence = 0
                peakStyleCounterCycles = 0
                peakStyleCounterTotal = 0
                ' Anything that is not a cycle, peak or trough is counted as silence here.
                For xPk = 1 To UBound(uaPeaks)
                    With uaPeaks(xPk)
                        If .e_yStyle = udtBumpStyle.a_CyclePosNeg Then
                            peakStyleCounterTotal = peakStyleCounterTotal + 1
                            peakStyleCounterCycles = peakStyleCounterCycles + 1
                        ElseIf .e_yStyle = udtBumpStyle.b_PeakPos Then
                            peakStyleCounterTotal = peakStyleCounterTotal + 1
                            peakStyleCounterPositive = peakStyleCounterPositive + 1
                        ElseIf .e_yStyle = udtBumpStyle.d_TroughNeg Then
                            peakStyleCounterTotal = peakStyleCounterTotal + 1
                            peakStyleCounterNegative = peakStyleCounterNegative + 1
                        Else
                            peakStyleCounterTotal = peakStyleCounterTotal + 1
                            peakStyleCounterSilence = peakStyleCounterSilence + 1
                        End If
                    End With
                Next xPk
                ' The winning style needs a strictly larger share than every other style. With 2
                ' peaks, 2 troughs and 1 silent segment no style wins, and the summary style stays
                ' f_Unknown.
                If peakStyleCounterTotal > 0.0 Then
                    peakStyleCounterPositive = peakStyleCounterPositive / peakStyleCounterTotal
                    peakStyleCounterSilence = peakStyleCounterSilence / peakStyleCounterTotal
                    peakStyleCounterNegative = peakStyleCounterNegative / peakStyleCounterTotal
                    peakStyleCounterCycles = peakStyleCounterCycles / peakStyleCounterTotal
                    If peakStyleCounterPositive > peakStyleCounterSilence And peakStyleCounterPositive > peakStyleCounterNegative And peakStyleCounterPositive > peakStyleCounterCycles Then
                        thisPeakStyle = udtBumpStyle.b_PeakPos
                    ElseIf peakStyleCounterSilence > peakStyleCounterPositive And peakStyleCounterSilence > peakStyleCounterNegative And peakStyleCounterSilence > peakStyleCounterCycles Then
                        thisPeakStyle = udtBumpStyle.c_SilenceZero
                    ElseIf peakStyleCounterNegative > peakStyleCounterPositive And peakStyleCounterNegative > peakStyleCounterSilence And peakStyleCounterNegative > peakStyleCounterCycles Then
                        thisPeakStyle = udtBumpStyle.d_TroughNeg
                    ElseIf peakStyleCounterCycles > peakStyleCounterPositive And peakStyleCounterCycles > peakStyleCounterSilence And peakStyleCounterCycles > peakStyleCounterNegative Then
                        thisPeakStyle = udtBumpStyle.a_CyclePosNeg
                    Else
                        thisPeakStyle = udtBumpStyle.f_Unknown
                    End If
                End If
                ' If the table is not ready, the segments are abandoned and the fallback result is
                ' returned.
                If Not fnIsReadyTableSquare() Then GoTo ErrHand
                dblLoudest = 0.0
                dblPowerTotal = 0.0
                intNonzeroTotal = 0
                ' xLoudest defaults to the first segment's start, and slot 0 keeps that value when
                ' every sample is zero.
                xLoudest = uaPeaks(1).a_xFrom
                For xPk = 1 To UBound(uaPeaks)
                    intNonzeroCount = 0
                    dblPeakPowerSum = 0
                    dblPeakPowerMax = 0
                    iMax = uaPeaks(xPk).a_xFrom
                    For xIndex As Integer = (uaPeaks(xPk).a_xFrom) To uaPeaks(xPk).b_xTo Step 2
                        ' Zero samples are left out of both the power sum and the count, so a
                        ' segment's RMS is the mean over its nonzero samples only. Two nonzero
                        ' samples with entries 0.09 and 0.16 plus one zero give RMS sqrt(0.25/2) ≈
                        ' 0.354 and d_yAbsMax 0.4.
                        If srcSamples(xIndex) = 0 Then
                        Else
                            dblSamplePower = TableSquare(32768 + srcSamples(xIndex))
                            intNonzeroCount = intNonzeroCount + 1
                            dblPeakPowerSum = dblPeakPowerSum + dblSamplePower
                            ' The strict comparison keeps the earliest sample on ties; the same
                            ' rule below picks the earliest loudest segment.
                            If dblSamplePower > dblPeakPowerMax Then
                                dblPeakPowerMax = dblSamplePower
                                iMax = xIndex
                            End If
                        End If
                    Next xIndex
                    If intNonzeroCount > 0 Then
                        uaPeaks(xPk).f_yRms = Math.Sqrt(dblPeakPowerSum / intNonzeroCount)
                        uaPeaks(xPk).c_xMaxMin = iMax
                        uaPeaks(xPk).d_yAbsMax = Math.Sqrt(dblPeakPowerMax)
                        ' The totals keep raw power sums and sample counts, so the whole-channel
                        ' RMS is weighted by sample count rather than averaged over segment RMS
                        ' values.
                        dblPowerTotal = dblPowerTotal + dblPeakPowerSum
                        intNonzeroTotal = intNonzeroTotal + intNonzeroCount
                        If uaPeaks(xPk).d_yAbsMax > dblLoudest Then
                            dblLoudest = uaPeaks(xPk).d_yAbsMax
                            xLoudest = uaPeaks(xPk).c_xMaxMin
                        End If
                    Else
                        ' A silent segment reports zero RMS and amplitude, with its peak index at
                        ' its first sample.
                        uaPeaks(xPk).f_yRms = 0
                        uaPeaks(xPk).c_xMaxMin = uaPeaks(xPk).a_xFrom
                        uaPeaks(xPk).d_yAbsMax = 0
                    End If
                Next xPk
                ' Smoothing reads f_yRms of slots 1 onward, so it must follow the measurement
                ' loop. Slot 0 is filled only after fnFractals returns.
                fnPeakRmsAverage(uaPeaks)
                fnFractals(uaPeaks, iRateHz, udtContinueFractals.c_SaveComposite)
                ' Slot 0 records the channel's full range, loudest sample and amplitude, majority
                ' style and count-weighted RMS. Its smoothed RMS equals its RMS, and the fractal
                ' and pip flags are cleared.
                With uaPeaks(0)
                    .a_xFrom = (0 + xOffset)
                    .b_xTo = UBound(srcSamples) - 1 + xOffset
                    .c_xMaxMin = xLoudest
                    .d_yAbsMax = dblLoudest
                    .e_yStyle = thisPeakStyle
                    .f_yRms = 0
                    If intNonzeroTotal > 0 Then
                        .f_yRms = Math.Sqrt(dblPowerTotal / intNonzeroTotal)
                    End If
                    ' A channel with no nonzero samples is labelled silence, overriding the
                    ' majority vote.
                    If .f_yRms <= 0 Then .e_yStyle = udtBumpStyle.c_SilenceZero
                    .g_yRmsAverage = .f_yRms
                    .h_isFractal = False
                    .i_fractalLevel = 0
                    .k_isPip = False
                End With
                With uaPeaks(0)
                    ' The gain limit starts at 0.99 divided by the loudest amplitude. It is then
                    ' capped so the overall RMS would not exceed the level from MaxSensibleRmsDb,
                    ' then capped at 16. The minimum is its reciprocal: a peak of 0.5 with no
                    ' tighter cap gives 1.98 and about 0.505.
                    .l_volFactorMax = 1.0#
                    If .d_yAbsMax > 0.0 Then
                        .l_volFactorMax = 0.99 / .d_yAbsMax
                    End If
                    If .l_volFactorMax > (fnMathDbToPcent(MaxSensibleRmsDb) / uaPeaks(0).f_yRms) Then .l_volFactorMax = fnMathDbToPcent(MaxSensibleRmsDb) / uaPeaks(0).f_yRms
                    If .l_volFactorMax > 16.0# Then .l_volFactorMax = 16.0#
                    .m_volFactorMin = 1.0 / .l_volFactorMax
                End With
                ' Segments get the same peak-based limit and the 16x cap but no RMS cap. A 0.03
                ' peak would allow 33, so it is held at 16 with minimum 0.0625, and a silent
                ' segment keeps 1.0 for both.
                For xPk = 1 To UBound(uaPeaks)
                    With uaPeaks(xPk)
                        .l_volFactorMax = 1.0#
                        If .d_yAbsMax > 0.0 Then
                            .l_volFactorMax = 0.99 / .d_yAbsMax
                        End If
                        If .l_volFactorMax > 16.0# Then .l_volFactorMax = 16.0#
                        .m_volFactorMin = 1.0 / .l_volFactorMax
                    End With
                Next xPk
                fnPeakScan = uaPeaks
                Exit Function
            End If
        End If
' The fallback is one summary slot over the channel with neutral values and gain factors of 1. Its
' range is 0 to UBound-1 for the left channel and 1 to UBound for the right one.
ErrHand:
        On Error Resume Next
        Dim uaOut() As udtPeak
        ReDim uaOut(0)
        With uaOut(0)
            .a_xFrom = 0
            .b_xTo = 0
            .c_xMaxMin = 0
            .d_yAbsMax = 0
            .e_yStyle = udtBumpStyle.f_Unknown
            .f_yRms = 0
            .g_yRmsAverage = .f_yRms
            .h_isFractal = False
            .i_fractalLevel = 0
            .k_isPip = False
            .l_volFactorMax = 1.0#
            .m_volFactorMin = 1.0#
            .b_xTo = UBound(srcSamples) - 1
            If uChannelToScan = udtChannelSelect.b_Only_Channel_Right Then
                .a_xFrom = 1
                .b_xTo = UBound(srcSamples)
            End If
        End With
        fnPeakScan = uaOut
    End Function

    ''' <summary>
    ''' Writes g_yRmsAverage in place from the f_yRms values. Slot 0 is written only when it is the
    ''' sole slot.
    ''' </summary>
    Private Sub fnPeakRmsAverage(ByRef uPeakItems() As udtPeak)
        Dim xItem As Integer = 0
        Dim xItem2 As Integer = 0
        Dim xCount As Integer = 0
        On Error GoTo ErrHand
        ' When only the summary slot exists, its average is its own RMS.
        If UBound(uPeakItems) < 1 Then
            uPeakItems(0).g_yRmsAverage = uPeakItems(0).f_yRms
            Exit Sub
        End If
        ' With up to five segments, every segment gets the same value: the power mean of all
        ' segments with positive RMS. For example, 0.3 and 0.4 give sqrt((0.09+0.16)/2) ≈ 0.354.
        ' Silent segments are left out, and if all are silent every average stays 0.
        If UBound(uPeakItems) < 6 Then
            For xItem = 1 To UBound(uPeakItems)
                xCount = 0
                uPeakItems(xItem).g_yRmsAverage = 0
                For xItem2 = 1 To UBound(uPeakItems)
                    If uPeakItems(xItem2).f_yRms > 0 Then
                        xCount = xCount + 1
                        uPeakItems(xItem).g_yRmsAverage = uPeakItems(xItem).g_yRmsAverage + (uPeakItems(xItem2).f_yRms ^ 2)
                    End If
                Next xItem2
                If xCount > 0 Then
                    uPeakItems(xItem).g_yRmsAverage = Math.Sqrt(uPeakItems(xItem).g_yRmsAverage / xCount)
                End If
            Next xItem
            Exit Sub
        End If
        ' With six or more segments, each starts from its own RMS, so the end segments and those
        ' beside silence keep it.
        For xItem = 1 To UBound(uPeakItems)
            uPeakItems(xItem).g_yRmsAverage = uPeakItems(xItem).f_yRms
        Next xItem
        ' The three-point pass weights powers 1:8:1 and applies only when the segment and both
        ' neighbours are nonzero. For 0.1, 0.2 and 0.3 it gives sqrt((0.01+0.32+0.09)/10) ≈ 0.205.
        For xItem = 2 To UBound(uPeakItems) - 1
            If uPeakItems(xItem).f_yRms > 0 Then
                If uPeakItems(xItem - 1).f_yRms > 0 And uPeakItems(xItem + 1).f_yRms > 0 Then
                    uPeakItems(xItem).g_yRmsAverage = Math.Sqrt((((uPeakItems(xItem - 1).f_yRms ^ 2) + ((uPeakItems(xItem + 0).f_yRms ^ 2) * 8) + ((uPeakItems(xItem + 1).f_yRms ^ 2))) / 10))
                End If
            End If
        Next xItem
        ' The five-point pass, with weights 1:8:64:8:1 summing to 82, overwrites the three-point
        ' value where all five segments are nonzero. The second and second-to-last segments can
        ' only get the three-point value.
        For xItem = 3 To UBound(uPeakItems) - 2 Step 1
            If uPeakItems(xItem).f_yRms > 0 Then
                If uPeakItems(xItem - 1).f_yRms > 0 And uPeakItems(xItem + 1).f_yRms > 0 Then
                    If uPeakItems(xItem - 2).f_yRms > 0 And uPeakItems(xItem + 2).f_yRms > 0 Then
                        uPeakItems(xItem).g_yRmsAverage = Math.Sqrt((((uPeakItems(xItem - 2).f_yRms ^ 2) + ((uPeakItems(xItem - 1).f_yRms ^ 2) * 8) + ((uPeakItems(xItem + 0).f_yRms ^ 2) * 64) + ((uPeakItems(xItem + 1).f_yRms ^ 2) * 8) + ((uPeakItems(xItem + 2).f_yRms ^ 2))) / 82))
                    End If
                End If
            End If
        Next xItem
        Exit Sub
' Errors are swallowed, leaving whatever averages were already written.
ErrHand:
        On Error Resume Next
    End Sub

End Module
