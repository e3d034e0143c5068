' Builds and plays a live before/after preview of the selected effect, in single-file mode only.
' buildGenerics renders the whole source through the effect into three reusable temp WAV files: a
' maximum, a middle and a minimum version. buildPreviews cuts a short segment from the source and
' from each of those files. initPreviews loads the four segments as tracks into one mixer, and
' updateEffParam crossfades their volumes to follow the slider. The shared flags genericsAreReady
' and previewIsReady enforce the order: generics first, then segments, then tracks. A Play click
' triggers whichever step is still missing.
Option Strict Off
Option Explicit On

Imports System.IO

Partial Public NotInheritable Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Turns the slider into a 0..1 position and splits it across the three effect tracks. At most
    ''' two neighbouring tracks are audible at once, and their volumes sum to 1. When Bypass is
    ''' checked, all three effect tracks are muted and the untreated segment plays alone at full
    ''' volume.
    ''' </summary>
    Private Sub updateEffParam()
        ' The slider position is scaled to 0..1 whatever its range. For example, with a range of
        ' 0..100 and a value of 25, EffParam is 0.25.
        EffParam = (trkParam.Value - trkParam.Minimum) / (trkParam.Maximum - trkParam.Minimum)

        Dim a_Success As Boolean

        If (chkBypass.Checked = True) Then
            wgMixTrackVolEffMin = 0
            wgMixTrackVolEffMed = 0
            wgMixTrackVolEffMax = 0
            wgMixTrackVolBypass = 1
        Else
            wgMixTrackVolBypass = 0

            ' In the lower half the sound fades from Min to Med. EffParam 0.25 gives Med 0.5, Min
            ' 0.5 and Max 0. In the upper half it fades from Med to Max: EffParam 0.75 gives Max
            ' 0.5, Med 0.5 and Min 0. At exactly 0.5, Med is 1 and the other two are 0.
            If (EffParam <= 0.5) Then
                wgMixTrackVolEffMax = 0
                wgMixTrackVolEffMed = EffParam / 0.5
                wgMixTrackVolEffMin = 1 - wgMixTrackVolEffMed
            Else
                wgMixTrackVolEffMin = 0
                wgMixTrackVolEffMax = (EffParam - 0.5) / 0.5
                wgMixTrackVolEffMed = 1 - wgMixTrackVolEffMax
            End If

        End If

        a_Success = True

        If Not (wgMixer Is Nothing) Then
            ' A negative index means that track was not created by initPreviews. No volume is
            ' touched until all four tracks exist.
            If (wgMixTrackIndexBypass >= 0) And (wgMixTrackIndexEffMin >= 0) Then
                If (wgMixTrackIndexEffMed >= 0) And (wgMixTrackIndexEffMax >= 0) Then
                    ' Each track's volume is written only when it differs from the mixer's current
                    ' value, so repeated slider moves to the same value cause no calls.
                    If (wgMixer.AudioSettingsVolumeGet(wgMixTrackIndexBypass) <> wgMixTrackVolBypass) Then
                        a_Success = wgMixer.AudioSettingsVolumeSet(wgMixTrackIndexBypass, wgMixTrackVolBypass)
                    End If

                    If (wgMixer.AudioSettingsVolumeGet(wgMixTrackIndexEffMin) <> wgMixTrackVolEffMin) Then
                        a_Success = wgMixer.AudioSettingsVolumeSet(wgMixTrackIndexEffMin, wgMixTrackVolEffMin)
                    End If
                    If (wgMixer.AudioSettingsVolumeGet(wgMixTrackIndexEffMed) <> wgMixTrackVolEffMed) Then
                        a_Success = wgMixer.AudioSettingsVolumeSet(wgMixTrackIndexEffMed, wgMixTrackVolEffMed)
                    End If
                    If (wgMixer.AudioSettingsVolumeGet(wgMixTrackIndexEffMax) <> wgMixTrackVolEffMax) Then
                        a_Success = wgMixer.AudioSettingsVolumeSet(wgMixTrackIndexEffMax, wgMixTrackVolEffMax)
                    End If

                    wgMixer.AudioTransportSynch()
                End If
            End If
        Else
            a_Success = False
        End If

    End Sub

    'this creates temp files that are reused (the "generics")...
    'ideally they are created once but used many times...
    Private Sub buildGenerics()
        ' Any failure in the renders below jumps to skiperror. That clears genericsAreReady and
        ' closes the progress form, so the next Play click attempts the whole build again.
        On Error GoTo skiperror

        ' The old renders are deleted before any guard can exit, so files from an earlier source
        ' or setting never survive into a new build.
        killGenerics()
        ' If there is no usable source, the method exits with genericsAreReady left as
        ' killGenerics set it.
        If (SourceScanInfo.a_Filepath = "") Then Exit Sub
        If Not (File.Exists(SourceScanInfo.a_Filepath)) Then Exit Sub

        If Not (radFileSingle.Checked) Then Exit Sub 'preview buffers only built in single file mode


        ' The destination settings are refreshed before rendering; buildPreviews refreshes the
        ' same three.
        setDstBitdepth()
        setDstChannels()
        setChannelToModify()

        ' A path is assigned only when empty, so the names persist across rebuilds. The names are
        ' only made up here; no empty file is left behind for them.
        If (SourceScanInfo.u_TemppathMax = "") Then
            SourceScanInfo.u_TemppathMax = Path.Combine(Path.GetTempPath, Path.GetRandomFileName & ".wav")
        End If
        If (SourceScanInfo.v_TemppathMed = "") Then
            SourceScanInfo.v_TemppathMed = Path.Combine(Path.GetTempPath, Path.GetRandomFileName & ".wav")
        End If
        If (SourceScanInfo.w_TemppathMin = "") Then
            SourceScanInfo.w_TemppathMin = Path.Combine(Path.GetTempPath, Path.GetRandomFileName & ".wav")

        End If

        ' The generics are always rendered at 16 bits and 2 channels, whatever the destination is.
        ' buildPreviews applies its own bit depth and channel count when it cuts segments from
        ' them.
        Dim a_preprocessBitdepth As Short = 16
        Dim a_preprocessChannels As Short = 2

        Dim a_processingParamMax As Double = DestinationParameterMax
        ' The middle parameter is the midpoint of the destination range. For example, with min 0
        ' and max 10 it is 5.
        Dim a_processingParamMed As Double = 0.5 * (DestinationParameterMin + DestinationParameterMax)
        Dim a_processingParamMin As Double = DestinationParameterMin

        ' The progress form is owned by this form. Refresh paints it straight away so it shows
        ' before the long renders begin.
        frmAnalysis.Show(Me)
        frmAnalysis.Refresh()
        ' The visible effect panel decides which renders are made. Every block writes to the same
        ' three temp paths, so if more than one panel were visible, a later block would overwrite
        ' the files of an earlier one.
        If (fraIfaceAmp.Visible = True) Then

            ' Values up to 1 go through c_Decreaser and larger ones through b_Booster. With min
            ' 0.5 and max 2, min uses c_Decreaser while med (1.25) and max use b_Booster.
            If (a_processingParamMax <= 1) Then
                applyProcessing(SourceScanInfo.a_Filepath, udtEffect.c_Decreaser, a_processingParamMax, SourceScanInfo.u_TemppathMax, a_preprocessBitdepth, a_preprocessChannels, frmAnalysis.prgAnalysisA)
            Else
                applyProcessing(SourceScanInfo.a_Filepath, udtEffect.b_Booster, a_processingParamMax, SourceScanInfo.u_TemppathMax, a_preprocessBitdepth, a_preprocessChannels, frmAnalysis.prgAnalysisA)
            End If

            If (a_processingParamMed <= 1) Then
                applyProcessing(SourceScanInfo.a_Filepath, udtEffect.c_Decreaser, a_processingParamMed, SourceScanInfo.v_TemppathMed, a_preprocessBitdepth, a_preprocessChannels, frmAnalysis.prgAnalysisA)
            Else
                applyProcessing(SourceScanInfo.a_Filepath, udtEffect.b_Booster, a_processingParamMed, SourceScanInfo.v_TemppathMed, a_preprocessBitdepth, a_preprocessChannels, frmAnalysis.prgAnalysisA)
            End If

            If (a_processingParamMin <= 1) Then
                applyProcessing(SourceScanInfo.a_Filepath, udtEffect.c_Decreaser, a_processingParamMin, SourceScanInfo.w_TemppathMin, a_preprocessBitdepth, a_preprocessChannels, frmAnalysis.prgAnalysisA)
            Else
                applyProcessing(SourceScanInfo.a_Filepath, udtEffect.b_Booster, a_processingParamMin, SourceScanInfo.w_TemppathMin, a_preprocessBitdepth, a_preprocessChannels, frmAnalysis.prgAnalysisA)
            End If
        End If

        ' For clipper, dither, reverb and warmth, only the maximum version goes through the
        ' effect. The minimum file is an unprocessed copy of the source, and the middle file is a
        ' 50/50 mix of the two. For these effects the minimum and middle parameters are not used.
        If (fraIfaceClipper.Visible = True) Then
            applyProcessing(SourceScanInfo.a_Filepath, udtEffect.j_Clipper, a_processingParamMax, SourceScanInfo.u_TemppathMax, a_preprocessBitdepth, a_preprocessChannels, frmAnalysis.prgAnalysisA)
            fnWrap_FileCopy(Me, frmAnalysis.prgAnalysisB, SourceScanInfo.a_Filepath, SourceScanInfo.w_TemppathMin) 'save ourselves some processing time...

            fnWrap_FileMix(Me, frmAnalysis.prgAnalysisC, SourceScanInfo.u_TemppathMax, SourceScanInfo.w_TemppathMin, SourceScanInfo.v_TemppathMed, 0.5, 0.5, a_preprocessBitdepth, a_preprocessChannels)
        End If

        If (fraIfaceDither.Visible = True) Then
            applyProcessing(SourceScanInfo.a_Filepath, udtEffect.m_Dither, a_processingParamMax, SourceScanInfo.u_TemppathMax, a_preprocessBitdepth, a_preprocessChannels, frmAnalysis.prgAnalysisA)
            fnWrap_FileCopy(Me, frmAnalysis.prgAnalysisB, SourceScanInfo.a_Filepath, SourceScanInfo.w_TemppathMin) 'save ourselves some processing time...

            fnWrap_FileMix(Me, frmAnalysis.prgAnalysisC, SourceScanInfo.u_TemppathMax, SourceScanInfo.w_TemppathMin, SourceScanInfo.v_TemppathMed, 0.5, 0.5, a_preprocessBitdepth, a_preprocessChannels)
        End If

        If (fraIfaceReverb.Visible = True) Then
            applyProcessing(SourceScanInfo.a_Filepath, udtEffect.l_Reverb, a_processingParamMax, SourceScanInfo.u_TemppathMax, a_preprocessBitdepth, a_preprocessChannels, frmAnalysis.prgAnalysisA)
            fnWrap_FileCopy(Me, frmAnalysis.prgAnalysisB, SourceScanInfo.a_Filepath, SourceScanInfo.w_TemppathMin) 'save ourselves some processing time...
            fnWrap_FileMix(Me, frmAnalysis.prgAnalysisC, SourceScanInfo.u_TemppathMax, SourceScanInfo.w_TemppathMin, SourceScanInfo.v_TemppathMed, 0.5, 0.5, a_preprocessBitdepth, a_preprocessChannels)
        End If
        ' The limiter and RMS targeter render all three files, each at its own parameter, instead
        ' of mixing them.
        If (fraIfaceLimit.Visible = True) Then
            applyProcessing(SourceScanInfo.a_Filepath, udtEffect.a_Limiter, a_processingParamMax, SourceScanInfo.u_TemppathMax, a_preprocessBitdepth, a_preprocessChannels, frmAnalysis.prgAnalysisA) 'leave mixing processing in...this is a simple algo. 
            applyProcessing(SourceScanInfo.a_Filepath, udtEffect.a_Limiter, a_processingParamMed, SourceScanInfo.v_TemppathMed, a_preprocessBitdepth, a_preprocessChannels, frmAnalysis.prgAnalysisA)
            applyProcessing(SourceScanInfo.a_Filepath, udtEffect.a_Limiter, a_processingParamMin, SourceScanInfo.w_TemppathMin, a_preprocessBitdepth, a_preprocessChannels, frmAnalysis.prgAnalysisA)
        End If
        ' The noise gate and widener render the maximum and minimum versions. The middle file is a
        ' 50/50 mix of those two rather than a render at the middle parameter.
        If (fraIfaceNoise.Visible = True) Then
            applyProcessing(SourceScanInfo.a_Filepath, udtEffect.f_Noisegate, a_processingParamMax, SourceScanInfo.u_TemppathMax, a_preprocessBitdepth, a_preprocessChannels, frmAnalysis.prgAnalysisA)
            applyProcessing(SourceScanInfo.a_Filepath, udtEffect.f_Noisegate, a_processingParamMin, SourceScanInfo.w_TemppathMin, a_preprocessBitdepth, a_preprocessChannels, frmAnalysis.prgAnalysisA)
            fnWrap_FileMix(Me, frmAnalysis.prgAnalysisC, SourceScanInfo.u_TemppathMax, SourceScanInfo.w_TemppathMin, SourceScanInfo.v_TemppathMed, 0.5, 0.5, a_preprocessBitdepth, a_preprocessChannels)
        End If
        If (fraIfaceRMS.Visible = True) Then
            applyProcessing(SourceScanInfo.a_Filepath, udtEffect.g_Targeter, a_processingParamMax, SourceScanInfo.u_TemppathMax, a_preprocessBitdepth, a_preprocessChannels, frmAnalysis.prgAnalysisA)
            applyProcessing(SourceScanInfo.a_Filepath, udtEffect.g_Targeter, a_processingParamMed, SourceScanInfo.v_TemppathMed, a_preprocessBitdepth, a_preprocessChannels, frmAnalysis.prgAnalysisA)
            applyProcessing(SourceScanInfo.a_Filepath, udtEffect.g_Targeter, a_processingParamMin, SourceScanInfo.w_TemppathMin, a_preprocessBitdepth, a_preprocessChannels, frmAnalysis.prgAnalysisA)
        End If
        If (fraIfaceWarmth.Visible = True) Then
            applyProcessing(SourceScanInfo.a_Filepath, udtEffect.k_TapeSim, a_processingParamMax, SourceScanInfo.u_TemppathMax, a_preprocessBitdepth, a_preprocessChannels, frmAnalysis.prgAnalysisA)
            fnWrap_FileCopy(Me, frmAnalysis.prgAnalysisB, SourceScanInfo.a_Filepath, SourceScanInfo.w_TemppathMin) 'save ourselves some processing time...
            fnWrap_FileMix(Me, frmAnalysis.prgAnalysisC, SourceScanInfo.u_TemppathMax, SourceScanInfo.w_TemppathMin, SourceScanInfo.v_TemppathMed, 0.5, 0.5, a_preprocessBitdepth, a_preprocessChannels)
        End If
        If (fraIfaceWidth.Visible = True) Then
            applyProcessing(SourceScanInfo.a_Filepath, udtEffect.i_Widener, a_processingParamMax, SourceScanInfo.u_TemppathMax, a_preprocessBitdepth, a_preprocessChannels, frmAnalysis.prgAnalysisA)
            applyProcessing(SourceScanInfo.a_Filepath, udtEffect.i_Widener, a_processingParamMin, SourceScanInfo.w_TemppathMin, a_preprocessBitdepth, a_preprocessChannels, frmAnalysis.prgAnalysisA)
            fnWrap_FileMix(Me, frmAnalysis.prgAnalysisC, SourceScanInfo.u_TemppathMax, SourceScanInfo.w_TemppathMin, SourceScanInfo.v_TemppathMed, 0.5, 0.5, a_preprocessBitdepth, a_preprocessChannels)
        End If

        ' This is reached only after every render above has returned without raising an error.
        genericsAreReady = True
        frmAnalysis.Refresh()
        frmAnalysis.Close()

        ' The generated Stop then Play clicks restart playback. Because genericsAreReady is
        ' already True, the nested Play click does not call buildGenerics again.
        cmdPreviewStop.PerformClick()
        cmdPreviewPlay.PerformClick()

        Exit Sub
skiperror:
        genericsAreReady = False
        frmAnalysis.Close()
    End Sub

    ''' <summary>
    ''' Deletes each of the three generic files when it has a path and exists. The paths are kept,
    ''' so buildGenerics reuses the same names. genericsAreReady is cleared only when a file was
    ''' actually deleted.
    ''' </summary>
    Private Sub killGenerics()

        If Not (SourceScanInfo.u_TemppathMax = "") Then
            If (File.Exists(SourceScanInfo.u_TemppathMax) = True) Then
                File.Delete(SourceScanInfo.u_TemppathMax)
                genericsAreReady = False
            End If
        End If
        If Not (SourceScanInfo.v_TemppathMed = "") Then
            If (File.Exists(SourceScanInfo.v_TemppathMed) = True) Then
                File.Delete(SourceScanInfo.v_TemppathMed)
                genericsAreReady = False
            End If
        End If
        If Not (SourceScanInfo.w_TemppathMin = "") Then
            If (File.Exists(SourceScanInfo.w_TemppathMin) = True) Then
                File.Delete(SourceScanInfo.w_TemppathMin)
                genericsAreReady = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Unlike stopPreviews, this does not reset the position.
    ''' </summary>
    Private Sub pausePreviews()
        If Not (wgMixer Is Nothing) Then
            wgMixer.AudioTransportPause(-1)

            wgMixer.AudioTransportSynch()
        End If
    End Sub

    ''' <summary>
    ''' The position is set back to 0 after stopping, so the next Play starts at the beginning of
    ''' the segments.
    ''' </summary>
    Private Sub stopPreviews()
        If Not (wgMixer Is Nothing) Then
            wgMixer.AudioTransportStop(-1)
            wgMixer.AudioPositionSet(-1, 0)
        End If
    End Sub

    ''' <summary>
    ''' Tracks are created lazily on the first play. The slider's volumes are applied before the
    ''' transport starts, so playback opens with the right crossfade.
    ''' </summary>
    Private Sub playPreviews()
        If Not (radFileSingle.Checked) Then Exit Sub 'preview buffers only built in single file mode

        ' When initPreviews fails, previewIsReady stays False, so the next call tries again.
        If (previewIsReady = False) Then initPreviews()

        updateEffParam()

        If Not (wgMixer Is Nothing) Then
            wgMixer.AudioTransportSynch()

            wgMixer.AudioTransportPlay(-1, True)

            wgMixer.AudioTransportSynch()
            wgMixer.AudioTransportSynch()
        End If

    End Sub

    ''' <summary>
    ''' Builds the segments if needed and creates the mixer once. It then registers the four segment
    ''' files as tracks and stores their indexes in the wgMix fields that updateEffParam reads.
    ''' EffMin plays tmpWavDst1, EffMed plays tmpWavDst2 and EffMax plays tmpWavDst3, matching how
    ''' buildPreviews fills those files.
    ''' </summary>
    Private Sub initPreviews()
        If Not (radFileSingle.Checked) Then Exit Sub 'preview buffers only built in single file mode
        If (previewIsReady = False) Then buildPreviews()

        If (wgMixer Is Nothing) Then
            wgMixer = New WaveGenix.AudioPlayer
        End If

        Dim a_Success As Boolean = True

        If Not (wgMixer Is Nothing) Then
            ' A negative index counts as failure, and any single failure leaves the whole preview
            ' marked not ready.
            wgMixTrackIndexBypass = wgMixer.AudioObjectCreate(Me.Handle, tmpWavSrcSegment, -1)
            If (wgMixTrackIndexBypass < 0) Then a_Success = False

            wgMixTrackIndexEffMin = wgMixer.AudioObjectCreate(Me.Handle, tmpWavDst1, -1)
            If (wgMixTrackIndexEffMin < 0) Then a_Success = False

            wgMixTrackIndexEffMed = wgMixer.AudioObjectCreate(Me.Handle, tmpWavDst2, -1)
            If (wgMixTrackIndexEffMed < 0) Then a_Success = False

            wgMixTrackIndexEffMax = wgMixer.AudioObjectCreate(Me.Handle, tmpWavDst3, -1)
            If (wgMixTrackIndexEffMax < 0) Then a_Success = False
        Else
            a_Success = False
        End If

        ' The current slider volumes are pushed straight after the tracks are created.
        updateEffParam()

        ' Ready only when all four tracks were made, so a failed build is retried on the next Play.
        previewIsReady = a_Success
    End Sub

    ''' <summary>
    ''' Cuts a segment of prevLenSeconds at prevPosCentrePcent from the source and from each
    ''' generic. The result is the bypass segment plus tmpWavDst1 to tmpWavDst3. The method needs
    ''' genericsAreReady and returns early without it.
    ''' </summary>
    Private Sub buildPreviews()
        setDstBitdepth()
        setDstChannels()
        setChannelToModify()

        Dim a_preprocessBitdepth As Short = DestinationBitdepth 'determined via calculation
        Dim a_preprocessChannels As Short = DestinationChannels 'determined via calculation

        ' The bit depth is capped at 16. For example, a destination of 24 becomes 16, while 8
        ' stays 8.
        If (a_preprocessBitdepth > 16) Then a_preprocessBitdepth = 16 'limit the processing bit depth

        If Not (File.Exists(SourceScanInfo.a_Filepath)) Then
            previewIsReady = False
            Exit Sub
        End If

        If Not (radFileSingle.Checked) Then Exit Sub 'preview buffers only built in single file mode

        ' Segments that are already built are kept. previewIsReady is the only guard against
        ' rebuilding them.
        If (previewIsReady = True) Then Exit Sub

        If (genericsAreReady = False) Then
            previewIsReady = False
            Exit Sub
        End If

        ' killPreviews runs before the new random names are assigned, so it still sees the
        ' previous segment paths.
        killPreviews()

        Dim a_positionInSeconds As Double

        ' Each build uses fresh random names, whereas the generic paths are reused.
        tmpWavSrcSegment = Path.Combine(Path.GetTempPath, Path.GetRandomFileName & ".wav")
        tmpWavDst1 = Path.Combine(Path.GetTempPath, Path.GetRandomFileName & ".wav")
        tmpWavDst2 = Path.Combine(Path.GetTempPath, Path.GetRandomFileName & ".wav")
        tmpWavDst3 = Path.Combine(Path.GetTempPath, Path.GetRandomFileName & ".wav")
        Dim tmpWavStereoSegment As String = Path.Combine(Path.GetTempPath, Path.GetRandomFileName & ".wav")

        Dim a_cloneLeft As Boolean
        Dim a_cloneRight As Boolean

        ' The untreated source segment is cut in both branches. It serves as the bypass track and
        ' as an input to channel cloning.
        a_positionInSeconds = fnWrap_FileSegment(Me, SourceScanInfo.a_Filepath, prevPosCentrePcent, prevLenSeconds, tmpWavSrcSegment, a_preprocessBitdepth, a_preprocessChannels)

        If (SelectedChannel = 0) Then 'stereo

            ' In stereo mode each generic segment is used as it is: the maximum goes to Dst3, the
            ' middle to Dst2 and the minimum to Dst1.
            a_positionInSeconds = fnWrap_FileSegment(Me, SourceScanInfo.u_TemppathMax, prevPosCentrePcent, prevLenSeconds, tmpWavDst3, a_preprocessBitdepth, a_preprocessChannels)
            a_positionInSeconds = fnWrap_FileSegment(Me, SourceScanInfo.v_TemppathMed, prevPosCentrePcent, prevLenSeconds, tmpWavDst2, a_preprocessBitdepth, a_preprocessChannels)
            a_positionInSeconds = fnWrap_FileSegment(Me, SourceScanInfo.w_TemppathMin, prevPosCentrePcent, prevLenSeconds, tmpWavDst1, a_preprocessBitdepth, a_preprocessChannels)

        Else
            'mono preview...

            a_cloneLeft = False : a_cloneRight = False
            ' A negative channel sets a_cloneRight and a positive one sets a_cloneLeft. Zero is
            ' handled by the stereo branch and never reaches here.
            If (SelectedChannel < 0) Then
                a_cloneRight = True
            ElseIf (SelectedChannel > 0) Then
                a_cloneLeft = True
            End If

            ' In mono mode each generic segment is first cut into tmpWavStereoSegment.
            ' fnWrap_ChannelClone then combines it with the source segment into the Dst file,
            ' using the left or right flag chosen above. The one scratch file is overwritten for
            ' all three renders.
            a_positionInSeconds = fnWrap_FileSegment(Me, SourceScanInfo.u_TemppathMax, prevPosCentrePcent, prevLenSeconds, tmpWavStereoSegment, a_preprocessBitdepth, a_preprocessChannels)
            fnWrap_ChannelClone(Me, prgFileProcess, tmpWavSrcSegment, tmpWavStereoSegment, tmpWavDst3, a_cloneLeft, a_cloneRight, a_preprocessBitdepth, a_preprocessChannels)

            a_positionInSeconds = fnWrap_FileSegment(Me, SourceScanInfo.v_TemppathMed, prevPosCentrePcent, prevLenSeconds, tmpWavStereoSegment, a_preprocessBitdepth, a_preprocessChannels)
            fnWrap_ChannelClone(Me, prgFileProcess, tmpWavSrcSegment, tmpWavStereoSegment, tmpWavDst2, a_cloneLeft, a_cloneRight, a_preprocessBitdepth, a_preprocessChannels)

            a_positionInSeconds = fnWrap_FileSegment(Me, SourceScanInfo.w_TemppathMin, prevPosCentrePcent, prevLenSeconds, tmpWavStereoSegment, a_preprocessBitdepth, a_preprocessChannels)
            fnWrap_ChannelClone(Me, prgFileProcess, tmpWavSrcSegment, tmpWavStereoSegment, tmpWavDst1, a_cloneLeft, a_cloneRight, a_preprocessBitdepth, a_preprocessChannels)
        End If

        ' Only the scratch segment is deleted; the four files the mixer plays are kept. In stereo
        ' mode the scratch file was never created, and File.Delete does not throw for a missing
        ' file.
        File.Delete(tmpWavStereoSegment)
    End Sub


    ''' <summary>
    ''' Builds the generics if needed and starts playback. It then waits, up to about 15 seconds,
    ''' for the mixer to report that it is playing. Finally it moves the slider to its maximum, its
    ''' minimum and back.
    ''' </summary>
    Private Sub cmdPreviewPlay_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdPreviewPlay.Click

        If (genericsAreReady = False) Then buildGenerics()

        playPreviews()

        userIsPreviewing = True

        'TRICK TO ENSURE THE VSTS ARE SYNCHED... only works if trkParam is bound to VSTs
        Dim a_storeViewVal As Double = trkParam.Value

        'ENSURE THE VSTS ARE NOT PINNING AT MAX PLAY TIME (repeatedly call the vst's process method, but does not seem to effect...
        Dim a_Initime, a_Nowtime As String
        Dim a_Indaysecs, a_nowDaysecs As Double

        ' DateString gives MM-dd-yyyy and TimeString gives HH:mm:ss. The Mid calls below read the
        ' year at 7, month at 1, day at 4, hour at 12, minute at 15 and second at 18.
        a_Initime = DateString & "," & TimeString
        a_Indaysecs = 0
        a_Nowtime = ""
        a_nowDaysecs = 0
        'get the seconds part
        a_Indaysecs = (Val(Mid(a_Initime, 7, 4))) * 31557600 - 31557600 + (Val(Mid(a_Initime, 1, 2))) * 2629800 - 2629800 + (Val(Mid(a_Initime, 4, 2))) * 24 * 60 * 60 - (24 * 60 * 60) + Val(Mid(a_Initime, 12, 2)) * 60 * 60 - (60 * 60) + Val(Mid(a_Initime, 15, 2)) * 60 - 60 + Val(Mid(a_Initime, 18, 2))

        'primary emergency brake... (only a preview that was made can start playing)
        Do While radFileSingle.Checked AndAlso previewIsReady AndAlso (wgMixer.AudioStatusIsPlaying(-1) = False)
            a_Nowtime = DateString & "," & TimeString
            a_nowDaysecs = (Val(Mid(a_Nowtime, 7, 4))) * 31557600 - 31557600 + (Val(Mid(a_Nowtime, 1, 2))) * 2629800 - 2629800 + (Val(Mid(a_Nowtime, 4, 2))) * 24 * 60 * 60 - (24 * 60 * 60) + Val(Mid(a_Nowtime, 12, 2)) * 60 * 60 - (60 * 60) + Val(Mid(a_Nowtime, 15, 2)) * 60 - 60 + Val(Mid(a_Nowtime, 18, 2))

            ' The clock has one-second resolution, so the wait can last up to 16 real seconds.
            If ((a_nowDaysecs - a_Indaysecs) > 15) Then
                Exit Do
            End If
        Loop

        ' Each assignment that changes Value raises the TrackBar's ValueChanged event. Whatever
        ' handles that event runs at both extremes before the original position is restored.
        trkParam.Value = trkParam.Maximum
        trkParam.Value = trkParam.Minimum
        trkParam.Value = a_storeViewVal

    End Sub

    ''' <summary>
    ''' Clearing userIsPreviewing stops the option handlers below from restarting playback.
    ''' </summary>
    Private Sub cmdPreviewPause_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdPreviewPause.Click
        Call pausePreviews()
        userIsPreviewing = False
    End Sub

    ''' <summary>
    ''' As with Pause, clearing userIsPreviewing stops option changes from restarting playback.
    ''' </summary>
    Private Sub cmdPreviewStop_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdPreviewStop.Click
        Call stopPreviews()
        userIsPreviewing = False
    End Sub

    ''' <summary>
    ''' CheckedChanged fires for both unchecking and checking, so work is done only for the button
    ''' that becomes checked. The slider position and userIsPreviewing are saved around
    ''' setInterface. The slider assignment needs setInterface to leave a range that contains the
    ''' stored value, because TrackBar.Value rejects values outside Minimum to Maximum.
    ''' </summary>
    Private Sub radChanSelectL_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles radChanSelectL.CheckedChanged
        If radChanSelectL.Checked Then
            Dim a_storeIsPlaying As Boolean = userIsPreviewing
            Dim a_storeparamPos As Integer = trkParam.Value
            setInterface()
            trkParam.Value = a_storeparamPos

            userIsPreviewing = a_storeIsPlaying
            If (userIsPreviewing = True) Then
                ' A preview that was running is restarted through the Play handler, which rebuilds
                ' whatever the new setting invalidated.
                cmdPreviewPlay.PerformClick()
            End If
        End If
    End Sub

    ''' <summary>
    ''' This uses the same save, setInterface, restore and restart pattern for the X channel choice.
    ''' </summary>
    Private Sub radChanSelectX_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles radChanSelectX.CheckedChanged
        If radChanSelectX.Checked Then
            Dim a_storeIsPlaying As Boolean = userIsPreviewing
            Dim a_storeparamPos As Integer = trkParam.Value
            setInterface()
            trkParam.Value = a_storeparamPos

            userIsPreviewing = a_storeIsPlaying
            If (userIsPreviewing = True) Then
                cmdPreviewPlay.PerformClick()
            End If
        End If
    End Sub

    ''' <summary>
    ''' This uses the same pattern for the right channel choice.
    ''' </summary>
    Private Sub radChanSelectR_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles radChanSelectR.CheckedChanged
        If radChanSelectR.Checked Then
            Dim a_storeIsPlaying As Boolean = userIsPreviewing
            Dim a_storeparamPos As Integer = trkParam.Value
            setInterface()
            trkParam.Value = a_storeparamPos

            userIsPreviewing = a_storeIsPlaying
            If (userIsPreviewing = True) Then
                cmdPreviewPlay.PerformClick()
            End If
        End If
    End Sub

    ''' <summary>
    ''' The bit-depth choices follow the same pattern, starting with dithered 8-bit output.
    ''' </summary>
    Private Sub radOutBit08dither_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles radOutBit08dither.CheckedChanged
        If radOutBit08dither.Checked Then
            Dim a_storeIsPlaying As Boolean = userIsPreviewing
            Dim a_storeparamPos As Integer = trkParam.Value
            setInterface()
            trkParam.Value = a_storeparamPos

            userIsPreviewing = a_storeIsPlaying
            If (userIsPreviewing = True) Then
                cmdPreviewPlay.PerformClick()
            End If
        End If
    End Sub

    ''' <summary>
    ''' This uses the same pattern for undithered 8-bit output.
    ''' </summary>
    Private Sub radOutBit08_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles radOutBit08.CheckedChanged
        If radOutBit08.Checked Then
            Dim a_storeIsPlaying As Boolean = userIsPreviewing
            Dim a_storeparamPos As Integer = trkParam.Value
            setInterface()
            trkParam.Value = a_storeparamPos

            userIsPreviewing = a_storeIsPlaying
            If (userIsPreviewing = True) Then
                cmdPreviewPlay.PerformClick()
            End If
        End If
    End Sub

    ''' <summary>
    ''' This uses the same pattern for 16-bit output.
    ''' </summary>
    Private Sub radOutBit16_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles radOutBit16.CheckedChanged
        If radOutBit16.Checked Then
            Dim a_storeIsPlaying As Boolean = userIsPreviewing
            Dim a_storeparamPos As Integer = trkParam.Value
            setInterface()
            trkParam.Value = a_storeparamPos

            userIsPreviewing = a_storeIsPlaying
            If (userIsPreviewing = True) Then
                cmdPreviewPlay.PerformClick()
            End If
        End If
    End Sub

    ''' <summary>
    ''' This uses the same pattern for 24-bit output. buildPreviews still caps its segments at 16
    ''' bits.
    ''' </summary>
    Private Sub radOutBit24_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles radOutBit24.CheckedChanged
        If radOutBit24.Checked Then
            Dim a_storeIsPlaying As Boolean = userIsPreviewing
            Dim a_storeparamPos As Integer = trkParam.Value
            setInterface()
            trkParam.Value = a_storeparamPos

            userIsPreviewing = a_storeIsPlaying
            If (userIsPreviewing = True) Then
                cmdPreviewPlay.PerformClick()
            End If
        End If
    End Sub

    ''' <summary>
    ''' This uses the same pattern for 32-bit output, and the preview segments stay capped at 16
    ''' bits.
    ''' </summary>
    Private Sub radOutBit32_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles radOutBit32.CheckedChanged
        If radOutBit32.Checked Then
            Dim a_storeIsPlaying As Boolean = userIsPreviewing
            Dim a_storeparamPos As Integer = trkParam.Value
            setInterface()
            trkParam.Value = a_storeparamPos

            userIsPreviewing = a_storeIsPlaying
            If (userIsPreviewing = True) Then
                cmdPreviewPlay.PerformClick()
            End If
        End If
    End Sub

End Class
