#Region "Imports"
Imports _DeluxeMasteringSuite.modWaveAnalysis7
Imports _DeluxeMasteringSuite.modWaveEffects7
Imports _DeluxeMasteringSuite.modWaveFile7
Imports _DeluxeMasteringSuite.modWavePlay7
#End Region

'
Module modWaveWrapper7
    '
    ' ContentIndex up to about line 150 ================================================================================
    '
    ' (WRAPPER) Sub    : fnWrap_IsCancelled_Set
    ' (WRAPPER) Function : fnWrap_IsCancelled_Get
    ' (WRAPPER) Function : fnWrap_IsMaxSoundPressure
    ' (PRIVATE) Variable : booIsCancelled
    ' (WRAPPER) Function : fnWrap_FileSegment
    ' (WRAPPER) Function : fnWrap_EqualizerInsert
    ' (WRAPPER) Function : fnWrap_Play
    ' (WRAPPER) Function : fnWrap_FileInfo
    ' (WRAPPER) Structure AudioInfo
    ' (WRAPPER) Function : fnWrap_WavefileScan
    '
    ' ContentIndex after line 150 ======================================================================================
    '
    ' (WRAPPER) Function : fnWrap_PeakScan
    ' (WRAPPER) Function : fnWrap_VolumeBoost
    ' (WRAPPER) Function : fnWrap_VolumeClip
    ' (WRAPPER) Function : fnWrap_VolumeNoisegate
    ' (WRAPPER) Function : fnWrap_VolumeTarget
    ' (WRAPPER) Function : fnWrap_VolumeCompress
    ' (WRAPPER) Function : fnWrap_VolumeIncrease
    ' (WRAPPER) Function : fnWrap_VolumeDecrease
    ' (WRAPPER) Function : fnWrap_VolumeLimit
    ' (WRAPPER) Function : fnWrap_Reverb
    ' (WRAPPER) Function : fnWrap_StereoWidth
    ' (WRAPPER) Function : fnWrap_AnalogueTape
    ' (WRAPPER) Function : fnWrap_VolumeDither
    ' (WRAPPER) Function : fnWrap_Smooth
    ' (WRAPPER) Function : fnWrap_FormatConvert
    ' (WRAPPER) Sub      : fnWrap_FileCopy
    ' (WRAPPER) Sub      : fnWrap_FileMix
    ' (WRAPPER) Sub      : fnWrap_ChannelClone
    ' (WRAPPER) Function : fnWrap_Decibels
    ' (WRAPPER) Function : fnWrap_Percent
    ' (WRAPPER) Function : fnWrap_LoudestFactor
    ' (WRAPPER) Function : fnWrap_LowestCeiling
    ' (WRAPPER) Function : fnWrap_GetFilePathOpen
    ' (WRAPPER) Function : fnWrap_GetFilePathSave
    ' (WRAPPER) Function : fnWrap_GetFolderPath
    '
    ' ==================================================================================================================
    '
    Private booIsCancelled As Boolean
    '
    Public Sub fnWrap_IsCancelled_Set(Optional ByVal NewValue As Boolean = False)
        ' Stores the value that the buffer loops below read right after each Application.DoEvents.
        ' A call made from an event handled during one of those yields sends the running loop to
        ' its PROC_ERR clean-up at the next whole-percent progress step. With no argument it
        ' clears the flag. Every loop except the one in fnWrap_EqualizerInsert sets booIsCancelled
        ' to False before its first block, so a True stored before a run starts has no effect on
        ' that run.
        On Error GoTo PROC_ERR
        '
        booIsCancelled = NewValue
        '
PROC_EXIT:
        ' Keeps the normal path out of the PROC_ERR block that follows.
        Exit Sub
PROC_ERR:
        ' If the assignment itself raises, the flag is forced back to False, so a failed call
        ' never leaves a cancel pending.
        On Error Resume Next
        '
        booIsCancelled = False
        '
        GoTo PROC_EXIT
    End Sub
    ''' <summary>
    ''' Reports the flag to callers outside the module; the loops here read booIsCancelled directly
    ''' instead. A failure while reading yields False, the same answer as not cancelled.
    ''' </summary>
    Public Function fnWrap_IsCancelled_Get() As Boolean
        On Error GoTo PROC_ERR
        '
        fnWrap_IsCancelled_Get = booIsCancelled
        '
PROC_EXIT:
        Exit Function
PROC_ERR:
        On Error Resume Next
        fnWrap_IsCancelled_Get = False
        '
        GoTo PROC_EXIT
    End Function
    ''' <summary>
    ''' Forwards IsPeakPressure to fnPowerIsMaximum and passes its answer back. Because the error
    ''' path also returns False, False means either that the check said no or that the call raised.
    ''' </summary>
    Public Function fnWrap_IsMaxSoundPressure(Optional ByVal IsPeakPressure As Boolean = False) As Boolean
        On Error GoTo PROC_ERR
        '
        fnWrap_IsMaxSoundPressure = fnPowerIsMaximum(IsPeakPressure)
        '
PROC_EXIT:
        Exit Function
PROC_ERR:
        On Error Resume Next
        fnWrap_IsMaxSoundPressure = False
        '
        GoTo PROC_EXIT
    End Function
    ''' <summary>
    ''' Cuts a piece of FileSource into FileDestination with faded edges. fnBuff_FileToFile writes
    ''' the piece to a temporary file using PercentCentre and LengthSeconds. fnWrap_FileInfo then
    ''' reads that file's sample rate, the whole temporary file is loaded into one sample array and
    ''' deleted, the array is faded in and then out on both sides, and fnBuff_BufferPut writes it at
    ''' the requested BitDepth and Channels with the temporary file's rate. The cursor shows a wait
    ''' state throughout and is restored on both exits; the result is 0 either way.
    ''' </summary>
    Public Function fnWrap_FileSegment(ByRef ParentForm As Form,
    Optional ByVal FileSource As String = "",
    Optional ByVal PercentCentre As Double = 0.5,
    Optional ByVal LengthSeconds As Double = 10.0,
    Optional ByVal FileDestination As String = "",
    Optional ByVal BitDepth As Short = 16,
    Optional ByVal Channels As Short = 2) As Double
        ' Any failure skips every remaining step and lands in PROC_ERR, which only restores the
        ' cursor and returns 0.
        On Error GoTo PROC_ERR
        '
        ParentForm.Cursor = Cursors.WaitCursor
        '
        Dim objBufferIn As New clsWaveFileBuffer7
        ' Each stage gets its own buffer object: objBufferIn for the cut, objBufferVolMax for
        ' reading the piece back and objBufferOut for the final write.
        Dim objBufferVolMax As New clsWaveFileBuffer7
        Dim objBufferOut As New clsWaveFileBuffer7
        ' The two arrays take turns: the piece is read into arrSamplesEnveloped, the fade-in
        ' result goes into arrSamples, and the fade-out result goes back into arrSamplesEnveloped,
        ' which is what gets written.
        Dim arrSamples() As Short
        Dim arrSamplesEnveloped() As Short
        '
        Dim strTempFilePath As String = IO.Path.GetTempFileName
        '
        fnWrap_FileSegment = objBufferIn.fnBuff_FileToFile(FileSource, strTempFilePath, PercentCentre, LengthSeconds)
        '
        Dim sngBitDepth As Short
        Dim sngChannels As Short
        Dim intSampleRate As Integer
        Dim intSamplesPerChannel As Integer
        Dim strPlayTime As String = ""
        ' fnWrap_FileInfo returns 0, so this assignment replaces the cut's result with 0. The call
        ' is made for its ByRef outputs, and of those only intSampleRate is used later, as the
        ' rate of the final write.
        fnWrap_FileSegment = fnWrap_FileInfo(strTempFilePath, sngBitDepth, sngChannels, intSampleRate, intSamplesPerChannel, strPlayTime)
        '
        arrSamplesEnveloped = objBufferVolMax.fnBuff_BufferGet(0, strTempFilePath, True)
        '
        If IO.File.Exists(strTempFilePath) Then
            ' GetTempFileName creates the file as soon as it returns a name, so it exists even if
            ' fnBuff_FileToFile put nothing into it. Removing it once its samples are in memory
            ' stops repeated calls from leaving temporary files behind.
            IO.File.Delete(strTempFilePath)
        End If
        '
        ' Fade in and out:
        arrSamples = fnFadeIn(arrSamplesEnveloped, udtLxR.b_BothSides, 0)
        ' Both fades get udtLxR.b_BothSides and 0, so left and right are shaped alike. The
        ' fade-out works on the fade-in's output, so both shapes end up in the final array instead
        ' of one replacing the other.
        arrSamplesEnveloped = fnFadeOut(arrSamples, udtLxR.b_BothSides, 0)
        '
        If IO.File.Exists(FileDestination) Then
            ' An older file at the destination is removed first so the single write below starts a
            ' new file.
            IO.File.Delete(FileDestination)
        End If
        '
        Call objBufferOut.fnBuff_BufferPut(arrSamplesEnveloped, FileDestination, BitDepth, Channels, intSampleRate)
        '
        fnWrap_FileSegment = 0
        ' Reached only when every step succeeded; the cursor is restored here because this path
        ' leaves by Exit Function before PROC_ERR.
        ParentForm.Cursor = Cursors.Default
        '
PROC_EXIT:
        Exit Function
PROC_ERR:
        ' On Error Resume Next lets the clean-up run even when ParentForm itself is what failed,
        ' so a failure inside the handler cannot raise a second error out of the function.
        On Error Resume Next
        ParentForm.Cursor = Cursors.Default
        fnWrap_FileSegment = 0
        '
        GoTo PROC_EXIT
    End Function
    ''' <summary>
    ''' Copies FileSource to FileDestination in half-second blocks and, at the positions listed in
    ''' InsLocSecs, replaces a block with a cosine tone. The tone's pitch is random between half and
    ''' double FrequencyHz, and its loudness follows the block's own peak times a factor derived
    ''' from LevelFactor. Its first and last parts are blended with the original samples so the tone
    ''' fades in and out. InsLocSecs is consumed in order from index 0, so its entries need to be
    ''' ascending whole numbers; an entry smaller than the running count never matches again, and
    ''' the entries after it are then never reached. There is no cancel check, and the result is 0
    ''' on both paths.
    ''' </summary>
    Public Function fnWrap_EqualizerInsert(ByRef ParentForm As Form,
    ByRef ProgressUpdater As ProgressBar,
    ByRef InsLocSecs() As Integer,
    Optional ByRef FileSource As String = "",
    Optional ByVal FrequencyHz As Integer = 1764,
    Optional ByVal LevelFactor As Double = 0.5,
    Optional ByRef FileDestination As String = "",
    Optional ByVal BitDepth As Short = 16,
    Optional ByVal Channels As Short = 2) As Double
        On Error GoTo PROC_ERR
        '
        ParentForm.Cursor = Cursors.WaitCursor
        '
        Dim objBufferIn As New clsWaveFileBuffer7
        Dim objBufferOut As New clsWaveFileBuffer7
        '
        Dim sngPeakLevel As Double
        '
        Dim intReturned As Integer
        ' Set to 0.5 s before the loop. That length goes to both buffer objects, and half of it,
        ' 0.25, is added to the position counter dblFileDurationSecs after each written block.
        Dim dblBuffDurationSecs As Double
        '
        Dim arrData() As System.Double = New Double(0) {}
        ' A mono wave sample ready to sound bites within. Its existing length determines the length of the bites.
        '
        ' Ensure sensible input:
        If LevelFactor < 0.0 Then : LevelFactor = 0.0 : End If
        ' After this clamp, LevelFactor is mapped from 0..1 onto 0.382..1.0 as 0.382 + LevelFactor
        ' × 0.618. The default 0.5 becomes 0.691, 0 becomes 0.382 and 1 stays 1.0, so no input
        ' silences the tone completely.
        If LevelFactor > 1.0 Then : LevelFactor = 1.0 : End If
        '
        ' Adjust usefully:
        LevelFactor = 0.382 + (LevelFactor * 0.618)
        '
        Dim volAmplitude As Short
        ' Angular frequency: once it is set to 2π × intMaxtone, cos(dblF1 × t), with t in seconds,
        ' is a wave of intMaxtone Hz.
        Dim dblF1 As Double
        '
        Dim intSampleRate As Integer
        ' dblTcycle is the time of the current frame and dblTstep is one sample period; at 44100
        ' Hz each step adds about 22.7 microseconds.
        Dim dblTcycle As Double
        Dim dblTstep As Double
        Dim intSampleIndex As Integer
        '
        Dim intMiddleLow As Integer
        Dim intMiddleHi As Integer
        '
        Dim intMaxtone As Integer
        ' Index of the next InsLocSecs entry. It only moves forward, one step per inserted tone,
        ' and once it passes UBound(InsLocSecs) no further tones are inserted.
        Dim intSndCount As Integer = 0
        ' Length in array elements of the fade-in and fade-out parts of a tone, recomputed for
        ' each tone from that block's size.
        Dim intRampPartSamples As Integer
        Dim intRampA As Integer
        Dim dblRampPercent As Double
        Dim ctr As Integer
        '
        Dim dblFileDurationSecs As Double = 0
        '
        ' Get the frequency between low and high tones:
        intMiddleLow = FrequencyHz \ 2
        ' Integer division sets the lower bound. The default 1764 Hz gives 882 and 3528, an octave
        ' on each side; an odd value such as 1765 gives 882 and 3530.
        intMiddleHi = FrequencyHz * 2
        '
        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        dblBuffDurationSecs = 0.5
        '
        Call objBufferIn.fnBuff_BufferSeconds_Set(dblBuffDurationSecs)
        ' The output object is set from the value the input object reports back rather than from
        ' 0.5 directly, so both use the same block length whatever the input object made of the
        ' request.
        Call objBufferOut.fnBuff_BufferSeconds_Set(objBufferIn.fnBuff_BufferSeconds_Get)
        '
        ' Make sure we never attemt to overwrite:
        If IO.File.Exists(FileDestination) Then
            ' Every block is written to this same path, so an older file there is removed before
            ' the first write.
            IO.File.Delete(FileDestination)
        End If
        Dim sngBitDepth As Short
        Dim sngChannels As Short
        Dim intSamplesPerChannel As Integer
        Dim strPlayTime As String = ""
        ' fnWrap_FileInfo returns 0, which starts the position counter at 0. The call's useful
        ' output is intSampleRate, which the tone generation, the frequency clamp and every write
        ' depend on.
        dblFileDurationSecs = fnWrap_FileInfo(FileSource, sngBitDepth, sngChannels, intSampleRate, intSamplesPerChannel, strPlayTime)
        '
        ProgressUpdater.Minimum = 0
        ' The bar works in whole percent from 0 to 100, matching the rounding of 100 ×
        ' dblBuffPosPercent below.
        ProgressUpdater.Maximum = 100
        ProgressUpdater.Value = ProgressUpdater.Minimum
        Dim intProgressLastCalced As Integer = ProgressUpdater.Value
        Dim intProgressCurrentCalc As Integer
        '
        ' Process in buffers:
        Dim dblBuffPosPercent As Double = 0.0
        ' Nothing in the loop body assigns dblBuffPosPercent; the read call advances it, and the
        ' loop ends once it reaches 1.
        While dblBuffPosPercent < 1
            '
            Dim arrSamples() As Short
            '
            arrSamples = objBufferIn.fnBuff_BufferGet_Mix(dblBuffPosPercent, FileSource)
            ' A pass in which the read left the position at 0 writes nothing; only passes that
            ' carry a block are examined and written.
            If dblBuffPosPercent > 0 Then
                '
                If intSndCount <= UBound(InsLocSecs) Then
                    '
                    If CInt(dblFileDurationSecs) = InsLocSecs(intSndCount) Then
                        ' We've found our location, so sound a tone:
                        '
                        sngPeakLevel = fnMaximumScan(arrSamples, udtLxR.b_BothSides)
                        ' A tone goes in only when the block's peak is above 0. The match test
                        ' uses CInt of the counter, which rounds halves to even, so counters of
                        ' 1.5, 1.75, 2.0, 2.25 and 2.5 all give 2 and up to five blocks in a row
                        ' can match an entry of 2; the first of them with sound gets the tone. A
                        ' silent matching block is written unchanged, and the same entry is tried
                        ' again on the next block.
                        If sngPeakLevel > 0.0 Then
                            '
                            intMaxtone = intMiddleLow + _
                                CInt(Math.Round(CDbl(Rnd()) * (intMiddleHi - intMiddleLow + 1), 0))
                            ' intMaxtone is intMiddleLow + Round(Rnd × (intMiddleHi − intMiddleLow
                            ' + 1)); with the defaults that is 882 + Round(Rnd × 2647), from 882
                            ' to 3529 Hz. The clamp keeps it between SampleRate \ 400 and
                            ' SampleRate \ 8. At 44100 Hz that is 110 to 5512, which leaves the
                            ' default range alone; at 8000 Hz it is 20 to 1000, and every pitch
                            ' above 1000 becomes 1000.
                            If intMaxtone < intSampleRate \ 400 Then intMaxtone = intSampleRate \ 400
                            ' The SampleRate \ 8 ceiling keeps at least 8 samples in each cycle of
                            ' the tone.
                            If intMaxtone > intSampleRate \ 8 Then intMaxtone = intSampleRate \ 8
                            ' Don't let low input break this limit
                            '
                            'Set up the frequency data.
                            'Our file will have two tracks, so we'll build one track to be overlayed.
                            ReDim arrData(UBound(arrSamples))
                            '
                            dblF1 = 2 * System.Math.PI * intMaxtone
                            dblTstep = 1.0 / intSampleRate
                            dblTcycle = 0
                            ' The tone track follows the block's interleaved layout. Each pass
                            ' writes one value to a left/right element pair and advances time by
                            ' one sample period, so a 44100-element stereo block at 44100 Hz gets
                            ' 22050 frames, half a second of tone. The phase restarts at 0 for
                            ' every tone because dblTcycle is reset just before. If the block has
                            ' an odd element count, its last element stays 0.
                            For intSampleIndex = 0 To UBound(arrData) - 1 Step 2
                                arrData(intSampleIndex) = System.Math.Cos(dblF1 * dblTcycle)
                                arrData(intSampleIndex + 1) = arrData(intSampleIndex)
                                dblTcycle = dblTcycle + dblTstep
                            Next
                            '
                            ' Create a ramp at start and end:
                            intRampPartSamples = ((UBound(arrSamples) + 1) \ 2) \ 100 ' = 1% of total
                            ' (UBound + 1) \ 2 is the frame count, \ 100 takes 1 % of it, and × 20
                            ' makes each ramp 20 % of the frames, which is a tenth of the
                            ' elements. For a 44100-element block: 22050 \ 100 = 220, and × 20 =
                            ' 4400 elements at each end.
                            intRampPartSamples = intRampPartSamples * 20
                            '
                            'Amplitude for the sound:
                            ' aim for 0.38 to 1.0 in the maximum dB or peak voltage of the orig.
                            ' to leave possibility of overlapping tones.
                            volAmplitude = CShort(32766 * sngPeakLevel * LevelFactor)
                            '
                            intRampA = UBound(arrData)
                            intSampleIndex = 0
                            ' Every element of the block is rewritten. Within the first
                            ' intRampPartSamples elements the tone fades in over the original,
                            ' within the last ones it fades out, and in between the original is
                            ' replaced by the tone. intSampleIndex moves in step with ctr, so
                            ' element ctr always takes tone element ctr.
                            For ctr = 0 To UBound(arrSamples)
                                '
                                If intSampleIndex > intRampA Then Exit For
                                '
                                If ctr <= intRampPartSamples Then
                                    '
                                    ' Ramp in:
                                    dblRampPercent = ctr / intRampPartSamples
                                    ' Mix weight p = ctr / ramp: the original keeps 1 − p and the
                                    ' tone gets p. With a 4400-element ramp, element 0 is all
                                    ' original, element 2200 is half and half, and element 4400 is
                                    ' all tone.
                                    arrSamples(ctr) = CShort(arrSamples(ctr) * (1.0 - dblRampPercent) +
                                    dblRampPercent * arrData(intSampleIndex) * volAmplitude)
                                    intSampleIndex += 1
                                    '
                                ElseIf ctr > UBound(arrSamples) - intRampPartSamples Then
                                    '
                                    ' Ramp out:
                                    dblRampPercent = (UBound(arrSamples) - ctr) / intRampPartSamples
                                    ' Here p = (UBound − ctr) / ramp falls toward 0 at the end.
                                    ' With UBound 44099 and a ramp of 4400, element 39700 has p =
                                    ' 4399/4400, almost pure tone, and the last element has p = 0,
                                    ' only the original, so the block ends at the level of the
                                    ' unmodified stream.
                                    arrSamples(ctr) = CShort(arrSamples(ctr) * (1.0 - dblRampPercent) +
                                    dblRampPercent * arrData(intSampleIndex) * volAmplitude)
                                    intSampleIndex += 1
                                    '
                                Else
                                    ' Sound at peak:
                                    arrSamples(ctr) = CShort(arrData(intSampleIndex) * volAmplitude)
                                    ' Between the ramps the block's own samples are dropped and
                                    ' only the scaled tone remains.
                                    intSampleIndex += 1
                                    '
                                End If
                                '
                            Next ctr
                            ' Counted once per tone, after the whole block has been rewritten;
                            ' matching blocks that were silent never reach this line.
                            intSndCount += 1
                            '
                        End If
                    End If
                End If
                '
                ' The writing process wont overload if you let the OS or your proggy do its "must-see Tv" thang
                intReturned = objBufferOut.fnBuff_BufferPut_Mix(arrSamples, FileDestination, BitDepth, Channels, intSampleRate)
                '
                dblFileDurationSecs += (dblBuffDurationSecs / 2)
            End If
            '
            ' Only send the update to the user if it has actually changed, not every possible amount:
            intProgressCurrentCalc = ProgressUpdater.Minimum + CInt(Math.Round((ProgressUpdater.Maximum - ProgressUpdater.Minimum) * dblBuffPosPercent, 0))
            ' The bar is updated, and the UI pumped, only when the rounded percent changes:
            ' Round(100 × position) turns 0.374 into 37 and 0.376 into 38. A run therefore makes
            ' about a hundred DoEvents calls at most, however many blocks it has.
            If intProgressCurrentCalc <> intProgressLastCalced Then
                ProgressUpdater.Value = intProgressCurrentCalc
                intProgressLastCalced = intProgressCurrentCalc
                ' DoEvents lets the form repaint and handle queued input between blocks while the
                ' loop is paused.
                Call Application.DoEvents()
            End If
            '
        End While
        ' Shows the bar as full on the normal path, whatever percent was computed last.
        ProgressUpdater.Value = ProgressUpdater.Maximum
        fnWrap_EqualizerInsert = 0
        ParentForm.Cursor = Cursors.Default
        '
PROC_EXIT:
        Exit Function
PROC_ERR:
        ' Clean-up runs under Resume Next, so a failing bar or form cannot stop the cursor reset
        ' or the 0 result.
        On Error Resume Next
        ProgressUpdater.Value = ProgressUpdater.Maximum
        ParentForm.Cursor = Cursors.Default
        fnWrap_EqualizerInsert = 0
        '
        GoTo PROC_EXIT
    End Function
    ''' <summary>
    ''' Hands FileSource to fnSoundPlay and returns 0 whether it reports True, reports False or
    ''' raises.
    ''' </summary>
    Public Function fnWrap_Play(ByVal FileSource As String) As Double
        On Error GoTo PROC_ERR
        '
        If fnSoundPlay(FileSource) = True Then
            '
        End If
        '
        fnWrap_Play = 0
        '
PROC_EXIT:
        Exit Function
PROC_ERR:
        On Error Resume Next
        fnWrap_Play = 0
        '
        GoTo PROC_EXIT
    End Function
    ''' <summary>
    ''' Reads FileSource's header through fnGetFileToRam, using a udtWaveFileInformation that
    ''' carries only the path and an empty time string. It then copies bit depth, channel count,
    ''' sample rate, per-channel sample count and formatted playing time into the ByRef arguments.
    ''' The function value is 0 on success and on failure, so callers rely on the outputs only. On a
    ''' failure, outputs assigned before the error keep their new values and the rest keep what the
    ''' caller passed in. The callers here pass fresh zero-initialised locals, and several of them
    ''' test the sample rate or sample count before going on.
    ''' </summary>
    Public Function fnWrap_FileInfo(
    ByVal FileSource As String,
    ByRef BitDepth As Short,
    ByRef Channels As Short,
    ByRef SampleRate As Integer,
    ByRef SamplesPerChannel As Integer,
    ByRef PlayingTime As String) As Double
        On Error GoTo PROC_ERR
        '
        Dim udtFileInfo As udtWaveFileInformation
        Dim arrSamples() As Byte
        '
        udtFileInfo.hFilePath = FileSource
        ' Starting iFormattedTime as an empty string means PlayingTime receives a string, not
        ' Nothing, even if fnGetFileToRam leaves that field alone.
        udtFileInfo.iFormattedTime = ""
        '
        arrSamples = fnGetFileToRam(udtFileInfo, 0, 0, True)
        '
        BitDepth = udtFileInfo.cSignificantBitsPerSample
        Channels = udtFileInfo.aNumberOfChannels
        SampleRate = udtFileInfo.bSampleRate
        If Channels > 0 Then
            ' dNumberOfSamples is divided by the channel count, so it is treated as the total
            ' across all channels: 88200 samples in a stereo file give 44100 per channel. Integer
            ' division drops any remainder, and a header with 0 channels gives 0 instead of a
            ' division error.
            SamplesPerChannel = udtFileInfo.dNumberOfSamples \ Channels
        Else
            SamplesPerChannel = 0
        End If
        PlayingTime = udtFileInfo.iFormattedTime
        '
        fnWrap_FileInfo = 0
        '
PROC_EXIT:
        Exit Function
PROC_ERR:
        On Error Resume Next
        fnWrap_FileInfo = 0
        '
        GoTo PROC_EXIT
    End Function
    ''' <summary>
    ''' Result record of fnWrap_WavefileScan. Being a Structure, it is returned and assigned by
    ''' value, so a caller's copy is not changed by a later scan. Amplitude and RMS fields are on
    ''' whatever scale fnVolMaxAmpRmsGet reports, and each *Both field takes the larger of its left
    ''' and right values.
    ''' </summary>
    Public Structure AudioInfo
        Dim a_Filepath As String
        Dim b_Bitdepth As Short
        Dim c_Channels As Short
        Dim d_Samplerate As Integer
        Dim e_BytesPerChannel As Integer
        Dim f_SamplesPerChannel As Integer
        ''' <summary>
        ''' Duration in seconds, computed as samples per channel ÷ sample rate: 441000 ÷ 44100 =
        ''' 10.0.
        ''' </summary>
        Dim g_Seconds As Double
        Dim h_TimeString As String
        ''' <summary>
        ''' RMS over the non-silent blocks only: the square root of the mean of the squared block
        ''' RMS values that were above 0.
        ''' </summary>
        Dim i_NonZeroRmsLeft As Double
        Dim j_NonZeroRmsRight As Double
        Dim k_NonZeroRmsBoth As Double
        Dim l_MaxAmplitudeLeft As Double
        Dim m_MaxAmplitudeRight As Double
        Dim n_MaxAmplitudeBoth As Double
        Dim o_AverageBpmLeft As Double
        Dim p_AverageBpmRight As Double
        Dim q_AverageBpmBoth As Double
        ''' <summary>
        ''' Noise figures come from fnNoiseThreshold over the per-block RMS arrays; t_NoiseRmsBoth
        ''' is the larger of the two.
        ''' </summary>
        Dim r_NoiseRmsLeft As Double
        Dim s_NoiseRmsRight As Double
        Dim t_NoiseRmsBoth As Double
        ''' <summary>
        ''' Three fresh names in the system temp folder with a .wav extension; the scan only builds
        ''' these paths and creates no files at them.
        ''' </summary>
        Dim u_TemppathMax As String
        Dim v_TemppathMed As String
        Dim w_TemppathMin As String
    End Structure
    ''' <summary>
    ''' Scans a wave file block by block and returns its format together with loudness, peak, BPM
    ''' and noise figures. It also fills the ByRef arrays with RMS and peak curves for drawing and
    ''' with positions from fnNum_FractalIndexes. The header comes from fnWrap_FileInfo, and the
    ''' block length is shrunk until at least 81 blocks fit in the file. Each block's left side, and
    ''' for stereo its right side, goes through fnVolMaxAmpRmsGet. After the last block the arrays
    ''' are trimmed, passed to fnVolBpmGet and fnNoiseThreshold, and resampled by fnNum_ArrayResizeX
    ''' to a fixed point count. A missing file, a zero bit depth, channel count or sample rate, a
    ''' cancel or any error returns a structure with every value zeroed and the four value arrays
    ''' cut to one element.
    ''' </summary>
    Public Function fnWrap_WavefileScan(
    ByVal FileSource As String,
    ByRef ParentForm As Form,
    ByRef ProgressBarLeft As ProgressBar,
    ByRef RmsValuesLeft() As Double,
    ByRef RmsValuesRight() As Double,
    ByRef HighestAmpsLeft() As Double,
    ByRef HighestAmpsRight() As Double,
    ByRef PipLocateSecsLeft() As Integer,
    ByRef PipLocateSecsRight() As Integer) As AudioInfo
        On Error GoTo PROC_ERR
        '
        ParentForm.Cursor = Cursors.WaitCursor
        '
        Dim intRmsValuesCount As Integer
        ' Starting block length of 1/9 s, about 0.111 s. Files of 9 s or more keep it, since 81
        ' such blocks take exactly 9 s.
        Dim dblBuffDurationSecs As Double = 1 / 9
        '
        ReDim RmsValuesLeft(0)
        ReDim RmsValuesRight(0)
        ReDim HighestAmpsLeft(0)
        ReDim HighestAmpsRight(0)
        ReDim PipLocateSecsLeft(0)
        ReDim PipLocateSecsRight(0)
        '
        Dim objBufferVolRms As New clsWaveFileBuffer7
        '
        Dim udtAudioInfo As AudioInfo
        ' A separate, untouched instance that the failure path returns, so a partly filled
        ' udtAudioInfo is never handed back.
        Dim udtAudioInfoFailed As AudioInfo
        Dim sngHighestAmplitudeLeft As Double = 0.0
        Dim sngHighestAmplitudeRight As Double = 0.0
        Dim sngLoudestAmplitudeLeft As Double = 0.0
        Dim sngLoudestAmplitudeRight As Double = 0.0
        Dim intMaxSensibleNumberOfBars As Integer
        '
        Dim sngBitDepth As Short = 0
        Dim sngChannels As Short = 0
        Dim intSampleRate As Integer = 0
        Dim intSamplesPerChannel As Integer = 0
        Dim strPlayTime As String = fnFormatTime(0)
        Dim dblTotalSeconds As Double = 0
        '
        Dim intProgressLastCalced As Integer = 0
        Dim intProgressCurrentCalc As Integer = 0
        '
        Dim RmsSquareSumLeft As Double = 0.0
        Dim RmsSquareSumRight As Double = 0.0
        '
        Dim intCountNonZeroLeft As Integer = 0
        Dim intCountNonZeroRight As Integer = 0
        '
        Dim arrVolRmsLeft() As Double
        Dim arrVolRmsRight() As Double
        Dim arrHighestAmplitudeLeft() As Double
        Dim arrHighestAmplitudeRight() As Double
        Dim arrSamples(0) As Short
        Dim intBlockIndex As Integer = 0
        Dim intPipCtrRight As Integer = 0
        '
        ' Initial invokation to obtain total seconds and such:
        dblTotalSeconds = fnWrap_FileInfo(FileSource, sngBitDepth, sngChannels, intSampleRate, intSamplesPerChannel, strPlayTime)
        ' Divides the block length by 1.618034 until 81 blocks fit in the file. For a 5 s file: 81
        ' × 0.1111 = 9 > 5, so the length becomes 0.0687 s; 81 × 0.0687 = 5.56 > 5, so 0.0424 s;
        ' 81 × 0.0424 = 3.44 fits, and the file is read in 0.0424 s blocks, about 118 of them.
        While dblBuffDurationSecs * 81 > intSamplesPerChannel / intSampleRate
            dblBuffDurationSecs = dblBuffDurationSecs / 1.618034
        End While
        '
        If FileIO.FileSystem.FileExists(FileSource) Then
            udtAudioInfo.a_Filepath = FileSource
        Else
            GoTo PROC_ERR
        End If
        ' bitdepth obtained above...
        udtAudioInfo.b_Bitdepth = sngBitDepth
        ' These three nested tests have no Else. If the bit depth, channel count or sample rate is
        ' 0, execution drops past the End If lines straight into PROC_ERR, which serves as the
        ' failure return.
        If udtAudioInfo.b_Bitdepth > 0 Then
            udtAudioInfo.c_Channels = sngChannels
            If udtAudioInfo.c_Channels > 0 Then
                udtAudioInfo.d_Samplerate = intSampleRate
                If udtAudioInfo.d_Samplerate > 0 Then
                    ' This is the total data size. For example, 44100 samples per channel at 2
                    ' channels and 16 bits gives 44100 × 2 × 16 \ 8 = 176400. The product is
                    ' taken in Long, so a long file does not overflow before the division.
                    udtAudioInfo.e_BytesPerChannel = CLng(intSamplesPerChannel) * sngChannels * sngBitDepth \ 8
                    udtAudioInfo.f_SamplesPerChannel = intSamplesPerChannel
                    ' Duration is computed here from the header values rather than taken from
                    ' fnWrap_FileInfo's return value, which is 0.
                    udtAudioInfo.g_Seconds = intSamplesPerChannel / intSampleRate
                    udtAudioInfo.h_TimeString = strPlayTime
                    udtAudioInfo.i_NonZeroRmsLeft = 0
                    udtAudioInfo.j_NonZeroRmsRight = 0
                    udtAudioInfo.k_NonZeroRmsBoth = 0
                    udtAudioInfo.l_MaxAmplitudeLeft = 0
                    udtAudioInfo.m_MaxAmplitudeRight = 0
                    udtAudioInfo.n_MaxAmplitudeBoth = 0
                    udtAudioInfo.o_AverageBpmLeft = 0
                    udtAudioInfo.p_AverageBpmRight = 0
                    udtAudioInfo.q_AverageBpmBoth = 0
                    udtAudioInfo.r_NoiseRmsLeft = 0
                    udtAudioInfo.s_NoiseRmsRight = 0
                    udtAudioInfo.t_NoiseRmsBoth = 0
                    udtAudioInfo.u_TemppathMax = System.IO.Path.Combine(System.IO.Path.GetTempPath(), System.IO.Path.GetRandomFileName() & ".wav")
                    udtAudioInfo.v_TemppathMed = System.IO.Path.Combine(System.IO.Path.GetTempPath(), System.IO.Path.GetRandomFileName() & ".wav")
                    udtAudioInfo.w_TemppathMin = System.IO.Path.Combine(System.IO.Path.GetTempPath(), System.IO.Path.GetRandomFileName() & ".wav")
                    ' Only now is the shrunken block length applied; every read in the loop comes
                    ' in blocks of this length.
                    Call objBufferVolRms.fnBuff_BufferSeconds_Set(dblBuffDurationSecs)

                    ' Estimated block count, rounded, plus one spare slot. For the 5 s file, 5 /
                    ' 0.0424 ≈ 117.8 rounds to 118, plus 1 gives 119, so indexes 0 to 119 exist.
                    ' After the loop the arrays are trimmed to the blocks actually read.
                    intRmsValuesCount = CInt(Math.Round(((intSamplesPerChannel / intSampleRate) / dblBuffDurationSecs), 0)) + 1
                    ReDim RmsValuesLeft(intRmsValuesCount)
                    ReDim RmsValuesRight(intRmsValuesCount)
                    ReDim HighestAmpsLeft(intRmsValuesCount)
                    ReDim HighestAmpsRight(intRmsValuesCount)
                    sngLoudestAmplitudeLeft = 0.0
                    sngLoudestAmplitudeRight = 0.0
                    RmsSquareSumLeft = 0.0
                    RmsSquareSumRight = 0.0
                    intCountNonZeroLeft = 0
                    intCountNonZeroRight = 0
                    '
                    booIsCancelled = False
                    ProgressBarLeft.Minimum = 0
                    ProgressBarLeft.Maximum = 100
                    ProgressBarLeft.Value = ProgressBarLeft.Minimum
                    ' Starts at -1 because it is incremented before use. The first block with data
                    ' lands at index 0; after the loop the value is the index of the last block
                    ' read, or still -1 if none was.
                    intBlockIndex = -1
                    intProgressLastCalced = ProgressBarLeft.Value
                    '
                    Dim dblBuffPosPercent As Double = 0.0

                    While dblBuffPosPercent < 1 ' any percentage higher than 1 recurrs the stream again.
                        ' Returns a stereo signal:
                        arrSamples = objBufferVolRms.fnBuff_BufferGet(dblBuffPosPercent, FileSource, False)
                        If dblBuffPosPercent > 0.0 Then ' means data is filled into the buffer.
                            intBlockIndex += 1
                            '
                            Call fnVolMaxAmpRmsGet(arrSamples, udtLxR.a_LeftOnly, HighestAmpsLeft(intBlockIndex), RmsValuesLeft(intBlockIndex))
                            ' Only blocks with RMS above 0 count toward the overall figure, so
                            ' silence does not pull it down. Blocks of 0.2, 0 and 0.4 give √((0.04
                            ' + 0.16) / 2) = √0.1 ≈ 0.316, instead of the 0.258 that all three
                            ' would give.
                            If RmsValuesLeft(intBlockIndex) > 0.0 Then
                                RmsSquareSumLeft += RmsValuesLeft(intBlockIndex) ^ 2
                                intCountNonZeroLeft += 1
                            End If
                            sngHighestAmplitudeLeft = HighestAmpsLeft(intBlockIndex)
                            ' Running maximum of the per-block peaks; its final value becomes
                            ' l_MaxAmplitudeLeft.
                            If sngHighestAmplitudeLeft > sngLoudestAmplitudeLeft Then sngLoudestAmplitudeLeft = sngHighestAmplitudeLeft
                            '
                            If udtAudioInfo.c_Channels > 1 Then
                                ' Right (if exists) Channel:
                                Call fnVolMaxAmpRmsGet(arrSamples, udtLxR.c_RightOnly, HighestAmpsRight(intBlockIndex), RmsValuesRight(intBlockIndex))
                                If RmsValuesRight(intBlockIndex) > 0.0 Then
                                    RmsSquareSumRight += RmsValuesRight(intBlockIndex) ^ 2
                                    intCountNonZeroRight += 1
                                End If
                                sngHighestAmplitudeRight = HighestAmpsRight(intBlockIndex)
                                If sngHighestAmplitudeRight > sngLoudestAmplitudeRight Then sngLoudestAmplitudeRight = sngHighestAmplitudeRight
                                '
                            Else
                                ' mono file
                                '
                                RmsValuesRight(intBlockIndex) = RmsValuesLeft(intBlockIndex)
                                ' For mono, the right-side figures copy the left ones on every
                                ' block, so after the last block they equal the left totals and
                                ' the right-side results match the left ones.
                                RmsSquareSumRight = RmsSquareSumLeft
                                intCountNonZeroRight = intCountNonZeroLeft
                                HighestAmpsRight(intBlockIndex) = HighestAmpsLeft(intBlockIndex)
                                sngLoudestAmplitudeRight = sngLoudestAmplitudeLeft
                            End If
                        End If
                        '
                        ' Only send the update to the user if it has actually changed, not every possible amount:
                        intProgressCurrentCalc = ProgressBarLeft.Minimum + CInt(Math.Round((ProgressBarLeft.Maximum - ProgressBarLeft.Minimum) * dblBuffPosPercent, 0))
                        ' The cancel test sits inside the whole-percent throttle, so a cancel is
                        ' noticed only when the percent changes, at most about a hundred times per
                        ' scan.
                        If intProgressCurrentCalc <> intProgressLastCalced Then
                            ProgressBarLeft.Value = intProgressCurrentCalc
                            intProgressLastCalced = intProgressCurrentCalc
                            Call Application.DoEvents()  ' ' <- denies all 'fireworks'.
                            '
                            ' Return control to the GUI when the user has clicked cancel:
                            If booIsCancelled Then GoTo PROC_ERR
                            '
                        End If

                    End While
                    '
                    ' End of file. Extract the required values:
                    If intBlockIndex >= 0 Then '
                        ' A file whose blocks were all silent keeps the 0 set earlier instead of
                        ' dividing by zero.
                        If intCountNonZeroLeft > 0 Then
                            udtAudioInfo.i_NonZeroRmsLeft = Math.Sqrt(RmsSquareSumLeft / intCountNonZeroLeft)
                        End If
                        '
                        If udtAudioInfo.c_Channels > 1 Then

                            If intCountNonZeroRight > 0 Then
                                udtAudioInfo.j_NonZeroRmsRight = Math.Sqrt(RmsSquareSumRight / intCountNonZeroRight)
                            End If

                        Else
                            ' mono file
                            udtAudioInfo.j_NonZeroRmsRight = udtAudioInfo.i_NonZeroRmsLeft
                        End If
                        ' Loudness:
                        ' get the highest rms value in both channels:
                        udtAudioInfo.k_NonZeroRmsBoth = udtAudioInfo.i_NonZeroRmsLeft
                        ' The louder side wins: left 0.30 and right 0.25 give k_NonZeroRmsBoth
                        ' 0.30. The peak figures below are combined the same way.
                        If udtAudioInfo.j_NonZeroRmsRight > udtAudioInfo.k_NonZeroRmsBoth Then
                            udtAudioInfo.k_NonZeroRmsBoth = udtAudioInfo.j_NonZeroRmsRight
                        End If
                        udtAudioInfo.l_MaxAmplitudeLeft = sngLoudestAmplitudeLeft
                        udtAudioInfo.m_MaxAmplitudeRight = sngLoudestAmplitudeRight
                        udtAudioInfo.n_MaxAmplitudeBoth = udtAudioInfo.l_MaxAmplitudeLeft
                        If udtAudioInfo.m_MaxAmplitudeRight > udtAudioInfo.n_MaxAmplitudeBoth Then
                            udtAudioInfo.n_MaxAmplitudeBoth = udtAudioInfo.m_MaxAmplitudeRight
                        End If
                        ' Shorten the arrays to their actual used space instead of the less accurate, original guess:
                        ReDim Preserve RmsValuesLeft(intBlockIndex)
                        ' ReDim Preserve to intBlockIndex leaves exactly one element per block
                        ' read, which fnVolBpmGet and fnNoiseThreshold then receive.
                        ReDim Preserve RmsValuesRight(intBlockIndex)
                        ReDim Preserve HighestAmpsLeft(intBlockIndex)
                        ReDim Preserve HighestAmpsRight(intBlockIndex)
                        ' Obtain the BPM and noise thresholds:
                        ' A single BPM value is computed from both channels and stored in all
                        ' three BPM fields.
                        udtAudioInfo.q_AverageBpmBoth = fnVolBpmGet(RmsValuesLeft, RmsValuesRight, udtAudioInfo.g_Seconds, udtAudioInfo.g_Seconds)
                        udtAudioInfo.o_AverageBpmLeft = udtAudioInfo.q_AverageBpmBoth
                        udtAudioInfo.p_AverageBpmRight = udtAudioInfo.q_AverageBpmBoth

                        ' Each side's noise figure comes from its own trimmed RMS array, which
                        ' still contains the silent blocks that the non-zero RMS left out.
                        udtAudioInfo.r_NoiseRmsLeft = fnNoiseThreshold(RmsValuesLeft)
                        udtAudioInfo.s_NoiseRmsRight = fnNoiseThreshold(RmsValuesRight)
                        udtAudioInfo.t_NoiseRmsBoth = udtAudioInfo.r_NoiseRmsLeft
                        If udtAudioInfo.s_NoiseRmsRight > udtAudioInfo.t_NoiseRmsBoth Then
                            udtAudioInfo.t_NoiseRmsBoth = udtAudioInfo.s_NoiseRmsRight
                        End If
                        '
                        Dim intBeatsCountA As Integer
                        Dim intBeatsCountB As Integer
                        '
                        intBeatsCountA = CInt(Math.Round(udtAudioInfo.g_Seconds, 0))
                        ' The rounded duration is multiplied by 1.618034 until it reaches 81,
                        ' giving the point count the curves are resampled to. A 30 s file goes 30
                        ' → 48.5 → 78.5 → 127.1, so 127 points; files of 81 s or more keep their
                        ' rounded length.
                        Dim dblLen As Double = intBeatsCountA
                        While dblLen < 81
                            dblLen *= 1.618034
                        End While
                        intBeatsCountB = CInt(Math.Round(dblLen, 0))
                        '
                        intMaxSensibleNumberOfBars = CInt(Math.Floor(udtAudioInfo.g_Seconds / 15)) + 1
                        ' The pip positions are computed from the left and right RMS curves
                        ' resampled to intBeatsCountB points, the same point count that the
                        ' returned drawing arrays get.
                        PipLocateSecsLeft = fnNum_FractalIndexes(fnNum_ArrayResizeX(RmsValuesLeft, intBeatsCountB, True, True))
                        '
                        PipLocateSecsRight = fnNum_FractalIndexes(fnNum_ArrayResizeX(RmsValuesRight, intBeatsCountB, True, True))

                        '
                        arrVolRmsLeft = fnNum_ArrayResizeX(RmsValuesLeft, intBeatsCountB, True, True)
                        arrVolRmsRight = fnNum_ArrayResizeX(RmsValuesRight, intBeatsCountB, True, True)
                        arrHighestAmplitudeLeft = fnNum_ArrayResizeX(HighestAmpsLeft, intBeatsCountB, True, True)
                        arrHighestAmplitudeRight = fnNum_ArrayResizeX(HighestAmpsRight, intBeatsCountB, True, True)
                        ' Copy working arrays to arrays holding equal heights for the GUI:
                        ReDim RmsValuesLeft(0)
                        ' Buffer.BlockCopy counts bytes, and ByteLength of a Double array is 8
                        ' bytes per element, so a 127-element source copies 1016 bytes into a
                        ' destination resized to the same bound. A resampled array with a single
                        ' element fails the > 0 test, and the caller gets the one-element array
                        ' holding 0.
                        If UBound(arrVolRmsLeft) > 0 Then
                            ReDim RmsValuesLeft(UBound(arrVolRmsLeft))
                            System.Buffer.BlockCopy(arrVolRmsLeft, 0, RmsValuesLeft, 0, System.Buffer.ByteLength(arrVolRmsLeft))
                        End If
                        '
                        ReDim RmsValuesRight(0)
                        If UBound(arrVolRmsRight) > 0 Then
                            ReDim RmsValuesRight(UBound(arrVolRmsRight))
                            System.Buffer.BlockCopy(arrVolRmsRight, 0, RmsValuesRight, 0, System.Buffer.ByteLength(arrVolRmsRight))
                        End If
                        '
                        ReDim HighestAmpsLeft(0)
                        If UBound(arrHighestAmplitudeLeft) > 0 Then
                            ReDim HighestAmpsLeft(UBound(arrHighestAmplitudeLeft))
                            System.Buffer.BlockCopy(arrHighestAmplitudeLeft, 0, HighestAmpsLeft, 0, System.Buffer.ByteLength(arrHighestAmplitudeLeft))
                        End If
                        '
                        ReDim HighestAmpsRight(0)
                        If UBound(arrHighestAmplitudeRight) > 0 Then
                            ReDim HighestAmpsRight(UBound(arrHighestAmplitudeRight))
                            System.Buffer.BlockCopy(arrHighestAmplitudeRight, 0, HighestAmpsRight, 0, System.Buffer.ByteLength(arrHighestAmplitudeRight))
                        End If
                        '
                        ProgressBarLeft.Value = ProgressBarLeft.Maximum
                        ParentForm.Cursor = Cursors.Default
                        '
                        fnWrap_WavefileScan = udtAudioInfo
                        '
                        Exit Function

                        ' fnWrap_WavefileScan end
                    End If
                End If
            End If
        End If
        '
PROC_ERR:
        ' Shared by every failure: missing file, zero header values, a cancel during the loop and
        ' any raised error. On Error Resume Next lets each reset below run even if the bar or form
        ' itself failed.
        On Error Resume Next
        '
        ProgressBarLeft.Value = ProgressBarLeft.Maximum
        ParentForm.Cursor = Cursors.Default
        '
        ReDim RmsValuesLeft(0)
        ReDim RmsValuesRight(0)
        ReDim HighestAmpsLeft(0)
        ReDim HighestAmpsRight(0)
        udtAudioInfoFailed.a_Filepath = ""
        ' The path is the only field the failure result can carry, and it is set only when the
        ' file exists.
        If FileIO.FileSystem.FileExists(FileSource) Then udtAudioInfoFailed.a_Filepath = FileSource
        udtAudioInfoFailed.b_Bitdepth = 0
        udtAudioInfoFailed.c_Channels = 0
        udtAudioInfoFailed.d_Samplerate = 0
        udtAudioInfoFailed.e_BytesPerChannel = 0
        udtAudioInfoFailed.f_SamplesPerChannel = 0
        udtAudioInfoFailed.h_TimeString = "0:00:00.0000"
        ' fnFormatTime(0) overwrites the literal just assigned, so a failed scan's time string is
        ' formatted the same way as a successful one.
        udtAudioInfoFailed.h_TimeString = fnFormatTime(0)
        '
        udtAudioInfoFailed.i_NonZeroRmsLeft = 0
        udtAudioInfoFailed.j_NonZeroRmsRight = 0
        udtAudioInfoFailed.k_NonZeroRmsBoth = 0
        udtAudioInfoFailed.l_MaxAmplitudeLeft = 0
        udtAudioInfoFailed.m_MaxAmplitudeRight = 0
        udtAudioInfoFailed.n_MaxAmplitudeBoth = 0
        udtAudioInfoFailed.o_AverageBpmLeft = 0
        udtAudioInfoFailed.p_AverageBpmRight = 0
        udtAudioInfoFailed.q_AverageBpmBoth = 0
        udtAudioInfoFailed.r_NoiseRmsLeft = 0
        udtAudioInfoFailed.s_NoiseRmsRight = 0
        udtAudioInfoFailed.t_NoiseRmsBoth = 0
        udtAudioInfoFailed.u_TemppathMax = ""
        udtAudioInfoFailed.v_TemppathMed = ""
        udtAudioInfoFailed.w_TemppathMin = ""
        '
        fnWrap_WavefileScan = udtAudioInfoFailed
        '
    End Function
    ''' <summary>
    ''' Finds peaks in a whole file with one read and returns them through PeaksLeft and PeaksRight.
    ''' Channel 0 scans both sides, a negative value only the left and a positive value only the
    ''' right; the array for a side that is not scanned is left as the caller passed it. The result
    ''' is True when the file had samples and the scan finished, and False when it had none or
    ''' anything raised.
    ''' </summary>
    Public Function fnWrap_PeakScan(
    ByRef ParentForm As Form,
    ByRef PeaksLeft() As udtPeak,
    ByRef PeaksRight() As udtPeak,
    Optional ByRef FileSource As String = "",
    Optional ByVal Channel As Short = 0) As Boolean
        On Error GoTo PROC_ERR
        '
        ParentForm.Cursor = Cursors.WaitCursor
        '
        Dim objBuffer As New clsWaveFileBuffer7
        '
        Dim dblFileDurationSecs As Double = 0
        '
        Dim sngChannels As Short
        Dim sngBitDepth As Short
        Dim intSampleRate As Integer
        Dim intSamplesPerChannel As Integer
        Dim strPlayTime As String = ""
        '
        Dim arrSamples() As Short
        Dim udtChannelSelect As udtLxR
        '
        If Channel = 0 Then
            udtChannelSelect = udtLxR.b_BothSides
        ElseIf Channel < 0 Then
            udtChannelSelect = udtLxR.a_LeftOnly
        Else
            udtChannelSelect = udtLxR.c_RightOnly
        End If
        '
        dblFileDurationSecs = fnWrap_FileInfo(FileSource, sngBitDepth, sngChannels, intSampleRate, intSamplesPerChannel, strPlayTime)
        '
        If intSamplesPerChannel > 0 Then
            '
            ' Get all samples in one go, although it can only get about 80 seconds of CDQuality samples at a
            '  time before the arrays bounds get inadequate. The buffer class is too complex a solution. Think KISS.
            arrSamples = objBuffer.fnBuff_BufferGet(0, FileSource, True)
            '
            If (udtChannelSelect = udtLxR.a_LeftOnly Or udtChannelSelect = udtLxR.b_BothSides) Then
                '
                PeaksLeft = fnPeakScan(arrSamples, intSampleRate, modWaveEffects7.udtChannelSelect.a_Only_Channel_Left, MaxSensibleRmsDb, False)
                ' Both sides are scanned as two passes over the same array, left first, each with
                ' modWaveEffects7's own channel constant and the MaxSensibleRmsDb limit.
                If udtChannelSelect = udtLxR.b_BothSides Then
                    '
                    PeaksRight = fnPeakScan(arrSamples, intSampleRate, modWaveEffects7.udtChannelSelect.b_Only_Channel_Right, MaxSensibleRmsDb, False)
                    '
                End If
                '
            Else
                ' Right Only
                PeaksRight = fnPeakScan(arrSamples, intSampleRate, modWaveEffects7.udtChannelSelect.b_Only_Channel_Right, MaxSensibleRmsDb, False)
                '
            End If
            '
            ParentForm.Cursor = Cursors.Default
            fnWrap_PeakScan = True
            '
            Exit Function
        End If
        '
PROC_ERR:
        ' Reached both when the file reported no samples, by falling out of the If, and through
        ' errors; the cursor is reset and False returned.
        On Error Resume Next
        '
        ParentForm.Cursor = Cursors.Default
        fnWrap_PeakScan = False
        '
    End Function
    ''' <summary>
    ''' Scales FileSource through fnVolumeChange by PercentOfOriginal and writes the result to
    ''' FileDestination block by block, but only when the factor is above 1.0. A factor of 1.0 or
    ''' less skips straight to the PROC_ERR path: nothing is deleted or written, the bar is filled
    ''' and 0 is returned. Each block is changed for the selected side with the first of
    ''' fnVolumeChange's three mode flags set, then written through fnBuff_BufferPut_Mix at the
    ''' requested BitDepth and Channels.
    ''' </summary>
    Public Function fnWrap_VolumeBoost(
    ByRef ParentForm As Form,
    ByRef ProgressUpdater As ProgressBar,
    Optional ByRef FileSource As String = "",
    Optional ByVal Channel As Short = 0,
    Optional ByVal PercentOfOriginal As Double = 1.5,
    Optional ByRef FileDestination As String = "",
    Optional ByVal BitDepth As Short = 16,
    Optional ByVal Channels As Short = 2,
    Optional ByVal BuffDurationSecs As Double = 2.0) As Double
        On Error GoTo PROC_ERR
        '
        ParentForm.Cursor = Cursors.WaitCursor
        '
        Dim objBufferIn As New clsWaveFileBuffer7
        Dim objBufferOut As New clsWaveFileBuffer7
        '
        Dim udtChannelSelect As udtLxR
        '
        If Channel = 0 Then
            udtChannelSelect = udtLxR.b_BothSides
        ElseIf Channel < 0 Then
            udtChannelSelect = udtLxR.a_LeftOnly
        Else
            udtChannelSelect = udtLxR.c_RightOnly
        End If
        '
        Dim sngRms As Double
        '
        Dim sngBitDepth As Short
        Dim sngChannels As Short
        Dim intSampleRate As Integer
        Dim intSamplesPerChannel As Integer
        Dim strPlayTime As String = ""
        '
        If PercentOfOriginal <= 1.0 Then
            '
        Else
            '
            ' Make sure we never attemt to overwrite:
            If IO.File.Exists(FileDestination) Then
                ' The deletion sits inside the above-1.0 branch, so a rejected factor leaves any
                ' existing destination file in place.
                IO.File.Delete(FileDestination)
            End If
            ' Get values:
            sngRms = fnWrap_FileInfo(FileSource, sngBitDepth, sngChannels, intSampleRate, intSamplesPerChannel, strPlayTime)
            ' Process:
            If BuffDurationSecs < 0.01 Then BuffDurationSecs = 0.01
            ' Blocks shorter than 0.01 s are not allowed, so 0 or a negative request becomes 0.01.
            ' The output object takes the value the input object reports back, so both use the
            ' same length.
            Call objBufferIn.fnBuff_BufferSeconds_Set(BuffDurationSecs)
            Call objBufferOut.fnBuff_BufferSeconds_Set(objBufferIn.fnBuff_BufferSeconds_Get)
            '
            booIsCancelled = False
            ProgressUpdater.Minimum = 0
            ProgressUpdater.Maximum = 100
            ProgressUpdater.Value = ProgressUpdater.Minimum
            Dim intProgressLastCalced As Integer = ProgressUpdater.Value
            Dim intProgressCurrentCalc As Integer
            '
            ' Process in buffers:
            Dim dblBuffPosPercent As Double = 0.0
            ' Same block loop as the other wrappers: a read that leaves the position at 0 is
            ' skipped, every later block is changed and appended, and the loop ends when the read
            ' has moved the position to 1.
            While dblBuffPosPercent < 1
                '
                Dim arrSamples() As Short
                Dim arrSamplesBoosted() As Short
                Dim intReturned2 As Integer
                '
                arrSamples = objBufferIn.fnBuff_BufferGet_Mix(dblBuffPosPercent, FileSource)
                ' fnVolumeChange's three Booleans are True, False, False here, as in the Increase
                ' and Decrease wrappers. The limiter passes False, True, False, and the wrappers
                ' that restore a measured RMS pass False, False, True.
                If dblBuffPosPercent > 0 Then
                    '
                    arrSamplesBoosted = fnVolumeChange(arrSamples, udtChannelSelect, PercentOfOriginal, True, False, False, MaxSensibleRmsDb)
                    '
                    intReturned2 = objBufferOut.fnBuff_BufferPut_Mix(arrSamplesBoosted, FileDestination, BitDepth, Channels, intSampleRate)
                    '
                End If
                '
                ' Only send the update to the user if it has actually changed, not every possible amount:
                intProgressCurrentCalc = ProgressUpdater.Minimum + CInt(Math.Round((ProgressUpdater.Maximum - ProgressUpdater.Minimum) * dblBuffPosPercent, 0))
                If intProgressCurrentCalc <> intProgressLastCalced Then
                    ProgressUpdater.Value = intProgressCurrentCalc
                    intProgressLastCalced = intProgressCurrentCalc
                    ' DoEvents runs before the cancel test, so an event queued during the last
                    ' block, such as one that calls fnWrap_IsCancelled_Set(True), runs before the
                    ' flag is read.
                    Call Application.DoEvents()  ' ' <- denies all 'fireworks'.
                    '
                    ' Return control to the GUI when the user has clicked cancel:
                    If booIsCancelled Then GoTo PROC_ERR
                    '
                End If
                '
            End While
            ProgressUpdater.Value = ProgressUpdater.Maximum
            fnWrap_VolumeBoost = 0
            ParentForm.Cursor = Cursors.Default
            '
            Exit Function
        End If
        '
PROC_ERR:
        ' Reached for a factor of 1.0 or less, for a cancel and for an error; all three return 0,
        ' just like success.
        On Error Resume Next
        ProgressUpdater.Value = ProgressUpdater.Maximum
        ParentForm.Cursor = Cursors.Default
        fnWrap_VolumeBoost = 0
        '
        GoTo PROC_EXIT
' The GoTo above lands here, so in this function PROC_EXIT follows the handler instead of
' preceding it.
PROC_EXIT:
        Exit Function
    End Function
    ''' <summary>
    ''' Runs fnCrunchtone over FileSource in blocks, 15 s by default, then adds light dither and
    ''' passes each changed block to fnVolumeChange with the RMS the block had before the effect.
    ''' WetStrength is scaled by 0.618034 on entry, and the dither strength is 0.0901699 times that:
    ''' the default 0.5 becomes 0.309 for fnCrunchtone and about 0.0279 for fnVolDither. Blocks
    ''' whose RMS on the selected side is 0 are written unchanged.
    ''' </summary>
    Public Function fnWrap_VolumeClip(
    ByRef ParentForm As Form,
    ByRef ProgressUpdater As ProgressBar,
    Optional ByRef FileSource As String = "",
    Optional ByVal Channel As Short = 0,
    Optional ByVal WetStrength As Double = 0.5,
    Optional ByRef FileDestination As String = "",
    Optional ByVal BitDepth As Short = 16,
    Optional ByVal Channels As Short = 2,
    Optional ByVal BuffDurationSecs As Double = 15.0) As Double
        On Error GoTo PROC_ERR
        '
        WetStrength *= 0.618034
        '
        ParentForm.Cursor = Cursors.WaitCursor
        '
        Dim objBufferIn As New clsWaveFileBuffer7
        Dim objBufferOut As New clsWaveFileBuffer7
        '
        Dim sngVolRms As Double = 0.0
        '
        ' Make sure we never attemt to overwrite:
        If IO.File.Exists(FileDestination) Then
            ' Removed before anything is read, so even a run that fails later leaves no earlier
            ' output at this path.
            IO.File.Delete(FileDestination)
        End If
        '
        Dim udtChannelSelect As udtLxR
        '
        If Channel = 0 Then
            udtChannelSelect = udtLxR.b_BothSides
        ElseIf Channel < 0 Then
            udtChannelSelect = udtLxR.a_LeftOnly
        Else
            udtChannelSelect = udtLxR.c_RightOnly
        End If
        '
        Dim sngBitDepth As Short
        Dim sngChannels As Short
        Dim intSampleRate As Integer
        Dim intSamplesPerChannel As Integer
        Dim strPlayTime As String = ""
        '
        sngVolRms = fnWrap_FileInfo(FileSource, sngBitDepth, sngChannels, intSampleRate, intSamplesPerChannel, strPlayTime)
        '
        If BuffDurationSecs < 0.01 Then BuffDurationSecs = 0.01
        Call objBufferIn.fnBuff_BufferSeconds_Set(BuffDurationSecs)
        Call objBufferOut.fnBuff_BufferSeconds_Set(objBufferIn.fnBuff_BufferSeconds_Get)
        '
        booIsCancelled = False
        ProgressUpdater.Minimum = 0
        ProgressUpdater.Maximum = 100
        ProgressUpdater.Value = ProgressUpdater.Minimum
        Dim intProgressLastCalced As Integer = ProgressUpdater.Value
        Dim intProgressCurrentCalc As Integer
        '
        ' Process in buffers:
        Dim dblBuffPosPercent As Double = 0.0
        While dblBuffPosPercent < 1
            '
            Dim arrSamples() As Short
            Dim arrSamplesClipped() As Short
            Dim arrSamplesDithered() As Short
            Dim arrSamplesBoosted() As Short
            Dim intReturned2 As Integer
            '
            arrSamples = objBufferIn.fnBuff_BufferGet_Mix(dblBuffPosPercent, FileSource)
            If dblBuffPosPercent > 0 Then
                ' sngVolRms is reused for each block: the 0 from fnWrap_FileInfo is replaced by
                ' this block's RMS on the selected side, which later becomes the level argument of
                ' fnVolumeChange.
                sngVolRms = fnVolRmsGet(arrSamples, udtChannelSelect)
                ' A block with RMS 0 on the selected side skips all three effect calls and is
                ' written as read.
                If sngVolRms > 0 Then
                    '
                    arrSamplesClipped = fnCrunchtone(arrSamples, intSampleRate, udtChannelSelect, WetStrength)
                    '
                    arrSamplesDithered = fnVolDither(arrSamplesClipped, udtChannelSelect, WetStrength * 0.09016995195631562#)  ' 0.09016995195631562 = 0.382^4.618034
                    '
                    arrSamplesBoosted = fnVolumeChange(arrSamplesDithered, udtChannelSelect, sngVolRms, False, False, True, MaxSensibleRmsDb)
                    '
                    intReturned2 = objBufferOut.fnBuff_BufferPut_Mix(arrSamplesBoosted, FileDestination, BitDepth, Channels, intSampleRate)
                    '
                Else
                    '
                    intReturned2 = objBufferOut.fnBuff_BufferPut_Mix(arrSamples, FileDestination, BitDepth, Channels, intSampleRate)
                    '
                End If
            End If
            '
            ' Only send the update to the user if it has actually changed, not every possible amount:
            intProgressCurrentCalc = ProgressUpdater.Minimum + CInt(Math.Round((ProgressUpdater.Maximum - ProgressUpdater.Minimum) * dblBuffPosPercent, 0))
            If intProgressCurrentCalc <> intProgressLastCalced Then
                ProgressUpdater.Value = intProgressCurrentCalc
                intProgressLastCalced = intProgressCurrentCalc
                Call Application.DoEvents()  ' ' <- denies all 'fireworks'.
                '
                ' Return control to the GUI when the user has clicked cancel:
                If booIsCancelled Then GoTo PROC_ERR
                '
            End If
            '
        End While
        ' Fills the bar on the normal path; the next steps restore the cursor and return 0.
        ProgressUpdater.Value = ProgressUpdater.Maximum
        fnWrap_VolumeClip = 0
        ParentForm.Cursor = Cursors.Default
        '
PROC_EXIT:
        Exit Function
PROC_ERR:
        On Error Resume Next
        ProgressUpdater.Value = ProgressUpdater.Maximum
        ParentForm.Cursor = Cursors.Default
        fnWrap_VolumeClip = 0
        '
        GoTo PROC_EXIT
    End Function
    ''' <summary>
    ''' Applies fnVolumeExpand with ThresholdLevel to each block that is not silent on the selected
    ''' side, then hands the result to fnVolumeChange with the block's pre-effect RMS and appends it
    ''' to FileDestination; silent blocks are copied as read. With the default half-second blocks,
    ''' the RMS used for each block follows the signal closely.
    ''' </summary>
    Public Function fnWrap_VolumeNoisegate(
    ByRef ParentForm As Form,
    ByRef ProgressUpdater As ProgressBar,
    Optional ByRef FileSource As String = "",
    Optional ByVal Channel As Short = 0,
    Optional ByVal ThresholdLevel As Double = 0.2,
    Optional ByRef FileDestination As String = "",
    Optional ByVal BitDepth As Short = 16,
    Optional ByVal Channels As Short = 2,
    Optional ByVal BuffDurationSecs As Double = 0.5) As Double
        On Error GoTo PROC_ERR
        '
        ParentForm.Cursor = Cursors.WaitCursor
        '
        Dim objBufferIn As New clsWaveFileBuffer7
        Dim objBufferOut As New clsWaveFileBuffer7
        '
        Dim sngVolRms As Double = 0.0
        '
        ' Make sure we never attemt to overwrite:
        If IO.File.Exists(FileDestination) Then
            IO.File.Delete(FileDestination)
        End If
        '
        Dim udtChannelSelect As udtLxR
        '
        If Channel = 0 Then
            udtChannelSelect = udtLxR.b_BothSides
        ElseIf Channel < 0 Then
            udtChannelSelect = udtLxR.a_LeftOnly
        Else
            udtChannelSelect = udtLxR.c_RightOnly
        End If
        '
        Dim sngBitDepth As Short
        Dim sngChannels As Short
        Dim intSampleRate As Integer
        Dim intSamplesPerChannel As Integer
        Dim strPlayTime As String = ""
        '
        sngVolRms = fnWrap_FileInfo(FileSource, sngBitDepth, sngChannels, intSampleRate, intSamplesPerChannel, strPlayTime)
        '
        If BuffDurationSecs < 0.01 Then BuffDurationSecs = 0.01
        Call objBufferIn.fnBuff_BufferSeconds_Set(BuffDurationSecs)
        Call objBufferOut.fnBuff_BufferSeconds_Set(objBufferIn.fnBuff_BufferSeconds_Get)
        '
        booIsCancelled = False
        ProgressUpdater.Minimum = 0
        ProgressUpdater.Maximum = 100
        ProgressUpdater.Value = ProgressUpdater.Minimum
        Dim intProgressLastCalced As Integer = ProgressUpdater.Value
        Dim intProgressCurrentCalc As Integer
        '
        ' Process in buffers:
        Dim dblBuffPosPercent As Double = 0.0
        While dblBuffPosPercent < 1
            '
            Dim arrSamples() As Short
            Dim arrSamplesExpanded() As Short
            Dim arrSamplesBoosted() As Short
            Dim intReturned2 As Integer
            '
            arrSamples = objBufferIn.fnBuff_BufferGet_Mix(dblBuffPosPercent, FileSource)
            If dblBuffPosPercent > 0 Then
                ' Measured before the expansion, so the level passed to fnVolumeChange is the
                ' block's original RMS, not the expanded one.
                sngVolRms = fnVolRmsGet(arrSamples, udtChannelSelect)
                If sngVolRms > 0 Then
                    '
                    arrSamplesExpanded = fnVolumeExpand(arrSamples, ThresholdLevel, udtChannelSelect)
                    '
                    arrSamplesBoosted = fnVolumeChange(arrSamplesExpanded, udtChannelSelect, sngVolRms, False, False, True, MaxSensibleRmsDb)
                    '
                    intReturned2 = objBufferOut.fnBuff_BufferPut_Mix(arrSamplesBoosted, FileDestination, BitDepth, Channels, intSampleRate)
                    '
                Else
                    '
                    intReturned2 = objBufferOut.fnBuff_BufferPut_Mix(arrSamples, FileDestination, BitDepth, Channels, intSampleRate)
                    '
                End If
            End If
            '
            ' Only send the update to the user if it has actually changed, not every possible amount:
            intProgressCurrentCalc = ProgressUpdater.Minimum + CInt(Math.Round((ProgressUpdater.Maximum - ProgressUpdater.Minimum) * dblBuffPosPercent, 0))
            If intProgressCurrentCalc <> intProgressLastCalced Then
                ProgressUpdater.Value = intProgressCurrentCalc
                intProgressLastCalced = intProgressCurrentCalc
                Call Application.DoEvents()  ' ' <- denies all 'fireworks'.
                '
                ' Return control to the GUI when the user has clicked cancel:
                If booIsCancelled Then GoTo PROC_ERR
                '
            End If
            '
        End While
        ProgressUpdater.Value = ProgressUpdater.Maximum
        fnWrap_VolumeNoisegate = 0
        ParentForm.Cursor = Cursors.Default
        '
PROC_EXIT:
        Exit Function
PROC_ERR:
        On Error Resume Next
        ProgressUpdater.Value = ProgressUpdater.Maximum
        ParentForm.Cursor = Cursors.Default
        fnWrap_VolumeNoisegate = 0
        '
        GoTo PROC_EXIT
    End Function
    ''' <summary>
    ''' Passes every block through fnVolumeChange with RmsTargetPercent and the third mode flag,
    ''' with no silence test, and appends it to FileDestination. With the default 150 s blocks,
    ''' fnVolumeChange sees a few long stretches of a typical track rather than many short ones.
    ''' </summary>
    Public Function fnWrap_VolumeTarget(
    ByRef ParentForm As Form,
    ByRef ProgressUpdater As ProgressBar,
    Optional ByRef FileSource As String = "",
    Optional ByVal Channel As Short = 0,
    Optional ByVal RmsTargetPercent As Double = 0.35,
    Optional ByRef FileDestination As String = "",
    Optional ByVal BitDepth As Short = 16,
    Optional ByVal Channels As Short = 2,
    Optional ByVal BuffDurationSecs As Double = 150.0) As Double
        On Error GoTo PROC_ERR
        '
        ParentForm.Cursor = Cursors.WaitCursor
        '
        Dim objBufferIn As New clsWaveFileBuffer7
        Dim objBufferOut As New clsWaveFileBuffer7
        '
        Dim udtChannelSelect As udtLxR
        '
        If Channel = 0 Then
            udtChannelSelect = udtLxR.b_BothSides
        ElseIf Channel < 0 Then
            udtChannelSelect = udtLxR.a_LeftOnly
        Else
            udtChannelSelect = udtLxR.c_RightOnly
        End If
        '
        ' Make sure we never attemt to overwrite:
        If IO.File.Exists(FileDestination) Then
            IO.File.Delete(FileDestination)
        End If
        '
        Dim sngBitDepth As Short
        Dim sngChannels As Short
        Dim intSampleRate As Integer
        Dim intSamplesPerChannel As Integer
        Dim strPlayTime As String = ""
        Dim sngVolRms As Double = 0.0
        '
        sngVolRms = fnWrap_FileInfo(FileSource, sngBitDepth, sngChannels, intSampleRate, intSamplesPerChannel, strPlayTime)
        '
        If BuffDurationSecs < 0.01 Then BuffDurationSecs = 0.01
        Call objBufferIn.fnBuff_BufferSeconds_Set(BuffDurationSecs)
        Call objBufferOut.fnBuff_BufferSeconds_Set(objBufferIn.fnBuff_BufferSeconds_Get)
        '
        booIsCancelled = False
        ProgressUpdater.Minimum = 0
        ProgressUpdater.Maximum = 100
        ProgressUpdater.Value = ProgressUpdater.Minimum
        Dim intProgressLastCalced As Integer = ProgressUpdater.Value
        Dim intProgressCurrentCalc As Integer
        '
        ' Process in buffers:
        Dim dblBuffPosPercent As Double = 0.0
        While dblBuffPosPercent < 1
            '
            Dim arrSamples() As Short
            Dim arrSamplesBoosted() As Short
            Dim intReturned2 As Integer
            '
            arrSamples = objBufferIn.fnBuff_BufferGet_Mix(dblBuffPosPercent, FileSource)
            If dblBuffPosPercent > 0 Then
                '
                arrSamplesBoosted = fnVolumeChange(arrSamples, udtChannelSelect, RmsTargetPercent, False, False, True, MaxSensibleRmsDb)
                '
                intReturned2 = objBufferOut.fnBuff_BufferPut_Mix(arrSamplesBoosted, FileDestination, BitDepth, Channels, intSampleRate)
                '
            End If
            '
            ' Only send the update to the user if it has actually changed, not every possible amount:
            intProgressCurrentCalc = ProgressUpdater.Minimum + CInt(Math.Round((ProgressUpdater.Maximum - ProgressUpdater.Minimum) * dblBuffPosPercent, 0))
            If intProgressCurrentCalc <> intProgressLastCalced Then
                ProgressUpdater.Value = intProgressCurrentCalc
                intProgressLastCalced = intProgressCurrentCalc
                ' Same throttle-then-cancel pattern: the flag is examined only after a percent
                ' change and the DoEvents that follows it.
                Call Application.DoEvents()  ' ' <- denies all 'fireworks'.
                '
                ' Return control to the GUI when the user has clicked cancel:
                If booIsCancelled Then GoTo PROC_ERR
                '
            End If
            '
        End While
        ProgressUpdater.Value = ProgressUpdater.Maximum
        fnWrap_VolumeTarget = 0
        ParentForm.Cursor = Cursors.Default
        '
PROC_EXIT:
        Exit Function
PROC_ERR:
        On Error Resume Next
        ProgressUpdater.Value = ProgressUpdater.Maximum
        ParentForm.Cursor = Cursors.Default
        fnWrap_VolumeTarget = 0
        '
        GoTo PROC_EXIT
    End Function
    ''' <summary>
    ''' Passes every block of FileSource through fnVolumeCompress with CompressionLevel and the
    ''' selected side, 10 s at a time by default, and appends the results to FileDestination. Unlike
    ''' the effects that restore a measured RMS, there is no level measurement and no silence test.
    ''' </summary>
    Public Function fnWrap_VolumeCompress(
    ByRef ParentForm As Form,
    ByRef ProgressUpdater As ProgressBar,
    Optional ByRef FileSource As String = "",
    Optional ByVal Channel As Short = 0,
    Optional ByVal CompressionLevel As Double = 0.66,
    Optional ByRef FileDestination As String = "",
    Optional ByVal BitDepth As Short = 16,
    Optional ByVal Channels As Short = 2,
    Optional ByVal BuffDurationSecs As Double = 10.0) As Double
        On Error GoTo PROC_ERR
        '
        ParentForm.Cursor = Cursors.WaitCursor
        '
        Dim objBufferIn As New clsWaveFileBuffer7
        Dim objBufferOut As New clsWaveFileBuffer7
        ' Make sure we never attemt to overwrite:
        If IO.File.Exists(FileDestination) Then
            IO.File.Delete(FileDestination)
        End If
        '
        Dim udtChannelSelect As udtLxR
        '
        If Channel = 0 Then
            udtChannelSelect = udtLxR.b_BothSides
        ElseIf Channel < 0 Then
            udtChannelSelect = udtLxR.a_LeftOnly
        Else
            udtChannelSelect = udtLxR.c_RightOnly
        End If
        '
        Dim sngBitDepth As Short
        Dim sngChannels As Short
        Dim intSampleRate As Integer
        Dim intSamplesPerChannel As Integer
        Dim strPlayTime As String = ""
        Dim sngVolRms As Double = 0.0
        '
        sngVolRms = fnWrap_FileInfo(FileSource, sngBitDepth, sngChannels, intSampleRate, intSamplesPerChannel, strPlayTime)
        '
        If BuffDurationSecs < 0.01 Then BuffDurationSecs = 0.01
        Call objBufferIn.fnBuff_BufferSeconds_Set(BuffDurationSecs)
        Call objBufferOut.fnBuff_BufferSeconds_Set(objBufferIn.fnBuff_BufferSeconds_Get)
        '
        booIsCancelled = False
        ProgressUpdater.Minimum = 0
        ProgressUpdater.Maximum = 100
        ProgressUpdater.Value = ProgressUpdater.Minimum
        Dim intProgressLastCalced As Integer = ProgressUpdater.Value
        Dim intProgressCurrentCalc As Integer
        '
        ' Process in buffers:
        Dim dblBuffPosPercent As Double = 0.0
        While dblBuffPosPercent < 1
            '
            Dim arrSamples() As Short
            Dim arrSamplesBoosted() As Short
            Dim intReturned2 As Integer
            '
            arrSamples = objBufferIn.fnBuff_BufferGet_Mix(dblBuffPosPercent, FileSource)
            If dblBuffPosPercent > 0 Then
                '
                arrSamplesBoosted = fnVolumeCompress(arrSamples, CompressionLevel, udtChannelSelect)
                '
                intReturned2 = objBufferOut.fnBuff_BufferPut_Mix(arrSamplesBoosted, FileDestination, BitDepth, Channels, intSampleRate)
                '
            End If
            '
            ' Only send the update to the user if it has actually changed, not every possible amount:
            intProgressCurrentCalc = ProgressUpdater.Minimum + CInt(Math.Round((ProgressUpdater.Maximum - ProgressUpdater.Minimum) * dblBuffPosPercent, 0))
            If intProgressCurrentCalc <> intProgressLastCalced Then
                ProgressUpdater.Value = intProgressCurrentCalc
                intProgressLastCalced = intProgressCurrentCalc
                Call Application.DoEvents()  ' ' <- denies all 'fireworks'.
                '
                ' Return control to the GUI when the user has clicked cancel:
                If booIsCancelled Then GoTo PROC_ERR
                '
            End If
            '
        End While
        ProgressUpdater.Value = ProgressUpdater.Maximum
        fnWrap_VolumeCompress = 0
        ParentForm.Cursor = Cursors.Default
        '
PROC_EXIT:
        Exit Function
PROC_ERR:
        On Error Resume Next
        ProgressUpdater.Value = ProgressUpdater.Maximum
        ParentForm.Cursor = Cursors.Default
        fnWrap_VolumeCompress = 0
        '
        GoTo PROC_EXIT
    End Function
    ''' <summary>
    ''' Scales every block through fnVolumeChange with PercentOfOriginal and the same flags as
    ''' fnWrap_VolumeBoost, but without Boost's check that the factor exceeds 1.0, so any factor is
    ''' applied. Reads use fnBuff_BufferGet with False and writes use fnBuff_BufferPut rather than
    ''' the _Mix pair; the default block is 10 s.
    ''' </summary>
    Public Function fnWrap_VolumeIncrease(
    ByRef ParentForm As Form,
    ByRef ProgressUpdater As ProgressBar,
    Optional ByRef FileSource As String = "",
    Optional ByVal Channel As Short = 0,
    Optional ByVal PercentOfOriginal As Double = 1.5,
    Optional ByRef FileDestination As String = "",
    Optional ByVal BitDepth As Short = 16,
    Optional ByVal Channels As Short = 2,
    Optional ByVal BuffDurationSecs As Double = 10.0) As Double
        On Error GoTo PROC_ERR
        '
        ParentForm.Cursor = Cursors.WaitCursor
        '
        Dim objBufferIn As New clsWaveFileBuffer7
        Dim objBufferOut As New clsWaveFileBuffer7
        ' Make sure we never attemt to overwrite:
        If IO.File.Exists(FileDestination) Then
            IO.File.Delete(FileDestination)
        End If
        '
        Dim udtChannelSelect As udtLxR
        '
        If Channel = 0 Then
            udtChannelSelect = udtLxR.b_BothSides
        ElseIf Channel < 0 Then
            udtChannelSelect = udtLxR.a_LeftOnly
        Else
            udtChannelSelect = udtLxR.c_RightOnly
        End If
        '
        Dim sngBitDepth As Short
        Dim sngChannels As Short
        Dim intSampleRate As Integer
        Dim intSamplesPerChannel As Integer
        Dim strPlayTime As String = ""
        Dim sngVolRms As Double = 0.0
        '
        sngVolRms = fnWrap_FileInfo(FileSource, sngBitDepth, sngChannels, intSampleRate, intSamplesPerChannel, strPlayTime)
        '
        If BuffDurationSecs < 0.01 Then BuffDurationSecs = 0.01
        Call objBufferIn.fnBuff_BufferSeconds_Set(BuffDurationSecs)
        Call objBufferOut.fnBuff_BufferSeconds_Set(objBufferIn.fnBuff_BufferSeconds_Get)
        '
        booIsCancelled = False
        ProgressUpdater.Minimum = 0
        ProgressUpdater.Maximum = 100
        ProgressUpdater.Value = ProgressUpdater.Minimum
        Dim intProgressLastCalced As Integer = ProgressUpdater.Value
        Dim intProgressCurrentCalc As Integer
        '
        ' Process in buffers:
        Dim dblBuffPosPercent As Double = 0.0
        While dblBuffPosPercent < 1
            '
            Dim arrSamples() As Short
            Dim arrSamplesBoosted() As Short
            Dim intReturned2 As Integer
            '
            arrSamples = objBufferIn.fnBuff_BufferGet(dblBuffPosPercent, FileSource, False)
            If dblBuffPosPercent > 0 Then
                '
                arrSamplesBoosted = fnVolumeChange(arrSamples, udtChannelSelect, PercentOfOriginal, True, False, False, MaxSensibleRmsDb)
                '
                intReturned2 = objBufferOut.fnBuff_BufferPut(arrSamplesBoosted, FileDestination, BitDepth, Channels, intSampleRate)
                '
            End If
            '
            ' Only send the update to the user if it has actually changed, not every possible amount:
            intProgressCurrentCalc = ProgressUpdater.Minimum + CInt(Math.Round((ProgressUpdater.Maximum - ProgressUpdater.Minimum) * dblBuffPosPercent, 0))
            If intProgressCurrentCalc <> intProgressLastCalced Then
                ProgressUpdater.Value = intProgressCurrentCalc
                intProgressLastCalced = intProgressCurrentCalc
                Call Application.DoEvents()  ' ' <- denies all 'fireworks'.
                '
                ' Return control to the GUI when the user has clicked cancel:
                If booIsCancelled Then GoTo PROC_ERR
                '
            End If
            '
        End While
        ProgressUpdater.Value = ProgressUpdater.Maximum
        fnWrap_VolumeIncrease = 0
        ParentForm.Cursor = Cursors.Default
        '
PROC_EXIT:
        Exit Function
        ' fnWrap_VolumeIncrease end
PROC_ERR:
        On Error Resume Next
        ProgressUpdater.Value = ProgressUpdater.Maximum
        ParentForm.Cursor = Cursors.Default
        fnWrap_VolumeIncrease = 0
        '
        GoTo PROC_EXIT
    End Function
    ''' <summary>
    ''' Has the same body as fnWrap_VolumeIncrease; only the default factor differs, 0.5 instead of
    ''' 1.5, so the two behave alike whenever PercentOfOriginal is passed explicitly.
    ''' </summary>
    Public Function fnWrap_VolumeDecrease(
    ByRef ParentForm As Form,
    ByRef ProgressUpdater As ProgressBar,
    Optional ByRef FileSource As String = "",
    Optional ByVal Channel As Short = 0,
    Optional ByVal PercentOfOriginal As Double = 0.5,
    Optional ByRef FileDestination As String = "",
    Optional ByVal BitDepth As Short = 16,
    Optional ByVal Channels As Short = 2,
    Optional ByVal BuffDurationSecs As Double = 10.0) As Double
        On Error GoTo PROC_ERR
        '
        ParentForm.Cursor = Cursors.WaitCursor
        '
        Dim objBufferIn As New clsWaveFileBuffer7
        Dim objBufferOut As New clsWaveFileBuffer7
        ' Make sure we never attemt to overwrite:
        If IO.File.Exists(FileDestination) Then
            IO.File.Delete(FileDestination)
        End If
        '
        Dim udtChannelSelect As udtLxR
        '
        If Channel = 0 Then
            udtChannelSelect = udtLxR.b_BothSides
        ElseIf Channel < 0 Then
            udtChannelSelect = udtLxR.a_LeftOnly
        Else
            udtChannelSelect = udtLxR.c_RightOnly
        End If
        '
        Dim sngBitDepth As Short
        Dim sngChannels As Short
        Dim intSampleRate As Integer
        Dim intSamplesPerChannel As Integer
        Dim strPlayTime As String = ""
        Dim sngVolRms As Double = 0.0
        '
        sngVolRms = fnWrap_FileInfo(FileSource, sngBitDepth, sngChannels, intSampleRate, intSamplesPerChannel, strPlayTime)
        '
        If BuffDurationSecs < 0.01 Then BuffDurationSecs = 0.01
        Call objBufferIn.fnBuff_BufferSeconds_Set(BuffDurationSecs)
        Call objBufferOut.fnBuff_BufferSeconds_Set(objBufferIn.fnBuff_BufferSeconds_Get)
        '
        booIsCancelled = False
        ProgressUpdater.Minimum = 0
        ProgressUpdater.Maximum = 100
        ProgressUpdater.Value = ProgressUpdater.Minimum
        Dim intProgressLastCalced As Integer = ProgressUpdater.Value
        Dim intProgressCurrentCalc As Integer
        '
        ' Process in buffers:
        Dim dblBuffPosPercent As Double = 0.0
        While dblBuffPosPercent < 1
            '
            Dim arrSamples() As Short
            Dim arrSamplesBoosted() As Short
            Dim intReturned2 As Integer
            '
            arrSamples = objBufferIn.fnBuff_BufferGet(dblBuffPosPercent, FileSource, False)
            If dblBuffPosPercent > 0 Then
                '
                arrSamplesBoosted = fnVolumeChange(arrSamples, udtChannelSelect, PercentOfOriginal, True, False, False, MaxSensibleRmsDb)
                '
                intReturned2 = objBufferOut.fnBuff_BufferPut(arrSamplesBoosted, FileDestination, BitDepth, Channels, intSampleRate)
                '
            End If
            '
            ' Only send the update to the user if it has actually changed, not every possible amount:
            intProgressCurrentCalc = ProgressUpdater.Minimum + CInt(Math.Round((ProgressUpdater.Maximum - ProgressUpdater.Minimum) * dblBuffPosPercent, 0))
            If intProgressCurrentCalc <> intProgressLastCalced Then
                ProgressUpdater.Value = intProgressCurrentCalc
                intProgressLastCalced = intProgressCurrentCalc
                Call Application.DoEvents()  ' ' <- denies all 'fireworks'.
                '
                ' Return control to the GUI when the user has clicked cancel:
                If booIsCancelled Then GoTo PROC_ERR
                '
            End If
            '
        End While
        ProgressUpdater.Value = ProgressUpdater.Maximum
        fnWrap_VolumeDecrease = 0
        ParentForm.Cursor = Cursors.Default
        '
PROC_EXIT:
        Exit Function
        ' fnWrap_VolumeDecrease end

PROC_ERR:
        On Error Resume Next
        ProgressUpdater.Value = ProgressUpdater.Maximum
        ParentForm.Cursor = Cursors.Default
        fnWrap_VolumeDecrease = 0
        '
        GoTo PROC_EXIT
    End Function
    ''' <summary>
    ''' Passes every block, 2 s by default, to fnVolumeChange with PercentOfMaximum and the second
    ''' of its three mode flags set; no other wrapper here sets that flag. The result is appended
    ''' through fnBuff_BufferPut_Mix, with no silence test and no RMS measurement.
    ''' </summary>
    Public Function fnWrap_VolumeLimit(
    ByRef ParentForm As Form,
    ByRef ProgressUpdater As ProgressBar,
    Optional ByRef FileSource As String = "",
    Optional ByVal Channel As Short = 0,
    Optional ByVal PercentOfMaximum As Double = 0.75,
    Optional ByRef FileDestination As String = "",
    Optional ByVal BitDepth As Short = 16,
    Optional ByVal Channels As Short = 2,
    Optional ByVal BuffDurationSecs As Double = 2.0) As Double
        On Error GoTo PROC_ERR
        '
        ParentForm.Cursor = Cursors.WaitCursor
        '
        Dim objBufferIn As New clsWaveFileBuffer7
        Dim objBufferOut As New clsWaveFileBuffer7
        '
        Dim udtChannelSelect As udtLxR
        '
        If Channel = 0 Then
            udtChannelSelect = udtLxR.b_BothSides
        ElseIf Channel < 0 Then
            udtChannelSelect = udtLxR.a_LeftOnly
        Else
            udtChannelSelect = udtLxR.c_RightOnly
        End If
        '
        ' Make sure we never attemt to overwrite:
        If IO.File.Exists(FileDestination) Then
            IO.File.Delete(FileDestination)
        End If
        '
        Dim sngBitDepth As Short
        Dim sngChannels As Short
        Dim intSampleRate As Integer
        Dim intSamplesPerChannel As Integer
        Dim strPlayTime As String = ""
        Dim sngVolRms As Double = 0.0
        '
        sngVolRms = fnWrap_FileInfo(FileSource, sngBitDepth, sngChannels, intSampleRate, intSamplesPerChannel, strPlayTime)
        '
        If BuffDurationSecs < 0.01 Then BuffDurationSecs = 0.01
        Call objBufferIn.fnBuff_BufferSeconds_Set(BuffDurationSecs)
        Call objBufferOut.fnBuff_BufferSeconds_Set(objBufferIn.fnBuff_BufferSeconds_Get)
        '
        booIsCancelled = False
        ProgressUpdater.Minimum = 0
        ProgressUpdater.Maximum = 100
        ProgressUpdater.Value = ProgressUpdater.Minimum
        Dim intProgressLastCalced As Integer = ProgressUpdater.Value
        Dim intProgressCurrentCalc As Integer
        '
        ' Process in buffers:
        Dim dblBuffPosPercent As Double = 0.0
        While dblBuffPosPercent < 1
            '
            Dim arrSamples() As Short
            Dim arrSamplesBoosted() As Short
            Dim intReturned2 As Integer
            '
            arrSamples = objBufferIn.fnBuff_BufferGet_Mix(dblBuffPosPercent, FileSource)
            If dblBuffPosPercent > 0 Then
                '
                arrSamplesBoosted = fnVolumeChange(arrSamples, udtChannelSelect, PercentOfMaximum, False, True, False, MaxSensibleRmsDb)
                '
                intReturned2 = objBufferOut.fnBuff_BufferPut_Mix(arrSamplesBoosted, FileDestination, BitDepth, Channels, intSampleRate)
                '
            End If
            '
            ' Only send the update to the user if it has actually changed, not every possible amount:
            intProgressCurrentCalc = ProgressUpdater.Minimum + CInt(Math.Round((ProgressUpdater.Maximum - ProgressUpdater.Minimum) * dblBuffPosPercent, 0))
            If intProgressCurrentCalc <> intProgressLastCalced Then
                ProgressUpdater.Value = intProgressCurrentCalc
                intProgressLastCalced = intProgressCurrentCalc
                Call Application.DoEvents()  ' ' <- denies all 'fireworks'.
                '
                ' Return control to the GUI when the user has clicked cancel:
                If booIsCancelled Then GoTo PROC_ERR
                '
            End If
            '
        End While
        ProgressUpdater.Value = ProgressUpdater.Maximum
        fnWrap_VolumeLimit = 0
        ParentForm.Cursor = Cursors.Default
        '
PROC_EXIT:
        Exit Function
        ' fnWrap_VolumeLimit end

PROC_ERR:
        On Error Resume Next
        ProgressUpdater.Value = ProgressUpdater.Maximum
        ParentForm.Cursor = Cursors.Default
        fnWrap_VolumeLimit = 0
        '
        GoTo PROC_EXIT
    End Function
    ''' <summary>
    ''' Applies fnReverbX to each non-silent block with the two tempo values and BpmAutoDetect, adds
    ''' dither, and restores the block's pre-effect RMS through fnVolumeChange before appending.
    ''' WetStrength is scaled by 0.875 on entry: the default 0.75 becomes 0.65625, and the dither
    ''' strength is 0.65625 × 0.0344419 ≈ 0.0226. Channel selection uses modWaveEffects7's
    ''' udtChannelSelect values instead of udtLxR, and the default block is 30 s.
    ''' </summary>
    Public Function fnWrap_Reverb(
    ByRef ParentForm As Form,
    ByRef ProgressUpdater As ProgressBar,
    Optional ByRef FileSource As String = "",
    Optional ByVal Channel As Short = 0,
    Optional ByVal WetStrength As Double = 0.75,
    Optional ByVal BPMsTempoLeft As Double = 165,
    Optional ByVal BPMsTempoRight As Double = 165,
    Optional ByVal BpmAutoDetect As Boolean = False,
    Optional ByRef FileDestination As String = "",
    Optional ByVal BitDepth As Short = 16,
    Optional ByVal Channels As Short = 2,
    Optional ByVal BuffDurationSecs As Double = 30.0) As Double
        On Error GoTo PROC_ERR
        '
        WetStrength *= 0.875
        '
        ParentForm.Cursor = Cursors.WaitCursor
        '
        Dim objBufferIn As New clsWaveFileBuffer7
        Dim objBufferOut As New clsWaveFileBuffer7
        '
        Dim sngVolRms As Double = 0.0
        '
        ' Make sure we never attemt to overwrite:
        If IO.File.Exists(FileDestination) Then
            IO.File.Delete(FileDestination)
        End If
        '
        Dim udtChannelSelected As udtChannelSelect
        '
        Dim sngBitDepth As Short
        Dim sngChannels As Short
        Dim intSampleRate As Integer
        Dim intSamplesPerChannel As Integer
        Dim strPlayTime As String = ""
        sngVolRms = fnWrap_FileInfo(FileSource, sngBitDepth, sngChannels, intSampleRate, intSamplesPerChannel, strPlayTime)
        '
        If Channel = 0 Then
            ' Channel 0 passes 0 and a negative Channel -1: handed on as udtLxR, these are both
            ' sides and the left only, and udtChannelSelect's right (1) is udtLxR's right only.
            udtChannelSelected = udtChannelSelect.a_Only_Channel_Left
        ElseIf Channel < 0 Then
            udtChannelSelected = -1
        Else
            udtChannelSelected = udtChannelSelect.b_Only_Channel_Right
        End If
        '
        If BuffDurationSecs < 0.01 Then BuffDurationSecs = 0.01
        Call objBufferIn.fnBuff_BufferSeconds_Set(BuffDurationSecs)
        Call objBufferOut.fnBuff_BufferSeconds_Set(objBufferIn.fnBuff_BufferSeconds_Get)
        '
        ProgressUpdater.Minimum = 0
        ProgressUpdater.Maximum = 100
        booIsCancelled = False
        ProgressUpdater.Value = ProgressUpdater.Minimum
        Dim intProgressLastCalced As Integer = ProgressUpdater.Value
        Dim intProgressCurrentCalc As Integer
        '
        ' Process in buffers:
        Dim dblBuffPosPercent As Double = 0.0
        While dblBuffPosPercent < 1
            '
            Dim arrSamples() As Short
            Dim arrSamplesReverberated() As Short
            Dim arrSamplesBoosted() As Short
            Dim intReturned As Integer
            '
            arrSamples = objBufferIn.fnBuff_BufferGet_Mix(dblBuffPosPercent, FileSource)
            If dblBuffPosPercent > 0 Then
                sngVolRms = fnVolRmsGet(arrSamples, udtChannelSelected)
                If sngVolRms > 0 Then
                    '
                    arrSamplesReverberated = fnReverbX(arrSamples, intSampleRate, BPMsTempoLeft, BPMsTempoRight,
                                    udtChannelSelected, WetStrength, BpmAutoDetect)
                    '
                    arrSamplesBoosted = fnVolDither(arrSamplesReverberated, udtChannelSelected, WetStrength * 0.03444185813726136#) ' 0.03444185813726136# 0.382^3.382
                    ' The reverberated, dithered block is given the level it had before the
                    ' effect, measured with the same channel value that fnReverbX received.
                    arrSamplesBoosted = fnVolumeChange(arrSamplesBoosted, udtChannelSelected, sngVolRms,
                                    False, False, True, MaxSensibleRmsDb)
                    '
                    intReturned = objBufferOut.fnBuff_BufferPut_Mix(arrSamplesBoosted, FileDestination,
                                    BitDepth, Channels, intSampleRate)
                    '
                Else
                    '
                    intReturned = objBufferOut.fnBuff_BufferPut_Mix(arrSamples, FileDestination, BitDepth, Channels, intSampleRate)
                    '
                End If
            End If
            '
            ' Only send the update to the user if it has actually changed, not every possible amount:
            intProgressCurrentCalc = ProgressUpdater.Minimum + CInt(Math.Round((ProgressUpdater.Maximum - ProgressUpdater.Minimum) * dblBuffPosPercent, 0))
            If intProgressCurrentCalc <> intProgressLastCalced Then
                ProgressUpdater.Value = intProgressCurrentCalc
                intProgressLastCalced = intProgressCurrentCalc
                Call Application.DoEvents()  ' ' <- denies all 'fireworks'.
                '
                ' Return control to the GUI when the user has clicked cancel:
                If booIsCancelled Then GoTo PROC_ERR
                '
            End If
            '
        End While
        ProgressUpdater.Value = ProgressUpdater.Maximum
        fnWrap_Reverb = 0
        ParentForm.Cursor = Cursors.Default
        '
PROC_EXIT:
        Exit Function
        ' fnWrap_Reverb end

PROC_ERR:
        On Error Resume Next
        ProgressUpdater.Value = ProgressUpdater.Maximum
        ParentForm.Cursor = Cursors.Default
        fnWrap_Reverb = 0
        '
        GoTo PROC_EXIT
    End Function ' ' <-fnWrap_Reverb
    ''' <summary>
    ''' Runs fnStereoWidthModified on each non-silent block with WidthFactor clamped to 0..1 and the
    ''' tempo arguments, then passes the result to fnVolumeChange with the block's pre-effect RMS
    ''' and appends it. There is no Channel argument: the side value given to fnVolRmsGet and
    ''' fnVolumeChange is a udtLxR local declared inside the loop and never assigned, so it holds 0
    ''' on every pass.
    ''' </summary>
    Public Function fnWrap_StereoWidth(
    ByRef ParentForm As Form,
    ByRef ProgressUpdater As ProgressBar,
    Optional ByRef FileSource As String = "",
    Optional ByVal BPMsTempoLeft As Double = 165,
    Optional ByVal BPMsTempoRight As Double = 165,
    Optional ByVal BpmAutoDetect As Boolean = False,
    Optional ByVal WidthFactor As Double = 0.75,
    Optional ByRef FileDestination As String = "",
    Optional ByVal BitDepth As Short = 16,
    Optional ByVal Channels As Short = 2,
    Optional ByVal BuffDurationSecs As Double = 10.0,
    Optional ByVal SourceIsDoubleMono As Boolean = False) As Double
        On Error GoTo PROC_ERR
        '
        If WidthFactor < 0.0 Then
            ' Out-of-range widths are pinned: -0.2 becomes 0.0 and 1.3 becomes 1.0.
            WidthFactor = 0.0
        ElseIf WidthFactor > 1.0 Then
            WidthFactor = 1.0
        End If
        '
        ParentForm.Cursor = Cursors.WaitCursor
        '
        Dim objBufferIn As New clsWaveFileBuffer7
        Dim objBufferOut As New clsWaveFileBuffer7
        '
        Dim sngVolRms As Double = 0.0
        '
        ' Make sure we never attemt to overwrite:
        If IO.File.Exists(FileDestination) Then
            IO.File.Delete(FileDestination)
        End If
        '
        Dim sngBitDepth As Short
        Dim sngChannels As Short
        Dim intSampleRate As Integer
        Dim intSamplesPerChannel As Integer
        Dim strPlayTime As String = ""
        sngVolRms = fnWrap_FileInfo(FileSource, sngBitDepth, sngChannels, intSampleRate, intSamplesPerChannel, strPlayTime)
        '
        If BuffDurationSecs < 0.01 Then BuffDurationSecs = 0.01
        Call objBufferIn.fnBuff_BufferSeconds_Set(BuffDurationSecs)
        Call objBufferOut.fnBuff_BufferSeconds_Set(objBufferIn.fnBuff_BufferSeconds_Get)
        '
        booIsCancelled = False
        ProgressUpdater.Minimum = 0
        ProgressUpdater.Maximum = 100
        ProgressUpdater.Value = ProgressUpdater.Minimum
        Dim intProgressLastCalced As Integer = ProgressUpdater.Value
        Dim intProgressCurrentCalc As Integer
        '
        ' Process in buffers:
        Dim dblBuffPosPercent As Double = 0.0
        While dblBuffPosPercent < 1
            '
            Dim intReturned As Integer
            '
            Dim arrSamples() As Short
            Dim arrSamplesOutputX() As Short
            Dim arrSamplesOutput() As Short
            '
            Dim udtChannelSelect As udtLxR
            '
            arrSamples = objBufferIn.fnBuff_BufferGet_Mix(dblBuffPosPercent, FileSource)
            If dblBuffPosPercent > 0 Then
                sngVolRms = fnVolRmsGet(arrSamples, udtChannelSelect)
                If sngVolRms > 0 Then
                    '
                    arrSamplesOutputX = fnStereoWidthModified(arrSamples, intSampleRate, BPMsTempoLeft, BPMsTempoRight, WidthFactor, BpmAutoDetect)
                    arrSamplesOutput = fnVolumeChange(arrSamplesOutputX, udtChannelSelect, sngVolRms, False, False, True, MaxSensibleRmsDb)
                    '
                    intReturned = objBufferOut.fnBuff_BufferPut_Mix(arrSamplesOutput, FileDestination, BitDepth, Channels, intSampleRate)
                Else
                    ' Silent mono or stereo portion:
                    intReturned = objBufferOut.fnBuff_BufferPut_Mix(arrSamples, FileDestination, BitDepth, Channels, intSampleRate)
                    '
                End If
            End If
            '
            ' Only send the update to the user if it has actually changed, not every possible amount:
            intProgressCurrentCalc = ProgressUpdater.Minimum + CInt(Math.Round((ProgressUpdater.Maximum - ProgressUpdater.Minimum) * dblBuffPosPercent, 0))
            If intProgressCurrentCalc <> intProgressLastCalced Then
                ProgressUpdater.Value = intProgressCurrentCalc
                intProgressLastCalced = intProgressCurrentCalc
                Call Application.DoEvents()  ' ' <- denies all 'fireworks'.
                '
                ' Return control to the GUI when the user has clicked cancel:
                If booIsCancelled Then GoTo PROC_ERR
                '
            End If
            '
        End While
        ProgressUpdater.Value = ProgressUpdater.Maximum
        fnWrap_StereoWidth = 0
        ParentForm.Cursor = Cursors.Default
        '
PROC_EXIT:
        Exit Function
        ' fnWrap_StereoWidth end
PROC_ERR:
        On Error Resume Next
        ProgressUpdater.Value = ProgressUpdater.Maximum
        ParentForm.Cursor = Cursors.Default
        fnWrap_StereoWidth = 0
        '
        GoTo PROC_EXIT
    End Function
    ''' <summary>
    ''' Applies fnAnalogue to each non-silent block, adds dither, and restores the pre-effect RMS
    ''' before appending. WetStrength is scaled by 0.875: the default 0.5 becomes 0.4375 for
    ''' fnAnalogue and 0.4375 × 0.145898 ≈ 0.0638 for fnVolDither. Work starts only when
    ''' fnWrap_FileInfo reported a sample rate of at least 1; otherwise the function falls into
    ''' PROC_ERR and returns 0, with the destination already deleted.
    ''' </summary>
    Public Function fnWrap_AnalogueTape(
    ByRef ParentForm As Form,
    ByRef ProgressUpdater As ProgressBar,
    Optional ByRef FileSource As String = "",
    Optional ByVal Channel As Short = 0,
    Optional ByVal WetStrength As Double = 0.5,
    Optional ByRef FileDestination As String = "",
    Optional ByVal BitDepth As Short = 16,
    Optional ByVal Channels As Short = 2,
    Optional ByVal BuffDurationSecs As Double = 10.0) As Double
        On Error GoTo PROC_ERR
        '
        WetStrength *= 0.875
        '
        ParentForm.Cursor = Cursors.WaitCursor
        '
        Dim objBufferIn As New clsWaveFileBuffer7
        Dim objBufferOut As New clsWaveFileBuffer7
        Dim sngVolRms As Double = 0.0
        ' Make sure we never attemt to overwrite:
        If IO.File.Exists(FileDestination) Then
            IO.File.Delete(FileDestination)
        End If
        '
        Dim udtChannelSelect As udtLxR
        If Channel = 0 Then
            udtChannelSelect = udtLxR.b_BothSides
        ElseIf Channel < 0 Then
            udtChannelSelect = udtLxR.a_LeftOnly
        Else
            udtChannelSelect = udtLxR.c_RightOnly
        End If
        '
        Dim sngBitDepth As Short
        Dim sngChannels As Short
        Dim intSampleRate As Integer
        Dim intSamplesPerChannel As Integer
        Dim strPlayTime As String = ""
        sngVolRms = fnWrap_FileInfo(FileSource, sngBitDepth, sngChannels, intSampleRate, intSamplesPerChannel, strPlayTime)
        '
        If intSampleRate >= 1 Then
            '
            If BuffDurationSecs < 0.01 Then BuffDurationSecs = 0.01
            Call objBufferIn.fnBuff_BufferSeconds_Set(BuffDurationSecs)
            Call objBufferOut.fnBuff_BufferSeconds_Set(objBufferIn.fnBuff_BufferSeconds_Get)
            '
            booIsCancelled = False
            ProgressUpdater.Minimum = 0
            ProgressUpdater.Maximum = 100
            ProgressUpdater.Value = ProgressUpdater.Minimum
            Dim intProgressLastCalced As Integer = ProgressUpdater.Value
            Dim intProgressCurrentCalc As Integer
            '
            ' Process in buffers:
            Dim dblBuffPosPercent As Double = 0.0
            While dblBuffPosPercent < 1
                '
                Dim arrSamples() As Short
                Dim arrSamplesSwooshed() As Short
                Dim arrSamplesDithered() As Short
                Dim arrSamplesBoosted() As Short
                Dim intReturned As Integer
                '
                arrSamples = objBufferIn.fnBuff_BufferGet_Mix(dblBuffPosPercent, FileSource)
                If dblBuffPosPercent > 0 Then
                    sngVolRms = fnVolRmsGet(arrSamples, udtChannelSelect)
                    If sngVolRms > 0 Then
                        '
                        arrSamplesSwooshed = fnAnalogue(arrSamples, intSampleRate, udtChannelSelect, WetStrength)
                        '
                        arrSamplesDithered = fnVolDither(arrSamplesSwooshed, udtChannelSelect, WetStrength * 0.145898044373474#) ' = 0.382^2.618034
                        '
                        arrSamplesBoosted = fnVolumeChange(arrSamplesDithered, udtChannelSelect, sngVolRms, False, False, True, MaxSensibleRmsDb)
                        '
                        intReturned = objBufferOut.fnBuff_BufferPut_Mix(arrSamplesBoosted, FileDestination, BitDepth, Channels, intSampleRate)
                        '
                    Else
                        '
                        intReturned = objBufferOut.fnBuff_BufferPut_Mix(arrSamples, FileDestination, BitDepth, Channels, intSampleRate)
                        '
                    End If
                End If
                '
                ' Only send the update to the user if it has actually changed, not every possible amount:
                intProgressCurrentCalc = ProgressUpdater.Minimum + CInt(Math.Round((ProgressUpdater.Maximum - ProgressUpdater.Minimum) * dblBuffPosPercent, 0))
                If intProgressCurrentCalc <> intProgressLastCalced Then
                    ProgressUpdater.Value = intProgressCurrentCalc
                    intProgressLastCalced = intProgressCurrentCalc
                    Call Application.DoEvents()  ' ' <- denies all 'fireworks'.
                    '
                    ' Return control to the GUI when the user has clicked cancel:
                    If booIsCancelled Then GoTo PROC_ERR
                    '
                End If
                '
            End While
            ProgressUpdater.Value = ProgressUpdater.Maximum
            fnWrap_AnalogueTape = 0
            ParentForm.Cursor = Cursors.Default
            '
            Exit Function
        End If
        '
PROC_ERR:
        On Error Resume Next
        ProgressUpdater.Value = ProgressUpdater.Maximum
        ParentForm.Cursor = Cursors.Default
        fnWrap_AnalogueTape = 0
        '
        GoTo PROC_EXIT
PROC_EXIT:
        Exit Function
    End Function
    ''' <summary>
    ''' Adds dither to each non-silent block with WetStrength × 0.763932, so the default 0.5 becomes
    ''' 0.381966, then restores the block's pre-effect RMS through fnVolumeChange. Reads use
    ''' fnBuff_BufferGet with False and writes use fnBuff_BufferPut. Unlike fnWrap_AnalogueTape and
    ''' fnWrap_Smooth, there is no sample-rate check before the loop.
    ''' </summary>
    Public Function fnWrap_VolumeDither(
    ByRef ParentForm As Form,
    ByRef ProgressUpdater As ProgressBar,
    Optional ByRef FileSource As String = "",
    Optional ByVal Channel As Short = 0,
    Optional ByVal WetStrength As Double = 0.5,
    Optional ByRef FileDestination As String = "",
    Optional ByVal BitDepth As Short = 16,
    Optional ByVal Channels As Short = 2,
    Optional ByVal BuffDurationSecs As Double = 10.0) As Double
        On Error GoTo PROC_ERR
        '
        WetStrength *= 0.763932044373474
        '
        ParentForm.Cursor = Cursors.WaitCursor
        '
        Dim objBufferIn As New clsWaveFileBuffer7
        Dim objBufferOut As New clsWaveFileBuffer7
        Dim sngVolRms As Double = 0.0
        ' Make sure we never attemt to overwrite:
        If IO.File.Exists(FileDestination) Then
            IO.File.Delete(FileDestination)
        End If
        '
        Dim udtChannelSelect As udtLxR
        If Channel = 0 Then
            udtChannelSelect = udtLxR.b_BothSides
        ElseIf Channel < 0 Then
            udtChannelSelect = udtLxR.a_LeftOnly
        Else
            udtChannelSelect = udtLxR.c_RightOnly
        End If
        '
        Dim sngBitDepth As Short
        Dim sngChannels As Short
        Dim intSampleRate As Integer
        Dim intSamplesPerChannel As Integer
        Dim strPlayTime As String = ""
        sngVolRms = fnWrap_FileInfo(FileSource, sngBitDepth, sngChannels, intSampleRate, intSamplesPerChannel, strPlayTime)
        '
        If BuffDurationSecs < 0.01 Then BuffDurationSecs = 0.01
        Call objBufferIn.fnBuff_BufferSeconds_Set(BuffDurationSecs)
        Call objBufferOut.fnBuff_BufferSeconds_Set(objBufferIn.fnBuff_BufferSeconds_Get)
        '
        booIsCancelled = False
        ProgressUpdater.Minimum = 0
        ProgressUpdater.Maximum = 100
        ProgressUpdater.Value = ProgressUpdater.Minimum
        Dim intProgressLastCalced As Integer = ProgressUpdater.Value
        Dim intProgressCurrentCalc As Integer
        '
        ' Process in buffers:
        Dim dblBuffPosPercent As Double = 0.0
        While dblBuffPosPercent < 1
            '
            Dim arrSamples() As Short
            Dim arrSamplesDithered() As Short
            Dim arrSamplesBoosted() As Short
            Dim intReturned As Integer
            '
            arrSamples = objBufferIn.fnBuff_BufferGet(dblBuffPosPercent, FileSource, False)
            If dblBuffPosPercent > 0 Then
                sngVolRms = fnVolRmsGet(arrSamples, udtChannelSelect)
                If sngVolRms > 0 Then
                    '
                    arrSamplesDithered = fnVolDither(arrSamples, udtChannelSelect, WetStrength)
                    '
                    arrSamplesBoosted = fnVolumeChange(arrSamplesDithered, udtChannelSelect, sngVolRms, False, False, True, MaxSensibleRmsDb)
                    '
                    intReturned = objBufferOut.fnBuff_BufferPut(arrSamplesBoosted, FileDestination, BitDepth, Channels, intSampleRate)
                Else
                    ' Silent mono or stereo portion:
                    intReturned = objBufferOut.fnBuff_BufferPut(arrSamples, FileDestination, BitDepth, Channels, intSampleRate)
                End If
            End If
            '
            ' Only send the update to the user if it has actually changed, not every possible amount:
            intProgressCurrentCalc = ProgressUpdater.Minimum + CInt(Math.Round((ProgressUpdater.Maximum - ProgressUpdater.Minimum) * dblBuffPosPercent, 0))
            If intProgressCurrentCalc <> intProgressLastCalced Then
                ProgressUpdater.Value = intProgressCurrentCalc
                intProgressLastCalced = intProgressCurrentCalc
                Call Application.DoEvents()  ' ' <- denies all 'fireworks'.
                '
                ' Return control to the GUI when the user has clicked cancel:
                If booIsCancelled Then GoTo PROC_ERR
                '
            End If
            '
        End While
        ProgressUpdater.Value = ProgressUpdater.Maximum
        fnWrap_VolumeDither = 0
        ParentForm.Cursor = Cursors.Default
        '
PROC_EXIT:
        Exit Function
PROC_ERR:
        On Error Resume Next
        ProgressUpdater.Value = ProgressUpdater.Maximum
        ParentForm.Cursor = Cursors.Default
        fnWrap_VolumeDither = 0
        '
        GoTo PROC_EXIT
    End Function
    ''' <summary>
    ''' Runs fnSmooth on each non-silent block with WetStrength as given (unscaled), the selected
    ''' side, the sample rate and False. It then restores the pre-effect RMS with fnVolumeChange and
    ''' appends the block. The loop runs only for a sample rate of at least 1; otherwise the
    ''' function drops into PROC_ERR and returns 0.
    ''' </summary>
    Public Function fnWrap_Smooth(
    ByRef ParentForm As Form,
    ByRef ProgressUpdater As ProgressBar,
    Optional ByRef FileSource As String = "",
    Optional ByVal Channel As Short = 0,
    Optional ByVal WetStrength As Double = 0.5,
    Optional ByRef FileDestination As String = "",
    Optional ByVal BitDepth As Short = 16,
    Optional ByVal Channels As Short = 2,
    Optional ByVal BuffDurationSecs As Double = 10.0) As Double
        On Error GoTo PROC_ERR
        '
        ParentForm.Cursor = Cursors.WaitCursor
        '
        Dim objBufferIn As New clsWaveFileBuffer7
        Dim objBufferOut As New clsWaveFileBuffer7
        Dim sngVolRms As Double = 0.0
        ' Make sure we never attemt to overwrite:
        If IO.File.Exists(FileDestination) Then
            IO.File.Delete(FileDestination)
        End If
        '
        Dim udtChannelSelect As udtLxR
        If Channel = 0 Then
            udtChannelSelect = udtLxR.b_BothSides
        ElseIf Channel < 0 Then
            udtChannelSelect = udtLxR.a_LeftOnly
        Else
            udtChannelSelect = udtLxR.c_RightOnly
        End If
        '
        Dim sngBitDepth As Short
        Dim sngChannels As Short
        Dim intSampleRate As Integer
        Dim intSamplesPerChannel As Integer
        Dim strPlayTime As String = ""
        sngVolRms = fnWrap_FileInfo(FileSource, sngBitDepth, sngChannels, intSampleRate, intSamplesPerChannel, strPlayTime)
        '
        If intSampleRate >= 1 Then
            '
            If BuffDurationSecs < 0.01 Then BuffDurationSecs = 0.01
            Call objBufferIn.fnBuff_BufferSeconds_Set(BuffDurationSecs)
            Call objBufferOut.fnBuff_BufferSeconds_Set(objBufferIn.fnBuff_BufferSeconds_Get)
            '
            booIsCancelled = False
            ProgressUpdater.Minimum = 0
            ProgressUpdater.Maximum = 100
            ProgressUpdater.Value = ProgressUpdater.Minimum
            Dim intProgressLastCalced As Integer = ProgressUpdater.Value
            Dim intProgressCurrentCalc As Integer
            '
            ' Process in buffers:
            Dim dblBuffPosPercent As Double = 0.0
            While dblBuffPosPercent < 1
                '
                Dim arrSamples() As Short
                Dim arrSamplesSwooshed() As Short
                Dim arrSamplesBoosted() As Short
                Dim intReturned As Integer
                '
                arrSamples = objBufferIn.fnBuff_BufferGet_Mix(dblBuffPosPercent, FileSource)
                If dblBuffPosPercent > 0 Then
                    sngVolRms = fnVolRmsGet(arrSamples, udtChannelSelect)
                    If sngVolRms > 0 Then
                        '
                        arrSamplesSwooshed = fnSmooth(arrSamples, WetStrength, udtChannelSelect, intSampleRate, False)
                        arrSamplesBoosted = fnVolumeChange(arrSamplesSwooshed, udtChannelSelect, sngVolRms, False, False, True, MaxSensibleRmsDb)
                        '
                        intReturned = objBufferOut.fnBuff_BufferPut_Mix(arrSamplesBoosted, FileDestination, BitDepth, Channels, intSampleRate)
                        '
                    Else
                        '
                        intReturned = objBufferOut.fnBuff_BufferPut_Mix(arrSamples, FileDestination, BitDepth, Channels, intSampleRate)
                        '
                    End If
                End If
                '
                ' Only send the update to the user if it has actually changed, not every possible amount:
                intProgressCurrentCalc = ProgressUpdater.Minimum + CInt(Math.Round((ProgressUpdater.Maximum - ProgressUpdater.Minimum) * dblBuffPosPercent, 0))
                If intProgressCurrentCalc <> intProgressLastCalced Then
                    ProgressUpdater.Value = intProgressCurrentCalc
                    intProgressLastCalced = intProgressCurrentCalc
                    Call Application.DoEvents()  ' ' <- denies all 'fireworks'.
                    '
                    ' Return control to the GUI when the user has clicked cancel:
                    If booIsCancelled Then GoTo PROC_ERR
                    '
                End If
                '
            End While
            ProgressUpdater.Value = ProgressUpdater.Maximum
            fnWrap_Smooth = 0
            ParentForm.Cursor = Cursors.Default
            '
            Exit Function
        End If
        '
PROC_ERR:
        On Error Resume Next
        ProgressUpdater.Value = ProgressUpdater.Maximum
        ParentForm.Cursor = Cursors.Default
        fnWrap_Smooth = 0
        '
        GoTo PROC_EXIT
PROC_EXIT:
        Exit Function
    End Function
    ''' <summary>
    ''' Copies FileSource to FileDestination with no effect applied, passing the requested BitDepth
    ''' and Channels to fnBuff_BufferPut_Mix and keeping the source's sample rate. The block length
    ''' is a tenth of the file's duration with a floor of 0.01 s, so a 180 s file uses 18 s blocks
    ''' and a 0.05 s file 0.01 s blocks. A sample rate below 1 skips the copy and returns 0.
    ''' </summary>
    Public Function fnWrap_FormatConvert(
    ByRef ParentForm As Form,
    ByRef ProgressUpdater As ProgressBar,
    Optional ByRef FileSource As String = "",
    Optional ByRef FileDestination As String = "",
    Optional ByVal BitDepth As Short = 16,
    Optional ByVal Channels As Short = 2) As Double
        On Error GoTo PROC_ERR
        '
        ParentForm.Cursor = Cursors.WaitCursor
        Dim dblBuffDurationSecs As Double
        '
        Dim objBufferIn As New clsWaveFileBuffer7
        Dim objBufferOut As New clsWaveFileBuffer7
        '
        ' Make sure we never attemt to overwrite:
        If IO.File.Exists(FileDestination) Then
            IO.File.Delete(FileDestination)
        End If
        '
        Dim sngBitDepth As Short
        Dim sngChannels As Short
        Dim intSampleRate As Integer
        Dim intSamplesPerChannel As Integer
        Dim strPlayTime As String = ""
        Dim dblSecondsTotal As Double
        ' The return value is 0; the sample rate and per-channel count from the outputs decide
        ' whether to copy and how long each block is.
        dblSecondsTotal = fnWrap_FileInfo(FileSource, sngBitDepth, sngChannels, intSampleRate, intSamplesPerChannel, strPlayTime)
        '
        If intSampleRate >= 1 Then
            ' Buffer by a tenth of the total file length:
            dblBuffDurationSecs = (intSamplesPerChannel / intSampleRate) / 10
            '
            If dblBuffDurationSecs < 0.01 Then dblBuffDurationSecs = 0.01
            Call objBufferIn.fnBuff_BufferSeconds_Set(dblBuffDurationSecs)
            Call objBufferOut.fnBuff_BufferSeconds_Set(objBufferIn.fnBuff_BufferSeconds_Get)
            '
            booIsCancelled = False
            ProgressUpdater.Minimum = 0
            ProgressUpdater.Maximum = 100
            ProgressUpdater.Value = ProgressUpdater.Minimum
            '
            Dim intProgressLastCalced As Integer = ProgressUpdater.Value
            Dim intProgressCurrentCalc As Integer
            ' Process in buffers:
            Dim dblBuffPosPercent As Double = 0.0
            While dblBuffPosPercent < 1
                '
                Dim arrSamples() As Short
                Dim intReturned As Integer
                '
                arrSamples = objBufferIn.fnBuff_BufferGet_Mix(dblBuffPosPercent, FileSource)
                If dblBuffPosPercent > 0 Then
                    ' Blocks go out unchanged; only the format arguments can differ from the
                    ' source's.
                    intReturned = objBufferOut.fnBuff_BufferPut_Mix(arrSamples, FileDestination, BitDepth, Channels, intSampleRate)
                End If
                '
                ' Only send the update to the user if it has actually changed, not every possible amount:
                intProgressCurrentCalc = ProgressUpdater.Minimum + CInt(Math.Round((ProgressUpdater.Maximum - ProgressUpdater.Minimum) * dblBuffPosPercent, 0))
                If intProgressCurrentCalc <> intProgressLastCalced Then
                    ProgressUpdater.Value = intProgressCurrentCalc
                    intProgressLastCalced = intProgressCurrentCalc
                    Call Application.DoEvents()  ' ' <- denies all 'fireworks'.
                    '
                    ' Return control to the GUI when the user has clicked cancel:
                    If booIsCancelled Then GoTo PROC_ERR
                    '
                End If
                '
            End While
            ProgressUpdater.Value = ProgressUpdater.Maximum
            fnWrap_FormatConvert = 0
            ParentForm.Cursor = Cursors.Default
            '
            Exit Function
        End If
        '
PROC_ERR:
        On Error Resume Next
        ProgressUpdater.Value = ProgressUpdater.Maximum
        ParentForm.Cursor = Cursors.Default
        fnWrap_FormatConvert = 0
        '
        GoTo PROC_EXIT
PROC_EXIT:
        Exit Function
    End Function
    ''' <summary>
    ''' Same block copy as fnWrap_FormatConvert, but using fnBuff_BufferGet and fnBuff_BufferPut,
    ''' with the output fixed at 16 bits and 2 channels by the constants below. Being a Sub, it
    ''' returns nothing, so a caller learns of a failure only from the state of FileDestination.
    ''' </summary>
    Public Sub fnWrap_FileCopy(
    ByRef ParentForm As Form,
    ByRef ProgressUpdater As ProgressBar,
    Optional ByVal FileSource As String = "",
    Optional ByVal FileDestination As String = "")
        On Error GoTo PROC_ERR
        '
        Const BitDepth As Short = 16
        Const Channels As Short = 2
        Dim dblBuffDurationSecs As Double
        '
        ParentForm.Cursor = Cursors.WaitCursor
        Dim objBufferIn As New clsWaveFileBuffer7
        Dim objBufferOut As New clsWaveFileBuffer7
        '
        ' Make sure we never attemt to overwrite:
        If IO.File.Exists(FileDestination) Then
            IO.File.Delete(FileDestination)
        End If
        '
        Dim sngBitDepth As Short
        Dim sngChannels As Short
        Dim intSampleRate As Integer
        Dim intSamplesPerChannel As Integer
        Dim strPlayTime As String = ""
        Dim dblSecondsTotal As Double
        dblSecondsTotal = fnWrap_FileInfo(FileSource, sngBitDepth, sngChannels, intSampleRate, intSamplesPerChannel, strPlayTime)
        '
        If intSampleRate >= 1 Then
            ' Buffer by a tenth of the total file length:
            dblBuffDurationSecs = (intSamplesPerChannel / intSampleRate) / 10
            '
            If dblBuffDurationSecs < 0.01 Then dblBuffDurationSecs = 0.01
            Call objBufferIn.fnBuff_BufferSeconds_Set(dblBuffDurationSecs)
            Call objBufferOut.fnBuff_BufferSeconds_Set(objBufferIn.fnBuff_BufferSeconds_Get)
            '
            booIsCancelled = False
            ProgressUpdater.Minimum = 0
            ProgressUpdater.Maximum = 100
            ProgressUpdater.Value = ProgressUpdater.Minimum
            '
            Dim intProgressLastCalced As Integer = ProgressUpdater.Value
            Dim intProgressCurrentCalc As Integer
            ' Process in buffers:
            Dim dblBuffPosPercent As Double = 0.0
            While dblBuffPosPercent < 1
                '
                Dim arrSamples() As Short
                Dim intReturned As Integer
                '
                arrSamples = objBufferIn.fnBuff_BufferGet(dblBuffPosPercent, FileSource, False)
                If dblBuffPosPercent > 0 Then
                    ' Written with the constant 16-bit, 2-channel format and the source's sample
                    ' rate.
                    intReturned = objBufferOut.fnBuff_BufferPut(arrSamples, FileDestination, BitDepth, Channels, intSampleRate)
                End If
                '
                ' Only send the update to the user if it has actually changed, not every possible amount:
                intProgressCurrentCalc = ProgressUpdater.Minimum + CInt(Math.Round((ProgressUpdater.Maximum - ProgressUpdater.Minimum) * dblBuffPosPercent, 0))
                If intProgressCurrentCalc <> intProgressLastCalced Then
                    ProgressUpdater.Value = intProgressCurrentCalc
                    intProgressLastCalced = intProgressCurrentCalc
                    Call Application.DoEvents()  ' ' <- denies all 'fireworks'.
                    '
                    ' Return control to the GUI when the user has clicked cancel:
                    If booIsCancelled Then GoTo PROC_ERR
                    '
                End If
                '
            End While
            ProgressUpdater.Value = ProgressUpdater.Maximum
            ParentForm.Cursor = Cursors.Default
            '
            Exit Sub
            ' fnWrap_FileCopy end

        End If
        '
PROC_ERR:
        On Error Resume Next
        ProgressUpdater.Value = ProgressUpdater.Maximum
        ParentForm.Cursor = Cursors.Default
        '
        GoTo PROC_EXIT
PROC_EXIT:
        Exit Sub
    End Sub
    ''' <summary>
    ''' Mixes two files of equal playing time into FileDestination block by block with fnMixSamples,
    ''' weighting A and B by MixPercentA and MixPercentB scaled to sum to 1. Both files are read in
    ''' step with the same block length, a tenth of the duration. A mismatch in the formatted
    ''' playing times, or a rate below 1, ends the call with no output, after the destination has
    ''' already been deleted.
    ''' </summary>
    Public Sub fnWrap_FileMix(
    ByRef ParentForm As Form,
    ByRef ProgressUpdater As ProgressBar,
    Optional ByVal FileSourceA As String = "",
    Optional ByVal FileSourceB As String = "",
    Optional ByVal FileDestination As String = "",
    Optional ByVal MixPercentA As Double = 0.5,
    Optional ByVal MixPercentB As Double = 0.5,
    Optional ByVal BitDepth As Short = 16,
    Optional ByVal Channels As Short = 2)
        On Error GoTo PROC_ERR
        '
        Dim dblBuffDurationSecs As Double
        '
        Dim dblMixTotal As Double = 0.0
        Dim dblMix1f As Double = 0.0
        Dim dblMix2f As Double = 0.0
        '
        If MixPercentA >= 0 And MixPercentB >= 0 Then
            ' Both weights at or above 0 are divided by their sum, so 3 and 1 become 0.75 and
            ' 0.25, and the defaults of 0.5 each stay 0.5.
            dblMixTotal = MixPercentA + MixPercentB
            dblMix1f = MixPercentA / dblMixTotal
            dblMix2f = MixPercentB / dblMixTotal
        ElseIf MixPercentA < 0 And MixPercentB < 0 Then
            ' When both are negative, the signs are dropped first, so -2 and -6 give 0.25 and
            ' 0.75.
            MixPercentA = -MixPercentA
            MixPercentB = -MixPercentB
            dblMixTotal = MixPercentA + MixPercentB
            dblMix1f = MixPercentA / dblMixTotal
            dblMix2f = MixPercentB / dblMixTotal
        ElseIf MixPercentA >= 0 And MixPercentB < 0 Then
            ' With mixed signs the total is the sum of the magnitudes, so 0.6 and -0.2 give 0.75
            ' and 0.25. Every branch ends with two non-negative weights, |A| and |B| each over |A|
            ' + |B|.
            dblMixTotal = MixPercentA - MixPercentB
            dblMix1f = MixPercentA / dblMixTotal
            dblMix2f = -MixPercentB / dblMixTotal
        Else
            ' The remaining case, A negative and B not: -0.2 and 0.6 give 0.25 and 0.75.
            dblMixTotal = MixPercentB - MixPercentA
            dblMix1f = -MixPercentA / dblMixTotal
            dblMix2f = MixPercentB / dblMixTotal
        End If
        '
        ParentForm.Cursor = Cursors.WaitCursor
        '
        Dim objBufferInA As New clsWaveFileBuffer7
        Dim objBufferInB As New clsWaveFileBuffer7
        Dim objBufferOut As New clsWaveFileBuffer7
        '
        ' Make sure we never attemt to overwrite:
        If IO.File.Exists(FileDestination) Then
            IO.File.Delete(FileDestination)
        End If
        '
        Dim sngBitDepth As Short
        Dim sngChannels As Short
        Dim intSampleRate As Integer
        Dim intSamplesPerChannelA As Integer
        Dim strPlayTimeA As String = ""
        Dim sngRmsA As Double
        ' The return value is 0 and only the ByRef outputs matter; the rate tested next is A's.
        sngRmsA = fnWrap_FileInfo(FileSourceA, sngBitDepth, sngChannels, intSampleRate, intSamplesPerChannelA, strPlayTimeA)
        '
        If intSampleRate >= 1 Then
            '
            ' check if the targets have been altered:
            Dim strPlayTimeB As String = ""
            ' B's header overwrites the same bit depth, channel, rate and sample-count variables,
            ' so the following rate test, block length and output rate all use B's values; A
            ' contributes only its formatted playing time.
            sngRmsA = fnWrap_FileInfo(FileSourceB, sngBitDepth, sngChannels, intSampleRate, intSamplesPerChannelA, strPlayTimeB)
            If intSampleRate >= 1 Then
                ' Lengths are compared only through the formatted time strings from the two
                ' headers; any difference in the text ends the call in PROC_ERR.
                If strPlayTimeA <> strPlayTimeB Then GoTo PROC_ERR
                'Process if sample rate, both tracks same length etc etc etc.
                dblBuffDurationSecs = (intSamplesPerChannelA / intSampleRate) / 10
                '
                If dblBuffDurationSecs < 0.01 Then dblBuffDurationSecs = 0.01
                Call objBufferInA.fnBuff_BufferSeconds_Set(dblBuffDurationSecs)
                Call objBufferInB.fnBuff_BufferSeconds_Set(objBufferInA.fnBuff_BufferSeconds_Get)
                ' All three objects share the block length A's object reports back, so each pass
                ' yields one block from A, one from B and one output block.
                Call objBufferOut.fnBuff_BufferSeconds_Set(objBufferInA.fnBuff_BufferSeconds_Get)
                '
                booIsCancelled = False
                ProgressUpdater.Minimum = 0
                ProgressUpdater.Maximum = 100
                ProgressUpdater.Value = ProgressUpdater.Minimum
                '
                Dim intProgressLastCalced As Integer = ProgressUpdater.Value
                Dim intProgressCurrentCalc As Integer
                ' Process in buffers:
                Dim dblBuffPosPercent As Double = 0.0
                While dblBuffPosPercent < 1
                    '
                    Dim arrSamples() As Short
                    Dim arrSamplesB() As Short
                    Dim arrSamplesMix() As Short
                    Dim intReturned As Integer
                    '
                    arrSamples = objBufferInA.fnBuff_BufferGet(dblBuffPosPercent, FileSourceA, False)
                    ' Both reads use the single position variable that drives the loop, with A's
                    ' read first.
                    arrSamplesB = objBufferInB.fnBuff_BufferGet(dblBuffPosPercent, FileSourceB, False)
                    '
                    If dblBuffPosPercent > 0 Then
                        '
                        arrSamplesMix = fnMixSamples(arrSamples, arrSamplesB, udtLxR.b_BothSides, dblMix1f, dblMix2f)
                        '
                        intReturned = objBufferOut.fnBuff_BufferPut(arrSamplesMix, FileDestination, BitDepth, Channels, intSampleRate)
                        '
                    End If
                    '
                    ' Only send the update to the user if it has actually changed, not every possible amount:
                    intProgressCurrentCalc = ProgressUpdater.Minimum + CInt(Math.Round((ProgressUpdater.Maximum - ProgressUpdater.Minimum) * dblBuffPosPercent, 0))
                    If intProgressCurrentCalc <> intProgressLastCalced Then
                        ProgressUpdater.Value = intProgressCurrentCalc
                        intProgressLastCalced = intProgressCurrentCalc
                        Call Application.DoEvents()  ' ' <- denies all 'fireworks'.
                        '
                        ' Return control to the GUI when the user has clicked cancel:
                        If booIsCancelled Then GoTo PROC_ERR
                        '
                    End If
                    '
                End While
                ProgressUpdater.Value = ProgressUpdater.Maximum
                '
                ParentForm.Cursor = Cursors.Default
                Exit Sub
            End If
            '
        End If
        '
PROC_ERR:
        On Error Resume Next
        ProgressUpdater.Value = ProgressUpdater.Maximum
        '
        ParentForm.Cursor = Cursors.Default
        '
        GoTo PROC_EXIT
PROC_EXIT:
        Exit Sub
    End Sub
    ''' <summary>
    ''' Combines FileSourceSrc and FileSourceDst block by block through fnCloneChannels, using a
    ''' side group chosen by CloneLeft and CloneRight, and writes the result to FileDestination.
    ''' With both flags False it only copies FileSourceDst through fnWrap_FileCopy, which writes
    ''' 16-bit stereo whatever BitDepth and Channels say. As in fnWrap_FileMix, the two inputs must
    ''' have the same formatted playing time, and the second header read supplies the rate and block
    ''' length.
    ''' </summary>
    Public Sub fnWrap_ChannelClone(
    ByRef ParentForm As Form,
    ByRef ProgressUpdater As ProgressBar,
    Optional ByVal FileSourceSrc As String = "",
    Optional ByVal FileSourceDst As String = "",
    Optional ByVal FileDestination As String = "",
    Optional ByVal CloneLeft As Boolean = True,
    Optional ByVal CloneRight As Boolean = True,
    Optional ByVal BitDepth As Short = 16,
    Optional ByVal Channels As Short = 2)
        On Error GoTo PROC_ERR
        '
        Dim udtChanGrps As udtLxR
        '
        If CloneLeft = False And CloneRight = False Then
            ' Just in case. In future there will be more varients of clone, such as
            '  modVerb on right, and so on.
            fnWrap_FileCopy(ParentForm, ProgressUpdater, FileSourceDst, FileDestination)
            ' Returns right after the copy, leaving the cursor and progress bar as fnWrap_FileCopy
            ' set them.
            Exit Sub
        End If
        '
        ParentForm.Cursor = Cursors.WaitCursor
        '
        Dim dblBuffDurationSecs As Double
        Dim objBufferSrc As New clsWaveFileBuffer7
        Dim objBufferDst As New clsWaveFileBuffer7
        Dim objBufferOut As New clsWaveFileBuffer7
        '
        If CloneLeft = True And CloneRight = True Then
            ' Each of the three remaining flag combinations selects one group; the both-False case
            ' has already returned above.
            udtChanGrps = udtLxR.b_BothSides
        ElseIf CloneLeft = True And CloneRight = False Then
            udtChanGrps = udtLxR.a_LeftOnly
        ElseIf CloneLeft = False And CloneRight = True Then
            udtChanGrps = udtLxR.c_RightOnly
        End If
        '
        ' Make sure we never attemt to overwrite:
        If IO.File.Exists(FileDestination) Then
            IO.File.Delete(FileDestination)
        End If
        '
        Dim sngBitDepth As Short
        Dim sngChannels As Short
        Dim intSampleRate As Integer
        Dim intSamplesPerChannelSrc As Integer
        Dim strPlayTimeSrc As String = ""
        Dim sngRmsSrc As Double
        sngRmsSrc = fnWrap_FileInfo(FileSourceSrc, sngBitDepth, sngChannels, intSampleRate, intSamplesPerChannelSrc, strPlayTimeSrc)
        '
        If intSampleRate >= 1 Then
            ' check if the targets have been altered:
            Dim strPlayTimeDst As String = ""
            ' Reads FileSourceDst's header into the same variables, so the rate and sample count
            ' used from here on are the second file's.
            sngRmsSrc = fnWrap_FileInfo(FileSourceDst, sngBitDepth, sngChannels, intSampleRate, intSamplesPerChannelSrc, strPlayTimeDst)
            If intSampleRate >= 1 Then
                If strPlayTimeSrc <> strPlayTimeDst Then GoTo PROC_ERR
                'Process if sample rate, both tracks same length etc etc etc.
                dblBuffDurationSecs = (intSamplesPerChannelSrc / intSampleRate) / 10
                '
                If dblBuffDurationSecs < 0.01 Then dblBuffDurationSecs = 0.01
                Call objBufferSrc.fnBuff_BufferSeconds_Set(dblBuffDurationSecs)
                Call objBufferDst.fnBuff_BufferSeconds_Set(dblBuffDurationSecs)
                ' All three objects receive dblBuffDurationSecs directly, rather than the value
                ' the first object reports back.
                Call objBufferOut.fnBuff_BufferSeconds_Set(dblBuffDurationSecs)
                '
                booIsCancelled = False
                ProgressUpdater.Minimum = 0
                ProgressUpdater.Maximum = 100
                ProgressUpdater.Value = ProgressUpdater.Minimum
                '
                Dim intProgressLastCalced As Integer = ProgressUpdater.Value
                Dim intProgressCurrentCalc As Integer
                ' Process in buffers:
                Dim dblBuffPosPercent As Double = 0.0
                While dblBuffPosPercent < 1
                    '
                    Dim arrSamplesSrc() As Short
                    Dim arrSamplesDst() As Short
                    Dim arrSamplesOut() As Short
                    Dim intReturned As Integer
                    '
                    arrSamplesSrc = objBufferSrc.fnBuff_BufferGet(dblBuffPosPercent, FileSourceSrc, False)
                    ' Src is read before Dst, both with the one position variable; only blocks
                    ' read after the position has left 0 are combined and written.
                    arrSamplesDst = objBufferDst.fnBuff_BufferGet(dblBuffPosPercent, FileSourceDst, False)
                    If dblBuffPosPercent > 0 Then
                        '
                        arrSamplesOut = fnCloneChannels(arrSamplesSrc, arrSamplesDst, udtChanGrps)
                        '
                        intReturned = objBufferOut.fnBuff_BufferPut(arrSamplesOut, FileDestination, BitDepth, Channels, intSampleRate)
                        '
                    End If
                    '
                    ' Only send the update to the user if it has actually changed, not every possible amount:
                    intProgressCurrentCalc = ProgressUpdater.Minimum + CInt(Math.Round((ProgressUpdater.Maximum - ProgressUpdater.Minimum) * dblBuffPosPercent, 0))
                    If intProgressCurrentCalc <> intProgressLastCalced Then
                        ProgressUpdater.Value = intProgressCurrentCalc
                        intProgressLastCalced = intProgressCurrentCalc
                        Call Application.DoEvents()  ' ' <- denies all 'fireworks'.
                        '
                        ' Return control to the GUI when the user has clicked cancel:
                        If booIsCancelled Then GoTo PROC_ERR
                        '
                    End If
                    '
                End While
                ProgressUpdater.Value = ProgressUpdater.Maximum
                ParentForm.Cursor = Cursors.Default
                '
                Exit Sub
            End If
            '
        End If
        '
PROC_ERR:
        On Error Resume Next
        ProgressUpdater.Value = ProgressUpdater.Maximum
        '
        ParentForm.Cursor = Cursors.Default
        '
        GoTo PROC_EXIT
PROC_EXIT:
        Exit Sub
    End Sub
    ''' <summary>
    ''' Converts a percentage to decibels through fnMathPcentToDb; if that raises, -96.0 is
    ''' returned.
    ''' </summary>
    Public Function fnWrap_Decibels(
    ByVal Percentage As Double) As Double
        On Error GoTo PROC_ERR
        '
        fnWrap_Decibels = fnMathPcentToDb(Percentage)
        '
PROC_EXIT:
        Exit Function
PROC_ERR:
        On Error Resume Next
        fnWrap_Decibels = -96.0
        '
        GoTo PROC_EXIT
    End Function
    ''' <summary>
    ''' The reverse conversion through fnMathDbToPcent; a failure returns 0.0.
    ''' </summary>
    Public Function fnWrap_Percent(
    ByVal Decibels As Double) As Double
        On Error GoTo PROC_ERR
        '
        fnWrap_Percent = fnMathDbToPcent(Decibels)
        '
PROC_EXIT:
        Exit Function
PROC_ERR:
        On Error Resume Next
        fnWrap_Percent = 0.0
        '
        GoTo PROC_EXIT
    End Function
    ''' <summary>
    ''' Passes the current RMS percentage to fnSensibleMaxFactor and returns its factor; a failure
    ''' returns 1.0.
    ''' </summary>
    Public Function fnWrap_LoudestFactor(
    ByVal CurrentRmsPercentage As Double) As Double
        On Error GoTo PROC_ERR
        '
        fnWrap_LoudestFactor = fnSensibleMaxFactor(CurrentRmsPercentage)
        '
PROC_EXIT:
        Exit Function
PROC_ERR:
        On Error Resume Next
        fnWrap_LoudestFactor = 1.0
        '
        GoTo PROC_EXIT
    End Function
    ''' <summary>
    ''' Passes the current RMS percentage to fnSensibleMinCeiling; a failure also returns 1.0.
    ''' </summary>
    Public Function fnWrap_LowestCeiling(
    ByVal CurrentRmsPercentage As Double) As Double
        On Error GoTo PROC_ERR
        '
        fnWrap_LowestCeiling = fnSensibleMinCeiling(CurrentRmsPercentage)
        '
PROC_EXIT:
        Exit Function
PROC_ERR:
        On Error Resume Next
        fnWrap_LowestCeiling = 1.0
        '
        GoTo PROC_EXIT
    End Function
    ''' <summary>
    ''' Shows an open dialog through fnGetFilenameOpen. The filter follows the Windows Forms
    ''' FileDialog pattern of a description and a wildcard separated by '|'. Any error yields an
    ''' empty string, so callers should treat "" as no path.
    ''' </summary>
    Public Function fnWrap_GetFilePathOpen(Optional ByVal DefaultTitle As String = "Open your wave file...",
    Optional ByVal DefaultFilter As String = "Wave Types (*.WAV)|*.wav") As String
        On Error GoTo PROC_ERR
        '
        fnWrap_GetFilePathOpen = fnGetFilenameOpen(DefaultTitle, DefaultFilter)
        '
PROC_EXIT:
        Exit Function
PROC_ERR:
        On Error Resume Next
        fnWrap_GetFilePathOpen = ""
        '
        GoTo PROC_EXIT
    End Function
    ''' <summary>
    ''' Same as the open variant but uses fnGetFilenameSave, passing "wav" as a third argument;
    ''' errors yield an empty string.
    ''' </summary>
    Public Function fnWrap_GetFilePathSave(Optional ByVal DefaultTitle As String = "Save your wave file...",
    Optional ByVal DefaultFilter As String = "Wave Types (*.WAV)|*.wav") As String
        On Error GoTo PROC_ERR
        '
        fnWrap_GetFilePathSave = fnGetFilenameSave(DefaultTitle, DefaultFilter, "wav")
        '
PROC_EXIT:
        Exit Function
PROC_ERR:
        On Error Resume Next
        fnWrap_GetFilePathSave = ""
        '
        GoTo PROC_EXIT
    End Function
    ''' <summary>
    ''' Asks fnGetFoldernameOpen for a folder, showing DefaultDescription; errors yield an empty
    ''' string.
    ''' </summary>
    Public Function fnWrap_GetFolderPath(Optional ByVal DefaultDescription As String = "") As String
        On Error GoTo PROC_ERR
        '
        fnWrap_GetFolderPath = fnGetFoldernameOpen(DefaultDescription)
        '
PROC_EXIT:
        Exit Function
PROC_ERR:
        On Error Resume Next
        fnWrap_GetFolderPath = ""
        '
        GoTo PROC_EXIT
    End Function
    '
End Module
