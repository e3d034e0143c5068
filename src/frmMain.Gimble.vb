' Declares the form's effect ordering and its mixer and flag state, and routes mouse events from
' the gimble picture, the pause button and the speaker icons. Presses on the pause button are
' passed unchanged to the preview pause handlers, so both buttons act alike. On the picture and
' speaker icons, a right-button press shows a help message and the matching release withdraws it,
' so help stays up only while the button is held. For the picture, the help text depends on which
' effect interface frame is visible.
Partial Public NotInheritable Class frmMain
    Inherits System.Windows.Forms.Form

    'VECTORS FOR ALL EFFECTS ** ADDING A NEW EFFECT MUST BE ADDED HERE.
    Private Enum udtEffect As Integer
        ''' <summary>
        ''' Each letter prefix follows the numeric value, so sorting the names alphabetically gives
        ''' the same order as the values 0 to 12.
        ''' </summary>
        a_Limiter = 0
        b_Booster = 1
        c_Decreaser = 2
        d_Increaser = 3
        e_Compressor = 4
        f_Noisegate = 5
        g_Targeter = 6
        h_Normalizer = 7
        i_Widener = 8
        j_Clipper = 9
        k_TapeSim = 10
        l_Reverb = 11
        m_Dither = 12
    End Enum

    'GENERAL INTEGERS:
    Private intLoudestByteX As Boolean = False
    Private booleanMuteAll As Integer = 0

    'MIXER INDEXING AND VOLUMIZATION:
    Private wgMixTrackIndexBypass As Integer = -1
    ''' <summary>
    ''' The indices start at -1, which is outside any zero-based range, and each volume below starts
    ''' at 0, so none of them holds a real track or level until it is assigned.
    ''' </summary>
    Private wgMixTrackIndexEffMin As Integer = -1
    Private wgMixTrackIndexEffMed As Integer = -1
    Private wgMixTrackIndexEffMax As Integer = -1
    Private wgMixTrackVolBypass As Double = 0
    Private wgMixTrackVolEffMin As Double = 0
    Private wgMixTrackVolEffMed As Double = 0
    Private wgMixTrackVolEffMax As Double = 0

    'GENERAL FLAGS:
    Private userIsPreviewing As Boolean = False
    Private genericsAreReady As Boolean = False

    'TIMING STUFF:
    Private audioTimingSynch As Stopwatch = New Stopwatch

    'HELPSTUFF:
    Private toolTipMain As New ToolTip

    ''' <summary>
    ''' Forwards the same sender and arguments, so the preview pause handler sees the press exactly
    ''' as it arrived on this button.
    ''' </summary>
    Private Sub cmdGimblePause_MouseDown(sender As Object, e As MouseEventArgs) Handles cmdGimblePause.MouseDown
        cmdPreviewPause_MouseDown(sender, e)
    End Sub

    ''' <summary>
    ''' Forwards the release the same way, so the two pause buttons stay paired on both press and
    ''' release.
    ''' </summary>
    Private Sub cmdGimblePause_MouseUp(sender As Object, e As MouseEventArgs) Handles cmdGimblePause.MouseUp
        cmdPreviewPause_MouseUp(sender, e)
    End Sub

    Private Sub picGimble_MouseDown(sender As Object, e As MouseEventArgs) Handles picGimble.MouseDown
        ' Only the right button opens help; any other button does nothing here.
        If e.Button = MouseButtons.Right Then
            invokeHelpGimble()
        End If
    End Sub

    Private Sub picGimble_MouseUp(sender As Object, e As MouseEventArgs) Handles picGimble.MouseUp
        If e.Button = MouseButtons.Right Then
            ' Releasing the right button withdraws the help raised on press, so help shows only
            ' while the button is held.
            revokeHelp()
        End If
    End Sub

    Private Sub picSpkOpen_MouseDown(sender As Object, e As MouseEventArgs) Handles picSpkOpen.MouseDown
        If e.Button = MouseButtons.Right Then
            ' The message is passed first and the title second, the same order every help call in
            ' this file uses.
            invokeHelp("Click this PLAY button to hear your selected OPEN file using your system's sound player.", "Listen to your file...")
        End If
    End Sub

    Private Sub picSpkOpen_MouseUp(sender As Object, e As MouseEventArgs) Handles picSpkOpen.MouseUp
        If e.Button = MouseButtons.Right Then
            revokeHelp()
        End If
    End Sub

    Private Sub picSpkSave_MouseDown(sender As Object, e As MouseEventArgs) Handles picSpkSave.MouseDown
        If e.Button = MouseButtons.Right Then
            invokeHelp("Click this PLAY button to hear your selected SAVE-AS file using your system's sound player.", "Listen to your file...")
        End If
    End Sub

    Private Sub picSpkSave_MouseUp(sender As Object, e As MouseEventArgs) Handles picSpkSave.MouseUp
        If e.Button = MouseButtons.Right Then
            revokeHelp()
        End If
    End Sub

    Private Sub invokeHelpGimble()
        ' Each frame is tested on its own rather than in an Else chain. If no frame is visible,
        ' nothing is shown. If, say, both the amp and clipper frames were visible, invokeHelp
        ' would run twice, amp first and clipper second.
        If fraIfaceAmp.Visible Then
            invokeHelp("Move the vertical sliders apart for a louder signal, or closer together for a quieter track. Type-I is usually quieter, while Type-II is fairly loud.", "Amp boosting / cutting...")
        End If
        If fraIfaceClipper.Visible Then
            invokeHelp("Move the top vertical slider up for a larger growl, or down for a slight effect. Type-I is borderline destructive for vocal exciters, while Type-II is more suitable for meaty guitars.", "Peak saturation...")
        End If
        If fraIfaceDither.Visible Then
            invokeHelp("Move the top vertical slider up for a more pronounced noise signal, or down for a subtle carrier. Type-I is barely noticeable going 16 to 8 bit, while Type-II does a more obvious job.", "Bit dithering...")
        End If
        If fraIfaceLimit.Visible Then
            invokeHelp("Move the top vertical slider up for slight limiting of very high peaks, or down for a tougher reduction in fast-moving signals. Type-I is hard with deep reduction, while Type-II is only active in the louder peaks.", "Spike limiting...")
        End If
        If fraIfaceNoise.Visible Then
            invokeHelp("Move the bottom vertical slider down for a more aggressive gate, or up if you only want to reduce very quiet signals. Type-I lets most signal tails roll off naturally, while Type-II might cut them prematurely.", "Noise reduction...")
        End If
        If fraIfaceReverb.Visible Then
            invokeHelp("Move all the sliders apart for a rich reverb, or closer together for a small space. Type-I is fairly subtle, while Type-II is drenched in thickness.", "Analogue reverb...")
        End If
        If fraIfaceRMS.Visible Then
            invokeHelp("Move the top vertical slider up for a signal in the higher areas of volume, or down for a quieter track. Type-I is very quiet, while Type-II is 'radio' loud.", "RMS targeting...")
        End If
        If fraIfaceWarmth.Visible Then
            invokeHelp("Move the top vertical slider up for a warmer signal, or down for a less obvious effect. Type-I is hardly noticeable, while Type-II is very warm and magnetic.", "Analogue simulation...")
        End If
        If fraIfaceWidth.Visible Then
            invokeHelp("Move the horizontal sliders apart for a wider soundstage, or closer together for a more mono image. Type-I is fairly mono, while Type-II is fairly wide.", "Soundstage manipulation...")
        End If
    End Sub

    ''' <summary>
    ''' InitializeComponent creates the designer controls that the Handles clauses above attach to,
    ''' so it runs first in the constructor.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

End Class
