' Applies effects and mixes to interleaved 16-bit stereo sample arrays, where even indexes hold
' the left channel and odd indexes the right. The udtLxR argument picks which channel a pass
' touches. Each public function builds a new array and reads its input without changing it. Any
' run-time error or unknown channel value jumps to a label that returns a byte copy of the input,
' or a one-element zero array when the input has one element or none. fnHanning keeps its window
' in a module-level table that is reused across calls with the same frame count. The two private
' scanners work on one channel: the peakwise scan calls the wavewise scan and splits each wave it
' returns into a positive and a negative span.
Option Strict On
Option Explicit On

Imports System.Buffer
Imports System.Math
Imports System.Convert
Imports System.Array

Partial Module modWaveEffects7

    ''' <summary>
    ''' Window gains for fnHanning, one per frame, shared by every caller of the module and rebuilt
    ''' only when a call arrives with a different frame count.
    ''' </summary>
    Private TableHanner() As Double

    ''' <summary>
    ''' Multiplies the chosen channel or channels by a raised-cosine window that rises from 0 to 1
    ''' at the middle frame and falls back to 0. The three outer gains at each end are tapered
    ''' further. Frame n of the result uses table entry n, and samples of an unselected channel are
    ''' copied as they are.
    ''' </summary>
    Public Function fnHanning(ByRef srcSamples() As Short, _
           Optional ByVal uChannels As udtLxR = udtLxR.b_BothSides _
           ) As Short()

        On Error GoTo L1

        Dim NewBuffer() As Short
        Dim i As Integer, n As Integer
        Dim Size As Integer
        Dim twoPi As Double, cf As Double, pos As Double

        ' Size counts frames. An odd trailing element is not processed and stays 0 in the result,
        ' because the loops stop at UBound - 1.
        Size = (UBound(srcSamples) + 1) \ 2
        If Size < 1 Then GoTo L1
        If TableHanner Is Nothing Then ReDim TableHanner(0)
        If UBound(TableHanner) + 1 <> Size Then
            ReDim TableHanner(Size - 1)
            twoPi = 2 * PI
            cf = 1 / (UBound(TableHanner) + 1)
            pos = 0
            ' Example: Size 8 gives raw gains 0, 0.146, 0.5, 0.854, 1, 0.854, 0.5, 0.146 for pos =
            ' i/8, so the peak sits at frame Size/2.
            For i = 0 To UBound(TableHanner)
                TableHanner(i) = (1 - System.Math.Cos(twoPi * pos)) / 2
                pos += cf
            Next i
            ' The edges are forced down. The first and last gains become 0, the second and
            ' second-to-last are divided by 3, and the third and third-to-last are scaled by 2/3.
            ' For Size 8 this turns entries 1 and 6 into 0.049 and 0.167.
            TableHanner(0) = 0
            TableHanner(1) = TableHanner(1) / 3
            TableHanner(2) = TableHanner(2) * (2 / 3)
            TableHanner(UBound(TableHanner) - 2) = TableHanner(UBound(TableHanner) - 2) * (2 / 3)
            TableHanner(UBound(TableHanner) - 1) = TableHanner(UBound(TableHanner) - 1) / 3
            TableHanner(UBound(TableHanner)) = 0
        End If
        ReDim NewBuffer(UBound(srcSamples))

        Select Case uChannels
            Case udtLxR.a_LeftOnly
                i = 0
                For n = 0 To UBound(srcSamples) - 1 Step 2
                    ' Gains never exceed 1, so the product stays inside the Short range before
                    ' CShort rounds it.
                    NewBuffer(n) = CShort(srcSamples(n) * TableHanner(i))
                    NewBuffer(n + 1) = srcSamples(n + 1)
                    i += 1
                Next n
            Case udtLxR.b_BothSides
                i = 0
                For n = 0 To UBound(srcSamples) - 1 Step 2
                    NewBuffer(n) = CShort(srcSamples(n) * TableHanner(i))
                    NewBuffer(n + 1) = CShort(srcSamples(n + 1) * TableHanner(i))
                    i += 1
                Next n
            Case udtLxR.c_RightOnly
                i = 0
                For n = 0 To UBound(srcSamples) - 1 Step 2
                    NewBuffer(n) = srcSamples(n)
                    NewBuffer(n + 1) = CShort(srcSamples(n + 1) * TableHanner(i))
                    i += 1
                Next n
            Case Else : GoTo L1
        End Select
        Return NewBuffer
' Shared fallback: a byte-for-byte copy of the input, or a single zero sample when the input has
' one element or none.
L1:
        On Error Resume Next
        Dim NullBuffer(0) As Short
        If UBound(srcSamples) > 0 Then
            ReDim NullBuffer(UBound(srcSamples))
            BlockCopy(srcSamples, 0, NullBuffer, 0, ByteLength(srcSamples))
        End If
        Return NullBuffer
    End Function

    ''' <summary>
    ''' Fades in the start of the chosen channel or channels with half a cosine cycle. Each faded
    ''' sample is halved with integer division and multiplied by 1 - cos(2π·phase), which climbs
    ''' from 0 toward 2 as phase goes from 0 toward 0.5. dblPercent sets the span as a share of the
    ''' frame count, and samples past the span are copied unchanged.
    ''' </summary>
    Public Function fnFadeIn(ByRef srcSamples() As Short, _
           Optional ByVal uChannels As udtLxR = udtLxR.b_BothSides, _
           Optional ByVal dblPercent As Double = 0 _
           ) As Short()

        On Error GoTo L1

        Dim FX_Fade_MinimumPercent As Double = 1 / 24
        Dim pulse As Double, pulse_step As Double, volume As Double, phase As Double
        Dim NewBuffer() As Short, NullBuffer() As Short
        Dim i As Integer
        Dim SampleRibbon As Integer = 0
        Dim SampleRibbonEnd As Integer, SampleRibbonLength As Integer
        Dim SampleBufferMonoLength = (UBound(srcSamples) + 1) \ 2

        ' SampleRibbonLength is counted in elements (twice the frames) but capped at the frame
        ' count, so the fade covers at most half the frames. With 1000 frames, dblPercent 0.25
        ' fades 250 frames, and any value of 0.5 or more fades 500.
        SampleRibbonLength = CInt(Round(SampleBufferMonoLength * dblPercent * 2, 0))
        ' A zero or negative percent falls back to 1/24. With 1000 frames that is Round(83.33) =
        ' 83 elements and an end of 82, so the loop runs i = 0, 2, ..., 80 (41 frames) and phase
        ' stops near 40/83 = 0.48, where volume is about 1.99.
        If SampleRibbonLength <= 0 Then SampleRibbonLength = CInt(Round(SampleBufferMonoLength * FX_Fade_MinimumPercent * 2, 0))
        If SampleRibbonLength > SampleBufferMonoLength Then SampleRibbonLength = SampleBufferMonoLength

        SampleRibbonEnd = SampleRibbon + SampleRibbonLength - 1

        pulse = 2 * PI
        ' pulse_step is 1 / length while the loop visits about length / 2 frames, which is why
        ' phase stops just short of 0.5.
        pulse_step = 1 / SampleRibbonLength
        phase = 0
        volume = 0

        ReDim NewBuffer(UBound(srcSamples))
        BlockCopy(srcSamples, 0, NewBuffer, 0, ByteLength(srcSamples))

        Select Case uChannels
            Case udtLxR.a_LeftOnly
                For i = SampleRibbon To SampleRibbonEnd - 1 Step 2
                    ' volume is computed before phase advances, so the first faded frame gets 0.
                    volume = (-Cos(pulse * phase) + 1)
                    phase = phase + pulse_step
                    NewBuffer(i) = CShort(((NewBuffer(i) \ 2) * volume))
                Next i
                ' After the ramp, the channel's first sample is forced to 0 and the next sample of
                ' the same channel, two elements on, is cut to a third. These fixed indexes need a
                ' buffer long enough to hold them; otherwise the error path returns a copy.
                i = 0
                NewBuffer(i) = CShort(0)
                NewBuffer(i + 2) = CShort(NewBuffer(i + 2) / 3)

            Case udtLxR.b_BothSides
                For i = SampleRibbon To SampleRibbonEnd - 1 Step 2
                    volume = (-Cos(pulse * phase) + 1)
                    phase = phase + pulse_step
                    NewBuffer(i) = CShort(((NewBuffer(i) \ 2) * volume))
                    NewBuffer(i + 1) = CShort(((NewBuffer(i + 1) \ 2) * volume))
                Next i
                i = 0
                NewBuffer(i) = CShort(0)
                NewBuffer(i + 1) = CShort(0)
                NewBuffer(i + 2) = CShort(NewBuffer(i + 2) / 3)
                NewBuffer(i + 3) = CShort(NewBuffer(i + 3) / 3)

            Case udtLxR.c_RightOnly
                ' The right channel runs on odd indexes from 1 to SampleRibbonEnd, covering the
                ' same number of frames as the left loop.
                For i = SampleRibbon + 1 To SampleRibbonEnd Step 2
                    volume = (-Cos(pulse * phase) + 1)
                    phase = phase + pulse_step
                    NewBuffer(i) = CShort(((NewBuffer(i) \ 2) * volume))
                Next i
                i = 1
                NewBuffer(i) = CShort(0)
                NewBuffer(i + 2) = CShort(NewBuffer(i + 2) / 3)

            Case Else : GoTo L1
        End Select

        Return NewBuffer
L1:
        On Error Resume Next
        ReDim NullBuffer(0)
        If UBound(srcSamples) > 0 Then
            ReDim NullBuffer(UBound(srcSamples))
            BlockCopy(srcSamples, 0, NullBuffer, 0, ByteLength(srcSamples))
        End If
        Return NullBuffer
    End Function

    ''' <summary>
    ''' Mirrors fnFadeIn at the end of the buffer. phase starts at 0.5, so the first faded sample
    ''' gets volume 2 (its halved value doubled back) and the gain falls toward 0 at the last frame.
    ''' The default span is 1/6 of the frames, and the indexing expects an even element count so
    ''' that UBound - 1 is the last left sample.
    ''' </summary>
    Public Function fnFadeOut(ByRef srcSamples() As Short, _
           Optional ByVal uChannels As udtLxR = udtLxR.b_BothSides, _
           Optional ByVal dblPercent As Double = 0 _
           ) As Short()

        On Error GoTo L1

        Dim FX_Fade_MinimumPercent As Double = 1 / 6
        Dim pulse As Double, pulse_step As Double, volume As Double, phase As Double
        Dim NewBuffer() As Short, NullBuffer() As Short
        Dim i As Integer
        ' SampleRibbon is the last left-channel index. The ramp ends there and starts at
        ' SampleRibbonEnd.
        Dim SampleRibbon As Integer = UBound(srcSamples) - 1
        Dim SampleRibbonEnd As Integer, SampleRibbonLength As Integer
        Dim SampleBufferMonoLength = (UBound(srcSamples) + 1) \ 2

        SampleRibbonLength = CInt(Round(SampleBufferMonoLength * dblPercent * 2, 0))
        If SampleRibbonLength <= 0 Then SampleRibbonLength = CInt(Round(SampleBufferMonoLength * FX_Fade_MinimumPercent * 2, 0))
        If SampleRibbonLength > SampleBufferMonoLength Then SampleRibbonLength = SampleBufferMonoLength

        ' An odd length is taken down to even, so the loops start on the channel they fade.
        SampleRibbonEnd = SampleRibbon - (SampleRibbonLength \ 2) * 2 + 2

        pulse = 2 * PI
        pulse_step = 1 / SampleRibbonLength
        ' Example: with 2000 elements and dblPercent 0, the length is Round(333.33) = 333 and
        ' SampleRibbonEnd = 1998 - 332 + 2 = 1668. The left loop then covers i = 1668 to 1996 (165
        ' frames), and phase ends near 0.5 + 164/333 = 0.99, where volume is about 0.001.
        phase = 0.5
        volume = 0

        ReDim NewBuffer(UBound(srcSamples))
        BlockCopy(srcSamples, 0, NewBuffer, 0, ByteLength(srcSamples))

        Select Case uChannels
            Case udtLxR.a_LeftOnly
                For i = SampleRibbonEnd To SampleRibbon - 1 Step 2
                    volume = (-Cos(pulse * phase) + 1)
                    phase = phase + pulse_step
                    NewBuffer(i) = CShort(((NewBuffer(i) \ 2) * volume))
                Next i
                ' The last sample of each faded channel is then zeroed, and the previous sample of
                ' the same channel is cut to a third.
                i = UBound(NewBuffer) - 1
                NewBuffer(i) = CShort(0)
                NewBuffer(i - 2) = CShort(NewBuffer(i - 2) / 3)

            Case udtLxR.b_BothSides
                For i = SampleRibbonEnd To SampleRibbon - 1 Step 2
                    volume = (-Cos(pulse * phase) + 1)
                    phase = phase + pulse_step
                    NewBuffer(i) = CShort(((NewBuffer(i) \ 2) * volume))
                    NewBuffer(i + 1) = CShort(((NewBuffer(i + 1) \ 2) * volume))
                Next i
                i = UBound(NewBuffer)
                NewBuffer(i) = CShort(0)
                NewBuffer(i - 1) = CShort(0)
                NewBuffer(i - 2) = CShort(NewBuffer(i - 2) / 3)
                NewBuffer(i - 3) = CShort(NewBuffer(i - 3) / 3)

            Case udtLxR.c_RightOnly
                For i = SampleRibbonEnd + 1 To SampleRibbon Step 2
                    volume = (-Cos(pulse * phase) + 1)
                    phase = phase + pulse_step
                    NewBuffer(i) = CShort(((NewBuffer(i) \ 2) * volume))
                Next i
                i = UBound(NewBuffer)
                NewBuffer(i) = CShort(0)
                NewBuffer(i - 2) = CShort(NewBuffer(i - 2) / 3)

            Case Else : GoTo L1
        End Select

        Return NewBuffer
L1:
        On Error Resume Next
        ReDim NullBuffer(0)
        If UBound(srcSamples) > 0 Then
            ReDim NullBuffer(UBound(srcSamples))
            BlockCopy(srcSamples, 0, NullBuffer, 0, ByteLength(srcSamples))
        End If
        Return NullBuffer
    End Function

    ''' <summary>
    ''' Builds a buffer as long as the shorter input, taking the selected channel or channels from
    ''' srcSamplesSrc and the other channel from srcSamplesDst. For b_BothSides the result is the
    ''' first iTarget + 1 samples of the source. In the single-channel cases an odd shorter length
    ''' leaves the last element 0, because the pair loops stop at iTarget - 1. An empty input goes
    ''' to the fallback, which copies srcSamplesDst.
    ''' </summary>
    Public Function fnCloneChannels(ByRef srcSamplesSrc() As Short, _
           ByRef srcSamplesDst() As Short, _
           Optional ByVal uChannels As udtLxR = udtLxR.b_BothSides _
           ) As Short()

        On Error GoTo L1

        Dim i As Integer = 0
        Dim iTarget As Integer = UBound(srcSamplesDst)
        Dim NewBuffer() As Short, NullBuffer() As Short

        If UBound(srcSamplesSrc) < iTarget Then iTarget = UBound(srcSamplesSrc)
        If iTarget < 0 Then GoTo L1

        ReDim NewBuffer(iTarget)

        Select Case uChannels
            Case udtLxR.a_LeftOnly
                For i = 0 To iTarget - 1 Step 2
                    NewBuffer(i) = srcSamplesSrc(i)
                    NewBuffer(i + 1) = srcSamplesDst(i + 1)
                Next i
            Case udtLxR.b_BothSides
                For i = 0 To iTarget
                    NewBuffer(i) = srcSamplesSrc(i)
                Next i
            Case udtLxR.c_RightOnly
                For i = 0 To iTarget - 1 Step 2
                    NewBuffer(i) = srcSamplesDst(i)
                    NewBuffer(i + 1) = srcSamplesSrc(i + 1)
                Next i
            Case Else : GoTo L1
        End Select

        Return NewBuffer
L1:
        On Error Resume Next
        ReDim NullBuffer(0)
        If UBound(srcSamplesDst) > 0 Then
            ReDim NullBuffer(UBound(srcSamplesDst))
            BlockCopy(srcSamplesDst, 0, NullBuffer, 0, ByteLength(srcSamplesDst))
        End If
        Return NullBuffer
    End Function

    ''' <summary>
    ''' Scales A by dblPercentA and B by dblPercentB, adds them sample by sample and clips each sum
    ''' to smpLowerBound16..smpUpperBound16. Both inputs must have the same frame count, or the
    ''' fallback returns a copy of A. In the single-channel modes the other channel of the result is
    ''' set to 0, not copied.
    ''' </summary>
    Public Function fnMixSamples(ByRef srcSamplesA() As Short, _
           ByRef srcSamplesB() As Short, _
           Optional ByVal uChannels As udtLxR = udtLxR.b_BothSides, _
           Optional ByVal dblPercentA As Double = 1.0, _
           Optional ByVal dblPercentB As Double = 1.0 _
           ) As Short()

        On Error GoTo L1

        Dim NewBuffer() As Short, NullBuffer() As Short
        Dim i As Integer
        Dim SampleBufferMonoLengthA = (UBound(srcSamplesA) + 1) \ 2
        Dim SampleBufferMonoLengthB = (UBound(srcSamplesB) + 1) \ 2

        If SampleBufferMonoLengthA <> SampleBufferMonoLengthB Then GoTo L1

        ' Gains are clamped to 0..1 before the 0.999 trim below.
        If dblPercentA < 0 Then dblPercentA = 0
        If dblPercentA > 1 Then dblPercentA = 1
        If dblPercentB < 0 Then dblPercentB = 0
        If dblPercentB > 1 Then dblPercentB = 1

        ' Even with both gains at 1, two full-scale samples sum to about 65468, so each sum is
        ' clipped to the Short range.
        dblPercentA = 0.999 * dblPercentA
        dblPercentB = 0.999 * dblPercentB

        Dim aVolumeBuffer(0) As Short, bVolumeBuffer(0) As Short, bUseBuffer As Boolean = False

        ' Above 131070 frames, two 65536-entry tables of pre-scaled values replace the per-sample
        ' multiply and Round. The index is sample + 32768, so -32768 maps to entry 0, which with
        ' gain 1 (0.999 after trimming) holds Round(-32735.232) = -32735.
        If SampleBufferMonoLengthA > 131070 Then
            ReDim aVolumeBuffer(65535)
            ReDim bVolumeBuffer(65535)
            For i = 0 To 65535
                aVolumeBuffer(i) = CShort(Round((i - 32768.0) * dblPercentA))
                bVolumeBuffer(i) = CShort(Round((i - 32768.0) * dblPercentB))
            Next i
            bUseBuffer = True
        End If

        ReDim NewBuffer(UBound(srcSamplesA))

        Select Case uChannels
            Case udtLxR.a_LeftOnly
                If bUseBuffer Then
                    For i = 0 To UBound(srcSamplesA) - 1 Step 2
                        ' CInt widens the first term so the addition happens in Integer. The sum
                        ' can then pass the Short range before the clip instead of overflowing.
                        NewBuffer(i) = CShort(Max(smpLowerBound16, Min(smpUpperBound16, CInt(aVolumeBuffer(srcSamplesA(i) + 32768)) + bVolumeBuffer(srcSamplesB(i) + 32768))))
                        NewBuffer(i + 1) = 0
                    Next i
                Else
                    For i = 0 To UBound(srcSamplesA) - 1 Step 2
                        NewBuffer(i) = CShort(Max(smpLowerBound16, Min(smpUpperBound16, Round(srcSamplesA(i) * dblPercentA + srcSamplesB(i) * dblPercentB))))
                        NewBuffer(i + 1) = 0
                    Next i
                End If
            Case udtLxR.b_BothSides
                If bUseBuffer Then
                    For i = 0 To UBound(srcSamplesA)
                        NewBuffer(i) = CShort(Max(smpLowerBound16, Min(smpUpperBound16, CInt(aVolumeBuffer(srcSamplesA(i) + 32768)) + bVolumeBuffer(srcSamplesB(i) + 32768))))
                    Next i
                Else
                    For i = 0 To UBound(srcSamplesA)
                        NewBuffer(i) = CShort(Max(smpLowerBound16, Min(smpUpperBound16, Round(srcSamplesA(i) * dblPercentA + srcSamplesB(i) * dblPercentB))))
                    Next i
                End If
            Case udtLxR.c_RightOnly
                If bUseBuffer Then
                    For i = 1 To UBound(srcSamplesA) Step 2
                        NewBuffer(i - 1) = 0
                        NewBuffer(i) = CShort(Max(smpLowerBound16, Min(smpUpperBound16, CInt(aVolumeBuffer(srcSamplesA(i) + 32768)) + bVolumeBuffer(srcSamplesB(i) + 32768))))
                    Next i
                Else
                    For i = 1 To UBound(srcSamplesA) Step 2
                        NewBuffer(i - 1) = 0
                        NewBuffer(i) = CShort(Max(smpLowerBound16, Min(smpUpperBound16, Round(srcSamplesA(i) * dblPercentA + srcSamplesB(i) * dblPercentB))))
                    Next i
                End If
            Case Else : GoTo L1
        End Select

        Return NewBuffer
L1:
        On Error Resume Next
        ReDim NullBuffer(0)
        If UBound(srcSamplesA) > 0 Then
            ReDim NullBuffer(UBound(srcSamplesA))
            BlockCopy(srcSamplesA, 0, NullBuffer, 0, ByteLength(srcSamplesA))
        End If
        Return NullBuffer
    End Function

    ''' <summary>
    ''' Turns each stereo frame into mono by writing the average of its two samples into both
    ''' channels. Each sample is halved with integer division before adding, which keeps the sum
    ''' within Short but drops remainders: 32767 and 32767 give 32766, and 3 and 3 give 2. A
    ''' trailing odd element is copied unchanged.
    ''' </summary>
    Public Function fnMixdown(ByRef srcSamples() As Short) As Short()

        On Error GoTo L0
        Dim NewBuffer() As Short = New Short(UBound(srcSamples)) {}
        BlockCopy(srcSamples, 0, NewBuffer, 0, ByteLength(srcSamples))
        For i As Integer = 0 To UBound(NewBuffer) - 1 Step 2
            NewBuffer(i) = CShort(NewBuffer(i) \ 2 + NewBuffer(i + 1) \ 2)
            NewBuffer(i + 1) = NewBuffer(i)
        Next
        Return NewBuffer
L0:
        On Error Resume Next
        Dim NullBuffer(0) As Short
        If UBound(srcSamples) > 0 Then
            ReDim NullBuffer(UBound(srcSamples))
            BlockCopy(srcSamples, 0, NullBuffer, 0, ByteLength(srcSamples))
        End If
        Return NullBuffer
    End Function

    ''' <summary>
    ''' Splits one channel into whole waves bounded by upward zero crossings and records each wave's
    ''' span and peaks. A crossing at same-channel index i needs the sample two elements back to be
    ''' negative, sample i to be zero or more, and the next one to be positive. Each wave runs from
    ''' one crossing to two elements before the next, so the stretch after the last crossing is
    ''' dropped. With fewer than two waves that have a non-zero peak, the result is one entry
    ''' spanning the whole buffer with zero amplitudes.
    ''' </summary>
    Private Function fnCrossingsWavewise(ByRef srcSamples() As Short, _
            Optional ByVal uSelectedSide As udtChannelSelect = udtChannelSelect.a_Only_Channel_Left _
            ) As udtCrossingXY()

        On Error GoTo L1

        Dim start As Integer, final As Integer
        Dim i As Integer, count As Integer
        ' Holds one slot per frame plus one, enough for a crossing at every possible index.
        Dim crossings_g() As udtCrossingXY = New udtCrossingXY((UBound(srcSamples) + 1) \ 2) {}
        Dim crossings_r() As udtCrossingXY
        ' These locals hide System.Math.Max, Min and Abs inside this function.
        Dim Max As Double, Min As Double, abs As Double

        Select Case uSelectedSide
            Case udtChannelSelect.a_Only_Channel_Left
                start = 0
                final = UBound(srcSamples) - 1
            Case udtChannelSelect.b_Only_Channel_Right
                start = 1
                final = UBound(srcSamples)
            Case Else : GoTo L1
        End Select

        If start >= final Then GoTo L1

        'Get start of first wave
        For i = start + 2 To final - 2 Step 2
            ' a_Index_From is overwritten on every pass. When no crossing exists it ends at the
            ' last index tried, and the check below sends execution to the fallback.
            crossings_g(0).a_IndexAmp.a_Index_From = i
            If srcSamples(i - 2) < 0 Then
                If srcSamples(i) >= 0 Then
                    If srcSamples(i + 2) > 0 Then Exit For
                End If
            End If
        Next i
        If crossings_g(0).a_IndexAmp.a_Index_From + 2 >= final - 2 Then GoTo L1

        'Does the samples contain any other waves?
        count = 0
        ' Later crossings go into slots 1 onward, and count ends as the index of the last one
        ' found.
        For i = crossings_g(0).a_IndexAmp.a_Index_From + 2 To final - 2 Step 2
            If srcSamples(i - 2) < 0 Then
                If srcSamples(i) >= 0 Then
                    If srcSamples(i + 2) > 0 Then
                        count += 1
                        crossings_g(count).a_IndexAmp.a_Index_From = i
                    End If
                End If
            End If
        Next i

        'Yes, seems so
        If count < 1 Then GoTo L1

        'Redim array to the number fo waves found
        ReDim Preserve crossings_g(count)

        'Make crossings array 'indexToF()' start when previout wave ends
        For i = 0 To UBound(crossings_g) - 1
            ' Example: crossings at 10, 50 and 90 give waves 10..48 and 50..88. The entry starting
            ' at 90 has no end and is removed by the next ReDim.
            crossings_g(i).a_IndexAmp.b_Index_To = crossings_g(i + 1).a_IndexAmp.a_Index_From - 2
        Next

        'Reduce array to valid crossings-only
        ReDim Preserve crossings_g(count - 1)

        'Calc curent amplifying ratio for each wave
        ReDim crossings_r(UBound(crossings_g))
        ' count now tracks the last filled slot of crossings_r, so it starts at -1.
        count = -1

        For i = 0 To UBound(crossings_g)

            crossings_g(i).b_AbsoluteMax = 0
            crossings_g(i).a_IndexAmp.c_Amp_Max = 0
            crossings_g(i).a_IndexAmp.d_Amp_Min = 0

            'Locate Min/Max in crossings window
            For final = crossings_g(i).a_IndexAmp.a_Index_From To crossings_g(i).a_IndexAmp.b_Index_To Step 2
                ' The loop reuses final as its scan index, since the channel bound is no longer
                ' needed. Max and Min start at 0, so a sample can only move one of them and the
                ' ElseIf misses nothing.
                If srcSamples(final) > crossings_g(i).a_IndexAmp.c_Amp_Max Then
                    crossings_g(i).a_IndexAmp.c_Amp_Max = srcSamples(final)
                ElseIf srcSamples(final) < crossings_g(i).a_IndexAmp.d_Amp_Min Then
                    crossings_g(i).a_IndexAmp.d_Amp_Min = srcSamples(final)
                End If
            Next final

            ' Both peaks become positive ratios of full scale: 16384 gives 16384/32767 ≈ 0.5, and
            ' -16384 gives -16384/-32768 = 0.5. b_AbsoluteMax takes the larger.
            Max = crossings_g(i).a_IndexAmp.c_Amp_Max / Short.MaxValue
            Min = crossings_g(i).a_IndexAmp.d_Amp_Min / Short.MinValue

            abs = Max
            If Min > abs Then abs = Min
            If abs > 0 Then
                crossings_g(i).b_AbsoluteMax = abs
                count += 1
                crossings_r(count).a_IndexAmp.a_Index_From = crossings_g(i).a_IndexAmp.a_Index_From
                crossings_r(count).a_IndexAmp.b_Index_To = crossings_g(i).a_IndexAmp.b_Index_To
                crossings_r(count).b_AbsoluteMax = crossings_g(i).b_AbsoluteMax
                crossings_r(count).a_IndexAmp.c_Amp_Max = crossings_g(i).a_IndexAmp.c_Amp_Max
                crossings_r(count).a_IndexAmp.d_Amp_Min = crossings_g(i).a_IndexAmp.d_Amp_Min
            End If
        Next i
        ' A list is returned only when at least two waves were kept; otherwise execution falls
        ' into the fallback below.
        If count > 0 Then
            ReDim Preserve crossings_r(count)
            Return crossings_r
        End If
L1:
        On Error Resume Next
        ReDim crossings_r(0)
        crossings_r(0).a_IndexAmp.a_Index_From = 0
        ' The fallback entry covers every index of the buffer, both channels included.
        crossings_r(0).a_IndexAmp.b_Index_To = UBound(srcSamples)
        crossings_r(0).b_AbsoluteMax = 0
        crossings_r(0).a_IndexAmp.c_Amp_Max = 0
        crossings_r(0).a_IndexAmp.d_Amp_Min = 0
        Return crossings_r
    End Function

    ''' <summary>
    ''' Splits each wave from fnCrossingsWavewise into two entries. The even slot holds the run of
    ''' non-negative samples at the wave's start, and the next odd slot holds the run of negative
    ''' samples at its end. Samples between those runs belong to neither entry. The result has two
    ''' entries per wave, or the single whole-buffer entry when the side is unknown or the wavewise
    ''' scan fell back.
    ''' </summary>
    Private Function fnCrossingsPeakwise(ByRef srcSamples() As Short, _
            Optional ByVal uSelectedSide As udtChannelSelect = udtChannelSelect.a_Only_Channel_Left _
            ) As udtCrossingXY()

        On Error GoTo L1

        Dim i As Integer, ii As Integer, n As Integer
        Dim step_ As Integer
        Dim crossings_w() As udtCrossingXY
        Dim crossings_p() As udtCrossingXY
        Dim waveMinValue As Short, waveMaxValue As Short
        Dim Max As Double, Min As Double

        ' The empty cases only validate the side; the index bounds come from fnCrossingsWavewise.
        Select Case uSelectedSide
            Case udtChannelSelect.a_Only_Channel_Left
            Case udtChannelSelect.b_Only_Channel_Right
            Case Else : GoTo L1
        End Select

        'Collect data from wavewise crossings
        crossings_w = fnCrossingsWavewise(srcSamples, uSelectedSide)
        ' A one-entry result can only be the wavewise fallback, since that function returns a list
        ' only when it holds two or more waves.
        If UBound(crossings_w) = 0 Then GoTo L1

        'Recalc start/end for peakwise crossings
        ReDim crossings_p(((UBound(crossings_w) + 1) * 2) - 1)
        ' n is the even slot for wave i and ii = n + 1 is its odd partner; starting at -2 makes
        ' wave 0 use slots 0 and 1.
        n = -2
        For i = 0 To UBound(crossings_w)
            n += 2
            ii = n + 1

            'Seperating waves into peak/non-peak crossings
            crossings_p(n).a_IndexAmp.a_Index_From = crossings_w(i).a_IndexAmp.a_Index_From
            crossings_p(ii).a_IndexAmp.b_Index_To = crossings_w(i).a_IndexAmp.b_Index_To

            waveMaxValue = 0
            waveMinValue = 0
            Max = 0
            Min = 0

            'Find Pos-Peak start-to-end indexes
            For step_ = crossings_p(n).a_IndexAmp.a_Index_From To crossings_p(ii).a_IndexAmp.b_Index_To Step 2
                ' Scans forward from the wave start while samples stay at zero or above, moving
                ' the entry's end along. The amplitude fields are written only when a negative
                ' sample ends the run. Example: wave 10..48 with samples 10..26 non-negative and
                ' 28..48 negative gives entries 10..26 and 28..48.
                If srcSamples(step_) >= 0 Then
                    crossings_p(n).a_IndexAmp.b_Index_To = step_
                    ' waveMaxValue here holds the highest sample of the leading run.
                    If srcSamples(crossings_p(n).a_IndexAmp.b_Index_To) > waveMaxValue Then
                        waveMaxValue = srcSamples(crossings_p(n).a_IndexAmp.b_Index_To)
                    End If
                Else
                    Max = waveMaxValue / Short.MaxValue
                    crossings_p(n).b_AbsoluteMax = Max
                    crossings_p(n).a_IndexAmp.c_Amp_Max = waveMaxValue
                    crossings_p(n).a_IndexAmp.d_Amp_Min = 0
                    Exit For
                End If
            Next

            'Find Neg-Peak start-to-end indexes
            For step_ = crossings_p(ii).a_IndexAmp.b_Index_To To crossings_p(n).a_IndexAmp.a_Index_From Step -2
                ' Scans backward from the wave end while samples are negative, moving the entry's
                ' start back. The first non-negative sample stops the scan and stores the trough
                ' as a ratio of -32768.
                If srcSamples(step_) < 0 Then
                    crossings_p(ii).a_IndexAmp.a_Index_From = step_
                    If srcSamples(crossings_p(ii).a_IndexAmp.a_Index_From) < waveMinValue Then
                        waveMinValue = srcSamples(crossings_p(ii).a_IndexAmp.a_Index_From)
                    End If
                Else
                    Min = waveMinValue / Short.MinValue
                    crossings_p(ii).b_AbsoluteMax = Min
                    crossings_p(ii).a_IndexAmp.c_Amp_Max = 0
                    crossings_p(ii).a_IndexAmp.d_Amp_Min = waveMinValue
                    Exit For
                End If
            Next

        Next
        ' ii is the last filled slot, 2 × waves − 1, so this keeps every entry.
        If ii > 0 Then
            ReDim Preserve crossings_p(ii)
            Return crossings_p
        End If
L1:
        On Error Resume Next
        ReDim crossings_p(0)
        crossings_p(0).a_IndexAmp.a_Index_From = 0
        crossings_p(0).a_IndexAmp.b_Index_To = UBound(srcSamples)
        crossings_p(0).b_AbsoluteMax = 0
        crossings_p(0).a_IndexAmp.c_Amp_Max = 0
        crossings_p(0).a_IndexAmp.d_Amp_Min = 0
        Return crossings_p
    End Function

End Module
