' Tests of modWaveWrapper7 as the form calls it: scan a file, run each effect on a file, cut, mix
' and mark the preview clips. Each test writes its own small WAV files (a few seconds, 22050 Hz).
Public Class WaveWrapperTests
    Implements IDisposable

    ''' <summary>
    ''' Every file the tests write uses this rate, and the helpers turn seconds into sample indexes
    ''' with it.
    ''' </summary>
    Private Const Rate As Integer = 22050
    ''' <summary>
    ''' xUnit makes a new instance for each test, so each test gets its own folder. Dispose deletes
    ''' the folder with all its contents.
    ''' </summary>
    Private ReadOnly folder As String = IO.Path.Combine(IO.Path.GetTempPath(), "dms_wrap_" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' The wrapper calls take this form and progress bar as their owner and progress display.
    ''' </summary>
    Private ReadOnly owner As New Form
    Private ReadOnly progress As New ProgressBar

    Public Sub New()
        IO.Directory.CreateDirectory(folder)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        owner.Dispose()
        IO.Directory.Delete(folder, True)
    End Sub

    Private Function fnPath(ByVal name As String) As String
        Return IO.Path.Combine(folder, name)
    End Function

    ' Two seconds of a loud, bright sine (left 0.6 at 440 Hz with 0.2 at 5 kHz, right 0.3 at 660 Hz),
    ' then one second at 0.005.
    Friend Shared Function fnProgramme() As Short()
        ' 3 s of stereo is 132300 Shorts.
        Dim s(3 * Rate * 2 - 1) As Short
        For i As Integer = 0 To 3 * Rate - 1
            Dim t As Double = i / Rate
            ' In the last second the gain brings the left side's 0.6 peak down to 0.005 of full
            ' scale.
            Dim gain As Double = If(i < 2 * Rate, 1.0, 0.005 / 0.6)
            ' The two left sines can sum to at most 0.8, so dividing by 0.8 and scaling by 0.6
            ' caps the left peak at 0.6. The scan test expects a left maximum of 0.55 to 0.62.
            s(i * 2) = CShort(32767 * gain * (0.6 * Math.Sin(2 * Math.PI * 440 * t) + 0.2 * Math.Sin(2 * Math.PI * 5000 * t)) / 0.8 * 0.6)
            s(i * 2 + 1) = CShort(32767 * gain * 0.3 * Math.Sin(2 * Math.PI * 660 * t))
        Next
        Return s
    End Function

    Friend Shared Sub fnWriteWav(ByVal path As String, ByVal samples() As Short)
        Dim writer As New clsWaveFileBuffer7
        writer.fnBuff_BufferPut(samples, path, 16, 2, Rate)
    End Sub

    ''' <summary>
    ''' info comes back holding the header that fnGetFileToRam read. The samples come from a
    ''' separate buffer read of the same path.
    ''' </summary>
    Friend Shared Function fnReadWav(ByVal path As String, ByRef info As modWaveFile7.udtWaveFileInformation) As Short()
        info = New modWaveFile7.udtWaveFileInformation
        info.hFilePath = path
        modWaveFile7.fnGetFileToRam(info)
        Return New clsWaveFileBuffer7().fnBuff_BufferGet(0, path, True)
    End Function

    ' RMS of one side (0 left, 1 right) between two times, as a fraction of full scale.
    Friend Shared Function fnRms(ByVal s() As Short, ByVal side As Integer, ByVal fromSec As Double, ByVal toSec As Double) As Double
        Dim sum As Double = 0
        Dim n As Integer = 0
        ' An index is the frame number times 2 plus the side, and Step 2 keeps to that side. For
        ' 0.5 s to 1.5 s on the left this runs from 22050 to 66149, which is 33075 samples. The
        ' end is clipped to the array length.
        For i As Integer = CInt(fromSec * Rate) * 2 + side To Math.Min(CInt(toSec * Rate) * 2, s.Length) - 1 Step 2
            sum += (s(i) / 32768.0) ^ 2
            n += 1
        Next
        ' Max(n, 1) makes an empty range give 0 instead of dividing by zero.
        Return Math.Sqrt(sum / Math.Max(n, 1))
    End Function

    Private Shared Function fnPeak(ByVal s() As Short, ByVal fromSec As Double, ByVal toSec As Double) As Double
        Dim peak As Integer = 0
        ' Unlike fnRms, this scans both sides together.
        For i As Integer = CInt(fromSec * Rate) * 2 To Math.Min(CInt(toSec * Rate) * 2, s.Length) - 1
            peak = Math.Max(peak, Math.Abs(CInt(s(i))))
        Next
        Return peak / 32768.0
    End Function

    <Fact>
    Public Sub ScanReportsFormatLevelsAndMapsAndFailsOnAMissingFile()
        Dim src As String = fnPath("scan.wav")
        fnWriteWav(src, fnProgramme())
        Dim rmsL(), rmsR(), ampL(), ampR() As Double
        Dim pipL(), pipR() As Integer
        Dim info As modWaveWrapper7.AudioInfo = modWaveWrapper7.fnWrap_WavefileScan(src, owner, progress, rmsL, rmsR, ampL, ampR, pipL, pipR)
        Assert.Equal(CShort(16), info.b_Bitdepth)
        Assert.Equal(CShort(2), info.c_Channels)
        Assert.Equal(Rate, info.d_Samplerate)
        Assert.InRange(info.g_Seconds, 2.99, 3.01)
        Assert.InRange(info.l_MaxAmplitudeLeft, 0.55, 0.62)
        Assert.InRange(info.m_MaxAmplitudeRight, 0.28, 0.31)
        Assert.True(info.i_NonZeroRmsLeft > info.j_NonZeroRmsRight)
        ' The right sine at 0.3 has an RMS of about 0.21 over the loud part, so the whole-file
        ' value must land at or below that.
        Assert.InRange(info.j_NonZeroRmsRight, 0.1, 0.22)
        Assert.True(UBound(rmsL) > 10)
        Assert.True(rmsL(0) > 0)

        ' A missing file is expected to return an AudioInfo with a sample rate of 0 rather than
        ' throw.
        Dim missing As modWaveWrapper7.AudioInfo = modWaveWrapper7.fnWrap_WavefileScan(fnPath("none.wav"), owner, progress, rmsL, rmsR, ampL, ampR, pipL, pipR)
        Assert.Equal(0, missing.d_Samplerate)
    End Sub

    ' Each effect the form dispatches to, with the arguments applyProcessing gives it, writes a WAV
    ' of the asked depth and channels and of the source's length, changed as that effect should.
    <Theory>
    <InlineData("Limit", 16, 2)>
    <InlineData("Boost", 24, 2)>
    <InlineData("Decrease", 16, 1)>
    <InlineData("Noisegate", 16, 2)>
    <InlineData("Target", 32, 2)>
    <InlineData("StereoWidth", 16, 2)>
    <InlineData("VolumeClip", 8, 2)>
    <InlineData("AnalogueTape", 16, 2)>
    <InlineData("Reverb", 16, 2)>
    <InlineData("VolumeDither", 16, 2)>
    Public Sub EachEffectWritesTheAskedFormatAndChangesTheSound(ByVal effect As String, ByVal depth As Short, ByVal channels As Short)
        Dim src As String = fnPath("src.wav")
        Dim dst As String = fnPath("dst.wav")
        Dim original() As Short = fnProgramme()
        fnWriteWav(src, original)
        ' MaxSensibleRmsDb is shared state. It is restored in Finally so that Boost's -3 cannot
        ' leak into other tests.
        Dim savedDb As Double = modWaveEffects7.MaxSensibleRmsDb
        Try
            Select Case effect
                Case "Limit" : modWaveWrapper7.fnWrap_VolumeLimit(owner, progress, src, 0, 0.3, dst, depth, channels, 15)
                Case "Boost"
                    modWaveEffects7.MaxSensibleRmsDb = -3
                    modWaveWrapper7.fnWrap_VolumeBoost(owner, progress, src, 0, 1.5, dst, depth, channels, 3)
                Case "Decrease" : modWaveWrapper7.fnWrap_VolumeDecrease(owner, progress, src, 0, 0.5, dst, depth, channels, 3)
                Case "Noisegate" : modWaveWrapper7.fnWrap_VolumeNoisegate(owner, progress, src, 0, 0.05, dst, depth, channels, 1)
                Case "Target" : modWaveWrapper7.fnWrap_VolumeTarget(owner, progress, src, 0, 0.1, dst, depth, channels, 0.618034)
                Case "StereoWidth" : modWaveWrapper7.fnWrap_StereoWidth(owner, progress, src, 120, 120, False, 0.1, dst, depth, channels, 45, False)
                Case "VolumeClip" : modWaveWrapper7.fnWrap_VolumeClip(owner, progress, src, 0, 0.9, dst, depth, channels, 15)
                Case "AnalogueTape" : modWaveWrapper7.fnWrap_AnalogueTape(owner, progress, src, 0, 0.9, dst, depth, channels, 15)
                Case "Reverb" : modWaveWrapper7.fnWrap_Reverb(owner, progress, src, 0, 0.9, 120, 120, False, dst, depth, channels, 30)
                Case "VolumeDither" : modWaveWrapper7.fnWrap_VolumeDither(owner, progress, src, 0, 0.5, dst, depth, channels, 15)
            End Select
        Finally
            modWaveEffects7.MaxSensibleRmsDb = savedDb
        End Try

        Dim info As modWaveFile7.udtWaveFileInformation
        Dim s() As Short = fnReadWav(dst, info)
        Assert.Equal(depth, info.cSignificantBitsPerSample)
        Assert.Equal(channels, info.aNumberOfChannels)
        Assert.InRange(info.eLengthInSeconds, 2.9, 3.01)

        Dim srcL As Double = fnRms(original, 0, 0.5, 1.5)
        Dim dstL As Double = fnRms(s, 0, 0.5, 1.5)
        Select Case effect
            Case "Limit"
                ' After a limit of 0.3, the loud part's peak must sit between 0.2 and 0.31.
                Assert.InRange(fnPeak(s, 0.5, 1.5), 0.2, 0.31)
            Case "Boost"
                ' A boost of 1.5 must raise the left RMS by a factor of 1.2 to 1.6 without
                ' reaching full scale anywhere.
                Assert.InRange(dstL / srcL, 1.2, 1.6)
                Assert.True(fnPeak(s, 0, 3) < 1)
            Case "Decrease"
                ' mono: the mean of both sides, halved
                Dim mono As Double = fnRms(original, 0, 0.5, 1.5) + fnRms(original, 1, 0.5, 1.5)
                Assert.InRange(dstL, 0.15 * mono, 0.35 * mono)
            Case "Noisegate"
                ' The loud part must pass the gate within 10 percent, while the quiet tail at 2.6
                ' to 2.9 s must drop below half.
                Assert.InRange(dstL / srcL, 0.9, 1.1)
                Assert.True(fnRms(s, 0, 2.6, 2.9) < 0.5 * fnRms(original, 0, 2.6, 2.9))
            Case "Target"
                ' A target of 0.1 must put the left RMS of the loud part between 0.07 and 0.13.
                Assert.InRange(fnRms(s, 0, 0.5, 1.5), 0.07, 0.13)
            Case "StereoWidth"
                Dim srcDiff, dstDiff As Double
                ' Here i counts frames through the second second. The total left-right difference
                ' must fall below 80 percent, which means the image was narrowed.
                For i As Integer = Rate To 2 * Rate - 1
                    srcDiff += Math.Abs(CInt(original(i * 2)) - original(i * 2 + 1))
                    dstDiff += Math.Abs(CInt(s(i * 2)) - s(i * 2 + 1))
                Next
                Assert.True(dstDiff < 0.8 * srcDiff)
            Case "Reverb"
                ' The window 2.05 to 2.5 s starts just after the loud part ends, so the reverb
                ' tail must more than double the quiet section's RMS.
                Assert.True(fnRms(s, 0, 2.05, 2.5) > 2 * fnRms(original, 0, 2.05, 2.5))
            Case "VolumeDither"
                Dim changed As Integer = 0
                ' Here i indexes Shorts, not frames, so this covers interleaved samples 22050 to
                ' 44099 (0.5 to 1 s). Each sample may move by up to 2000, and at least one must
                ' change.
                For i As Integer = Rate To 2 * Rate - 1
                    Assert.InRange(Math.Abs(CInt(s(i)) - original(i)), 0, 2000)
                    If s(i) <> original(i) Then changed += 1
                Next
                Assert.True(changed > 0)
            Case Else ' clipper, tape: the loud part is reshaped, not silenced
                Dim diff As Double = 0
                For i As Integer = Rate To 2 * Rate - 1
                    diff += Math.Abs(CInt(s(i)) - original(i))
                Next
                ' The mean change over those 22050 Shorts must exceed 200, while the left RMS must
                ' keep over 30 percent of the source.
                Assert.True(diff / Rate > 200)
                Assert.True(dstL > 0.3 * srcL)
        End Select
    End Sub

    <Fact>
    Public Sub SegmentCutsTheAskedSeconds()
        Dim src As String = fnPath("long.wav")
        fnWriteWav(src, fnProgramme())
        Dim dst As String = fnPath("seg.wav")
        ' A result of 1 s shows that the last two numbers are read as a start of 0.5 s and a
        ' length of 1.0 s, not an end time.
        modWaveWrapper7.fnWrap_FileSegment(owner, src, 0.5, 1.0, dst, 16, 2)
        Dim info As modWaveFile7.udtWaveFileInformation
        fnReadWav(dst, info)
        Assert.InRange(info.eLengthInSeconds, 0.999, 1.001)
    End Sub

    <Fact>
    Public Sub MixAddsTwoFilesByTheirWeightsMadeToSumToOne()
        Dim a As String = fnPath("a.wav")
        Dim b As String = fnPath("b.wav")
        Dim dst As String = fnPath("mix.wav")
        Dim sa() As Short = fnProgramme()
        Dim sb(sa.Length - 1) As Short
        For i As Integer = 0 To sb.Length - 1
            sb(i) = 10000
        Next
        fnWriteWav(a, sa)
        fnWriteWav(b, sb)
        ' The weights 0.5 and 0.25 are scaled to 2/3 and 1/3. The constant 10000 therefore
        ' contributes 3333, which is the expected value the loop checks within 40.
        modWaveWrapper7.fnWrap_FileMix(owner, progress, a, b, dst, 0.5, 0.25, 16, 2)
        Dim info As modWaveFile7.udtWaveFileInformation
        Dim s() As Short = fnReadWav(dst, info)
        Assert.InRange(info.eLengthInSeconds, 2.9, 3.01)
        ' Index Rate * 2 is frame 22050, so the check starts at 1 s.
        For i As Integer = Rate * 2 To Rate * 2 + 2000
            Assert.InRange(CInt(s(i)), CInt(sa(i) * 2 / 3 + 3333) - 40, CInt(sa(i) * 2 / 3 + 3333) + 40)
        Next
    End Sub

    <Fact>
    Public Sub EqualizerInsertWritesTonesAtTheAskedSeconds()
        Dim src As String = fnPath("plain.wav")
        Dim dst As String = fnPath("marked.wav")
        Dim original() As Short = fnProgramme()
        fnWriteWav(src, original)
        Dim seconds() As Integer = {1}
        modWaveWrapper7.fnWrap_EqualizerInsert(owner, progress, seconds, src, 882, 0.5, dst, 16, 2)
        Dim info As modWaveFile7.udtWaveFileInformation
        Dim s() As Short = fnReadWav(dst, info)
        Assert.InRange(info.eLengthInSeconds, 2.9, 3.01)
        Dim diffAt1, diffAfter As Double
        For i As Integer = CInt(0.9 * Rate) * 2 To CInt(1.1 * Rate) * 2
            diffAt1 += Math.Abs(CInt(s(i)) - original(i))
        Next
        For i As Integer = CInt(1.9 * Rate) * 2 To CInt(2.1 * Rate) * 2
            diffAfter += Math.Abs(CInt(s(i)) - original(i))
        Next
        ' The change around the one-second mark must be over 20 times the change around 2 s. The
        ' +1 keeps the bound above zero when nothing changed there.
        Assert.True(diffAt1 > 20 * (diffAfter + 1))
    End Sub

    <Fact>
    Public Sub RegistrationCheckAnswersUnregistered()
        ' Both arguments are expected to return False.
        Assert.False(modWaveWrapper7.fnWrap_IsMaxSoundPressure(False))
        Assert.False(modWaveWrapper7.fnWrap_IsMaxSoundPressure(True))
    End Sub

    ' The file is handed to the shell (stubs/explorer.exe on PATH), whatever the case of ".wav".
    <Fact>
    Public Sub PlayHandsAWaveOfAnyCaseToTheShell()
        fnWriteWav(fnPath("SONG.WAV"), fnProgramme())
        Assert.True(modWavePlay7.fnSoundPlay(fnPath("SONG.WAV")))
        ' The .txt path, which is never created, must give False.
        Assert.False(modWavePlay7.fnSoundPlay(fnPath("notes.txt")))
    End Sub

End Class
