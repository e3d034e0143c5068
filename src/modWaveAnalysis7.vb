''' <summary>
''' Judgements drawn from a scan: the noise floor, the sensible limits of gain and ceiling for a
''' loudness, and the registration state. Every routine traps its own errors and answers with a
''' safe value instead of raising.
''' </summary>
Module modWaveAnalysis7

    ''' <summary>
    ''' The noise floor's RMS from the per-block RMS values of one channel: the RMS of the quietest
    ''' sounding block. Silent blocks (0) are left out; all silent gives 0.
    ''' </summary>
    Public Function fnNoiseThreshold(ByRef RmsValues() As Double) As Double
        On Error GoTo Err_Handler
        fnNoiseThreshold = 0
        For Each Rms As Double In RmsValues
            If Rms > 0 And (fnNoiseThreshold = 0 Or Rms < fnNoiseThreshold) Then fnNoiseThreshold = Rms
        Next
        Exit Function
Err_Handler:
        On Error Resume Next
        fnNoiseThreshold = 0
    End Function

    ''' <summary>
    ''' The loudest sensible gain for a channel of this RMS: the gain that brings the RMS up to
    ''' MaxSensibleRmsDb, never above 16 (the same limits fnPeakScan sets for slot 0). A silent
    ''' channel gives 16.
    ''' </summary>
    Public Function fnSensibleMaxFactor(ByVal RmsPercent As Double) As Double
        On Error GoTo Err_Handler
        fnSensibleMaxFactor = 16.0#
        If RmsPercent > 0.0# Then
            If fnMathDbToPcent(MaxSensibleRmsDb) / RmsPercent < 16.0# Then fnSensibleMaxFactor = fnMathDbToPcent(MaxSensibleRmsDb) / RmsPercent
        End If
        Exit Function
Err_Handler:
        On Error Resume Next
        fnSensibleMaxFactor = 1.0#
    End Function

    ''' <summary>
    ''' The lowest sensible limiter ceiling for a channel of this RMS: a ceiling below the RMS
    ''' itself would flatten the whole sound, so the RMS is the floor, never above 1.
    ''' </summary>
    Public Function fnSensibleMinCeiling(ByVal RmsPercent As Double) As Double
        On Error GoTo Err_Handler
        fnSensibleMinCeiling = RmsPercent
        If fnSensibleMinCeiling > 1.0# Then fnSensibleMinCeiling = 1.0#
        If fnSensibleMinCeiling < 0.0# Then fnSensibleMinCeiling = 0.0#
        Exit Function
Err_Handler:
        On Error Resume Next
        fnSensibleMinCeiling = 1.0#
    End Function

    ''' <summary>
    ''' The registration check. Nothing in this program holds or takes a registration, so it
    ''' answers unregistered and the demo's restrictions stay in force.
    ''' </summary>
    Public Function fnPowerIsMaximum(Optional ByVal IsPeakPressure As Boolean = False) As Boolean
        fnPowerIsMaximum = False
    End Function

    ''' <summary>
    ''' The program's own strings pass through here; they are handed back as they are given.
    ''' </summary>
    Public Function fnStereoFromMono(ByVal TextIn As String) As String
        fnStereoFromMono = TextIn
    End Function

End Module
