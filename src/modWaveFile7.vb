' Reads and writes PCM WAVE files through VB's numbered-file I/O, with dialog helpers that supply
' a path when none is given and quiet mode is off. On the read side, fnGetFileToRam asks
' fnGetFileInformation for the file's layout. That function gets a header record from
' fnGetFileHeader, which scans the file for chunk markers and checks the result with fnHeaderIsOk.
' fnGetFileToRam then reads a byte range of the audio data into an array. On the write side,
' fnPutRamToFile calls fnPutFileInformation twice around appending raw bytes: first to write a
' 44-byte header, then to rewrite the size fields from the real file length. The module-level
' AudioBytePos is set by every header scan and read afterwards by fnGetFileInformation, so it
' always reflects the last file scanned.
Imports System.IO

Module modWaveFile7

    ''' <summary>
    ''' Reset to 0 at the start of each scan in fnGetFileHeader and set to the 1-based position just
    ''' after the data chunk's size field when that chunk is found. fnGetFileInformation uses it in
    ''' place of its computed offset whenever it is above zero.
    ''' </summary>
    Private AudioBytePos As Long ' --- This is the "real" starting position of audio data...

    ''' <summary>
    ''' Fields are declared in the order and sizes of the standard 44-byte header, because
    ''' fnPutFileHeader writes the whole structure with one FilePut at position 1. Reordering or
    ''' retyping a field changes the bytes written to disk.
    ''' </summary>
    Private Structure udtWavFileHead 'namespace modWaveFile7.udtWavFileHead
        Dim aChunkIdRiff As Integer           '        1  =   4 Bytes; Offset (0000)   ' LittleEndian; must be "RIFF"
        Dim bChunkDataSize As Integer         '        2  =   4 Bytes; Offset (0004)   ' LittleEndian; must be filesize-8
        Dim cRiffTypeIdWave As Integer        '        3  =   4 Bytes; Offset (0008)   ' LittleEndian; must be "WAVE"
        Dim dChunkIdFmt As Integer            '        4  =   4 Bytes; Offset (0012)   ' LittleEndian; must be "fmt "
        Dim eChunkDataSize As Integer         '        5  =   4 Bytes; Offset (0016)   ' LittleEndian; must be 16 for PCM
        Dim fCompressionCode As Short         '        6  =   2 Bytes; Offset (0020)   ' LittleEndian; must be 1 for PCM
        Dim gNumberOfChannels As Short        '        7  =   2 Bytes; Offset (0022)   ' "Short" is 1 for Mono; 2 for Stereo
        Dim hSampleRate As Integer            '        8  =   4 Bytes; Offset (0024)   ' "Integer" is: 44100 8000 etc...
        Dim iAverageBytesPerSecond As Integer '        9  =   4 Bytes; Offset (0028)   ' LittleEndian; must be "SampleRate * BlockAlign"
        Dim jBlockAlign As Short              '       10  =   2 Bytes; Offset (0032)   ' LittleEndian; must be "(Channels*Bits)/8"
        Dim kSignificantBitsPerSample As Short '      11  =   2 Bytes; Offset (0034)   ' "Short" is 8 or 16 (or 24) for most normal files
        Dim lChunkIdData As Integer           '       12  =   4 Bytes; Offset (0036)   ' LittleEndian; must be "data"
        Dim mChunkDataSize As Integer         '       13  =   4 Bytes; Offset (0040)   ' LittleEndian; must be filesize-44 for standard WAV
    End Structure

    ''' <summary>
    ''' Public twin of udtWavFileInfo with identical fields; the two are copied field by field in
    ''' fnGetFileToRam and fnPutRamToFile, so a new field must be added to both structures and to
    ''' every copy block.
    ''' </summary>
    Public Structure udtWaveFileInformation 'namespace modWaveFile7.udtWaveFileInformation
        Dim aNumberOfChannels As Short        'aNumberOfChannels
        Dim bSampleRate As Integer            'Sample Rate
        Dim cSignificantBitsPerSample As Short 'Significant Bits Per Sample
        Dim dNumberOfSamples As Integer       'Number Of Samples
        Dim eLengthInSeconds As Double        'Length In Seconds
        ''' <summary>
        ''' A 1-based file position, as used by FileGet, so 45 means the byte right after a 44-byte
        ''' header.
        ''' </summary>
        Dim fFirstAudioByte As Integer
        Dim gTotalAudioBytes As Integer       'Total Audio Bytes
        Dim hFilePath As String               'FilePath
        Dim iFormattedTime As String          'FormattedTime
    End Structure
    
    Private Structure udtWavFileInfo 'namespace modWaveFile7.udtWavFileInfo
        Dim aNumberOfChannels As Short        'aNumberOfChannels
        Dim bSampleRate As Integer            'Sample Rate
        Dim cSignificantBitsPerSample As Short 'Significant Bits Per Sample
        Dim dNumberOfSamples As Integer       'Number Of Samples
        Dim eLengthInSeconds As Double        'Length In Seconds
        Dim fFirstAudioByte As Integer
        Dim gTotalAudioBytes As Integer       'Total Audio Bytes
        Dim hFilePath As String               'FilePath
        Dim iFormattedTime As String          'FormattedTime
    End Structure

    ''' <summary>
    ''' AudioByteFrom and AudioByteTo are 1-based positions counted inside the audio data, not the
    ''' file, and -1 means the start or the end. FileInformation.hFilePath is the input and all
    ''' other fields are overwritten, even when the call fails. On any failure the result is a
    ''' one-element array.
    ''' </summary>
    Public Function fnGetFileToRam(ByRef FileInformation As udtWaveFileInformation, Optional ByVal AudioByteFrom As Integer = -1, Optional ByVal AudioByteTo As Integer = -1, Optional ByVal IsQuiet As Boolean = True) As Byte()
        On Error GoTo Err_Handler
        Dim FilePath As String = "" & FileInformation.hFilePath
        Dim ReadInfo As udtWavFileInfo = fnGetFileInformation(FilePath, IsQuiet)
        FileInformation.aNumberOfChannels = ReadInfo.aNumberOfChannels
        FileInformation.bSampleRate = ReadInfo.bSampleRate
        FileInformation.cSignificantBitsPerSample = ReadInfo.cSignificantBitsPerSample
        FileInformation.dNumberOfSamples = ReadInfo.dNumberOfSamples
        FileInformation.eLengthInSeconds = ReadInfo.eLengthInSeconds
        FileInformation.fFirstAudioByte = ReadInfo.fFirstAudioByte
        FileInformation.gTotalAudioBytes = ReadInfo.gTotalAudioBytes
        FileInformation.hFilePath = "" & ReadInfo.hFilePath
        FileInformation.iFormattedTime = "" & ReadInfo.iFormattedTime
        ' Zero total bytes is what fnGetFileInformation returns on failure, and a zero position is
        ' rejected because positions start at 1; only negative values select the defaults.
        If FileInformation.gTotalAudioBytes = 0 Then GoTo Err_Handler
        If AudioByteFrom = 0 Then GoTo Err_Handler
        If AudioByteTo = 0 Then GoTo Err_Handler

        Dim FirstAudioByte As Integer = ReadInfo.fFirstAudioByte
        ' Inclusive end position in the file, for example first byte 45 with 1000 audio bytes
        ' gives 1044.
        Dim LastAudioByte As Integer = ReadInfo.fFirstAudioByte + ReadInfo.gTotalAudioBytes - 1
        ' Taken from the raw arguments, so this is the requested length; a From of -1 counts as 1.
        ' Example: From 1, To 100 gives 100 bytes.
        Dim TotalSelectedBytes As Integer = AudioByteTo - If(AudioByteFrom < 0, 1, AudioByteFrom) + 1
        Dim SelectFrom As Integer
        Dim SelectTo As Integer

        If AudioByteFrom < 0 Then
            ' --- This is the default "reset" setting...
            SelectFrom = FirstAudioByte
        Else
            ' Converts the audio-relative position to a file position, for example From 11 with
            ' first byte 45 gives 55.
            SelectFrom = AudioByteFrom + FirstAudioByte - 1
            If SelectFrom > LastAudioByte Then
                ' --- Too Much ---
                ' --- Set it back to just the last byte--
                SelectFrom = LastAudioByte
            End If
        End If
        If AudioByteTo < 0 Then
            ' --- This is the default "reset" setting...
            SelectTo = LastAudioByte
        Else
            ' This equals AudioByteTo + FirstAudioByte - 1 in the normal case, for example From 11
            ' and To 20 with first byte 45 give 10 bytes from 55 to 64. When From was clamped to
            ' the last byte, the sum overshoots and the check below pulls it back.
            SelectTo = TotalSelectedBytes + SelectFrom - 1
            ' A To below From gives a zero or negative length, which collapses the selection to
            ' the single byte at SelectFrom.
            If SelectTo < SelectFrom Then
                ' --- Not Enough ---
                ' --- Set it back to just atleast the first byte--
                SelectTo = SelectFrom
            End If
            If SelectTo > LastAudioByte Then
                ' --- Too Much ---
                ' --- Set it back to just atleast the last byte--
                SelectTo = LastAudioByte
            End If
        End If

        ' Held in an array because FileClose takes a list of file numbers, and the array is passed
        ' as that list.
        Dim files(0) As Integer
        files(0) = FreeFile()
        FileOpen(files(0), ReadInfo.hFilePath, OpenMode.Binary, OpenAccess.Read, , 32767)

        ' --- Just in case the file size has changed...
        If SelectTo > LOF(files(0)) Then SelectTo = LOF(files(0))
        ' The count is inclusive of both ends, so SelectFrom 55 and SelectTo 64 give 10 bytes.
        Dim BytesToRead As Integer = SelectTo - SelectFrom + 1
        ' The file is closed before the jump because the handler below only sets the return value.
        If BytesToRead < 1 Then FileClose(files) : GoTo Err_Handler
        ' FileGet into a Byte array reads exactly as many bytes as the array holds, so sizing it
        ' to BytesToRead bounds the read.
        Dim Bytes(BytesToRead - 1) As Byte
        Dim CopySize As Integer = 16384
        Dim BlockSize As Integer = BytesToRead
        If BlockSize > CopySize Then
            ' --- Load in blocks for better response...
            BlockSize = CopySize
            Dim CopyCounts As Integer 'Number of copy blocks...
            Dim CopyRemain As Integer 'Extra bytes to place at end...
            ' For example, 40000 bytes give 2 full blocks of 16384 (32768 bytes) and 7232 bytes
            ' left over.
            CopyCounts = BytesToRead \ BlockSize
            CopyRemain = BytesToRead Mod BlockSize

            ' --- Create and fill our buffer ---
            Dim BufferBytes() As Byte
            Dim BufferRemain() As Byte
            ReDim BufferBytes(BlockSize - 1)
            ' --- Load First Block ---
            Dim DestinationIndex As Integer = 0
            Dim ReadPosition As Integer = SelectFrom
            Dim BlockCounter As Integer
            For BlockCounter = 1 To CopyCounts
                ' Each pass fills the whole buffer from the 1-based file position and copies it to
                ' the same offset in Bytes. Both counters advance by BlockSize so file and array
                ' stay in step.
                FileGet(files(0), BufferBytes, ReadPosition)
                Buffer.BlockCopy(BufferBytes, 0, Bytes, DestinationIndex, BlockSize)
                DestinationIndex += BlockSize
                ReadPosition += BlockSize
            Next
            ' --- Load Leftovers ---
            If CopyRemain > 0 Then
                ' A separate, shorter buffer keeps the final read from going past the selected
                ' range.
                ReDim BufferRemain(CopyRemain - 1)
                FileGet(files(0), BufferRemain, ReadPosition)
                Buffer.BlockCopy(BufferRemain, 0, Bytes, DestinationIndex, CopyRemain)
            End If
        Else
            ' --- Load all at once...
            FileGet(files(0), Bytes, SelectFrom)
        End If
        FileClose(files)
        fnGetFileToRam = Bytes

    Exit Function
Err_Handler:
    ' Resume Next keeps the ReDim below from raising a second error; callers see failure as a
    ' one-element array.
    On Error Resume Next
    'Return Empty Array
    ReDim fnGetFileToRam(0)

End Function

    ''' <summary>
    ''' Writes a header from FileInformation's format fields, appends srcBytes to the end of the
    ''' file, then rewrites the header sizes from the resulting file length. With IsNewFile False,
    ''' any audio already in the file stays ahead of the appended bytes. Returns True with
    ''' FileInformation refreshed, or False.
    ''' </summary>
    Public Function fnPutRamToFile(ByRef srcBytes() As Byte, ByRef FileInformation As udtWaveFileInformation, Optional ByVal IsNewFile As Boolean = False, Optional ByVal ApplyZeroPadding As Boolean = False, Optional ByVal IsQuiet As Boolean = True) As Boolean
    On Error GoTo Err_Handler
        Dim FileInfo As udtWavFileInfo
        FileInfo.aNumberOfChannels = FileInformation.aNumberOfChannels
        FileInfo.bSampleRate = FileInformation.bSampleRate
        FileInfo.cSignificantBitsPerSample = FileInformation.cSignificantBitsPerSample
        FileInfo.dNumberOfSamples = FileInformation.dNumberOfSamples
        FileInfo.eLengthInSeconds = FileInformation.eLengthInSeconds
        FileInfo.fFirstAudioByte = FileInformation.fFirstAudioByte
        FileInfo.gTotalAudioBytes = FileInformation.gTotalAudioBytes
        FileInfo.hFilePath = "" & FileInformation.hFilePath
        FileInfo.iFormattedTime = "" & FileInformation.iFormattedTime

        'Script to apply a block of processing to a file on disk
        If fnPutFileInformation(FileInfo, IsNewFile, , IsQuiet) = False Then GoTo Err_Handler
        ' The append flag is True, so the bytes land after the 44-byte header and anything else
        ' already in the file.
        My.Computer.FileSystem.WriteAllBytes(FileInfo.hFilePath, srcBytes, True)
        FileInformation.hFilePath = FileInfo.hFilePath
        ' IsNewFile is omitted here (False), so fnPutFileHeader measures the file and rewrites
        ' both size fields. Padding is applied only in this second call, after the append.
        If fnPutFileInformation(FileInfo, , ApplyZeroPadding, IsQuiet) = False Then GoTo Err_Handler

        ' Copies back the recomputed sample count, length, first audio byte (45) and total audio
        ' bytes.
        FileInformation.aNumberOfChannels = FileInfo.aNumberOfChannels
        FileInformation.bSampleRate = FileInfo.bSampleRate
        FileInformation.cSignificantBitsPerSample = FileInfo.cSignificantBitsPerSample
        FileInformation.dNumberOfSamples = FileInfo.dNumberOfSamples
        FileInformation.eLengthInSeconds = FileInfo.eLengthInSeconds
        FileInformation.fFirstAudioByte = FileInfo.fFirstAudioByte
        FileInformation.gTotalAudioBytes = FileInfo.gTotalAudioBytes
        FileInformation.hFilePath = "" & FileInfo.hFilePath
        FileInformation.iFormattedTime = "" & FileInfo.iFormattedTime

        'Return success...
        fnPutRamToFile = True
        Exit Function
' If the second header write fails, FileInformation.hFilePath has already been updated while the
' other fields still hold the caller's values.
Err_Handler:
        On Error Resume Next
        'Return Failure...
        fnPutRamToFile = False
        Exit Function

    End Function

    ''' <summary>
    ''' FilePath is ByRef, so a path picked in the open dialog flows back to the caller. On an empty
    ''' path, an invalid header or a length of ten hours or more, the result is the zeroed record
    ''' from the handler, with hFilePath left unset.
    ''' </summary>
    Private Function fnGetFileInformation(Optional ByRef FilePath As String = "", Optional ByVal IsQuiet As Boolean = True) As udtWavFileInfo
    On Error GoTo Err_Handler
        If FilePath = "" Then
            If IsQuiet = False Then
                FilePath = fnGetFilenameOpen("Open your wave file...")
            End If
        End If
        If FilePath <> "" Then
            Dim HeaderInfo As udtWavFileHead = fnGetFileHeader(FilePath)
            If fnHeaderIsOk(HeaderInfo) = False Then GoTo Err_Handler
            ' Bits divided by 8 is exact for the 8, 16, 24 and 32 bits that fnHeaderIsOk allows,
            ' giving 1 to 4.
            Dim BytesPerSample As Short = HeaderInfo.kSignificantBitsPerSample / 8
            Dim udtFileInfo As udtWavFileInfo
            udtFileInfo.aNumberOfChannels = HeaderInfo.gNumberOfChannels
            udtFileInfo.bSampleRate = HeaderInfo.hSampleRate
            udtFileInfo.cSignificantBitsPerSample = HeaderInfo.kSignificantBitsPerSample
            BytesPerSample = udtFileInfo.cSignificantBitsPerSample / 8
            ' Counts samples across all channels, not frames, for example 176400 data bytes at 16
            ' bits give 88200.
            udtFileInfo.dNumberOfSamples = HeaderInfo.mChunkDataSize / BytesPerSample
            ' Continuing the example, 88200 samples over 2 channels at 44100 Hz give 1 second.
            udtFileInfo.eLengthInSeconds = HeaderInfo.mChunkDataSize / BytesPerSample / HeaderInfo.gNumberOfChannels / HeaderInfo.hSampleRate
            ' 28 + 1 + the fmt chunk size is the 1-based first audio position for a standard
            ' layout, so a fmt size of 16 gives 45.
            udtFileInfo.fFirstAudioByte = 28 + 1 + HeaderInfo.eChunkDataSize
            ' Uses the position found by the scan in fnGetFileHeader just above; a data marker at
            ' 37 gives 45, the same as the computed value.
            If AudioBytePos > 0 Then udtFileInfo.fFirstAudioByte = AudioBytePos
            udtFileInfo.gTotalAudioBytes = HeaderInfo.mChunkDataSize
            udtFileInfo.hFilePath = "" & FilePath
            udtFileInfo.iFormattedTime = "" & fnFormatTime(udtFileInfo.eLengthInSeconds)

            '----------------------------------
            ' --- LIMIT TO 10 hours MAXIMUM ---
            '----------------------------------
            If udtFileInfo.eLengthInSeconds > (((60 * 60) * 10) - 0.0001) Then GoTo Err_Handler 'Limit to 10 hours...
            ' Only reached for lengths under ten hours, which keeps fnFormatTime within its single
            ' hour digit.
            fnGetFileInformation = udtFileInfo
            Exit Function
        End If
' Also reached by falling out of the If block when no path was given or chosen. The formatted time
' comes out as the all-zero string because the length is 0.
Err_Handler:
        On Error Resume Next
        fnGetFileInformation.aNumberOfChannels = (0)
        fnGetFileInformation.bSampleRate = (0)
        fnGetFileInformation.cSignificantBitsPerSample = (0)
        fnGetFileInformation.dNumberOfSamples = (0)
        fnGetFileInformation.eLengthInSeconds = (0)
        fnGetFileInformation.fFirstAudioByte = (0)
        fnGetFileInformation.gTotalAudioBytes = (0)
        fnGetFileInformation.iFormattedTime = "" & fnFormatTime(fnGetFileInformation.eLengthInSeconds)
    End Function

    ''' <summary>
    ''' Formats seconds as H:MM:SS.ffff after rounding to four decimals; zero or negative gives the
    ''' zero string. For example, 3725.5 gives 62 whole minutes and 5.5 seconds, then 1 hour and 2
    ''' minutes, producing "1:02:05.5000".
    ''' </summary>
    Public Function fnFormatTime(ByVal TotalSeconds As Double) As String
        On Error GoTo Err_Handler
        Dim TimeCode As String = "0:00:00.0000"
        If TotalSeconds > 0 Then
            Dim Hrs As String
            Dim Mns As String
            Dim Sds As String
            Dim sMill As String
            Dim sSecs As String
            Dim aMinutes As Double
            Dim aSeconds As Double
            Dim k As Integer
            aSeconds = Math.Round(TotalSeconds, 4)
            ' Int drops the fraction and \ divides whole seconds, so the fraction stays in
            ' aSeconds after the subtraction below.
            aMinutes = (Int(aSeconds) \ 60)
            aSeconds = aSeconds - (aMinutes * 60)
            If aSeconds < 0.0 Then aSeconds = 0.0
            Dim aHours As Double = (Int(aMinutes) \ 60)
            aMinutes = aMinutes - (aHours * 60)
            If aMinutes < 0.0 Then aMinutes = 0.0
            If aSeconds = 0.0001 Then aSeconds = 0
            ' The hour field is one digit wide, so ten hours or more get a fixed string instead.
            If aHours > 9 Then
                '----------------------------------------
                ' "###:##:##.####"
                ' "01234567891234"
                '----------------------------------------
                TimeCode = "9:59:59.9999" 'Should never show this...
            Else
                ' --------------
                Hrs = CStr(aHours)
                Mns = Right("00" & CStr(aMinutes), 2)
                ' The "00" prefix guarantees two characters before the decimal point for the Mid
                ' below. For 5.5 the string becomes "005.50000", giving seconds "05" and fraction
                ' "5000".
                Sds = "00" & CStr(aSeconds)
                If InStr(Sds, ".") = 0 Then Sds = Sds & "."
                Sds = Sds & "0000"
                k = InStr(Sds, ".")
                sSecs = Mid(Sds, k - 2, 2)
                sMill = Mid(Sds, k + 1, 4)
                Sds = sSecs & "." & sMill
                TimeCode = Hrs & ":" & Mns & ":" & Sds
                ' --------------
            End If
        End If
        fnFormatTime = TimeCode
        Exit Function
Err_Handler:
        On Error Resume Next
        fnFormatTime = "0:00:00.0000"

    End Function

    ''' <summary>
    ''' Builds a 44-byte header from the format fields and sample count and hands it to
    ''' fnPutFileHeader. That function may rewrite the size fields through its ByRef parameter, and
    ''' FileInformation is then refreshed from the possibly updated header. An empty path is filled
    ''' from the save dialog only when IsQuiet is False; in quiet mode it stays empty and the call
    ''' fails.
    ''' </summary>
    Private Function fnPutFileInformation(ByRef FileInformation As udtWavFileInfo, Optional ByVal IsNewFile As Boolean = False, Optional ByVal ApplyZeroPadding As Boolean = False, Optional ByVal IsQuiet As Boolean = True) As Boolean
        On Error GoTo Err_Handler
        Dim FilePath As String = FileInformation.hFilePath
        If FilePath = "" Then
            If IsQuiet = True Then
                FilePath = FileInformation.hFilePath
            Else
                FilePath = fnGetFilenameSave("Save your wave file...")
            End If
        End If
        If FilePath <> "" Then
            'Setup a WAV File Header...
            Dim BytesPerSample As Short = FileInformation.cSignificantBitsPerSample / 8
            Dim HeaderInfo As udtWavFileHead
            HeaderInfo.aChunkIdRiff = 1179011410  ' "RIFF"
            ' The RIFF size is 36 header bytes after the first 8 plus the data size, for example
            ' 1000 samples of 16 bits give 2000 and 2036.
            HeaderInfo.bChunkDataSize = 36 + FileInformation.dNumberOfSamples * BytesPerSample
            HeaderInfo.cRiffTypeIdWave = 1163280727 ' "WAVE"
            HeaderInfo.dChunkIdFmt = 544501094 ' "fmt "
            HeaderInfo.eChunkDataSize = 16
            HeaderInfo.fCompressionCode = 1
            HeaderInfo.gNumberOfChannels = FileInformation.aNumberOfChannels
            HeaderInfo.hSampleRate = FileInformation.bSampleRate
            ' Equals sample rate times block align, which fnHeaderIsOk checks; stereo 16-bit at
            ' 44100 Hz gives 176400 with block align 4.
            HeaderInfo.iAverageBytesPerSecond = FileInformation.aNumberOfChannels * FileInformation.bSampleRate * BytesPerSample
            HeaderInfo.jBlockAlign = FileInformation.aNumberOfChannels * BytesPerSample
            HeaderInfo.kSignificantBitsPerSample = FileInformation.cSignificantBitsPerSample
            HeaderInfo.lChunkIdData = 1635017060 ' "data"
            HeaderInfo.mChunkDataSize = FileInformation.dNumberOfSamples * BytesPerSample

            'Save this in the info section...
            FileInformation.hFilePath = FilePath

            'Apply Changes If Possible...
            If fnPutFileHeader(HeaderInfo, FilePath, IsNewFile, ApplyZeroPadding) = False Then GoTo Err_Handler
            ' These checks run before the divisions below, so a zero channel count, rate or bit
            ' width fails instead of dividing by zero.
            If HeaderInfo.gNumberOfChannels < 1 Then GoTo Err_Handler
            If HeaderInfo.hSampleRate < 1 Then GoTo Err_Handler
            If HeaderInfo.kSignificantBitsPerSample < 8 Then GoTo Err_Handler
            BytesPerSample = HeaderInfo.kSignificantBitsPerSample \ 8
            ' For an existing file, mChunkDataSize now comes from the measured file length set by
            ' fnPutFileHeader; for a new file it is the value built above.
            FileInformation.dNumberOfSamples = HeaderInfo.mChunkDataSize \ BytesPerSample
            FileInformation.eLengthInSeconds = HeaderInfo.mChunkDataSize / BytesPerSample / (HeaderInfo.gNumberOfChannels * HeaderInfo.hSampleRate)
            ' Always 45 because this module only writes the 44-byte layout.
            FileInformation.fFirstAudioByte = 44 + 1
            FileInformation.gTotalAudioBytes = HeaderInfo.mChunkDataSize
            FileInformation.iFormattedTime = fnFormatTime(FileInformation.eLengthInSeconds)

            'Return success...
            fnPutFileInformation = True

            Exit Function
        End If
Err_Handler:
        On Error Resume Next
        'Return Failure...
        fnPutFileInformation = False
    End Function

    ''' <summary>
    ''' Checks the chunk ids against their constants, compression 1 or 0, one or two channels, a
    ''' rate from 1 to 192000, 8/16/24/32 bits, and the block-align and bytes-per-second arithmetic.
    ''' A FileSize of -1 skips both size checks, which is how fnPutFileHeader calls it before the
    ''' file exists.
    ''' </summary>
    Private Function fnHeaderIsOk(ByRef FileHeader As udtWavFileHead, Optional ByVal FileSize As Integer = -1) As Boolean
        On Error GoTo Err_Handler
        Dim SampleRateMax As Integer = 192000
        If FileHeader.aChunkIdRiff <> 1179011410 Then GoTo Err_Handler ' <-- (("RIFF"))
        If FileSize > 0 Then
            If FileHeader.bChunkDataSize <> FileSize - 8 Then GoTo Err_Handler
        End If
        If FileHeader.cRiffTypeIdWave <> 1163280727 Then GoTo Err_Handler
        If FileHeader.dChunkIdFmt <> 544501094 Then GoTo Err_Handler
        '------------------------------------------------------------------------
        ' --- CHECK Compression & Number Of Channels ---
        '------------------------------------------------------------------------
        If FileHeader.fCompressionCode <> 1 Then
            If FileHeader.fCompressionCode <> 0 Then GoTo Err_Handler
        End If
        '------------------------------------------------------------------------
        Select Case FileHeader.gNumberOfChannels
            ' VB Case blocks do not fall through; the empty Case 1 simply accepts mono, just as
            ' Case 2 accepts stereo.
            Case 1
            Case 2
                Exit Select
            Case Else
                GoTo Err_Handler
        End Select
        '------------------------------------------------------------------------
        ' --- CHECK Sample Rate ---
        '------------------------------------------------------------------------
        If FileHeader.hSampleRate < 1 Then GoTo Err_Handler
        If FileHeader.hSampleRate > SampleRateMax Then GoTo Err_Handler 'Max Limit...
        '------------------------------------------------------------------------
        ' --- CHECK Sample Resolution ---
        '------------------------------------------------------------------------
        Select Case FileHeader.kSignificantBitsPerSample
            Case 8, 16, 24, 32
                Exit Select
            Case Else
                GoTo Err_Handler
        End Select
        '------------------------------------------------------------------------
        ' --- CHECK BLOCK ALIGN ---
        '------------------------------------------------------------------------
        Dim BlockAlignCalc As Double = (FileHeader.gNumberOfChannels * FileHeader.kSignificantBitsPerSample) / 8
        ' For example, 2 channels at 16 bits must give a block align of exactly 4.
        If FileHeader.jBlockAlign <> BlockAlignCalc Then GoTo Err_Handler
        If FileHeader.jBlockAlign < 1 Then GoTo Err_Handler 'Check for zero alignment...
        '------------------------------------------------------------------------
        ' --- CHECK AVERAGE BYTES PER SECOND ---
        '------------------------------------------------------------------------
        'Must match "SampleRate * BlockAlign" property...
        Dim AverageBytesPerSecondCalc As Integer = FileHeader.hSampleRate * (FileHeader.jBlockAlign)
        If FileHeader.iAverageBytesPerSecond <> AverageBytesPerSecondCalc Then GoTo Err_Handler
        If FileHeader.iAverageBytesPerSecond < 1 Then GoTo Err_Handler 'Check for zero averages...
        '------------------------------------------------------------------------
        If FileHeader.lChunkIdData <> 1635017060 Then GoTo Err_Handler ' <-- (("data"))
        If FileSize > 0 Then
            ' Uses the same standard-layout start as fnGetFileInformation. A fmt size of 16 and
            ' 2000 data bytes end at 2044, which fits a 2044-byte file.
            Dim DataBegin As Integer = 28 + 1 + FileHeader.eChunkDataSize
            Dim DataEndPos As Integer = DataBegin + FileHeader.mChunkDataSize - 1
            If DataEndPos > FileSize Then GoTo Err_Handler
        End If
        '========================================================================
        ' --- SUCCESS Made It This Far ---
        '========================================================================
        fnHeaderIsOk = True
        Exit Function
Err_Handler:
        On Error Resume Next
        fnHeaderIsOk = False

    End Function

    ''' <summary>
    ''' Searches for the RIFF, WAVE, fmt and data markers in that order, reading four bytes at every
    ''' odd 1-based position in the first third of the file. Each stage stays active until its
    ''' marker is recorded at least four bytes past the previous one. The format fields are then
    ''' read at fixed offsets from the fmt marker and checked against the real file size. Returns an
    ''' all-zero header on any failure.
    ''' </summary>
    Private Function fnGetFileHeader(Optional ByRef FilePath As String = "") As udtWavFileHead
        On Error GoTo Err_Handler
        Dim FileNum() As Integer
        ReDim FileNum(1)
        Dim FileSize As Long
        If My.Computer.FileSystem.FileExists(FilePath) = False Then GoTo Err_Handler
        Dim FileInfo As FileInfo = My.Computer.FileSystem.GetFileInfo(FilePath)
        FileSize = FileInfo.Length
        If FileSize < 44 Then GoTo Err_Handler  'Not Constant Length

        ' The string is four characters long, so each FileGet reads four bytes as text for
        ' comparison with the marker names.
        Dim StreamSz As String = "1234"

        FileNum(0) = FreeFile()
        FileOpen(FileNum(0), FilePath, OpenMode.Binary, OpenAccess.Read, , 4)
        Dim PosRiff As Long = 0
        Dim PosWave As Long = 0
        Dim PosFormatting As Long = 0
        Dim PosDataStart As Long = 0
        AudioBytePos = 0        ' --- Keep Track Of Audio Start Position ---
        Dim i As Long
        ' Stepping by 2 from 1 visits only odd positions; the standard marker positions 1, 9, 13
        ' and 37 are all odd.
        For i = 1 To (LOF(FileNum(0)) \ 3) Step 2
            FileGet(FileNum(0), StreamSz, i)
            If PosRiff < 1 Then
                If StreamSz = "RIFF" Then
                    PosRiff = i
                End If
            ElseIf PosWave < PosRiff + 4 Then
                ' --- HAVE RIFF ---
                If StreamSz = "WAVE" Then
                    PosWave = i
                End If
            ElseIf PosFormatting < PosWave + 4 Then
                ' --- HAVE WAVE ---
                If Left(StreamSz, 3) = "fmt" Then
                    PosFormatting = i
                End If
            Else
                ' --- HAVE FORMATTING ---
                If PosDataStart < 37 Then
                    If StreamSz = "data" Then
                        PosDataStart = i
                        ' Skips the 4-byte marker and 4-byte size, so a data marker at 37 gives
                        ' 45.
                        AudioBytePos = PosDataStart + 4 + 4       ' --- "data" + 4 byte LittleEndian ---
                        Exit For
                    End If
                Else
                    If StreamSz = "data" Then FileClose(FileNum) : GoTo Err_Handler 'Invalid
                End If
            End If
        Next
        ' A data marker that is missing (0) or earlier than 37 is rejected before any fields are
        ' read.
        If PosDataStart < 37 Then FileClose(FileNum) : GoTo Err_Handler 'Invalid
        Dim IntStream As Integer, ShortStream As Short
        Dim udtFileHeader As udtWavFileHead
        ' Ids are read back as Integers so they compare directly with the integer constants in
        ' fnHeaderIsOk.
        FileGet(FileNum(0), IntStream, PosRiff)
        udtFileHeader.aChunkIdRiff = IntStream
        FileGet(FileNum(0), IntStream, PosWave)
        udtFileHeader.cRiffTypeIdWave = IntStream
        FileGet(FileNum(0), IntStream, PosFormatting)
        udtFileHeader.dChunkIdFmt = IntStream
        FileGet(FileNum(0), IntStream, PosDataStart)
        udtFileHeader.lChunkIdData = IntStream
        '
        FileGet(FileNum(0), IntStream, PosRiff + 4)
        udtFileHeader.bChunkDataSize = IntStream
        FileGet(FileNum(0), IntStream, PosFormatting + 4)
        udtFileHeader.eChunkDataSize = IntStream
        FileGet(FileNum(0), IntStream, PosDataStart + 4)
        udtFileHeader.mChunkDataSize = IntStream
        '
        FileGet(FileNum(0), IntStream, PosFormatting + 12)
        udtFileHeader.hSampleRate = IntStream
        FileGet(FileNum(0), IntStream, PosFormatting + 16)
        udtFileHeader.iAverageBytesPerSecond = IntStream
        FileClose(FileNum)
        FileNum(0) = FreeFile()
        FileOpen(FileNum(0), FilePath, OpenMode.Binary, OpenAccess.Read, , 2)
        FileGet(FileNum(0), ShortStream, PosFormatting + 8)
        udtFileHeader.fCompressionCode = ShortStream
        FileGet(FileNum(0), ShortStream, PosFormatting + 10)
        udtFileHeader.gNumberOfChannels = ShortStream
        FileGet(FileNum(0), ShortStream, PosFormatting + 20)
        udtFileHeader.jBlockAlign = ShortStream
        FileGet(FileNum(0), ShortStream, PosFormatting + 22)
        udtFileHeader.kSignificantBitsPerSample = ShortStream
        FileClose(FileNum)
        ' Passing the real size enforces that the RIFF size equals the file size minus 8 and that
        ' the data end lies within the file.
        If fnHeaderIsOk(udtFileHeader, FileSize) = False Then GoTo Err_Handler
        fnGetFileHeader = udtFileHeader
        Exit Function

Err_Handler:
        On Error Resume Next
        fnGetFileHeader.aChunkIdRiff = (0)
        fnGetFileHeader.bChunkDataSize = (0)
        fnGetFileHeader.cRiffTypeIdWave = (0)
        fnGetFileHeader.dChunkIdFmt = (0)
        fnGetFileHeader.eChunkDataSize = (0)
        fnGetFileHeader.fCompressionCode = (0)
        fnGetFileHeader.gNumberOfChannels = (0)
        fnGetFileHeader.hSampleRate = (0)
        fnGetFileHeader.iAverageBytesPerSecond = (0)
        fnGetFileHeader.jBlockAlign = (0)
        fnGetFileHeader.kSignificantBitsPerSample = (0)
        fnGetFileHeader.lChunkIdData = (0)
        fnGetFileHeader.mChunkDataSize = (0)
    End Function

    ''' <summary>
    ''' Validates the header without size checks, deletes the file first when IsNewFile is set, and
    ''' writes the 44-byte header at position 1, overwriting the first 44 bytes of an existing file.
    ''' For an existing file it can also pad the audio to whole blocks. It then writes both size
    ''' fields from the actual length, into the file and into FileHeader through ByRef.
    ''' </summary>
    Private Function fnPutFileHeader(ByRef FileHeader As udtWavFileHead, Optional ByRef FilePath As String = "", Optional ByVal IsNewFile As Boolean = False, Optional ByVal ApplyZeroPadding As Boolean = False) As Boolean
        On Error GoTo Err_Handler
        Dim PutData As Byte
        Dim FileNum(0) As Integer
        If fnHeaderIsOk(FileHeader) = False Then GoTo Err_Handler
        If FilePath = "" Then GoTo Err_Handler 'Invalid

        If IsNewFile Then
            'If the file already exists, then kill it so we
            'can create a fresh new file...
            If My.Computer.FileSystem.FileExists(FilePath) Then My.Computer.FileSystem.DeleteFile(FilePath)
        End If

        FileNum(0) = FreeFile()
        FileOpen(FileNum(0), FilePath, OpenMode.Binary, OpenAccess.Write, , 44)
        ' A structure written with FilePut goes out field by field in declaration order, starting
        ' at the first byte.
        FilePut(FileNum(0), FileHeader, 1)

        If IsNewFile = False Then
            'We are editing an existing file, so let's preserve any "extra" data
            'on the END of the file improperly misaligned...
            Dim FileBytes As Integer
            Dim NumberOfBlocks As Integer
            Dim NumberOfExtras As Integer
            ' Bytes after the header, that is, the audio and anything appended after it.
            FileBytes = LOF(FileNum(0)) - 44
            If FileBytes > 0 Then
                'Get Known Values...
                Select Case ApplyZeroPadding
                    Case True
                        'This fills the last block with zero valued bytes at the END
                        'OF THE FILE, in order for the first byte at the end to
                        'be in shift or "byte alignment".  This nicely matches the
                        'major programming views for reading this file...
                        NumberOfBlocks = FileBytes \ FileHeader.jBlockAlign
                        NumberOfExtras = FileBytes Mod FileHeader.jBlockAlign
                        If NumberOfExtras > 0 Then
                            PutData = 0
                            Dim c As Integer
                            For c = 1 To FileHeader.jBlockAlign - NumberOfExtras
                                ' Each zero byte is written at LOF + 1, the position just past the
                                ' current end of the file.
                                FilePut(FileNum(0), PutData, LOF(FileNum(0)) + 1)
                            Next
                        End If
                    Case False
                        'Do not apply zero padding after the audio data...
                End Select
            End If

            'Now calculate some values we will need to know for update
            'the file header information.  Be sure that file is not "fractional"
            'so that we can calculate valid correct values...
            FileHeader.bChunkDataSize = LOF(FileNum(0)) - 8
            ' For example, a 2048-byte file gives a RIFF size of 2040 and a data size of 2004,
            ' which is everything after the 44-byte header.
            FileHeader.mChunkDataSize = FileHeader.bChunkDataSize - 36

            'Change the values in the file header to the correct information...
            FilePut(FileNum(0), FileHeader.bChunkDataSize, 5)
            ' Positions 5 and 41 are the 1-based places of the two size fields, at header offsets
            ' 4 and 40.
            FilePut(FileNum(0), FileHeader.mChunkDataSize, 41)
        End If
        ' For a new file only the header is on disk here, with sizes taken from the sample count
        ' supplied by the caller.
        FileClose(FileNum)
        fnPutFileHeader = True
        Exit Function

Err_Handler:
        On Error Resume Next
        fnPutFileHeader = False

    End Function

    ''' <summary>
    ''' Returns the chosen path, or an empty string on cancel or error; fnGetFileInformation calls
    ''' it when no path was given and IsQuiet is False.
    ''' </summary>
    Public Function fnGetFilenameOpen(Optional ByVal DefaultTitle As String = "Open your wave file...", Optional ByVal DefaultFilter As String = "Wave Types (*.WAV)|*.wav|All types (*.*)|*.*") As String
        On Error GoTo Err_Handler
        Dim OpenDialog As New System.Windows.Forms.OpenFileDialog
        With OpenDialog
            .ReadOnlyChecked = True
            .Multiselect = False
            .Title = DefaultTitle
            .Filter = DefaultFilter

            If .ShowDialog() = Windows.Forms.DialogResult.OK Then
                fnGetFilenameOpen = .FileName
            Else
                GoTo Err_Handler
            End If
        End With
        Exit Function
Err_Handler:
        On Error Resume Next
        fnGetFilenameOpen = "" 'No Filename...
    End Function

    ''' <summary>
    ''' Returns the chosen path, or an empty string on cancel or error; fnPutFileInformation calls
    ''' it for an empty path when IsQuiet is False.
    ''' </summary>
    Public Function fnGetFilenameSave(Optional ByVal DefaultTitle As String = "Save your wave file...", Optional ByVal DefaultFilter As String = "Wave Types (*.WAV)|*.wav|All types (*.*)|*.*", Optional ByVal DefaultExtension As String = "wav") As String
        On Error GoTo Err_Handler
        Dim SaveDialog As New System.Windows.Forms.SaveFileDialog
        With SaveDialog
            .SupportMultiDottedExtensions = False
            .Title = DefaultTitle
            .Filter = DefaultFilter
            .DefaultExt = DefaultExtension

            If .ShowDialog() = Windows.Forms.DialogResult.OK Then
                fnGetFilenameSave = .FileName
            Else
                GoTo Err_Handler
            End If
        End With
        Exit Function
Err_Handler:
        On Error Resume Next
        fnGetFilenameSave = "" 'No Filename...
    End Function

    ''' <summary>
    ''' The description is set only when it is non-blank after trimming; cancel or error return an
    ''' empty string.
    ''' </summary>
    Public Function fnGetFoldernameOpen(Optional ByVal DefaultDescription As String = "") As String
        On Error GoTo Err_Handler
        Dim OpenDialog As New System.Windows.Forms.FolderBrowserDialog
        With OpenDialog
            .ShowNewFolderButton = True
            DefaultDescription = Trim(DefaultDescription)
            If DefaultDescription <> "" Then .Description = DefaultDescription

            If .ShowDialog() = Windows.Forms.DialogResult.OK Then
                fnGetFoldernameOpen = .SelectedPath
            Else
                GoTo Err_Handler
            End If
        End With
        Exit Function
Err_Handler:
        On Error Resume Next
        fnGetFoldernameOpen = "" 'No Filename...
    End Function

End Module
