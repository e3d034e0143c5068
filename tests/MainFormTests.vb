' frmMain's tests share the static level tables and one X display with the other tests.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' Tests of frmMain as its handlers drive it: open, measure, pick an effect and output, preview,
' process one file or a folder. Each test shows its own form under Xvfb; a timer closes every
' modal window the code opens (the demo notice on load, the messages after a run). Dialogs are
' skipped by handing the members what a dialog would answer.
Public Class MainFormTests
    Implements IDisposable

    Private Const Rate As Integer = 22050
    Private Const Flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance
    Private ReadOnly folder As String = Path.Combine(Path.GetTempPath(), "dms_main_" & Guid.NewGuid().ToString("N"))
    Private ReadOnly form As frmMain
    Private WithEvents closer As New Timer With {.Interval = 100}
    Private shown As Integer
    Private cancelDuringRun, wrappersCancelled As Boolean

    Public Sub New()
        Directory.CreateDirectory(folder)
        closer.Start()
        form = New frmMain
        form.Show() ' frmMain_Load: the demo notice, the player, the defaults
        ' Each repaint of the bar inside the scans' DoEvents costs Mono ~13 ms (1.5 s a file).
        form.prgFileProcess.Visible = False
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        form.Close()
        closer.Dispose()
        Directory.Delete(folder, True)
    End Sub

    ' Under Mono a MessageBox is a modal Form (MessageBox+MessageBoxForm); closing it answers Cancel.
    Private Sub closer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles closer.Tick
        ' While a run goes on cmdProcess is hidden and the user can reach cmdCancel beneath it.
        If cancelDuringRun AndAlso Not form.cmdProcess.Visible Then
            form.cmdCancel.PerformClick()
            wrappersCancelled = modWaveWrapper7.fnWrap_IsCancelled_Get()
        End If
        For Each f As Form In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Modal).ToArray()
            f.Close()
            shown += 1
        Next
    End Sub

    Private Function fnField(ByVal name As String) As Object
        Return GetType(frmMain).GetField(name, Flags).GetValue(form)
    End Function

    Private Function fnRun(ByVal name As String, ParamArray args() As Object) As Object
        Return GetType(frmMain).GetMethod(name, Flags).Invoke(form, args)
    End Function

    ' What cmdOpenFile_Click does with the dialog's answer: AssignOpenFile (its label change runs
    ' doDetection), then a save name beside the source.
    Private Sub fnOpen(ByVal name As String, Optional ByVal depth As Short = 16, Optional ByVal channels As Short = 2, Optional ByVal samples() As Short = Nothing)
        Dim src As String = Path.Combine(folder, name)
        If samples Is Nothing Then samples = WaveWrapperTests.fnProgramme()
        Call New clsWaveFileBuffer7().fnBuff_BufferPut(samples, src, depth, channels, Rate)
        fnRun("AssignOpenFile", src)
        fnRun("AssignSaveFileAs", src)
    End Sub

    ' What cmdProcess_Click does with the chosen settings, saving to out.wav; the output's samples.
    Private Function fnProcess(Optional ByRef info As modWaveFile7.udtWaveFileInformation = Nothing) As Short()
        Dim dst As String = Path.Combine(folder, "out.wav")
        fnRun("AssignSaveFileAs", dst)
        form.cmdProcess.PerformClick()
        Return WaveWrapperTests.fnReadWav(dst, info)
    End Function

    ' Left a 440 Hz sine of peak 0.5, right a 660 Hz sine of peak 0.25, both under a gain of time.
    Private Shared Function fnSines(ByVal seconds As Integer, ByVal gain As Func(Of Double, Double)) As Short()
        Dim s(seconds * Rate * 2 - 1) As Short
        For i As Integer = 0 To seconds * Rate - 1
            Dim t As Double = i / Rate
            s(i * 2) = CShort(32767 * gain(t) * 0.5 * Math.Sin(2 * Math.PI * 440 * t))
            s(i * 2 + 1) = CShort(32767 * gain(t) * 0.25 * Math.Sin(2 * Math.PI * 660 * t))
        Next
        Return s
    End Function

    Private Shared Function fnPeak(ByVal s() As Short, ByVal toSec As Double) As Double
        Return s.Take(CInt(toSec * Rate) * 2).Max(Function(x) Math.Abs(CInt(x))) / 32768.0
    End Function

    <Fact>
    Public Sub OpeningAWavFillsTheDetailsAndSetsTheSliderRange()
        form.radInterfaceLimiter.Checked = True
        Assert.Equal(0, form.trkParam.Minimum)
        fnOpen("song.wav")
        Assert.Equal("16 bits", form.labDetBitdepth.Text)
        Assert.Equal("Stereo", form.labDetChannels.Text)
        Assert.Equal("22050 hz", form.labDetRate.Text)
        Assert.Equal("0:00:03.0000", form.labDetLength.Text)
        Assert.Matches("^Left: -11\.\d\d dB = 27\.\d\d %$", form.labDetRmsLeft.Text)
        Assert.Matches("^Right: -15\.\d\d dB = 17\.\d\d %$", form.labDetRmsRight.Text)
        ' The limiter's floor is now the louder side's RMS, 0.27: 100 steps from 38.
        Assert.InRange(form.trkParam.Minimum, 36, 40)
        Assert.Equal(100, form.trkParam.Maximum - form.trkParam.Minimum)
        ' Saving over the source is refused: a stamped name beside it is proposed.
        Assert.StartsWith(Path.Combine(folder, "song_"), CType(fnField("arrayPathSave"), String())(0))
    End Sub

    <Theory>
    <InlineData("radInterfaceLimiter", "fraIfaceLimit", 0.273, 0.999)>
    <InlineData("radInterfaceAmp", "fraIfaceAmp", 0.001, 1.0)>
    <InlineData("radInterfaceRMS", "fraIfaceRMS", 0.001, 1.0)>
    <InlineData("radInterfaceExpander", "fraIfaceNoise", 0.001, 0.0056)>
    <InlineData("radInterfaceTapeSim", "fraIfaceWarmth", 0.001, 0.999)>
    <InlineData("radInterfaceWidth", "fraIfaceWidth", 0.001, 0.999)>
    <InlineData("radInterfaceReverb", "fraIfaceReverb", 0.001, 0.999)>
    <InlineData("radInterfaceClipper", "fraIfaceClipper", 0.001, 0.999)>
    <InlineData("radInterfaceDither", "fraIfaceDither", 0.001, 0.999)>
    Public Sub EachInterfaceShowsItsFrameAndRange(ByVal radio As String, ByVal frame As String, ByVal min As Double, ByVal max As Double)
        fnOpen("song.wav")
        CType(form.Controls.Find(radio, True)(0), RadioButton).Checked = True
        For Each name As String In {"Limit", "Amp", "RMS", "Noise", "Warmth", "Width", "Reverb", "Clipper", "Dither"}
            Assert.Equal("fraIface" & name = frame, form.Controls.Find("fraIface" & name, True)(0).Visible)
        Next
        ' Limiter floor: the louder RMS; gate ceiling: twice the louder noise RMS; amp and RMS end
        ' at 1, as the demo allows no level above -96 dB (MaxSensibleRmsDb).
        Assert.Equal(min, CDbl(fnField("DestinationParameterMin")), 3)
        Assert.Equal(max, CDbl(fnField("DestinationParameterMax")), 3)
        Assert.Equal(100, form.trkParam.Maximum - form.trkParam.Minimum)
    End Sub

    ' The source is 24-bit mono, so "as the source" differs from the default 16-bit stereo.
    <Theory>
    <InlineData("radOutBit08dither", "radOutCh2", 4, 2)>
    <InlineData("radOutBit08", "radOutCh1", 8, 1)>
    <InlineData("radOutBit16", "radOutChSrc", 16, 1)>
    <InlineData("radOutBit24", "radOutCh2", 24, 2)>
    <InlineData("radOutBit32", "radOutCh1", 32, 1)>
    <InlineData("radOutBitSrc", "radOutChSrc", 24, 1)>
    Public Sub OutputDepthAndChannelsFollowTheRadios(ByVal depthRadio As String, ByVal channelRadio As String, ByVal depth As Short, ByVal channels As Short)
        fnOpen("mono24.wav", 24, 1)
        CType(form.Controls.Find(depthRadio, True)(0), RadioButton).Checked = True
        CType(form.Controls.Find(channelRadio, True)(0), RadioButton).Checked = True
        fnRun("setDstBitdepth")
        fnRun("setDstChannels")
        Assert.Equal(depth, CShort(fnField("DestinationBitdepth")))
        Assert.Equal(channels, CShort(fnField("DestinationChannels")))
    End Sub

    ' The clipper's range is 0.001..0.999 on 0..100; below the floor the parameter is held at it.
    <Theory>
    <InlineData(50, 0.499, "49.90%", "-6.04dB")>
    <InlineData(0, 0.001, "0.10%", "-60.00dB")>
    Public Sub SliderPositionGivesTheParameterAndItsLabels(ByVal position As Integer, ByVal parameter As Double, ByVal pcent As String, ByVal db As String)
        form.radInterfaceClipper.Checked = True
        form.trkParam.Value = position
        fnRun("trkParam_Scroll", form.trkParam, EventArgs.Empty)
        Assert.Equal(parameter, CDbl(fnField("DestinationParameter")), 3)
        Assert.Equal(pcent, form.labEffParamPcent.Text)
        Assert.Equal(db, form.labEffParamDb.Text)
    End Sub

    <Fact>
    Public Sub ProcessingOneFileWritesTheChosenFormatWithTheEffect()
        fnOpen("song.wav")
        form.radInterfaceLimiter.Checked = True
        form.radOutBit24.Checked = True
        form.radOutCh1.Checked = True
        form.trkParam.Value = form.trkParam.Minimum ' the ceiling at the source's RMS, 0.27
        fnRun("trkParam_Scroll", form.trkParam, EventArgs.Empty)
        Dim info As modWaveFile7.udtWaveFileInformation
        Dim s() As Short = fnProcess(info)
        Assert.Equal(CShort(24), info.cSignificantBitsPerSample)
        Assert.Equal(CShort(1), info.aNumberOfChannels)
        Assert.InRange(info.eLengthInSeconds, 2.99, 3.01)
        Assert.InRange(fnPeak(s, 2), 0.2, 0.29) ' the mono mix peaks at 0.43 unlimited
    End Sub

    ' The reverb works on both channels (the form forces Both for it): most samples of each side
    ' of the output differ from the source.
    <Fact>
    Public Sub ReverbChangesBothChannels()
        fnOpen("song.wav")
        form.radInterfaceReverb.Checked = True
        Dim s() As Short = fnProcess()
        Dim src() As Short = WaveWrapperTests.fnProgramme()
        For side As Integer = 0 To 1
            Dim changed As Integer = Enumerable.Range(0, s.Length \ 2).Count(Function(i) s(2 * i + side) <> src(2 * i + side))
            Assert.InRange(changed, s.Length \ 4, s.Length \ 2)
        Next
    End Sub

    ' The gate's range ends at twice the noise floor, the quietest sounding block; choosing it
    ' applies Type II (83%). A floor between loud passages is gated (wholly where no 1 s chunk
    ' overlaps the loud ones, away from the demo's marker tone); a swell with no silence, whose
    ' quietest blocks (0.11 RMS) lie well below its tenth percentile (0.18), keeps sounding.
    <Fact>
    Public Sub NoiseGateQuietensTheFloorAndLeavesASwellSounding()
        fnOpen("floor.wav", samples:=fnSines(5, Function(t) If(t >= 1 And t < 4, 0.01, 1)))
        form.radInterfaceExpander.Checked = True
        Dim s() As Short = fnProcess()
        Assert.Equal(0.0, WaveWrapperTests.fnRms(s, 0, 1.5, 2.5) + WaveWrapperTests.fnRms(s, 1, 1.5, 2.5))
        Assert.InRange(WaveWrapperTests.fnRms(s, 0, 0, 1), 0.3, 0.4)
        Assert.InRange(WaveWrapperTests.fnRms(s, 1, 4, 5), 0.15, 0.2)

        fnOpen("swell.wav", samples:=fnSines(5, Function(t) 0.2 + 0.8 * Math.Sqrt(Math.Abs(Math.Sin(Math.PI * t / 2.5)))))
        form.cmdGimbleType2.PerformClick() ' the gate is still chosen: its preset again
        s = fnProcess()
        Assert.InRange(WaveWrapperTests.fnRms(s, 0, 0, 5), 0.15, 0.4)
        Assert.InRange(WaveWrapperTests.fnRms(s, 1, 0, 5), 0.07, 0.2)
    End Sub

    <Fact>
    Public Sub BatchMirrorsTheTreeUnderTheDestinationAndLeavesTheSourceAlone()
        Dim src As String = Path.Combine(folder, "Source")
        Dim dst As String = Path.Combine(folder, "Out")
        Directory.CreateDirectory(Path.Combine(src, "Sub"))
        Directory.CreateDirectory(Path.Combine(src, "Docs"))
        Directory.CreateDirectory(dst)
        Dim names() As String = {"a.wav", Path.Combine("Sub", "b.wav"), Path.Combine("Docs", "notes.txt")}
        WaveWrapperTests.fnWriteWav(Path.Combine(src, names(0)), WaveWrapperTests.fnProgramme())
        WaveWrapperTests.fnWriteWav(Path.Combine(src, names(1)), WaveWrapperTests.fnProgramme())
        File.WriteAllText(Path.Combine(src, names(2)), "liner notes")
        Dim before As Byte()() = names.Select(Function(n) File.ReadAllBytes(Path.Combine(src, n))).ToArray()

        form.radFileBatch.Checked = True
        form.chkBatchSubs.Checked = True
        form.radInterfaceLimiter.Checked = True
        form.radOutBit08.Checked = True
        GetType(frmMain).GetField("folPathOpen", Flags).SetValue(form, src)
        GetType(frmMain).GetField("folPathSave", Flags).SetValue(form, dst)
        fnRun("cmdProcess_Click", form.cmdProcess, EventArgs.Empty)

        For i As Integer = 0 To 2
            Assert.Equal(before(i), File.ReadAllBytes(Path.Combine(src, names(i))))
        Next
        Assert.Equal(3, Directory.GetFiles(src, "*", SearchOption.AllDirectories).Length)
        For Each wav As String In names.Take(2)
            Dim info As modWaveFile7.udtWaveFileInformation
            WaveWrapperTests.fnReadWav(Path.Combine(dst, "Source", wav), info)
            Assert.Equal(CShort(8), info.cSignificantBitsPerSample)
            Assert.Equal(CShort(2), info.aNumberOfChannels)
            Assert.InRange(info.eLengthInSeconds, 2.99, 3.01)
        Next
        Assert.Equal("liner notes", File.ReadAllText(Path.Combine(dst, "Source", names(2))))
        Assert.Equal(2, shown) ' the demo notice and "done": no folder-copy failure
    End Sub

    <Fact>
    Public Sub PreviewBuildsFourClipsAndTheMixFollowsTheSlider()
        fnOpen("song.wav")
        form.radInterfaceLimiter.Checked = True ' Type II preset: 83% of the slider
        form.cmdPreviewPlay.PerformClick() ' buildGenerics, then buildPreviews and initPreviews
        Dim clips As Short()() = {"tmpWavSrcSegment", "tmpWavDst1", "tmpWavDst2", "tmpWavDst3"}.Select(Function(n) WaveWrapperTests.fnReadWav(CStr(fnField(n)), Nothing)).ToArray()
        Assert.All(clips, Sub(c) Assert.InRange(c.Length, 2 * Rate * 2, 3 * Rate * 2))
        Assert.InRange(fnPeak(clips(1), 2), 0.2, 0.29) ' min: limited at the source's RMS
        Assert.InRange(fnPeak(clips(3), 2), 0.55, 0.62) ' max: limited at 0.999

        Dim player As WaveGenix.AudioPlayer = CType(fnField("wgMixer"), WaveGenix.AudioPlayer)
        Dim tracks() As Integer = {"Bypass", "EffMin", "EffMed", "EffMax"}.Select(Function(n) CInt(fnField("wgMixTrackIndex" & n))).ToArray()
        Dim volumes As Func(Of Double()) = Function() tracks.Select(Function(t) Math.Round(player.AudioSettingsVolumeGet(t), 2)).ToArray()
        Assert.True(player.AudioStatusIsPlaying(-1))
        Assert.Equal({0, 1, 2, 3}, tracks)
        Assert.Equal({0.0, 0.0, 0.34, 0.66}, volumes())
        ' The user drags the gimble's slider to the bottom and lets go.
        form.trkVerticalB.Value = form.trkVerticalB.Minimum
        fnRun("trkVerticalB_Scroll", form.trkVerticalB, EventArgs.Empty)
        fnRun("trkVerticalB_MouseUp", form.trkVerticalB, New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0))
        Assert.Equal(form.trkParam.Minimum, form.trkParam.Value)
        Assert.Equal({0.0, 1.0, 0.0, 0.0}, volumes())
        form.chkBypass.Checked = True
        Assert.Equal({1.0, 0.0, 0.0, 0.0}, volumes())
    End Sub

    ' A preview that could not be made is made on the next Play; Play waits on no preview that
    ' cannot start (the emergency brake gives up only after 15 s).
    <Fact>
    Public Sub PlayRetriesAFailedPreviewAndWaitsOnNone()
        fnOpen("song.wav")
        Dim src As String = Path.Combine(folder, "song.wav")
        Dim clock As Diagnostics.Stopwatch = Diagnostics.Stopwatch.StartNew()
        File.Move(src, src & ".away") ' the source is gone for a moment
        form.cmdPreviewPlay.PerformClick()
        File.Move(src & ".away", src)
        form.cmdPreviewPlay.PerformClick()
        Assert.True(CType(fnField("wgMixer"), WaveGenix.AudioPlayer).AudioStatusIsPlaying(-1))
        form.radFileBatch.Checked = True ' no preview in batch mode
        form.cmdPreviewStop.PerformClick()
        form.cmdPreviewPlay.PerformClick()
        Assert.InRange(clock.ElapsedMilliseconds, 0, 10000)
    End Sub

    <Fact>
    Public Sub TypePresetMovesTheSliderAndBringsTheGimbleParameterAndLabelIntoStep()
        form.radInterfaceClipper.Checked = True
        form.cmdGimbleType1.PerformClick()
        Dim gimbleAtTypeI As Integer = form.trkVerticalB.Value
        form.cmdGimbleType2.PerformClick()
        Assert.Equal(83, form.trkParam.Value)
        Assert.NotEqual(gimbleAtTypeI, form.trkVerticalB.Value)
        Dim parameter As Double = CDbl(fnField("DestinationParameter"))
        Assert.InRange(parameter, 0.82, 0.84)
        Assert.Equal(FormatNumber(100 * parameter, 2) & "%", form.labEffParamPcent.Text)
    End Sub

    <Fact>
    Public Sub CancelStopsABatchBeforeAnyFurtherOutput()
        Dim src As String = Path.Combine(folder, "Source")
        Dim dst As String = Path.Combine(folder, "Out")
        Directory.CreateDirectory(dst)
        Directory.CreateDirectory(src)
        For Each name As String In {"a.wav", "b.wav"}
            WaveWrapperTests.fnWriteWav(Path.Combine(src, name), WaveWrapperTests.fnProgramme())
        Next
        File.WriteAllText(Path.Combine(src, "notes.txt"), "liner notes")
        form.radFileBatch.Checked = True
        form.radInterfaceReverb.Checked = True
        GetType(frmMain).GetField("folPathOpen", Flags).SetValue(form, src)
        GetType(frmMain).GetField("folPathSave", Flags).SetValue(form, dst)
        cancelDuringRun = True
        fnRun("cmdProcess_Click", form.cmdProcess, EventArgs.Empty)
        Assert.True(CBool(fnField("userCancel")))
        Assert.True(wrappersCancelled)
        Assert.Empty(Directory.GetFiles(dst, "*", SearchOption.AllDirectories))
        Assert.Equal(3, Directory.GetFiles(src).Length)
    End Sub

    ' The right button shows a control's help in the tool tip; the left button shows nothing.
    <Fact>
    Public Sub HelpShowsOnTheRightButtonOnly()
        Dim tip As ToolTip = CType(fnField("toolTipMain"), ToolTip)
        Dim tipWindow As Control = CType(GetType(ToolTip).GetField("tooltip_window", Flags).GetValue(tip), Control)
        fnRun("labDetBitdepth_MouseDown", form.labDetBitdepth, New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0))
        Assert.DoesNotContain("bit depth", tipWindow.Text)
        fnRun("labDetBitdepth_MouseDown", form.labDetBitdepth, New MouseEventArgs(MouseButtons.Right, 1, 0, 0, 0))
        Assert.Contains("Source bit depth", tipWindow.Text)
        Assert.True(tipWindow.Visible)
    End Sub

End Class
