Partial Module modWaveEffects7

#Region "MASTERING - Phase Shifting (for increased depth or space)"

    ' -----------------------------------------------------------------------------------------------
    ' The parameter Strength is from 0 to 1
    ' -----------------------------------------------------------------------------------------------
    Public Function fnPhaseShift(ByRef srcSamples() As Short,
                                          Optional ByVal dblStrength As Double = 0.5R,
                                          Optional ByVal uChannels As udtLxR = udtLxR.b_BothSides) As Short()

        On Error GoTo L1

        Dim intAudioLen As Integer
        Dim intAudio() As Short

        Dim intIndex As Integer

        Dim intScanStart As Integer
        Dim intScanEnd As Integer

        Dim dblCurrStr As Double
        Dim dblDefaultStr As Double
        Dim dblFadeStr As Double

        Dim dblRnd As Double

        ' srcSamples is only read here even though it is passed ByRef. Every early Return hands
        ' back this separate copy.
        ReDim intAudio(UBound(srcSamples))
        Buffer.BlockCopy(srcSamples, 0, intAudio, 0, Buffer.ByteLength(srcSamples))

        dblStrength = Math.Round(dblStrength, 2)

        ' Strength is rounded to two decimals first, so any value that rounds below 0.01 returns
        ' an unchanged copy.
        If dblStrength < 0.01R Then Return intAudio
        If dblStrength > 0.99R Then dblStrength = 1.0R

        ' This is the weight kept for the unshifted source in the final blend.
        dblDefaultStr = 1.0R - dblStrength

        Select Case uChannels
            Case udtLxR.a_LeftOnly

                ' Get the absolute wave length
                intAudioLen = fnWaveLength(srcSamples, udtChannelSelect.a_Only_Channel_Left)

                intScanStart = 0
                intScanEnd = UBound(intAudio) - 1 - intAudioLen
                If intScanEnd < intScanStart Then Return intAudio

                ' -------------------------------------------------------------
                ' Shift the side to the left by wavelength amount of samples
                ' -------------------------------------------------------------
                For intIndex = intScanStart To intScanEnd Step 2
                    ' The offset counts array elements, so reads stay on the left channel only
                    ' while intAudioLen is even. Elements past intScanEnd keep their source
                    ' values.
                    intAudio(intIndex) = srcSamples(intIndex + intAudioLen)
                Next

                ' This fades the last 50 shifted left samples toward the source, so the shifted
                ' part meets the unshifted tail without a jump. The shifted weight falls from 1.00
                ' to 0.51 in steps of 0.01.
                intScanStart = intScanEnd - 100 + 2
                If intScanStart >= 0 Then
                    dblCurrStr = 1.0R
                    For intIndex = intScanStart To intScanEnd Step 2
                        dblFadeStr = 1.0R - dblCurrStr
                        intAudio(intIndex) = intAudio(intIndex) * dblCurrStr + srcSamples(intIndex) * dblFadeStr
                        dblCurrStr = dblCurrStr - 0.01R
                    Next
                End If

            Case udtLxR.b_BothSides
                dblRnd = Rnd(1.0F)
                If dblRnd <= 1.0F Then
                    ' Get the absolute wave length
                    intAudioLen = fnWaveLength(srcSamples, udtChannelSelect.a_Only_Channel_Left)

                    intScanStart = 0
                    intScanEnd = UBound(intAudio) - 1 - intAudioLen
                    If intScanEnd < intScanStart Then Return intAudio

                    ' -------------------------------------------------------------
                    ' Shift the side to the left by wavelength amount of samples
                    ' -------------------------------------------------------------
                    For intIndex = intScanStart To intScanEnd Step 2
                        intAudio(intIndex) = srcSamples(intIndex + intAudioLen)
                    Next

                    intScanStart = intScanEnd - 100 + 2
                    If intScanStart >= 0 Then
                        dblCurrStr = 1.0R
                        For intIndex = intScanStart To intScanEnd Step 2
                            dblFadeStr = 1.0R - dblCurrStr
                            intAudio(intIndex) = intAudio(intIndex) * dblCurrStr + srcSamples(intIndex) * dblFadeStr
                            dblCurrStr = dblCurrStr - 0.01R
                        Next
                    End If

                    ' Get the absolute wave length
                    intAudioLen = fnWaveLength(srcSamples, udtChannelSelect.b_Only_Channel_Right)

                    ' For an even intAudioLen, intAudioLen + 1 is the first right element that has
                    ' a source sample intAudioLen elements earlier. Right elements before it keep
                    ' their source values.
                    intScanStart = intAudioLen + 1
                    intScanEnd = UBound(intAudio)
                    If intScanEnd < intScanStart Then Return intAudio

                    ' -------------------------------------------------------------
                    ' Shift the side to the right by wavelength amount of samples
                    ' -------------------------------------------------------------
                    For intIndex = intScanEnd To intScanStart Step -2
                        ' This delays the right channel by reading from the source intAudioLen
                        ' elements earlier. Because it reads only srcSamples, the backward order
                        ' does not affect the result.
                        intAudio(intIndex) = srcSamples(intIndex - intAudioLen)
                    Next

                    ' This fades the delay in over the first 50 right samples. The source weight
                    ' falls from 1.00 to 0.51 while the delayed weight rises to match.
                    intScanEnd = intScanStart + 100 - 2
                    If intScanEnd <= UBound(intAudio) Then
                        dblCurrStr = 1.0R
                        For intIndex = intScanStart To intScanEnd Step 2
                            dblFadeStr = 1.0R - dblCurrStr
                            intAudio(intIndex) = srcSamples(intIndex) * dblCurrStr + intAudio(intIndex) * dblFadeStr
                            dblCurrStr = dblCurrStr - 0.01R
                        Next
                    End If
                Else
                    ' Get the absolute wave length
                    intAudioLen = fnWaveLength(srcSamples, udtChannelSelect.a_Only_Channel_Left)

                    intScanStart = intAudioLen
                    intScanEnd = UBound(intAudio) - 1
                    If intScanEnd < intScanStart Then Return intAudio

                    ' -------------------------------------------------------------
                    ' Shift the side to the right by wavelength amount of samples
                    ' -------------------------------------------------------------
                    For intIndex = intScanEnd To intScanStart Step -2
                        intAudio(intIndex) = srcSamples(intIndex - intAudioLen)
                    Next

                    intScanEnd = intScanStart + 100 - 2
                    If intScanEnd <= UBound(intAudio) - 1 Then
                        dblCurrStr = 1.0R
                        For intIndex = intScanStart To intScanEnd Step 2
                            dblFadeStr = 1.0R - dblCurrStr
                            intAudio(intIndex) = srcSamples(intIndex) * dblCurrStr + intAudio(intIndex) * dblFadeStr
                            dblCurrStr = dblCurrStr - 0.01R
                        Next
                    End If

                    ' Get the absolute wave length
                    intAudioLen = fnWaveLength(srcSamples, udtChannelSelect.b_Only_Channel_Right)

                    intScanStart = 1
                    intScanEnd = UBound(intAudio) - intAudioLen
                    If intScanEnd < intScanStart Then Return intAudio

                    ' -------------------------------------------------------------
                    ' Shift the side to the left by wavelength amount of samples
                    ' -------------------------------------------------------------
                    For intIndex = intScanStart To intScanEnd Step 2
                        intAudio(intIndex) = srcSamples(intIndex + intAudioLen)
                    Next

                    intScanStart = intScanEnd - 100 + 2
                    If intScanStart >= 0 Then
                        dblCurrStr = 1.0R
                        For intIndex = intScanStart To intScanEnd Step 2
                            dblFadeStr = 1.0R - dblCurrStr
                            intAudio(intIndex) = intAudio(intIndex) * dblCurrStr + srcSamples(intIndex) * dblFadeStr
                            dblCurrStr = dblCurrStr - 0.01R
                        Next
                    End If
                End If

            Case udtLxR.c_RightOnly

                ' Get the absolute wave length
                intAudioLen = fnWaveLength(srcSamples, udtChannelSelect.b_Only_Channel_Right)

                intScanStart = intAudioLen + 1

                intScanEnd = UBound(intAudio)

                If intScanEnd < intScanStart Then Return intAudio

                ' -------------------------------------------------------------
                ' Shift the side to the right by wavelength amount of samples
                ' -------------------------------------------------------------
                For intIndex = intScanEnd To intScanStart Step -2
                    intAudio(intIndex) = srcSamples(intIndex - intAudioLen)
                Next

                intScanEnd = intScanStart + 100 - 2
                If intScanEnd <= UBound(intAudio) Then
                    dblCurrStr = 1.0R
                    For intIndex = intScanStart To intScanEnd Step 2
                        dblFadeStr = 1.0R - dblCurrStr
                        intAudio(intIndex) = srcSamples(intIndex) * dblCurrStr + intAudio(intIndex) * dblFadeStr
                        dblCurrStr = dblCurrStr - 0.01R
                    Next
                End If

            ' An unknown channel selection returns a copy through L1.
            Case Else
                GoTo L1

        End Select

        Select Case uChannels

            Case udtLxR.a_LeftOnly
                ' Starting at 1 will increase the channel frequency separation
                ' Set to "0" to leave frequencies unchanged, which could cause "phasing" noise
                For intIndex = 0 To UBound(intAudio) - 1 Step 2R
                    ' Shifted samples are scaled by 31/32 before blending. The weights 0.96875 × s
                    ' and 1 − s sum to at most 1, so the result cannot leave the Short range.
                    ' Example: strength 0.5, shifted 1000 and source 2000 give 484.375 + 1000,
                    ' stored as 1484.
                    intAudio(intIndex) = (0.96875R * intAudio(intIndex) * dblStrength) + (srcSamples(intIndex) * dblDefaultStr)
                Next

            Case udtLxR.b_BothSides
                ' Starting at 1 will increase the channel frequency separation
                ' Set to "0" to leave frequencies unchanged, which could cause "phasing" noise
                For intIndex = 0 To UBound(intAudio)
                    intAudio(intIndex) = (0.96875R * intAudio(intIndex) * dblStrength) + (srcSamples(intIndex) * dblDefaultStr)
                Next

            Case udtLxR.c_RightOnly
                ' Starting at 1 will increase the channel frequency separation
                ' Set to "0" to leave frequencies unchanged, which could cause "phasing" noise
                For intIndex = 1 To UBound(intAudio) Step 2R
                    intAudio(intIndex) = (0.96875R * intAudio(intIndex) * dblStrength) + (srcSamples(intIndex) * dblDefaultStr)
                Next

            Case Else
                GoTo L1
        End Select

        Return intAudio

' Any runtime error or unknown selection ends here with an unprocessed copy, or {0} for a
' single-element source.
L1:
        On Error Resume Next
        Dim dataNull() As Short = {0}

        If UBound(srcSamples) > 0 Then

            ReDim dataNull(UBound(srcSamples))
            Buffer.BlockCopy(srcSamples, 0, dataNull, 0, Buffer.ByteLength(srcSamples))
        End If

        Return dataNull

    End Function

    ' -----------------------------------------------------------------------------------------------
    Public Function fnSmooth(ByRef srcSamples() As Short,
                             Optional ByVal dblStrength As Double = 0.5R,
                             Optional ByVal uChannels As udtLxR = udtLxR.b_BothSides,
                             Optional ByVal iRateHz As Integer = 44100,
                             Optional ByVal bMatchRms As Boolean = False) As Short()

        On Error GoTo L0

        ' A rate below 1 skips the body and falls through to L0, which returns a copy.
        If iRateHz >= 1 Then

            If dblStrength < 0.0R Then dblStrength = 0.0R
            If dblStrength > 1.0R Then dblStrength = 1.0R

            ' Determine samples pass scan iterations based on the sampling rate
            Dim intPass As Integer = Math.Round((iRateHz ^ 0.25R) / 3.0R)
            ' The pass count is the fourth root of the rate divided by 3, then rounded. 44100 Hz
            ' gives 14.49 / 3 = 4.83, so 5 passes; 8000 Hz gives 3. Very low rates round to 0,
            ' hence the floor of 1.
            If intPass < 1 Then intPass = 1

            ' Create a sample smoothing lookup table
            Dim pSmoothTable(65535) As Short
            Dim intIndex As Integer = 0
            For intIndex = 0 To UBound(pSmoothTable)
                ' Each entry is the sample value divided by 4, truncated toward zero, and is
                ' indexed by sample + 32768. The filter adds prev + 2 × current + next, a 1-2-1
                ' low-pass: prev 100, current 200, next 300 give 25 + 50 + 50 + 75 = 200. Four
                ' quarters sum to between -32768 and 32764, so the result always fits in a Short.
                pSmoothTable(intIndex) = (intIndex - 32768) \ 4
            Next

            Dim pBuffer() As Short = {0}

            Dim dblPrevRmsDb As Double = 0.0R

            Dim dblLeftPCnt As Double = 0.0R
            Dim dblRightPCnt As Double = 0.0R

            Dim dblPrevStr As Double = 1.0R - dblStrength

            Dim intAudioPos As Integer = 0

            Dim intTabPos As Integer = 0

            Dim intPCheck As Integer = 0

            Dim pDest() As Short

            ReDim pDest(UBound(srcSamples))
            Buffer.BlockCopy(srcSamples, 0, pDest, 0, Buffer.ByteLength(srcSamples))

            If intPass > 1 Then

                ' Only later passes need a snapshot. Each of them copies pDest here first, so
                ' every sample's neighbours come from the previous pass and not from samples
                ' already rewritten in this one.
                ReDim pBuffer(UBound(pDest))

            End If

            ' If "strength" if 0, no smoothing will occur
            If dblStrength <= 0.0R Then Return pDest

            ' -------------------------------------------------------------------------------
            ' Verify there is audible LEFT or RIGHT channel activity before processing
            ' -------------------------------------------------------------------------------
            If uChannels = udtLxR.a_LeftOnly Or uChannels = udtLxR.b_BothSides Then

                Dim uDbPcnt As udtDbPercent

                uDbPcnt = fnRmsScan(srcSamples, udtLxR.a_LeftOnly, False, dblPrevRmsDb)

                dblLeftPCnt = uDbPcnt.a_Percent

                ' A channel whose activity percentage is 0 is left as the copy made above.
                If dblLeftPCnt > 0.0R Then

                    For intPCheck = 1 To intPass

                        If intPCheck = 1 Then

                            ' --------------------------------------------------------------------
                            ' Apply low pass filter to smooth out the audio

                            ' Smooth the waveform "i_intPass" times
                            ' --------------------------------------------------------------------

                            ' Write the first channel sample
                            intAudioPos = 0
                            ' Channel endpoints have only one neighbour, so they pass through
                            ' unchanged on every pass. Neighbours at ±2 elements stay on the same
                            ' channel.
                            pDest(intAudioPos) = srcSamples(intAudioPos)

                            ' Smooth remaining samples except last (1) samples to prevent an out of bounds
                            For intAudioPos = 2 To UBound(srcSamples) - 1 - 2 Step 2

                                ' Fetch the current amplitude index
                                intTabPos = srcSamples(intAudioPos) + 32768

                                ' Duplicate the index, including the current, left & right samples,
                                '  and their respective indexes in the lookup table
                                pDest(intAudioPos) = (pSmoothTable(srcSamples(intAudioPos - 2S) + 32768) + pSmoothTable(intTabPos) + pSmoothTable(intTabPos) + pSmoothTable(srcSamples(intAudioPos + 2S) + 32768))

                            Next

                            ' Write the last channel sample
                            intAudioPos = UBound(srcSamples) - 1
                            pDest(intAudioPos) = srcSamples(intAudioPos)

                        Else

                            ' --------------------------------------------------------------------
                            ' Apply low pass filter to smooth out the audio

                            ' Smooth the waveform "i_intPass" times
                            ' --------------------------------------------------------------------

                            Buffer.BlockCopy(pDest, 0, pBuffer, 0, Buffer.ByteLength(pDest))

                            ' Write the first channel sample
                            intAudioPos = 0
                            pDest(intAudioPos) = pBuffer(intAudioPos)

                            ' Smooth remaining samples except last (1) samples to prevent an out of bounds
                            For intAudioPos = 2 To UBound(pBuffer) - 1 - 2 Step 2

                                ' Fetch the current amplitude index
                                intTabPos = pBuffer(intAudioPos) + 32768

                                ' Duplicate the index, including the current, left & right samples,
                                '  and their respective indexes in the lookup table
                                pDest(intAudioPos) = pSmoothTable(pBuffer(intAudioPos - 2S) + 32768) + pSmoothTable(intTabPos) + pSmoothTable(intTabPos) + pSmoothTable(pBuffer(intAudioPos + 2S) + 32768)

                            Next

                            ' Write the last channel sample
                            intAudioPos = UBound(pBuffer) - 1
                            pDest(intAudioPos) = pBuffer(intAudioPos)

                        End If

                    Next

                    If dblStrength < 1.0R Then

                        '  Merge with original samples
                        For intAudioPos = 0 To UBound(srcSamples) - 1 Step 2

                            ' The two weights sum to 1, so the blend stays within the range of its
                            ' inputs. Strength 0.25 with smoothed 400 and source 800 gives 100 +
                            ' 600 = 700.
                            pDest(intAudioPos) = (pDest(intAudioPos) * dblStrength + srcSamples(intAudioPos) * dblPrevStr)

                        Next

                    End If

                    If bMatchRms = True Then

                        ' fnVolumeChange gets the left activity percentage measured on the source,
                        ' and only the left elements of its result are copied back. pBuffer now
                        ' holds that result. When more than one pass runs, the right-channel
                        ' passes copy pDest into it, so it must be at least as long as pDest.
                        pBuffer = fnVolumeChange(pDest, udtLxR.a_LeftOnly, dblLeftPCnt, False, False, True, MaxSensibleRmsDb)

                        For intAudioPos = 0 To UBound(srcSamples) - 1 Step 2

                            pDest(intAudioPos) = pBuffer(intAudioPos)

                        Next

                    End If

                End If

            End If

            If uChannels = udtLxR.c_RightOnly Or uChannels = udtLxR.b_BothSides Then

                Dim uDbPcnt As udtDbPercent

                uDbPcnt = fnRmsScan(srcSamples, udtLxR.c_RightOnly, False, dblPrevRmsDb)

                dblRightPCnt = uDbPcnt.a_Percent

                If dblRightPCnt > 0.0R Then

                    For intPCheck = 1 To intPass

                        If intPCheck = 1 Then

                            ' --------------------------------------------------------------------
                            ' Apply low pass filter to smooth out the audio

                            ' Smooth the waveform "i_intPass" times
                            ' --------------------------------------------------------------------

                            ' Write the first channel sample
                            intAudioPos = 1
                            pDest(intAudioPos) = srcSamples(intAudioPos)

                            ' Smooth remaining samples except last (1) samples to prevent an out of bounds
                            For intAudioPos = 3 To UBound(srcSamples) - 2 Step 2

                                ' Fetch the current amplitude index
                                intTabPos = srcSamples(intAudioPos) + 32768

                                ' Duplicate the index, including the current, left & right samples,
                                '  and their respective indexes in the lookup table
                                pDest(intAudioPos) = pSmoothTable(srcSamples(intAudioPos - 2S) + 32768) + pSmoothTable(intTabPos) + pSmoothTable(intTabPos) + pSmoothTable(srcSamples(intAudioPos + 2S) + 32768)

                            Next

                            ' Write the last channel sample
                            intAudioPos = UBound(srcSamples)
                            pDest(intAudioPos) = srcSamples(intAudioPos)

                        Else

                            ' --------------------------------------------------------------------
                            ' Apply low pass filter to smooth out the audio

                            ' Smooth the waveform "i_intPass" times
                            ' --------------------------------------------------------------------

                            Buffer.BlockCopy(pDest, 0, pBuffer, 0, Buffer.ByteLength(pDest))

                            ' Write the first channel sample
                            intAudioPos = 1
                            pDest(intAudioPos) = pBuffer(intAudioPos)

                            ' Smooth remaining samples except last (1) samples to prevent an out of bounds
                            For intAudioPos = 3 To UBound(pBuffer) - 2 Step 2

                                ' Fetch the current amplitude index
                                intTabPos = pBuffer(intAudioPos) + 32768

                                ' Duplicate the index, including the current, left & right samples,
                                '  and their respective indexes in the lookup table
                                pDest(intAudioPos) = pSmoothTable(pBuffer(intAudioPos - 2S) + 32768) + pSmoothTable(intTabPos) + pSmoothTable(intTabPos) + pSmoothTable(pBuffer(intAudioPos + 2S) + 32768)

                            Next

                            ' Write the last channel sample
                            intAudioPos = UBound(pBuffer)
                            pDest(intAudioPos) = pBuffer(intAudioPos)

                        End If

                    Next

                    If dblStrength < 1.0R Then

                        ' Merge with original samples
                        For intAudioPos = 1 To UBound(srcSamples) Step 2

                            pDest(intAudioPos) = (pDest(intAudioPos) * dblStrength + srcSamples(intAudioPos) * dblPrevStr)

                        Next

                    End If

                    If bMatchRms = True Then

                        pBuffer = fnVolumeChange(pDest, udtLxR.c_RightOnly, dblRightPCnt, False, False, True, MaxSensibleRmsDb)

                        For intAudioPos = 1 To UBound(srcSamples) Step 2

                            pDest(intAudioPos) = pBuffer(intAudioPos)

                        Next

                    End If

                End If

            End If

            Return pDest

        End If

' Every runtime error in the body lands here, so the caller gets an unprocessed copy instead of an
' exception. A source with a single element yields {0}.
L0:
        On Error Resume Next
        Dim dataNull() As Short = {0}

        If UBound(srcSamples) > 0 Then

            ReDim dataNull(UBound(srcSamples))
            Buffer.BlockCopy(srcSamples, 0, dataNull, 0, Buffer.ByteLength(srcSamples))
        End If

        Return dataNull

    End Function

    ' -----------------------------------------------------------------------------------------------
    Public Function fnSmoothLegacy(ByRef srcSamples() As Short,
                             Optional ByVal dblStrength As Double = 0.5R,
                             Optional ByVal uChannels As udtLxR = udtLxR.b_BothSides,
                             Optional ByVal iRateHz As Integer = 44100) As Short()

        On Error GoTo L1

        ' The peak scan needs at least six elements (three stereo frames). Shorter input returns a
        ' copy, or {0} when it holds a single element.
        If UBound(srcSamples) >= 5 Then

            If dblStrength < 0.0R Then dblStrength = 0.0R
            If dblStrength > 1.0R Then dblStrength = 1.0R

            Dim pBuffer() As Short = {0}

            Dim dblPrevRmsDb As Double = 0.0R

            Dim dblLeftPCntSet As Double = 0.0R
            Dim dblRightPCntSet As Double = 0.0R

            Dim dblLeftTotal As Double = 0.0R
            Dim dblRightTotal As Double = 0.0R

            Dim dblLeftAverage As Double = 0.0R
            Dim dblRightAverage As Double = 0.0R

            Dim dblLeftTotalCnt As Double = 0.0R
            Dim dblRightTotalCnt As Double = 0.0R

            Dim dblPrevStr As Double = 1.0R - dblStrength

            Dim intLeftPeakCnt As Integer = 0
            Dim intRightPeakCnt As Integer = 0

            Dim intLeftRangeEnd As Integer = 0
            Dim intLeftPeakRange As Integer = 0
            Dim intLeftPeakRangeDouble As Integer = 0

            Dim intRightRangeEnd As Integer = 0
            Dim intRightPeakRange As Integer = 0
            Dim intRightPeakRangeDouble As Integer = 0

            Dim intAudioPos As Integer = 0

            For intAudioPos = 2 To UBound(srcSamples) - 3 Step 2

                ' A peak is a sample strictly greater than both its previous and next sample in
                ' the same channel, so flat tops and silence are not counted. The right-channel
                ' test reads pos + 3, which is why the loop stops at UBound - 3.
                If srcSamples(intAudioPos - 2S) < srcSamples(intAudioPos) And srcSamples(intAudioPos) > srcSamples(intAudioPos + 2S) Then intLeftPeakCnt += 1
                If srcSamples(intAudioPos - 1S) < srcSamples(intAudioPos + 1S) And srcSamples(intAudioPos + 1S) > srcSamples(intAudioPos + 3S) Then intRightPeakCnt += 1

            Next

            ' With fewer than two peaks, a single-channel request returns an unprocessed copy
            ' through L1. For both sides, each channel is skipped instead by its own check further
            ' down.
            If intLeftPeakCnt < 2 And uChannels = udtLxR.a_LeftOnly Then GoTo L1
            If intRightPeakCnt < 2 And uChannels = udtLxR.c_RightOnly Then GoTo L1

            Dim pDest() As Short

            ReDim pDest(UBound(srcSamples))
            Buffer.BlockCopy(srcSamples, 0, pDest, 0, Buffer.ByteLength(srcSamples))

            ' If "strength" if 0, no smoothing will occur
            ' -------------------------------------------------
            If dblStrength <= 0.0R Then Return pDest

            ' -------------------------------------------------------------------------------
            ' Verify there is audible LEFT or RIGHT channel activity before processing
            ' -------------------------------------------------------------------------------
            If uChannels = udtLxR.a_LeftOnly Or uChannels = udtLxR.b_BothSides Then

                Dim uDbPcnt As udtDbPercent
                uDbPcnt = fnRmsScan(srcSamples, udtLxR.a_LeftOnly, False, dblPrevRmsDb)

                dblLeftPCntSet = uDbPcnt.a_Percent

                If dblLeftPCntSet > 0.0R And intLeftPeakCnt > 1 Then

                    ' Determine samples pass scan iterations based on the length of the audio file
                    '------------------------------------------------------------------------------
                    intLeftPeakCnt = intLeftPeakCnt \ 2S
                    ' Together with the halving above, the peak count is divided by up to 8, each
                    ' further halving only while it is above 1. It enters above 1, so it never
                    ' reaches 0 and the division below cannot be by zero. More peaks give a
                    ' shorter window.
                    If intLeftPeakCnt > 1 Then intLeftPeakCnt = intLeftPeakCnt \ 2S
                    If intLeftPeakCnt > 1 Then intLeftPeakCnt = intLeftPeakCnt \ 2S

                    ' The window length comes from the average spacing between peaks. Example:
                    ' 88200 elements (UBound 88199) with 800 left peaks, halved to 100, give
                    ' CInt(44099 / 100) = 441, then \ 2 = 220. PeakRangeDouble is then 441 samples
                    ' and RangeEnd is 882 elements.
                    intLeftPeakRange = CInt((UBound(srcSamples) \ 2) / intLeftPeakCnt) \ 2
                    intLeftPeakRangeDouble = (intLeftPeakRange * 2) + 1
                    intLeftRangeEnd = intLeftPeakRangeDouble * 2


                    ' ===================================================================================================================
                    ' If the maximum & minimum peaks are greater than the length of the audio, the following code will be skipped,
                    '  leaving the audio in its original state.
                    ' ===================================================================================================================
                    If intLeftRangeEnd <= UBound(srcSamples) Then

                        ' Get the first moving average value to initialize the smoothing calculations
                        dblLeftTotal = 0.0R
                        dblLeftTotalCnt = 0.0R

                        ' Start with the first audio sample to the end of the first range
                        For intAudioPos = 0 To intLeftRangeEnd - 2 Step 2

                            ' Samples in the first window get an expanding average, so the opening
                            ' samples are averaged over fewer values than the rest.
                            dblLeftTotal += srcSamples(intAudioPos)
                            dblLeftTotalCnt += 1.0R
                            dblLeftAverage = dblLeftTotal / dblLeftTotalCnt

                            pDest(intAudioPos) = dblLeftAverage

                        Next

                        ' Scan each sample, and replace it with the current rolling average of that sample
                        For intAudioPos = intLeftRangeEnd To UBound(srcSamples) - 1 Step 2

                            ' From here dblLeftTotalCnt stays at RangeEnd / 2, the number of left
                            ' samples in the window. Stepping back RangeEnd elements drops the
                            ' oldest left sample of the window.
                            dblLeftTotal = dblLeftTotal - srcSamples(intAudioPos - intLeftRangeEnd) + srcSamples(intAudioPos)
                            dblLeftAverage = dblLeftTotal / dblLeftTotalCnt
                            pDest(intAudioPos) = dblLeftAverage

                        Next

                        ' Get the last moving average value to initialize the smoothing calculations
                        dblLeftTotal = 0.0R
                        dblLeftTotalCnt = 0.0R

                        ' Start with the end of the audio to the beginning of the last range
                        For intAudioPos = UBound(srcSamples) - 1 To UBound(srcSamples) - 1 - intLeftRangeEnd + 2 Step -2

                            dblLeftTotal += srcSamples(intAudioPos)
                            dblLeftTotalCnt += 1.0R
                            dblLeftAverage = dblLeftTotal / dblLeftTotalCnt

                            ' The forward pass leaves a trailing average in pDest and this
                            ' backward pass builds a leading one. Each is halved before adding, so
                            ' the sum always fits in a Short and the smoothing is centred on the
                            ' sample.
                            pDest(intAudioPos) = (pDest(intAudioPos) \ 2S) + (CShort(dblLeftAverage) \ 2S)

                        Next

                        ' Scan each sample, and replace it with the current rolling average of that sample
                        For intAudioPos = UBound(srcSamples) - 1 - intLeftRangeEnd To 0 Step -2

                            dblLeftTotal = dblLeftTotal - srcSamples(intAudioPos + intLeftRangeEnd) + srcSamples(intAudioPos)
                            dblLeftAverage = dblLeftTotal / dblLeftTotalCnt

                            pDest(intAudioPos) = (pDest(intAudioPos) \ 2S) + (CShort(dblLeftAverage) \ 2S)

                        Next

                    End If

                    ' This also runs when the window did not fit. In that case it blends the copy
                    ' with itself and the samples stay as they were.
                    If dblStrength < 1.0R Then

                        ' Merge with original samples
                        For intAudioPos = 0 To UBound(srcSamples) - 1 Step 2

                            pDest(intAudioPos) = (pDest(intAudioPos) * dblStrength + srcSamples(intAudioPos) * dblPrevStr)

                        Next

                    End If

                    ' Match the RMS value of the sample scanned/smoothed
                    pBuffer = fnVolumeChange(pDest, udtLxR.a_LeftOnly, dblLeftPCntSet, False, False, True, MaxSensibleRmsDb)

                    ' Unlike fnSmooth, this function always matches RMS. Only the left elements of
                    ' the returned buffer are taken.
                    For intAudioPos = 0 To UBound(srcSamples) - 1 Step 2

                        pDest(intAudioPos) = pBuffer(intAudioPos)

                    Next

                End If

            End If

            If uChannels = udtLxR.c_RightOnly Or uChannels = udtLxR.b_BothSides Then

                Dim uDbPcnt As udtDbPercent

                uDbPcnt = fnRmsScan(srcSamples, udtLxR.c_RightOnly, False, dblPrevRmsDb)

                dblRightPCntSet = uDbPcnt.a_Percent

                If dblRightPCntSet > 0.0R And intRightPeakCnt > 1 Then

                    intRightPeakCnt = intRightPeakCnt \ 2S
                    If intRightPeakCnt > 1 Then intRightPeakCnt = intRightPeakCnt \ 2S
                    If intRightPeakCnt > 1 Then intRightPeakCnt = intRightPeakCnt \ 2S

                    intRightPeakRange = (CInt((UBound(srcSamples) \ 2) / intRightPeakCnt)) \ 2
                    intRightPeakRangeDouble = (intRightPeakRange * 2) + 1
                    intRightRangeEnd = intRightPeakRangeDouble * 2

                    ' ===================================================================================================================
                    ' If the maximum & minimum peaks are greater than the length of the audio, the following code will be skipped,
                    '  leaving the audio in its original state.
                    ' ===================================================================================================================
                    If intRightRangeEnd <= UBound(srcSamples) Then

                        ' Get the first moving average value to initialize the smoothing calculations
                        dblRightTotal = 0.0R
                        dblRightTotalCnt = 0.0R

                        ' Start with the first audio sample to the end of the first range
                        For intAudioPos = 1 To intRightRangeEnd - 1 Step 2

                            dblRightTotal += srcSamples(intAudioPos)
                            dblRightTotalCnt += 1.0R
                            dblRightAverage = dblRightTotal / dblRightTotalCnt

                            pDest(intAudioPos) = dblRightAverage

                        Next

                        ' Scan each sample, and replace it with the current rolling average of that sample
                        For intAudioPos = intRightRangeEnd + 1 To UBound(srcSamples) Step 2

                            dblRightTotal = dblRightTotal - srcSamples(intAudioPos - intRightRangeEnd) + srcSamples(intAudioPos)
                            dblRightAverage = dblRightTotal / dblRightTotalCnt

                            pDest(intAudioPos) = dblRightAverage


                        Next

                        ' Get the last moving average value to initialize the smoothing calculations
                        dblRightTotal = 0.0R
                        dblRightTotalCnt = 0.0R

                        ' Start with the end of the audio to the beginning of the last range
                        For intAudioPos = UBound(srcSamples) To UBound(srcSamples) - intRightRangeEnd + 2 Step -2

                            dblRightTotal += srcSamples(intAudioPos)
                            dblRightTotalCnt += 1.0R
                            dblRightAverage = dblRightTotal / dblRightTotalCnt

                            pDest(intAudioPos) = (pDest(intAudioPos) \ 2S) + (CShort(dblRightAverage) \ 2S)

                        Next

                        ' Scan each sample, and replace it with the current rolling average of that sample
                        For intAudioPos = UBound(srcSamples) - intRightRangeEnd To 1 Step -2

                            dblRightTotal = dblRightTotal - srcSamples(intAudioPos + intRightRangeEnd) + srcSamples(intAudioPos)
                            dblRightAverage = dblRightTotal / dblRightTotalCnt

                            pDest(intAudioPos) = (pDest(intAudioPos) \ 2S) + (CShort(dblRightAverage) \ 2S)

                        Next

                    End If

                    If dblStrength < 1.0R Then

                        ' Merge with original samples
                        For intAudioPos = 1 To UBound(srcSamples) Step 2

                            pDest(intAudioPos) = (pDest(intAudioPos) * dblStrength + srcSamples(intAudioPos) * dblPrevStr)

                        Next

                    End If

                    ' Match the RMS value of the sample scanned/smoothed
                    pBuffer = fnVolumeChange(pDest, udtLxR.c_RightOnly, dblRightPCntSet, False, False, True, MaxSensibleRmsDb)

                    For intAudioPos = 1 To UBound(srcSamples) Step 2

                        pDest(intAudioPos) = pBuffer(intAudioPos)

                    Next

                End If

            End If

            Return pDest

        End If

' Short input, too few peaks for a single channel, and runtime errors all end here with an
' unprocessed copy.
L1:
        On Error Resume Next
        Dim dataNull() As Short = {0}

        If UBound(srcSamples) > 0 Then

            ReDim dataNull(UBound(srcSamples))
            Buffer.BlockCopy(srcSamples, 0, dataNull, 0, Buffer.ByteLength(srcSamples))
        End If

        Return dataNull

    End Function

#End Region

End Module
