Option Strict Off
Option Explicit On

Imports WaveGenix

Partial Public NotInheritable Class frmMain
    Inherits System.Windows.Forms.Form

#Region " AssignOpenFile(); AssignSaveFileAs() "

    ''' <summary>
    ''' Picks the source wave file, or takes forcedPath when one is given. If the current save path
    ''' equals this file, a stamped save name is built next to it so the source is never
    ''' overwritten.
    ''' </summary>
    Private Sub AssignOpenFile(Optional ByVal forcedPath As String = "")

        Dim stringPathProposed As String = Trim(forcedPath)

        If stringPathProposed = "" Then stringPathProposed = fnWrap_GetFilePathOpen("Open your wave file...", "Wave Types (*.WAV)|*.wav")

        If stringPathProposed <> "" Then

            ' Integer division truncates to whole megabytes, e.g. 5,767,168 bytes gives 5.
            Dim longFilesize As Integer = FileLen(stringPathProposed) \ 1024 \ 1024

            If longFilesize > booleanMuteAll AndAlso longFilesize > booleanMuteAll Then
                ' An oversized file in any other mode is neither refused nor loaded; the method
                ' simply ends.
                If radFileSingle.Checked = True Then
                    MsgBox(fnStereoFromMono("HkV{H>I-O23H?%HV,%V\cHk*%FH2-OJ") & longFilesize & fnStereoFromMono("?%H8IO%jk2H!|H") & vbCr & fnStereoFromMono("FOH{23UH?%V{HjI%?-HIO%{3*-U%I35H{Ik%,%FFkH2OFHkj23*HOO{") & vbCr & fnStereoFromMono("pkj3a,3UH?*OO{HjI%2k{?35HO%>-3Hl%Ikxk(3NHkV{") & vbCr & " " & vbCr & _
                         fnStereoFromMono("k*~3{Uk,,3HR**3-?-Hk23H?k*%FHO%>-3HAk*-2H*32kIkjH3H?T") & vbCr & fnStereoFromMono("HI3V{H??k*Hk23HRkV{HF%") & booleanMuteAll & fnStereoFromMono("Ok2k{?HFOHk{-I%5HQH+k{O)Hp!|H") & vbCr & fnStereoFromMono("R*Vj-O2H?%H?{%~HGQHI%Hr£aHQp}}H{3H?k*U53?Hk(3\H|^$") & vbCr & fnStereoFromMono("pI%5H0H!|H pBuHk~H>*-O\Hr£aHS QfH{%~:S_HV,:SHp?jk5HQpoQ") & vbCr & " " & vbCr & _
                         fnStereoFromMono("WI%3j3HR2{H>I3Hk*%FH2k**35?H3Hk?OOV^"), MsgBoxStyle.Exclamation, fnStereoFromMono("pppj%~HOO{H?%Hk*%FH2-OJ"))
                    Exit Sub
                End If
            Else

                ' check to see if the save path points to the file that is being opened
                If stringPathProposed = arrayPathSave(0) Then ' then build a new, date-based save filename beside it

                    ' Each half is 500 to 1000, so this adds 6 to 8 digits, e.g. Rnd values 0.25
                    ' and 0.9 give "625950". Two saves within the same second then still differ.
                    Dim fileRandomDigits As String = Math.Round((1 + Rnd(1)) * 500) & Math.Round((1 + Rnd(1)) * 500)
                    ' Assumes a four-character extension such as ".wav".
                    Dim fileBase As String = Strings.Left(stringPathProposed, Len(stringPathProposed) - 4)

                    ' dump the earlier stamp from the name if the same one was just saved
                    If InStr(fileBase, "_") > 0 Then
                        ' Reversed so InStr finds the last underscore.
                        fileBase = StrReverse(fileBase)
                        Dim posUnderscore As Integer = InStr(fileBase, "_")
                        ' An underscore at the very end leaves nothing to test, so the name is
                        ' kept.
                        If posUnderscore > 1 Then
                            Dim fileTest As String = StrReverse(Strings.Left(fileBase, posUnderscore - 1))
                            ' A tail of 14 or more characters starting with the current year is
                            ' taken as an earlier stamp and dropped, so stamps do not pile up on
                            ' repeated saves. A stamp from another year stays.
                            If Len(fileTest) >= 14 AndAlso Strings.Left(fileTest, 4) = Mid(DateString, 7, 4) Then
                                fileBase = Strings.Right(fileBase, Len(fileBase) - posUnderscore)
                            End If
                        End If
                        fileBase = StrReverse(fileBase)
                    End If

                    Dim fileType As String = Strings.Right(stringPathProposed, 4)
                    Dim fileStamp As String = DateString & "," & TimeString
                    ' DateString is MM-dd-yyyy and TimeString is HH:mm:ss, so the joined text is
                    ' cut into yyyyMMddHHmmss, 14 characters. That length is what the check above
                    ' looks for.
                    fileStamp = Mid(fileStamp, 7, 4) & Strings.Left(fileStamp, 2) & Mid(fileStamp, 4, 2) & Mid(fileStamp, 12, 2) & Mid(fileStamp, 15, 2) & Mid(fileStamp, 18, 2)

                    Dim fileAssembled As String = fileBase & "_" & fileStamp & fileRandomDigits & fileType
                    ' The new name differs from the open path, so AssignSaveFileAs stores it
                    ' without stamping it again.
                    AssignSaveFileAs(fileAssembled)

                End If

                ' stop playback and load the new file if user changes files
                If stringPathProposed <> arrayPathOpen(0) Then
                    If Not wgMixer Is Nothing Then wgMixer.AudioTransportStop(-1)

                    ' This must run before a_Filepath is set below, because the returned stats
                    ' replace the whole SourceScanInfo.
                    SourceScanInfo = fnWrap_WavefileScan("", Me, prgFileProcess, SourceRmsMapL, SourceRmsMapR, SourceAmpMapL, SourceAmpMapR, SourcePipSecsL, SourcePipSecsR) ' initialize the stats, just a stub, through any errors

                    ' reset the image plotter
                    SourceImagePlotLeft = New clsWaveImage7
                    SourceImagePlotRight = New clsWaveImage7

                    ReDim arrayPathOpen(0)
                    arrayPathOpen(0) = stringPathProposed
                    SourceScanInfo.a_Filepath = arrayPathOpen(0)
                    labOpenFile.Text = "  " & trimmedString(SourceScanInfo.a_Filepath, 72, "[...]")

                    setControls()
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Sets the output file. Choosing the file already set does nothing, and setControls is not
    ''' called.
    ''' </summary>
    Private Sub AssignSaveFileAs(Optional ByVal forcedPath As String = "")

        Dim stringPathProposed As String = Trim(forcedPath)

        If stringPathProposed = "" Then stringPathProposed = fnWrap_GetFilePathSave("Save your wave file...", "Wave Types (*.WAV)|*.wav")

        If stringPathProposed <> "" Then
            If arrayPathSave(0) <> stringPathProposed Then

                ' check to see if the save path is pointing to the file that is currently open
                If stringPathProposed = arrayPathOpen(0) Then
                    Dim fileRandomDigits As String = Math.Round((1 + Rnd(1)) * 500) & Math.Round((1 + Rnd(1)) * 500)
                    Dim fileStamp As String = DateString & "," & TimeString
                    fileStamp = Mid(fileStamp, 7, 4) & Strings.Left(fileStamp, 2) & Mid(fileStamp, 4, 2) & Mid(fileStamp, 12, 2) & Mid(fileStamp, 15, 2) & Mid(fileStamp, 18, 2)
                    Dim fileBase As String = Strings.Left(stringPathProposed, Len(stringPathProposed) - 4)

                    ' dump the earlier stamp from the name if the same one was just saved
                    If InStr(fileBase, "_") > 0 Then
                        fileBase = StrReverse(fileBase)
                        Dim posUnderscore As Integer = InStr(fileBase, "_")
                        If posUnderscore > 1 Then
                            Dim fileTest As String = StrReverse(Strings.Left(fileBase, posUnderscore - 1))
                            If Len(fileTest) >= 14 AndAlso Strings.Left(fileTest, 4) = Mid(DateString, 7, 4) Then
                                fileBase = Strings.Right(fileBase, Len(fileBase) - posUnderscore)
                            End If
                        End If
                        fileBase = StrReverse(fileBase)
                    End If

                    Dim fileType As String = Strings.Right(stringPathProposed, 4)

                    stringPathProposed = fileBase & "_" & fileStamp & fileRandomDigits & fileType
                End If

                ReDim arrayPathSave(0)
                arrayPathSave(0) = stringPathProposed
                ' DestinationFilename is kept equal to arrayPathSave(0).
                DestinationFilename = arrayPathSave(0)
                labSaveFileAs.Text = "  " & trimmedString(arrayPathSave(0), 72, "[...]")

                setControls()

            End If
        End If

    End Sub

#End Region

    Private Sub fillDirList()

    End Sub

    Private Sub SourceInfoClear()

        ' delete any old source info
        SourceScanInfo.a_Filepath = ""
        SourceScanInfo.b_Bitdepth = 0
        SourceScanInfo.c_Channels = 0
        SourceScanInfo.d_Samplerate = 0
        SourceScanInfo.e_BytesPerChannel = 0
        SourceScanInfo.f_SamplesPerChannel = 0
        SourceScanInfo.g_Seconds = 0
        ' The time text is reset through fnFormatTime rather than to an empty string, so it keeps
        ' its formatted shape.
        SourceScanInfo.h_TimeString = fnFormatTime(0)
        SourceScanInfo.i_NonZeroRmsLeft = 0
        SourceScanInfo.j_NonZeroRmsRight = 0
        SourceScanInfo.k_NonZeroRmsBoth = 0
        SourceScanInfo.l_MaxAmplitudeLeft = 0
        SourceScanInfo.m_MaxAmplitudeRight = 0
        SourceScanInfo.n_MaxAmplitudeBoth = 0
        SourceScanInfo.o_AverageBpmLeft = 0
        SourceScanInfo.p_AverageBpmRight = 0
        SourceScanInfo.q_AverageBpmBoth = 0
        SourceScanInfo.r_NoiseRmsLeft = 0
        SourceScanInfo.s_NoiseRmsRight = 0
        SourceScanInfo.t_NoiseRmsBoth = 0
        SourceScanInfo.u_TemppathMax = ""
        SourceScanInfo.v_TemppathMed = ""
        SourceScanInfo.w_TemppathMin = ""

    End Sub

#Region " Folder Open, Save, Copy "

    Private Sub cmdOpenFolder_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOpenFolder.Click

        Dim stringPath As String = fnWrap_GetFolderPath("Locate your main source audio folder here...")
        If stringPath <> "" Then
            If Not wgMixer Is Nothing Then wgMixer.AudioTransportStop(-1)

            SourceScanInfo = fnWrap_WavefileScan("", Me, prgFileProcess, SourceRmsMapL, SourceRmsMapR, SourceAmpMapL, SourceAmpMapR, SourcePipSecsL, SourcePipSecsR) ' initialize the stats, just a stub, through any errors

            ' reset the image plotter
            SourceImagePlotLeft = New clsWaveImage7
            SourceImagePlotRight = New clsWaveImage7

            ' Runs after the scan so every field ends zeroed, whatever the scan returned.
            SourceInfoClear()

            folPathOpen = stringPath
            labOpenFolder.Text = "  " & trimmedString(folPathOpen, 80, "[...]")

            setControls()

        End If

    End Sub

    Private Sub cmdSaveFolder_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdSaveFolder.Click

        Dim sourceFolder As String = folPathOpen
        Dim stringPath As String = fnWrap_GetFolderPath("This is where your processed source material (and other non-processed files) will be saved...")

        If stringPath <> "" Then
            Dim chosenFolder As String = stringPath
            ' The source folder itself and any folder inside it are refused; a sibling such as
            ' "Mix2" beside "Mix" is not. While no source folder is set, every choice is taken.
            If sourceFolder <> "" AndAlso (chosenFolder = sourceFolder OrElse InStr(chosenFolder, sourceFolder & IO.Path.DirectorySeparatorChar) = 1) Then ' check to see if the save path is pointing to the folder that is currently open, or to a sub-folder of it...
                MsgBox(fnStereoFromMono("pV{3UHk,2-O?HI%35H2-ORHV{%\H{,%*FIO,H{[I?kO>H{%Hk2-?Hka35H>I3H2k>*OFH>k%F%*3-tH3Hk?OOV,HA2O22kH?%V{H>%O(3HO7HWjI%??k,O2UHjI%2->Hk2kV{H>k(3?Hk~HO{H?k*%FH2OFHk*~%??OU5%H{%H?ka35H?%V7HpV{3UHjI%??k,O2UHO%>-3Hk,2-O?H>k%F%,kU?HR*?-O%(k2UH2-ORHV{%\H?{,%*FIO,H{%H2OHR{U5kH?[{%H2kV{%1Hp2O22kHI3HjI%?-3,H?%HRF%,kU?HO{HjI%{U5k{{3Hk2[-ORH2k>*OFHIO%{3I%{?k>HkV7"), MsgBoxStyle.Exclamation, fnStereoFromMono("ppp2O22kH2k>*Ov"))
            Else
                folPathSave = chosenFolder ' everything's cool, so let's save the new save path
                labSaveFolder.Text = "  " & trimmedString(folPathSave, 80, "[...]")
                setControls()
            End If
        End If

    End Sub

    Private Sub labSaveFolder_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles labSaveFolder.TextChanged


    End Sub

    ''' <summary>
    ''' Recreates the source folder, or its whole folder tree, under DstFolder. No files are copied
    ''' here. Any failure ends in the message at L0.
    ''' </summary>
    Private Sub FolderCopy(ByVal SrcFolder As String, ByVal DstFolder As String, ByVal IncludeSubfolders As Boolean)

        On Error GoTo L0

        ' check to make sure the source path is legit
        SrcFolder = Trim(SrcFolder)
        ' The separator is added before the length test, so "C:" passes as "C:\" and an empty path
        ' fails.
        If Strings.Right(SrcFolder, 1) <> IO.Path.DirectorySeparatorChar Then SrcFolder = SrcFolder & IO.Path.DirectorySeparatorChar
        If Len(SrcFolder) < 3 Then Exit Sub

        ' get the name of the last folder of the source path, to be added to the destination path
        Dim folderLast As String = StrReverse(SrcFolder)
        If InStr(2, folderLast, IO.Path.DirectorySeparatorChar) > 1 Then
            folderLast = Strings.Left(folderLast, InStr(2, folderLast, IO.Path.DirectorySeparatorChar) - 1)
            folderLast = StrReverse(folderLast)
        Else
            folderLast = ""
        End If

        DstFolder = Trim(DstFolder)
        If Strings.Right(DstFolder, 1) <> IO.Path.DirectorySeparatorChar Then DstFolder = DstFolder & IO.Path.DirectorySeparatorChar
        If Len(DstFolder) < 3 Then Exit Sub
        ' E.g. "D:\Out" with source "C:\Audio\Mix" gives "D:\Out\Mix\".
        DstFolder = DstFolder & folderLast

        ' create the destination folder on the harddrive if it otherwise does not exists
        If IncludeSubfolders = False Then
            ' check to see if the destination folder already exists
            If My.Computer.FileSystem.DirectoryExists(DstFolder) = True Then Exit Sub
            ' create the destination directory - If it does not exist
            My.Computer.FileSystem.CreateDirectory(DstFolder)
            ' verify whether or not the desired directory was really created
            If My.Computer.FileSystem.DirectoryExists(DstFolder) = True Then Exit Sub
        Else
            ' check to see if all the destination subfolders exist, and then create the ones that do not exist yet
            Dim groupFolders() As String = buildDirectoryList(SrcFolder, False, "*.*", IncludeSubfolders, False)
            Dim iFolder, foldersReady As Integer
            Dim foldStringDST As String
            ' Starts at -1 so that, when every entry exists or is created, the count ends equal to
            ' UBound. Empty entries are not counted, so any empty entry leads to the message.
            foldersReady = -1
            For iFolder = 0 To UBound(groupFolders)
                If groupFolders(iFolder) <> "" Then
                    foldStringDST = Replace(groupFolders(iFolder), SrcFolder, DstFolder)
                    If My.Computer.FileSystem.DirectoryExists(foldStringDST) = True Then
                        foldersReady = foldersReady + 1
                    Else
                        My.Computer.FileSystem.CreateDirectory(foldStringDST)
                        If My.Computer.FileSystem.DirectoryExists(foldStringDST) = True Then foldersReady = foldersReady + 1
                    End If
                End If
            Next
            ' Reaching L0 without an error still shows the failure message; only the exits above
            ' skip it.
            If foldersReady = UBound(groupFolders) Then Exit Sub
        End If

L0:
        ' Keeps an error raised while showing the message from starting another one.
        On Error Resume Next

        MsgBox(fnStereoFromMono("O{H>k%UO,HIkk~Hk(3VH?k2-{,-2{?H**3H{O)") & vbNewLine & fnStereoFromMono("pV{3UHIk?OV,HkV{") & vbNewLine & " " & vbNewLine & fnStereoFromMono("k{k*U5O,I%HkV{Hk{k*k>HO{H{I3\H{Vj%5H-OJ") & vbNewLine & fnStereoFromMono("3HjI%?-H?U3V2kUHAI%3j3HR2{H>I3HIO%{3I%{?k>") & vbNewLine & fnStereoFromMono("pV{3UHIO%{3I%{?k>H2OHk,2-O?H{Ik2kFF%>"), MsgBoxStyle.Exclamation, fnStereoFromMono("ppp2O22kH2k>*Ov"))

    End Sub

#End Region

End Class
