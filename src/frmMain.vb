' Holds the state of the main window: an audio player, file and folder paths for opening and
' saving, and two parallel groups of analysis data, one for a source and one for a destination. It
' also keeps preview settings with temporary wave file paths, two waveform image plots and two key
' objects. Only field declarations appear here, with no methods.
Partial Public NotInheritable Class frmMain
    Inherits System.Windows.Forms.Form


    ' **************************************************************************************************
    '   Variables
    ' **************************************************************************************************

    'Player:
    Private wgMixer As WaveGenix.AudioPlayer

    Private IsLoudestAmplitude As Boolean


    Private currentCursor As System.Windows.Forms.Cursor

    Dim userCancel As Boolean

    Dim arrayPathOpen() As String
    Dim arrayPathSave() As String
    Dim folPathOpen As String
    Dim folPathSave As String


    Dim SelectedChannel As Short


    ''' <summary>
    ''' The Destination group below matches this one field for field: an AudioInfo plus, per channel
    ''' (L and R), an RMS map, an amplitude map and an integer PipSecs array.
    ''' </summary>
    Dim SourceScanInfo As modWaveWrapper7.AudioInfo
    Dim SourceRmsMapL() As Double
    Dim SourceRmsMapR() As Double
    Dim SourceAmpMapL() As Double
    Dim SourceAmpMapR() As Double
    Dim SourcePipSecsL() As Integer
    Dim SourcePipSecsR() As Integer

    Dim DestinationScanInfo As modWaveWrapper7.AudioInfo
    Dim DestinationRmsMapL() As Double
    Dim DestinationRmsMapR() As Double
    Dim DestinationAmpMapL() As Double
    Dim DestinationAmpMapR() As Double
    Dim DestinationPipSecsL() As Integer
    Dim DestinationPipSecsR() As Integer
    ''' <summary>
    ''' Alongside its arrays, the destination also keeps per-channel and combined scalar figures for
    ''' BPM, RMS, maximum amplitude and noise RMS, plus format values and a parameter range.
    ''' </summary>
    Dim DestinationFilename As String
    Dim DestinationBitdepth As Short
    Dim DestinationChannels As Short
    Dim DestinationSamplerate As Short
    Dim DestinationTimeSeconds As Double
    Dim DestinationBpmLeft As Double
    Dim DestinationBpmRight As Double
    Dim DestinationBpmCombined As Double
    Dim DestinationRmsLeft As Double
    Dim DestinationRmsRight As Double
    Dim DestinationRmsCombined As Double
    Dim DestinationMaxAmpLeft As Double
    Dim DestinationMaxAmpRight As Double
    Dim DestinationMaxAmpCombined As Double
    Dim DestinationNoiseRmsLeft As Double
    Dim DestinationNoiseRmsRight As Double
    Dim DestinationNoiseRmsCombined As Double
    Dim DestinationParameter As Double
    Dim DestinationParameterMin As Double
    Dim DestinationParameterMax As Double
    Dim DestinationParameterScale As Double

    ''' <summary>
    ''' Preview state: a position, centre percentage and length in seconds, one source segment path,
    ''' three destination temp paths and a ready flag.
    ''' </summary>
    Dim previewPosition As Double
    Dim tmpWavSrcSegment As String
    Dim tmpWavDst1 As String
    Dim tmpWavDst2 As String
    Dim tmpWavDst3 As String
    Dim prevPosCentrePcent As Double
    Dim prevLenSeconds As Double
    Dim previewIsReady As Boolean
    Dim EffParam As Double

    ''' <summary>
    ''' Each source channel gets its own waveform image, and no destination image is declared among
    ''' these fields.
    ''' </summary>
    Dim SourceImagePlotLeft As clsWaveImage7
    Dim SourceImagePlotRight As clsWaveImage7

    'The keys:
    Private unlock_demo_version As software_unlocking_key_code
    Private register_full_version As software_unlocking_key_code

End Class
