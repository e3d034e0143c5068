Option Strict Off
Option Explicit On

Imports System
Imports System.Runtime.InteropServices

Partial Module modWaveEffects7

#Region "Clippers & Limiters"

    ''' <summary>
    ''' Returns a new interleaved stereo buffer (even indices left, odd right). Within each hump
    ''' that exceeds the limits, the hump is scaled down as a whole. Samples before the first zero
    ''' crossing and after the last one on each processed channel come back as zero.
    ''' </summary>
    Public Function fnVolumeLimit(ByRef srcSamples() As Short, Optional ByVal dblCeiling As Double = 1.0, Optional ByVal uChannels As udtLxR = modWaveEffects7.udtLxR.b_BothSides) As Short()

        'Limits sample max values to the supplied ceiling volume

        On Error GoTo skipAll

        Dim srOutput() As Short
        Dim shtCeiling As Short
        Dim shtFloor As Short
        Dim x As Integer
        Dim y As Integer

        Dim dblHeadroom As Double

        Dim shtLowest As Short
        Dim shtHighest As Short

        Dim l As Integer
        Dim m As Integer

        Dim dblRatio As Double
        Dim dblRandMin As Double
        Dim dblRandSpan As Double

        'always copy samples
        ReDim srOutput(UBound(srcSamples))
        Buffer.BlockCopy(srcSamples, 0, srOutput, 0, Buffer.ByteLength(srcSamples))

        'calculate min and max limits
        dblHeadroom = 0.96875
        If dblHeadroom > 0.96875 Then dblHeadroom = 0.96875
        ' Example: with dblCeiling 1.0 the ceiling is 32767 * 0.96875 = 31743.03, stored as 31743,
        ' and the floor is -31744. A dblCeiling above about 1.032 pushes either limit outside the
        ' Short range. The resulting overflow error jumps to skipAll, which returns the input
        ' unchanged.
        shtCeiling = Short.MaxValue * dblHeadroom * dblCeiling
        shtFloor = Short.MinValue * dblHeadroom * dblCeiling

        'create two sheets of randomization for our low and high levels
        dblRandMin = 253.0 / 255.0
        If dblRandMin < 252.0 / 255.0 Then dblRandMin = 252.0 / 255.0
        If dblRandMin > 254.0 / 255.0 Then dblRandMin = 254.0 / 255.0
        ' Rnd() is in [0, 1), so the random factor is in [253/255, 1), about 0.99216 up to just
        ' under 1. Rescaled humps therefore land up to 0.8% below the limit and never above it.
        dblRandSpan = 1.0 - dblRandMin

        Select Case uChannels

            Case modWaveEffects7.udtLxR.a_LeftOnly
                'do high
                l = -1
                ' Finds the index just after the first sign change on the left (even) channel.
                ' Zero counts as positive. The bound UBound - 3 keeps x + 2 on an even index at or
                ' below UBound - 1, which assumes an even-length interleaved buffer.
                For x = 0 To UBound(srOutput) - 3 Step 2
                    If srOutput(x) < 0 Then
                        If srOutput(x + 2) > -1 Then
                            l = x + 2
                            Exit For
                        End If
                    ElseIf srOutput(x) > -1 Then
                        If srOutput(x + 2) < 0 Then
                            l = x + 2
                            Exit For
                        End If
                    End If
                Next x

                If l < 0 Then GoTo skipSpecial

                'special i hate this
                If l >= 2 Then
                    ' Samples before the first crossing form a partial hump whose start is
                    ' unknown. They are silenced rather than limited.
                    For x = 0 To l - 2 Step 2
                        srOutput(x) = 0
                    Next x
                End If

                'do our volume limit process on both sides
                m = l

                ' Each hump runs from m to y, the last sample before a sign change. l is reused as
                ' the inner index; this is harmless because the outer For already evaluated its
                ' start.
                For x = l To UBound(srOutput) - 3 Step 2

                    If srOutput(x) < 0 Then

                        If srOutput(x + 2) > -1 Then
                            'lookahead one hump

                            'found one! store it as the end of current hump
                            y = x

                            'get the lowest volume across this hump
                            shtLowest = 0

                            ' shtLowest starts at 0, so a negative hump's minimum is never above
                            ' 0. Only humps reaching below shtFloor are touched.
                            For l = m To y Step 2

                                If srOutput(l) < shtLowest Then shtLowest = srOutput(l)

                            Next l

                            'rescale the lowest volume in one pass
                            If shtLowest < shtFloor Then

                                ' Both values are negative here, so the ratio is positive and
                                ' below 1. The division cannot hit zero because shtLowest is
                                ' already below shtFloor.
                                dblRatio = shtFloor / shtLowest

                                'Do some randomization here to give the FCC more of a natural feel
                                'we are going to do this by adjusting the ratio between 254/256 and 1
                                dblRatio *= dblRandMin + (dblRandSpan * Rnd())

                                For l = m To y Step 2

                                    ' The whole hump is scaled by one factor, so its shape is kept
                                    ' rather than flattened. A factor below 1 cannot push a Short
                                    ' out of range.
                                    srOutput(l) = dblRatio * srOutput(l)

                                Next l

                            End If

                            ' The next hump starts at the first sample past the sign change.
                            m = y + 2

                        End If

                    ElseIf srOutput(x) > -1 Then

                        If srOutput(x + 2) < 0 Then
                            'lookahead one hump

                            'found one! store it as the end of current hump
                            y = x

                            'get the highest volume across this hump
                            shtHighest = -1

                            ' shtHighest starts at -1; every sample of a positive hump is at
                            ' least 0, so the true maximum always replaces it.
                            For l = m To y Step 2

                                If srOutput(l) > shtHighest Then shtHighest = srOutput(l)

                            Next l

                            'rescale the highest volume in one pass
                            If shtHighest > shtCeiling Then

                                ' Example: a hump peaking at 32000 against a ceiling of 31743
                                ' gives a ratio of 0.99197. After the random factor the new peak
                                ' lies between about 31494 and 31743.
                                dblRatio = shtCeiling / shtHighest

                                'Do some randomization here to give the FCC more of a natural feel
                                'we are going to do this by adjusting the ratio between 254/256 and 1
                                dblRatio *= dblRandMin + (dblRandSpan * Rnd())

                                For l = m To y Step 2

                                    srOutput(l) = dblRatio * srOutput(l)

                                Next l

                            End If

                            m = y + 2

                        End If

                    End If
                Next x

                'do special for remainder
                If m <= UBound(srOutput) - 1 Then
                    ' The last hump never reaches a closing sign change inside the buffer, so it
                    ' and anything after it are silenced.
                    For l = m To UBound(srOutput) - 1 Step 2
                        srOutput(l) = 0
                    Next l
                End If


            Case modWaveEffects7.udtLxR.b_BothSides

                'do high
                l = -1
                For x = 0 To UBound(srOutput) - 3 Step 2
                    If srOutput(x) < 0 Then
                        If srOutput(x + 2) > -1 Then
                            l = x + 2
                            Exit For
                        End If
                    ElseIf srOutput(x) > -1 Then
                        If srOutput(x + 2) < 0 Then
                            l = x + 2
                            Exit For
                        End If
                    End If
                Next x

                If l < 0 Then GoTo doLow

                'special i hate this
                If l >= 2 Then
                    For x = 0 To l - 2 Step 2
                        srOutput(x) = 0
                    Next x
                End If

                'do our volume limit process on both sides
                m = l

                For x = l To UBound(srOutput) - 3 Step 2

                    If srOutput(x) < 0 Then

                        If srOutput(x + 2) > -1 Then
                            'lookahead one hump

                            'found one! store it as the end of current hump
                            y = x

                            'get the lowest volume across this hump
                            shtLowest = 0

                            For l = m To y Step 2

                                If srOutput(l) < shtLowest Then shtLowest = srOutput(l)

                            Next l

                            'rescale the lowest volume in one pass
                            If shtLowest < shtFloor Then

                                dblRatio = shtFloor / shtLowest

                                'Do some randomization here to give the FCC more of a natural feel
                                'we are going to do this by adjusting the ratio between 254/256 and 1
                                dblRatio *= dblRandMin + (dblRandSpan * Rnd())

                                For l = m To y Step 2

                                    srOutput(l) = dblRatio * srOutput(l)

                                Next l

                            End If

                            m = y + 2

                        End If

                    ElseIf srOutput(x) > -1 Then

                        If srOutput(x + 2) < 0 Then
                            'lookahead one hump

                            'found one! store it as the end of current hump
                            y = x

                            'get the highest volume across this hump
                            shtHighest = -1

                            For l = m To y Step 2

                                If srOutput(l) > shtHighest Then shtHighest = srOutput(l)

                            Next l

                            'rescale the highest volume in one pass
                            If shtHighest > shtCeiling Then

                                dblRatio = shtCeiling / shtHighest

                                'Do some randomization here to give the FCC more of a natural feel
                                'we are going to do this by adjusting the ratio between 254/256 and 1
                                dblRatio *= dblRandMin + (dblRandSpan * Rnd())

                                For l = m To y Step 2

                                    srOutput(l) = dblRatio * srOutput(l)

                                Next l

                            End If

                            m = y + 2

                        End If

                    End If
                Next x

                'do special for remainder
                If m <= UBound(srOutput) - 1 Then
                    For l = m To UBound(srOutput) - 1 Step 2
                        srOutput(l) = 0
                    Next l
                End If

doLow:
                'do low next
                l = -1
                ' The right (odd) channel starts at 1. The bound UBound - 2 keeps x + 2 at or
                ' below UBound.
                For x = 1 To UBound(srOutput) - 2 Step 2
                    If srOutput(x) < 0 Then
                        If srOutput(x + 2) > -1 Then
                            l = x + 2
                            Exit For
                        End If
                    ElseIf srOutput(x) > -1 Then
                        If srOutput(x + 2) < 0 Then
                            l = x + 2
                            Exit For
                        End If
                    End If
                Next x

                If l < 0 Then Exit Select

                'special i hate this
                If l >= 3 Then
                    ' The test is 3 rather than 2 because odd indices begin at 1.
                    For x = 1 To l - 2 Step 2
                        srOutput(x) = 0
                    Next x
                End If

                'do our volume limit process on both sides
                m = l

                For x = l To UBound(srOutput) - 2 Step 2

                    If srOutput(x) < 0 Then

                        If srOutput(x + 2) > -1 Then
                            'lookahead one hump

                            'found one! store it as the end of current hump
                            y = x

                            'get the lowest volume across this hump
                            shtLowest = 0

                            For l = m To y Step 2

                                If srOutput(l) < shtLowest Then shtLowest = srOutput(l)

                            Next l

                            'rescale the lowest volume in one pass
                            If shtLowest < shtFloor Then

                                dblRatio = shtFloor / shtLowest

                                'Do some randomization here to give the FCC more of a natural feel
                                'we are going to do this by adjusting the ratio between 254/256 and 1
                                dblRatio *= dblRandMin + (dblRandSpan * Rnd())

                                For l = m To y Step 2

                                    srOutput(l) = dblRatio * srOutput(l)

                                Next l

                            End If

                            m = y + 2

                        End If

                    ElseIf srOutput(x) > -1 Then

                        If srOutput(x + 2) < 0 Then
                            'lookahead one hump

                            'found one! store it as the end of current hump
                            y = x

                            'get the highest volume across this hump
                            shtHighest = -1

                            For l = m To y Step 2

                                If srOutput(l) > shtHighest Then shtHighest = srOutput(l)

                            Next l

                            'rescale the highest volume in one pass
                            If shtHighest > shtCeiling Then

                                dblRatio = shtCeiling / shtHighest

                                'Do some randomization here to give the FCC more of a natural feel
                                'we are going to do this by adjusting the ratio between 254/256 and 1
                                dblRatio *= dblRandMin + (dblRandSpan * Rnd())

                                For l = m To y Step 2

                                    srOutput(l) = dblRatio * srOutput(l)

                                Next l

                            End If

                            m = y + 2

                        End If

                    End If
                Next x

                'do special for remainder
                If m <= UBound(srOutput) Then
                    For l = m To UBound(srOutput) Step 2
                        srOutput(l) = 0
                    Next l
                End If


            Case modWaveEffects7.udtLxR.c_RightOnly

                'do low next
                l = -1
                For x = 1 To UBound(srOutput) - 2 Step 2
                    If srOutput(x) < 0 Then
                        If srOutput(x + 2) > -1 Then
                            l = x + 2
                            Exit For
                        End If
                    ElseIf srOutput(x) > -1 Then
                        If srOutput(x + 2) < 0 Then
                            l = x + 2
                            Exit For
                        End If
                    End If
                Next x

                If l < 0 Then GoTo skipSpecial

                'special i hate this
                If l >= 3 Then
                    For x = 1 To l - 2 Step 2
                        srOutput(x) = 0
                    Next x
                End If

                'do our volume limit process on both sides
                m = l

                For x = l To UBound(srOutput) - 2 Step 2

                    If srOutput(x) < 0 Then

                        If srOutput(x + 2) > -1 Then
                            'lookahead one hump

                            'found one! store it as the end of current hump
                            y = x

                            'get the lowest volume across this hump
                            shtLowest = 0

                            For l = m To y Step 2

                                If srOutput(l) < shtLowest Then shtLowest = srOutput(l)

                            Next l

                            'rescale the lowest volume in one pass
                            If shtLowest < shtFloor Then

                                dblRatio = shtFloor / shtLowest

                                'Do some randomization here to give the FCC more of a natural feel
                                'we are going to do this by adjusting the ratio between 254/256 and 1
                                dblRatio *= dblRandMin + (dblRandSpan * Rnd())

                                For l = m To y Step 2

                                    srOutput(l) = dblRatio * srOutput(l)

                                Next l

                            End If

                            m = y + 2

                        End If

                    ElseIf srOutput(x) > -1 Then

                        If srOutput(x + 2) < 0 Then
                            'lookahead one hump

                            'found one! store it as the end of current hump
                            y = x

                            'get the highest volume across this hump
                            shtHighest = -1

                            For l = m To y Step 2

                                If srOutput(l) > shtHighest Then shtHighest = srOutput(l)

                            Next l

                            'rescale the highest volume in one pass
                            If shtHighest > shtCeiling Then

                                dblRatio = shtCeiling / shtHighest

                                'Do some randomization here to give the FCC more of a natural feel
                                'we are going to do this by adjusting the ratio between 254/256 and 1
                                dblRatio *= dblRandMin + (dblRandSpan * Rnd())

                                For l = m To y Step 2

                                    srOutput(l) = dblRatio * srOutput(l)

                                Next l

                            End If

                            m = y + 2

                        End If

                    End If
                Next x

                'do special for remainder
                If m <= UBound(srOutput) Then
                    For l = m To UBound(srOutput) Step 2
                        srOutput(l) = 0
                    Next l
                End If

            ' An unknown channel value returns an unchanged copy.
            Case Else
                GoTo skipAll

        End Select

        fnVolumeLimit = srOutput
        Exit Function

' skipSpecial has no code of its own and falls straight into skipAll. So when the selected
' channel has no sign change at all, the whole call returns an unaltered copy of the input. In
' b_BothSides such a channel is left as it is and the other one is still limited.
skipSpecial:
        ' ack!

skipAll: ' do this always
        On Error Resume Next
        Dim srNothing() As Short
        ReDim srNothing(0)
        ' A one-sample input (UBound 0) yields a single zero sample, not a copy. Otherwise the
        ' result is always a fresh copy, and srcSamples is never written despite ByRef.
        If UBound(srcSamples) > 0 Then
            ReDim srNothing(UBound(srcSamples))
            Buffer.BlockCopy(srcSamples, 0, srNothing, 0, Buffer.ByteLength(srcSamples))
        End If
        fnVolumeLimit = srNothing

    End Function

    ''' <summary>
    ''' Returns a copy. dblMaxLevel &lt;= 0 silences the selected channels. Values from 0 to below 1
    ''' rescale them by dblMaxLevel over the fnMaximumScan result. Values of 1.0 or more leave the
    ''' audio unchanged.
    ''' </summary>
    Public Function fnVolumeNormalize(ByRef srcSamples() As Short, Optional ByVal dblMaxLevel As Double = 1.0, Optional ByVal uChannels As udtLxR = modWaveEffects7.udtLxR.b_BothSides, Optional ByVal IsLimiter As Boolean = False) As Short()

        'Multiplies all sample values by dblMaxLevel so that max is the highest
        'sample found
        On Error GoTo skipAll

        Dim dblVolume As Double
        Dim dblNewVolume As Double
        Dim srTemp() As Short
        Dim x As Integer

        ReDim srTemp(UBound(srcSamples))
        Buffer.BlockCopy(srcSamples, 0, srTemp, 0, Buffer.ByteLength(srcSamples))

        'zero sides if necessary, ignoring all other logic mid branch
        If dblMaxLevel <= 0.0 Then

            Select Case uChannels

                Case modWaveEffects7.udtLxR.a_LeftOnly
                    For x = 0 To UBound(srTemp) - 1 Step 2
                        srTemp(x) = 0
                    Next x

                Case modWaveEffects7.udtLxR.b_BothSides
                    For x = 0 To UBound(srTemp)
                        srTemp(x) = 0
                    Next x

                Case modWaveEffects7.udtLxR.c_RightOnly
                    For x = 1 To UBound(srTemp) Step 2
                        srTemp(x) = 0
                    Next x

                Case Else
                    GoTo skipAll

            End Select

            ' Silencing bypasses the scaling step entirely.
            GoTo branchEnd


        End If

        'compress volume until max volume hits the roof/floor
        'note that maximum +ze is dblMaxLevel * 32767.0, negatives are -32768.0
        If dblMaxLevel < 1.0 Then

            dblVolume = fnMaximumScan(srTemp, uChannels)

            dblNewVolume = 1.0

            ' A zero or negative scan result keeps the gain at 1.0, which avoids dividing by zero
            ' on silence.
            If dblVolume > 0.0 Then
                ' Example: a scan result of 0.5 with dblMaxLevel 0.8 gives a gain of 1.6; a scan
                ' result of 0.9 gives about 0.889.
                dblNewVolume = dblMaxLevel / dblVolume
            End If

            If IsLimiter = True Then
                ' As a limiter the gain may only reduce. The 1.6 above becomes 1.0, and the <> 1.0
                ' test below then skips every sample.
                If dblNewVolume > 1.0 Then dblNewVolume = 1.0
            End If

            If dblNewVolume <> 1.0 Then

                Select Case uChannels

                    Case modWaveEffects7.udtLxR.a_LeftOnly
                        For x = 0 To UBound(srTemp) - 1 Step 2
                            srTemp(x) = dblNewVolume * srTemp(x)
                        Next x

                    Case modWaveEffects7.udtLxR.b_BothSides
                        For x = 0 To UBound(srTemp)
                            ' Under VB's default overflow checking, a gain above 1 that drives a
                            ' sample past the Short range raises an error. skipAll then returns
                            ' the unscaled input.
                            srTemp(x) = dblNewVolume * srTemp(x)
                        Next x

                    Case modWaveEffects7.udtLxR.c_RightOnly
                        For x = 1 To UBound(srTemp) Step 2
                            srTemp(x) = dblNewVolume * srTemp(x)
                        Next x

                    Case Else
                        GoTo skipAll

                End Select

            End If

        End If

branchEnd:
        fnVolumeNormalize = srTemp
        Exit Function

skipAll: ' do this always
        On Error Resume Next
        Dim srNothing() As Short
        ReDim srNothing(0)
        If UBound(srcSamples) > 0 Then
            ReDim srNothing(UBound(srcSamples))
            Buffer.BlockCopy(srcSamples, 0, srNothing, 0, Buffer.ByteLength(srcSamples))
        End If
        fnVolumeNormalize = srNothing

    End Function
#End Region

#Region "Harmonic Warmth"

    ''' <summary>
    ''' Returns a copy. The source is returned unchanged when each selected channel's first peak-scan
    ''' entry has f_yRms &lt;= 0, or when dblStrength is outside (0, 1]. RMS matching runs only when both
    ''' addHarmonicWarmth and bMatchRms are set.
    ''' </summary>
    Public Function fnVolumeClip(ByRef srcSamples() As Short, ByVal intSampleRate As Integer, Optional ByVal dblStrength As Double = 0.5, Optional ByVal uChannels As udtLxR = modWaveEffects7.udtLxR.b_BothSides, Optional ByVal addHarmonicWarmth As Boolean = False, Optional ByVal bMatchRms As Boolean = False) As Short()
        'clips all samples whose amplitude exceeds 1/3 of the largest peak's amplitude
        'all peaks that remain are then whittled down in theory, these samples are arbitrarilly
        'mangled but to dramatic effect.  The amount of modifications is controlled by the
        '0.0 - 1.0 dblStrength ratio.
        '
        'The dblStrength level of 0.0 - 1.0 is therefore 1.0 minus the ratio of audio that is desired to
        'be removed to the entire audio signal.
        '
        'Therefore 0.5 strength will result in the top 50% of the loudest volume peaks to be
        'clamped to the average bottom 50% peak's amplitude.
        On Error GoTo skipAll

        Dim dblAvgTopPeakRms_Left As Double
        Dim dblAvgTopPeakRms_Right As Double
        Dim dblAvgBottomPeakRms_Left As Double
        Dim dblAvgBottomPeakRms_Right As Double
        Dim dblRatio_Left As Double
        Dim dblRatio_Right As Double
        Dim dblGain As Double

        Dim srcReturn() As Short
        Dim srTemp() As Short
        Dim x As Integer
        Dim y As Integer

        'get averages for all clipped and unclipped samples
        Dim udtPeaksLeft() As udtPeak
        Dim udtPeaksRight() As udtPeak
        Dim lngPeakLen As Integer

        Dim dblStep As Double
        Dim shtVolume As Short

        udtPeaksLeft = fnPeakScan(srcSamples, intSampleRate, modWaveEffects7.udtChannelSelect.a_Only_Channel_Left, MaxSensibleRmsDb, False)
        udtPeaksRight = fnPeakScan(srcSamples, intSampleRate, modWaveEffects7.udtChannelSelect.b_Only_Channel_Right, MaxSensibleRmsDb, False)

        'use largest rms as our baseline here
        dblAvgTopPeakRms_Left = udtPeaksLeft(0).f_yRms
        dblAvgTopPeakRms_Right = udtPeaksRight(0).f_yRms

        ' Only the selected channels are checked, and the effect is skipped when all of them are
        ' silent; a silent channel that is processed has no peaks to clamp and stays as it is.
        If (dblAvgTopPeakRms_Left <= 0.0 Or uChannels = modWaveEffects7.udtLxR.c_RightOnly) And (dblAvgTopPeakRms_Right <= 0.0 Or uChannels = modWaveEffects7.udtLxR.a_LeftOnly) Then ' it would seem we are in silence
            ReDim srcReturn(UBound(srcSamples))
            Buffer.BlockCopy(srcSamples, 0, srcReturn, 0, Buffer.ByteLength(srcSamples))
            fnVolumeClip = srcReturn
            Exit Function
        End If

        dblAvgBottomPeakRms_Left = 0.0
        dblAvgBottomPeakRms_Right = 0.0
        shtVolume = 0

        dblStep = 0
        dblRatio_Left = 0.0
        dblRatio_Right = 0.0
        dblGain = 0.0

        'prepare our output array
        ReDim srcReturn(UBound(srcSamples))
        Buffer.BlockCopy(srcSamples, 0, srcReturn, 0, Buffer.ByteLength(srcSamples))

        'make sure a real strength is passed
        If dblStrength <= 0.0 Then GoTo branchEnd
        If dblStrength > 1.0 Then GoTo branchEnd     ' this would entirely clip and destroy the audio

        'Populate the target average peak level by weighting the
        'highest peaks and least peaks by the strength of the algorithm
        dblGain = 1 - dblStrength

        Dim dblNewVolume As Double

        'Now modify the array
        ' L channel
        If uChannels = modWaveEffects7.udtLxR.a_LeftOnly Or uChannels = modWaveEffects7.udtLxR.b_BothSides Then

            For y = 0 To UBound(udtPeaksLeft)

                ' Same-channel steps across the peak: a span of 20 indices gives 10. Spans of one
                ' step or less are left as they are.
                lngPeakLen = (udtPeaksLeft(y).b_xTo - udtPeaksLeft(y).a_xFrom) \ 2

                If lngPeakLen <= 0 Then GoTo nextPeakElem

                'get target volume
                shtVolume = 0

                'Note that we are using the average of our lowest peaks here to create arl least some friction

                If udtPeaksLeft(y).e_yStyle = modWaveEffects7.udtBumpStyle.b_PeakPos Then
                    ' shtVolume is a Short. If f_yRms times the scale leaves the Short range, the
                    ' error sends the whole call to skipAll.
                    shtVolume = System.Math.Round((udtPeaksLeft(y).f_yRms) * 32766.0)
                ElseIf udtPeaksLeft(y).e_yStyle = modWaveEffects7.udtBumpStyle.d_TroughNeg Then
                    shtVolume = System.Math.Round((udtPeaksLeft(y).f_yRms) * -32767.0)
                Else
                    shtVolume = 0
                End If

                ' Peaks of any other style, or peaks that round to zero, keep their source
                ' samples.
                If shtVolume = 0 Then GoTo nextPeakElem

                If addHarmonicWarmth = True Then
                    'ramps are rendered so that direction is the source of success
                    If udtPeaksLeft(y).e_yStyle = modWaveEffects7.udtBumpStyle.b_PeakPos Then

                        dblNewVolume = shtVolume
                        ' Ramp example: V = 20000 and lngPeakLen = 10 give a step of 2000. The
                        ' samples written are 20000, 19000, 18500, 18250 and so on, halving each
                        ' time and never dropping below 18000.
                        dblStep = dblNewVolume / lngPeakLen

                        For x = udtPeaksLeft(y).a_xFrom To udtPeaksLeft(y).b_xTo Step 2
                            'shtVolume gets truncated here
                            shtVolume = dblNewVolume
                            srcReturn(x) = shtVolume
                            dblStep /= 2.0
                            dblNewVolume -= dblStep
                        Next x

                    ElseIf udtPeaksLeft(y).e_yStyle = modWaveEffects7.udtBumpStyle.d_TroughNeg Then

                        dblNewVolume = shtVolume
                        ' V is negative here, so the step is positive. With V = -20000 the samples
                        ' go -20000, -19000, -18500 and so on toward -18000.
                        dblStep = -1.0 * (dblNewVolume / lngPeakLen)

                        ' The trough ramp is written backwards, so its largest magnitude sits at
                        ' b_xTo and decays toward a_xFrom.
                        For x = udtPeaksLeft(y).b_xTo To udtPeaksLeft(y).a_xFrom Step -2
                            'shtVolume gets truncated here
                            shtVolume = dblNewVolume
                            srcReturn(x) = shtVolume
                            dblStep /= 2.0
                            dblNewVolume += dblStep
                        Next x

                    End If
                Else
                    ' Step 2 keeps the parity of a_xFrom, so a_xFrom must be an index on this
                    ' channel for the clamp to stay on this side.
                    For x = udtPeaksLeft(y).a_xFrom To udtPeaksLeft(y).b_xTo Step 2 ' ignore right channel here
                        srcReturn(x) = shtVolume
                    Next x
                End If

nextPeakElem:
            Next y

            'put 100% gain back onto our new array
            For x = 0 To UBound(srcReturn) - 1 Step 2 ' again, ignore right channel
                ' Dry/wet blend. With strength 0.5, a clamped 20000 over a source 30000 gives
                ' 25000; strength 1.0 leaves only the clamped signal. Samples not inside any peak
                ' blend with themselves and stay unchanged.
                srcReturn(x) = System.Math.Round((srcReturn(x) * dblStrength) + (srcSamples(x) * dblGain))
            Next x

        End If

        ' r channel
        If uChannels = modWaveEffects7.udtLxR.b_BothSides Or uChannels = modWaveEffects7.udtLxR.c_RightOnly Then

            For y = 0 To UBound(udtPeaksRight)

                lngPeakLen = (udtPeaksRight(y).b_xTo - udtPeaksRight(y).a_xFrom) \ 2

                If lngPeakLen <= 0 Then GoTo nextRPeakElem

                'get target volume
                shtVolume = 0

                'Note that we are using the average of our lowest peaks here to create arl least some friction
                If udtPeaksRight(y).e_yStyle = modWaveEffects7.udtBumpStyle.b_PeakPos Then
                    shtVolume = System.Math.Round((udtPeaksRight(y).f_yRms) * 32766.0)
                ElseIf udtPeaksRight(y).e_yStyle = modWaveEffects7.udtBumpStyle.d_TroughNeg Then
                    shtVolume = System.Math.Round((udtPeaksRight(y).f_yRms) * -32767.0)
                Else
                    shtVolume = 0
                End If

                If shtVolume = 0 Then GoTo nextRPeakElem

                If addHarmonicWarmth = True Then
                    'ramps are rendered so that direction is the source of success
                    If udtPeaksRight(y).e_yStyle = modWaveEffects7.udtBumpStyle.b_PeakPos Then

                        dblNewVolume = shtVolume
                        dblStep = dblNewVolume / lngPeakLen

                        For x = udtPeaksRight(y).a_xFrom To udtPeaksRight(y).b_xTo Step 2
                            'shtVolume gets truncated here
                            shtVolume = dblNewVolume
                            srcReturn(x) = shtVolume
                            dblStep /= 2.0
                            dblNewVolume -= dblStep
                        Next x

                    ElseIf udtPeaksRight(y).e_yStyle = modWaveEffects7.udtBumpStyle.d_TroughNeg Then

                        dblNewVolume = shtVolume
                        dblStep = -1.0 * (dblNewVolume / lngPeakLen)

                        For x = udtPeaksRight(y).b_xTo To udtPeaksRight(y).a_xFrom Step -2
                            'shtVolume gets truncated here
                            shtVolume = dblNewVolume
                            srcReturn(x) = shtVolume
                            dblStep /= 2.0
                            dblNewVolume += dblStep
                        Next x

                    End If
                Else
                    For x = udtPeaksRight(y).a_xFrom To udtPeaksRight(y).b_xTo Step 2 ' ignore left channel here
                        srcReturn(x) = shtVolume
                    Next x
                End If

nextRPeakElem:
            Next y

            'put 100% gain back onto our new array
            For x = 1 To UBound(srcReturn) Step 2 ' again, ignore left channel
                srcReturn(x) = System.Math.Round((srcReturn(x) * dblStrength) + (srcSamples(x) * dblGain))
            Next x

        End If

        If addHarmonicWarmth Then

            ' if user wants this, match the rms of each channel of our clipped audio
            If bMatchRms Then

                'left channel only for this
                udtPeaksLeft = fnPeakScan(srcReturn, intSampleRate, modWaveEffects7.udtChannelSelect.a_Only_Channel_Left, MaxSensibleRmsDb, False)
                dblAvgBottomPeakRms_Left = udtPeaksLeft(0).f_yRms
                dblRatio_Left = 1.0

                If dblAvgBottomPeakRms_Left > 0.0 Then
                    ' Example: an original f_yRms of 0.4 against 0.32 after clipping gives a gain
                    ' of 1.25.
                    dblRatio_Left = dblAvgTopPeakRms_Left / dblAvgBottomPeakRms_Left
                    If dblRatio_Left <> 1.0 Then

                        'run this once on each channel rather than risk bouncing on
                        'the first channel
                        srTemp = fnVolumeChange(srcReturn, modWaveEffects7.udtLxR.a_LeftOnly, dblRatio_Left, True, False, False, MaxSensibleRmsDb)

                        'a is important here due to the fnVolumeChange param list
                        For x = 0 To UBound(srcReturn) - 1 Step 2
                            ' Only the left samples are copied back, so the right channel is
                            ' unaffected by this fnVolumeChange call.
                            srcReturn(x) = srTemp(x)
                        Next x

                    End If
                End If
            End If

            'right channel
            If bMatchRms Then

                ' The right rescan runs after the left samples were replaced. It reads only the
                ' right channel, so the left change does not affect it.
                udtPeaksRight = fnPeakScan(srcReturn, intSampleRate, modWaveEffects7.udtChannelSelect.b_Only_Channel_Right, MaxSensibleRmsDb, False)
                dblAvgBottomPeakRms_Right = udtPeaksRight(0).f_yRms
                dblRatio_Right = 1.0

                If dblAvgBottomPeakRms_Right > 0.0 Then
                    dblRatio_Right = dblAvgTopPeakRms_Right / dblAvgBottomPeakRms_Right
                    'only force level change if an accurate level change has occured
                    If dblRatio_Right <> 1.0 Then

                        'run this once on each channel rather than risk bouncing on
                        'the first channel
                        srTemp = fnVolumeChange(srcReturn, modWaveEffects7.udtLxR.c_RightOnly, dblRatio_Right, True, False, False, MaxSensibleRmsDb)

                        'b is important here due to the fnVolumeChange param list
                        For x = 1 To UBound(srcReturn) Step 2
                            srcReturn(x) = srTemp(x)
                        Next x

                    End If
                End If

            End If
        End If

branchEnd:
        fnVolumeClip = srcReturn
        Exit Function

skipAll: ' always do this
        On Error Resume Next
        Dim srUnchanged() As Short
        ReDim srUnchanged(0)
        If UBound(srcSamples) > 0 Then
            ReDim srUnchanged(UBound(srcSamples))
            Buffer.BlockCopy(srcSamples, 0, srUnchanged, 0, Buffer.ByteLength(srcSamples))
        End If
        fnVolumeClip = srUnchanged

    End Function

#End Region

End Module
