' Tests of clsWaveFileBuffer7 with modWaveConvert7: samples written at each depth and read back.
Public Class WaveFileBufferTests

    ''' <summary>
    ''' Each call builds a new name from a GUID in "N" form (32 hex digits, no dashes), so tests
    ''' running side by side never share a file.
    ''' </summary>
    Private Shared Function fnTempWav() As String
        Return IO.Path.Combine(IO.Path.GetTempPath(), "dms_buffer_" & Guid.NewGuid().ToString("N") & ".wav")
    End Function

    ' 4800 stereo frames of two different sines: 19200 bytes at 16 bits, a whole number of 96-byte blocks.
    Private Shared Function fnStereoSines() As Short()
        ' The array is interleaved, with left at even indexes and right at odd ones. Both peaks
        ' (20000 and 12000) fit in a Short, so CShort cannot overflow.
        Dim s(9599) As Short
        For i As Integer = 0 To 4799
            s(i * 2) = CShort(20000 * Math.Sin(i * 0.05))
            s(i * 2 + 1) = CShort(-12000 * Math.Sin(i * 0.013))
        Next
        Return s
    End Function

    ''' <summary>
    ''' Writes at the given depth and channel count at 44100 Hz, checks the stored header, then
    ''' reads every sample back as Shorts. The Finally deletes the temp file even when an assertion
    ''' fails.
    ''' </summary>
    Private Shared Function fnRoundTrip(ByVal samples() As Short, ByVal bits As Short, ByVal channels As Short) As Short()
        Dim path As String = fnTempWav()
        Try
            Dim writer As New clsWaveFileBuffer7
            Assert.True(writer.fnBuff_BufferPut(samples, path, bits, channels, 44100) > 0)
            Dim back As New modWaveFile7.udtWaveFileInformation
            back.hFilePath = path
            modWaveFile7.fnGetFileToRam(back)
            ' Depths below 8 are expected to be stored as 8-bit files; the 4-bit call in the
            ' dither test relies on this.
            Assert.Equal(CShort(If(bits < 8, 8, bits)), back.cSignificantBitsPerSample)
            Assert.Equal(channels, back.aNumberOfChannels)
            Dim reader As New clsWaveFileBuffer7
            Return reader.fnBuff_BufferGet(0, path, True)
        Finally
            IO.File.Delete(path)
        End Try
    End Function

    <Fact>
    Public Sub SixteenBitStereoReadsBackEqual()
        Dim s() As Short = fnStereoSines()
        Assert.Equal(s, fnRoundTrip(s, 16, 2))
    End Sub

    ''' <summary>
    ''' The step is the largest expected error in 16-bit units: 256 for 8-bit (one step of the top
    ''' byte), 0 for 24 and 32 bits, and 1 for 16-bit mono, where the mean can round.
    ''' </summary>
    <Theory>
    <InlineData(8, 2, 256)>
    <InlineData(24, 2, 0)>
    <InlineData(32, 2, 0)>
    <InlineData(16, 1, 1)>
    <InlineData(8, 1, 256)>
    Public Sub OtherDepthsAndMonoReadBackWithinOneStep(ByVal bits As Short, ByVal channels As Short, ByVal stepSize As Integer)
        Dim s() As Short = fnStereoSines()
        Dim back() As Short = fnRoundTrip(s, bits, channels)
        Assert.Equal(s.Length, back.Length)
        For i As Integer = 0 To s.Length - 1
            Dim expected As Integer = s(i)
            ' A mono file is expected to read back at the stereo length, with both sides equal to
            ' the frame's mean. For example, i = 3 uses indexes 2 and 3; left 100 and right 51
            ' give 151 \ 2 = 75.
            If channels = 1 Then expected = (CInt(s(i - (i Mod 2))) + CInt(s(i - (i Mod 2) + 1))) \ 2
            Assert.InRange(CInt(back(i)), expected - stepSize, expected + stepSize)
        Next
    End Sub

    <Fact>
    Public Sub DitheredEightBitDiffersFromPlainByAtMostTwoSteps()
        Dim s() As Short = fnStereoSines()
        Dim plain() As Short = fnRoundTrip(s, 8, 2)
        ' Asking for 4 bits gives an 8-bit file with dither. Each sample may stray up to 512 (two
        ' 8-bit steps) from the plain result, and at least one sample must differ.
        Dim dithered() As Short = fnRoundTrip(s, 4, 2)
        Dim differs As Boolean = False
        For i As Integer = 0 To s.Length - 1
            Assert.InRange(Math.Abs(CInt(dithered(i)) - CInt(plain(i))), 0, 512)
            If dithered(i) <> plain(i) Then differs = True
        Next
        Assert.True(differs)
    End Sub

    <Fact>
    Public Sub MixedReadWalksTheWholeFileInHalfOverlappingChunks()
        Dim path As String = fnTempWav()
        Dim copy As String = fnTempWav()
        Try
            ' That is 44100 frames of two Shorts each.
            Dim s(88199) As Short  ' one second of stereo at 44100 Hz
            For i As Integer = 0 To s.Length - 1
                s(i) = CShort(8000 * Math.Sin(i * 0.01))
            Next
            Dim writer As New clsWaveFileBuffer7
            writer.fnBuff_BufferPut(s, path, 16, 2, 44100)
            Dim reader As New clsWaveFileBuffer7
            Dim mixer As New clsWaveFileBuffer7
            ' With 0.1 s chunks and half overlap, one second yields about 20 chunks, hence the
            ' accepted range of 19 to 22.
            reader.fnBuff_BufferSeconds_Set(0.1)
            mixer.fnBuff_BufferSeconds_Set(0.1)
            Dim progress As Double = 0
            Dim chunks As Integer = 0
            ' The loop ends only because fnBuff_BufferGet_Mix moves progress toward 1. A chunk is
            ' counted and written only once progress has left 0.
            While progress < 1
                Dim chunk() As Short = reader.fnBuff_BufferGet_Mix(progress, path)
                If progress > 0 Then
                    chunks += 1
                    mixer.fnBuff_BufferPut_Mix(chunk, copy, 16, 2, 44100)
                End If
            End While
            Assert.InRange(chunks, 19, 22)
            Dim info As New modWaveFile7.udtWaveFileInformation
            info.hFilePath = copy
            modWaveFile7.fnGetFileToRam(info)
            ' The copy may fall short by at most 4410 Shorts, which is 2205 frames or 0.05 s of
            ' stereo.
            Assert.InRange(info.dNumberOfSamples, s.Length - 4410, s.Length)
        Finally
            IO.File.Delete(path)
            IO.File.Delete(copy)
        End Try
    End Sub

End Class
