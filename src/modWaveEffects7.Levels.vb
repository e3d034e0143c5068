Partial Module modWaveEffects7

    ''' <summary>
    ''' Built by fnIsReadyTableThird like its sibling TableHalf; no effect reads it yet.
    ''' </summary>
    Private TableThird() As Short
    ''' <summary>
    ''' The two factors TableMixA and TableMixB were last built for.
    ''' </summary>
    Private TableMixFactorA As Double
    Private TableMixFactorB As Double

    'level fraction to decibels
    Public Function fnMathPcentToDb(ByVal dblPercent As Double) As Double
        ' Silence has no logarithm; it reports -96 dB, the floor the wrapper also uses.
        If dblPercent <= 0 Then Return -96.0
        Return 20 * Math.Log10(dblPercent)
    End Function

    'decibels to level fraction
    Public Function fnMathDbToPcent(ByVal dblDecibels As Double) As Double
        Return 10 ^ (dblDecibels / 20)
    End Function

    'RMS level get, zero samples left out (0 for silence)
    Public Function fnVolRmsGet(ByRef srcSamples() As Short, Optional ByVal uChannels As udtLxR = udtLxR.b_BothSides) As Double
        Dim dblMaxAmplitude As Double
        Dim dblRms As Double
        fnVolMaxAmpRmsGet(srcSamples, uChannels, dblMaxAmplitude, dblRms)
        Return dblRms
    End Function

    'maximum amplitude get, as a fraction of full scale
    Public Function fnMaximumScan(ByRef srcSamples() As Short, Optional ByVal uChannels As udtLxR = udtLxR.b_BothSides) As Double
        Dim dblMaxAmplitude As Double
        Dim dblRms As Double
        fnVolMaxAmpRmsGet(srcSamples, uChannels, dblMaxAmplitude, dblRms)
        Return dblMaxAmplitude
    End Function

    'RMS level get for the effects; the flag and the previous level are not needed for it
    Private Function fnRmsScan(ByRef srcSamples() As Short, Optional ByVal uChannels As udtLxR = udtLxR.b_BothSides, Optional ByVal booFlag As Boolean = False, Optional ByVal dblPreviousDb As Double = 0) As udtDbPercent
        fnRmsScan.a_Percent = fnVolRmsGet(srcSamples, uChannels)
    End Function

    'gain of uFactor on its channels, in factor mode of fnVolumeChange
    Private Function fnProcessDynamics(ByRef srcSamples() As Short, ByVal uFactor As udtFactor, Optional ByVal intSampleRate As Integer = 44100) As Short()
        Return fnVolumeChange(srcSamples, uFactor.a_Channels, uFactor.c_Factor.a_Percent)
    End Function

    ''' <summary>
    ''' Raises the chosen channel(s) in place by dblFactor, but only as far as the loudest sample
    ''' reaching 0.99 of full scale (as fnPeakScan's gain limit) and the RMS reaching the level of
    ''' dblLoudestRmsDb. It never lowers them.
    ''' </summary>
    Private Sub fnVolIncrease(ByRef srcSamples() As Short, ByVal uChannels As udtLxR, ByVal dblFactor As Double, ByVal dblLoudestRmsDb As Double)
        On Error GoTo Err_Handler
        Dim dblMaxAmplitude As Double
        Dim dblRms As Double
        fnVolMaxAmpRmsGet(srcSamples, uChannels, dblMaxAmplitude, dblRms)
        ' Silence has nothing to raise.
        If dblMaxAmplitude <= 0 Then Exit Sub
        If dblFactor > 0.99 / dblMaxAmplitude Then dblFactor = 0.99 / dblMaxAmplitude
        If dblFactor > fnMathDbToPcent(dblLoudestRmsDb) / dblRms Then dblFactor = fnMathDbToPcent(dblLoudestRmsDb) / dblRms
        ' Without protection the legacy gain pins at 0.99 of full scale, which this factor never
        ' passes, so it scales exactly.
        If dblFactor > 1 Then srcSamples = fnVolumeChangeLegacy(srcSamples, dblFactor, False, uChannels)
Err_Handler:
    End Sub

    ''' <summary>
    ''' Lowers the chosen channel(s) in place by dblFactor (0 silences them). A decrease cannot
    ''' clip, so dblLoudestRmsDb plays no part.
    ''' </summary>
    Private Sub fnVolDecrease(ByRef srcSamples() As Short, ByVal uChannels As udtLxR, ByVal dblFactor As Double, ByVal dblLoudestRmsDb As Double)
        If dblFactor < 0 Then dblFactor = 0
        If dblFactor < 1 Then srcSamples = fnVolumeChangeLegacy(srcSamples, dblFactor, False, uChannels)
    End Sub

    'zeroes the chosen channel(s) in place
    Private Sub fnVolMute(ByRef srcSamples() As Short, ByVal uChannels As udtLxR)
        fnVolDecrease(srcSamples, uChannels, 0, 0)
    End Sub

    ''' <summary>
    ''' Limits the chosen channel(s) in place: every hump (from one zero crossing to the next) whose
    ''' peak passes dblCeiling is scaled down as a whole, so its shape stays. Samples fnVolCrossGet
    ''' gives no peak for (one-sample humps, a side without a crossing) are then held at the
    ''' ceiling.
    ''' </summary>
    Private Sub fnVolLimit(ByRef srcSamples() As Short, ByVal uChannels As udtLxR, ByVal dblCeiling As Double, ByVal dblLoudestRmsDb As Double)
        On Error GoTo Err_Handler
        Dim uCross() As udtCrossMax
        Dim iSide As Integer
        Dim iCross As Integer
        Dim i As Integer
        If dblCeiling >= 1 Then Exit Sub
        If dblCeiling < 0 Then dblCeiling = 0
        If Not fnIsReadyTableFloat() Then Exit Sub
        For iSide = 0 To 1
            ' a_LeftOnly leaves out the right side (odd indexes), c_RightOnly the left side.
            If (uChannels = udtLxR.a_LeftOnly And iSide = 1) Or (uChannels = udtLxR.c_RightOnly And iSide = 0) Then Continue For
            uCross = fnVolCrossGet(srcSamples, iSide)
            For iCross = 0 To UBound(uCross)
                With uCross(iCross)
                    If .c_Max_yValue > dblCeiling Then
                        ' Fix rounds toward zero, so the hump's peak lands on the ceiling or
                        ' just under it.
                        For i = .a_Cross_xFrom To .b_Cross_xTo Step 2
                            srcSamples(i) = Fix(srcSamples(i) * dblCeiling / .c_Max_yValue)
                        Next i
                    End If
                End With
            Next iCross
            For i = iSide To UBound(srcSamples) Step 2
                If TableFloat(srcSamples(i) + 32768) > dblCeiling Then srcSamples(i) = Fix(dblCeiling * 32767)
                If TableFloat(srcSamples(i) + 32768) < -dblCeiling Then srcSamples(i) = -Fix(dblCeiling * 32768)
            Next i
        Next iSide
Err_Handler:
    End Sub

    ''' <summary>
    ''' Light 1-2-1 smoothing in place of each chosen channel with its same-channel neighbours
    ''' (index ± 2); the other channel and each channel's first and last sample stay as they are.
    ''' </summary>
    Private Sub fnVolSmooth(ByRef srcSamples() As Short, Optional ByVal uChannels As udtLxR = udtLxR.b_BothSides)
        On Error GoTo Err_Handler
        Dim srcCopy() As Short = CType(srcSamples.Clone(), Short())
        Dim i As Integer
        For i = 2 To UBound(srcSamples) - 2
            ' Even indexes are left and odd ones right.
            If (uChannels = udtLxR.a_LeftOnly And i Mod 2 = 1) Or (uChannels = udtLxR.c_RightOnly And i Mod 2 = 0) Then Continue For
            srcSamples(i) = (CInt(srcCopy(i - 2)) + 2 * CInt(srcCopy(i)) + srcCopy(i + 2)) \ 4
        Next i
Err_Handler:
    End Sub

    ''' <summary>
    ''' Tape warmth on the chosen channel(s) of a new array of the same length: a one-pole low-pass
    ''' near 7 kHz ducks the harsh overtones, a squared term adds the even harmonics (its offset
    ''' taken out again by a slow follower near 20 Hz), and dblStrength mixes wet over dry.
    ''' </summary>
    Public Function fnAnalogue(ByRef srcSamples() As Short, ByVal intSampleRate As Integer, Optional ByVal uChannels As udtLxR = udtLxR.b_BothSides, Optional ByVal dblStrength As Double = 0.5) As Short()
        On Error GoTo Err_Handler
        Dim dstSamples() As Short = CType(srcSamples.Clone(), Short())
        If dblStrength <= 0 Or intSampleRate < 1 Then Return dstSamples
        If dblStrength > 1 Then dblStrength = 1
        If Not fnIsReadyTableFloat() Then GoTo Err_Handler
        Dim dblLowPass As Double = 1 - Math.Exp(-2 * Math.PI * Math.Min(7000, 0.45 * intSampleRate) / intSampleRate)
        Dim dblFollow As Double = 1 - Math.Exp(-2 * Math.PI * 20 / intSampleRate)
        Dim dblDry, dblLow, dblOffset, dblWet As Double
        Dim iSide As Integer
        Dim i As Integer
        For iSide = 0 To 1
            If (uChannels = udtLxR.a_LeftOnly And iSide = 1) Or (uChannels = udtLxR.c_RightOnly And iSide = 0) Then Continue For
            If iSide > UBound(srcSamples) Then Exit For
            dblLow = TableFloat(srcSamples(iSide) + 32768)
            dblOffset = dblLow * dblLow
            For i = iSide To UBound(srcSamples) Step 2
                dblDry = TableFloat(srcSamples(i) + 32768)
                dblLow = dblLow + dblLowPass * (dblDry - dblLow)
                dblOffset = dblOffset + dblFollow * (dblLow * dblLow - dblOffset)
                dblWet = dblLow + 0.25 * (dblLow * dblLow - dblOffset)
                dblWet = (1 - dblStrength) * dblDry + dblStrength * dblWet
                If dblWet > 1 Then dblWet = 1
                If dblWet < -1 Then dblWet = -1
                ' Positive levels scale by 32767 and negative ones by 32768, as TableFloat.
                If dblWet >= 0 Then dstSamples(i) = Math.Round(dblWet * 32767) Else dstSamples(i) = Math.Round(dblWet * 32768)
            Next i
        Next iSide
        Return dstSamples
Err_Handler:
        On Error Resume Next
        'preserve original array intact if errors
        Return CType(srcSamples.Clone(), Short())
    End Function

    '--- lookup tables, index = sample + 32768; each is built once and True means ready ---

    'sample as a fraction: positive / 32767, negative / 32768
    Private Function fnIsReadyTableFloat() As Boolean
        On Error GoTo Err_Handler
        If TableFloat Is Nothing Then
            Dim dblTable(65535) As Double
            For i As Integer = 0 To 65535
                If i >= 32768 Then dblTable(i) = (i - 32768) / 32767.0 Else dblTable(i) = (i - 32768) / 32768.0
            Next i
            TableFloat = dblTable
        End If
        Return True
Err_Handler:
    End Function

    'TableFloat squared, 0 at silence
    Private Function fnIsReadyTableSquare() As Boolean
        On Error GoTo Err_Handler
        If TableSquare Is Nothing Then
            If Not fnIsReadyTableFloat() Then Return False
            Dim dblTable(65535) As Double
            For i As Integer = 0 To 65535
                dblTable(i) = TableFloat(i) * TableFloat(i)
            Next i
            TableSquare = dblTable
        End If
        Return True
Err_Handler:
    End Function

    'largest gain that does not clip a peak of that sample; silence takes the gain of a peak of 1
    Private Function fnIsReadyTableFactor() As Boolean
        On Error GoTo Err_Handler
        If TableFactor Is Nothing Then
            If Not fnIsReadyTableFloat() Then Return False
            Dim dblTable(65535) As Double
            For i As Integer = 0 To 65535
                dblTable(i) = 32767
                If i <> 32768 Then dblTable(i) = 1 / Math.Abs(TableFloat(i))
            Next i
            TableFactor = dblTable
        End If
        Return True
Err_Handler:
    End Function

    'the saturation curve of fnCrunchtone, 0.618·x + 0.382·atan(x) on the sample as a fraction
    Private Function fnIsReadyTableCrunchtone() As Boolean
        On Error GoTo Err_Handler
        If TableCrunchtone Is Nothing Then
            If Not fnIsReadyTableFloat() Then Return False
            Dim shtTable(65535) As Short
            Dim dblCurve As Double
            For i As Integer = 0 To 65535
                dblCurve = (TableFloat(i) * 0.618) + (Math.Atan(TableFloat(i)) * 0.382)
                If dblCurve >= 0 Then shtTable(i) = Math.Round(dblCurve * 32767) Else shtTable(i) = Math.Round(dblCurve * 32768)
            Next i
            TableCrunchtone = shtTable
        End If
        Return True
Err_Handler:
    End Function

    's \ 2
    Private Function fnIsReadyTableHalf() As Boolean
        If TableHalf Is Nothing Then TableHalf = fnTableScaled(0.5, False)
        Return TableHalf IsNot Nothing
    End Function

    's / 3 rounded
    Private Function fnIsReadyTableThird() As Boolean
        If TableThird Is Nothing Then TableThird = fnTableScaled(1 / 3, True)
        Return TableThird IsNot Nothing
    End Function

    's · 0.382 rounded
    Private Function fnIsReadyTable382() As Boolean
        If Table382 Is Nothing Then Table382 = fnTableScaled(0.382, True)
        Return Table382 IsNot Nothing
    End Function

    's · 0.618 rounded
    Private Function fnIsReadyTable618() As Boolean
        If Table618 Is Nothing Then Table618 = fnTableScaled(0.618, True)
        Return Table618 IsNot Nothing
    End Function

    ''' <summary>
    ''' TableMixA = s · dblMixA and TableMixB = s · dblMixB, rebuilt when the factors change. Both
    ''' round toward zero, so with factors summing to 1 or less a sum of the two never leaves the
    ''' Short range.
    ''' </summary>
    Private Function fnIsReadyTableMix(ByVal dblMixA As Double, ByVal dblMixB As Double) As Boolean
        If TableMixA Is Nothing Or TableMixB Is Nothing Or dblMixA <> TableMixFactorA Or dblMixB <> TableMixFactorB Then
            TableMixA = fnTableScaled(dblMixA, False)
            TableMixB = fnTableScaled(dblMixB, False)
            TableMixFactorA = dblMixA
            TableMixFactorB = dblMixB
        End If
        Return TableMixA IsNot Nothing And TableMixB IsNot Nothing
    End Function

    'a new table of s · dblFactor, rounded or toward zero; Nothing if it cannot be built
    Private Function fnTableScaled(ByVal dblFactor As Double, ByVal booRound As Boolean) As Short()
        On Error GoTo Err_Handler
        Dim shtTable(65535) As Short
        For i As Integer = 0 To 65535
            If booRound Then shtTable(i) = Math.Round((i - 32768) * dblFactor) Else shtTable(i) = Fix((i - 32768) * dblFactor)
        Next i
        Return shtTable
Err_Handler:
    End Function

End Module
