' Reshapes, dithers and measures interleaved 16-bit sample arrays, in which even indices hold the
' left channel and odd indices the right, as the channel selectors step by 2. fnVolCrossGet splits
' one channel into runs between sign changes and records each run's peak as a fraction of full
' scale. fnCrunchtone reshapes the samples of each run around its peak, fnVolDither adds noise
' scaled per run, and fnCrunchLegacy maps samples through TableCrunchtone instead. Both crunch
' functions work on a copy and blend it back with the source by dblStrength, using the
' TableMixA/TableMixB lookups for long arrays. fnVolBpmGet turns per-channel RMS series into one
' tempo value, fnVolGapGet averages the spacing of upward zero crossings, and fnVolMaxAmpRmsGet
' reports peak and RMS through TableSquare. On failure the effect functions return a copy of the
' source, or a one-element zero array, and the measuring ones return or report 0.
Partial Module modWaveEffects7

    'Max integer-based value of 16-bit audio samples
    'these are aliases for commonly used one
    Const smpUpperBound16 As Short = 32767
    ''' <summary>
    ''' The negative bound is one step larger in magnitude than the positive one, which is why the
    ''' effects below scale positive results by 32767 and negative results by 32768.
    ''' </summary>
    Const smpLowerBound16 As Short = -32768

    ''' <summary>
    ''' Lookup array read at index sample + 32768, so index 0 belongs to -32768 and index 65535 to
    ''' 32767; fnCrunchLegacy checks fnIsReadyTableCrunchtone before reading it.
    ''' </summary>
    Private TableCrunchtone() As Short
    ''' <summary>
    ''' Mix lookups read at sample + 32768, TableMixA for the source and TableMixB for the processed
    ''' copy, with the two entries summed per sample; they are read only after fnIsReadyTableMix
    ''' accepts the current pair of weights.
    ''' </summary>
    Private TableMixA() As Short
    Private TableMixB() As Short

    'effect Legacy Crunchtone, Table Version
    Public Function fnCrunchtone(ByRef srcSamples() As Short, ByVal iRateHz As Integer, _
                            Optional ByVal uChannels As udtLxR = udtLxR.b_BothSides, _
                            Optional ByVal dblStrength As Double = 0.5) As Short()
        'returns a pointer to Crunchtoned samples array
        On Error GoTo L1

        ' Rest is the working copy that every stage modifies and that is returned; Safe is used
        ' only by the error exit.
        Dim Rest As Short()
        Dim Safe As Short()
        Dim iChStart As Integer 'loop variables
        Dim iChIncBy As Integer '1-mono, 2-stereo
        Dim iUboundLoop As Integer
        Dim iSample As Integer
        Dim iCrossL As Integer
        Dim iCrossR As Integer
        Dim dblSource As Double
        Dim dblMixPlain As Double
        Dim dblMixShaped As Double
        Dim dblExponent As Double
        Dim dblExponentInverse As Double
        Dim dblLogVar As Double
        Dim dblExpoPart1 As Double
        Dim dblExpoPart2 As Double
        Dim dblAmpCurr As Double
        Dim dblAmpSum As Double

        ' Fewer than ten elements, a rate below 1 Hz or an unavailable TableFloat sends control to
        ' L1, which returns an unchanged copy; L1 is also where any runtime error lands.
        If srcSamples Is Nothing Then GoTo L1
        If UBound(srcSamples) < 9 Then GoTo L1
        If iRateHz < 1 Then GoTo L1

        If Not fnIsReadyTableFloat() Then GoTo L1

        'coppies source array to 'Rest' array
        ReDim Rest(UBound(srcSamples))
        ' BlockCopy counts bytes, so ByteLength is passed rather than the element count. From here
        ' on srcSamples is only read, which the difference and blend steps at the end rely on.
        System.Buffer.BlockCopy(srcSamples, 0, Rest, 0, System.Buffer.ByteLength(srcSamples))

        ' Zero or negative strength returns the plain copy; strength above 1 is clamped, so the
        ' blend weights at the end stay within 0 to 1.
        If dblStrength <= 0.0 Then Return Rest

        If dblStrength > 1.0 Then dblStrength = 1.0

        'variables set
        iSample = 0

        ' Both sides walk every element. A single side walks every second element, starting at 0
        ' and ending at UBound - 1 for the left channel, or starting at 1 and ending at UBound for
        ' the right. The difference and blend loops reuse these bounds.
        iChStart = 0
        iUboundLoop = UBound(srcSamples)
        iChIncBy = 1
        If uChannels <> udtLxR.b_BothSides Then
            iChIncBy = 2
            If uChannels = udtLxR.c_RightOnly Then
                iChStart = 1
            Else
                iUboundLoop = UBound(srcSamples) - 1
            End If
        End If

        '------MAX AMPLITUDE LOCATION DETECTION START-------------

        'header setup for volume cross panning
        Dim udtMax() As udtCrossMax   'array of maximum values and their locations
        ReDim udtMax(1)

        'local variables for cross panning loop
        dblLogVar = Math.Log10(iRateHz / 3.618034)
        ' dblLogVar scales each run's length, so a run whose half-length in array indices reaches
        ' iRateHz / 3.618034 gets the full shaping ratio of 1. The exponents 7 and 1/7 are applied
        ' on either side of each run's peak.
        dblExpoPart1 = 0
        dblExpoPart2 = 0
        dblExponent = 7
        dblExponentInverse = 1 / dblExponent
        dblMixShaped = 0.0
        dblMixPlain = 1 - dblMixShaped

        ' iAmpDir1 records which side of the run's peak the sample loop is on.
        Dim iAmpDir1 As Integer
        Dim iAmpDir2 As Integer
        Dim dblAmpMax As Double

        iAmpDir1 = 0
        iAmpDir2 = 0
        dblAmpMax = 0
        dblSource = 0

        'run while loops for pos and neg waves
        fnVolSmooth(Rest, uChannels)

        ' Runs are found on the smoothed copy, so their bounds and peaks describe Rest rather than
        ' srcSamples. A result with a single run, meaning no sign change or the fallback from
        ' fnVolCrossGet, fails the UBound > 0 test and leaves that channel unshaped.
        If (uChannels = udtLxR.a_LeftOnly) Or (uChannels = udtLxR.b_BothSides) Then

            'get maximum values and their locations
            udtMax = fnVolCrossGet(Rest, udtChannelSelect.a_Only_Channel_Left)

            If UBound(udtMax) > 0 Then
                For iCrossL = 0 To UBound(udtMax)

                    ' Shaping ratio = log10(run half-length) / dblLogVar, capped at 1. The shaped
                    ' share is that ratio times (1 - peak)^0.2, so louder runs get less shaping.
                    ' Example at 44100 Hz: dblLogVar is about 4.086, and a run spanning 201
                    ' indices gives log10(100.5) ≈ 2.002, a ratio near 0.49. With peak 0.5 that
                    ' makes a shaped share of about 0.49 × 0.871 ≈ 0.427 and a plain share of
                    ' 0.573.
                    dblExpoPart1 = Math.Log10((CDbl(udtMax(iCrossL).b_Cross_xTo) - CDbl(udtMax(iCrossL).a_Cross_xFrom) + 1) / 2)
                    dblExpoPart2 = dblExpoPart1 / dblLogVar
                    If dblExpoPart2 > 1 Then dblExpoPart2 = 1
                    dblMixShaped = 0.0
                    If dblExpoPart2 > 0.01 Then
                        dblMixShaped = dblExpoPart2
                        dblMixShaped = dblMixShaped * (1 - udtMax(iCrossL).c_Max_yValue) ^ 0.2
                        dblMixPlain = 1 - dblMixShaped
                    End If

                    ' The sign of the run's first sample picks the branch, so a run starting on
                    ' zero is not reshaped. Within a run only samples whose ratio to the peak is
                    ' positive are rewritten, and the rest keep their smoothed value.
                    If Rest(udtMax(iCrossL).a_Cross_xFrom) > 0 Then
                        'positive wave
                        dblAmpMax = udtMax(iCrossL).c_Max_yValue
                        iAmpDir1 = 1
                        ' Step 2 keeps the loop on one channel of the interleaved array.
                        For iSample = udtMax(iCrossL).a_Cross_xFrom To udtMax(iCrossL).b_Cross_xTo Step 2
                            dblSource = TableFloat(Rest(iSample) + 32768) / dblAmpMax

                            If dblSource > 0 Then
                                ' The direction flips at the first sample whose ratio is exactly
                                ' 1. That sample and every later one in the run take the
                                ' exponent-7 branch, and earlier ones take the 1/7 branch. If no
                                ' sample hits exactly 1, the whole run stays in the 1/7 branch.
                                If dblSource = 1 Then iAmpDir1 = -1

                                If iAmpDir1 > 0 Then
                                    ' The ratio is first bent by a 0.618/0.382 blend of itself and
                                    ' its arctangent, whose weights sum to 1, so 1 becomes about
                                    ' 0.918 and 0.5 becomes about 0.486. With no shaped share, the
                                    ' 1/7 power lifts 0.486 to about 0.902. Times peak 0.5 and
                                    ' 32767 that gives about 14780, while the exponent-7 branch
                                    ' would give about 105.
                                    dblSource = (dblSource * 0.618) + (Math.Atan(dblSource) * 0.382)
                                    dblSource = (dblMixPlain * dblSource) + (dblMixShaped * ((dblSource ^ dblExponentInverse * Math.Sin(dblSource) * Math.Cos(dblSource))))
                                    dblSource = dblSource ^ dblExponentInverse
                                    dblSource = dblSource * dblAmpMax
                                    ' The result returns to sample units through the peak and
                                    ' 32767, is rounded, and is capped at the positive bound
                                    ' before the Short conversion.
                                    dblSource = Math.Round((smpUpperBound16 * dblSource), 0)
                                    If dblSource > smpUpperBound16 Then dblSource = smpUpperBound16
                                    Rest(iSample) = CShort(dblSource)
                                Else
                                    dblSource = (dblSource * 0.618) + (Math.Atan(dblSource) * 0.382)
                                    dblSource = (dblMixPlain * dblSource) + (dblMixShaped * ((dblSource ^ dblExponent * Math.Sin(dblSource) * Math.Cos(dblSource))))
                                    dblSource = dblSource ^ dblExponent
                                    dblSource = dblSource * dblAmpMax
                                    dblSource = Math.Round((smpUpperBound16 * dblSource), 0)
                                    If dblSource > smpUpperBound16 Then dblSource = smpUpperBound16
                                    Rest(iSample) = CShort(dblSource)
                                End If

                            End If
                        Next iSample

                    ElseIf Rest(udtMax(iCrossL).a_Cross_xFrom) < 0 Then
                        ' negative wave
                        dblAmpMax = -udtMax(iCrossL).c_Max_yValue
                        ' For a negative run the peak is negated, so a value of the run's sign
                        ' divided by it gives a positive ratio. The direction starts at -1 here,
                        ' so samples before the first exact ratio of 1 take the exponent-7 branch
                        ' and later ones the 1/7 branch, which mirrors the positive case.
                        iAmpDir1 = -1
                        For iSample = udtMax(iCrossL).a_Cross_xFrom To udtMax(iCrossL).b_Cross_xTo Step 2
                            dblSource = TableFloat(Rest(iSample) + 32768) / dblAmpMax

                            If dblSource > 0 Then
                                If dblSource = 1 Then iAmpDir1 = 1

                                If iAmpDir1 < 0 Then
                                    dblSource = (dblSource * 0.618) + (Math.Atan(dblSource) * 0.382)
                                    dblSource = (dblMixPlain * dblSource) + (dblMixShaped * ((dblSource ^ dblExponent * Math.Sin(dblSource) * Math.Cos(dblSource))))
                                    dblSource = dblSource ^ dblExponent
                                    dblSource = dblSource * dblAmpMax
                                    ' Negative results are scaled by 32768 and floored at the
                                    ' negative bound, matching the asymmetric 16-bit range.
                                    dblSource = Math.Round((32768 * dblSource), 0)
                                    If dblSource < smpLowerBound16 Then dblSource = smpLowerBound16
                                    Rest(iSample) = CShort(dblSource)
                                Else
                                    dblSource = (dblSource * 0.618) + (Math.Atan(dblSource) * 0.382)
                                    dblSource = (dblMixPlain * dblSource) + (dblMixShaped * ((dblSource ^ dblExponentInverse * Math.Sin(dblSource) * Math.Cos(dblSource))))
                                    dblSource = dblSource ^ dblExponentInverse
                                    dblSource = dblSource * dblAmpMax
                                    dblSource = Math.Round((32768 * dblSource), 0)
                                    If dblSource < smpLowerBound16 Then dblSource = smpLowerBound16
                                    Rest(iSample) = CShort(dblSource)
                                End If

                            End If
                        Next iSample

                    End If
                Next iCrossL
            End If

        End If

        ' The right channel repeats the same run shaping on odd indices. udtMax is replaced by the
        ' right channel's runs, which are also taken from the smoothed Rest.
        If (uChannels = udtLxR.b_BothSides) Or (uChannels = udtLxR.c_RightOnly) Then

            'get maximum values and their locations
            udtMax = fnVolCrossGet(Rest, udtChannelSelect.b_Only_Channel_Right)

            If UBound(udtMax) > 0 Then
                For iCrossR = 0 To UBound(udtMax)

                    dblExpoPart1 = Math.Log10((CDbl(udtMax(iCrossR).b_Cross_xTo) - CDbl(udtMax(iCrossR).a_Cross_xFrom) + 1) / 2)
                    dblExpoPart2 = dblExpoPart1 / dblLogVar
                    If dblExpoPart2 > 1 Then dblExpoPart2 = 1
                    dblMixShaped = 0.0
                    If dblExpoPart2 > 0.01 Then
                        dblMixShaped = dblExpoPart2
                        dblMixShaped = dblMixShaped * (1 - udtMax(iCrossR).c_Max_yValue) ^ 0.2
                        dblMixPlain = 1 - dblMixShaped
                    End If

                    If Rest(udtMax(iCrossR).a_Cross_xFrom) > 0 Then
                        'positive wave
                        dblAmpMax = udtMax(iCrossR).c_Max_yValue
                        iAmpDir1 = 1
                        For iSample = udtMax(iCrossR).a_Cross_xFrom To udtMax(iCrossR).b_Cross_xTo Step 2
                            dblSource = TableFloat(Rest(iSample) + 32768) / dblAmpMax

                            If dblSource > 0 Then
                                If dblSource = 1 Then iAmpDir1 = -1

                                If iAmpDir1 > 0 Then
                                    dblSource = (dblSource * 0.618) + (Math.Atan(dblSource) * 0.382)
                                    dblSource = (dblMixPlain * dblSource) + (dblMixShaped * ((dblSource ^ dblExponentInverse * Math.Sin(dblSource) * Math.Cos(dblSource))))
                                    dblSource = dblSource ^ dblExponentInverse
                                    dblSource = dblSource * dblAmpMax
                                    dblSource = Math.Round((smpUpperBound16 * dblSource), 0)
                                    If dblSource > smpUpperBound16 Then dblSource = smpUpperBound16
                                    Rest(iSample) = CShort(dblSource)
                                Else
                                    dblSource = (dblSource * 0.618) + (Math.Atan(dblSource) * 0.382)
                                    dblSource = (dblMixPlain * dblSource) + (dblMixShaped * ((dblSource ^ dblExponent * Math.Sin(dblSource) * Math.Cos(dblSource))))
                                    dblSource = dblSource ^ dblExponent
                                    dblSource = dblSource * dblAmpMax
                                    dblSource = Math.Round((smpUpperBound16 * dblSource), 0)
                                    If dblSource > smpUpperBound16 Then dblSource = smpUpperBound16
                                    Rest(iSample) = CShort(dblSource)
                                End If

                            End If
                        Next iSample

                    ElseIf Rest(udtMax(iCrossR).a_Cross_xFrom) < 0 Then
                        ' negative wave
                        dblAmpMax = -udtMax(iCrossR).c_Max_yValue
                        iAmpDir1 = -1
                        For iSample = udtMax(iCrossR).a_Cross_xFrom To udtMax(iCrossR).b_Cross_xTo Step 2
                            dblSource = TableFloat(Rest(iSample) + 32768) / dblAmpMax

                            If dblSource > 0 Then
                                If dblSource = 1 Then iAmpDir1 = 1

                                If iAmpDir1 < 0 Then
                                    dblSource = (dblSource * 0.618) + (Math.Atan(dblSource) * 0.382)
                                    dblSource = (dblMixPlain * dblSource) + (dblMixShaped * ((dblSource ^ dblExponent * Math.Sin(dblSource) * Math.Cos(dblSource))))
                                    dblSource = dblSource ^ dblExponent
                                    dblSource = dblSource * dblAmpMax
                                    dblSource = Math.Round((32768 * dblSource), 0)
                                    If dblSource < smpLowerBound16 Then dblSource = smpLowerBound16
                                    Rest(iSample) = CShort(dblSource)
                                Else
                                    dblSource = (dblSource * 0.618) + (Math.Atan(dblSource) * 0.382)
                                    dblSource = (dblMixPlain * dblSource) + (dblMixShaped * ((dblSource ^ dblExponentInverse * Math.Sin(dblSource) * Math.Cos(dblSource))))
                                    dblSource = dblSource ^ dblExponentInverse
                                    dblSource = dblSource * dblAmpMax
                                    dblSource = Math.Round((32768 * dblSource), 0)
                                    If dblSource < smpLowerBound16 Then dblSource = smpLowerBound16
                                    Rest(iSample) = CShort(dblSource)
                                End If

                            End If
                        Next iSample

                    End If
                Next iCrossR
            End If
        End If

        ' The change made by shaping is isolated as Rest minus the source, clamped to the 16-bit
        ' range, and smoothed on its own. It is then added back to the source, so this second
        ' smoothing acts on the change rather than on the whole signal.
        Dim DiffSamples(UBound(Rest)) As Short

        'run while loops for pos and neg waves
        dblAmpCurr = 0
        For iSample = iChStart To iUboundLoop Step iChIncBy

            ' Example: a shaped 14780 over a source of 16000 gives a difference of -1220. A
            ' difference can reach about ±65535 before clamping, which is why it is computed in
            ' Double.
            dblAmpCurr = CDbl(Rest(iSample)) - CDbl(srcSamples(iSample))
            'restrictions for overflow
            If dblAmpCurr > (smpUpperBound16) Then
                dblAmpCurr = (smpUpperBound16)
            ElseIf dblAmpCurr < smpLowerBound16 Then
                dblAmpCurr = smpLowerBound16
            End If

            DiffSamples(iSample) = CShort(dblAmpCurr)
        Next iSample

        fnVolSmooth(DiffSamples, uChannels)

        'run while loops for pos and neg waves
        dblAmpSum = 0
        For iSample = iChStart To iUboundLoop Step iChIncBy

            ' Rest is overwritten only at the selected channel's indices; the other indices keep
            ' what Rest held before this loop.
            dblAmpSum = CDbl(srcSamples(iSample)) + CDbl(DiffSamples(iSample))
            'restrictions for overflow
            If dblAmpSum > (smpUpperBound16) Then
                dblAmpSum = (smpUpperBound16)
            ElseIf dblAmpSum < smpLowerBound16 Then
                dblAmpSum = smpLowerBound16
            End If

            Rest(iSample) = CShort(dblAmpSum)
        Next iSample


        ' Full strength returns the shaped signal directly; below that, source and shaped signal
        ' are blended with weights 1 - strength and strength.
        If dblStrength >= 1.0 Then Return Rest

        Dim dblMixA As Double
        Dim dblMixB As Double
        ' Both weights are then shrunk by 0.999, so their sum stays below 1 and a blend of two
        ' full-scale samples stays in range. Example at strength 0.5: both weights become 0.4995,
        ' and a source of 1000 with a shaped 3000 blends to round(499.5 + 1498.5) = 1998.
        dblMixA = 1 - dblStrength
        dblMixB = dblStrength

        'some correction to avoid overflow errors
        dblMixA = dblMixA * 0.999
        dblMixB = dblMixB * 0.999

        Dim dblSampleA As Double
        Dim dblSampleB As Double
        Dim dblSampleR As Double

        'main function
        If UBound(Rest) + 1 > 131070 And fnIsReadyTableMix(dblMixA, dblMixB) Then

            'Rest mixing by tables method (the fastest one possible)
            For iSample = iChStart To iUboundLoop Step iChIncBy

                ' Table path, taken only for arrays longer than 131070 elements when
                ' fnIsReadyTableMix accepts these weights: each output is the sum of two lookups
                ' keyed by sample + 32768.
                Rest(iSample) = TableMixA(srcSamples(iSample) + 32768) + TableMixB(Rest(iSample) + 32768)
            Next iSample

        Else
            'Rest mix

            dblSampleA = 0
            dblSampleB = 0
            dblSampleR = 0

            For iSample = iChStart To iUboundLoop Step iChIncBy

                ' Direct path: both products are computed in Double, the sum is rounded once and
                ' clamped to the 16-bit range before conversion.
                dblSampleA = srcSamples(iSample) * dblMixA
                dblSampleB = Rest(iSample) * dblMixB

                'Rest mixing by averaging method
                dblSampleR = Math.Round((dblSampleA + dblSampleB), 0)

                If dblSampleR > (smpUpperBound16 * 1) Then dblSampleR = (smpUpperBound16 * 1)
                If dblSampleR < (smpLowerBound16 * 1) Then dblSampleR = (smpLowerBound16 * 1)

                Rest(iSample) = CShort(dblSampleR)
            Next iSample
        End If

        'all came fine
        fnCrunchtone = Rest
        Exit Function

' Error exit, reached by the early checks or by any runtime error. Safe starts as a single zero
' element and becomes a copy of the source when the source has more than one element, so callers
' get an array either way.
L1:
        On Error Resume Next

        ReDim Safe(0)

        If UBound(srcSamples) > 0 Then
            'coppies source array to 'Safe' array
            ReDim Safe(UBound(srcSamples))
            System.Buffer.BlockCopy(srcSamples, 0, Safe, 0, System.Buffer.ByteLength(srcSamples))
        End If

        'preserve original array intact if errors
        fnCrunchtone = Safe
    End Function

    'effect Legacy Crunchtone, Legacy Version
    Public Function fnCrunchLegacy(ByRef srcSamples() As Short, Optional ByVal uChannels As udtLxR = udtLxR.b_BothSides, Optional ByVal dblStrength As Double = 0.5) As Short()
        'returns a pointer to processed samples array
        On Error GoTo SafeQuit

        ' It smooths the copy, maps samples through TableCrunchtone, smooths again and blends by
        ' strength. It needs more than one element and a ready TableCrunchtone, otherwise it
        ' leaves through SafeQuit.
        Dim Rest As Short()
        Dim Safe As Short()
        Dim iChStart As Integer 'loop variables
        Dim iChIncBy As Integer '1-mono, 2-stereo
        Dim iUboundLoop As Integer
        Dim iSample As Integer

        Dim dblSourceSampleA As Double
        Dim dblSourceSampleB As Double

        If UBound(srcSamples) > 0 Then
            If Not fnIsReadyTableCrunchtone() Then
                GoTo SafeQuit
            End If
            'copy source array to 'Rest' array
            ReDim Rest(UBound(srcSamples))
            System.Buffer.BlockCopy(srcSamples, 0, Rest, 0, System.Buffer.ByteLength(srcSamples))

            ' Zero or negative strength returns the copy unchanged. Strength above 1 is not
            ' clamped here but is caught by the strength >= 1 return after processing.
            If dblStrength <= 0.0 Then Return Rest

            'variables set
            iSample = 0

            iChStart = 0
            iUboundLoop = UBound(srcSamples)
            iChIncBy = 1
            If uChannels <> udtLxR.b_BothSides Then
                iChIncBy = 2
                If uChannels = udtLxR.c_RightOnly Then
                    iChStart = 1
                Else
                    iUboundLoop = UBound(srcSamples) - 1
                End If
            End If

            'run while loops for pos and neg waves
            fnVolSmooth(Rest, uChannels)

            ' The mapping starts two positions after the channel start and stops two before its
            ' end. With single-side stepping, the first and last sample of that channel keep their
            ' smoothed value; with both sides, the first two and last two elements do.
            For iSample = iChStart + 2 To iUboundLoop - 2 Step iChIncBy

                ' Each sample is replaced by the table entry at sample + 32768, so the shape of
                ' this effect comes entirely from TableCrunchtone.
                Rest(iSample) = TableCrunchtone(Rest(iSample) + 32768)

            Next iSample

            fnVolSmooth(Rest, uChannels)
        Else
            GoTo SafeQuit
        End If

        If dblStrength >= 1.0 Then Return Rest

        'some variables for mixing

        Dim dblMixA As Double
        Dim dblMixB As Double
        ' The weights are used as given, without the 0.999 reduction applied in fnCrunchtone.
        dblMixA = 1 - dblStrength
        dblMixB = dblStrength

        'main function
        If UBound(Rest) + 1 > 131070 And fnIsReadyTableMix(dblMixA, dblMixB) Then

            'Rest mixing by tables method (the fastest one possible)
            For iSample = iChStart To iUboundLoop Step iChIncBy
                Rest(iSample) = TableMixA(srcSamples(iSample) + 32768) + TableMixB(Rest(iSample) + 32768)

            Next iSample

        Else
            dblSourceSampleA = 0
            dblSourceSampleB = 0

            For iSample = iChStart To iUboundLoop Step iChIncBy
                'Rest mix

                dblSourceSampleA = Math.Round((srcSamples(iSample) * dblMixA), 0)
                ' Each product is rounded separately, and the two results are added as Short
                ' values. Example at strength 0.25: a source of 1000 gives 750 and a processed
                ' 2000 gives 500, for 1250.
                dblSourceSampleB = Math.Round((Rest(iSample) * dblMixB), 0)

                Rest(iSample) = CShort(dblSourceSampleA) + CShort(dblSourceSampleB)

            Next iSample
        End If

        'all came fine
        fnCrunchLegacy = Rest
        Exit Function


' Same fallback as in fnCrunchtone: a copy of the source, or a single zero element when the source
' has at most one element.
SafeQuit:
        On Error Resume Next
        ReDim Safe(0)
        If UBound(srcSamples) > 0 Then
            'copy source array to 'Safe' array
            ReDim Safe(UBound(srcSamples))
            System.Buffer.BlockCopy(srcSamples, 0, Safe, 0, System.Buffer.ByteLength(srcSamples))
        End If
        'preserve original array intact if errors
        fnCrunchLegacy = Safe
    End Function


    'volume BPM core get
    Public Function fnVolBpmGet(ByRef RmsItemsLeft() As Double, _
    ByRef RmsItemsRight() As Double, _
    ByVal SecondsTotalLeft As Double, ByVal SecondsTotalRight As Double) As Double
        ' Estimates a tempo separately for each channel from its RMS series and then reconciles
        ' the two values; any runtime error returns 0.
        On Error GoTo InputProblem

        'In beats per minute (BPM).

        'read beats-adapted memory blocks and collect beats stats (timing, and RMS formula)
        'find proportions of beats to larger RMS rate and collect proportions
        'find the most constant one and take it's average. That will be the basis
        'of BPM rate estimated


        Dim RmsItems() As Double
        Dim RmsCoeff() As Integer
        Dim lngCount As Integer
        Dim CoeffsProcessed() As Double
        Dim dblShareHigh As Double
        Dim dblShareLow As Double
        Dim dblBpmMax As Double
        Dim BeatLengthRms As Double
        Dim Tick As Integer
        Dim tmpCounter As Integer

        Dim dblAverageMean As Double
        Dim dblAverageMedianAsc As Double
        Dim dblAverageMedianDec As Double
        Dim dblAverageMode As Double

        Dim dblBpmFound As Double
        Dim dblBpmAverage As Double
        Dim dblBpmMin As Double
        Dim dblBpmR As Double

        Dim dblBpmL As Double

        Dim dblBpmResult As Double

        Dim dblTotalSeconds As Double

        Dim dblGap0 As Double
        Dim dblGap1 As Double
        Dim dblGap2 As Double

        Dim iChannel As Integer

        ReDim RmsItems(0)

        dblBpmFound = 0
        ReDim CoeffsProcessed(0)

        'let's define beginning and end backup variables of the arrays to be compared
        lngCount = 0
        tmpCounter = 0

        dblGap0 = 0
        dblGap1 = 0
        dblGap2 = 0

        dblTotalSeconds = 0
        BeatLengthRms = 0 'tick time length
        ReDim RmsCoeff(0)

        dblAverageMedianAsc = 0
        dblAverageMedianDec = 0
        dblAverageMode = 0
        dblAverageMean = 0

        dblBpmAverage = 0
        dblBpmL = 0
        dblBpmR = 0
        dblBpmResult = 0

        Tick = 0
        dblShareLow = 0
        dblShareHigh = 0
        dblBpmMax = 0
        dblBpmMin = 0

        'separate division of routine for left and right channels
        'and selection of minimal distance and appropriate processing on the top of it

        For iChannel = 1 To 2
            If iChannel = 1 Then
                'load array to RmsItems
                dblTotalSeconds = SecondsTotalLeft
                ' The RMS series is resized with fnNum_ArrayResizeX using a size argument of
                ' round(seconds × 400), which ties the number of entries to the channel's
                ' duration. BeatLengthRms then becomes seconds per entry.
                RmsItems = modArray.fnNum_ArrayResizeX(RmsItemsLeft, CInt(Math.Round((dblTotalSeconds * 400), 0)), False, True)

            Else
                dblTotalSeconds = SecondsTotalRight
                RmsItems = modArray.fnNum_ArrayResizeX(RmsItemsRight, CInt(Math.Round((dblTotalSeconds * 400), 0)), False, True)
            End If


            ' A channel needs at least three entries and a positive duration to be analysed.
            If UBound(RmsItems) > 1 And dblTotalSeconds > 0 Then

                'tick time length
                BeatLengthRms = (dblTotalSeconds / (UBound(RmsItems) + 1.0))

                'provide array of difference coefficient values
                'for each beat and each consequent beat and set up highest rate value for them
                RmsCoeff = modArray.fnNum_FractalIndexes(RmsItems)

                ' The integer entries from fnNum_FractalIndexes are multiplied by BeatLengthRms
                ' below, so they are treated as positions in the series; at least three are needed
                ' to form one triple.
                If UBound(RmsCoeff) > 1 Then

                    'lower proportion of the middle point
                    dblShareLow = 0.5
                    'upper proportion of the middle point
                    dblShareHigh = (1 - dblShareLow)

                    'upper BPM boundary
                    dblBpmMax = 160
                    'lower BPM boundary
                    dblBpmMin = 240 - dblBpmMax

                    'find average positions of these coefficients

                    Tick = 0
                    ' Search passes repeat until at least two tempo values are collected or 17
                    ' passes have run. Each pass that finds fewer widens both the acceptance band
                    ' and the BPM fold range.
                    Do
                        ReDim CoeffsProcessed(UBound(RmsCoeff))

                        'reset count
                        lngCount = -1
                        For tmpCounter = 1 To UBound(RmsCoeff) - 1

                            'most average point of 3 successive points
                            dblGap0 = RmsCoeff(tmpCounter - 1) * BeatLengthRms
                            ' Three consecutive positions are turned into times; only strictly
                            ' increasing triples count, and both later times are then taken
                            ' relative to the first.
                            dblGap1 = RmsCoeff(tmpCounter) * BeatLengthRms
                            dblGap2 = RmsCoeff(tmpCounter + 1) * BeatLengthRms

                            If dblGap0 < dblGap1 And dblGap1 < dblGap2 Then
                                'reduce values to the first one
                                dblGap1 = dblGap1 - dblGap0
                                dblGap2 = dblGap2 - dblGap0

                                'define if the point is inside the proper node

                                If dblGap1 > dblGap2 * dblShareLow And dblGap1 < dblGap2 * dblShareHigh Then
                                    ' The middle point must fall strictly between shareLow and
                                    ' shareHigh of the span. On the first pass both are 0.5, so
                                    ' nothing qualifies; after one widening the band is 0.4875 to
                                    ' 0.5125. A qualifying span counts as two beats, so BPM = 60 /
                                    ' (span / 2), and a 0.5 s span gives 240.
                                    dblBpmFound = 60 / (dblGap2 / 2)
                                    If dblBpmFound > 0 Then

                                        'set low and high BPM boundaries

                                        Do While dblBpmFound > dblBpmMax
                                            ' The value is folded by octaves into the current
                                            ' range: 240 is halved to 120, and a 2 s span, 60 BPM,
                                            ' is doubled to 120. Only positive values reach these
                                            ' loops, so both end.
                                            dblBpmFound = dblBpmFound / 2
                                        Loop
                                        Do While dblBpmFound < dblBpmMin
                                            dblBpmFound = dblBpmFound * 2
                                        Loop

                                        ' lngCount starts at -1 on each pass, so it is the index
                                        ' of the last stored value and equals 0 when exactly one
                                        ' value was found. Stored values are rounded to whole BPM.
                                        lngCount = lngCount + 1
                                        CoeffsProcessed(lngCount) = Math.Round(dblBpmFound, 0)

                                    End If
                                End If
                            End If
                        Next tmpCounter

                        'correct the boundaries dynamically, changing the strictness of evaluation
                        dblShareLow = dblShareLow * 0.975
                        ' Widening: shareLow shrinks by 2.5% per pass and shareHigh mirrors it.
                        ' The fold range grows by dividing the maximum and multiplying the minimum
                        ' by 0.896, starting from 80 to 160.
                        dblShareHigh = 1 - dblShareLow

                        'correct border thresholds as well
                        dblBpmMax = dblBpmMax / 0.896
                        dblBpmMin = dblBpmMin * 0.896

                        Tick = Tick + 1
                    Loop While Tick <= 16 AndAlso lngCount <= 0

                    'most average position
                    If lngCount > 0 Then
                        ' The array is trimmed to the filled entries, so the averages do not count
                        ' the unused zero slots.
                        ReDim Preserve CoeffsProcessed(lngCount)

                        ' Four summaries of the collected values come from fnNum_ArrayAverage, one
                        ' per averageStyle.
                        dblAverageMedianAsc = modArray.fnNum_ArrayAverage(CoeffsProcessed, modArray.averageStyle.b_MedianAscending)
                        dblAverageMedianDec = modArray.fnNum_ArrayAverage(CoeffsProcessed, modArray.averageStyle.c_MedianDescending)
                        dblAverageMode = modArray.fnNum_ArrayAverage(CoeffsProcessed, modArray.averageStyle.d_Mode)
                        dblAverageMean = modArray.fnNum_ArrayAverage(CoeffsProcessed, modArray.averageStyle.a_Mean)

                        'Most average of the measurements (medians, mode and mean)
                        dblBpmAverage = dblAverageMedianAsc

                        ' The ascending median is the base. The descending median, mode and mean
                        ' are each averaged in only if they lie strictly within 2.5% of the
                        ' running value (x × 0.975 < v < x / 0.975). Example: a base of 120 and a
                        ' mode of 122 give 121, and a mean of 130 is then left out.
                        If dblAverageMedianDec > dblBpmAverage * 0.975 And dblAverageMedianDec < dblBpmAverage / 0.975 Then dblBpmAverage = (dblBpmAverage + dblAverageMedianDec) / 2
                        If dblAverageMode > dblBpmAverage * 0.975 And dblAverageMode < dblBpmAverage / 0.975 Then dblBpmAverage = (dblBpmAverage + dblAverageMode) / 2
                        If dblAverageMean > dblBpmAverage * 0.975 And dblAverageMean < dblBpmAverage / 0.975 Then dblBpmAverage = (dblBpmAverage + dblAverageMean) / 2

                    End If
                End If
            End If


            If iChannel = 1 Then
                dblBpmL = dblBpmAverage
            Else
                dblBpmR = dblBpmAverage
            End If


        Next iChannel

        dblBpmResult = 0
        ' If one channel has no positive value, the other is used alone; the result stays 0 when
        ' neither has one.
        If dblBpmL <= 0 Or dblBpmR <= 0 Then

            If dblBpmL <= 0 And dblBpmR > 0 Then dblBpmResult = dblBpmR
            If dblBpmL > 0 And dblBpmR <= 0 Then dblBpmResult = dblBpmL

        Else

            ' Values within 2.5% of each other are averaged. Otherwise the smaller value wins,
            ' unless the larger lies within 2.5% of 1.5 times the smaller, in which case 1.5 ×
            ' smaller and the larger are averaged. Example: L = 100 and R = 151 give 1.5L = 150,
            ' inside 146.25 to 153.85, so the result is 150.5; L = 100 and R = 130 give 100.
            If dblBpmL * 0.975 < dblBpmR And dblBpmL / 0.975 > dblBpmR Then
                dblBpmResult = (dblBpmL + dblBpmR) / 2
            ElseIf dblBpmL < dblBpmR Then
                If (1.5 * dblBpmL) * 0.975 < dblBpmR And (1.5 * dblBpmL) / 0.975 > dblBpmR Then
                    dblBpmResult = ((1.5 * dblBpmL) + dblBpmR) / 2
                Else
                    dblBpmResult = dblBpmL
                End If
            Else
                ' Mirror case with the right channel smaller: the left value is compared with 1.5
                ' × right.
                If dblBpmL * 0.975 < (1.5 * dblBpmR) And dblBpmL / 0.975 > (1.5 * dblBpmR) Then
                    dblBpmResult = (dblBpmL + (1.5 * dblBpmR)) / 2
                Else
                    dblBpmResult = dblBpmR
                End If
            End If

        End If

        Return dblBpmResult

' A runtime error returns 0, the same value the caller gets when no tempo was found.
InputProblem:
        'Catch any possible errors
        On Error Resume Next
        Return 0
    End Function


    'wave Crosspoolses volume effect
    Public Function fnVolDither(ByRef srcSamples() As Short, Optional ByVal uChannels As udtLxR = udtLxR.b_BothSides, Optional ByVal dblStrength As Double = 0.5) As Short()
        'returns a pointer to dithered samples array
        On Error GoTo L1

        ' Adds random noise to each run of the selected channels, scaled down for louder runs, and
        ' blends the result with the source. Runs are taken from the unmodified source through
        ' fnVolCrossGet.
        Dim Rest() As Short
        Dim Safe() As Short
        Dim Cross() As udtCrossMax
        Dim i As Integer
        Dim i2 As Integer
        Dim Rnd16 As Short
        Dim intUpper As Short
        Dim intLower As Short
        Dim smpRange8 As Short
        Dim smpHalf8 As Short
        Dim smpUpperA As Short
        Dim smpLowerA As Short
        Dim sngNormalized As Double
        Dim dblStrength0 As Double

        If srcSamples Is Nothing Then GoTo L1
        'copy source array to 'Rest' array
        ReDim Rest(UBound(srcSamples))
        System.Buffer.BlockCopy(srcSamples, 0, Rest, 0, System.Buffer.ByteLength(srcSamples))
        ' Zero or negative strength returns the copy; values above 1 are clamped.
        If dblStrength <= 0.0 Then Return Rest

        If dblStrength > 1.0 Then dblStrength = 1.0

        i = 0
        i2 = 0

        'dither noise range and limits that keep the noise from clipping
        smpRange8 = 255
        ' Noise spans 255 steps around zero: 255 \ 2 = 127, so Rnd(1) × 255 - 127 lies from -127
        ' to just under 128 and converts to -127..128. The guard limits round to 31743 and -31744,
        ' that is 0.96875 of each bound.
        smpHalf8 = CShort(smpRange8 \ 2)
        smpUpperA = CShort(Math.Round(smpUpperBound16 * 0.96875, 0))
        smpLowerA = CShort(Math.Round(smpLowerBound16 * 0.96875, 0))

        intUpper = 0
        intLower = 0
        Rnd16 = 0
        sngNormalized = 0
        dblStrength0 = 0

        If (uChannels = udtLxR.a_LeftOnly) Or (uChannels = udtLxR.b_BothSides) Then
            Cross = fnVolCrossGet(srcSamples, udtChannelSelect.a_Only_Channel_Left)
            If UBound(Cross) >= 0 Then
                ' The fallback run from fnVolCrossGet has both bounds at 0 and is skipped here. A
                ' channel with no sign change still yields one run spanning the channel with peak
                ' 0, and that run gets the full strength.
                If Cross(0).a_Cross_xFrom < Cross(UBound(Cross)).b_Cross_xTo Then

                    For i = 0 To UBound(Cross)
                        ' Sngline section signal stength detection
                        dblStrength0 = dblStrength * (1 - (Math.Pow(Cross(i).c_Max_yValue, 0.5)))
                        ' Per-run strength = strength × (1 - sqrt(peak)). Example: strength 0.5
                        ' and peak 0.25 give 0.5 × 0.5 = 0.25, while a full-scale run gives 0 and
                        ' is skipped.
                        If dblStrength0 > 0 Then
                            For i2 = Cross(i).a_Cross_xFrom To Cross(i).b_Cross_xTo Step 2
                                Rnd16 = CShort(Rnd(1) * smpRange8 - smpHalf8)

                                ' Noise is added only when the sample lies strictly between
                                ' smpLowerA + Rnd16 and smpUpperA - Rnd16, which keeps it away
                                ' from the Short limits; otherwise the sample stays as copied.
                                intUpper = smpUpperA - Rnd16
                                intLower = smpLowerA + Rnd16
                                If Rest(i2) < intUpper Then
                                    If Rest(i2) > intLower Then
                                        Rest(i2) = Rest(i2) + Rnd16
                                    End If
                                End If
                                ' Runs do not overlap, so each index is visited once and Rest
                                ' still equals the source before the noise. The blend therefore
                                ' moves a sample by about per-run strength × noise; for example,
                                ' 0.25 and +100 give a move of 25.
                                sngNormalized = 1 - dblStrength0
                                Rest(i2) = CShort((srcSamples(i2) * sngNormalized) + (Rest(i2) * dblStrength0))
                            Next i2
                        End If
                    Next i

                End If
            End If
        End If

        ' The right channel repeats the same steps on odd indices, with its own runs and fresh
        ' random values.
        If (uChannels = udtLxR.b_BothSides) Or (uChannels = udtLxR.c_RightOnly) Then
            Cross = fnVolCrossGet(srcSamples, udtChannelSelect.b_Only_Channel_Right)
            If UBound(Cross) >= 0 Then
                If Cross(0).a_Cross_xFrom < Cross(UBound(Cross)).b_Cross_xTo Then

                    For i = 0 To UBound(Cross)
                        ' Sngline section signal stength detection
                        dblStrength0 = dblStrength * (1 - (Math.Pow(Cross(i).c_Max_yValue, 0.5)))
                        If dblStrength0 > 0 Then
                            For i2 = Cross(i).a_Cross_xFrom To Cross(i).b_Cross_xTo Step 2
                                Rnd16 = CShort(Rnd(1) * smpRange8 - smpHalf8)

                                intUpper = smpUpperA - Rnd16
                                intLower = smpLowerA + Rnd16
                                If Rest(i2) < intUpper Then
                                    If Rest(i2) > intLower Then
                                        Rest(i2) = Rest(i2) + Rnd16
                                    End If
                                End If
                                sngNormalized = 1 - dblStrength0
                                Rest(i2) = CShort((srcSamples(i2) * sngNormalized) + (Rest(i2) * dblStrength0))
                            Next i2
                        End If
                    Next i

                End If
            End If
        End If

        fnVolDither = Rest
        Exit Function

' Error exit: a copy of the source, or a single zero element when the source has at most one
' element.
L1:
        On Error Resume Next

        ReDim Safe(0)

        If UBound(srcSamples) > 0 Then
            'coppies source array to 'Safe' array
            ReDim Safe(UBound(srcSamples))
            System.Buffer.BlockCopy(srcSamples, 0, Safe, 0, System.Buffer.ByteLength(srcSamples))
        End If

        'preserve original array intact if errors
        fnVolDither = Safe
    End Function

    'wave-belonging Gap search function - unsigned version
    Private Function fnVolGapGet(ByRef srcSamples() As Short, _
    Optional ByVal uChannels As udtChannelSelect = udtChannelSelect.a_Only_Channel_Left, _
    Optional ByVal usePosNegWaves As Boolean = False) As Double
        ' Measures the average spacing, in per-channel samples, between upward zero crossings of
        ' one channel and skips stretches of digital silence. At least six elements are required;
        ' a Nothing array or any error returns 0.
        On Error GoTo InputProblem

        If srcSamples Is Nothing Then Return 0
        'not enough samples in the source array
        If UBound(srcSamples) < 5 Then GoTo InputProblem

        'need three in a row, at least

        'analog to double aliquate waves
        'returns double the length of pos. and neg. waves after big gaps
        '(noisy, compressed, limited, amplified audio signals)

        Dim iStart As Integer
        Dim iEnd As Integer
        Dim iChStart As Integer
        Dim GapSum As Integer
        Dim lngCount As Integer, i As Integer

        'Go through the array sample by sample
        GapSum = 0
        lngCount = 0
        iChStart = 0

        ' Left uses even indices up to UBound - 1 and right uses odd indices up to UBound. Each
        ' sample is checked against its same-channel neighbours two positions away.
        iEnd = UBound(srcSamples) - 1
        If uChannels = udtChannelSelect.b_Only_Channel_Right Then
            iChStart = 1
            iEnd = UBound(srcSamples)
        End If

        i = 0
        iStart = iChStart
        For i = (iChStart + 2) To iEnd - 2 Step 2

            'check for very low level (silence)
            If srcSamples(i - 2) = 0 And srcSamples(i + 2) = 0 Then
                ' A zero flanked by zeros moves the start past the silence, so silent stretches do
                ' not count toward the next gap.
                If srcSamples(i) = 0 Then
                    'ignore silence
                    iStart = i + 2
                End If

            'If coma switch found
            ElseIf srcSamples(i - 2) < 0 And srcSamples(i + 2) > 0 Then
                ' An upward crossing needs a negative previous sample, a non-negative current one
                ' and a positive next one. The gap since the last start, measured from the channel
                ' start for the first one, is halved to per-channel samples, but the count grows
                ' by 2 per crossing. Example: crossings every 200 indices add 100 each, so the
                ' plain result is 50 and the usePosNegWaves result is 100.
                If srcSamples(i) >= 0 Then

                    GapSum = GapSum + ((i - iStart) \ 2)
                    lngCount = lngCount + 2

                    iStart = i
                End If
            End If
        Next i

        ' Without any upward crossing the input was silent or stayed on one side of zero, and 0 is
        ' returned.
        If lngCount > 0 Then

            If usePosNegWaves Then
                Return GapSum / lngCount * 2
            Else
                '1 Hz matching
                Return GapSum / lngCount
            End If

        End If

        'Array seems to consist solely of silence or unidirectional pulses--non-audio
        Return 0

InputProblem:
        On Error Resume Next
        Return 0
    End Function


    'wave Crosspoolses gets volume effect
    Private Function fnVolCrossGet(ByRef srcSamples() As Short, Optional ByVal uChannels As udtChannelSelect = udtChannelSelect.a_Only_Channel_Left) As udtCrossMax()
        ' Splits one channel into runs of equal sign, recording each run's first and last index
        ' and its peak as a fraction of full scale. Fewer than four elements, a Nothing array or
        ' any error yields one all-zero run.
        On Error GoTo L1

        'defines the positions where D.C. wave crosses zero
        'for both positive and negative wave and it's maximal values

        Dim Cross() As udtCrossMax
        Dim Safe() As udtCrossMax
        Dim i As Integer
        Dim i0 As Integer
        Dim iChStart As Integer
        Dim intMaxPos As Short
        Dim intMaxNeg As Short
        Dim dblMaxPos As Double
        Dim dblMaxNeg As Double
        Dim ix As Integer
        Dim iLoopEnd As Integer

        If srcSamples Is Nothing Then GoTo L1
        'exit function if samples are less than two per channel per half wave
        If UBound(srcSamples) < 3 Then GoTo L1

        ' There can be no more runs than samples in the channel, so UBound \ 2 + 1 leaves enough
        ' slots before the array is trimmed.
        ReDim Cross(UBound(srcSamples) \ 2 + 1)

        i = 0
        iChStart = 0
        'set up channel treatment limits
        'default is left channel selection of 16-bit array
        iLoopEnd = UBound(srcSamples) - 1
        If uChannels = udtChannelSelect.b_Only_Channel_Right Then
            iChStart = 1
            iLoopEnd = UBound(srcSamples)
        End If

        i0 = 0
        Cross(0).a_Cross_xFrom = iChStart
        For i0 = iChStart To iLoopEnd - 2 Step 2
            ' Math.Sign gives -1, 0 or 1, so a step into or out of zero also ends a run; a run
            ' ends at i0 and the next begins at i0 + 2 on the same channel. Example: left samples
            ' 5, 3, -2, -4, 0 with UBound 9 give runs at indices 0–2, 4–6 and 8–8.
            If Math.Sign(srcSamples(i0)) <> Math.Sign(srcSamples(i0 + 2)) Then
                Cross(i).b_Cross_xTo = i0
                i = i + 1
                Cross(i).a_Cross_xFrom = i0 + 2
            End If
        Next i0
        Cross(i).b_Cross_xTo = iLoopEnd
        ' With no sign change, the single run spans the whole channel but its peak is set to 0
        ' without scanning. Callers that require more than one run skip it.
        If i = 0 Then
            ReDim Preserve Cross(0)
            Cross(0).c_Max_yValue = 0
        Else

            ReDim Preserve Cross(0 To i)

            'now find a maximum amplitude (positive and negative
            'respectively) of each wave
            ix = 0
            intMaxPos = 0
            intMaxNeg = 0
            dblMaxPos = 0
            dblMaxNeg = 0
            For ix = 0 To UBound(Cross)
                intMaxPos = 0
                intMaxNeg = 0
                dblMaxPos = 0
                dblMaxNeg = 0
                'do it only if we have a wave range
                If Cross(ix).b_Cross_xTo > Cross(ix).a_Cross_xFrom Then

                    ' A one-sample run, where from equals to, is not scanned and keeps peak 0.
                    For i0 = Cross(ix).a_Cross_xFrom To Cross(ix).b_Cross_xTo Step 2

                        ' Samples within a run share one sign, so letting each sample update only
                        ' one of the two maxima loses nothing.
                        If srcSamples(i0) > intMaxPos Then
                            intMaxPos = srcSamples(i0)
                        ElseIf srcSamples(i0) < intMaxNeg Then
                            intMaxNeg = srcSamples(i0)
                        End If
                    Next i0
                End If
                ' Positive peaks are divided by 32767 and negative ones by -32768, so both become
                ' fractions from 0 to 1, and the larger is kept. Example: a run peaking at -16384
                ' gives 0.5.
                dblMaxPos = intMaxPos / smpUpperBound16
                dblMaxNeg = intMaxNeg / smpLowerBound16
                Cross(ix).c_Max_yValue = dblMaxNeg
                If dblMaxPos > dblMaxNeg Then Cross(ix).c_Max_yValue = dblMaxPos
            Next ix
        End If

        Return Cross

' Fallback: one run with both bounds and the peak at 0.
L1:
        On Error Resume Next

        ReDim Safe(0)
        With Safe(0)
            .a_Cross_xFrom = 0
            .b_Cross_xTo = 0
            .c_Max_yValue = 0
        End With
        Return Safe
    End Function


    'maximum amplitude and RMS level get
    Public Sub fnVolMaxAmpRmsGet(ByRef srcSamples() As Short, _
    Optional ByVal uChannels As udtLxR = udtLxR.b_BothSides, _
    Optional ByRef dblMaxAmplitude As Double = 0, _
    Optional ByRef dblRms As Double = 0)
        ' Reads each selected sample through TableSquare and keeps the sum, the count and the
        ' largest of the positive table values. It reports the square roots of the largest value
        ' and of sum / count through the ByRef arguments.
        On Error GoTo InputProblem

        Dim iChStart As Integer 'loop variables
        Dim iChIncBy As Integer '1-mono, 2-stereo
        Dim iUboundLoop As Integer
        Dim iSample As Integer
        Dim dblSquare As Double
        Dim dblSum As Double
        Dim lngCount As Integer

        ' A Nothing array exits before the outputs are reset, leaving the caller's values as they
        ' were. A TableSquare that is not ready sets both outputs to 0 through InputProblem.
        If srcSamples Is Nothing Then Exit Sub
        If Not fnIsReadyTableSquare() Then GoTo InputProblem

        dblMaxAmplitude = 0
        dblRms = 0

        dblSquare = 0
        dblSum = 0
        lngCount = 0

        iChStart = 0
        iUboundLoop = UBound(srcSamples)
        iChIncBy = 1
        ' Any selector other than both sides or left is treated as the right channel, starting at
        ' index 1.
        If uChannels <> udtLxR.b_BothSides Then
            iChIncBy = 2
            If uChannels = udtLxR.a_LeftOnly Then
                iUboundLoop = UBound(srcSamples) - 1
            Else
                iChStart = 1
            End If
        End If

        iSample = 0
        For iSample = iChStart To iUboundLoop Step iChIncBy
            dblSquare = TableSquare(srcSamples(iSample) + 32768)
            ' Table values of 0 are left out of both the sum and the count, so the RMS covers only
            ' samples with a positive table value. Example: table values 4, 0 and 16 give a sum of
            ' 20 over 2 entries, so dblRms = sqrt(10) ≈ 3.16 and dblMaxAmplitude = 4.
            If dblSquare > 0 Then
                dblSum = dblSum + dblSquare
                lngCount = lngCount + 1
                If dblSquare > dblMaxAmplitude Then dblMaxAmplitude = dblSquare
            End If
        Next iSample

        If dblMaxAmplitude > 0 Then dblMaxAmplitude = Math.Sqrt(dblMaxAmplitude)
        If lngCount > 0 Then dblRms = Math.Sqrt(dblSum / lngCount)
        Exit Sub

' Any runtime error sets both results to 0.
InputProblem:
        On Error Resume Next
        dblMaxAmplitude = 0
        dblRms = 0
    End Sub

End Module
