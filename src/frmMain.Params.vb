Partial Public NotInheritable Class frmMain
    Inherits System.Windows.Forms.Form

    'SELECT DESTINATION AUDIO FILE BIT DEPTH
    Private Sub setDstBitdepth()
        ' A depth of 4 stands for 8 bit with dither. Source keeps the opened file's own depth.
        If (radOutBit08dither.Checked) Then DestinationBitdepth = 4
        If (radOutBit08.Checked) Then DestinationBitdepth = 8
        If (radOutBit16.Checked) Then DestinationBitdepth = 16
        If (radOutBit24.Checked) Then DestinationBitdepth = 24
        If (radOutBit32.Checked) Then DestinationBitdepth = 32
        If (radOutBitSrc.Checked) Then DestinationBitdepth = SourceScanInfo.b_Bitdepth
    End Sub

    'SELECT DESTINATION AUDIO FILE CHANNEL COUNT
    Private Sub setDstChannels()
        If (radOutCh1.Checked) Then DestinationChannels = 1
        If (radOutCh2.Checked) Then DestinationChannels = 2
        If (radOutChSrc.Checked) Then DestinationChannels = SourceScanInfo.c_Channels
    End Sub

    ''' <summary>
    ''' Reads the parameter back from trkParam, the inverse of Value = 100 * parameter * scale (see
    ''' SetParamExtremes), held within DestinationParameterMin..Max. Until a scale is set the
    ''' parameter is left as it was.
    ''' </summary>
    Private Sub updateParamScroll()
        If DestinationParameterScale > 0.0# Then
            DestinationParameter = CDbl(trkParam.Value) / (100.0# * DestinationParameterScale)
        End If
        If DestinationParameter < DestinationParameterMin Then DestinationParameter = DestinationParameterMin
        If DestinationParameter > DestinationParameterMax Then DestinationParameter = DestinationParameterMax
        Call updateParamLabels(DestinationParameter)
    End Sub

    ''' <summary>
    ''' Shows the parameter as a percentage and in decibels, e.g. 0.6667 gives "66.67%" and
    ''' "-3.52dB". Zero or less has no finite decibel value and shows "-inf.dB".
    ''' </summary>
    Private Sub updateParamLabels(ByVal dblParameter As Double)
        labEffParamPcent.Text = FormatNumber(100.0# * dblParameter, 2, TriState.True, TriState.False, TriState.False) & "%"
        If dblParameter > 0.0# Then
            labEffParamDb.Text = FormatNumber(fnMathPcentToDb(dblParameter), 2, TriState.True, TriState.False, TriState.False) & "dB"
        Else
            labEffParamDb.Text = "-inf.dB"
        End If
    End Sub

    'TIMED RE-RUN OF THE REGISTRATION CHECK
    Private Sub findDistortion(ByVal IsPeakPressure As Boolean)
        ' No dialog here: the timer also ticks inside the processing loops.
        IsLoudestAmplitude = fnWrap_IsMaxSoundPressure(IsPeakPressure)
        Call updateMain()
    End Sub

    'bypass help
    Private Sub chkBypass_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles chkBypass.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then invokeHelp("Check this box to hear your original source audio without the effect, so you can compare it with the processed preview. Uncheck it to hear the effect again.", "Effect bypass...")
    End Sub
    Private Sub chkBypass_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles chkBypass.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then revokeHelp()
    End Sub

End Class
