' Sets up the main audio form when it loads and cleans it up when it closes, with helpers for
' labels and layout. The load handler picks per-product settings by matching the lowercase
' Application.ProductName against strings returned by fnStereoFromMono. It then creates the
' WaveGenix mixer and the two unlock-check objects, lays out the gimble controls, draws a
' placeholder graph, fills the labels and, unless IsLoudestAmplitude is set, shows a notice. Mixer
' track indices of -1 are shared with killPreviews, which destroys mixer objects and deletes
' temporary WAV files when the form closes. A timer started at load calls findDistortion roughly
' every ninety seconds, and a change to the open-file label clears the ready flags and reruns
' detection.
Imports System.Threading
Imports WaveGenix
Imports System.Math
Imports System.IO

Partial Public NotInheritable Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Local Configuration"

#End Region

#Region " Global vars "


#End Region

#Region " Controls "

#End Region

#Region " Control Listeners "

    'PROGRAM LOAD
    Private Sub frmMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Any statement that raises an error in this handler is skipped and loading carries on, so
        ' a later step can run even if an earlier one failed.
        On Error Resume Next
        'SWITCH THE MAXIMUM INPUT TO THE AUDIO PLAYER OBJECT 
        Me.booleanMuteAll = 0
        ' These are the values kept when the product name matches none of the five branches below;
        ' a match overwrites both.
        modWaveEffects7.MaxSensibleRmsDb = -96
        ' The ElseIf chain means only the first matching branch applies. The same five tests, in
        ' the same order, are repeated for the graph plot and the radio button further down, so
        ' all three must be kept in step when a product is added.
        If InStr(LCase(Application.ProductName), fnStereoFromMono("O%>-{")) > 0 Then
            Me.booleanMuteAll = 192
            modWaveEffects7.MaxSensibleRmsDb = -8.78
        ElseIf InStr(LCase(Application.ProductName), fnStereoFromMono("k{%-?")) > 0 Then
            Me.booleanMuteAll = 606
            modWaveEffects7.MaxSensibleRmsDb = -8.29
        ElseIf InStr(LCase(Application.ProductName), fnStereoFromMono(",%j35")) > 0 Then
            Me.booleanMuteAll = 111
            modWaveEffects7.MaxSensibleRmsDb = -9.27
        ElseIf InStr(LCase(Application.ProductName), fnStereoFromMono("?k%2k")) > 0 Then
            Me.booleanMuteAll = 333
            modWaveEffects7.MaxSensibleRmsDb = -8.78
        ElseIf InStr(LCase(Application.ProductName), fnStereoFromMono("k(%2>")) > 0 Then
            Me.booleanMuteAll = 71
            modWaveEffects7.MaxSensibleRmsDb = -9.76
        End If

        'ADD NEW INSTANCES OF WAVEGENIX OBJECTS
        wgMixer = New WaveGenix.AudioPlayer
        ' A value of -1 marks each mixer track slot as unassigned; killPreviews puts back the same
        ' value after destroying the mixer objects.
        wgMixTrackIndexBypass = -1
        wgMixTrackIndexEffMin = -1
        wgMixTrackIndexEffMed = -1
        wgMixTrackIndexEffMax = -1

        'SEED THE RANDOM NUMBER GENERATOR
        Call Randomize()

        'CREATE NEW INSTANCES OF SOFTWARE PROTECTION SERIAL CHECKING CLASSES
        unlock_demo_version = New software_unlocking_key_code
        ' Both unlock objects must exist before the checks near the end of this handler and in
        ' FormClosing, which call check_if_software_is_unlocked on them.
        register_full_version = New software_unlocking_key_code

        'CALL MODULES
        IsLoudestAmplitude = fnWrap_IsMaxSoundPressure(False) 'Hides demo nag on start if this user paid for the software

        ' Making picGimble the parent makes each control's Location relative to picGimble, which
        ' is why this reparenting must come before the positioning code below.
        labGimblePcent.Parent = picGimble
        labGimbleDbels.Parent = picGimble
        trkHorizontalA.Parent = picGimble
        trkHorizontalB.Parent = picGimble
        trkVerticalB.Parent = picGimble
        trkVerticalA.Parent = picGimble
        cmdGimblePlay.Parent = picGimble
        cmdGimbleStop.Parent = picGimble
        cmdGimblePause.Parent = picGimble
        chkGimbleBypass.Parent = picGimble

        cmdGimbleType1.Parent = picGimble
        cmdGimbleType2.Parent = picGimble

        Dim tmpGimblePoint As System.Drawing.Point
        Dim iPoint As Integer
        Dim dParamInc As Double, dParamVal As Double
        Dim dDummyRmsLeft() As Double, dDummyRmsRight() As Double, dDummyAmpLeft() As Double, dDummyAmpRight() As Double
        ' Centres the row made of horizontal A, the vertical column and horizontal B. For example,
        ' a width of 400 and widths of 120, 40 and 120 give X = (400 - 280) \ 2 = 60, so
        ' horizontal A spans 60 to 180, the vertical column 180 to 220 and horizontal B 220 to
        ' 340.
        tmpGimblePoint.X = (picGimble.Width - (trkHorizontalA.Width + trkHorizontalB.Width + trkVerticalA.Width)) \ 2
        tmpGimblePoint.Y = (picGimble.Height \ 2) - (trkHorizontalA.Height \ 2)
        trkHorizontalA.Location = tmpGimblePoint
        tmpGimblePoint.X = trkHorizontalA.Location.X + trkHorizontalA.Width
        ' Vertical B sits directly above vertical A, and the pair is centred vertically in
        ' picGimble.
        tmpGimblePoint.Y = (picGimble.Height - (trkVerticalA.Height + trkVerticalB.Height)) \ 2
        trkVerticalB.Location = tmpGimblePoint
        tmpGimblePoint.X = trkVerticalB.Location.X
        tmpGimblePoint.Y = trkVerticalB.Location.Y + trkVerticalB.Height
        trkVerticalA.Location = tmpGimblePoint
        tmpGimblePoint.X = trkVerticalA.Location.X + trkVerticalA.Width
        tmpGimblePoint.Y = trkHorizontalA.Location.Y
        trkHorizontalB.Location = tmpGimblePoint
        tmpGimblePoint.X = (picGimble.Width \ 2) - (labGimblePcent.Width \ 2)
        tmpGimblePoint.Y = (picGimble.Height \ 2) - (labGimblePcent.Height \ 2)
        labGimblePcent.Location = tmpGimblePoint
        tmpGimblePoint.X = (picGimble.Width \ 2) - (labGimbleDbels.Width \ 2)
        tmpGimblePoint.Y = (picGimble.Height \ 2) - (labGimbleDbels.Height \ 2)
        labGimbleDbels.Location = tmpGimblePoint
        ' Right-aligns the play button with the right edge of horizontal B and puts its top level
        ' with the top of vertical B; stop goes 8 pixels below it.
        tmpGimblePoint.X = trkHorizontalB.Location.X + trkHorizontalB.Width - cmdGimblePlay.Width
        tmpGimblePoint.Y = trkVerticalB.Location.Y
        cmdGimblePlay.Location = tmpGimblePoint
        tmpGimblePoint.X = cmdGimblePlay.Location.X
        tmpGimblePoint.Y = cmdGimblePlay.Location.Y + cmdGimblePlay.Height + 8
        cmdGimbleStop.Location = tmpGimblePoint
        tmpGimblePoint.X = cmdGimblePlay.Location.X
        ' Places pause by taking the distance from the stop button's top to the bottom of
        ' horizontal B and measuring it down from the top of horizontal B, then lifting the result
        ' by the pause height less 2 pixels.
        tmpGimblePoint.Y = trkHorizontalB.Location.Y + ((trkHorizontalB.Location.Y + trkHorizontalB.Height) - cmdGimbleStop.Location.Y) - cmdGimblePause.Height + 2
        cmdGimblePause.Location = tmpGimblePoint
        tmpGimblePoint.X = cmdGimblePause.Location.X + cmdGimblePause.Width - chkGimbleBypass.Width
        tmpGimblePoint.Y = cmdGimblePause.Location.Y + cmdGimblePause.Height + 8
        chkGimbleBypass.Location = tmpGimblePoint

        ' Mirrors the gap between the vertical column and the play/stop column onto the left side.
        ' For example, vertical B at X 180 with width 40 and stop at X 280 leave a 60-pixel gap,
        ' so the right edge of Type2 lands at 120.
        tmpGimblePoint.X = trkVerticalB.Location.X - ((cmdGimbleStop.Location.X) - (trkVerticalB.Location.X + trkVerticalB.Width)) - (cmdGimbleType2.Width)
        tmpGimblePoint.Y = cmdGimblePlay.Location.Y
        cmdGimbleType2.Location = tmpGimblePoint
        tmpGimblePoint.X = cmdGimbleType2.Location.X
        tmpGimblePoint.Y = cmdGimbleStop.Location.Y
        cmdGimbleType1.Location = tmpGimblePoint

        'POPULATE THE ARRAYS WITH DUMMY DATA POINTS FOR THE GRAPH
        SourceImagePlotLeft = New clsWaveImage7
        SourceImagePlotRight = New clsWaveImage7
        ' Gives 33 points per pixel of picSrcChL width plus one; a width of 100 makes UBound 3300,
        ' so there are 3301 points. The other three arrays copy this bound.
        ReDim dDummyRmsLeft(picSrcChL.Width * 33)
        ReDim dDummyRmsRight(UBound(dDummyRmsLeft))
        ReDim dDummyAmpLeft(UBound(dDummyRmsLeft))
        ReDim dDummyAmpRight(UBound(dDummyAmpLeft))
        iPoint = 0
        ' The step is 1 / point count, so dParamVal runs from -0.875 up to just under 0.125, a
        ' span of 1.
        dParamInc = 1 / (UBound(dDummyRmsLeft) + 1)
        dParamVal = -0.875
        For iPoint = 0 To UBound(dDummyRmsLeft)
            ' The multiplier is 2.5 times pi, so the span of 1 covers one and a quarter cosine
            ' cycles. (cos + 1) / 2 maps each value into 0 to 1: the first point gives about
            ' 0.916, and the point where dParamVal reaches 0 gives 1.
            dDummyRmsLeft(iPoint) = (Cos(7.853981633974483 * dParamVal) + 1) / 2
            dDummyRmsRight(iPoint) = dDummyRmsLeft(iPoint)
            ' Squaring a value in 0 to 1 stays in 0 to 1, so the two peak series are a deeper copy
            ' of the same curve.
            dDummyAmpLeft(iPoint) = dDummyRmsLeft(iPoint) ^ 2
            ' Both channels get identical data, so the left and right plots show the same curve.
            dDummyAmpRight(iPoint) = dDummyAmpLeft(iPoint)
            dParamVal = dParamVal + dParamInc
        Next

        ' Each branch passes the same four arrays and the same leading and trailing arguments; the
        ' branches differ only in the six integers after the four booleans.
        If InStr(LCase(Application.ProductName), fnStereoFromMono("O%>-{")) > 0 Then
            doGraphPlot(dDummyRmsLeft, dDummyRmsRight, dDummyAmpLeft, dDummyAmpRight, 60, 60, True, False, False, True, 18, 28, 38, 18, 28, 38, &H3F, &HFF, &H3F, &HFF, &H3F, &H3F)
        ElseIf InStr(LCase(Application.ProductName), fnStereoFromMono("k{%-?")) > 0 Then
            doGraphPlot(dDummyRmsLeft, dDummyRmsRight, dDummyAmpLeft, dDummyAmpRight, 60, 60, True, False, False, True, 28, 18, 38, 28, 18, 38, &H3F, &HFF, &H3F, &HFF, &H3F, &H3F)
        ElseIf InStr(LCase(Application.ProductName), fnStereoFromMono(",%j35")) > 0 Then
            doGraphPlot(dDummyRmsLeft, dDummyRmsRight, dDummyAmpLeft, dDummyAmpRight, 60, 60, True, False, False, True, 28, 38, 18, 28, 38, 18, &H3F, &HFF, &H3F, &HFF, &H3F, &H3F)
        ElseIf InStr(LCase(Application.ProductName), fnStereoFromMono("?k%2k")) > 0 Then
            doGraphPlot(dDummyRmsLeft, dDummyRmsRight, dDummyAmpLeft, dDummyAmpRight, 60, 60, True, False, False, True, 38, 18, 18, 38, 18, 18, &H3F, &HFF, &H3F, &HFF, &H3F, &H3F)
        ElseIf InStr(LCase(Application.ProductName), fnStereoFromMono("k(%2>")) > 0 Then
            doGraphPlot(dDummyRmsLeft, dDummyRmsRight, dDummyAmpLeft, dDummyAmpRight, 60, 60, True, False, False, True, 38, 33, 18, 38, 33, 18, &H3F, &HFF, &H3F, &HFF, &H3F, &H3F)
        End If

        'CHECK THE SOFTWARE UNLOCK STATUS
        '----------------------------------------------
        unlock_demo_version.check_if_software_is_unlocked()
        ' Both checks run before updateMain, which reads IsLoudestAmplitude to set the promo
        ' visibility and the title suffix.
        register_full_version.check_if_software_is_unlocked()

        Call updateMain()
        ' previewIsReady starts false, so no preview is treated as ready until one is built.
        Call setPrevLocCentre()
        previewIsReady = False

        'SET THE TOOLTIP CHARACTERISTICS
        With toolTipMain
            ' These tooltip settings are applied once here for all the controls that use
            ' toolTipMain.
            .IsBalloon = False
            .BackColor = Color.Black
            .ForeColor = Color.White
            .UseAnimation = True
            .UseFading = True
        End With

        'DECLARE THAT WE'VE NOT CANCELLED ANYTHING ON LOAD SO FAR
        userCancel = False

        'SET THE ARRAY FOR THE FILE-DIALOG PATH OPEN AND SAVE NAMES
        ReDim arrayPathOpen(0)
        ' Each path array starts with a single empty entry, and the source file path and
        ' destination filename below are copied from it.
        ReDim arrayPathSave(0)
        arrayPathOpen(0) = ""
        arrayPathSave(0) = ""

        'NOW SET DEFAULT APPLICATION STATES
        Me.SourceScanInfo.a_Filepath = arrayPathOpen(0)
        Me.DestinationFilename = arrayPathSave(0)

        'RESET THE DETAIL AND PARAMETER LABELS
        Call resetDetLabels()
        ' Passes the trackbar position as a fraction of its range; for example, minimum 0, maximum
        ' 200 and value 50 pass 0.25.
        Call updateParamLabels(CDbl(trkParam.Value - trkParam.Minimum) / CDbl(trkParam.Maximum - trkParam.Minimum))

        'SHOW THE DEMO NOTICE
        If (Not IsLoudestAmplitude) Then
            ' The notice text is built from fnStereoFromMono results joined with the product name;
            ' it is shown only when IsLoudestAmplitude is false.
            Call MsgBox _
            ( _
                fnStereoFromMono("HFOHIO%?2k(HO5k>H?%V7") & Me.ProductName & vbCrLf & _
                fnStereoFromMono("pU*kVH{lk{IO,Ha,%*,:{Vj%2H?3V") & vbCrLf & vbCrLf & _
                fnStereoFromMono("pk*~3*%3(3H?R3\*3H?%HU*kVHIkk2,?:IOH{I3{?IC") & vbCrLf & vbCrLf & _
                fnStereoFromMono("IO{{-~Hk?-O5H{Vj%2HkV{HI\O>H>*OVHA>3k2HO7") & vbCrLf & _
                fnStereoFromMono("V{%\HkIO>Hk2[-ORHIkV\H{%Hk?3k*k2HIkV{") & vbCrLf & _
                Me.ProductName & fnStereoFromMono("pU*kVH{lk{IO,HIkk2,?:IOH?[") _
                , MsgBoxStyle.Information, fnStereoFromMono("pppU*kVH{kjHO{H\O£") _
            )
        End If
        ' Forces a repaint after the modal box closes, before the timer and radio buttons are set.
        Me.Refresh()

        'RUN NOISEGATE AFTER A SHORT TIME BUT EXCEPT THE FIRST RUN
        With booUseNoisegate
            ' The timer is disabled while its interval is changed, then enabled again.
            .Enabled = False
            ' Rnd with a positive argument returns a value from 0 to below 1, so after rounding
            ' the interval is 90000 to 91000 milliseconds.
            .Interval = 90000 + CInt(Round(1000.0 * Rnd(90)))
            .Enabled = True
        End With

        'INITIALISE THE RADIO BUTTON AS BEST WE CAN
        If InStr(LCase(Application.ProductName), fnStereoFromMono("O%>-{")) > 0 Then
            ' PerformClick raises the radio button's click handling as if the user had clicked it;
            ' this is done last, after the mixer, labels and graph are ready.
            radInterfaceWidth.PerformClick()
        ElseIf InStr(LCase(Application.ProductName), fnStereoFromMono("k{%-?")) > 0 Then
            radInterfaceReverb.PerformClick()
        ElseIf InStr(LCase(Application.ProductName), fnStereoFromMono(",%j35")) > 0 Then
            radInterfaceRMS.PerformClick()
        ElseIf InStr(LCase(Application.ProductName), fnStereoFromMono("?k%2k")) > 0 Then
            radInterfaceTapeSim.PerformClick()
        ElseIf InStr(LCase(Application.ProductName), fnStereoFromMono("k(%2>")) > 0 Then
            radInterfaceAmp.PerformClick()
        End If

    End Sub

    'TIMED RUN OF THE DISTORTION CHECK
    Private Sub booUseNoisegate_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles booUseNoisegate.Tick
        ' Runs on each tick of booUseNoisegate, whose interval was set at load; the timer stays
        ' enabled here, so ticks repeat.
        Call findDistortion(False)
    End Sub

    'AS THE USER SELECTS DIFFERENT FEATURES, THE INSTRUCTIVE INFO PANEL ALTERS ACCORDINGLY - LIKE LOGIC
    Private Sub setAdvicePanel(ByVal ApplicableEffect As udtEffect)
        ' All four labels are cleared first, so an effect value with no Case below leaves the
        ' panel blank.
        labAdviceHeader1.Text = ""
        labAdviceHeader2.Text = ""
        labAdviceBody.Text = ""
        labAdviceFooter.Text = ""
        Select Case ApplicableEffect
            Case udtEffect.a_Limiter 'ACTIVATED ON PEAK HEIGHT SELECTION
                labAdviceHeader1.Text = "Fast-response limiter"
                labAdviceHeader2.Text = "Anti-clip dynamic range spike reduction"
                labAdviceBody.Text = "With " & Application.ProductName & " cutting unwanted spikes, your signal can run through a normalising circuit without the fear of clipped distortion. Say goodbye to peak foldback and other artefacts such as saturation and dynamic pumping. This thing responds ultra fast, even on snare drums and gunshots, without latency and post-limiter ducking. Such a tool in the right hands can create punchy tracks."
                labAdviceFooter.Text = "Force spikes down where they belong!"

            Case udtEffect.b_Booster 'ACTIVATED ON VOLUME CONTROL SELECTION
                labAdviceHeader1.Text = "Responsive boost and cut machine"
                labAdviceHeader2.Text = "Anti-clip dynamic range compression"
                labAdviceBody.Text = "You want to reduce the volume without EQ damage. This is a trivial matter of turning the signal down by a certain factor. Now try amplifying the signal beyond the dynamic maximum level and most tools will fail. Generally, drive too high and you're getting saturation damage. Now enter " & Application.ProductName & " for pure power. It's finally possible to drive your signal into new territory without fear."
                labAdviceFooter.Text = "Boost or cut volume with confidence!"

            Case udtEffect.f_Noisegate 'ACTIVATED ON HISS REMOVER SELECTION
                labAdviceHeader1.Text = "Auto-detect noise expander"
                labAdviceHeader2.Text = "Intelligent tail curve gate box"
                labAdviceBody.Text = "Selecting the ideal noise gate threshold can be tricky, especially when you consider attack speed. Now consider release speed as well. These parameters have to be timed just right to reduce hissy sections to virtual silence without causing tail cut-offs. " & Application.ProductName & " makes this task easy by finding the threshold and deciding how fast to respond. It comes with a smart look-ahead gate."
                labAdviceFooter.Text = "Reduce unwanted hiss on quiet sections!"

            Case udtEffect.g_Targeter 'ACTIVATED ON RMS SELECTION
                labAdviceHeader1.Text = "Perceived loudness targeter"
                labAdviceHeader2.Text = "Anti-clip RMS seek-modification"
                labAdviceBody.Text = "If you're after a specific overall volume level in your track, let " & Application.ProductName & " powerfully change the signal. The true beauty of this incredible RMS targeting tool is when you run it in batch mode. You can effectively match all your source material before going to the mixing desk. This can be done without fear of clipping or unwanted saturation, so you only mix with a good reference."
                labAdviceFooter.Text = "Match the signal to your loudness!"

            Case udtEffect.i_Widener 'ACTIVATED ON STEREO SAFE WIDENER CONTROL SELECTION
                labAdviceHeader1.Text = "Stereo soundstage controller"
                labAdviceHeader2.Text = "Spacial width expansion and contraction"
                labAdviceBody.Text = "There are countless stereo expanders available these days. Many come with their own special algorithms for added mystery. " & Application.ProductName & " is no exception to this rule. It's very different though because there's no phase damage (mono-safe). You can manipulate mono source material with superb results. Obviously closing the expanded soundstage back into mono is totally phase-friendly."
                labAdviceFooter.Text = "Impress your ears with a wider result!"

            Case udtEffect.j_Clipper 'ACTIVATED ON SIGMOID SQUASHER SELECTION
                labAdviceHeader1.Text = "Bass-drive curve distorter"
                labAdviceHeader2.Text = "Low-end overdriven shape saturation"
                labAdviceBody.Text = "Is it appropriate to drive a bass signal so loud that it folds back on itself? Usually the answer would be no. However, in some rare cases, low-end saturation can be just the thing. For example, let's say you need to excite a guitar performance without damaging vocals too much. Let " & Application.ProductName & " bend carefully selected parts of your signal before you run it through traditional gear."
                labAdviceFooter.Text = "Put some extra meat into the signal!"

            Case udtEffect.k_TapeSim 'ACTIVATED ON ANALOGUE TAPE SIMULATOR CONTROL SELECTION
                labAdviceHeader1.Text = "Analogue tape modeller"
                labAdviceHeader2.Text = "Magnetic artefact warmth simulation"
                labAdviceBody.Text = "Despite certain opposing opinions on this subject, many still remember the lush warmth associated with analogue recording equipment. " & Application.ProductName & " mimics the main properties of magnetic tape to reduce the cold harshness of digital perfection. On a physical level, sounds cause magnetic mis-alignment in the poles. This generates warmth by ducking harsh overtones and adding 'evens'."
                labAdviceFooter.Text = "Reduce tell-tale digital coldness!"

            Case udtEffect.l_Reverb 'ACTIVATED ON DELAY LINE SYNTHESIS AKA. 'REVERB' SELECTION
                labAdviceHeader1.Text = "Analogue-based reverb sim"
                labAdviceHeader2.Text = "Warm spacial depth expansion"
                labAdviceBody.Text = "" & Application.ProductName & " has something very special waiting in the wings. With this analogue-simulation reverb filter you can bring rich, sweet sounding feedback warmth to your mix. If the blend is subtle, it behaves like a quiet fullness. Bring the blend up and your mix can be opened into a larger (and often much warmer) zone. This filter brings musically-even harmonic content into your mix."
                labAdviceFooter.Text = "Add space and harmonic tone to the mix!"

            Case udtEffect.m_Dither 'ACTIVATED ON BIT DEPTH REMAPPING (DITHERING) SELECTION
                labAdviceHeader1.Text = "Digital bit-dithering engine"
                labAdviceHeader2.Text = "Bitwise tail drop-off noise shaping"
                labAdviceBody.Text = "Each time you reduce the bit-depth of a signal, there are fewer bits to carry the same dynamic range. This results in worse distortion the closer the signal tends toward zero. By filling certain gaps with carefully shaped noise, it's possible to trick the brain's ear. Specific noise, shifted into discrete higher frequencies, creates the desired psycho- acoustic tail. " & Application.ProductName & " powers this magic for you."
                labAdviceFooter.Text = "Control damage caused by bit-reduction!"
        End Select
    End Sub

    'PROGRAM IS CLOSING CLEANUP
    Private Sub frmMain_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        'CHECK IF THE USER HAS PAID FOR OPTIONAL EXTENDED USE
        unlock_demo_version.check_if_software_is_unlocked()
        ' The unlock status is checked again on close, before the audio objects and files are
        ' released.
        register_full_version.check_if_software_is_unlocked()

        'KILL ALL ACTIVE DATA
        Call Me.killPreviews()
        ' killPreviews runs before killGenerics.
        Call Me.killGenerics()

    End Sub

    'ACTION TO KILL ALL ACTIVE AUDIO OBJECTS AND TEMPORARY PREVIEW FILES
    Private Sub killPreviews()

        ' Errors here are skipped, so a failed destroy or delete moves on to the next step and the
        ' ready flag is still cleared.
        On Error Resume Next

        'DECLARATIONS
        Dim destroyOk As Boolean

        'KILL ALL AUDIO OBJECTS IN THE MAIN AUDIO MIXER AND ITS ASSOCIATED TRACKS
        destroyOk = True
        ' When wgMixer was never created, both the destroy call and the index reset are skipped.
        If (Not wgMixer Is Nothing) Then
            ' Passes -1 to AudioObjectDestroy, the same value this form uses to mark track indices
            ' as unassigned; the returned flag is stored in destroyOk.
            destroyOk = wgMixer.AudioObjectDestroy(-1)
            wgMixTrackIndexBypass = -1
            wgMixTrackIndexEffMax = -1
            wgMixTrackIndexEffMed = -1
            wgMixTrackIndexEffMin = -1
        End If

        'KILL ALL TEMPORARY FILES KNOWN
        If File.Exists(tmpWavSrcSegment) Then File.Delete(tmpWavSrcSegment)
        If File.Exists(tmpWavDst1) Then File.Delete(tmpWavDst1)
        If File.Exists(tmpWavDst2) Then File.Delete(tmpWavDst2)
        If File.Exists(tmpWavDst3) Then File.Delete(tmpWavDst3)
        previewIsReady = False

    End Sub

#End Region

#Region " Control Population & Updating "

    'POPULATE THE MAIN FORM WITH ALL NECESSARY DEFAULTS
    Private Sub updateMain()

        'REMOVE AD PROMO OPTION
        picClickablePre.Visible = Not Me.IsLoudestAmplitude
        ' The two controls always have opposite visibility: the picture shows only for a user
        ' without IsLoudestAmplitude set, and the label shows otherwise.
        labClickablePost.Visible = Not picClickablePre.Visible

        'INITIALISE APPLICATION PROPERTIES
        Dim sTitleSuffix As String = ""
        If Not Me.IsLoudestAmplitude Then
            ' The suffix is added to the title only when IsLoudestAmplitude is false.
            sTitleSuffix = fnStereoFromMono("pIO%{%>kHO5k=H")
        End If
        ' DateString has the form mm-dd-yyyy, so taking 4 characters from position 7 gives the
        ' four-digit year.
        Me.Text = Application.ProductName & " v" & Application.ProductVersion.ToString & sTitleSuffix & " Copyright " & Mid(DateString, 7, 4) & " " & Application.CompanyName

    End Sub

    'SELECT WHICH CHANNEL WE'RE FOCUSED ON
    Private Sub setChannelToModify()
        'THE LEFT BUTTON IS PRESSED
        SelectedChannel = udtLxR.b_BothSides
        ' Both sides is set first as the default, so if no channel radio button is checked,
        ' SelectedChannel stays both sides.
        If (radChanSelectL.Checked) Then
            SelectedChannel = udtLxR.a_LeftOnly
            Exit Sub
        End If

        'THE CENTRED BUTTON IS PRESSED
        If (radChanSelectX.Checked) Then
            SelectedChannel = udtLxR.b_BothSides
            Exit Sub
        End If

        'THE RIGHT BUTTON IS PRESSED
        If (radChanSelectR.Checked) Then
            SelectedChannel = udtLxR.c_RightOnly
            Exit Sub
        End If
    End Sub

    'PRIMARY DESPOOLER - RESET ALL LABELS
    Private Sub resetDetLabels()

        ' The labels get their placeholder text before positionDepthChanRate runs, because that
        ' method lays them out from their current widths.
        labDetLength.Text = "0:00:00.0000"
        labDetRmsLeft.Text = "Left: -inf. dB = 0 %"
        labDetRmsRight.Text = "Right: -inf. dB = 0 %"
        labDetBitdepth.Text = "No bits"
        labDetChannels.Text = "No channels"
        labDetRate.Text = "No samples"

        ' The RMS bars are set to 0 for both channels to match the placeholder text.
        Call Me.positionDepthChanRate()
        Call Me.setRmsBarValue(0, 0)

    End Sub

    'WHEN THE BIT-DEPTH, MONO/STEREO CHANNELS AND SAMPLE RATE ARE LOADED, POSITION ALL LABELS 
    Private Sub positionDepthChanRate()

        'DECLARATIONS
        Dim tmpDeltaPoint As Point
        ' The space left after the three label widths is split into four equal gaps: two outer
        ' margins and two gaps between labels.
        Dim iQuarter As Integer

        'DISTRIBUTE LABELS EVENLY IN SPACE AT GROUPBOX BASE LINE
        iQuarter = (fraSrcBitChanRate.Width - (labDetBitdepth.Width + labDetChannels.Width + labDetRate.Width)) \ 4

        'BIT-DEPTH
        tmpDeltaPoint.Y = labDetBitdepth.Location.Y
        tmpDeltaPoint.X = iQuarter
        labDetBitdepth.Location = tmpDeltaPoint

        'SAMPLE RATE
        tmpDeltaPoint.Y = labDetRate.Location.Y
        ' The sample-rate label is right-aligned so that one gap is left at the groupbox's right
        ' edge.
        tmpDeltaPoint.X = fraSrcBitChanRate.Width - iQuarter - (labDetRate.Width)
        labDetRate.Location = tmpDeltaPoint

        'CHANNELS
        tmpDeltaPoint.Y = labDetChannels.Location.Y
        ' Centres the channels label between the right edge of the bit-depth label and the left
        ' edge of the rate label. For example, width 300 and label widths 60, 80 and 60 give a gap
        ' of 25, bit-depth at 25, rate at 215 and channels at 150 - 40 = 110, which leaves gaps of
        ' 25 on both sides.
        tmpDeltaPoint.X = (((labDetBitdepth.Location.X + labDetBitdepth.Width) + (labDetRate.Location.X)) \ 2) - (labDetChannels.Width \ 2)
        labDetChannels.Location = tmpDeltaPoint

    End Sub

#End Region

#Region " Generic Handlers / Resetters "

    'CALL ALL FURTHER DATA POPULATION FUNCTIONS
    Private Sub labOpenFile_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles labOpenFile.TextChanged
        ' Clearing both ready flags first means that any generics or preview built for the
        ' previous file count as stale. Detection reads SourceScanInfo.a_Filepath, not the label's
        ' text.
        genericsAreReady = False
        previewIsReady = False
        Call Me.doDetection(SourceScanInfo.a_Filepath)
    End Sub

    'RETURNS AN APPLICABLE MAXIMUM PEAK VALUE FOR ALL ELEMENTS IN ANY GENERAL DOUBLE TYPE ARRAY
    Private Function findMaxDouble(ByRef SourceData() As Double) As Double

        'DECLARATIONS
        Dim i As Integer
        Dim dMax As Double

        'TRAP THE NULL CASE
        If SourceData Is Nothing Then
            ' An array that is Nothing returns 0 instead of raising an error.
            Return (0)
        End If
        ' Starting from element 0 rather than 0 means an array of only negative values returns its
        ' largest negative value. For example, {-3, -1, -2} returns -1.
        dMax = SourceData(0)

        'GET THE REQUIRED CHANNEL'S PEAK LEVELS
        For i = 0 To UBound(SourceData)
            If SourceData(i) > dMax Then dMax = SourceData(i)
        Next

        'RETURN VALUE
        Return (dMax)

    End Function
#End Region

End Class
