' Builds and drives the main form's user interface. setInterface reads the checked effect radio
' button and shows that effect's frame. It moves the shared gimble picture and its note label into
' that frame, and enables only the sliders the effect uses. It then sets the parameter slider from
' the channel radio buttons. Smaller helpers position the RMS markers, shorten long strings for
' display, list folders and files for batch work, and open folders or play files on double-click.
' Right-click handlers pass text to invokeHelp, which wraps it near 64 characters and shows it in
' toolTipMain for a time scaled to its word count; revokeHelp replaces it with an empty tip.
Imports System.IO
Partial Public NotInheritable Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Rebuilds the effect panel for whichever radInterface option is checked. It sets
    ''' intLoudestByteX, shows the matching frame, moves the shared gimble into it and resets the
    ''' parameter slider from the channel selection.
    ''' </summary>
    Private Sub setInterface()
        'SET INTERFACE FOR PARTICULAR EFFECT AND OTHER FORCED UI STUFF [GIMBLE, SLIDERS, BUTTONS RESET FOR PARTICULAR TOOL]
        '------------------------------------------------------------------------------------------------------------------
        cmdPreviewStop.PerformClick()
        previewIsReady = False

        ' intLoudestByteX starts at 0 and becomes 1 only when the lowercased product name contains
        ' one of the fnStereoFromMono strings and the checked effect is listed under that branch.
        ' InStr returns 0 when the text is not found, so > 0 means the name contains it. The
        ' ElseIf chain stops at the first match, so a name containing two of the strings uses only
        ' the earlier branch.
        intLoudestByteX = 0
        If InStr(LCase(Application.ProductName), fnStereoFromMono("O%>-{")) > 0 Then
            If radInterfaceAmp.Checked Then intLoudestByteX = 1
            If radInterfaceClipper.Checked Then intLoudestByteX = 1
            If radInterfaceDither.Checked Then intLoudestByteX = 1         ' this needs keeping an eye on
            If radInterfaceExpander.Checked Then intLoudestByteX = 1       ' this needs keeping an eye on
            If radInterfaceLimiter.Checked Then intLoudestByteX = 1        ' this needs keeping an eye on
        ElseIf InStr(LCase(Application.ProductName), fnStereoFromMono("k{%-?")) > 0 Then
            ' For this product-name match intLoudestByteX stays 0, whatever effect is checked.
            intLoudestByteX = 0
        ElseIf InStr(LCase(Application.ProductName), fnStereoFromMono(",%j35")) > 0 Then
            If radInterfaceClipper.Checked Then intLoudestByteX = 1
            If radInterfaceReverb.Checked Then intLoudestByteX = 1
            If radInterfaceTapeSim.Checked Then intLoudestByteX = 1
            If radInterfaceWidth.Checked Then intLoudestByteX = 1
        ElseIf InStr(LCase(Application.ProductName), fnStereoFromMono("?k%2k")) > 0 Then
            If radInterfaceClipper.Checked Then intLoudestByteX = 1
            If radInterfaceLimiter.Checked Then intLoudestByteX = 1
            If radInterfaceReverb.Checked Then intLoudestByteX = 1
        ElseIf InStr(LCase(Application.ProductName), fnStereoFromMono("k(%2>")) > 0 Then
            If radInterfaceReverb.Checked Then intLoudestByteX = 1
            If radInterfaceRMS.Checked Then intLoudestByteX = 1
            If radInterfaceTapeSim.Checked Then intLoudestByteX = 1
            If radInterfaceWidth.Checked Then intLoudestByteX = 1
        End If

        'ASEEMBLE INTERFACE TO OUR REQUIRED SPECIFICATIONS
        '-------------------------------------------------
        fraIfaceLimit.Visible = radInterfaceLimiter.Checked
        fraIfaceAmp.Visible = radInterfaceAmp.Checked
        fraIfaceRMS.Visible = radInterfaceRMS.Checked
        fraIfaceNoise.Visible = radInterfaceExpander.Checked
        fraIfaceWarmth.Visible = radInterfaceTapeSim.Checked
        fraIfaceWidth.Visible = radInterfaceWidth.Checked
        fraIfaceReverb.Visible = radInterfaceReverb.Checked
        fraIfaceClipper.Visible = radInterfaceClipper.Checked
        fraIfaceDither.Visible = radInterfaceDither.Checked

        ' The blocks below share one pattern: the visible frame is laid over fraInterfaceTemplate,
        ' picGimble is reparented into it, and the four trackbars and two unit labels are set for
        ' that effect. A control has only one parent, so the single gimble ends up in whichever
        ' block runs last; if more than one frame were visible, the later block would win.
        If fraIfaceAmp.Visible Then
            'matches panel behind, for gimble
            fraIfaceAmp.Location = fraInterfaceTemplate.Location
            fraIfaceAmp.Size = fraInterfaceTemplate.Size
            picGimble.Parent = fraIfaceAmp
            picGimble.BackColor = Color.Transparent
            labPreviewNote.Parent = picGimble
            labPreviewNote.Left = 6
            ' Places the note 6 px from the left and 8 px above the gimble's bottom edge. For a
            ' gimble 200 px high and a note 13 px high, Top = 200 - 13 - 8 = 179.
            labPreviewNote.Top = picGimble.Height - labPreviewNote.Height - 8
            labPreviewNote.BackColor = Color.Transparent

            ' The booster uses both vertical sliders and neither horizontal one, and labels its
            ' values in decibels.
            trkHorizontalA.Enabled = False
            trkHorizontalB.Enabled = False
            trkVerticalB.Enabled = True
            trkVerticalA.Enabled = True

            labGimbleDbels.Visible = True
            labGimblePcent.Visible = False

            setAdvicePanel(udtEffect.b_Booster)
        End If

        If fraIfaceClipper.Visible Then
            'matches panel behind, for gimble
            fraIfaceClipper.Location = fraInterfaceTemplate.Location
            fraIfaceClipper.Size = fraInterfaceTemplate.Size
            picGimble.Parent = fraIfaceClipper
            picGimble.BackColor = Color.Transparent
            labPreviewNote.Parent = picGimble
            labPreviewNote.Left = 6
            labPreviewNote.Top = picGimble.Height - labPreviewNote.Height - 8
            labPreviewNote.BackColor = Color.Transparent

            ' The clipper uses only trkVerticalB and labels its values in percent.
            trkHorizontalA.Enabled = False
            trkHorizontalB.Enabled = False
            trkVerticalB.Enabled = True
            trkVerticalA.Enabled = False

            labGimbleDbels.Visible = False
            labGimblePcent.Visible = True

            setAdvicePanel(udtEffect.j_Clipper)
        End If

        If fraIfaceDither.Visible Then
            'matches panel behind, for gimble
            fraIfaceDither.Location = fraInterfaceTemplate.Location
            fraIfaceDither.Size = fraInterfaceTemplate.Size
            picGimble.Parent = fraIfaceDither
            picGimble.BackColor = Color.Transparent
            labPreviewNote.Parent = picGimble
            labPreviewNote.Left = 6
            labPreviewNote.Top = picGimble.Height - labPreviewNote.Height - 8
            labPreviewNote.BackColor = Color.Transparent

            ' Dither also uses only trkVerticalB, shown in percent.
            trkHorizontalA.Enabled = False
            trkHorizontalB.Enabled = False
            trkVerticalB.Enabled = True
            trkVerticalA.Enabled = False

            labGimbleDbels.Visible = False
            labGimblePcent.Visible = True

            setAdvicePanel(udtEffect.m_Dither)
        End If

        If fraIfaceLimit.Visible Then
            'matches panel behind, for gimble
            fraIfaceLimit.Location = fraInterfaceTemplate.Location
            fraIfaceLimit.Size = fraInterfaceTemplate.Size
            picGimble.Parent = fraIfaceLimit
            picGimble.BackColor = Color.Transparent
            labPreviewNote.Parent = picGimble
            labPreviewNote.Left = 6
            labPreviewNote.Top = picGimble.Height - labPreviewNote.Height - 8
            labPreviewNote.BackColor = Color.Transparent

            ' The limiter uses only trkVerticalB but labels it in decibels.
            trkHorizontalA.Enabled = False
            trkHorizontalB.Enabled = False
            trkVerticalB.Enabled = True
            trkVerticalA.Enabled = False

            labGimbleDbels.Visible = True
            labGimblePcent.Visible = False

            setAdvicePanel(udtEffect.a_Limiter)
        End If

        If fraIfaceNoise.Visible Then
            'matches panel behind, for gimble
            fraIfaceNoise.Location = fraInterfaceTemplate.Location
            fraIfaceNoise.Size = fraInterfaceTemplate.Size
            picGimble.Parent = fraIfaceNoise
            picGimble.BackColor = Color.Transparent
            labPreviewNote.Parent = picGimble
            labPreviewNote.Left = 6
            labPreviewNote.Top = picGimble.Height - labPreviewNote.Height - 8
            labPreviewNote.BackColor = Color.Transparent

            ' This frame belongs to radInterfaceExpander yet takes the f_Noisegate advice below.
            ' It is the only effect that uses trkVerticalA alone.
            trkHorizontalA.Enabled = False
            trkHorizontalB.Enabled = False
            trkVerticalB.Enabled = False
            trkVerticalA.Enabled = True

            labGimbleDbels.Visible = True
            labGimblePcent.Visible = False

            setAdvicePanel(udtEffect.f_Noisegate)
        End If

        If fraIfaceReverb.Visible Then
            'matches panel behind, for gimble
            fraIfaceReverb.Location = fraInterfaceTemplate.Location
            fraIfaceReverb.Size = fraInterfaceTemplate.Size
            picGimble.Parent = fraIfaceReverb
            picGimble.BackColor = Color.Transparent
            labPreviewNote.Parent = picGimble
            labPreviewNote.Left = 6
            labPreviewNote.Top = picGimble.Height - labPreviewNote.Height - 8
            labPreviewNote.BackColor = Color.Transparent

            ' Reverb is the only effect that enables all four trackbars.
            trkHorizontalA.Enabled = True
            trkHorizontalB.Enabled = True
            trkVerticalB.Enabled = True
            trkVerticalA.Enabled = True

            labGimbleDbels.Visible = False
            labGimblePcent.Visible = True

            setAdvicePanel(udtEffect.l_Reverb)
        End If

        If fraIfaceRMS.Visible Then
            'matches panel behind, for gimble
            fraIfaceRMS.Location = fraInterfaceTemplate.Location
            fraIfaceRMS.Size = fraInterfaceTemplate.Size
            picGimble.Parent = fraIfaceRMS
            picGimble.BackColor = Color.Transparent
            labPreviewNote.Parent = picGimble
            labPreviewNote.Left = 6
            labPreviewNote.Top = picGimble.Height - labPreviewNote.Height - 8
            labPreviewNote.BackColor = Color.Transparent

            ' The loudness-targeting frame uses trkVerticalB in decibels and takes the g_Targeter
            ' advice.
            trkHorizontalA.Enabled = False
            trkHorizontalB.Enabled = False
            trkVerticalB.Enabled = True
            trkVerticalA.Enabled = False


            labGimbleDbels.Visible = True
            labGimblePcent.Visible = False

            setAdvicePanel(udtEffect.g_Targeter)
        End If

        If fraIfaceWarmth.Visible Then
            'matches panel behind, for gimble
            fraIfaceWarmth.Location = fraInterfaceTemplate.Location
            fraIfaceWarmth.Size = fraInterfaceTemplate.Size
            picGimble.Parent = fraIfaceWarmth
            picGimble.BackColor = Color.Transparent
            labPreviewNote.Parent = picGimble
            labPreviewNote.Left = 6
            labPreviewNote.Top = picGimble.Height - labPreviewNote.Height - 8
            labPreviewNote.BackColor = Color.Transparent

            ' The warmth frame belongs to radInterfaceTapeSim and takes the k_TapeSim advice, with
            ' trkVerticalB in percent.
            trkHorizontalA.Enabled = False
            trkHorizontalB.Enabled = False
            trkVerticalB.Enabled = True
            trkVerticalA.Enabled = False

            labGimbleDbels.Visible = False
            labGimblePcent.Visible = True

            setAdvicePanel(udtEffect.k_TapeSim)
        End If

        If fraIfaceWidth.Visible Then
            'matches panel behind, for gimble
            fraIfaceWidth.Location = fraInterfaceTemplate.Location
            fraIfaceWidth.Size = fraInterfaceTemplate.Size
            picGimble.Parent = fraIfaceWidth
            picGimble.BackColor = Color.Transparent
            labPreviewNote.Parent = picGimble
            labPreviewNote.Left = 6
            labPreviewNote.Top = picGimble.Height - labPreviewNote.Height - 8
            labPreviewNote.BackColor = Color.Transparent

            ' The width frame uses only the two horizontal trackbars and takes the i_Widener
            ' advice.
            trkHorizontalA.Enabled = True
            trkHorizontalB.Enabled = True
            trkVerticalB.Enabled = False
            trkVerticalA.Enabled = False


            labGimbleDbels.Visible = False
            labGimblePcent.Visible = True

            setAdvicePanel(udtEffect.i_Widener)
        End If

        ' Left, X and right map to -1, 0 and 1 for SetParamExtremes. With none of the three
        ' checked, trkParam is centred instead.
        If radChanSelectL.Checked Then
            SetParamExtremes(-1)
        ElseIf radChanSelectX.Checked Then
            SetParamExtremes(0)
        ElseIf radChanSelectR.Checked Then
            SetParamExtremes(1)
        Else
            ' CInt rounds halves to even, so Minimum 0 and Maximum 5 give 2.5 and then 2, while 0
            ' to 100 gives 50.
            trkParam.Value = CInt((trkParam.Minimum + trkParam.Maximum) / 2)
        End If
    End Sub

    ''' <summary>
    ''' Moves the left and right RMS marker labels so that each one's centre sits over the matching
    ''' point along picDetRmsLeft or picDetRmsRight.
    ''' </summary>
    Private Sub setRmsBarValue(ByVal dblRmsPcentL As Double, ByVal dblRmsPcentR As Double)
        Dim dblBarFraction As Double 'need as double for rounding = as precise as possible

        ' Full scale is Math.Sqrt(0.5) / 2, about 0.3536, so an input of about 0.1768 gives a
        ' fraction of 0.5. Inputs at or above full scale are clamped to 1 on the next line.
        dblBarFraction = dblRmsPcentL / (Math.Sqrt(0.5) / 2) 'hack for sqrt(rms/2) on single channel
        If dblBarFraction > 1 Then dblBarFraction = 1 'cannot exceed 1 (ie 100%)
        Dim intPix As Int32
        ' A bar 200 px wide with fraction 0.5 gives 100 px. Subtracting half the label width then
        ' centres the marker: bar X 10 and label width 9 give X = 10 + 100 - 4 = 106.
        intPix = CInt(Math.Round(CDbl(picDetRmsLeft.Width) * dblBarFraction, 0))
        Dim pntMarker As Point
        pntMarker.X = (picDetRmsLeft.Location.X + intPix) - (labDetRmsPosLeft.Width \ 2)
        pntMarker.Y = labDetRmsPosLeft.Location.Y
        labDetRmsPosLeft.Location = pntMarker

        ' Same calculation for the right channel, reusing dblBarFraction, intPix and pntMarker.
        dblBarFraction = dblRmsPcentR / (Math.Sqrt(0.5) / 2) 'hack for sqrt(rms/2) on single channel
        If dblBarFraction > 1 Then dblBarFraction = 1 'cannot exceed 1 (ie 100%)
        intPix = CInt(Math.Round(CDbl(picDetRmsRight.Width) * dblBarFraction, 0))
        pntMarker.X = (picDetRmsRight.Location.X + intPix) - (labDetRmsPosRight.Width \ 2)
        pntMarker.Y = labDetRmsPosRight.Location.Y
        labDetRmsPosRight.Location = pntMarker
    End Sub

    ''' <summary>
    ''' Shortens a string for display by keeping equal-length pieces from each end and joining them
    ''' with Separator. Strings no longer than MaximumLength come back unchanged.
    ''' </summary>
    Private Function trimmedString(ByVal LengthyString As String, ByVal MaximumLength As Short, Optional ByVal Separator As String = "[...]") As String
        'PAREMETERS:    LengthyString = the full string to be trimmed.
        '               MaximumLength = your desired maximum length for the trimmed string.
        '               Separator = whatever you want in the middle to illustrate the gap, or blank to leave nothing - Optional.
        '
        'LOGIC:         The string will be trimmed from its midpoint to the left and right, accounting for the space taken up by any separator string.
        Dim shtSepLen As Short, intStemLen As Integer
        Dim shtStrLen As Short
        Dim strLft As String, strRht As String
        Dim strReturn As String

        shtSepLen = CType(Len(Separator), Short) 'how long is the seperator?
        shtStrLen = CType(Len(LengthyString), Short) 'how long is our string?
        ' Example: a 20-character string with MaximumLength 15 and the default five-character
        ' separator gives (15 - 5) \ 2 = 5. The result is the first 5 characters, "[...]", then
        ' the last 5, 15 in all. An odd remainder is dropped, so MaximumLength 16 also yields 15
        ' characters.
        intStemLen = (MaximumLength - shtSepLen) \ 2 'how much room do we need for the left and right sides of the trimmed string?

        ' Trim$ removes spaces at the cut edges, so the result can be shorter than the stem length
        ' suggests.
        strLft = Trim$(Strings.Left(LengthyString, intStemLen)) 'chop left side of string
        strRht = Trim$(Strings.Right(LengthyString, intStemLen)) 'chop right side of string
        strReturn = strLft & Separator & strRht 'put the pieces back together with the separator

        ' The trimmed pieces are always built, but they are returned only when the string is
        ' longer than MaximumLength.
        If shtStrLen > MaximumLength Then
            Return strReturn 'we need to chop because our string is too long.
        Else
            Return LengthyString 'we don't need to chop because our string is within the desired maximum length.
        End If
    End Function

    Private Sub surfToWebsite()
        ' Shows the form owned by this one only when it is not already visible, so repeated calls
        ' do not show it again.
        If Not frmWaveRider.Visible Then frmWaveRider.Show(Me)
    End Sub

    Private Sub surfToDetails()
        ' Same guard as surfToWebsite, for the details form.
        If Not frmAbout.Visible Then frmAbout.Show(Me)
    End Sub

    Private Sub labClickablePost_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles labClickablePost.LinkClicked
        ' Only a left-button click opens the details form.
        If e.Button = MouseButtons.Left Then
            surfToDetails()
        End If
    End Sub

    ''' <summary>
    ''' This returns folders and files as full paths. Folders always end in the directory separator
    ''' ("\" on Windows, "/" under Mono), so a caller can tell them apart by the last character.
    ''' </summary>
    Private Function buildDirectoryList(ByVal strRoot As String, Optional ByVal booIncludeFiles As Boolean = True, _
                                        Optional ByVal strFilter As String = "*.*", Optional ByVal IncludeSubfolders As Boolean = True, _
                                        Optional ByVal ListIsSorted As Boolean = False) As String()
        ' Collects folders and, optionally, files under strRoot. When IncludeSubfolders is True it
        ' walks every sub-folder using an explicit stack rather than recursion.
        Dim myList As New List(Of String)
        Dim strCurrent As String, intItems As Integer
        Dim sysStack As New Stack(Of String)

        ' The filter is kept only when it is exactly five characters long and starts with "*.",
        ' such as "*.wav". Anything else, such as "*.aiff" or an empty string, falls back to
        ' "*.*".
        If Len(strFilter) <> 5 Then strFilter = "*.*"
        If Strings.Left(strFilter, 2) <> "*." Then strFilter = "*.*"

        ' The function name acts as the return array. This one-element default is replaced below
        ' in both outcomes.
        ReDim buildDirectoryList(0) 'a default in case no folder found
        If IncludeSubfolders = False Then
            ' Any exception from a missing or unreadable folder is swallowed, leaving whatever was
            ' added before it.
            Try
                myList.AddRange(IO.Directory.GetDirectories(strRoot))
                If booIncludeFiles Then myList.AddRange(IO.Directory.GetFiles(strRoot, strFilter))
            Catch ex As Exception
                'do nothing
            End Try
        Else
            ' Each pass pops one folder, records its sub-folders and matching files, then pushes
            ' the sub-folders. The last one pushed is popped next, so the walk goes depth-first
            ' and unsorted results follow that order.
            sysStack.Push(strRoot)
            Do While sysStack.Count > 0
                strRoot = sysStack.Pop
                ' A failing folder contributes only what was added before the exception, and its
                ' sub-folders are not pushed, so that branch is searched no further.
                Try
                    myList.AddRange(IO.Directory.GetDirectories(strRoot))
                    If booIncludeFiles Then myList.AddRange(IO.Directory.GetFiles(strRoot, strFilter))
                    For Each sub_folder As String In IO.Directory.GetDirectories(strRoot)
                        sysStack.Push(sub_folder)
                    Next
                Catch ex As Exception
                    'do nothing
                End Try
            Loop
        End If

        intItems = myList.Count
        ' Sorting happens before the copy, so the trailing-separator pass below keeps the sorted
        ' order.
        If ListIsSorted = True Then myList.Sort()

        If intItems > 0 Then
            ReDim buildDirectoryList(intItems - 1)
            ' Starts at -1 so the first increment inside the loop indexes element 0.
            intItems = -1 'just because we're going to increment
            For Each strCurrent In myList
                intItems += 1
                buildDirectoryList.SetValue(strCurrent, intItems)
                ' Any entry that is not an existing file is treated as a folder and gets a
                ' trailing directory separator if it lacks one.
                If IO.File.Exists(strCurrent) = False Then
                    If Strings.Right(strCurrent, 1) <> IO.Path.DirectorySeparatorChar Then buildDirectoryList.SetValue(strCurrent & IO.Path.DirectorySeparatorChar, intItems)
                End If
            Next
        Else
            ' Nothing found means the root had no readable sub-folders, so in the recursive case
            ' the only folder popped was the root and strRoot still holds it. The caller gets one
            ' entry: the root path as given, with no trailing separator added.
            ReDim buildDirectoryList(0)
            buildDirectoryList.SetValue(strRoot, 0)
        End If
    End Function

    Private Sub chkBatchSubs_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkBatchSubs.CheckedChanged
    End Sub

    Private Sub labOpenFolder_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles labOpenFolder.TextChanged
    End Sub

    ''' <summary>
    ''' Opens the source folder in Explorer. The label text is only checked for being blank; the
    ''' path itself comes from folPathOpen.
    ''' </summary>
    Private Sub labOpenFolder_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles labOpenFolder.DoubleClick
        Dim sData As String
        If Trim(labOpenFolder.Text) = "" Then Exit Sub
        sData = folPathOpen
        If My.Computer.FileSystem.DirectoryExists(sData) Then
            ' With Wait set to False, Shell returns as soon as Explorer starts. The path is
            ' wrapped in quotes so that spaces in it survive.
            Shell("explorer.exe """ & sData & """", AppWinStyle.MaximizedFocus, False, -1)
        End If
    End Sub

    ''' <summary>
    ''' Same as labOpenFolder_DoubleClick, but for the save folder held in folPathSave.
    ''' </summary>
    Private Sub labSaveFolder_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles labSaveFolder.DoubleClick
        Dim sData As String
        If Trim(labSaveFolder.Text) = "" Then Exit Sub
        sData = folPathSave
        If My.Computer.FileSystem.DirectoryExists(sData) Then
            Shell("explorer.exe """ & sData & """", AppWinStyle.MaximizedFocus, False, -1)
        End If
    End Sub

    Private Sub picSpkSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles picSpkSave.Click
        ' Clicking the speaker icon does the same as double-clicking the matching file label.
        labSaveFileAs_DoubleClick(sender, e)
    End Sub

    Private Sub picSpkOpen_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles picSpkOpen.Click
        labOpenFile_DoubleClick(sender, e)
    End Sub

    ''' <summary>
    ''' Plays the first path in arrayPathOpen after stopping running previews. The value fnWrap_Play
    ''' returns is stored in [nothing] and not read.
    ''' </summary>
    Private Sub labOpenFile_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles labOpenFile.DoubleClick
        Dim sData As String
        Dim [nothing] As Double
        If Trim(labOpenFile.Text) = "" Then Exit Sub
        sData = arrayPathOpen(0)
        If My.Computer.FileSystem.FileExists(sData) Then
            stopPreviews()
            [nothing] = fnWrap_Play(sData)
        End If
    End Sub

    ''' <summary>
    ''' Plays the processed file when it exists. Otherwise, if a source file is shown, it asks a
    ''' Yes/No question and on Yes plays the source through labOpenFile_DoubleClick.
    ''' </summary>
    Private Sub labSaveFileAs_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles labSaveFileAs.DoubleClick
        Dim booAnswer As Boolean 'answer to questions
        Dim sData As String
        Dim [nothing] As Double
        If Trim(labSaveFileAs.Text) = "" Then Exit Sub
        sData = arrayPathSave(0)
        If My.Computer.FileSystem.FileExists(sData) Then
            stopPreviews()
            [nothing] = fnWrap_Play(arrayPathSave(0))
        Else
            ' With no source file shown there is nothing to offer, so this branch does nothing.
            If labOpenFile.Text = "" Then
            Else
                booAnswer = False
                ' The message and title text both come from fnStereoFromMono at run time; only a
                ' Yes answer sets booAnswer.
                If MsgBox(fnStereoFromMono("O{HIk?OV,Hk([-ORHIO%{3I%{?k>HkV7") & vbNewLine & fnStereoFromMono("W{kRH>k??k,O2UHIkk~H{[I?3VH23kV") & vbNewLine & " " & vbNewLine & fnStereoFromMono("2-ORHO{HIk{?%*HO{Hka%*H-ORH>*-ON") & vbNewLine & fnStereoFromMono("h>3k{?I%Hk*%FHO%>-3H)1$mH>k,2-O?"), MsgBoxStyle.YesNo, fnStereoFromMono("h>3k{?I%Hk*%FH)1$mH23k£")) = MsgBoxResult.Yes Then booAnswer = True
                If booAnswer = True Then
                    labOpenFile_DoubleClick(sender, e)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Shows HelpText, with HelpTitle above it when given, in toolTipMain near the mouse. The
    ''' display time depends on how many words the text has.
    ''' </summary>
    Private Sub invokeHelp(Optional ByVal HelpText As String = "", Optional ByVal HelpTitle As String = "")
        Dim i As Integer, intLen As Integer, intSpc As Integer
        Dim intPause As Integer, strFinal As String, strArr() As String
        Dim strWrd() As String, j As Integer, intWrdCount As Integer

        HelpText = Trim(HelpText)
        If HelpText = "" Then Exit Sub
        HelpTitle = Trim(HelpTitle)
        If HelpTitle <> "" Then
            strFinal = HelpTitle & vbNewLine & vbNewLine & HelpText
        Else
            strFinal = HelpText
        End If

        ' Words are counted by splitting on spaces only. The title joins the text through line
        ' breaks, not a space, so its last word and the text's first word count as one piece.
        strWrd = Split(strFinal, " ")
        If strWrd Is Nothing Then
            intWrdCount = 1
        Else
            intWrdCount = 1 + UBound(strWrd)
        End If

        Dim dblWordsPerSec As Double = 2.75
        ' At 2.75 words per second, 11 words give 11 * 1000 / 2.75 = 4000 ms.
        intPause = CInt(Math.Round(intWrdCount * 1000 / dblWordsPerSec, 0))
        If intPause < 1 Then Exit Sub

        'batch up new lines into line breaks with single character separators
        strFinal = Replace(strFinal, vbNewLine, vbCr)
        strFinal = Replace(strFinal, vbLf, vbCr)

        '[1] look for long lines, some kind of limit?
        intLen = 64
        '[2] find first space before limit, replace with line break
        intSpc = 0
        ' intSpc counts characters since the last break. Once it passes 64, the nearest space at
        ' or before the current character becomes a break and the count restarts from 0. A run
        ' with no space back to the start of the text has nothing to replace and stays unbroken.
        For i = 1 To Len(strFinal)
            If Mid$(strFinal, i, 1) = vbCr Then
                intSpc = 0 'start counting for a new space
            Else
                intSpc += 1 'count up the characters before a space
                If intSpc > intLen Then
                    For j = i To 1 Step -1 'find the nearest space and make it into a line break
                        If Mid$(strFinal, j, 1) = " " Then
                            Mid$(strFinal, j, 1) = vbCr
                            intSpc = 0
                            Exit For
                        End If
                    Next
                End If
            End If
        Next
        'get array full of the different lines
        strArr = Split(strFinal, vbCr)
        If strArr Is Nothing Then
            ReDim strArr(0)
            strArr(0) = strFinal
        End If

        'add space to top and bottom of line
        strFinal = vbCr
        'aggregate all lines post space removal
        For i = 0 To UBound(strArr)
            ' Each line gets two spaces on both sides. The leading CR here and the trailing CR and
            ' space added on show leave a blank margin above and below.
            strFinal = strFinal & "  " & strArr(i) & "  " & vbCr
        Next
        ' Subtracting the form's screen location from the mouse's screen position gives
        ' coordinates relative to the form. intPause is the display time in milliseconds.
        toolTipMain.Show(strFinal & vbCr & " ", Me, Control.MousePosition.X - Me.Location.X, Control.MousePosition.Y - Me.Location.Y, intPause)

    End Sub

    Private Sub revokeHelp()
        ' Replaces any tip that is showing with empty text lasting 1 ms at the mouse position.
        toolTipMain.Show("", Me, Control.MousePosition.X - Me.Location.X, Control.MousePosition.Y - Me.Location.Y, 1)
    End Sub

    Private Sub frmMain_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        ' Every MouseDown handler below reacts only to the right button and passes its text and
        ' title to invokeHelp. This one, on the form itself, explains how item help works and
        ' inserts Me.ProductName into both strings.
        If e.Button <> MouseButtons.Right Then Exit Sub
        invokeHelp("Right-click on a particular " & Me.ProductName & " interface feature to discover more item-specific details. Some tips are switched off. If a particular feature (such as a file-saving button) is disabled, its help won't activate until you can actually click on it.", Me.ProductName & " has many high-end features...")
    End Sub

    Private Sub chkBatchSubs_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles chkBatchSubs.MouseDown
        If e.Button <> MouseButtons.Right Then Exit Sub
        invokeHelp("You can apply your chosen settings to audio files in all folders within the main selected folder. Processing will even go into folders inside all detected folders. It will keep seeking deeper until there are no more files to process. It's a great way to perform operations on an entire library of folder-categorised audio, such as loops. If you want to go deep into sub-folders, check this box. If you only want to process audio in the main folder, uncheck this box.", "Including sub-folders...")
    End Sub

    Private Sub cmdSaveFolder_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles cmdSaveFolder.MouseDown
        If e.Button <> MouseButtons.Right Then Exit Sub
        ' One of the longest help texts. invokeHelp wraps it into lines near 64 characters and
        ' keeps it visible in proportion to its word count.
        invokeHelp("When batch processing, it's good to know your original source audio files will be processed and saved to a separate location. It's particularly useful if you're processing thousands of files and you decide you like the originals much better. This option keeps all your original material and all it's contained folders intact. It even copies non-audio material, in case your folders contain other things, such as settings and so on. In the event of wanting to undo changes made by " & Me.ProductName & " you just have to delete the processed contents of your destination folder. This type of processing is known as non-destructive because your original library remains unchanged.", "Choosing a destination folder...")
    End Sub

    Private Sub cmdOpenFolder_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles cmdOpenFolder.MouseDown
        If e.Button <> MouseButtons.Right Then Exit Sub
        invokeHelp("If you're batch processing, this is where you choose the main folder containing your source audio. The folder will be copied and/or processed to a destination location which you specify elsewhere. You can always delete your processed material if you actually prefer the original source material. If you want to process all audio in this folder and you want to include all sub-folders in here too, check the sub-folders box.", "Choosing a source folder...")
    End Sub

    Private Sub cmdOpenFile_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles cmdOpenFile.MouseDown
        If e.Button <> MouseButtons.Right Then Exit Sub
        invokeHelp("Click this button to open your source audio file. Accepted formats are PCM WAV, sampled anywhere between 11,025 and 192,000 Hz. Bit rates of 8, 16, 24 and 32 are possible.", "Open a sound file...")
    End Sub

    Private Sub labOpenFolder_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles labOpenFolder.MouseDown
        If e.Button <> MouseButtons.Right Then Exit Sub
        ' labOpenFolder_DoubleClick reads the full path from folPathOpen rather than from this
        ' label's text.
        invokeHelp("All processing will be performed on audio material contained in your main source folder, as shown here. Sub-folders might also be processed depending on your options. If the folder path has an extremely long name, it will display in this panel as a shortened name, just to give you an overview. Your actual folder name is still in its original long form.", "Here's your source folder...")
    End Sub

    Private Sub cmdProcess_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles cmdProcess.MouseDown
        If e.Button <> MouseButtons.Right Then Exit Sub
        ' Counting tokens the way invokeHelp does, the title and text make 15. The tip therefore
        ' stays up for 15 * 1000 / 2.75, rounded to 5455 ms.
        invokeHelp("When you're happy with your settings, click this button to apply the desired process.", "Start processing...")
    End Sub

    Private Sub cmdSaveFileAs_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles cmdSaveFileAs.MouseDown
        If e.Button <> MouseButtons.Right Then Exit Sub
        invokeHelp("This will be the file saved after processing. It'll be in standard PCM format at the same sampling rate as your original source audio file.", "Save a sound...")
    End Sub

    Private Sub fraDstBitdepth_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles fraDstBitdepth.MouseDown
        If e.Button <> MouseButtons.Right Then Exit Sub
        invokeHelp("Choose the bit depth of your saved output. It's normal to save 16 bit sounds. Note: You might experience problems if you try opening a wave file in MediaPlayer when the bit rate is higher than 16.", "Destination bit depth selection...")
    End Sub

    Private Sub fraDstChannels_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles fraDstChannels.MouseDown
        If e.Button <> MouseButtons.Right Then Exit Sub
        invokeHelp("Your output can be saved in mono or stereo. It's normal to save wave files in stereo.", "Destination channels selection...")
    End Sub

    Private Sub fraFileMode_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles fraFileMode.MouseDown
        If e.Button <> MouseButtons.Right Then Exit Sub
        invokeHelp("If you only want to process one file, choose single mode. If you want to process all the files in a chosen folder, go for batch mode. By choosing sub-folders as well, you can process every compatible wave file as far down as the directory allows.", "Single file or batch processing...")
    End Sub

    Private Sub fraIfaceAmp_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles fraIfaceAmp.MouseDown
        If e.Button <> MouseButtons.Right Then Exit Sub
        ' Help appears only when the right-click lands on the frame itself; child controls such as
        ' picGimble receive their own mouse events.
        invokeHelp("Increase the slider to make your audio louder. If you want it quieter, decrease the slider.", "Amplifier boost and cut...")
    End Sub

    Private Sub fraIfaceLimit_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles fraIfaceLimit.MouseDown
        If e.Button <> MouseButtons.Right Then Exit Sub
        invokeHelp("Reduce the slider to cut peaks down to a lower level more aggressively. For a more relaxed setting, reduce the slider only slightly. No signal will be allowed to pass above the level you choose.", "Peak limiter...")
    End Sub

    Private Sub fraIfaceRMS_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles fraIfaceRMS.MouseDown
        If e.Button <> MouseButtons.Right Then Exit Sub
        invokeHelp("Move the slider up to set the perceived loudness of your audio to a certain known level. Move the slider down to perhaps decrease your track's volume instead. It's up to you.", "Targeting a specific loudness...")
    End Sub

    Private Sub fraInterfaceSelect_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles fraInterfaceSelect.MouseDown
        If e.Button <> MouseButtons.Right Then Exit Sub
        ' Help for the interface-selection frame. Like the others, it fires only on a right-click
        ' on the frame's own surface.
        invokeHelp("What do you want from your particular sound? Choose from the various interfaces available through this panel.", "Interface selection...")
    End Sub

End Class
