' Tests of the effects module, called as the wrappers call each effect, on sample arrays built here.
Public Class WaveEffectsTests

    ''' <summary>
    ''' Effect calls that should work on left and right together pass this selector; the one-sided
    ''' tests pass a_LeftOnly or c_RightOnly instead.
    ''' </summary>
    Private Const Both As modWaveEffects7.udtLxR = modWaveEffects7.udtLxR.b_BothSides

    ' Interleaved stereo sine, the same on both sides; amplitude is a fraction of full scale.
    Private Shared Function Sine(frames As Integer, amplitude As Double, hz As Double, rate As Integer) As Short()
        ' Two entries make a frame, left at the even index and right at the odd one, so 2000
        ' frames give 4000 Shorts, indices 0 to 3999.
        Dim s(frames * 2 - 1) As Short
        For i As Integer = 0 To frames - 1
            ' At 441 Hz and a 44100 rate a cycle is 100 frames, so frame 25 holds the crest,
            ' amplitude times 32767, which stays within Short range for any amplitude up to 1.
            s(2 * i) = CShort(amplitude * 32767 * Math.Sin(2 * Math.PI * hz * i / rate))
            s(2 * i + 1) = s(2 * i)
        Next
        Return s
    End Function

    Private Shared Function Rms(s() As Short) As Double
        ' The asserts read this value on the same 0..1 scale as the levels passed to the effects,
        ' for example 0.2 for a 0.2 RMS target.
        Return modWaveEffects7.fnVolRmsGet(s, Both)
    End Function

    <Fact>
    Public Sub VolumeFactorHalvesTheLevelAndABoostNeverClips()
        ' 2000 frames are 20 whole cycles of 100 frames, so no partial cycle skews the RMS ratio.
        Dim src() As Short = Sine(2000, 0.6, 441, 44100)
        ' Of the three flags, the first gives the plain factor here; the second gives the limiter
        ' and the third the RMS target in the tests below.
        Dim half() As Short = modWaveEffects7.fnVolumeChange(src, Both, 0.5, True, False, False, -8.5)
        Assert.InRange(Rms(half) / Rms(src), 0.499, 0.501)

        Dim boosted() As Short = modWaveEffects7.fnVolumeChange(src, Both, 4.0, True, False, False, 0)
        Dim peak As Double = modWaveEffects7.fnMaximumScan(boosted, Both)
        ' A factor of 4 on a 0.6 peak would ask for 2.4; the result is expected to be held between
        ' 0.98 and 0.991 of full scale instead.
        Assert.InRange(peak, 0.98, 0.991)
        ' Raised as a whole, not flattened: the RMS grows as much as the peak.
        Assert.InRange((Rms(boosted) / Rms(src)) / (peak / 0.6), 0.998, 1.002)
    End Sub

    <Fact>
    Public Sub VolumeLimiterKeepsEverySampleUnderTheCeilingAndQuietPartsAlone()
        Dim src() As Short = Sine(2000, 0.9, 441, 44100)
        Dim quiet() As Short = Sine(1000, 0.2, 441, 44100)
        ' The first 1000 frames (2000 Shorts) become a 0.2 sine, so the buffer starts under the
        ' 0.5 ceiling and turns loud at 0.9.
        Array.Copy(quiet, 0, src, 0, quiet.Length)
        Dim limited() As Short = modWaveEffects7.fnVolumeChange(src, Both, 0.5, False, True, False, -8.5)
        Assert.Equal(src.Length, limited.Length)
        ' The ceiling is the 0.5 parameter, so the peak must land just under it.
        Assert.InRange(modWaveEffects7.fnMaximumScan(limited, Both), 0.49, 0.5)
        Dim flat As Integer = 0
        For i As Integer = 0 To src.Length - 1
            If i < quiet.Length Then Assert.Equal(src(i), limited(i))
            ' A sample counts as near the ceiling from 0.49 * 32767, about 16056, upward.
            If Math.Abs(CInt(limited(i))) >= 0.49 * 32767 Then flat += 1
        Next
        ' Loud humps are scaled down whole, not flattened: few samples sit near the ceiling.
        Assert.InRange(flat, 1, src.Length \ 10)
    End Sub

    <Fact>
    Public Sub VolumeRmsTargetBelowTheSourceIsReached()
        Dim src() As Short = Sine(2000, 0.6, 441, 44100)
        ' The source's RMS is about 0.6 / √2 ≈ 0.424, so a 0.2 target needs the level to drop by
        ' roughly half.
        Dim targeted() As Short = modWaveEffects7.fnVolumeChange(src, Both, 0.2, False, False, True, -8.5)
        Assert.InRange(Rms(targeted), 0.199, 0.201)
    End Sub

    <Fact>
    Public Sub ClipperChangesALoudSineAndKeepsItsLength()
        ' At 110 Hz a cycle is about 401 frames, giving long half-waves for the clipper to shape.
        Dim src() As Short = Sine(2000, 0.9, 110, 44100)
        Dim clipped() As Short = modWaveEffects7.fnCrunchtone(src, 44100, Both, 1.0)
        Assert.Equal(src.Length, clipped.Length)
        Assert.NotEqual(src, clipped)
    End Sub

    <Fact>
    Public Sub ClipperShapesBothHalvesOfEachWaveOnBothSidesAndMixesByStrength()
        Dim src() As Short = Sine(2000, 0.9, 110, 44100)
        Dim full() As Short = modWaveEffects7.fnCrunchtone(src, 44100, Both, 1.0)
        ' Adding ch to an even index picks the left (0) or right (1) sample of the same frame.
        For ch As Integer = 0 To 1
            ' After the peak a positive wave is pressed down and a negative one pushed out.
            Assert.True(Math.Abs(CInt(full(300 + ch))) < Math.Abs(CInt(src(300 + ch))) \ 2)
            Assert.True(Math.Abs(CInt(full(700 + ch))) > 1.2 * Math.Abs(CInt(src(700 + ch))))
        Next
        Dim half() As Short = modWaveEffects7.fnCrunchtone(src, 44100, Both, 0.5)
        For i As Integer = 0 To src.Length - 1
            ' At strength 0.5 the output is expected to be the source and the full-strength result
            ' blended at 0.4995 each: a source of 10000 and a full result of 6000 give about 7992.
            Assert.InRange(half(i) - 0.4995 * (CInt(src(i)) + full(i)), -1.0, 1.0)
        Next
    End Sub

    <Fact>
    Public Sub PhaseShiftDelaysTheRightSideByItsOwnWaveLength()
        ' Left repeats every 20 frames, right every 50; a 50-frame delay leaves the right sine in place.
        Dim src(3999) As Short
        For f As Integer = 0 To 1999
            ' The half-frame offset keeps samples off the zero crossings; the left cycle is 20
            ' frames and the right 50.
            src(2 * f) = CShort(10000 * Math.Sin(2 * Math.PI * (f + 0.5) / 20))
            src(2 * f + 1) = CShort(10000 * Math.Sin(2 * Math.PI * (f + 0.5) / 50))
        Next
        Dim shifted() As Short = modWaveEffects7.fnPhaseShift(src, 1.0, modWaveEffects7.udtLxR.c_RightOnly)
        ' Odd indices are the right side; starting at 401 skips the first 200 frames, and the left
        ' side goes unchecked.
        For i As Integer = 401 To src.Length - 1 Step 2
            ' As the delay is exactly one 50-frame cycle, the delayed sample equals the current
            ' one, so each output is the source scaled by 0.96875, within one step.
            Assert.InRange(shifted(i) - 0.96875 * src(i), -1.0, 1.0)
        Next
    End Sub

    <Fact>
    Public Sub PeakScanLegacyMarksTheLoudHalfCyclesOfASwellingTone()
        Dim src(88199) As Short
        For f As Integer = 0 To 44099
            ' The envelope 0.6 + 0.4 sin swells twice a second between 0.2 and 1.0 of 20000 on a
            ' 441 Hz tone.
            src(2 * f) = CShort(20000 * (0.6 + 0.4 * Math.Sin(4 * Math.PI * f / 44100)) * Math.Sin(2 * Math.PI * 441 * (f + 0.5) / 44100))
            src(2 * f + 1) = src(2 * f)
        Next
        Dim peaks() As modWaveEffects7.udtPeak = modWaveEffects7.fnPeakScanLegacy(src, 44100)
        ' A fallback alone marks one, the middle half-cycle.
        Assert.True(peaks.Count(Function(p) p.i_fractalLevel > 0) > 1)
    End Sub

    <Fact>
    Public Sub NoiseGateQuietsAPassageBelowTheThresholdAndLeavesALoudOne()
        Dim quiet() As Short = Sine(1000, 0.01, 441, 44100)
        Dim loud() As Short = Sine(1000, 0.5, 441, 44100)
        ' A 0.01 sine is under the 0.05 threshold and must come back as exact silence.
        Assert.Equal(0.0, Rms(modWaveEffects7.fnVolumeExpand(quiet, 0.05, Both)))
        ' A 0.5 sine is above the threshold and must come back identical.
        Assert.Equal(loud, modWaveEffects7.fnVolumeExpand(loud, 0.05, Both))
    End Sub

    <Fact>
    Public Sub WidthAtLowStrengthNarrowsAStereoPairTowardsMono()
        Dim src() As Short = Sine(2000, 0.5, 441, 44100)
        Dim other() As Short = Sine(2000, 0.5, 613, 44100)
        For i As Integer = 1 To src.Length - 1 Step 2
            ' The right side becomes a 613 Hz sine, so the two sides differ and have a side level
            ' to narrow.
            src(i) = other(i)
        Next
        Dim narrowed() As Short = modWaveEffects7.fnStereoWidthModified(src, 44100, 120, 120, 0.1, False)
        Assert.Equal(src.Length, narrowed.Length)
        Assert.True(SideLevel(narrowed) < 0.5 * SideLevel(src))
    End Sub

    ' Mean absolute difference between left and right.
    Private Shared Function SideLevel(s() As Short) As Double
        Dim sum As Double = 0
        For i As Integer = 0 To s.Length - 2 Step 2
            sum += Math.Abs(CInt(s(i)) - s(i + 1))
        Next
        ' The sum is divided by the frame count; with an odd length the last entry is left out.
        Return sum / (s.Length / 2)
    End Function

    <Fact>
    Public Sub ReverbLeavesATailAfterABurst()
        Dim src(11999) As Short
        Dim burst() As Short = Sine(400, 0.5, 400, 8000)
        ' The 400-frame burst fills indices 2000 to 2799 of a buffer of 6000 frames at 8000 Hz.
        Array.Copy(burst, 0, src, 2000, burst.Length)
        Dim wet() As Short = modWaveEffects7.fnReverbX(src, 8000, 480, 480, Both, 0.5, False)
        Assert.Equal(src.Length, wet.Length)
        Dim tail(wet.Length - 3201) As Short
        ' The tail starts at index 3200, 200 frames (25 ms) after the burst ends, so any level
        ' there comes from the reverb.
        Array.Copy(wet, 3200, tail, 0, tail.Length)
        Assert.True(Rms(tail) > 0.01)
    End Sub

    <Fact>
    Public Sub AnalogueChangesABrightSignalAndKeepsItsLength()
        ' 12000 Hz lies near the top of the band a 44100 rate can carry.
        Dim src() As Short = Sine(2000, 0.5, 12000, 44100)
        Dim warm() As Short = modWaveEffects7.fnAnalogue(src, 44100, Both, 1.0)
        Assert.Equal(src.Length, warm.Length)
        ' Harsh overtones are ducked.
        Assert.True(Rms(warm) < 0.8 * Rms(src))
    End Sub

    <Fact>
    Public Sub DitherAddsASmallNoise()
        Dim src() As Short = Sine(2000, 0.05, 441, 44100)
        Dim dithered() As Short = modWaveEffects7.fnVolDither(src, Both, 0.5)
        Dim changed As Integer = 0
        For i As Integer = 0 To src.Length - 1
            ' Each sample may move by at most 128 steps, and more than a quarter of them must
            ' move.
            Assert.InRange(Math.Abs(CInt(dithered(i)) - src(i)), 0, 128)
            If dithered(i) <> src(i) Then changed += 1
        Next
        Assert.True(changed > src.Length \ 4)
    End Sub

    ' Zeroes one side of an interleaved buffer: 0 the left, 1 the right.
    Private Shared Function Silence(s() As Short, side As Integer) As Short()
        ' Working on a clone leaves the caller's buffer unchanged, so one source serves every
        ' case.
        Dim r() As Short = CType(s.Clone(), Short())
        For i As Integer = side To r.Length - 1 Step 2
            r(i) = 0
        Next
        Return r
    End Function

    <Fact>
    Public Sub LimiterOnBothSidesLimitsTheSoundingSideWhenTheOtherIsSilent()
        Dim src() As Short = Sine(2000, 1.0, 441, 44100)
        For side As Integer = 0 To 1
            ' Side 0 silences the left and side 1 the right; at a 1.0 ceiling the full-scale side
            ' is still expected to peak between 0.9 and 0.97.
            Dim limited() As Short = modWaveEffects7.fnVolumeLimit(Silence(src, side), 1.0, Both)
            Assert.InRange(modWaveEffects7.fnMaximumScan(limited, Both), 0.9, 0.97)
        Next
    End Sub

    <Fact>
    Public Sub ClipperWorksOnTheSelectedSideWhenTheOtherIsSilent()
        Dim src() As Short = Sine(2000, 0.9, 110, 44100)
        Dim rightSilent() As Short = Silence(src, 1)
        Assert.NotEqual(rightSilent, modWaveEffects7.fnVolumeClip(rightSilent, 44100, 1.0, modWaveEffects7.udtLxR.a_LeftOnly))
        Assert.NotEqual(rightSilent, modWaveEffects7.fnVolumeClip(rightSilent, 44100, 1.0, Both))
        Dim leftSilent() As Short = Silence(src, 0)
        Assert.NotEqual(leftSilent, modWaveEffects7.fnVolumeClip(leftSilent, 44100, 1.0, modWaveEffects7.udtLxR.c_RightOnly))
    End Sub

    <Fact>
    Public Sub SmoothSpreadsAnImpulseEvenlyToBothSides()
        Dim src(399) As Short
        src(200) = 20000
        ' The impulse sits on frame 100, on both sides.
        src(201) = 20000
        For Each ch As modWaveEffects7.udtLxR In {modWaveEffects7.udtLxR.a_LeftOnly, Both, modWaveEffects7.udtLxR.c_RightOnly}
            Dim smoothed() As Short = modWaveEffects7.fnSmoothOld(src, 0.5, ch, 44100)
            For i As Integer = 200 To 201
                ' Index 200 is the left sample and 201 the right; each side is checked only when
                ' the selector covers it.
                If (i = 200 And ch = modWaveEffects7.udtLxR.c_RightOnly) Or (i = 201 And ch = modWaveEffects7.udtLxR.a_LeftOnly) Then Continue For
                Assert.True(smoothed(i - 16) > 100)
                For d As Integer = 2 To 20 Step 2
                    ' Comparing entries d apart on either side of the impulse stays on the same
                    ' channel, since d is even; they must agree within 4 steps.
                    Assert.InRange(smoothed(i - d) - CInt(smoothed(i + d)), -4, 4)
                Next
            Next
        Next
    End Sub

    <Fact>
    Public Sub ReverbOfAClipShorterThanBothBeatDelaysLeavesATail()
        ' 0.75 s at 8000 Hz; a beat at 120 BPM is 8000 entries, both delays together 16000.
        Dim src(11999) As Short
        Dim burst() As Short = Sine(400, 0.5, 400, 8000)
        Array.Copy(burst, 0, src, 2000, burst.Length)
        Dim wet() As Short = modWaveEffects7.fnReverbModified(src, 8000, 120, 120)
        Dim tail(wet.Length - 3201) As Short
        Array.Copy(wet, 3200, tail, 0, tail.Length)
        Assert.True(Rms(tail) > 0.01)
    End Sub

    <Fact>
    Public Sub FadeOutOfOneSideFadesThatSideAndLeavesTheOther()
        ' 602 frames make an odd ribbon at the minimum percent.
        Dim src(1203) As Short
        For i As Integer = 0 To src.Length - 1
            src(i) = 10000
        Next
        ' Each side is faded at percent 0, with the other side given as a check.
        Dim left() As Short = modWaveEffects7.fnFadeOut(src, modWaveEffects7.udtLxR.a_LeftOnly, 0)
        Dim right() As Short = modWaveEffects7.fnFadeOut(src, modWaveEffects7.udtLxR.c_RightOnly, 0)
        ' Index 1180 is the left sample and 1181 the right of frame 590, near the end, which must
        ' have faded below 1000.
        Assert.True(left(1180) < 1000 AndAlso right(1181) < 1000)
        For i As Integer = 0 To src.Length - 2 Step 2
            Assert.Equal(src(i + 1), left(i + 1))
            Assert.Equal(src(i), right(i))
        Next
    End Sub

    <Fact>
    Public Sub MixOfTwoLoudSignalsAtFullGainsIsTheirClippedSum()
        Dim a() As Short = Sine(2000, 0.8, 441, 44100)
        Dim b() As Short = Sine(2000, 0.8, 441, 44100)
        Dim mixed() As Short = modWaveEffects7.fnMixSamples(a, b, Both, 1.0, 1.0)
        Assert.Equal(a.Length, mixed.Length)
        ' Two 0.8 crests sum to 1.6 of full scale, so frame 25 is held at 32767.
        Assert.Equal(CShort(32767), mixed(50))
        ' Frame 2 is small (about 3285), so the unclipped sum shows each gain of 1.0 acting as
        ' 0.999: about 6563.
        Assert.Equal(CInt(Math.Round(2 * 0.999 * a(4))), CInt(mixed(4)))
    End Sub

    <Fact>
    Public Sub WidthAtOneHalfKeepsChannelsOfOppositePolarity()
        Dim src() As Short = Sine(2000, 0.5, 441, 44100)
        For i As Integer = 1 To src.Length - 1 Step 2
            ' The right side is the left negated, the case where a naive fold to mono would
            ' cancel.
            src(i) = -src(i - 1)
        Next
        Dim folded() As Short = modWaveEffects7.fnStereoWidthModified(src, 44100, 120, 120, 0.5, False)
        Assert.InRange(Rms(folded) / Rms(src), 0.99, 1.01)
    End Sub

    <Fact>
    Public Sub PeakScanLabelsTheLastZeroAndTheCycleSummary()
        ' A last zero after a positive run ends that run, as inside the channel.
        Dim src() As Short = {-1000, -1000, -1000, -1000, -1000, -1000, 1000, 1000, 1000, 1000, 1000, 1000, 0, 0}
        Dim peaks() As modWaveEffects7.udtPeak = modWaveEffects7.fnPeakScan(src, 44100, modWaveEffects7.udtChannelSelect.a_Only_Channel_Left, -8.5, False)
        ' Read as the left channel (even indices) the input is three -1000s, three 1000s, then 0;
        ' three entries come back.
        Assert.Equal(2, UBound(peaks))
        Assert.Equal(modWaveEffects7.udtBumpStyle.b_PeakPos, peaks(2).e_yStyle)
        ' Merged into cycles, a sine's segments are summed up as cycles.
        peaks = modWaveEffects7.fnPeakScan(Sine(2000, 0.6, 441, 44100), 44100, modWaveEffects7.udtChannelSelect.a_Only_Channel_Left)
        ' When the optional arguments are left out, a sine's first entry is a cycle summary.
        Assert.Equal(modWaveEffects7.udtBumpStyle.a_CyclePosNeg, peaks(0).e_yStyle)
    End Sub

End Class
