' Tests of the WAV file module: writing, reading back, refusing what is not a WAV, time text.
Public Class WaveFileTests

    <Fact>
    Public Sub WrittenWavReadsBackWithSameFormatAndBytes()
        Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), "dms_wavefile_" & Guid.NewGuid().ToString("N") & ".wav")
        Try
            ' The pattern (i * 7) Mod 256 makes neighbouring bytes differ, so a shifted or
            ' reordered read would fail the byte comparison.
            Dim audio(3999) As Byte
            For i As Integer = 0 To audio.Length - 1
                audio(i) = CByte((i * 7) Mod 256)
            Next
            Dim info As New modWaveFile7.udtWaveFileInformation
            info.aNumberOfChannels = 2
            info.bSampleRate = 22050
            info.cSignificantBitsPerSample = 16
            info.hFilePath = path
            Assert.True(modWaveFile7.fnPutRamToFile(audio, info, True))

            Dim back As New modWaveFile7.udtWaveFileInformation
            back.hFilePath = path
            Dim read() As Byte = modWaveFile7.fnGetFileToRam(back)
            Assert.Equal(CShort(2), back.aNumberOfChannels)
            Assert.Equal(22050, back.bSampleRate)
            Assert.Equal(CShort(16), back.cSignificantBitsPerSample)
            Assert.Equal(4000, back.gTotalAudioBytes)
            ' 4000 bytes at 2 bytes per 16-bit sample gives 2000. The count covers the samples of
            ' both channels, not the 1000 frames.
            Assert.Equal(2000, back.dNumberOfSamples)
            Assert.Equal(audio, read)
            Assert.Equal(audio.Take(100), modWaveFile7.fnGetFileToRam(back, -1, 100)) ' from the start to byte 100
        Finally
            IO.File.Delete(path)
        End Try
    End Sub

    <Fact>
    Public Sub FileThatIsNotWavGivesOneElementFailure()
        ' GetTempFileName leaves an empty file. The 200 "x" characters make it long enough for a
        ' header while lacking the RIFF tag a WAV starts with.
        Dim path As String = IO.Path.GetTempFileName()
        Try
            IO.File.WriteAllText(path, New String("x"c, 200))
            Dim info As New modWaveFile7.udtWaveFileInformation
            info.hFilePath = path
            Dim read() As Byte = modWaveFile7.fnGetFileToRam(info)
            ' Failure is reported as a one-element array (UBound 0), not Nothing or an empty
            ' array, with zero audio bytes.
            Assert.Equal(0, UBound(read))
            Assert.Equal(0, info.gTotalAudioBytes)
        Finally
            IO.File.Delete(path)
        End Try
    End Sub

    <Fact>
    Public Sub FormatTimeShowsHoursMinutesSecondsAndFraction()
        ' 3725.5 s is 1 h, 2 min and 5.5 s. Minutes and seconds are padded to two digits, and the
        ' fraction is shown to four places.
        Assert.Equal("1:02:05.5000", modWaveFile7.fnFormatTime(3725.5))
        Assert.Equal("0:00:00.0000", modWaveFile7.fnFormatTime(0))
    End Sub

End Class
