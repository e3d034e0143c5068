Partial Public NotInheritable Class frmMain
    Inherits System.Windows.Forms.Form

    'GUARD FOR THE PARAMETER SLIDER:
    ''' <summary>
    ''' True while updateTrackbars sets the sliders. trkParam_ValueChanged then leaves them alone.
    ''' </summary>
    Private trackbarsAreUpdating As Boolean = False


    'Cancel
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        ' cmdCancel lies under cmdProcess, so it can only be clicked while a run hides cmdProcess.
        ' The run reads userCancel between passes and files, and the wrappers read their own flag
        ' inside their loops, so both are set. The next run clears them again.
        userCancel = True
        fnWrap_IsCancelled_Set(True)
    End Sub


    'Param slider
    Private Sub trkParam_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles trkParam.ValueChanged
        ' Code moves trkParam by Value (the Type I / Type II presets, the slider put back after an
        ' option change, the trick in cmdPreviewPlay_Click), which raises no Scroll. This brings
        ' the gimble sliders, the parameter and its labels, and the preview mix into step.
        ' When a gimble slider is moved, updateTrackbars sets trkParam itself and brings the rest
        ' into step; going on here would set the moved slider back from trkParam's coarser steps.
        If trackbarsAreUpdating Then Exit Sub
        ' The same fraction as trkParam_Scroll. trkParam is excluded, so updateTrackbars never
        ' writes it back and this handler is not raised again from there.
        Call updateTrackbars((trkParam.Value - trkParam.Minimum + 1) / (trkParam.Maximum - trkParam.Minimum + 1), trkParam)
        ' The fraction passed above is a Double, because VB's / operator never does integer
        ' division. It runs from 1/(range+1) up to 1 and never reaches zero. With Minimum 0 and
        ' Maximum 99, Value 0 gives 1/100, Value 49 gives 50/100 = 0.5, and Value 99 gives 100/100
        ' = 1. updateEffParam comes second, so it runs after the sliders are set. The guard skips
        ' it too, so a gimble-slider move does not run it from here.
        Call updateEffParam()
    End Sub

    ''' <summary>
    ''' A right-button press on the main slider opens its help. Only the right button is tested, so
    ''' left-button dragging and keyboard moves still raise ValueChanged as usual and never open
    ''' help.
    ''' </summary>
    Private Sub trkParam_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles trkParam.MouseDown
        ' The first argument is the body text and the second is the title. The text says the
        ' interface sliders move along with this one. That holds through the updateTrackbars call
        ' in trkParam_ValueChanged, so if that call changes, this text has to change with it.
        If e.Button = Windows.Forms.MouseButtons.Right Then invokeHelp("This slider sets how strongly your chosen interface works on the audio. The sliders in the interface panel move along with it, and the setting shows just below it as a percentage. If your preview is playing, you'll hear each change straight away.", "Effect strength...")
    End Sub
    ''' <summary>
    ''' This closes the help opened by the press above. WinForms gives mouse capture to the control
    ''' that took the press, so the release comes back to trkParam even if the pointer has slid off
    ''' it while the help was showing.
    ''' </summary>
    Private Sub trkParam_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles trkParam.MouseUp
        ' This uses the same test as the press, so a left-button release at the end of a drag
        ' never calls revokeHelp.
        If e.Button = Windows.Forms.MouseButtons.Right Then revokeHelp()
    End Sub


    'Help releases (the matching MouseDown handlers are in frmMain.Interface)
    Private Sub frmMain_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp
        ' The form's own MouseUp fires only for presses that began on the form's bare surface. A
        ' press on a child control is captured by that child, and the child gets the MouseUp
        ' instead. That is why each control with a help press has its own release handler in this
        ' class.
        If e.Button = Windows.Forms.MouseButtons.Right Then revokeHelp()
    End Sub
    ''' <summary>
    ''' The releases in this run have no press handler beside them. Each one still tests the right
    ''' button, so an ordinary left click that toggles the box or pushes a button never reaches
    ''' revokeHelp.
    ''' </summary>
    Private Sub chkBatchSubs_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles chkBatchSubs.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then revokeHelp()
    End Sub
    ''' <summary>
    ''' This has the same shape as the release above. A right-button release over cmdSaveFolder
    ''' lands here because the button keeps mouse capture from the press.
    ''' </summary>
    Private Sub cmdSaveFolder_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles cmdSaveFolder.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then revokeHelp()
    End Sub
    Private Sub cmdOpenFolder_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles cmdOpenFolder.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then revokeHelp()
    End Sub
    ''' <summary>
    ''' A right press and release do not click cmdOpenFile, because a WinForms button raises Click
    ''' from the mouse only on the left button. Help can therefore be read here without opening
    ''' anything.
    ''' </summary>
    Private Sub cmdOpenFile_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles cmdOpenFile.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then revokeHelp()
    End Sub
    ''' <summary>
    ''' labOpenFolder is a label, and labels raise mouse events like any other control, so help on
    ''' it needs its own release just as the buttons do.
    ''' </summary>
    Private Sub labOpenFolder_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles labOpenFolder.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then revokeHelp()
    End Sub
    ''' <summary>
    ''' A run hides cmdProcess, and a hidden control raises no mouse events. During a run, help
    ''' cannot be opened or closed through this button.
    ''' </summary>
    Private Sub cmdProcess_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles cmdProcess.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then revokeHelp()
    End Sub
    Private Sub cmdSaveFileAs_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles cmdSaveFileAs.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then revokeHelp()
    End Sub
    ''' <summary>
    ''' Frames get their own release as well. A press on a frame's empty area goes to the frame,
    ''' while a press on a control inside it goes to that control.
    ''' </summary>
    Private Sub fraDstBitdepth_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles fraDstBitdepth.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then revokeHelp()
    End Sub
    Private Sub fraDstChannels_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles fraDstChannels.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then revokeHelp()
    End Sub
    ''' <summary>
    ''' This covers presses on the file-mode frame itself. The two mode radio buttons have their own
    ''' press and release pairs further down.
    ''' </summary>
    Private Sub fraFileMode_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles fraFileMode.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then revokeHelp()
    End Sub
    Private Sub fraIfaceAmp_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles fraIfaceAmp.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then revokeHelp()
    End Sub
    Private Sub fraIfaceLimit_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles fraIfaceLimit.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then revokeHelp()
    End Sub
    Private Sub fraIfaceRMS_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles fraIfaceRMS.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then revokeHelp()
    End Sub
    ''' <summary>
    ''' This is the release for the interface selection frame. The radInterface radio buttons have
    ''' their own pairs further down, so a press on one of them shows that interface's help rather
    ''' than the frame's.
    ''' </summary>
    Private Sub fraInterfaceSelect_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles fraInterfaceSelect.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then revokeHelp()
    End Sub


    'Logo and details link
    Private Sub picLogo_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picLogo.MouseDown
        ' Text and title are built at run time from Me.ProductName, which a control reads from the
        ' product attribute of its assembly. Both therefore follow the product name without
        ' editing the strings.
        If e.Button = Windows.Forms.MouseButtons.Right Then invokeHelp("Welcome to " & Me.ProductName & ", your toolbox for mastering wave files. Open a file or a folder, pick an interface, preview the result and save it. Right-click on any other part of the screen to find out what it does.", Me.ProductName & "...")
    End Sub
    Private Sub picLogo_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picLogo.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then revokeHelp()
    End Sub

    Private Sub labClickablePost_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles labClickablePost.MouseDown
        ' Left clicks on the link are not affected by these handlers. The right-button press only
        ' shows help text about the link.
        If e.Button = Windows.Forms.MouseButtons.Right Then invokeHelp("Click this link to open the about box, where you can view the details of your copy of " & Me.ProductName & ".", "Product details...")
    End Sub
    Private Sub labClickablePost_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles labClickablePost.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then revokeHelp()
    End Sub


    'File mode
    Private Sub radFileSingle_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles radFileSingle.MouseDown
        ' The statement that previewing works only in this mode is shown to users, so it has to
        ' stay true of the code that enables preview.
        If e.Button = Windows.Forms.MouseButtons.Right Then invokeHelp("Choose this mode to work on one sound file at a time. You open your file, preview your settings on it and save the result as a new file. Previewing is only available in this mode.", "Single file mode...")
    End Sub
    Private Sub radFileSingle_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles radFileSingle.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then revokeHelp()
    End Sub

    Private Sub radFileBatch_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles radFileBatch.MouseDown
        ' This text tells users their originals stay untouched because output goes to a separate
        ' destination folder. Any change to where batch output is written has to keep this text
        ' true.
        If e.Button = Windows.Forms.MouseButtons.Right Then invokeHelp("Choose this mode to apply the same settings to every wave file in a source folder. The processed files are saved to a separate destination folder, so your originals stay untouched.", "Batch mode...")
    End Sub
    Private Sub radFileBatch_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles radFileBatch.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then revokeHelp()
    End Sub


    'File and folder paths
    Private Sub labOpenFile_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles labOpenFile.MouseDown
        ' The label may show a shortened form of a long path. Double-click is a left-button
        ' action, so these right-button handlers never get in its way.
        If e.Button = Windows.Forms.MouseButtons.Right Then invokeHelp("This is the source audio file you opened. If the path has an extremely long name, it will display in this panel as a shortened name, just to give you an overview. Double-click it to hear your file using your system's sound player.", "Here's your source file...")
    End Sub
    Private Sub labOpenFile_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles labOpenFile.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then revokeHelp()
    End Sub

    Private Sub labSaveFileAs_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles labSaveFileAs.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then invokeHelp("Your processed audio will be saved as the file shown here. Long paths display as a shortened name, but the file keeps its full name. Double-click it to hear the saved file after processing.", "Here's your destination file...")
    End Sub
    Private Sub labSaveFileAs_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles labSaveFileAs.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then revokeHelp()
    End Sub

    ''' <summary>
    ''' This is the folder counterpart of the two file labels above. Its pair is shaped the same,
    ''' with only the text and title changed.
    ''' </summary>
    Private Sub labSaveFolder_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles labSaveFolder.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then invokeHelp("All processed audio will be saved into the destination folder shown here, in the same layout as your source folder. If the folder path has an extremely long name, it will display in this panel as a shortened name. Double-click it to open the folder.", "Here's your destination folder...")
    End Sub
    Private Sub labSaveFolder_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles labSaveFolder.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then revokeHelp()
    End Sub


    'Detected time
    Private Sub fraSrcTime_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles fraSrcTime.MouseDown
        ' This is help for the frame around the length readout. labDetLength below has its own
        ' pair with more exact wording, so a press on the number itself shows that help instead.
        If e.Button = Windows.Forms.MouseButtons.Right Then invokeHelp("Once your source file is scanned, this panel shows how long it plays, in hours, minutes and seconds.", "Detected time...")
    End Sub
    Private Sub fraSrcTime_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles fraSrcTime.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then revokeHelp()
    End Sub

    Private Sub labDetLength_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles labDetLength.MouseDown
        ' The ten-thousandth-of-a-second claim describes the length display. If that display
        ' format changes, this text has to change with it.
        If e.Button = Windows.Forms.MouseButtons.Right Then invokeHelp("Your source audio lasts this long. It's shown as hours, minutes and seconds, down to a ten-thousandth of a second.", "Length of your sound...")
    End Sub
    Private Sub labDetLength_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles labDetLength.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then revokeHelp()
    End Sub


    'Detected RMS
    Private Sub fraSrcRMS_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles fraSrcRMS.MouseDown
        ' RMS is the square root of the mean of the squared samples, so it follows average power
        ' rather than peaks, as the text says.
        If e.Button = Windows.Forms.MouseButtons.Right Then invokeHelp("RMS is a measure of perceived loudness. It follows the average power of your audio rather than its highest peaks. Once your source file is scanned, this panel shows the RMS of each channel, in decibels and as a percentage.", "Detected RMS...")
    End Sub
    Private Sub fraSrcRMS_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles fraSrcRMS.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then revokeHelp()
    End Sub

    Private Sub labDetRmsLeft_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles labDetRmsLeft.MouseDown
        ' The -inf. dB case is an RMS of zero. Since 20·log10(0) has no finite value, a fully
        ' silent channel cannot show a number in decibels.
        If e.Button = Windows.Forms.MouseButtons.Right Then invokeHelp("This is the RMS (perceived loudness) of your audio's left channel, in decibels and as a percentage. A silent channel shows -inf. dB.", "Left channel loudness...")
    End Sub
    Private Sub labDetRmsLeft_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles labDetRmsLeft.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then revokeHelp()
    End Sub

    ''' <summary>
    ''' The marker and the scale are separate controls, each with its own pair, so the help matches
    ''' whichever one is under the pointer when the right button goes down.
    ''' </summary>
    Private Sub labDetRmsPosLeft_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles labDetRmsPosLeft.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then invokeHelp("This marker shows where the RMS (perceived loudness) of your audio's left channel sits on the scale. The further right it sits, the louder your track is perceived.", "Left channel loudness marker...")
    End Sub
    Private Sub labDetRmsPosLeft_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles labDetRmsPosLeft.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then revokeHelp()
    End Sub

    Private Sub picDetRmsLeft_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picDetRmsLeft.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then invokeHelp("This is the loudness scale for your audio's left channel, from silence on the left to very loud on the right. The marker on it shows the RMS detected in your source file.", "Left channel loudness scale...")
    End Sub
    Private Sub picDetRmsLeft_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picDetRmsLeft.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then revokeHelp()
    End Sub

    ''' <summary>
    ''' A ProgressBar raises mouse events like any other control, so the scan bar can carry help
    ''' too, even though it takes no input.
    ''' </summary>
    Private Sub prgScanRmsLeft_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles prgScanRmsLeft.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then invokeHelp("As your source audio is scanned for loudness, so this bar will increase.", "Scanning progress...")
    End Sub
    Private Sub prgScanRmsLeft_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles prgScanRmsLeft.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then revokeHelp()
    End Sub


    'Detected depth, channels and rate
    Private Sub fraSrcBitChanRate_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles fraSrcBitChanRate.MouseDown
        ' This is frame-level help for the detected format. The depth, channel and rate labels
        ' inside the frame each have their own pair below.
        If e.Button = Windows.Forms.MouseButtons.Right Then invokeHelp("Once your source file is scanned, this panel shows its bit depth, whether it's mono or stereo, and its sampling rate.", "Detected format...")
    End Sub
    Private Sub fraSrcBitChanRate_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles fraSrcBitChanRate.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then revokeHelp()
    End Sub

    Private Sub labDetBitdepth_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles labDetBitdepth.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then invokeHelp("This is the bit depth of your source audio, the number of bits used to store each sample. More bits carry a wider dynamic range. It's normal for wave files to have 16 bits.", "Source bit depth...")
    End Sub
    Private Sub labDetBitdepth_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles labDetBitdepth.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then revokeHelp()
    End Sub

    ''' <summary>
    ''' The text covers only mono and stereo, the two channel counts that the output options further
    ''' down can produce.
    ''' </summary>
    Private Sub labDetChannels_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles labDetChannels.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then invokeHelp("This tells you whether your source audio is mono, with a single channel, or stereo, with a left and a right channel.", "Source channels...")
    End Sub
    Private Sub labDetChannels_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles labDetChannels.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then revokeHelp()
    End Sub

    Private Sub labDetRate_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles labDetRate.MouseDown
        ' The text says the output keeps the source sampling rate. None of the output choices in
        ' this class change the rate; they set only bit depth and channel count.
        If e.Button = Windows.Forms.MouseButtons.Right Then invokeHelp("This is the sampling rate of your source audio, in samples per second on each channel. CD quality is 44,100 Hz. Your saved output keeps this same rate.", "Source sampling rate...")
    End Sub
    Private Sub labDetRate_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles labDetRate.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then revokeHelp()
    End Sub


    'Interfaces
    Private Sub radInterfaceReverb_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles radInterfaceReverb.MouseDown
        ' The Reverb and Width texts both say they always work on both channels, and
        ' radChanSelectX's help repeats this. The three texts describe one rule, so they need to
        ' change together.
        If e.Button = Windows.Forms.MouseButtons.Right Then invokeHelp("Bring warm, analogue-style space into your audio. Move the slider up for a larger and richer reverb, or down for a subtle fullness. This interface always works on both channels.", "Reverb interface...")
    End Sub
    Private Sub radInterfaceReverb_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles radInterfaceReverb.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then revokeHelp()
    End Sub

    Private Sub radInterfaceWidth_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles radInterfaceWidth.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then invokeHelp("Make your stereo image wider or narrower without phase damage. Move the slider up for a wider soundstage, or down for a more mono image. This interface always works on both channels.", "Stereo enhancer interface...")
    End Sub
    Private Sub radInterfaceWidth_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles radInterfaceWidth.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then revokeHelp()
    End Sub

    Private Sub radInterfaceLimiter_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles radInterfaceLimiter.MouseDown
        ' Here the slider reads downward: a lower setting means a lower ceiling and stronger
        ' reduction. For reverb, width, boost and loudness, by contrast, moving the slider up
        ' means more.
        If e.Button = Windows.Forms.MouseButtons.Right Then invokeHelp("Sudden spikes get cut down to a ceiling you choose, so nothing clips. Move the slider down for a lower ceiling and a tougher reduction.", "Limiter interface...")
    End Sub
    Private Sub radInterfaceLimiter_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles radInterfaceLimiter.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then revokeHelp()
    End Sub

    Private Sub radInterfaceAmp_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles radInterfaceAmp.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then invokeHelp("Make your audio louder or quieter without clipping. Move the slider up to boost the volume, or down to cut it.", "Boost and cut interface...")
    End Sub
    Private Sub radInterfaceAmp_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles radInterfaceAmp.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then revokeHelp()
    End Sub

    ''' <summary>
    ''' This text points users to batch mode for matching loudness across a folder, which ties the
    ''' RMS interface to radFileBatch.
    ''' </summary>
    Private Sub radInterfaceRMS_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles radInterfaceRMS.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then invokeHelp("Set the perceived loudness (RMS) of your audio to a level you choose, without clipping. Move the slider up for a louder track. It's a great way to match a whole folder of audio in batch mode.", "Loudness targeting interface...")
    End Sub
    Private Sub radInterfaceRMS_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles radInterfaceRMS.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then revokeHelp()
    End Sub

    Private Sub radInterfaceExpander_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles radInterfaceExpander.MouseDown
        ' The control is named radInterfaceExpander, but its help calls it a noise gate, so
        ' searches for this interface need both words. Per this text, the slider sets how
        ' aggressive the gate is, not its threshold.
        If e.Button = Windows.Forms.MouseButtons.Right Then invokeHelp("Hiss in the quiet sections of your audio can be reduced to virtual silence. The threshold is detected for you. Move the slider to choose how aggressively the gate works.", "Noise gate interface...")
    End Sub
    Private Sub radInterfaceExpander_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles radInterfaceExpander.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then revokeHelp()
    End Sub


    'Channels to modify
    Private Sub radChanSelectL_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles radChanSelectL.MouseDown
        ' The channel choice is three radio buttons, L, X and R, with X meaning both channels, as
        ' its help below states.
        If e.Button = Windows.Forms.MouseButtons.Right Then invokeHelp("Only the left channel of your audio will be modified. The right channel is left as it is.", "Modify the left channel...")
    End Sub
    Private Sub radChanSelectL_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles radChanSelectL.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then revokeHelp()
    End Sub

    Private Sub radChanSelectX_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles radChanSelectX.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then invokeHelp("Both channels of your audio will be modified. The reverb and stereo enhancer interfaces always work this way.", "Modify both channels...")
    End Sub
    Private Sub radChanSelectX_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles radChanSelectX.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then revokeHelp()
    End Sub

    Private Sub radChanSelectR_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles radChanSelectR.MouseDown
        ' This mirrors the left-channel pair with the sides swapped; only the text and title
        ' differ.
        If e.Button = Windows.Forms.MouseButtons.Right Then invokeHelp("Only the right channel of your audio will be modified. The left channel is left as it is.", "Modify the right channel...")
    End Sub
    Private Sub radChanSelectR_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles radChanSelectR.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then revokeHelp()
    End Sub


    'Output bit depth
    Private Sub radOutBit08dither_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles radOutBit08dither.MouseDown
        ' The two 8-bit choices differ only in dither, the small added noise that eases the
        ' harshness left when bit depth is cut.
        If e.Button = Windows.Forms.MouseButtons.Right Then invokeHelp("Your output will be saved at 8 bits, with a little noise added to soften the damage caused by reducing the bit depth.", "8 bit with dithering...")
    End Sub
    Private Sub radOutBit08dither_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles radOutBit08dither.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then revokeHelp()
    End Sub

    ''' <summary>
    ''' This is plain 8 bit without dither. The grit in quiet passages and fading tails is the cost
    ''' the text warns about.
    ''' </summary>
    Private Sub radOutBit08_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles radOutBit08.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then invokeHelp("Your output will be saved at 8 bits. The files are small, but quiet passages and fading tails can sound gritty.", "8 bit output...")
    End Sub
    Private Sub radOutBit08_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles radOutBit08.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then revokeHelp()
    End Sub

    Private Sub radOutBit16_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles radOutBit16.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then invokeHelp("Your output will be saved at 16 bits, the same as an audio CD. It's the normal choice.", "16 bit output...")
    End Sub
    Private Sub radOutBit16_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles radOutBit16.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then revokeHelp()
    End Sub

    ''' <summary>
    ''' The 24-bit and 32-bit texts both warn that some players may not open such files. The warning
    ''' is text only; nothing in these handlers checks a player.
    ''' </summary>
    Private Sub radOutBit24_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles radOutBit24.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then invokeHelp("Your output will be saved at 24 bits, giving extra dynamic range for further studio work. Some players might not open such files.", "24 bit output...")
    End Sub
    Private Sub radOutBit24_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles radOutBit24.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then revokeHelp()
    End Sub

    Private Sub radOutBit32_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles radOutBit32.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then invokeHelp("Your output will be saved at 32 bits, the highest depth on offer. It suits audio that's going on to more processing. Some players might not open such files.", "32 bit output...")
    End Sub
    Private Sub radOutBit32_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles radOutBit32.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then revokeHelp()
    End Sub

    ''' <summary>
    ''' Per its text, this choice matches the output depth to the depth read from the source, the
    ''' value labDetBitdepth's help describes.
    ''' </summary>
    Private Sub radOutBitSrc_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles radOutBitSrc.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then invokeHelp("Your output will be saved at the same bit depth as your source audio.", "Keep the source bit depth...")
    End Sub
    Private Sub radOutBitSrc_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles radOutBitSrc.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then revokeHelp()
    End Sub


    'Output channels
    Private Sub radOutCh1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles radOutCh1.MouseDown
        ' Per its text, mono output mixes both channels into one. The stereo option below copies a
        ' mono source to both sides.
        If e.Button = Windows.Forms.MouseButtons.Right Then invokeHelp("Your output will be saved in mono, with the left and right channels mixed into one.", "Mono output...")
    End Sub
    Private Sub radOutCh1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles radOutCh1.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then revokeHelp()
    End Sub

    Private Sub radOutCh2_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles radOutCh2.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then invokeHelp("Your output will be saved in stereo, with a left and a right channel. A mono source goes to both sides.", "Stereo output...")
    End Sub
    Private Sub radOutCh2_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles radOutCh2.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then revokeHelp()
    End Sub

    Private Sub radOutChSrc_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles radOutChSrc.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then invokeHelp("Your output will be saved with the same number of channels as your source audio.", "Keep the source channels...")
    End Sub
    Private Sub radOutChSrc_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles radOutChSrc.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then revokeHelp()
    End Sub


    'file processing progress
    Private Sub prgFileProcess_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles prgFileProcess.MouseDown
        ' Per its text, prgFileProcess follows both scanning and processing, while prgScanRmsLeft
        ' above follows only the loudness scan.
        If e.Button = Windows.Forms.MouseButtons.Right Then invokeHelp("As your file is scanned or processed, so this bar will increase.", "File progress...")
    End Sub
    Private Sub prgFileProcess_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles prgFileProcess.MouseUp
        ' This is the last release pair. Any new control that gets help needs both halves: a
        ' right-button invokeHelp on press and a right-button revokeHelp on release. Without the
        ' release half, help opened by the press would never be revoked.
        If e.Button = Windows.Forms.MouseButtons.Right Then revokeHelp()
    End Sub

End Class
