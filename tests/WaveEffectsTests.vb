' Tests of the effects module, called as the wrappers call each effect, on sample arrays built here.
Public Class WaveEffectsTests

    Private Const Both As modWaveEffects7.udtLxR = modWaveEffects7.udtLxR.b_BothSides

    ' Interleaved stereo sine, the same on both sides; amplitude is a fraction of full scale.
    Private Shared Function Sine(frames As Integer, amplitude As Double, hz As Double, rate As Integer) As Short()
        Dim s(frames * 2 - 1) As Short
        For i As Integer = 0 To frames - 1
            s(2 * i) = CShort(amplitude * 32767 * Math.Sin(2 * Math.PI * hz * i / rate))
            s(2 * i + 1) = s(2 * i)
        Next
        Return s
    End Function

    Private Shared Function Rms(s() As Short) As Double
        Return modWaveEffects7.fnVolRmsGet(s, Both)
    End Function

    <Fact>
    Public Sub VolumeFactorHalvesTheLevelAndABoostNeverClips()
        Dim src() As Short = Sine(2000, 0.6, 441, 44100)
        Dim half() As Short = modWaveEffects7.fnVolumeChange(src, Both, 0.5, True, False, False, -8.5)
        Assert.InRange(Rms(half) / Rms(src), 0.499, 0.501)

        Dim boosted() As Short = modWaveEffects7.fnVolumeChange(src, Both, 4.0, True, False, False, 0)
        Dim peak As Double = modWaveEffects7.fnMaximumScan(boosted, Both)
        Assert.InRange(peak, 0.98, 0.991)
        ' Raised as a whole, not flattened: the RMS grows as much as the peak.
        Assert.InRange((Rms(boosted) / Rms(src)) / (peak / 0.6), 0.998, 1.002)
    End Sub

    <Fact>
    Public Sub VolumeLimiterKeepsEverySampleUnderTheCeilingAndQuietPartsAlone()
        Dim src() As Short = Sine(2000, 0.9, 441, 44100)
        Dim quiet() As Short = Sine(1000, 0.2, 441, 44100)
        Array.Copy(quiet, 0, src, 0, quiet.Length)
        Dim limited() As Short = modWaveEffects7.fnVolumeChange(src, Both, 0.5, False, True, False, -8.5)
        Assert.Equal(src.Length, limited.Length)
        Assert.InRange(modWaveEffects7.fnMaximumScan(limited, Both), 0.49, 0.5)
        Dim flat As Integer = 0
        For i As Integer = 0 To src.Length - 1
            If i < quiet.Length Then Assert.Equal(src(i), limited(i))
            If Math.Abs(CInt(limited(i))) >= 0.49 * 32767 Then flat += 1
        Next
        ' Loud humps are scaled down whole, not flattened: few samples sit near the ceiling.
        Assert.InRange(flat, 1, src.Length \ 10)
    End Sub

    <Fact>
    Public Sub VolumeRmsTargetBelowTheSourceIsReached()
        Dim src() As Short = Sine(2000, 0.6, 441, 44100)
        Dim targeted() As Short = modWaveEffects7.fnVolumeChange(src, Both, 0.2, False, False, True, -8.5)
        Assert.InRange(Rms(targeted), 0.199, 0.201)
    End Sub

    <Fact>
    Public Sub ClipperChangesALoudSineAndKeepsItsLength()
        Dim src() As Short = Sine(2000, 0.9, 110, 44100)
        Dim clipped() As Short = modWaveEffects7.fnCrunchtone(src, 44100, Both, 1.0)
        Assert.Equal(src.Length, clipped.Length)
        Assert.NotEqual(src, clipped)
    End Sub

    <Fact>
    Public Sub NoiseGateQuietsAPassageBelowTheThresholdAndLeavesALoudOne()
        Dim quiet() As Short = Sine(1000, 0.01, 441, 44100)
        Dim loud() As Short = Sine(1000, 0.5, 441, 44100)
        Assert.Equal(0.0, Rms(modWaveEffects7.fnVolumeExpand(quiet, 0.05, Both)))
        Assert.Equal(loud, modWaveEffects7.fnVolumeExpand(loud, 0.05, Both))
    End Sub

    <Fact>
    Public Sub WidthAtLowStrengthNarrowsAStereoPairTowardsMono()
        Dim src() As Short = Sine(2000, 0.5, 441, 44100)
        Dim other() As Short = Sine(2000, 0.5, 613, 44100)
        For i As Integer = 1 To src.Length - 1 Step 2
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
        Return sum / (s.Length / 2)
    End Function

    <Fact>
    Public Sub ReverbLeavesATailAfterABurst()
        Dim src(11999) As Short
        Dim burst() As Short = Sine(400, 0.5, 400, 8000)
        Array.Copy(burst, 0, src, 2000, burst.Length)
        Dim wet() As Short = modWaveEffects7.fnReverbX(src, 8000, 480, 480, Both, 0.5, False)
        Assert.Equal(src.Length, wet.Length)
        Dim tail(wet.Length - 3201) As Short
        Array.Copy(wet, 3200, tail, 0, tail.Length)
        Assert.True(Rms(tail) > 0.01)
    End Sub

    <Fact>
    Public Sub AnalogueChangesABrightSignalAndKeepsItsLength()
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
            Assert.InRange(Math.Abs(CInt(dithered(i)) - src(i)), 0, 128)
            If dithered(i) <> src(i) Then changed += 1
        Next
        Assert.True(changed > src.Length \ 4)
    End Sub

End Class
