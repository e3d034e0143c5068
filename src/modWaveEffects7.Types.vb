Partial Module modWaveEffects7

    ''' <summary>
    ''' Channels an effect works on, numbered as the form's channel choice: -1 left, 0 both,
    ''' 1 right. Both is 0, so an unset udtLxR means both sides (fnWrap_StereoWidth relies on it).
    ''' </summary>
    Public Enum udtLxR
        a_LeftOnly = -1
        b_BothSides
        c_RightOnly
    End Enum

    ''' <summary>
    ''' One channel of an interleaved stereo buffer; left is 0. fnWrap_Reverb hands these values
    ''' on as udtLxR, where 0 means both sides and 1 the right only.
    ''' </summary>
    Public Enum udtChannelSelect
        a_Only_Channel_Left
        b_Only_Channel_Right
    End Enum

    ''' <summary>
    ''' Label of one sample against its same-channel neighbours (fnDescribeSamples).
    ''' </summary>
    Public Enum udtSampleDescription
        a_Positive
        b_ZeroCrossingUpward
        c_ZeroFlatlining
        d_ZeroCrossingDownward
        e_Negative
    End Enum

    ''' <summary>
    ''' Shape of one segment of fnPeakScan. The member e is never named, so f_Unknown is 5.
    ''' </summary>
    Public Enum udtBumpStyle
        a_CyclePosNeg
        b_PeakPos
        c_SilenceZero
        d_TroughNeg
        f_Unknown = 5
    End Enum

    ''' <summary>
    ''' How fnFractals goes on; fnPeakScan passes c_SaveComposite as the number 2.
    ''' </summary>
    Public Enum udtContinueFractals
        c_SaveComposite = 2
    End Enum

    ''' <summary>
    ''' One segment of a channel: its span, loudest point, loudness and gain limits.
    ''' </summary>
    Public Structure udtPeak
        Dim a_xFrom As Integer
        Dim b_xTo As Integer
        Dim c_xMaxMin As Integer
        Dim d_yAbsMax As Double
        Dim e_yStyle As udtBumpStyle
        Dim f_yRms As Double
        Dim g_yRmsAverage As Double
        Dim h_isFractal As Boolean
        Dim i_fractalLevel As Short
        Dim k_isPip As Boolean
        Dim l_volFactorMax As Double
        Dim m_volFactorMin As Double
    End Structure

    ''' <summary>
    ''' A span between two crossings and its largest value.
    ''' </summary>
    Public Structure udtCrossMax
        Dim a_Cross_xFrom As Integer
        Dim b_Cross_xTo As Integer
        Dim c_Max_yValue As Double
    End Structure

    ''' <summary>
    ''' Indexes of a span and its highest and lowest sample.
    ''' </summary>
    Public Structure udtIndexAmp
        Dim a_Index_From As Integer
        Dim b_Index_To As Integer
        Dim c_Amp_Max As Short
        Dim d_Amp_Min As Short
    End Structure

    ''' <summary>
    ''' One span of fnCrossingsPeakwise and its absolute maximum.
    ''' </summary>
    Public Structure udtCrossingXY
        Dim a_IndexAmp As udtIndexAmp
        Dim b_AbsoluteMax As Double
    End Structure

    ''' <summary>
    ''' A level as a fraction of full scale.
    ''' </summary>
    Public Structure udtDbPercent
        Dim a_Percent As Double
    End Structure

    ''' <summary>
    ''' A gain and the channels it is for (fnProcessDynamics).
    ''' </summary>
    Public Structure udtFactor
        Dim a_Channels As udtLxR
        Dim c_Factor As udtDbPercent
    End Structure

End Module
