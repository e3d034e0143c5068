' Runs the chosen audio effect over one WAV file, or over a whole folder tree of WAV files, and
' keeps the form's controls in step while it works. The Process button handler works out the
' destination paths and builds the destination folder tree. It picks the effect from whichever
' interface frame is visible and calls doProcess once per file, then copies the non-WAV files
' across. doProcess prepares the destination, slider and output format, then hands the audio
' either to the mix routine or to applyProcessing, which maps each effect to its wrapper call. It
' may also send the result through a temporary file for a second pass. Form-level state such as
' userCancel, DestinationFilename, SourceScanInfo and DestinationBitdepth carries data between
' these steps, and a set userCancel sends the handler to its BREAKOUT label.
Imports _DeluxeMasteringSuite.modWaveWrapper7
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Math
Imports _DeluxeMasteringSuite.modWaveAnalysis7
Imports System.IO

Partial Public NotInheritable Class frmMain
    Inherits System.Windows.Forms.Form

#Region "File Processing"

    ''' <summary>
    ''' Starts a run. Batch mode maps every listed path from the source root to a mirrored path
    ''' under the save folder, processes the WAV files and copies the rest. Single mode runs
    ''' doProcess on element 0 of arrayPathOpen/arrayPathSave once for each visible effect frame.
    ''' Both paths end with a result message and the slider being restored.
    ''' </summary>
    Private Sub cmdProcess_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdProcess.Click

        updateEffParam()

        ' Both values are captured before any file is processed, because doProcess rewrites
        ' trkParam.Value for every file. EffParamOld is put back into the slider at the end, and
        ' DestinationParamOld is the parameter handed to every doProcess call.
        Dim DestinationParamOld As Double = DestinationParameter
        Dim EffParamOld As Double = trkParam.Value
        Dim EffectType As udtEffect

        If radFileBatch.Checked = True Then

            'CREATING ARRAYS OF INTUITIVELY NAMED DESTINATION PATHS/FILENAMES/DIRECTORIES'
            '
            Dim folPathRoot, folPathDest, strRootFolderName As String
            '
            Dim intFolder, intFile, intFileWav, intFileNotWav As Integer
            ' These arrays start empty (upper bound -1) and are re-dimensioned to the full list
            ' size once the list is known.
            Dim folPathDirs(-1) As String
            Dim folPathFiles(-1) As String
            Dim folPathFilesNotWav(-1) As String
            Dim folPathTailDirs(-1) As String
            Dim folPathTailFiles(-1) As String
            Dim folPathTailFilesNotWav(-1) As String
            '
            folPathRoot = folPathOpen
            folPathRoot = Trim(folPathRoot)
            ' A trailing separator is forced so the Replace below swaps a whole folder prefix
            ' rather than a partial name.
            If Strings.Right(folPathRoot, 1) <> IO.Path.DirectorySeparatorChar Then
                folPathRoot = folPathRoot & IO.Path.DirectorySeparatorChar
            End If
            ' The last folder name is taken by reversing the path. For example, C:\Music\Album\
            ' reverses to \mublA\cisuM\:C, where the second separator is at position 7. Keeping
            ' the first 6 characters and reversing them again gives Album\.
            strRootFolderName = StrReverse(folPathRoot)
            'shave of the ending root
            If InStr(2, strRootFolderName, IO.Path.DirectorySeparatorChar) > 1 Then
                strRootFolderName = Strings.Left(strRootFolderName, InStr(2, strRootFolderName, IO.Path.DirectorySeparatorChar) - 1)
                strRootFolderName = StrReverse(strRootFolderName)
            Else
                strRootFolderName = ""
            End If
            ' A drive root such as C:\ has no second separator, so the name is empty and becomes
            ' root_C_drive\. A name of up to two characters plus its separator, such as CD\, is
            ' also replaced this way.
            If Len(strRootFolderName) <= 3 Then
                strRootFolderName = "root_" & Strings.Left(folPathRoot, 1) & "_drive" & IO.Path.DirectorySeparatorChar
            End If
            '
            folPathDest = folPathSave
            folPathDest = Trim(folPathDest)
            If Strings.Right(folPathDest, 1) <> IO.Path.DirectorySeparatorChar Then
                folPathDest = folPathDest & IO.Path.DirectorySeparatorChar
            End If
            ' The destination gets the source folder's own name appended, so a save folder of
            ' D:\Out\ becomes D:\Out\Album\ and the tree is recreated inside it.
            folPathDest = folPathDest & strRootFolderName
            '
            '
            '
            arrayPathOpen = buildDirectoryList(folPathOpen, True, "*.*", chkBatchSubs.Checked, False)
            ReDim arrayPathSave(UBound(arrayPathOpen))
            '
            ReDim folPathTailFilesNotWav(UBound(arrayPathOpen))
            ReDim folPathTailFiles(UBound(arrayPathOpen))
            ReDim folPathTailDirs(UBound(arrayPathOpen))
            ReDim folPathFilesNotWav(UBound(arrayPathOpen))
            ReDim folPathFiles(UBound(arrayPathOpen))
            ReDim folPathDirs(UBound(arrayPathOpen))
            ' The counters hold the last filled index, so -1 means nothing of that kind was found.
            intFolder = -1
            intFileWav = -1
            intFileNotWav = -1
            For intFile = 0 To UBound(arrayPathOpen)
                ' Continuing the example, C:\Music\Album\a.wav becomes D:\Out\Album\a.wav. An
                ' entry that is neither an existing folder nor an existing file gets a save path
                ' but lands in no bucket.
                arrayPathSave(intFile) = Replace(arrayPathOpen(intFile), _
                folPathRoot, folPathDest)
                If My.Computer.FileSystem.DirectoryExists(arrayPathOpen(intFile)) Then
                    intFolder = intFolder + 1
                    folPathDirs(intFolder) = arrayPathOpen(intFile)
                    folPathTailDirs(intFolder) = arrayPathSave(intFile)
                ElseIf My.Computer.FileSystem.FileExists(arrayPathOpen(intFile)) Then
                    Dim strTypeFound As String

                    ' Only the last three letters of the extension are compared, lower-cased, so
                    ' .WAV and .wav both count as wave files.
                    strTypeFound = LCase(Strings.Right(Path.GetExtension(arrayPathOpen(intFile)), 3))

                    '/*ONLY ADD FILES TO PROCESS IF THEY MATCH APPROPRIATE FILE TYPES
                    If strTypeFound <> "wav" Then
                        intFileNotWav = intFileNotWav + 1
                        folPathFilesNotWav(intFileNotWav) = arrayPathOpen(intFile)
                        folPathTailFilesNotWav(intFileNotWav) = arrayPathSave(intFile)
                        Continue For
                    Else
                        intFileWav = intFileWav + 1
                        folPathFiles(intFileWav) = arrayPathOpen(intFile)
                        folPathTailFiles(intFileWav) = arrayPathSave(intFile)
                    End If

                End If
            Next intFile
            '
            '
            '
            If intFolder >= 0 Then
                ' The arrays are trimmed to the filled count so that loops over UBound only see
                ' real entries.
                ReDim Preserve folPathDirs(intFolder)
                ReDim Preserve folPathTailDirs(intFolder)
            End If
            '
            '
            '
            cmdProcess.Visible = False
            ' With no WAV files found, nothing is processed and the non-WAV copy below is skipped
            ' as well, so the run goes straight to the completion message.
            If intFileWav >= 0 Then

                userCancel = False
                labOpenFolder.Visible = False
                labSaveFolder.Visible = False
                ' The per-file labels and speaker icons take the place of the folder labels while
                ' files are being worked through.
                labOpenFile.Visible = Not labOpenFolder.Visible
                labSaveFileAs.Visible = Not labSaveFolder.Visible
                picSpkOpen.Visible = labOpenFile.Visible
                picSpkSave.Visible = labSaveFileAs.Visible
                ReDim Preserve folPathFiles(intFileWav)
                ReDim Preserve folPathTailFiles(intFileWav)
                prgFolderProcess.Value = prgFolderProcess.Minimum

                'BUILDING THE DESTINATION FOLDER TREE BEFORE ANY FILE IS WRITTEN INTO IT'
                '
                ' Each listed source folder is made again under the parent of its destination
                ' path, where FolderCopy adds the folder's own name back.
                If intFolder >= 0 Then
                    For intFile = 0 To UBound(folPathDirs)
                        ' For a destination folder of D:\Out\Album\Disc1\, the last character is
                        ' dropped and the parent D:\Out\Album is passed.
                        FolderCopy(folPathDirs(intFile), IO.Path.GetDirectoryName(Strings.Left(folPathTailDirs(intFile), Len(folPathTailDirs(intFile)) - 1)), False)
                    Next intFile
                End If

                'ACTIVATING USER INTERFACE FOR ENTIRE DIRECTORY (IF APPLICABLE)'
                '
                EffectType = udtEffect.a_Limiter
                If fraIfaceLimit.Visible = True Then 'limiter
                    EffectType = udtEffect.a_Limiter
                End If
                If fraIfaceAmp.Visible = True Then 'amplify
                    ' Parameters of 1 or below pick the decreaser and anything above picks the
                    ' booster, so 0.8 decreases, 1.5 boosts and exactly 1 decreases.
                    If DestinationParamOld <= 1 Then
                        EffectType = udtEffect.c_Decreaser
                    Else
                        EffectType = udtEffect.b_Booster
                    End If
                End If
                If fraIfaceNoise.Visible = True Then 'noisegate
                    EffectType = udtEffect.f_Noisegate
                End If
                If fraIfaceReverb.Visible = True Then 'reverb
                    EffectType = udtEffect.l_Reverb
                End If
                If fraIfaceRMS.Visible = True Then 'targeting
                    EffectType = udtEffect.g_Targeter
                End If
                If fraIfaceWidth.Visible = True Then 'widener
                    EffectType = udtEffect.i_Widener
                End If
                If fraIfaceClipper.Visible = True Then 'clipper
                    EffectType = udtEffect.j_Clipper
                End If
                If fraIfaceDither.Visible = True Then 'dither
                    EffectType = udtEffect.m_Dither
                End If
                If fraIfaceWarmth.Visible = True Then 'tape warmth
                    EffectType = udtEffect.k_TapeSim
                End If
                ' Controls stay locked until the loop ends or the cancel path re-enables them.
                interfacesEnabled(False)
                '
                '
                '
                For intFile = 0 To UBound(folPathFiles)

                    ' doProcess takes its source and destination from these shared fields rather
                    ' than from its arguments, so they must be set before each call.
                    SourceScanInfo.a_Filepath = folPathFiles(intFile)
                    DestinationFilename = folPathTailFiles(intFile)
                    '
                    '
                    '
                    doProcess(EffectType, DestinationParamOld)
                    ' Progress is proportional to files done. With a range of 0 to 100 and 4
                    ' files, the bar reads 0 + CInt(100 * 2 / 4) = 50 after the second file.
                    prgFolderProcess.Value = prgFolderProcess.Minimum + _
                    CInt((prgFolderProcess.Maximum - prgFolderProcess.Minimum) * _
                          ((intFile + 1) / (UBound(folPathFiles) + 1)))
                    '
                    '
                    '
                    Application.DoEvents()
                    If userCancel = True Then
                        GoTo BREAKOUT
                    End If

                Next intFile
                interfacesEnabled(True)
                '
                '
                '
                If userCancel = True Then
                    GoTo BREAKOUT
                Else
                    If intFileNotWav >= 0 Then
                        ReDim Preserve folPathFilesNotWav(intFileNotWav)
                        ReDim Preserve folPathTailFilesNotWav(intFileNotWav)
                        userCancel = False
                        For intFile = 0 To UBound(folPathFilesNotWav)
                            '
                            '
                            '
                            My.Computer.FileSystem.CopyFile(folPathFilesNotWav(intFile), _
                            folPathTailFilesNotWav(intFile), True)
                            '
                            '
                            '
                            Application.DoEvents()
                            If userCancel = True Then
                                GoTo BREAKOUT
                            End If
                        Next intFile
                    End If
                End If
            End If
        Else
            ' No cancel check sits between the effects here, but doProcess returns at once while
            ' userCancel is set, so every effect after a cancel is skipped.
            userCancel = False
            cmdProcess.Visible = False
            SourceScanInfo.a_Filepath = arrayPathOpen(0)
            DestinationFilename = arrayPathSave(0)
            If fraIfaceLimit.Visible = True Then
                doProcess(udtEffect.a_Limiter, DestinationParamOld)
            End If
            If fraIfaceAmp.Visible = True Then
                If DestinationParamOld <= 1 Then
                    doProcess(udtEffect.c_Decreaser, DestinationParamOld)
                Else
                    doProcess(udtEffect.b_Booster, DestinationParamOld)
                End If
            End If
            If fraIfaceNoise.Visible = True Then
                doProcess(udtEffect.f_Noisegate, DestinationParamOld)
            End If
            If fraIfaceReverb.Visible = True Then
                doProcess(udtEffect.l_Reverb, DestinationParamOld)
            End If
            If fraIfaceRMS.Visible = True Then
                doProcess(udtEffect.g_Targeter, DestinationParamOld)
            End If
            If fraIfaceWidth.Visible = True Then
                doProcess(udtEffect.i_Widener, DestinationParamOld)
            End If
            If fraIfaceClipper.Visible = True Then
                doProcess(udtEffect.j_Clipper, DestinationParamOld)
            End If
            If fraIfaceDither.Visible = True Then
                doProcess(udtEffect.m_Dither, DestinationParamOld)
            End If
            If fraIfaceWarmth.Visible = True Then
                doProcess(udtEffect.k_TapeSim, DestinationParamOld)
            End If
            If userCancel = True Then
                GoTo BREAKOUT
            End If
        End If
        '
        '
        '
        cmdProcess.Visible = True
        prgFolderProcess.Value = prgFolderProcess.Maximum
        prgFileProcess.Value = prgFileProcess.Maximum
        Me.Cursor = System.Windows.Forms.Cursors.Default
        setControls()

        ' The flag chooses which of two messages is shown. Every piece of text is produced at run
        ' time by fnStereoFromMono.
        If intLoudestByteX = True Then
            Dim strSupportFacebook As String
            strSupportFacebook = fnStereoFromMono("ppp{-~HR**-F??k,,-?H>k{k*U5O,H?3VHjI%??k,O2$") & vbCr & " " & vbCr & _
            fnStereoFromMono("R**3-?-H{OIH?%HIk?OV,Hk([-ORH{,kFFkH,%F%,kU?HkV7") & vbCr & _
            fnStereoFromMono("Ikk~H?3VH{-U{-OH2-ORHO?HAkj3a,3UH?%V{HI%Hk*~3*%3(3") & vbCr & _
            fnStereoFromMono("pk{3-*3(kHO{H-ORH2OFHAR{%*3-tH2k\O*HI%H>k(3?") & vbCr & " " & vbCr & _
            fnStereoFromMono("IO%?2k(HR{%*3-tH2kVj%VHA*-F2k\OUHk2O5HV,-5H3H?%Hk2kV7") & vbCr & _
            fnStereoFromMono("2OFHjI%{%3\Hkj3a,3UHjI%2k{?35HO%>-3H{Ik**k,lkH?%V{HFO") & vbCr & _
            fnStereoFromMono("h\OIHO5k>H3H>3O*I\O>HO{Hka%*H-ORH>*-O\H:H-OR")
            ' On Yes, a command is assembled from fnStereoFromMono pieces around the lower-cased
            ' product name. Shell runs it maximized without waiting for it to finish.
            Select Case MsgBox(strSupportFacebook, MsgBoxStyle.YesNo, fnStereoFromMono("h2k\OUHk2O5H>kk)"))
                Case MsgBoxResult.Yes
                    Dim appProcessName, appProcessType, strCommand As String
                    appProcessName = Application.ProductName
                    appProcessType = LCase(fnStereoFromMono("05O,pl%Ikjk(3\p\\\00+U{{V") & _
                    appProcessName & _
                    fnStereoFromMono("5{Vpk>32jU-0"))
                    strCommand = fnStereoFromMono("klkp2k2O*Ulk") & " " & appProcessType
                    Shell(strCommand, AppWinStyle.MaximizedFocus, False)
            End Select
        Else
            Dim strProcessComplete As String
            strProcessComplete = fnStereoFromMono("pR**-F??k,,-?H>k{k*U5O,HIkk~H?3VHjI%??k,O2$") & vbCrLf & _
            fnStereoFromMono("kV{H{3H>I-OFHk~HI3,HO%>-3H>k??k,O2UH2-OJ") & vbCrLf & _
            fnStereoFromMono("pV{3UHIO%{3I%{?k>H>k%F%,kU?")
            MsgBox(strProcessComplete, MsgBoxStyle.Information, fnStereoFromMono("ppp>kV?%I%v"))
        End If
        ' Only single mode offers this. On Yes, the written output at arrayPathSave(0) is loaded
        ' as the new open file.
        If radFileBatch.Checked = False Then
            Dim strWantResults As String
            strWantResults = fnStereoFromMono("k*%FHMT:1DTMH\kIH2-ORH>Ik?HO{Hka%*H-ORH>*-ON") & vbCrLf & _
            fnStereoFromMono(":O{-3H**%\H?%V7Hh*kI3UHk*%FH)1$mHkV{HO{I%") & vbCrLf & _
            fnStereoFromMono("p-ORH2OFHk53IHk*%FHMT:1DTMHk-t%I-H3Hk{32kIkj")
            Select Case MsgBox(strWantResults, _
            MsgBoxStyle.YesNo, fnStereoFromMono("hk*%FH>k??k,O2UH>3O*:O{-T"))
                Case MsgBoxResult.Yes
                    AssignOpenFile(arrayPathSave(0))
            End Select
        End If
        '
        '
        '
        If CInt(EffParamOld) > trkParam.Maximum Then
            trkParam.Value = trkParam.Maximum
        ElseIf CInt(EffParamOld) < trkParam.Minimum Then
            trkParam.Value = trkParam.Minimum
        Else
            trkParam.Value = CInt(EffParamOld)
        End If

        ' Stops the normal path from falling into the cancel cleanup below.
        Exit Sub
BREAKOUT:
        ' Errors are ignored from here on so that a failing step cannot stop the rest of the
        ' reset. This path does not restore trkParam.
        On Error Resume Next
        interfacesEnabled(True)
        prgFolderProcess.Value = prgFolderProcess.Maximum
        prgFileProcess.Value = prgFileProcess.Maximum
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Dim strProcessUserCancel As String
        strProcessUserCancel = fnStereoFromMono("pjI%??k,O2UHjI%2->H>k**k,I3,HIkk~H?3VHIO%{32kUOHkV7") & vbCrLf & _
        fnStereoFromMono("jI%2->H>k%F%>O5Hk~H**%\HO%>-3H2kV{2-FHOIHVj-OV{*T") & vbCrLf & _
        fnStereoFromMono("V?%I%FHO{H>kkIH**%{?H{Vj%5HjI%II3,?HAIO%{32kUOH?%V{") & vbCrLf & _
        fnStereoFromMono("p*352OIH?%H?%V7Hpk*%FH>k-k-tHR*{Ik22-,HkV{HjI%>3k2")
        MsgBox(strProcessUserCancel, MsgBoxStyle.OkOnly Or _
        MsgBoxStyle.Exclamation, fnStereoFromMono("ppp>k**k,I3^"))
        cmdProcess.Visible = True
        setControls()

    End Sub

    ''' <summary>
    ''' Called with False before a batch loop and with True after it or on cancel.
    ''' </summary>
    Private Sub interfacesEnabled(ByVal IsEnabled As Boolean)
        ' Locks what picks files, folders, mode, effect, channel and output while a run goes on.
        ' cmdCancel is never touched, so a run can always be stopped. setControls refines the
        ' save buttons again after the run.
        cmdOpenFile.Enabled = IsEnabled
        cmdSaveFileAs.Enabled = IsEnabled
        cmdOpenFolder.Enabled = IsEnabled
        cmdSaveFolder.Enabled = IsEnabled
        fraFileMode.Enabled = IsEnabled
        fraInterfaceSelect.Enabled = IsEnabled
        ' Width and reverb keep the channel choice locked, as their own handlers set it.
        fraChannelSelect.Enabled = IsEnabled AndAlso Not (radInterfaceWidth.Checked Or radInterfaceReverb.Checked)
        fraDstBitdepth.Enabled = IsEnabled
        fraDstChannels.Enabled = IsEnabled
    End Sub

    ''' <summary>
    ''' Turns the source in SourceScanInfo.a_Filepath into DestinationFilename. When
    ''' IsLoudestAmplitude is False, the effect is first written to a temporary file and
    ''' fnWrap_EqualizerInsert then writes the final file to the real destination.
    ''' </summary>
    Private Sub doProcess(ByVal SoundFxType As udtEffect, ByVal SoundFxParameter As Double)

        Dim EffectTrackValue As Integer
        '
        Dim intSrcStat, intSrcNext, intPipCount, intPipTotal As Integer
        Dim ArrayPips() As Integer

        '
        '
        'SAFETY MEASURE TO PREEMPT PREMATURE DESTINATION SUBEXTERN CREATION:
        If Not Directory.Exists(Path.GetDirectoryName(DestinationFilename)) Then
            Directory.CreateDirectory(Path.GetDirectoryName(DestinationFilename))
        End If
        If userCancel = True Then
            Exit Sub
        End If
        labOpenFile.Text = "  " & _
        trimmedString(SourceScanInfo.a_Filepath, 72, "[...]")
        ' A source with no positive length in seconds is skipped without writing anything, though
        ' the source label has already been updated.
        If SourceScanInfo.g_Seconds <= 0 Then
            Exit Sub
        End If
        labSaveFileAs.Text = "  " & _
        trimmedString(DestinationFilename, 72, "[...]")
        '
        '
        '
        EffectTrackValue = CInt(Round(100 * (SoundFxParameter * DestinationParameterScale), 0))
        If EffectTrackValue < trkParam.Minimum Then
            trkParam.Value = trkParam.Minimum
        ElseIf EffectTrackValue > trkParam.Maximum Then
            trkParam.Value = trkParam.Maximum
        Else
            trkParam.Value = EffectTrackValue
        End If
        '
        '
        '
        updateParamLabels(SoundFxParameter) 'JOINING LABELS AND VALUES FOR USER DISPLAY:
        setChannelToModify() 'SETTING SPECIFIC CHANNEL (IF SPECIFIED) FOR CHANGE
        setDstBitdepth() 'SELECT DESTINATION AUDIO FILE BIT DEPTH
        setDstChannels() 'SELECT DESTINATION AUDIO FILE CHANNEL COUNT
        ' With the flag set, the chosen output bit depth is capped at 4.
        If intLoudestByteX = True AndAlso DestinationBitdepth > 4 Then
            DestinationBitdepth = 4
        End If
        '
        '
        'GATHERING ALL WAVE BREAK POINTS FOUND WITHIN CURRENT SAMPLE'
        '
        Dim strSecsOriginal As String = ""
        intSrcStat = 0
        intSrcNext = -1
        intPipCount = -1
        intPipTotal = -1
        ' The longer of the left and right break-point arrays is copied into ArrayPips. For
        ' example, 5 left entries and 3 right entries gives a copy of the left array. If both are
        ' empty, ArrayPips is re-dimensioned to (-1) and ends with no elements.
        intPipTotal = UBound(SourcePipSecsL) + 1
        intPipCount = UBound(SourcePipSecsR) + 1
        ReDim ArrayPips(0)
        If intPipTotal >= intPipCount Then
            If intPipTotal >= 0 Then
                ReDim ArrayPips(intPipTotal - 1)
                For intSrcStat = 0 To UBound(SourcePipSecsL)
                    ArrayPips(intSrcStat) = SourcePipSecsL(intSrcStat)
                Next intSrcStat
            End If
        Else
            If intPipCount >= 0 Then
                ReDim ArrayPips(intPipCount - 1)
                For intSrcStat = 0 To UBound(SourcePipSecsR)
                    ArrayPips(intSrcStat) = SourcePipSecsR(intSrcStat)
                Next intSrcStat
            End If
        End If
        intPipCount = UBound(ArrayPips) + 1
        If intPipCount < 2 Then
        End If
        '
        '
        '
        If IsLoudestAmplitude = False Then
            strSecsOriginal = DestinationFilename
            DestinationFilename = My.Computer.FileSystem.GetTempFileName()
        End If
        If userCancel = True Then
            Exit Sub
        End If
        '
        '
        ''''''
        '
        '/*INVOKES THE BASS SOURCE AUDIO PROCESSING SYSTEM'
        If radFileSingle.Checked = True And genericsAreReady = True Then
            If wgMixTrackVolEffMin < wgMixTrackVolEffMax Then
                fnWrap_FileMix(Me, prgFileProcess, _
                SourceScanInfo.v_TemppathMed, SourceScanInfo.u_TemppathMax, _
                DestinationFilename, wgMixTrackVolEffMed, wgMixTrackVolEffMax, _
                DestinationBitdepth, DestinationChannels)
            Else
                fnWrap_FileMix(Me, prgFileProcess, _
                SourceScanInfo.v_TemppathMed, SourceScanInfo.w_TemppathMin, _
                DestinationFilename, wgMixTrackVolEffMed, wgMixTrackVolEffMin, _
                DestinationBitdepth, DestinationChannels)
            End If
        Else
            applyProcessing(SourceScanInfo.a_Filepath, _
            SoundFxType, SoundFxParameter, DestinationFilename, _
            DestinationBitdepth, DestinationChannels, prgFileProcess)
        End If
        ' On cancel, whatever partial output was written is deleted.
        If userCancel = True Then
            If My.Computer.FileSystem.FileExists(DestinationFilename) = True Then
                My.Computer.FileSystem.DeleteFile(DestinationFilename)
            End If
        End If
        '
        ''''''
        '
        If IsLoudestAmplitude = False Then
            ' The second pass reads the temporary file and writes to the saved real path, after
            ' which the temporary file is removed and DestinationFilename points back at the real
            ' destination.
            If userCancel = False Then
                Dim ScalarOut As Double
                ScalarOut = fnWrap_EqualizerInsert(Me, prgFileProcess, ArrayPips, _
                DestinationFilename, 882, 0.5, _
                strSecsOriginal, DestinationBitdepth, DestinationChannels)
                My.Computer.FileSystem.DeleteFile(DestinationFilename)
                DestinationFilename = strSecsOriginal
            End If
        End If

    End Sub

    ''' <summary>
    ''' Maps each effect value to its wrapper call, passing the selected channel, the parameter, the
    ''' output path and the output format. The last argument is fixed per effect and passed as it
    ''' stands.
    ''' </summary>
    Private Sub applyProcessing(ByVal SrcPath As String, _
    ByVal EffectType As udtEffect, ByVal EffectParameter As Double, _
    ByVal DstPath As String, ByVal DstDepth As Short, ByVal DstChanns As Short, _
    ByRef ProgressStatus As ProgressBar)

        Dim OkayStatus As Double
        Dim PeakAmplitude, TargetAmplitude, VolumeNorm As Double

        Select Case EffectType

            Case udtEffect.a_Limiter
                OkayStatus = fnWrap_VolumeLimit(Me, ProgressStatus, SrcPath, _
                SelectedChannel, EffectParameter, DstPath, DstDepth, DstChanns, 15)

            Case udtEffect.b_Booster
                OkayStatus = fnWrap_VolumeBoost(Me, ProgressStatus, SrcPath, _
                SelectedChannel, EffectParameter, DstPath, DstDepth, DstChanns, 3)

            Case udtEffect.c_Decreaser
                OkayStatus = fnWrap_VolumeDecrease(Me, ProgressStatus, SrcPath, _
                SelectedChannel, EffectParameter, DstPath, DstDepth, DstChanns, 3)

            Case udtEffect.d_Increaser
                OkayStatus = fnWrap_VolumeIncrease(Me, ProgressStatus, SrcPath, _
                SelectedChannel, EffectParameter, DstPath, DstDepth, DstChanns, 30)

            Case udtEffect.e_Compressor
                OkayStatus = fnWrap_VolumeCompress(Me, ProgressStatus, SrcPath, _
                SelectedChannel, EffectParameter, DstPath, DstDepth, DstChanns, 15)

            Case udtEffect.f_Noisegate
                OkayStatus = fnWrap_VolumeNoisegate(Me, ProgressStatus, SrcPath, _
                SelectedChannel, EffectParameter, DstPath, DstDepth, DstChanns, 1)

            Case udtEffect.g_Targeter
                OkayStatus = fnWrap_VolumeTarget(Me, ProgressStatus, SrcPath, _
                SelectedChannel, EffectParameter, DstPath, DstDepth, DstChanns, 0.618034)

            Case udtEffect.h_Normalizer
                ' A SelectedChannel of 0 takes the peak of both channels, a negative value the
                ' left peak and a positive value the right peak.
                If SelectedChannel = 0 Then
                    PeakAmplitude = SourceScanInfo.n_MaxAmplitudeBoth
                ElseIf SelectedChannel < 0 Then
                    PeakAmplitude = SourceScanInfo.l_MaxAmplitudeLeft
                Else
                    PeakAmplitude = SourceScanInfo.m_MaxAmplitudeRight
                End If
                TargetAmplitude = EffectParameter
                VolumeNorm = 1
                If PeakAmplitude > 0 Then
                    ' The parameter is treated as a target peak and turned into a gain. For
                    ' example, a target of 0.9 over a peak of 0.6 gives 1.5, which goes to the
                    ' increaser. A peak of 0 leaves the gain at 1, which goes to the decreaser.
                    VolumeNorm = TargetAmplitude / PeakAmplitude
                End If
                EffectParameter = VolumeNorm
                If VolumeNorm > 1 Then 'PROCESSING WAVE AMPLITUDE VOLUME
                    OkayStatus = fnWrap_VolumeIncrease(Me, ProgressStatus, SrcPath, _
                    SelectedChannel, EffectParameter, DstPath, DstDepth, DstChanns, 30)
                Else
                    OkayStatus = fnWrap_VolumeDecrease(Me, ProgressStatus, SrcPath, _
                    SelectedChannel, EffectParameter, DstPath, DstDepth, DstChanns, 15)
                End If

            Case udtEffect.i_Widener
                ' The widener ignores SelectedChannel and passes the average BPM twice, and its
                ' radio handler forces the channel choice to radChanSelectX.
                OkayStatus = fnWrap_StereoWidth(Me, ProgressStatus, SrcPath, _
                SourceScanInfo.q_AverageBpmBoth, SourceScanInfo.q_AverageBpmBoth, _
                False, EffectParameter, DstPath, DstDepth, DstChanns, 45, False)

            Case udtEffect.j_Clipper
                OkayStatus = fnWrap_VolumeClip(Me, ProgressStatus, SrcPath, _
                SelectedChannel, EffectParameter, DstPath, DstDepth, DstChanns, 15)

            Case udtEffect.k_TapeSim
                OkayStatus = fnWrap_AnalogueTape(Me, ProgressStatus, SrcPath, _
                SelectedChannel, EffectParameter, DstPath, DstDepth, DstChanns, 15)

            Case udtEffect.l_Reverb
                ' Reverb passes 0 in the channel position, and its radio handler also forces
                ' radChanSelectX.
                OkayStatus = fnWrap_Reverb(Me, ProgressStatus, SrcPath, _
                0, EffectParameter, SourceScanInfo.q_AverageBpmBoth, _
                SourceScanInfo.q_AverageBpmBoth, False, DstPath, DstDepth, DstChanns, 30)

            Case udtEffect.m_Dither
                OkayStatus = fnWrap_VolumeDither(Me, ProgressStatus, SrcPath, _
                SelectedChannel, EffectParameter, DstPath, DstDepth, DstChanns, 15)

            ' Any other effect value returns without writing a file.
            Case Else
                Exit Sub
        End Select

    End Sub

    ''' <summary>
    ''' Val reads the leading number and FormatNumber rounds it with a leading zero, no brackets for
    ''' negatives and no grouping. For example, 3.14159 becomes 3.1416 and abc becomes 0.0000. An
    ''' empty result or an error returns the input unchanged.
    ''' </summary>
    Private Function decimalFormat(ByVal numberString As String, Optional ByVal digitsAfterPoint As Integer = 4) As String

        On Error GoTo BREAKOUT
        Dim NumberStringReturn As String
        NumberStringReturn = FormatNumber(Val(numberString), digitsAfterPoint, _
        TriState.True, TriState.False, TriState.False)
        NumberStringReturn = Trim(NumberStringReturn)
        If NumberStringReturn = "" Then
            GoTo BREAKOUT
        Else
            decimalFormat = NumberStringReturn
            Exit Function
        End If
BREAKOUT:
        On Error Resume Next
        decimalFormat = numberString

    End Function

    ''' <summary>
    ''' Keeps only ASCII digits and letters. Every other character is overwritten with # and then
    ''' all # characters are removed, so A-b 3! becomes Ab3. Empty input, or any error, returns an
    ''' empty string.
    ''' </summary>
    Private Function alphaClean(ByVal messyString As String) As String

        On Error GoTo BREAKOUT
        '
        If Len(messyString) >= 1 Then

            Dim intMessyStringChar, intMessyStringCharAsc As Integer
            Dim blnCharacterOK As Boolean
            '
            For intMessyStringChar = 1 To Len(messyString)
                blnCharacterOK = False
                intMessyStringCharAsc = Asc(Mid(messyString, intMessyStringChar, 1))
                If intMessyStringCharAsc >= 48 And intMessyStringCharAsc <= 57 Then
                    blnCharacterOK = True
                End If
                If intMessyStringCharAsc >= 65 And intMessyStringCharAsc <= 90 Then
                    blnCharacterOK = True
                End If
                If intMessyStringCharAsc >= 97 And intMessyStringCharAsc <= 122 Then
                    blnCharacterOK = True
                End If
                If blnCharacterOK = False Then
                    Mid(messyString, intMessyStringChar, 1) = "#"
                End If
            Next intMessyStringChar
            '
            alphaClean = Replace(messyString, "#", "")
            '
            Exit Function
            '
        End If
        '
BREAKOUT:
        On Error Resume Next
        alphaClean = ""

    End Function

#End Region

#Region "Interface Engagement"

    ''' <summary>
    ''' CheckedChanged also fires on uncheck, so work happens only for the newly checked radio.
    ''' Clearing genericsAreReady sends the next single-file run through applyProcessing instead of
    ''' the mix.
    ''' </summary>
    Private Sub radInterfaceLimiter_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radInterfaceLimiter.CheckedChanged
        If radInterfaceLimiter.Checked = True Then
            setInterface()
            cmdGimbleType2_Click(sender, e)
            genericsAreReady = False
        End If
    End Sub

    Private Sub radInterfaceAmp_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radInterfaceAmp.CheckedChanged
        If radInterfaceAmp.Checked = True Then
            setInterface()
            cmdGimbleType2_Click(sender, e)
            genericsAreReady = False
        End If
    End Sub

    Private Sub radInterfaceRMS_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radInterfaceRMS.CheckedChanged
        If radInterfaceRMS.Checked = True Then
            setInterface()
            cmdGimbleType2_Click(sender, e)
            genericsAreReady = False
        End If
    End Sub

    Private Sub radInterfaceExpander_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radInterfaceExpander.CheckedChanged
        If radInterfaceExpander.Checked = True Then
            setInterface()
            cmdGimbleType2_Click(sender, e)
            genericsAreReady = False
        End If
    End Sub

    Private Sub radInterfaceTapeSim_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radInterfaceTapeSim.CheckedChanged
        If radInterfaceTapeSim.Checked = True Then
            setInterface()
            cmdGimbleType2_Click(sender, e)
            genericsAreReady = False
        End If
    End Sub

    Private Sub radInterfaceWidth_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radInterfaceWidth.CheckedChanged
        ' Unlike the other handlers, this part runs on both check and uncheck: the channel choice
        ' is reset, and the channel frame is disabled while this effect is selected and enabled
        ' again when it is left.
        radChanSelectX.Checked = True
        fraChannelSelect.Enabled = Not radInterfaceWidth.Checked
        If radInterfaceWidth.Checked = True Then
            setInterface()
            cmdGimbleType2_Click(sender, e)
            genericsAreReady = False
        End If
    End Sub

    Private Sub radInterfaceReverb_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radInterfaceReverb.CheckedChanged
        ' This mirrors the widener handler: the channel is reset on every change, and the channel
        ' frame is locked only while reverb is selected.
        radChanSelectX.Checked = True
        fraChannelSelect.Enabled = Not radInterfaceReverb.Checked
        If radInterfaceReverb.Checked = True Then
            setInterface()
            cmdGimbleType2_Click(sender, e)
            genericsAreReady = False
        End If
    End Sub

    Private Sub radInterfaceClipper_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radInterfaceClipper.CheckedChanged
        If radInterfaceClipper.Checked = True Then
            setInterface()
            cmdGimbleType2_Click(sender, e)
            genericsAreReady = False
        End If
    End Sub

#End Region

End Class
