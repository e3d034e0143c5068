''' <summary>
''' Turns the raw PCM bytes of a data chunk into interleaved 16-bit stereo samples (left at even
''' indexes, right at odd ones) and back. Every routine traps its own errors and hands back a
''' one-element array instead of raising.
''' </summary>
Module modWaveConvert7

    Public Enum enuChannels
        a_Mono = 0
        b_Stereo = 1
    End Enum

    ''' <summary>
    ''' a_08_Bit_Dither is for writing only: 8-bit output with a little noise added before the
    ''' reduction. The header of such a file still says 8 bits.
    ''' </summary>
    Public Enum enuBitDepth
        a_08_Bit = 0
        b_16_Bit = 1
        c_24_Bit = 2
        d_32_Bit = 3
        a_08_Bit_Dither = 4
    End Enum

    ' ##################################################################################################
    ' #####                      FILE BYTES (ANY DEPTH) TO 16-BIT STEREO                          #####
    ' ##################################################################################################
    Public Function fnConvertTo16x2(ByRef SourceBytes() As Byte, ByVal BitDepth As enuBitDepth, ByVal Channels As enuChannels) As Short()
        On Error GoTo Err_Handler
        ' 8-bit is unsigned with 128 as silence; the wider depths are signed, and their top two
        ' bytes are the 16-bit sample.
        Dim BytesPerSample As Integer = fnBytesPerSample(BitDepth)
        Dim ChannelCount As Integer = 1
        If Channels = enuChannels.b_Stereo Then ChannelCount = 2
        Dim Frames As Integer = (UBound(SourceBytes) + 1) \ (BytesPerSample * ChannelCount)
        If Frames < 1 Then GoTo Err_Handler
        Dim SamplesOut(Frames * 2 - 1) As Short
        Dim Values As Integer = Frames * ChannelCount
        Dim i As Integer
        Dim Sample As Short
        For i = 0 To Values - 1
            If BytesPerSample = 1 Then
                Sample = CShort((CInt(SourceBytes(i)) - 128) * 256)
            Else
                Sample = BitConverter.ToInt16(SourceBytes, i * BytesPerSample + BytesPerSample - 2)
            End If
            If ChannelCount = 2 Then
                SamplesOut(i) = Sample
            Else
                ' --- Mono goes to both sides...
                SamplesOut(i * 2) = Sample
                SamplesOut(i * 2 + 1) = Sample
            End If
        Next i
        fnConvertTo16x2 = SamplesOut
        Exit Function
Err_Handler:
        On Error Resume Next
        ReDim fnConvertTo16x2(0)
    End Function

    ' ##################################################################################################
    ' #####                      16-BIT STEREO TO FILE BYTES (ANY DEPTH)                          #####
    ' ##################################################################################################
    Public Function fnConvertFrom16x2(ByRef SourceSamples() As Short, ByVal BitDepth As enuBitDepth, ByVal Channels As enuChannels) As Byte()
        On Error GoTo Err_Handler
        Dim BytesPerSample As Integer = fnBytesPerSample(BitDepth)
        Dim ChannelCount As Integer = 1
        If Channels = enuChannels.b_Stereo Then ChannelCount = 2
        Dim Frames As Integer = (UBound(SourceSamples) + 1) \ 2
        If Frames < 1 Then GoTo Err_Handler
        Dim Values As Integer = Frames * ChannelCount
        Dim BytesOut(Values * BytesPerSample - 1) As Byte
        Dim Noise As New Random()
        Dim i As Integer
        Dim Sample As Integer
        For i = 0 To Values - 1
            If ChannelCount = 2 Then
                Sample = SourceSamples(i)
            Else
                ' --- Mono takes the mean of both sides...
                Sample = (CInt(SourceSamples(i * 2)) + CInt(SourceSamples(i * 2 + 1))) \ 2
            End If
            If BytesPerSample = 1 Then
                ' Triangular noise of about one 8-bit step hides the reduction's distortion.
                If BitDepth = enuBitDepth.a_08_Bit_Dither Then Sample += Noise.Next(-128, 129) + Noise.Next(-128, 129)
                Sample = (Sample + 32768 + 128) \ 256
                If Sample > 255 Then Sample = 255
                If Sample < 0 Then Sample = 0
                BytesOut(i) = CByte(Sample)
            Else
                ' --- The 16 bits fill the top of the wider sample, the rest stays zero...
                BytesOut(i * BytesPerSample + BytesPerSample - 2) = CByte(Sample And &HFF)
                BytesOut(i * BytesPerSample + BytesPerSample - 1) = CByte((Sample >> 8) And &HFF)
            End If
        Next i
        fnConvertFrom16x2 = BytesOut
        Exit Function
Err_Handler:
        On Error Resume Next
        ReDim fnConvertFrom16x2(0)
    End Function

    Private Function fnBytesPerSample(ByVal BitDepth As enuBitDepth) As Integer
        Select Case BitDepth
            Case enuBitDepth.b_16_Bit : Return 2
            Case enuBitDepth.c_24_Bit : Return 3
            Case enuBitDepth.d_32_Bit : Return 4
            Case Else : Return 1
        End Select
    End Function

End Module
