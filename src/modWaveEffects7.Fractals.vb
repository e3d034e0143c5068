' Splits one channel of interleaved 16-bit samples into udtPeak items, one per same-sign run, and
' records for each its bounds, its extreme sample, a value looked up from TableFloat and a root of
' summed TableSquare values. A second pass narrows items that hold runs of zero samples and
' recomputes their figures without the zeros. fnPeakRmsAverage must fill g_yRmsAverage before
' fnFractals runs, because fnFractals calls fnFractalIndexes again and again to keep local maxima
' of that field, level after level. It then marks the items of the last level and adjusts the pip
' count toward about four per minute. Each routine catches errors with On Error and returns a
' fallback result instead of raising. fnWaveLength separately estimates an average cycle length
' from negative-to-positive crossings.
Partial Module modWaveEffects7

    ''' <summary>
    ''' Lookup over the full Short range, read at sample + 32768, so -32768 maps to 0 and 32767 to
    ''' 65535; fnPeakScanLegacy reads it only after fnIsReadyTableFloat returns True.
    ''' </summary>
    Private TableFloat() As Double

    ''' <summary>
    ''' Left samples sit at even positions and right samples at odd ones. Returns the items with
    ''' fractal and pip flags set by fnFractals. On fewer than 3 positions, a rate below 1, a table
    ''' that is not ready or any runtime error, it returns instead a single item covering the whole
    ''' channel.
    ''' </summary>
    Public Function fnPeakScanLegacy(ByRef srcSamples() As Short, iRateHz As Integer, Optional uChannelToScan As udtChannelSelect = udtChannelSelect.a_Only_Channel_Left) As udtPeak()

        ' Any runtime error, including an index past the capacity reserved below, jumps to the
        ' one-item fallback at the end.
        On Error GoTo PROC_SCANCORRUPTEDFILE

        Const ucThresholdFraction As Double = 0.05   '0.14<<small for tracks with a low energy width like soft plucked guitar
        Dim iAdj As Integer, iPeakItemsCount As Integer, iCycleIndex As Integer
        Dim blnCheck As Boolean, blnTroughLocation As Boolean, udtWork(1) As udtPeak, uResult() As udtPeak
        Dim uRaw(), uCycle() As udtPeak
        Dim i As Integer, K As Integer, iPeakItemsLast As Integer, iSamplesCount, iSamplesFrame As Integer
        Dim iCycleWidthMinSamples As Integer
        Dim iCycleIndexes() As Integer
        Dim iSample1 As Short, iSample2 As Short, iSample3 As Short
        Dim dNonzeroCount As Double, dSpanSamples As Double
        Dim iHighestValue As Short, iLowestValue As Short, iCycleFrom As Integer, iCycleTo As Integer
        Dim iThresholdAbsAmplitude As Short
        Dim blnRippled As Boolean
        Dim iCycleMed As Integer

        If UBound(srcSamples) + 1 >= 3 AndAlso iRateHz >= 1 Then

            ' A third of the array length sets the capacity for peak items; for example 30000
            ' positions reserve items 0 to 10000, and storing beyond that raises an error that
            ' lands in the fallback.
            iSamplesCount = (UBound(srcSamples) + 1) \ 3 '^ equivalent to reduce one third the chunk size for speed
            If iSamplesCount >= 1 Then

                ReDim udtWork(iSamplesCount)
                iPeakItemsCount = 0
                ' The trough list gets a third of that capacity again, for example 10001 items
                ' give indices 0 to 3334.
                iCycleWidthMinSamples = (UBound(udtWork) + 1) \ 3 '^ cycle minimum width
                If iCycleWidthMinSamples >= 1 Then

                    ReDim iCycleIndexes(iCycleWidthMinSamples)
                    iCycleIndex = -1

                    ' Both lookup tables must be ready before any sample is read, otherwise the
                    ' fallback item is returned.
                    If Not fnIsReadyTableFloat() Then GoTo PROC_SCANCORRUPTEDFILE
                    If Not fnIsReadyTableSquare() Then GoTo PROC_SCANCORRUPTEDFILE

                    '^ handle whether to skip or take every second value. A monophony file has no distinction at all
                    iAdj = 0
                    ' The right channel starts at position 1, so every index used below keeps odd
                    ' parity.
                    If (uChannelToScan = udtChannelSelect.b_Only_Channel_Right) Then iAdj = 1

                    '========================================================================================
                    '^ Fetch possible peaks
                    iPeakItemsCount = 0
                    ' Item 0 starts at the channel's first sample; its b_xTo keeps its default
                    ' until the first update step sets it.
                    With udtWork(iPeakItemsCount)
                        .a_xFrom = 0 + iAdj
                        .c_xMaxMin = .a_xFrom
                        .d_yAbsMax = 0
                        .f_yRms = 0
                        .h_isFractal = False
                        .k_isPip = False
                        .l_volFactorMax = 1 '^ FYI upped for differential
                    End With
                    ' Starting at -1 and 0 means that in a positive run any sample of 0 or more
                    ' can become the extreme, and in a negative run any sample below 0.
                    iHighestValue = -1
                    iLowestValue = 0
                    blnCheck = False

                    ' The channel's last position, on which the loop ends, also for an odd number
                    ' of positions.
                    iSamplesFrame = UBound(srcSamples) - ((UBound(srcSamples) + iAdj) Mod 2)
                    ' For example, with UBound 9 the left channel ends at 8 and the right at 9,
                    ' and with UBound 8 the right ends at 7. The loop starts two positions in
                    ' because each step compares with the sample two positions back.
                    For K = 2 + iAdj To iSamplesFrame Step 2 '^ only against adjacent channel
                        iSample1 = srcSamples(K - 2)
                        iSample2 = srcSamples(K)
                        blnCheck = False
                        ' A zero sample is recorded as a trough boundary when it ends a run of
                        ' zeros (previous zero, next non-zero) or begins one (previous non-zero,
                        ' next zero). The stored value is the current item index, so one item can
                        ' be stored twice when a run starts and ends inside it.
                        If iSample2 = 0 Then '^ decide where to schedule a trough
                            If iSample1 = 0 Then
                                '^ this can be schedeled only once (a single is best/take first/last/mid whatever)
                                If K + 2 <= UBound(srcSamples) Then
                                    iSample3 = srcSamples(K + 2)
                                    If iSample3 <> 0 Then blnCheck = True
                                End If
                            Else
                                If K + 2 <= UBound(srcSamples) Then
                                    iSample3 = srcSamples(K + 2)
                                    If iSample3 = 0 Then blnCheck = True
                                End If
                            End If
                            If blnCheck Then
                                iCycleIndex += 1
                                iCycleIndexes(iCycleIndex) = iPeakItemsCount
                            End If
                        End If
                        ' Zero counts with the positives here, so 3, 0, -2 splits only between 0
                        ' and -2. The last channel position also takes this branch, which closes
                        ' the current item.
                        If (iSample1 < 0 And iSample2 > -1) Or (iSample1 > -1 And iSample2 < 0) Or K = iSamplesFrame Then
                            With udtWork(iPeakItemsCount)
                                If .c_xMaxMin >= 0 + iAdj Then
                                    '^ Complete validated peaks with max min index and value
                                    dSpanSamples = ((.b_xTo - .a_xFrom + 2) / 2)
                                    If (dSpanSamples > 0) Then .f_yRms = Math.Sqrt(.f_yRms / dSpanSamples) Else .f_yRms = 0
                                    .d_yAbsMax = TableFloat(srcSamples(.c_xMaxMin) + 32768)
                                End If
                                ' On the last position no new item is opened, so the item count is
                                ' the number of sign flips plus one.
                                If K < iSamplesFrame Then '^ schedule a new peak
                                    iPeakItemsCount += 1 '^ initialize a peak
                                    With udtWork(iPeakItemsCount)
                                        .a_xFrom = K
                                        .d_yAbsMax = 0
                                        .c_xMaxMin = .a_xFrom
                                        .f_yRms = 0
                                        .h_isFractal = False
                                        .k_isPip = False
                                        .l_volFactorMax = 1 '^ FYI upped for differential
                                    End With
                                    iHighestValue = -1
                                    iLowestValue = 0
                                End If
                            End With
                        Else
                            '^ Update and check incoming peak
                            With udtWork(iPeakItemsCount)

                                ' b_xTo trails K by one step because the sample added is the
                                ' previous one at K-2, which keeps the span above equal to the
                                ' number of values summed.
                                .b_xTo = K - 2
                                .f_yRms += TableSquare(iSample1 + 32768)
                                ' Within a run of one sign only one of these two tests can fire,
                                ' so c_xMaxMin ends at the largest positive or most negative
                                ' sample; ties keep the earlier position because the tests are
                                ' strict.
                                If iSample1 > iHighestValue Then iHighestValue = iSample1 : .c_xMaxMin = .b_xTo ' update index of max/min
                                If iSample1 < iLowestValue Then iLowestValue = iSample1 : .c_xMaxMin = .b_xTo

                                If K = iSamplesFrame Then
                                    '^ update last item
                                    If Math.Sign(iSample1) = Math.Sign(iSample2) Then
                                        .b_xTo = K
                                        .f_yRms += TableSquare(iSample2 + 32768)
                                        If iSample2 > iHighestValue Then iHighestValue = iSample2 : .c_xMaxMin = .b_xTo
                                        If iSample2 < iLowestValue Then iLowestValue = iSample2 : .c_xMaxMin = .b_xTo
                                    End If
                                    If .c_xMaxMin >= 0 Then
                                        '^ Complete validated peaks with max min index and value
                                        dSpanSamples = ((.b_xTo - .a_xFrom + 2) / 2)
                                        If dSpanSamples > 0 Then
                                            .f_yRms = Math.Sqrt(.f_yRms / dSpanSamples)
                                        Else
                                            .f_yRms = 0 '^ means wav is corrupted (beyond header limits?). Will be better be filtered later on
                                        End If
                                        .d_yAbsMax = TableFloat(srcSamples(.c_xMaxMin) + 32768)
                                    End If
                                End If

                            End With
                        End If

                    Next

                    If iPeakItemsCount < 0 Then GoTo PROC_SCANCORRUPTEDFILE '^ nothing to do, skip to a fake item

                    ' Trims the array to the items actually filled, so UBound is the last item
                    ' index.
                    ReDim Preserve udtWork(iPeakItemsCount)

                    If iCycleIndex >= 0 Then

                        ReDim Preserve iCycleIndexes(iCycleIndex)

                        iCycleFrom = 0
                        iCycleTo = 0
                        blnRippled = False
                        iCycleMed = 0

                        For iCycleIndex = 0 To UBound(iCycleIndexes)

                            ' Each stored item is searched between its second and next-to-last
                            ' channel samples, so the comparisons at K-2 and K+2 stay inside the
                            ' item.
                            iCycleFrom = udtWork(iCycleIndexes(iCycleIndex)).a_xFrom + 2 '^ skip trough
                            iCycleTo = udtWork(iCycleIndexes(iCycleIndex)).b_xTo - 2 '^ skip trough
                            If iCycleFrom <= iCycleTo Then

                                blnRippled = False
                                For K = iCycleFrom To iCycleTo Step 2 '^ only against adjacent channel
                                    iSample1 = srcSamples(K - 2)
                                    iSample2 = srcSamples(K)
                                    iSample3 = srcSamples(K + 2)
                                    ' Only the first zero-run boundary found changes the item. For
                                    ' example, zeros at 10 and 12 followed by 5 at 14 move a_xFrom
                                    ' to 14; a non-zero sample followed by two zeros moves b_xTo
                                    ' to that non-zero sample.
                                    If iSample1 = 0 And iSample2 = 0 And iSample3 <> 0 Then '^ new start at half of ripple
                                        udtWork(iCycleIndexes(iCycleIndex)).a_xFrom = K + 2
                                        blnRippled = True
                                        Exit For
                                    ElseIf iSample1 <> 0 And iSample2 = 0 And iSample3 = 0 Then '^ new end at half of ripple
                                        udtWork(iCycleIndexes(iCycleIndex)).b_xTo = K - 2
                                        blnRippled = True
                                        Exit For
                                    End If
                                Next

                                ' Only items whose bounds moved are recomputed; the others keep
                                ' their first-pass values.
                                If blnRippled Then

                                    '^ to reset the new cycle width
                                    iCycleFrom = udtWork(iCycleIndexes(iCycleIndex)).a_xFrom
                                    iCycleTo = udtWork(iCycleIndexes(iCycleIndex)).b_xTo

                                    '^ reset some values (exept some from setup) but do not schedule a peak
                                    With udtWork(iCycleIndexes(iCycleIndex))
                                        .c_xMaxMin = .a_xFrom
                                        .d_yAbsMax = 0
                                        .f_yRms = 0
                                        .h_isFractal = False
                                        .k_isPip = False
                                        .l_volFactorMax = 1 '^ FYI upped for differential
                                        dNonzeroCount = 0
                                        iHighestValue = -1
                                        iLowestValue = 0
                                        For K = iCycleFrom To iCycleTo Step 2 '^ only against adjacent channel
                                            iSample1 = srcSamples(K)
                                            ' Zeros never become the extreme here, unlike the
                                            ' first pass, where the starting value of -1 lets a
                                            ' zero sample be chosen.
                                            If iSample1 = 0 Then Continue For
                                            If iSample1 > iHighestValue Then '^ update volatile peak point
                                                iHighestValue = iSample1 : .c_xMaxMin = K
                                            ElseIf iSample1 < iLowestValue Then
                                                iLowestValue = iSample1 : .c_xMaxMin = K
                                            End If
                                            .f_yRms += TableSquare(iSample1 + 32768)
                                            dNonzeroCount = dNonzeroCount + 1
                                        Next
                                        ' Unlike the first pass, zero samples are left out of the
                                        ' count.
                                        If dNonzeroCount > 0 Then
                                            .f_yRms = Math.Sqrt(.f_yRms / dNonzeroCount)
                                            .d_yAbsMax = TableFloat(srcSamples(.c_xMaxMin) + 32768)
                                            If .f_yRms > 0 Then iCycleMed += 1
                                        End If
                                    End With

                                End If

                            End If
                        Next

                    End If

                    ' fnFractals compares the g_yRmsAverage that fnPeakRmsAverage fills. The scan
                    ' always passes 2 channels.
                    fnPeakRmsAverage(udtWork)
                    fnFractals(udtWork, iRateHz, 2)

                    fnPeakScanLegacy = udtWork
                    Exit Function
                End If

            End If
        End If

' Also reached by falling through when a precondition above fails; Resume Next lets the single
' item be built even when srcSamples is very short.
PROC_SCANCORRUPTEDFILE:
        On Error Resume Next

        ReDim uResult(0)

        With uResult(0)

            .a_xFrom = 0
            .b_xTo = 0
            .c_xMaxMin = 0
            .d_yAbsMax = 0
            .f_yRms = 0
            .h_isFractal = False
            .k_isPip = False
            .l_volFactorMax = 1 '^ FYI upped for differential

            ' For example, 10 positions (UBound 9) give left 0 to 8 and right 1 to 9.
            .b_xTo = UBound(srcSamples) - 1
            If uChannelToScan = udtChannelSelect.b_Only_Channel_Right Then .a_xFrom = 1 : .b_xTo = UBound(srcSamples)

        End With

        fnPeakScanLegacy = uResult

    End Function

    ''' <summary>
    ''' Sets i_fractalLevel, h_isFractal and k_isPip on the items through repeated local-maximum
    ''' selection on g_yRmsAverage, then adjusts the pip count. It needs at least 4 items and a rate
    ''' and channel count of 1 or more. Otherwise, or on an error, only the middle item is marked,
    ''' at level 1.
    ''' </summary>
    Private Sub fnFractals(ByRef uPeakItems() As udtPeak, ByRef iRateHz As Integer, ByRef iChannels As Integer)

        On Error GoTo PROC_ERR

        '^ an initial parsing has peaks only on channel left if good for mono/stereo tracks
        '^ works better if uPeakItems is filtered before calibrate with about 60%max distance
        '^ first / second half round boundary (iRow))

        Dim i As Integer, iVectors As Integer, iPeaksFrom As Integer, iPeaksTo As Integer
        Dim dNow As Double, dThen As Double, dAfter As Double, dTempoCandidate As Double
        Dim iMsSteps As Integer, iSamplesSteps As Integer, iFractalLevel As Short
        Dim K As Integer, iPeakItemsCount As Integer, iPeaksCount As Integer, blnCount As Boolean
        Dim iKeeps As Integer
        Dim iIndexesLast() As Integer, iIndexes() As Integer
        Dim dWidth As Double, dDuration As Double, dRateMsNormalized As Double, dMultiplier As Double
        Dim dBestFactor As Double, dBestDistance As Double, dFactorNew As Double
        Dim dDistance As Double

        If UBound(uPeakItems) >= 3 Then
            If iRateHz >= 1 Then
                If iChannels >= 1 Then

                    blnCount = False
                    iPeakItemsCount = 0
                    iPeaksCount = UBound(uPeakItems)
                    ReDim iIndexesLast(iPeaksCount)
                    ' Item 0 is reset here, and its style decides whether only a_CyclePosNeg items
                    ' from 1 onward take part or all items do.
                    uPeakItems(0).h_isFractal = False
                    uPeakItems(0).i_fractalLevel = 0
                    uPeakItems(0).k_isPip = False
                    If uPeakItems(0).e_yStyle = udtBumpStyle.a_CyclePosNeg Then

                        ' The collected list starts empty; if no item matches, the middle-item
                        ' fallback is used.
                        iPeaksCount = -1

                        For iPeakItemsCount = 1 To UBound(uPeakItems)
                            uPeakItems(iPeakItemsCount).h_isFractal = False
                            uPeakItems(iPeakItemsCount).i_fractalLevel = 0
                            uPeakItems(iPeakItemsCount).k_isPip = False
                            If uPeakItems(iPeakItemsCount).e_yStyle = udtBumpStyle.a_CyclePosNeg Then
                                iPeaksCount += 1
                                iIndexesLast(iPeaksCount) = iPeakItemsCount
                            End If
                        Next
                        If iPeaksCount >= 0 Then
                            ReDim Preserve iIndexesLast(iPeaksCount)
                        Else
                            GoTo PROC_ERR
                        End If

                    Else

                        For iPeakItemsCount = 1 To UBound(uPeakItems)
                            uPeakItems(iPeakItemsCount).h_isFractal = False
                            uPeakItems(iPeakItemsCount).i_fractalLevel = 0
                            uPeakItems(iPeakItemsCount).k_isPip = False
                            ' Entry 0 of iIndexesLast keeps its default 0, so in this branch the
                            ' list runs from item 0 to UBound.
                            iIndexesLast(iPeakItemsCount) = iPeakItemsCount
                        Next

                    End If

                    dWidth = 0
                    ' iVectors and iPeaksFrom point one third and two thirds into the items. Three
                    ' times the distance between their extreme positions approximates the whole
                    ' length in positions.
                    iVectors = UBound(uPeakItems) \ 3 ' index relative to half width
                    If iVectors < 0 Then iVectors = 0
                    iPeaksFrom = 2 * iVectors
                    If iPeaksFrom > UBound(uPeakItems) Then iPeaksFrom = UBound(uPeakItems)

                    ' With at least four items, iVectors is at least 1 and iPeaksFrom is twice it,
                    ' so this test passes whenever it is reached.
                    If iPeaksFrom <> iVectors Then

                        ' The result is in minutes: at 44100 Hz and 2 channels, a distance of
                        ' 1,764,000 positions gives 3*1764000/(60*44100*2) = 1, so iMsSteps
                        ' becomes 27.
                        dDuration = (3 * (uPeakItems(iPeaksFrom).c_xMaxMin - uPeakItems(iVectors).c_xMaxMin)) / (60 * iRateHz * iChannels)
                        ' iMsSteps caps how many entries a level may hold before the search stops;
                        ' assigning the Double to an Integer rounds it.
                        iMsSteps = 27 * dDuration '^   0.6 seconds 360BPM
                        iSamplesSteps = 540 * dDuration '^ 12.0 seconds   5.0BPM
                        iKeeps = 0
                        dNow = 0
                        dThen = 0
                        dAfter = 0
                        dDistance = 0
                        iPeakItemsCount = 0
                        iPeaksTo = 0
                        iFractalLevel = 0

                        Do
                            ' Each round keeps the local maxima of the previous round's list, so
                            ' the lists shrink level by level; a first entry of -1 means none were
                            ' found and ends the search.
                            iIndexes = fnFractalIndexes(uPeakItems, iIndexesLast)
                            If iIndexes(0) < 0 Then Exit Do

                            ' Each round overwrites the level of every index it keeps, so items
                            ' that survive more rounds end with a higher i_fractalLevel.
                            iFractalLevel += 1
                            For iPeaksCount = 0 To UBound(iIndexes)
                                uPeakItems(iIndexes(iPeaksCount)).i_fractalLevel = iFractalLevel
                            Next

                            If UBound(iIndexes) > 1 Then

                                ' With at least three entries, the entries one before and one
                                ' after the middle are taken and their distance is halved to give
                                ' one interval, which is then converted to seconds and beats per
                                ' minute. For example, 5 entries use entries 1 and 3; positions
                                ' 88200 apart at 44100 Hz stereo give 0.5 s and 120.
                                iPeaksFrom = (UBound(iIndexes) \ 2) + 1
                                iPeaksTo = (UBound(iIndexes) \ 2) - 1
                                If iPeaksFrom <= iPeaksTo Then iPeaksFrom = iPeaksTo + 1
                                If iPeaksFrom <= UBound(uPeakItems) Then
                                    dDuration = ((uPeakItems(iIndexes(iPeaksFrom)).c_xMaxMin - uPeakItems(iIndexes(iPeaksTo)).c_xMaxMin) / 2) / (iRateHz * iChannels)
                                    If dDuration > 0 Then
                                        dTempoCandidate = 60 / dDuration
                                    Else
                                        dTempoCandidate = 240
                                    End If
                                Else
                                    dDuration = 0
                                    dTempoCandidate = 240 '^ BPM max tolerated by the DMS clockmeter
                                End If

                                ' A candidate that is not positive or is above 360 leaves dNow at
                                ' its value from an earlier round.
                                If dTempoCandidate > 0 And dTempoCandidate <= 360 Then
                                    dNow = dTempoCandidate
                                End If

                            End If

                            ' The search stops at the first level with at most iMsSteps+1 entries,
                            ' and every one of them is marked fractal and pip.
                            If UBound(iIndexes) <= iMsSteps Then
                                iPeaksFrom = 0
                                iPeaksTo = 0
                                For iPeaksCount = 0 To UBound(iIndexes)
                                    uPeakItems(iIndexes(iPeaksCount)).h_isFractal = True
                                    iPeaksFrom += 1
                                    uPeakItems(iIndexes(iPeaksCount)).k_isPip = True
                                    iPeaksTo += 1
                                Next
                                ' With no tempo so far, dNow becomes 480 and the search goes on to
                                ' the next level instead of leaving.
                                If dNow <= 0 Then
                                    dNow = 480
                                Else

                                    '^ now dNow is a rms so to get bpm we assume that two beats are minimum rms (also as fractal level 1)
                                    dBestFactor = dNow
                                    dDistance = 1 '^ set factor to 1 in case there's no interval that fits so far
                                    dBestDistance = dDistance
                                    dFactorNew = 0
                                    dMultiplier = 1
                                    ' Tries multipliers 2, 3 and so on, and keeps the product
                                    ' closest to a whole number. It stops once a product passes
                                    ' 480, but that last product is still compared. Ties keep the
                                    ' smaller multiplier because the test is strict. dBestDistance
                                    ' starts at 1 and no fraction exceeds 0.5, so multiplier 2
                                    ' always replaces the unmultiplied value. Example: 121.5 gives
                                    ' 243 at 2, 364.5 at 3 and 486 at 4; 486 is also whole but not
                                    ' closer, so 243 is kept.
                                    Do While dFactorNew <= 480
                                        dMultiplier += 1
                                        dFactorNew = dNow * dMultiplier
                                        If dFactorNew > 0 Then
                                            dDistance = System.Math.Abs(dFactorNew - System.Math.Round(dFactorNew, 0)) '^ nearest to integer
                                            If dDistance < dBestDistance Then
                                                '^ capture last multiplied factor and distance (the ratio must be the lowest)
                                                dBestDistance = dDistance
                                                dBestFactor = dFactorNew
                                            End If
                                        End If
                                    Loop

                                    dNow = dBestFactor
                                    dTempoCandidate = 0
                                    ' For example, 243 halves to 121.5. Any value above 240 halves
                                    ' to more than 120, so the 35 test always passes and the loop
                                    ' ends.
                                    Do While dNow > 240 '^ this number fits 120 240 480, 435, 140, 148, 160, 312, 194... bench test showing 480 never so far
                                        dTempoCandidate = dNow / 2
                                        If dTempoCandidate >= 35 Then dNow = dTempoCandidate '^ this number need to be checked somewhere using some clock bpm meter
                                    Loop
                                    ' For example, 50 doubles to 100. Any value below 70 doubles
                                    ' to less than 140, so the 240 test always passes.
                                    Do While dNow < 70
                                        dTempoCandidate = dNow * 2
                                        If dTempoCandidate <= 240 Then dNow = dTempoCandidate
                                    Loop

                                    ' A value such as 121.47 becomes 121.5.
                                    dNow = System.Math.Round(dNow, 1)

                                    Exit Do

                                End If

                            End If

                            ' Copies this level's list, which becomes the input for the next
                            ' round.
                            ReDim iIndexesLast(UBound(iIndexes))

                            For iPeaksCount = 0 To UBound(iIndexes)
                                iIndexesLast(iPeaksCount) = iIndexes(iPeaksCount)
                            Next

                        Loop

' Reached after the search loop ends either way. The pip count is compared with a target of about
' four per minute plus one, taken from the span between item 1's start and the last item's end.
PROC_CORRUPTEDPARSINGSCHEDULEONE:
                        '^ restore some missing peaks
                        iKeeps = 0
                        For iPeaksCount = 0 To UBound(uPeakItems)
                            If uPeakItems(iPeaksCount).k_isPip Then iKeeps += 1
                        Next
                        dDuration = ((uPeakItems(UBound(uPeakItems)).b_xTo - uPeakItems(1).a_xFrom) / iChannels) / iRateHz / 60 '^ minutes here
                        ' For example, 3 minutes give 13. More than CInt(13/0.666) = 20 pips are
                        ' thinned, and fewer than CInt(13*0.666) = 9 are topped up.
                        iSamplesSteps = CInt(4 * dDuration) + 1
                        If iKeeps > CInt(iSamplesSteps / 0.666) Then
                            ' Each pip survives only when Rnd() is at most iSamplesSteps/iKeeps,
                            ' so about that share is kept, for example 0.5 for 13 of 26; the
                            ' outcome is random.
                            dNow = iSamplesSteps / iKeeps
                            For iPeaksCount = 0 To UBound(uPeakItems)
                                If uPeakItems(iPeaksCount).k_isPip Then
                                    dThen = Rnd()
                                    If dThen > dNow Then
                                        uPeakItems(iPeaksCount).k_isPip = False
                                        iKeeps -= 1
                                    End If
                                End If
                            Next
                        ElseIf iKeeps < CInt(iSamplesSteps * 0.666) Then
                            ' Visits every iVectors-th item from 0 and turns each on with a chance
                            ' of one half. For example, 100 items and 13 steps give 100/6.5 =
                            ' 15.4, which rounds to a step of 15.
                            iVectors = (UBound(uPeakItems) + 1) / (iSamplesSteps * 0.5)
                            If iVectors <= 0 Then iVectors = 1
                            If UBound(uPeakItems) > 0 Then
                                For K = 0 To UBound(uPeakItems) Step iVectors
                                    dNow = Rnd()
                                    If dNow <= 0.5 Then
                                        If uPeakItems(K).k_isPip = False Then
                                            uPeakItems(K).k_isPip = True
                                            iKeeps += 1
                                        End If
                                    End If
                                Next
                            End If
                        End If
                        iKeeps = 0
                        For iPeaksCount = 0 To UBound(uPeakItems)
                            If uPeakItems(iPeaksCount).k_isPip Then iKeeps += 1
                        Next
                        ' If any pip remains, the routine ends here; otherwise it falls through to
                        ' mark the middle item.
                        If iKeeps > 0 Then Exit Sub '^ bypass fractal

                    End If
                End If
            End If
        End If

' Also reached when a precondition above fails. It marks item UBound\2, for example item 4 of
' items 0 to 9.
PROC_ERR:

        On Error Resume Next

        i = UBound(uPeakItems) \ 2 '^ middle
        With uPeakItems(i)
            .h_isFractal = True
            .i_fractalLevel = 1
            .k_isPip = True
        End With

    End Sub

    ''' <summary>
    ''' Returns those listed item indexes whose g_yRmsAverage is strictly above both list
    ''' neighbours. If none qualify or the checks fail, it returns a single -1, which fnFractals
    ''' uses to stop. It needs at least 4 items and 3 listed indexes.
    ''' </summary>
    Private Function fnFractalIndexes(ByRef uPeakItems() As udtPeak, ByRef iIndexes() As Integer) As Integer()

        On Error GoTo PROC_ERR

        Dim dRmsPrev As Double, dRmsMid As Double, dRmsNext As Double
        Dim i As Integer, iVector As Integer
        Dim iResult() As Integer

        If UBound(uPeakItems) >= 3 Then
            If UBound(iIndexes) >= 2 Then
                If iIndexes(0) >= 0 Then
                    If iIndexes(UBound(iIndexes)) <= uPeakItems(UBound(uPeakItems)).c_xMaxMin Then

                        iVector = -1
                        ReDim iResult(UBound(iIndexes))
                        ' Candidates start at list entry 2, so entries 0 and 1 are never returned,
                        ' and the last entry serves only as a neighbour. For example, averages 1,
                        ' 3, 5, 4, 6, 2 return entries 2 and 4.
                        For i = 2 To UBound(iIndexes) - 1

                            dRmsPrev = uPeakItems(iIndexes(i - 1)).g_yRmsAverage
                            dRmsMid = uPeakItems(iIndexes(i)).g_yRmsAverage
                            dRmsNext = uPeakItems(iIndexes(i + 1)).g_yRmsAverage

                            ' A neighbour whose average is zero or negative blocks the entry
                            ' between them from being returned.
                            If dRmsPrev > 0 And dRmsNext > 0 Then
                                '<< skip points before a first peak and after a last peak
                                If (dRmsPrev < dRmsMid And dRmsMid > dRmsNext) Then
                                    iVector += 1
                                    iResult(iVector) = iIndexes(i)
                                End If
                            End If
                        Next
                        If iVector >= 0 Then
                            ReDim Preserve iResult(iVector)
                            fnFractalIndexes = iResult
                            Exit Function
                        End If

                    End If
                End If
            End If
        End If

PROC_ERR:

        On Error Resume Next

        ReDim iResult(0)
        iResult(0) = -1
        fnFractalIndexes = iResult

    End Function

    ''' <summary>
    ''' Averages the distance between successive negative-to-positive crossings on one channel and
    ''' returns it in array positions, rounded to an even number. It returns 0 when no crossing
    ''' follows the first one.
    ''' </summary>
    Private Function fnWaveLength(ByRef srcSamples() As Short, Optional uChannels As udtChannelSelect = udtChannelSelect.a_Only_Channel_Left) As Double

        On Error GoTo PROC_ERR

        Dim iWaveLengthSamples As Integer = 0
        Dim i As Integer, iFirstRise As Integer
        Dim iCyclesCount As Integer = 0
        Dim iCyclesIndex As Integer = 0
        Dim iStartIndex As Integer
        Dim iEndIndex As Integer

        iStartIndex = 0
        iEndIndex = 0
        iFirstRise = 0

        If uChannels = udtChannelSelect.b_Only_Channel_Right Then iStartIndex = 1

        If UBound(srcSamples) >= 2 + iStartIndex Then
            ' Finds the first rise from a negative to a positive sample on the chosen stride;
            ' iFirstRise is the position after it. It stays 0 when there is none, and the function
            ' then returns 0.
            For i = 0 + iStartIndex To UBound(srcSamples) - (3 - iStartIndex) Step 2
                ' The loop bound keeps i+2 on the channel: with UBound 9 the left channel stops at
                ' i=6 (i+2=8) and the right channel at i=7 (i+2=9).
                If srcSamples(i) < 0 And srcSamples(i + 2) > 0 Then iFirstRise = i + 2 : Exit For
            Next
            ' When set, iFirstRise is at least iStartIndex+2, so this only tests whether a rise
            ' was found.
            If iFirstRise > 0 + iStartIndex Then
                For i = iFirstRise To UBound(srcSamples) - (3 - iStartIndex) Step 2 '^ mono or stereo? deep seek for 2 or 1 channels to consider
                    ' Each later crossing counts one cycle, and iEndIndex keeps the negative
                    ' sample's position for the last one.
                    If srcSamples(i) < 0 And srcSamples(i + 2) > 0 Then
                        iCyclesCount += 1 '^ first attempt is in stepping
                        iEndIndex = i '^ see last occurrecnce for that cycle
                    End If
                Next
            End If
            If iCyclesCount > 0 Then
                ' For example, a first rise at 10, a last crossing at 50 and 2 cycles give
                ' (50-10+1)/2/2 = 10.25, which rounds to 10 and is returned as 20; Math.Round
                ' rounds halves to even.
                fnWaveLength = Math.Round((iEndIndex - iFirstRise + 1) / iCyclesCount / 2, 0) * 2
            End If
        End If

        Exit Function

' On an error the function returns what was assigned so far, which is 0 unless the final
' assignment already ran.
PROC_ERR:
        On Error Resume Next

    End Function

End Module
