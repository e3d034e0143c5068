''' <summary>
''' Streams audio from one wave file to another in blocks of 16-bit samples, either back to back
''' (fnBuff_BufferGet with fnBuff_BufferPut) or as half-overlapping blocks that are windowed and
''' overlap-added on output (the _Mix pair). The caller drives a reader by calling it repeatedly and
''' passing ProgressPercent back ByRef. A value of zero or less forces the file to be reopened, and
''' reading ends when ProgressPercent comes back as 1 with a one-element array. The read and write
''' descriptors, read position, block size and the reserve of the previous windowed block are fields
''' kept between calls, so one instance serves one read stream and one write stream at a time.
''' fnBuff_FileToFile copies a time slice of a file on its own, using local descriptors.
''' </summary>
Public Class clsWaveFileBuffer7
    ''' <summary>
    ''' Block length in seconds, shared by all readers. The readers may shrink it to fit a short
    ''' file, and it stays shrunk for later files.
    ''' </summary>
    Private bufferSeconds As Double
    Private infoOpen As modWaveFile7.udtWaveFileInformation
    Private infoSave As modWaveFile7.udtWaveFileInformation
    Private infoBitdepthRead As modWaveConvert7.enuBitDepth
    Private infoChannelsRead As modWaveConvert7.enuChannels
    Private infoBitdepthWrite As modWaveConvert7.enuBitDepth
    Private infoChannelsWrite As modWaveConvert7.enuChannels
    ''' <summary>
    ''' Byte positions of the current read, the block size in bytes and the number of blocks the
    ''' file was split into; all are kept between calls so each call continues where the last
    ''' stopped.
    ''' </summary>
    Private posReadFromA, posReadToA, buffSizeRead, buffersRead As Int32
    Private buffReadBytesA() As Byte
    ''' <summary>
    ''' Hanning-windowed copy of the previous block given to fnBuff_BufferPut_Mix, whose second half
    ''' is added to the next block's first half.
    ''' </summary>
    Private buffReserveShortA() As Int16
    ''' <summary>
    ''' Raw second half of the last full-size block, written unwindowed if the final block is too
    ''' short to overlap.
    ''' </summary>
    Private buffSecondHalf() As Int16
    Private buffReadShortA(), buffReadShortB() As Int16
    Private buffWriteBytes() As Byte
    Private buffMixShortAB() As Int16
    ''' <summary>
    ''' A non-positive value jumps to the handler and falls back to the default, so a request of 0
    ''' or -3 leaves bufferSeconds at 10.
    ''' </summary>
    Public Sub fnBuff_BufferSeconds_Set(Optional ByVal NewValue As Double = 10)
        On Error GoTo ErrorHandler
        If NewValue <= 0 Then GoTo ErrorHandler
        bufferSeconds = NewValue
        Exit Sub
ErrorHandler:
        On Error Resume Next
        bufferSeconds = 10
    End Sub
    Public Function fnBuff_BufferSeconds_Get() As Double
        On Error GoTo ErrorHandler
        ' Zero until one of the setters or readers has run; the readers treat a non-positive value
        ' as a request for the default.
        Return bufferSeconds
ErrorHandler:
        On Error Resume Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Returns 16-bit interleaved samples for the next block, advancing by half a block each call
    ''' so consecutive blocks overlap by 50%, which is what fnBuff_BufferPut_Mix expects.
    ''' </summary>
    Public Function fnBuff_BufferGet_Mix(Optional ByRef ProgressPercent As Double = Nothing, Optional ByVal PathOpen As String = "") As Int16()
        On Error GoTo ErrorHandler
        If bufferSeconds <= 0 Then fnBuff_BufferSeconds_Set()
        ' Passing zero or less clears the stored path so the check below reopens the file and
        ' restarts from the beginning.
        If ProgressPercent <= 0 Then infoOpen.hFilePath = ""
        If PathOpen <> "" Then
            If PathOpen <> infoOpen.hFilePath Then
                ProgressPercent = 0
                infoOpen.hFilePath = PathOpen
                ' The following lines read the length, byte count, channels and bit depth from
                ' infoOpen, so this call is relied on to fill them before any audio is read.
                buffReadBytesA = modWaveFile7.fnGetFileToRam(infoOpen, 0, 0, False)
                ' Capping the block at a third of the file guarantees at least three overlapping
                ' blocks; e.g. for a 12 s file the block becomes 4 s and buffersRead rounds to 3.
                If bufferSeconds > infoOpen.eLengthInSeconds / 3 Then bufferSeconds = infoOpen.eLengthInSeconds / 3
                buffersRead = Math.Round(infoOpen.eLengthInSeconds / bufferSeconds, 0)
                If buffersRead < 1 Then buffersRead = 1
                ' Block sizes are whole multiples of 96 bytes, which divides evenly by every frame
                ' size the readers accept (1 to 4 bytes per sample, one or two channels), so
                ' blocks never split a frame. E.g. 1,000,000 bytes in 10 blocks gives 1041*96 =
                ' 99,936, and since 10 of those fall short it becomes 1042*96 = 100,032.
                buffSizeRead = (infoOpen.gTotalAudioBytes \ buffersRead \ 96) * 96
                If (buffSizeRead * buffersRead) < infoOpen.gTotalAudioBytes Then
                    buffSizeRead = (infoOpen.gTotalAudioBytes \ buffersRead \ 96 + 1) * 96
                End If
                If (buffersRead * buffSizeRead) = infoOpen.gTotalAudioBytes Then buffSizeRead -= 96
                ' Set half a block before position 1 so the step below makes the first read start
                ' at 1; with 100,032-byte blocks later reads start at 50,017, 100,033, and so on.
                posReadFromA = 1 - (buffSizeRead \ 2)
                If buffSizeRead < 96 Then GoTo ErrorHandler

                Select Case infoOpen.aNumberOfChannels
                    Case 1 : infoChannelsRead = modWaveConvert7.enuChannels.a_Mono
                    Case 2 : infoChannelsRead = modWaveConvert7.enuChannels.b_Stereo
                    Case Else : GoTo ErrorHandler
                End Select
                Select Case infoOpen.cSignificantBitsPerSample
                    Case 8 : infoBitdepthRead = modWaveConvert7.enuBitDepth.a_08_Bit
                    Case 16 : infoBitdepthRead = modWaveConvert7.enuBitDepth.b_16_Bit
                    Case 24 : infoBitdepthRead = modWaveConvert7.enuBitDepth.c_24_Bit
                    Case 32 : infoBitdepthRead = modWaveConvert7.enuBitDepth.d_32_Bit
                    Case Else : GoTo ErrorHandler
                End Select
            End If
        End If

        ' Each call advances by only half a block, giving the overlap.
        posReadFromA += buffSizeRead \ 2
        ' Running past the end reports progress 1 and returns the one-element array the caller
        ' uses as the stop signal.
        If posReadFromA > infoOpen.gTotalAudioBytes Then
            ProgressPercent = 1
            GoTo ErrorHandler
        End If
        posReadToA = posReadFromA + buffSizeRead - 1
        buffReadBytesA = modWaveFile7.fnGetFileToRam(infoOpen, posReadFromA, posReadToA, True)
        buffReadShortA = modWaveConvert7.fnConvertTo16x2(buffReadBytesA, infoBitdepthRead, infoChannelsRead)
        ' Progress is the fraction of bytes covered by the end of this block; the last block can
        ' reach past the end, hence the cap below.
        ProgressPercent = CDbl(posReadToA) / CDbl(infoOpen.gTotalAudioBytes)
        fnBuff_BufferGet_Mix = buffReadShortA
        If ProgressPercent > 1 Then ProgressPercent = 1
        ' A result with fewer than two samples is also treated as the end of the stream.
        If UBound(buffReadShortA) < 1 Then GoTo ErrorHandler
        Exit Function
ErrorHandler:
        On Error Resume Next
        ReDim fnBuff_BufferGet_Mix(0)
    End Function
    ''' <summary>
    ''' Writes the blocks read by fnBuff_BufferGet_Mix by overlap-add: each block is
    ''' Hanning-windowed, its first half is summed with the previous block's windowed second half,
    ''' and only that sum is written, so output advances half a block per call. The first block
    ''' writes its raw first half; a shorter final block is zero-padded before mixing. Returns the
    ''' sample count from fnBuff_BufferPut, or zero on failure.
    ''' </summary>
    Public Function fnBuff_BufferPut_Mix(ByRef Samples() As Int16, Optional ByVal PathSave As String = "", Optional ByVal Bitdepth As Int16 = 16, Optional ByVal Channels As Int16 = 2, Optional ByVal SampleRate As Int32 = 44100) As Int32
        On Error GoTo ErrorHandler
        If bufferSeconds <= 0 Then fnBuff_BufferSeconds_Set()

        ' The reserve starts as one element so the first real block is always larger and takes the
        ' first branch; it is not cleared between files and is replaced only by a larger block.
        If IsDimensioned(buffReserveShortA) = False Then ReDim buffReserveShortA(0)
        If UBound(buffReserveShortA) < UBound(Samples) Then
            buffReserveShortA = modWaveEffects7.fnHanning(Samples, modWaveEffects7.udtLxR.b_BothSides)
            Dim intFirstHalf(0) As Int16
            ReDim intFirstHalf((UBound(Samples) + 1) \ 2 - 1)
            ' Copies half of Samples' bytes, i.e. the first half of the samples, written without
            ' windowing.
            System.Buffer.BlockCopy(Samples, 0, intFirstHalf, 0, System.Buffer.ByteLength(Samples) \ 2)
            Return fnBuff_BufferPut(intFirstHalf, PathSave, Bitdepth, Channels, SampleRate)
        ElseIf UBound(buffReserveShortA) = UBound(Samples) Then
            ReDim buffSecondHalf((UBound(Samples) + 1) \ 2 - 1)
            ' Keeps the unwindowed second half in case the next block is too short to overlap with
            ' it.
            System.Buffer.BlockCopy(Samples, System.Buffer.ByteLength(Samples) \ 2, buffSecondHalf, 0, System.Buffer.ByteLength(buffSecondHalf))
            Dim intWindowed() As Int16 = modWaveEffects7.fnHanning(Samples, modWaveEffects7.udtLxR.b_BothSides)
            Dim intArrayIndex, intSamplestoUse As Int32
            intSamplestoUse = (UBound(buffReserveShortA) + 1) \ 2
            ReDim buffMixShortAB(intSamplestoUse - 1)
            For intArrayIndex = 0 To UBound(buffMixShortAB)
                ' Overlap-add: index i of the output is the previous window's sample at i + half
                ' plus the current window's sample at i.
                buffMixShortAB(intArrayIndex) = buffReserveShortA(intArrayIndex + intSamplestoUse) + intWindowed(intArrayIndex)
            Next intArrayIndex
            ' intWindowed has the same length as the reserve here, so this replaces it completely
            ' for the next call.
            System.Buffer.BlockCopy(intWindowed, 0, buffReserveShortA, 0, System.Buffer.ByteLength(intWindowed))
            Return fnBuff_BufferPut(buffMixShortAB, PathSave, Bitdepth, Channels, SampleRate)
        ElseIf UBound(buffReserveShortA) > UBound(Samples) Then
            Dim intReserveLength As Int32 = UBound(buffReserveShortA) + 1
            Dim intSamplesLength As Int32 = UBound(Samples) + 1
            ' Counts the samples of this shorter block that lie beyond the half that overlaps.
            ' E.g. with a 1,000-sample reserve and a 700-sample final block, 200 samples remain;
            ' they are written raw after the mix. A block of 500 or fewer falls to the Else
            ' branch.
            Dim intSamplesExtra As Int32 = intSamplesLength - intReserveLength \ 2
            If intSamplesExtra > 0 Then
                Dim intSamplesTail(intSamplesExtra - 1) As Int16
                Dim intByteLength As Int32 = System.Buffer.ByteLength(intSamplesTail)
                Dim intByteOffset As Int32 = System.Buffer.ByteLength(Samples) - intByteLength
                System.Buffer.BlockCopy(Samples, intByteOffset, intSamplesTail, 0, intByteLength)
                ' New arrays are zero-filled, so the short block is padded with silence up to the
                ' reserve length before windowing.
                Dim intSamplesPadded(intReserveLength - 1) As Int16
                System.Buffer.BlockCopy(Samples, 0, intSamplesPadded, 0, System.Buffer.ByteLength(Samples))
                Dim intWindowed() As Int16 = modWaveEffects7.fnHanning(intSamplesPadded, modWaveEffects7.udtLxR.b_BothSides)

                Dim intArrayIndex, intSamplestoUse, intStatus As Int32
                intSamplestoUse = (UBound(buffReserveShortA) + 1) \ 2
                ReDim buffMixShortAB(intSamplestoUse - 1)
                For intArrayIndex = 0 To UBound(buffMixShortAB)
                    buffMixShortAB(intArrayIndex) = buffReserveShortA(intArrayIndex + intSamplestoUse) + intWindowed(intArrayIndex)
                Next intArrayIndex
                intStatus = fnBuff_BufferPut(buffMixShortAB, PathSave, Bitdepth, Channels, SampleRate)
                If intStatus < 1 Then GoTo ErrorHandler
                ' Written only after the mixed half succeeded, so output stays in order.
                Return fnBuff_BufferPut(intSamplesTail, PathSave, Bitdepth, Channels, SampleRate)
            Else
                Return fnBuff_BufferPut(buffSecondHalf, PathSave, Bitdepth, Channels, SampleRate)
            End If
        End If
        Exit Function
ErrorHandler:
        On Error Resume Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Copies the part of PathOpen lasting DurationSeconds and centred at PercentCentre (0 to 1 of
    ''' the file) into PathSave in about 100 chunks of whole 96-byte units. Local infoOpen and
    ''' infoSave hide the fields, so this leaves any streaming state untouched.
    ''' </summary>
    Public Function fnBuff_FileToFile(ByVal PathOpen As String, ByVal PathSave As String, Optional ByVal PercentCentre As Double = 0.5, Optional ByVal DurationSeconds As Double = 10) As Double
        On Error GoTo ErrorHandler
        Dim bytChunk() As Byte
        Dim dblWrap As Double
        Dim dblPercentLength, dblPercentHalf, dblPercentStart, dblPercentEnd As Double
        Dim infoOpen As New modWaveFile7.udtWaveFileInformation
        Dim infoSave As New modWaveFile7.udtWaveFileInformation
        Dim intChannels As Int16
        Dim intBitdepth As Int16
        Dim intSampleRate As Int32
        Dim intNumSamples As Int32
        Dim strFileInfo As String = ""
        dblWrap = fnWrap_FileInfo(PathOpen, intBitdepth, intChannels, intSampleRate, intNumSamples, strFileInfo)
        ' Bytes of audio from sample count, channels and bytes per sample, e.g. 60 s at 44,100 Hz,
        ' stereo, 16-bit gives 10,584,000.
        Dim intPcmBytes As Int32 = intNumSamples * intChannels * (intBitdepth / 8)
        If intPcmBytes < 96 Then GoTo ErrorHandler
        ' This is a fraction of the file: 10 s of a 60 s file gives 0.1667. It is
        ' capped at 1 when the request is longer than the file.
        dblPercentLength = DurationSeconds / (intNumSamples / intSampleRate)
        If dblPercentLength > 1 Then dblPercentLength = 1
        dblPercentHalf = dblPercentLength / 2

        If PercentCentre < 0 Then PercentCentre = 0
        If PercentCentre > 1 Then PercentCentre = 1
        ' The window is clamped to the file: a start below the floor is raised, an end past the
        ' top is lowered, and the start is then recomputed from the end so the length is kept.
        ' E.g. centre 0.95 with length 0.1667 gives end 0.999 and start 0.8323.
        dblPercentStart = PercentCentre - dblPercentHalf
        If dblPercentStart < 0.0001 Then dblPercentStart = 0.001
        dblPercentEnd = dblPercentStart + dblPercentLength
        If dblPercentEnd > 0.9999 Then dblPercentEnd = 0.999
        dblPercentStart = dblPercentEnd - dblPercentLength
        If dblPercentStart < 0.0001 Then dblPercentStart = 0.0001
        If dblPercentEnd - dblPercentStart < 0.0001 Then GoTo ErrorHandler

        ' Start and end are rounded down to 96-byte units. For the 60 s example with centre 0.5
        ' and 10 s this gives start 4,409,953 and limit 6,173,951.
        Dim intStart As Int32 = CInt(Math.Floor(dblPercentStart * intPcmBytes / 96) * 96) + 1
        If intStart < 1 Then intStart = 1
        Dim intLimit As Int32 = CInt(Math.Floor(dblPercentEnd * intPcmBytes / 96) * 96) - 1
        If intLimit > intPcmBytes Then intLimit = intPcmBytes
        Dim intTotalBytes As Int32 = intLimit - intStart + 1
        If intTotalBytes < 96 Then GoTo ErrorHandler

        ' 9600 is 100 units of 96 bytes, so the slice is read in about 100 chunks; the example
        ' gives 183*96 = 17,568 bytes per chunk.
        Dim intBufferBytes As Int32 = CInt(Math.Floor(intTotalBytes / 9600)) * 96
        If intBufferBytes < 96 Then GoTo ErrorHandler
        infoOpen.hFilePath = PathOpen
        infoSave.hFilePath = PathSave
        For intReadFrom As Int32 = intStart To intLimit Step intBufferBytes
            ' The final chunk is cut at intLimit so nothing past the slice is read.
            bytChunk = modWaveFile7.fnGetFileToRam(infoOpen, intReadFrom, Math.Min(intReadFrom + intBufferBytes - 1, intLimit), True)
            ' The first chunk copies the source format into infoSave and is written with True in
            ' the same argument position fnBuff_BufferPut uses only for the first write to a new
            ' path; any chunk starting within the last chunk length of the limit is written with
            ' the next flag True instead.
            If intReadFrom = intStart Then
                infoSave.aNumberOfChannels = infoOpen.aNumberOfChannels
                infoSave.bSampleRate = infoOpen.bSampleRate
                infoSave.cSignificantBitsPerSample = infoOpen.cSignificantBitsPerSample
                If modWaveFile7.fnPutRamToFile(bytChunk, infoSave, True, False, True) = False Then GoTo ErrorHandler
            ElseIf intReadFrom >= intLimit - intBufferBytes + 1 Then
                If modWaveFile7.fnPutRamToFile(bytChunk, infoSave, False, True, True) = False Then GoTo ErrorHandler
            Else
                If modWaveFile7.fnPutRamToFile(bytChunk, infoSave, False, False, True) = False Then GoTo ErrorHandler
            End If
        Next intReadFrom
        Return Nothing
ErrorHandler:
        On Error Resume Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Returns the next back-to-back block as 16-bit interleaved samples, with no overlap;
    ''' EntireSound, or a block longer than the file, reads all audio in one call.
    ''' </summary>
    Public Function fnBuff_BufferGet(Optional ByRef ProgressPercent As Double = Nothing, Optional ByVal PathOpen As String = "", Optional ByVal EntireSound As Boolean = False) As Int16()
        On Error GoTo ErrorHandler
        If bufferSeconds <= 0 Then fnBuff_BufferSeconds_Set()
        If ProgressPercent <= 0 Then infoOpen.hFilePath = ""
        If PathOpen <> "" Then
            If PathOpen <> infoOpen.hFilePath Then
                ProgressPercent = 0
                ' Reset so the first read below starts at position 1.
                posReadToA = 0
                infoOpen.hFilePath = PathOpen
                buffReadBytesA = modWaveFile7.fnGetFileToRam(infoOpen, 0, 0, False)
                If bufferSeconds > infoOpen.eLengthInSeconds Then
                    bufferSeconds = infoOpen.eLengthInSeconds
                    EntireSound = True
                End If
                buffersRead = Math.Round(infoOpen.eLengthInSeconds / bufferSeconds, 0)
                If buffersRead < 1 Then buffersRead = 1
                buffSizeRead = (infoOpen.gTotalAudioBytes \ buffersRead \ 96) * 96
                If (buffSizeRead * buffersRead) < infoOpen.gTotalAudioBytes Then
                    buffSizeRead = (infoOpen.gTotalAudioBytes \ buffersRead \ 96 + 1) * 96
                End If
                If buffSizeRead < 96 Then GoTo ErrorHandler
                ' For a whole-file read the block is the total rounded down to 96 bytes, so up to
                ' 95 trailing bytes fall outside the first read.
                If EntireSound Then buffSizeRead = (infoOpen.gTotalAudioBytes \ 96) * 96

                Select Case infoOpen.aNumberOfChannels
                    Case 1 : infoChannelsRead = modWaveConvert7.enuChannels.a_Mono
                    Case 2 : infoChannelsRead = modWaveConvert7.enuChannels.b_Stereo
                    Case Else : GoTo ErrorHandler
                End Select
                Select Case infoOpen.cSignificantBitsPerSample
                    Case 8 : infoBitdepthRead = modWaveConvert7.enuBitDepth.a_08_Bit
                    Case 16 : infoBitdepthRead = modWaveConvert7.enuBitDepth.b_16_Bit
                    Case 24 : infoBitdepthRead = modWaveConvert7.enuBitDepth.c_24_Bit
                    Case 32 : infoBitdepthRead = modWaveConvert7.enuBitDepth.d_32_Bit
                    Case Else : GoTo ErrorHandler
                End Select
            End If
        End If

        ' Each read starts right after the previous one ends, so blocks neither overlap nor leave
        ' gaps.
        posReadFromA = posReadToA + 1
        If posReadFromA / infoOpen.gTotalAudioBytes > 1 Then
            ProgressPercent = 1
            GoTo ErrorHandler
        End If
        posReadToA = posReadFromA + buffSizeRead - 1
        buffReadBytesA = modWaveFile7.fnGetFileToRam(infoOpen, posReadFromA, posReadToA, True)
        buffReadShortA = modWaveConvert7.fnConvertTo16x2(buffReadBytesA, infoBitdepthRead, infoChannelsRead)
        ProgressPercent = CDbl(posReadToA) / CDbl(infoOpen.gTotalAudioBytes)
        fnBuff_BufferGet = buffReadShortA
        If ProgressPercent > 1 Then ProgressPercent = 1
        If UBound(buffReadShortA) < 1 Then GoTo ErrorHandler
        Exit Function
ErrorHandler:
        On Error Resume Next
        ReDim fnBuff_BufferGet(0)
    End Function
    ''' <summary>
    ''' Converts samples to the requested format and appends them to PathSave. The format is set up
    ''' only when PathSave differs from the current save path; that call marks the write as the
    ''' first. An empty PathSave keeps appending to the current file. Returns the dNumberOfSamples
    ''' left in infoSave after the write.
    ''' </summary>
    Public Function fnBuff_BufferPut(ByRef Samples() As Int16, Optional ByVal PathSave As String = "", Optional ByVal Bitdepth As Int16 = 16, Optional ByVal Channels As Int16 = 2, Optional ByVal SampleRate As Int32 = 44100) As Int32
        On Error GoTo ErrorHandler
        If bufferSeconds <= 0 Then fnBuff_BufferSeconds_Set()

        Dim boolFirst As Boolean = False
        If PathSave <> "" Then
            If PathSave <> infoSave.hFilePath Then
                Select Case Channels
                    Case 1 : infoChannelsWrite = modWaveConvert7.enuChannels.a_Mono
                    Case 2 : infoChannelsWrite = modWaveConvert7.enuChannels.b_Stereo
                    Case Else : GoTo ErrorHandler
                End Select
                ' Depths 1 to 7 become 4, which selects dithered 8-bit output; zero or negative
                ' depths hit Case Else and fail.
                If Bitdepth < 8 Then If Bitdepth > 0 Then Bitdepth = 4
                Select Case Bitdepth
                    Case 4 : infoBitdepthWrite = modWaveConvert7.enuBitDepth.a_08_Bit_Dither
                    Case 8 : infoBitdepthWrite = modWaveConvert7.enuBitDepth.a_08_Bit
                    Case 16 : infoBitdepthWrite = modWaveConvert7.enuBitDepth.b_16_Bit
                    Case 24 : infoBitdepthWrite = modWaveConvert7.enuBitDepth.c_24_Bit
                    Case 32 : infoBitdepthWrite = modWaveConvert7.enuBitDepth.d_32_Bit
                    Case Else : GoTo ErrorHandler
                End Select
                ' The header records 8 bits for the dithered case, since 4 is only a selector.
                If Bitdepth < 8 Then Bitdepth = 8
                infoSave.aNumberOfChannels = Channels
                infoSave.bSampleRate = SampleRate
                infoSave.cSignificantBitsPerSample = Bitdepth
                infoSave.dNumberOfSamples = 0
                infoSave.eLengthInSeconds = 0
                infoSave.fFirstAudioByte = 0
                infoSave.gTotalAudioBytes = 0
                infoSave.hFilePath = PathSave
                infoSave.iFormattedTime = ""
                boolFirst = True
            End If
        End If

        buffWriteBytes = modWaveConvert7.fnConvertFrom16x2(Samples, infoBitdepthWrite, infoChannelsWrite)
        If modWaveFile7.fnPutRamToFile(buffWriteBytes, infoSave, boolFirst, False, True) = False Then GoTo ErrorHandler
        Return infoSave.dNumberOfSamples
ErrorHandler:
        On Error Resume Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Only a Nothing array counts as undimensioned; an array of any length, even empty, returns
    ''' True.
    ''' </summary>
    Private Function IsDimensioned(ByRef TestArray() As Int16) As Boolean
        If TestArray Is Nothing Then
            Return False
        Else
            Return True
        End If
    End Function
End Class
