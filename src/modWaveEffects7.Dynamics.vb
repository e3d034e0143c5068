' Applies four volume effects to 16-bit sample arrays treated as interleaved stereo, with even
' indices as the left channel and odd indices as the right. Each function first copies the input
' into a new array, works only on the channel or channels selected by uChannels, and returns that
' copy, so the caller's array is only read. On any runtime error, each function instead returns a
' fresh copy of the input. fnRmsScan supplies channel levels, and fnCrossingsWavewise or
' fnCrossingsPeakwise supply per-wave index ranges and peaks; the processing loops then step by 2
' inside those ranges so that they touch only one channel. The four effects differ as follows: the
' clip effect flattens and re-amplifies each wave and then restores the original RMS, the
' randomize effect dips random groups of waves, the compress effect scales each wave by a power of
' its peak, and the expand effect silences a whole channel whose RMS is under a threshold.
Partial Module modWaveEffects7
    
    ''' <summary>
    ''' Soft-clips each wave at a third of its own peak and scales it back up by about 2.97. It then
    ''' blends the result with the untouched input by dblStrength and passes the RMS ratio between
    ''' the original and the result to fnProcessDynamics, taking back only the processed channel's
    ''' samples.
    ''' </summary>
    Public Function fnVolumeClipLegacy(ByRef srcSamples() As Short, Optional dblStrength As Double = 0.5R, Optional uChannels As udtLxR = udtLxR.b_BothSides, Optional fmtSamplerate As Integer = 44100) As Short()
        ' Any runtime error jumps to the handler, including an OverflowException from a CShort
        ' conversion, and the caller then receives an unprocessed copy.
        On Error GoTo out_of_memory
        
        Dim i As Integer
        Dim i2 As Integer
        ' The compensator is a fixed 0.333, so the clamp to [0.01, 0.99] below only matters if
        ' this starting value is changed.
        Dim fltCompensator As Double = 0.333R, fltWOrg As Double
        Dim fltRmsGain As Double
        Dim fltOrgRMS As Double, fltCompRMS As Double, fltFactor As Double
        Dim udtCrossings() As udtCrossingXY, udtFactor As udtFactor
        Dim shtLimitTop As Short, shtLimitBottom As Short, shtProcessed() As Short
        Dim shtTemp() As Short
        
        ' shtTemp is the working buffer; srcSamples stays unchanged and serves as the dry signal
        ' in every blend step.
        ReDim shtTemp(UBound(srcSamples))
        Buffer.BlockCopy(srcSamples, 0, shtTemp, 0, Buffer.ByteLength(srcSamples))
        
        'adjust strength to [0.0 to 1.0]
        If dblStrength <= 0.0R Then GoTo proc_done
        If dblStrength > 1.0R Then GoTo proc_done
        
        'adjust compensator if necessary
        If fltCompensator < 0.01R Then fltCompensator = 0.01R
        If fltCompensator > 0.99R Then fltCompensator = 0.99R
        
        'compute clipping compensation
        fltFactor = 0.99R / fltCompensator
        fltWOrg = 1.0R - dblStrength
        
        'process
        Select Case uChannels
            
            Case udtLxR.a_LeftOnly
                'monitor rms-value of original signal
                fltOrgRMS = fnRmsScan(shtTemp, udtLxR.a_LeftOnly).a_Percent
                ' A silent left channel ends the whole function here, whereas the BothSides case
                ' only skips that channel.
                If fltOrgRMS <= 0.0R Then GoTo proc_done
                'clipping-peaks-analysis
                udtCrossings = fnCrossingsWavewise(shtTemp, udtChannelSelect.a_Only_Channel_Left)
                'apply clipping correction
                If UBound(udtCrossings) = 0 Then 'clipping in entire file
                    ' 32767 * 0.333 rounds to 10911 and -32768 * 0.333 rounds to -10912; after
                    ' multiplying by 2.973, these give about 32438 and -32442, which stay within
                    ' Short range.
                    shtLimitTop = CShort(Short.MaxValue * fltCompensator)
                    shtLimitBottom = CShort(Short.MinValue * fltCompensator)
                    ' Stopping at UBound - 1 with Step 2 visits every even index of an even-length
                    ' buffer; in an odd-length buffer, the final sample is not visited.
                    For i = 0 To UBound(shtTemp) - 1 Step 2
                        If shtTemp(i) > shtLimitTop Then
                            shtTemp(i) = shtLimitTop
                        ElseIf shtTemp(i) < shtLimitBottom Then
                            shtTemp(i) = shtLimitBottom
                        End If
                        shtTemp(i) = CShort(shtTemp(i) * fltFactor)
                    Next i
                Else
                    For i2 = 0 To UBound(udtCrossings)
                        ' Each wave's limits come from that wave's own maximum and minimum, so
                        ' quiet waves are clipped at a proportionally low level.
                        shtLimitTop = CShort(udtCrossings(i2).a_IndexAmp.c_Amp_Max * fltCompensator)
                        shtLimitBottom = CShort(udtCrossings(i2).a_IndexAmp.d_Amp_Min * fltCompensator)
                        ' This loop walks the range reported by the crossing analysis; which
                        ' channel it touches depends on the parity of a_Index_From.
                        For i = udtCrossings(i2).a_IndexAmp.a_Index_From To udtCrossings(i2).a_IndexAmp.b_Index_To Step 2
                            If shtTemp(i) > shtLimitTop Then
                                shtTemp(i) = shtLimitTop
                            ElseIf shtTemp(i) < shtLimitBottom Then
                                shtTemp(i) = shtLimitBottom
                            End If
                            ' Example: with c_Amp_Max at 20000, the top limit is 6660. A sample of
                            ' 9000 is clipped to 6660 and becomes about 19800, while a sample of
                            ' 3000 becomes about 8919. Quiet parts rise and peaks sit near 99 %.
                            shtTemp(i) = CShort(shtTemp(i) * fltFactor)
                        Next i
                    Next i2
                End If
                'apply effect strength
                For i = 0 To UBound(shtTemp) - 1 Step 2
                    ' Blend example: with a strength of 0.5, a processed value of 19800 and an
                    ' original of 3000, the result is 9900 + 1500 = 11400.
                    shtTemp(i) = CShort(shtTemp(i) * dblStrength + srcSamples(i) * fltWOrg)
                Next i
                'process dynamic
                fltCompRMS = fnRmsScan(shtTemp, udtLxR.a_LeftOnly).a_Percent
                fltRmsGain = 1.0R
                If fltCompRMS > 0.0R Then
                    ' Example: with an original RMS of 0.2 and a processed RMS of 0.4, the gain is
                    ' 0.5. A ratio of exactly 1 skips the call.
                    fltRmsGain = fltOrgRMS / fltCompRMS
                    If fltRmsGain <> 1.0R Then
                        With udtFactor
                            .a_Channels = udtLxR.a_LeftOnly
                            .c_Factor.a_Percent = fltRmsGain
                        End With
                        ' fnProcessDynamics receives the whole buffer, but only even indices are
                        ' copied back, so the right channel keeps its current values.
                        shtProcessed = fnProcessDynamics(shtTemp, udtFactor, fmtSamplerate)
                        For i = 0 To UBound(shtTemp) - 1 Step 2
                            shtTemp(i) = shtProcessed(i)
                        Next i
                    End If
                End If
                
            ' Processes the left channel and then the right channel with separate RMS checks; a
            ' silent channel is skipped rather than ending the function.
            Case udtLxR.b_BothSides
                'left side
                'monitor rms-value of original signal
                fltOrgRMS = fnRmsScan(shtTemp, udtLxR.a_LeftOnly).a_Percent
                If fltOrgRMS > 0.0R Then
                    'clipping-peaks-analysis
                    udtCrossings = fnCrossingsWavewise(shtTemp, udtChannelSelect.a_Only_Channel_Left)
                    'apply clipping correction
                    If UBound(udtCrossings) = 0 Then 'clipping in entire file
                        shtLimitTop = CShort(Short.MaxValue * fltCompensator)
                        shtLimitBottom = CShort(Short.MinValue * fltCompensator)
                        For i = 0 To UBound(shtTemp) - 1 Step 2
                            If shtTemp(i) > shtLimitTop Then
                                shtTemp(i) = shtLimitTop
                            ElseIf shtTemp(i) < shtLimitBottom Then
                                shtTemp(i) = shtLimitBottom
                            End If
                            shtTemp(i) = CShort(shtTemp(i) * fltFactor)
                        Next i
                    Else
                        For i2 = 0 To UBound(udtCrossings)
                            shtLimitTop = CShort(udtCrossings(i2).a_IndexAmp.c_Amp_Max * fltCompensator)
                            shtLimitBottom = CShort(udtCrossings(i2).a_IndexAmp.d_Amp_Min * fltCompensator)
                            For i = udtCrossings(i2).a_IndexAmp.a_Index_From To udtCrossings(i2).a_IndexAmp.b_Index_To Step 2
                                If shtTemp(i) > shtLimitTop Then
                                    shtTemp(i) = shtLimitTop
                                ElseIf shtTemp(i) < shtLimitBottom Then
                                    shtTemp(i) = shtLimitBottom
                                End If
                                shtTemp(i) = CShort(shtTemp(i) * fltFactor)
                            Next i
                        Next i2
                    End If
                    'apply effect strength
                    For i = 0 To UBound(shtTemp) - 1 Step 2
                        ' The blend reads srcSamples, so it always mixes with the true input even
                        ' after earlier passes have changed shtTemp.
                        shtTemp(i) = CShort(shtTemp(i) * dblStrength + srcSamples(i) * fltWOrg)
                    Next i
                    'process dynamic
                    fltCompRMS = fnRmsScan(shtTemp, udtLxR.a_LeftOnly).a_Percent
                    fltRmsGain = 1.0R
                    If fltCompRMS > 0.0R Then
                        fltRmsGain = fltOrgRMS / fltCompRMS
                        If fltRmsGain <> 1.0R Then
                            With udtFactor
                                .a_Channels = udtLxR.a_LeftOnly
                                .c_Factor.a_Percent = fltRmsGain
                            End With
                            shtProcessed = fnProcessDynamics(shtTemp, udtFactor, fmtSamplerate)
                            For i = 0 To UBound(shtTemp) - 1 Step 2
                                shtTemp(i) = shtProcessed(i)
                            Next i
                        End If
                    End If
                End If
                
                'right side
                'monitor rms-value of original signal
                fltOrgRMS = fnRmsScan(shtTemp, udtLxR.c_RightOnly).a_Percent
                If fltOrgRMS > 0.0R Then
                    'clipping-peaks-analysis
                    udtCrossings = fnCrossingsWavewise(shtTemp, udtChannelSelect.b_Only_Channel_Right)
                    'apply clipping correction
                    If UBound(udtCrossings) = 0 Then 'clipping in entire file
                        shtLimitTop = CShort(Short.MaxValue * fltCompensator)
                        shtLimitBottom = CShort(Short.MinValue * fltCompensator)
                        ' Starting at 1 and stepping by 2 up to UBound covers every odd index,
                        ' which is the right channel.
                        For i = 1 To UBound(shtTemp) Step 2
                            If shtTemp(i) > shtLimitTop Then
                                shtTemp(i) = shtLimitTop
                            ElseIf shtTemp(i) < shtLimitBottom Then
                                shtTemp(i) = shtLimitBottom
                            End If
                            shtTemp(i) = CShort(shtTemp(i) * fltFactor)
                        Next i
                    Else
                        For i2 = 0 To UBound(udtCrossings)
                            shtLimitTop = CShort(udtCrossings(i2).a_IndexAmp.c_Amp_Max * fltCompensator)
                            shtLimitBottom = CShort(udtCrossings(i2).a_IndexAmp.d_Amp_Min * fltCompensator)
                            For i = udtCrossings(i2).a_IndexAmp.a_Index_From To udtCrossings(i2).a_IndexAmp.b_Index_To Step 2
                                If shtTemp(i) > shtLimitTop Then
                                    shtTemp(i) = shtLimitTop
                                ElseIf shtTemp(i) < shtLimitBottom Then
                                    shtTemp(i) = shtLimitBottom
                                End If
                                shtTemp(i) = CShort(shtTemp(i) * fltFactor)
                            Next i
                        Next i2
                    End If
                    'apply effect strength
                    For i = 1 To UBound(shtTemp) Step 2
                        shtTemp(i) = CShort(shtTemp(i) * dblStrength + srcSamples(i) * fltWOrg)
                    Next i
                    'process dynamic
                    fltCompRMS = fnRmsScan(shtTemp, udtLxR.c_RightOnly).a_Percent
                    fltRmsGain = 1.0R
                    If fltCompRMS > 0.0R Then
                        fltRmsGain = fltOrgRMS / fltCompRMS
                        If fltRmsGain <> 1.0R Then
                            With udtFactor
                                .a_Channels = udtLxR.c_RightOnly
                                .c_Factor.a_Percent = fltRmsGain
                            End With
                            shtProcessed = fnProcessDynamics(shtTemp, udtFactor, fmtSamplerate)
                            ' Only odd indices are taken from the dynamics result, so the finished
                            ' left channel is not overwritten.
                            For i = 1 To UBound(shtTemp) Step 2
                                shtTemp(i) = shtProcessed(i)
                            Next i
                        End If
                    End If
                End If
                
            ' Mirrors the left-only case on the odd indices; a silent right channel returns the
            ' unchanged copy.
            Case udtLxR.c_RightOnly
                'monitor rms-value of original signal
                fltOrgRMS = fnRmsScan(shtTemp, udtLxR.c_RightOnly).a_Percent
                If fltOrgRMS <= 0.0R Then GoTo proc_done
                'clipping-peaks-analysis
                udtCrossings = fnCrossingsWavewise(shtTemp, udtChannelSelect.b_Only_Channel_Right)
                'apply clipping correction
                If UBound(udtCrossings) = 0 Then 'clipping in entire file
                    shtLimitTop = CShort(Short.MaxValue * fltCompensator)
                    shtLimitBottom = CShort(Short.MinValue * fltCompensator)
                    For i = 1 To UBound(shtTemp) Step 2
                        If shtTemp(i) > shtLimitTop Then
                            shtTemp(i) = shtLimitTop
                        ElseIf shtTemp(i) < shtLimitBottom Then
                            shtTemp(i) = shtLimitBottom
                        End If
                        shtTemp(i) = CShort(shtTemp(i) * fltFactor)
                    Next i
                Else
                    For i2 = 0 To UBound(udtCrossings)
                        shtLimitTop = CShort(udtCrossings(i2).a_IndexAmp.c_Amp_Max * fltCompensator)
                        shtLimitBottom = CShort(udtCrossings(i2).a_IndexAmp.d_Amp_Min * fltCompensator)
                        For i = udtCrossings(i2).a_IndexAmp.a_Index_From To udtCrossings(i2).a_IndexAmp.b_Index_To Step 2
                            If shtTemp(i) > shtLimitTop Then
                                shtTemp(i) = shtLimitTop
                            ElseIf shtTemp(i) < shtLimitBottom Then
                                shtTemp(i) = shtLimitBottom
                            End If
                            shtTemp(i) = CShort(shtTemp(i) * fltFactor)
                        Next i
                    Next i2
                End If
                'apply effect strength
                For i = 1 To UBound(shtTemp) Step 2
                    shtTemp(i) = CShort(shtTemp(i) * dblStrength + srcSamples(i) * fltWOrg)
                Next i
                'process dynamic
                fltCompRMS = fnRmsScan(shtTemp, udtLxR.c_RightOnly).a_Percent
                fltRmsGain = 1.0R
                If fltCompRMS > 0.0R Then
                    fltRmsGain = fltOrgRMS / fltCompRMS
                    If fltRmsGain <> 1.0R Then
                        With udtFactor
                            .a_Channels = udtLxR.c_RightOnly
                            .c_Factor.a_Percent = fltRmsGain
                        End With
                        shtProcessed = fnProcessDynamics(shtTemp, udtFactor, fmtSamplerate)
                        For i = 1 To UBound(shtTemp) Step 2
                            shtTemp(i) = shtProcessed(i)
                        Next i
                    End If
                End If
                
        End Select
        
' This is the shared exit for out-of-range strengths, silent channels and normal completion.
proc_done:
        
        'return processed samples
        fnVolumeClipLegacy = shtTemp
        Exit Function
        
' Errors inside the handler are ignored so that some array is always returned.
out_of_memory:
        On Error Resume Next
        ' A one-sample input fails the UBound > 0 check and comes back as a single zero, not as a
        ' copy.
        ReDim shtProcessed(0)
        If UBound(srcSamples) > 0 Then
            ReDim shtProcessed(UBound(srcSamples))
            Buffer.BlockCopy(srcSamples, 0, shtProcessed, 0, Buffer.ByteLength(srcSamples))
        End If
        fnVolumeClipLegacy = shtProcessed
        Exit Function
        
    End Function
    
    ''' <summary>
    ''' Dips randomly chosen groups of four consecutive waves by a fixed gain that depends on
    ''' dblStrength. The crossing analysis is run per channel, and each group is scaled across the
    ''' span from its first wave's start index to its last wave's end index.
    ''' </summary>
    Public Function fnVolumeRandomize(ByRef srcSamples() As Short, Optional dblStrength As Double = 0.5R, Optional uChannels As udtLxR = udtLxR.b_BothSides) As Short()
        On Error GoTo out_of_memory
        
        Dim i As Integer, i2 As Integer
        Dim fltGain As Double
        Dim udtCrossings() As udtCrossingXY, shtSource() As Short
        
        ReDim shtSource(UBound(srcSamples))
        Buffer.BlockCopy(srcSamples, 0, shtSource, 0, Buffer.ByteLength(srcSamples))
        
        'adjust strength to [0.0 to 1.0]
        If dblStrength <= 0.0R Then GoTo proc_done
        ' Unlike the clip effect, a strength of exactly 1.0 counts as out of range here and
        ' returns the plain copy.
        If dblStrength >= 1.0R Then GoTo proc_done
        ' The strength is inverted so that a higher input strength gives a lower gain below.
        dblStrength = 1.0R - dblStrength
        
        'process
        Select Case uChannels
            
            Case udtLxR.a_LeftOnly
                'volume-crossings analysis
                udtCrossings = fnCrossingsPeakwise(shtSource, udtChannelSelect.a_Only_Channel_Left)
                'reduce a random group of waves
                If UBound(udtCrossings) > 3 Then
                    ' Groups start at entries 1, 5, 9 and so on. Example: with UBound = 9, the
                    ' groups are entries 1–4 and 5–8, and entry 9 is left alone.
                    For i = 1 To UBound(udtCrossings) - 3 Step 4
                        ' Rnd(1) returns the next value in [0, 1), so each group is dipped with
                        ' roughly a one-in-three chance.
                        If Rnd(1) < 0.333R Then
                            ' Example: a strength of 0.5 gives 1 - 0.5 = 0.5, so the gain is 0.75
                            ' + 0.125 = 0.875. The gain always lies between 0.75 and 1, so
                            ' products stay within Short range.
                            fltGain = 0.75R + 0.25R * dblStrength
                            ' The span runs from the first wave's a_Index_From to the fourth
                            ' wave's b_Index_To, so any samples between those waves are dipped as
                            ' well.
                            For i2 = udtCrossings(i).a_IndexAmp.a_Index_From To udtCrossings(i + 3).a_IndexAmp.b_Index_To Step 2
                                shtSource(i2) = CShort(shtSource(i2) * fltGain)
                            Next i2
                        End If
                    Next i
                End If
                
            ' Each channel gets its own crossing analysis and its own random draws, so dips on the
            ' left and right do not line up.
            Case udtLxR.b_BothSides
                'left side
                'volume-crossings analysis
                udtCrossings = fnCrossingsPeakwise(shtSource, udtChannelSelect.a_Only_Channel_Left)
                'reduce a random group of waves
                If UBound(udtCrossings) > 3 Then
                    For i = 1 To UBound(udtCrossings) - 3 Step 4
                        If Rnd(1) < 0.333R Then
                            fltGain = 0.75R + 0.25R * dblStrength
                            For i2 = udtCrossings(i).a_IndexAmp.a_Index_From To udtCrossings(i + 3).a_IndexAmp.b_Index_To Step 2
                                shtSource(i2) = CShort(shtSource(i2) * fltGain)
                            Next i2
                        End If
                    Next i
                End If
                
                'right side
                'volume-crossings analysis
                udtCrossings = fnCrossingsPeakwise(shtSource, udtChannelSelect.b_Only_Channel_Right)
                'reduce a random group of waves
                If UBound(udtCrossings) > 3 Then
                    For i = 1 To UBound(udtCrossings) - 3 Step 4
                        If Rnd(1) < 0.333R Then
                            fltGain = 0.75R + 0.25R * dblStrength
                            For i2 = udtCrossings(i).a_IndexAmp.a_Index_From To udtCrossings(i + 3).a_IndexAmp.b_Index_To Step 2
                                shtSource(i2) = CShort(shtSource(i2) * fltGain)
                            Next i2
                        End If
                    Next i
                End If
                
            Case udtLxR.c_RightOnly
                'volume-crossings analysis
                udtCrossings = fnCrossingsPeakwise(shtSource, udtChannelSelect.b_Only_Channel_Right)
                'reduce a random group of waves
                If UBound(udtCrossings) > 3 Then
                    For i = 1 To UBound(udtCrossings) - 3 Step 4
                        If Rnd(1) < 0.333R Then
                            fltGain = 0.75R + 0.25R * dblStrength
                            For i2 = udtCrossings(i).a_IndexAmp.a_Index_From To udtCrossings(i + 3).a_IndexAmp.b_Index_To Step 2
                                shtSource(i2) = CShort(shtSource(i2) * fltGain)
                            Next i2
                        End If
                    Next i
                End If
                
        End Select
        
' This is the shared exit for out-of-range strengths and normal completion.
proc_done:
        
        'return processed samples
        fnVolumeRandomize = shtSource
        Exit Function
        
' Any error returns an unprocessed copy of the input; a one-sample input comes back as a single
' zero.
out_of_memory:
        On Error Resume Next
        ReDim shtSource(0)
        If UBound(srcSamples) > 0 Then
            ReDim shtSource(UBound(srcSamples))
            Buffer.BlockCopy(srcSamples, 0, shtSource, 0, Buffer.ByteLength(srcSamples))
        End If
        fnVolumeRandomize = shtSource
        Exit Function
        
    End Function
    
    ''' <summary>
    ''' Rescales each wave so that its peak p becomes 0.96875 · p^e, with e just below 1. Louder
    ''' waves therefore lose proportionally more level, which narrows the range between quiet and
    ''' loud waves.
    ''' </summary>
    Public Function fnVolumeCompress(ByRef srcSamples() As Short, Optional dblCompressionLevel As Double = 0.5R, Optional uChannels As udtLxR = udtLxR.b_BothSides) As Short()
        On Error GoTo out_of_memory
        
        Dim i As Integer, i2 As Integer
        Dim fltPeak As Double, fltGain As Double
        Dim udtCrossings() As udtCrossingXY, shtSource() As Short
        
        ReDim shtSource(UBound(srcSamples))
        Buffer.BlockCopy(srcSamples, 0, shtSource, 0, Buffer.ByteLength(srcSamples))
        
        'adjust strength to [0.0 to 1.0]
        If dblCompressionLevel <= 0.0R Then GoTo proc_done
        If dblCompressionLevel >= 1.0R Then GoTo proc_done
        ' Example: a level of 0.5 gives 0.5 / 3 ≈ 0.1667, so e ≈ 0.8333. The exponent always stays
        ' between about 0.667 and 1.
        dblCompressionLevel /= 3.0R
        dblCompressionLevel = 1.0R - dblCompressionLevel
        
        'process
        Select Case uChannels
            
            Case udtLxR.a_LeftOnly
                'volume-crossings analysis
                udtCrossings = fnCrossingsPeakwise(shtSource, udtChannelSelect.a_Only_Channel_Left)
                ' At least three entries are needed, because the first and last crossing entries
                ' are never scaled.
                If UBound(udtCrossings) > 1 Then
                    For i = 1 To UBound(udtCrossings) - 1
                        ' A peak of 0 would make the gain 0/0 (NaN), which CShort cannot convert,
                        ' so the error handler would return the unprocessed copy.
                        fltPeak = udtCrossings(i).b_AbsoluteMax
                        ' Example with e ≈ 0.8333: a peak of 10000 gets a gain of about 0.209 and
                        ' ends near 2087, while a peak of 1000 gets about 0.306 and ends near 306.
                        ' A 10:1 ratio shrinks to about 6.8:1.
                        fltGain = 0.96875R * (fltPeak ^ dblCompressionLevel) / fltPeak
                        For i2 = udtCrossings(i).a_IndexAmp.a_Index_From To udtCrossings(i).a_IndexAmp.b_Index_To Step 2
                            shtSource(i2) = CShort(shtSource(i2) * fltGain)
                        Next i2
                    Next i
                End If
                
            ' Each channel gets its own crossing analysis, so the two channels are compressed
            ' independently.
            Case udtLxR.b_BothSides
                'left side
                'volume-crossings analysis
                udtCrossings = fnCrossingsPeakwise(shtSource, udtChannelSelect.a_Only_Channel_Left)
                If UBound(udtCrossings) > 1 Then
                    For i = 1 To UBound(udtCrossings) - 1
                        fltPeak = udtCrossings(i).b_AbsoluteMax
                        fltGain = 0.96875R * (fltPeak ^ dblCompressionLevel) / fltPeak
                        For i2 = udtCrossings(i).a_IndexAmp.a_Index_From To udtCrossings(i).a_IndexAmp.b_Index_To Step 2
                            shtSource(i2) = CShort(shtSource(i2) * fltGain)
                        Next i2
                    Next i
                End If
                
                'right side
                'volume-crossings analysis
                udtCrossings = fnCrossingsPeakwise(shtSource, udtChannelSelect.b_Only_Channel_Right)
                If UBound(udtCrossings) > 1 Then
                    For i = 1 To UBound(udtCrossings) - 1
                        fltPeak = udtCrossings(i).b_AbsoluteMax
                        fltGain = 0.96875R * (fltPeak ^ dblCompressionLevel) / fltPeak
                        For i2 = udtCrossings(i).a_IndexAmp.a_Index_From To udtCrossings(i).a_IndexAmp.b_Index_To Step 2
                            shtSource(i2) = CShort(shtSource(i2) * fltGain)
                        Next i2
                    Next i
                End If
                
            Case udtLxR.c_RightOnly
                'volume-crossings analysis
                udtCrossings = fnCrossingsPeakwise(shtSource, udtChannelSelect.b_Only_Channel_Right)
                If UBound(udtCrossings) > 1 Then
                    For i = 1 To UBound(udtCrossings) - 1
                        fltPeak = udtCrossings(i).b_AbsoluteMax
                        fltGain = 0.96875R * (fltPeak ^ dblCompressionLevel) / fltPeak
                        For i2 = udtCrossings(i).a_IndexAmp.a_Index_From To udtCrossings(i).a_IndexAmp.b_Index_To Step 2
                            shtSource(i2) = CShort(shtSource(i2) * fltGain)
                        Next i2
                    Next i
                End If
                
        End Select
        
proc_done:
        
        'return processed samples
        fnVolumeCompress = shtSource
        Exit Function
        
out_of_memory:
        On Error Resume Next
        ReDim shtSource(0)
        If UBound(srcSamples) > 0 Then
            ReDim shtSource(UBound(srcSamples))
            Buffer.BlockCopy(srcSamples, 0, shtSource, 0, Buffer.ByteLength(srcSamples))
        End If
        fnVolumeCompress = shtSource
        Exit Function
        
    End Function
    
    ''' <summary>
    ''' Acts as a whole-buffer gate rather than a per-wave one: if the selected channel's RMS
    ''' percentage is below dblThreshold, every sample of that channel is set to zero, and otherwise
    ''' the copy is returned unchanged.
    ''' </summary>
    Public Function fnVolumeExpand(ByRef srcSamples() As Short, Optional dblThreshold As Double = 0.2R, Optional uChannels As udtLxR = udtLxR.b_BothSides) As Short()
        On Error GoTo out_of_memory
        
        Dim i As Integer
        Dim fltRms As Double, shtSource() As Short
        
        ReDim shtSource(UBound(srcSamples))
        Buffer.BlockCopy(srcSamples, 0, shtSource, 0, Buffer.ByteLength(srcSamples))
        
        'adjust strength to [0.0 to 1.0]
        If dblThreshold < 0.0R Then GoTo proc_done
        If dblThreshold > 1.0R Then GoTo proc_done
        
        'process
        Select Case uChannels
            
            Case udtLxR.a_LeftOnly
                'check samples-rms level
                fltRms = fnRmsScan(shtSource, udtLxR.a_LeftOnly, True).a_Percent
                ' Example: with the default threshold of 0.2 and a measured RMS of 0.15, the whole
                ' left channel is silenced.
                If fltRms < dblThreshold Then
                    For i = 0 To UBound(shtSource) - 1 Step 2
                        shtSource(i) = 0
                    Next
                End If
                
            Case udtLxR.b_BothSides
                'check samples-rms level
                fltRms = fnRmsScan(shtSource, udtLxR.b_BothSides, True).a_Percent
                If fltRms < dblThreshold Then
                    For i = 0 To UBound(shtSource)
                        shtSource(i) = 0
                    Next
                End If
                
            Case udtLxR.c_RightOnly
                'check samples-rms level
                fltRms = fnRmsScan(shtSource, udtLxR.c_RightOnly, True).a_Percent
                If fltRms < dblThreshold Then
                    ' Only odd indices are zeroed, so the left channel keeps its samples.
                    For i = 1 To UBound(shtSource) Step 2
                        shtSource(i) = 0
                    Next
                End If
                
        End Select
        
proc_done:
        
        'return processed samples
        fnVolumeExpand = shtSource
        Exit Function
        
' Any error returns an unprocessed copy of the input; a one-sample input comes back as a single
' zero.
out_of_memory:
        On Error Resume Next
        ReDim shtSource(0)
        If UBound(srcSamples) > 0 Then
            ReDim shtSource(UBound(srcSamples))
            Buffer.BlockCopy(srcSamples, 0, shtSource, 0, Buffer.ByteLength(srcSamples))
        End If
        fnVolumeExpand = shtSource
        Exit Function
        
    End Function
    
End Module
