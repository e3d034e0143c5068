Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.cmdOpenFile = New System.Windows.Forms.Button
        Me.cmdSaveFileAs = New System.Windows.Forms.Button
        Me.labOpenFile = New System.Windows.Forms.Label
        Me.labSaveFileAs = New System.Windows.Forms.Label
        Me.cmdProcess = New System.Windows.Forms.Button
        Me.prgFileProcess = New System.Windows.Forms.ProgressBar
        Me.fraDstChannels = New System.Windows.Forms.GroupBox
        Me.radOutChSrc = New System.Windows.Forms.RadioButton
        Me.radOutCh2 = New System.Windows.Forms.RadioButton
        Me.radOutCh1 = New System.Windows.Forms.RadioButton
        Me.fraDstBitdepth = New System.Windows.Forms.GroupBox
        Me.radOutBitSrc = New System.Windows.Forms.RadioButton
        Me.radOutBit08 = New System.Windows.Forms.RadioButton
        Me.radOutBit32 = New System.Windows.Forms.RadioButton
        Me.radOutBit24 = New System.Windows.Forms.RadioButton
        Me.radOutBit16 = New System.Windows.Forms.RadioButton
        Me.radOutBit08dither = New System.Windows.Forms.RadioButton
        Me.fraSrcBitChanRate = New System.Windows.Forms.GroupBox
        Me.labDetChannels = New System.Windows.Forms.Label
        Me.labDetRate = New System.Windows.Forms.Label
        Me.labDetBitdepth = New System.Windows.Forms.Label
        Me.fraSrcRMS = New System.Windows.Forms.GroupBox
        Me.prgScanRmsRight = New System.Windows.Forms.ProgressBar
        Me.prgScanRmsLeft = New System.Windows.Forms.ProgressBar
        Me.labDetRmsPosRight = New System.Windows.Forms.Label
        Me.labDetRmsRight = New System.Windows.Forms.Label
        Me.picDetRmsRight = New System.Windows.Forms.PictureBox
        Me.labDetRmsPosLeft = New System.Windows.Forms.Label
        Me.labDetRmsLeft = New System.Windows.Forms.Label
        Me.picDetRmsLeft = New System.Windows.Forms.PictureBox
        Me.fraSrcTime = New System.Windows.Forms.GroupBox
        Me.labDetLength = New System.Windows.Forms.Label
        Me.fraInterfaceSelect = New System.Windows.Forms.GroupBox
        Me.radInterfaceDither = New System.Windows.Forms.RadioButton
        Me.labIfaceDescribeBad = New System.Windows.Forms.Label
        Me.labIfaceDescribeGood = New System.Windows.Forms.Label
        Me.radInterfaceReverb = New System.Windows.Forms.RadioButton
        Me.radInterfaceExpander = New System.Windows.Forms.RadioButton
        Me.radInterfaceWidth = New System.Windows.Forms.RadioButton
        Me.radInterfaceTapeSim = New System.Windows.Forms.RadioButton
        Me.radInterfaceClipper = New System.Windows.Forms.RadioButton
        Me.radInterfaceRMS = New System.Windows.Forms.RadioButton
        Me.radInterfaceAmp = New System.Windows.Forms.RadioButton
        Me.radInterfaceLimiter = New System.Windows.Forms.RadioButton
        Me.fraIfaceLimit = New System.Windows.Forms.GroupBox
        Me.fraFileMode = New System.Windows.Forms.GroupBox
        Me.chkBatchSubs = New System.Windows.Forms.CheckBox
        Me.radFileBatch = New System.Windows.Forms.RadioButton
        Me.radFileSingle = New System.Windows.Forms.RadioButton
        Me.cmdOpenFolder = New System.Windows.Forms.Button
        Me.cmdSaveFolder = New System.Windows.Forms.Button
        Me.labOpenFolder = New System.Windows.Forms.Label
        Me.labSaveFolder = New System.Windows.Forms.Label
        Me.fraIfaceAmp = New System.Windows.Forms.GroupBox
        Me.fraIfaceRMS = New System.Windows.Forms.GroupBox
        Me.labClickablePost = New System.Windows.Forms.LinkLabel
        Me.picLogo = New System.Windows.Forms.PictureBox
        Me.prgFolderProcess = New System.Windows.Forms.ProgressBar
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.fraChannelSelect = New System.Windows.Forms.GroupBox
        Me.radChanSelectR = New System.Windows.Forms.RadioButton
        Me.radChanSelectX = New System.Windows.Forms.RadioButton
        Me.radChanSelectL = New System.Windows.Forms.RadioButton
        Me.labFidelitySpecs = New System.Windows.Forms.Label
        Me.fraIfaceNoise = New System.Windows.Forms.GroupBox
        Me.fraIfaceWarmth = New System.Windows.Forms.GroupBox
        Me.fraIfaceWidth = New System.Windows.Forms.GroupBox
        Me.fraIfaceReverb = New System.Windows.Forms.GroupBox
        Me.fraIfaceClipper = New System.Windows.Forms.GroupBox
        Me.fraIfaceDither = New System.Windows.Forms.GroupBox
        Me.fraPreviewWindow = New System.Windows.Forms.GroupBox
        Me.labEffParamDb = New System.Windows.Forms.Label
        Me.labEffParamPcent = New System.Windows.Forms.Label
        Me.trkParam = New System.Windows.Forms.TrackBar
        Me.labChPrevToAbout = New System.Windows.Forms.Label
        Me.labChPrevFromAbout = New System.Windows.Forms.Label
        Me.labChPrevFrom = New System.Windows.Forms.Label
        Me.labChPrevTo = New System.Windows.Forms.Label
        Me.scrPreviewLocation = New System.Windows.Forms.HScrollBar
        Me.picSrcChR = New System.Windows.Forms.PictureBox
        Me.picSrcChL = New System.Windows.Forms.PictureBox
        Me.chkBypass = New System.Windows.Forms.CheckBox
        Me.cmdPreviewStop = New System.Windows.Forms.Button
        Me.cmdPreviewPause = New System.Windows.Forms.Button
        Me.cmdPreviewPlay = New System.Windows.Forms.Button
        Me.fraHelpPanel = New System.Windows.Forms.GroupBox
        Me.labAdviceFooter = New System.Windows.Forms.Label
        Me.labAdviceBody = New System.Windows.Forms.Label
        Me.labAdviceHeader2 = New System.Windows.Forms.Label
        Me.labAdviceHeader1 = New System.Windows.Forms.Label
        Me.fraInterfaceTemplate = New System.Windows.Forms.GroupBox
        Me.labPreviewNote = New System.Windows.Forms.Label
        Me.cmdGimbleType1 = New System.Windows.Forms.Button
        Me.cmdGimbleType2 = New System.Windows.Forms.Button
        Me.chkGimbleBypass = New System.Windows.Forms.CheckBox
        Me.cmdGimbleStop = New System.Windows.Forms.Button
        Me.cmdGimblePause = New System.Windows.Forms.Button
        Me.cmdGimblePlay = New System.Windows.Forms.Button
        Me.labGimbleDbels = New System.Windows.Forms.Label
        Me.labGimblePcent = New System.Windows.Forms.Label
        Me.trkVerticalB = New System.Windows.Forms.TrackBar
        Me.trkVerticalA = New System.Windows.Forms.TrackBar
        Me.trkHorizontalB = New System.Windows.Forms.TrackBar
        Me.trkHorizontalA = New System.Windows.Forms.TrackBar
        Me.picGimble = New System.Windows.Forms.PictureBox
        Me.picClickablePre = New System.Windows.Forms.PictureBox
        Me.booUseNoisegate = New System.Windows.Forms.Timer(Me.components)
        Me.picSpkOpen = New System.Windows.Forms.PictureBox
        Me.picSpkSave = New System.Windows.Forms.PictureBox
        Me.picHelp = New System.Windows.Forms.PictureBox
        Me.fraDstChannels.SuspendLayout()
        Me.fraDstBitdepth.SuspendLayout()
        Me.fraSrcBitChanRate.SuspendLayout()
        Me.fraSrcRMS.SuspendLayout()
        CType(Me.picDetRmsRight, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picDetRmsLeft, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fraSrcTime.SuspendLayout()
        Me.fraInterfaceSelect.SuspendLayout()
        Me.fraFileMode.SuspendLayout()
        CType(Me.picLogo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fraChannelSelect.SuspendLayout()
        Me.fraPreviewWindow.SuspendLayout()
        CType(Me.trkParam, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picSrcChR, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picSrcChL, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fraHelpPanel.SuspendLayout()
        Me.fraInterfaceTemplate.SuspendLayout()
        CType(Me.trkVerticalB, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.trkVerticalA, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.trkHorizontalB, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.trkHorizontalA, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picGimble, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picClickablePre, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picSpkOpen, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picSpkSave, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picHelp, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cmdOpenFile
        '
        Me.cmdOpenFile.BackColor = System.Drawing.Color.White
        Me.cmdOpenFile.ForeColor = System.Drawing.Color.Black
        Me.cmdOpenFile.Location = New System.Drawing.Point(13, 89)
        Me.cmdOpenFile.Name = "cmdOpenFile"
        Me.cmdOpenFile.Size = New System.Drawing.Size(176, 29)
        Me.cmdOpenFile.TabIndex = 0
        Me.cmdOpenFile.Text = "Open your file"
        Me.cmdOpenFile.UseVisualStyleBackColor = False
        '
        'cmdSaveFileAs
        '
        Me.cmdSaveFileAs.BackColor = System.Drawing.Color.White
        Me.cmdSaveFileAs.Enabled = False
        Me.cmdSaveFileAs.ForeColor = System.Drawing.Color.Black
        Me.cmdSaveFileAs.Location = New System.Drawing.Point(13, 536)
        Me.cmdSaveFileAs.Name = "cmdSaveFileAs"
        Me.cmdSaveFileAs.Size = New System.Drawing.Size(176, 29)
        Me.cmdSaveFileAs.TabIndex = 1
        Me.cmdSaveFileAs.Text = "Save your file as"
        Me.cmdSaveFileAs.UseVisualStyleBackColor = False
        '
        'labOpenFile
        '
        Me.labOpenFile.BackColor = System.Drawing.Color.Transparent
        Me.labOpenFile.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.labOpenFile.Font = New System.Drawing.Font("Courier New", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labOpenFile.ForeColor = System.Drawing.Color.White
        Me.labOpenFile.Location = New System.Drawing.Point(195, 89)
        Me.labOpenFile.Name = "labOpenFile"
        Me.labOpenFile.Size = New System.Drawing.Size(547, 29)
        Me.labOpenFile.TabIndex = 2
        Me.labOpenFile.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'labSaveFileAs
        '
        Me.labSaveFileAs.BackColor = System.Drawing.Color.Transparent
        Me.labSaveFileAs.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.labSaveFileAs.Font = New System.Drawing.Font("Courier New", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labSaveFileAs.ForeColor = System.Drawing.Color.White
        Me.labSaveFileAs.Location = New System.Drawing.Point(195, 536)
        Me.labSaveFileAs.Name = "labSaveFileAs"
        Me.labSaveFileAs.Size = New System.Drawing.Size(547, 29)
        Me.labSaveFileAs.TabIndex = 3
        Me.labSaveFileAs.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmdProcess
        '
        Me.cmdProcess.BackColor = System.Drawing.Color.White
        Me.cmdProcess.Enabled = False
        Me.cmdProcess.ForeColor = System.Drawing.Color.Black
        Me.cmdProcess.Location = New System.Drawing.Point(947, 576)
        Me.cmdProcess.Name = "cmdProcess"
        Me.cmdProcess.Size = New System.Drawing.Size(136, 29)
        Me.cmdProcess.TabIndex = 4
        Me.cmdProcess.Text = "Process and save"
        Me.cmdProcess.UseVisualStyleBackColor = False
        '
        'prgFileProcess
        '
        Me.prgFileProcess.BackColor = System.Drawing.Color.Black
        Me.prgFileProcess.ForeColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.prgFileProcess.Location = New System.Drawing.Point(13, 576)
        Me.prgFileProcess.Name = "prgFileProcess"
        Me.prgFileProcess.Size = New System.Drawing.Size(928, 29)
        Me.prgFileProcess.TabIndex = 5
        Me.prgFileProcess.Value = 100
        '
        'fraDstChannels
        '
        Me.fraDstChannels.BackColor = System.Drawing.Color.Transparent
        Me.fraDstChannels.Controls.Add(Me.radOutChSrc)
        Me.fraDstChannels.Controls.Add(Me.radOutCh2)
        Me.fraDstChannels.Controls.Add(Me.radOutCh1)
        Me.fraDstChannels.ForeColor = System.Drawing.Color.White
        Me.fraDstChannels.Location = New System.Drawing.Point(582, 452)
        Me.fraDstChannels.Name = "fraDstChannels"
        Me.fraDstChannels.Size = New System.Drawing.Size(203, 68)
        Me.fraDstChannels.TabIndex = 13
        Me.fraDstChannels.TabStop = False
        Me.fraDstChannels.Text = "Output channels"
        '
        'radOutChSrc
        '
        Me.radOutChSrc.AutoSize = True
        Me.radOutChSrc.Location = New System.Drawing.Point(135, 30)
        Me.radOutChSrc.Name = "radOutChSrc"
        Me.radOutChSrc.Size = New System.Drawing.Size(59, 17)
        Me.radOutChSrc.TabIndex = 10
        Me.radOutChSrc.Text = "Source"
        Me.radOutChSrc.UseVisualStyleBackColor = True
        '
        'radOutCh2
        '
        Me.radOutCh2.AutoSize = True
        Me.radOutCh2.Checked = True
        Me.radOutCh2.Location = New System.Drawing.Point(73, 30)
        Me.radOutCh2.Name = "radOutCh2"
        Me.radOutCh2.Size = New System.Drawing.Size(56, 17)
        Me.radOutCh2.TabIndex = 9
        Me.radOutCh2.TabStop = True
        Me.radOutCh2.Text = "Stereo"
        Me.radOutCh2.UseVisualStyleBackColor = True
        '
        'radOutCh1
        '
        Me.radOutCh1.AutoSize = True
        Me.radOutCh1.Location = New System.Drawing.Point(15, 30)
        Me.radOutCh1.Name = "radOutCh1"
        Me.radOutCh1.Size = New System.Drawing.Size(52, 17)
        Me.radOutCh1.TabIndex = 8
        Me.radOutCh1.Text = "Mono"
        Me.radOutCh1.UseVisualStyleBackColor = True
        '
        'fraDstBitdepth
        '
        Me.fraDstBitdepth.BackColor = System.Drawing.Color.Transparent
        Me.fraDstBitdepth.Controls.Add(Me.radOutBitSrc)
        Me.fraDstBitdepth.Controls.Add(Me.radOutBit08)
        Me.fraDstBitdepth.Controls.Add(Me.radOutBit32)
        Me.fraDstBitdepth.Controls.Add(Me.radOutBit24)
        Me.fraDstBitdepth.Controls.Add(Me.radOutBit16)
        Me.fraDstBitdepth.Controls.Add(Me.radOutBit08dither)
        Me.fraDstBitdepth.ForeColor = System.Drawing.Color.White
        Me.fraDstBitdepth.Location = New System.Drawing.Point(194, 452)
        Me.fraDstBitdepth.Name = "fraDstBitdepth"
        Me.fraDstBitdepth.Size = New System.Drawing.Size(382, 68)
        Me.fraDstBitdepth.TabIndex = 14
        Me.fraDstBitdepth.TabStop = False
        Me.fraDstBitdepth.Text = "Output bit depth"
        '
        'radOutBitSrc
        '
        Me.radOutBitSrc.AutoSize = True
        Me.radOutBitSrc.Location = New System.Drawing.Point(317, 30)
        Me.radOutBitSrc.Name = "radOutBitSrc"
        Me.radOutBitSrc.Size = New System.Drawing.Size(59, 17)
        Me.radOutBitSrc.TabIndex = 18
        Me.radOutBitSrc.Text = "Source"
        Me.radOutBitSrc.UseVisualStyleBackColor = True
        '
        'radOutBit08
        '
        Me.radOutBit08.AutoSize = True
        Me.radOutBit08.Location = New System.Drawing.Point(86, 30)
        Me.radOutBit08.Name = "radOutBit08"
        Me.radOutBit08.Size = New System.Drawing.Size(45, 17)
        Me.radOutBit08.TabIndex = 17
        Me.radOutBit08.Text = "8 bit"
        Me.radOutBit08.UseVisualStyleBackColor = True
        '
        'radOutBit32
        '
        Me.radOutBit32.AutoSize = True
        Me.radOutBit32.Location = New System.Drawing.Point(252, 30)
        Me.radOutBit32.Name = "radOutBit32"
        Me.radOutBit32.Size = New System.Drawing.Size(60, 17)
        Me.radOutBit32.TabIndex = 16
        Me.radOutBit32.Text = "32 float"
        Me.radOutBit32.UseVisualStyleBackColor = True
        '
        'radOutBit24
        '
        Me.radOutBit24.AutoSize = True
        Me.radOutBit24.Location = New System.Drawing.Point(194, 30)
        Me.radOutBit24.Name = "radOutBit24"
        Me.radOutBit24.Size = New System.Drawing.Size(51, 17)
        Me.radOutBit24.TabIndex = 15
        Me.radOutBit24.Text = "24 bit"
        Me.radOutBit24.UseVisualStyleBackColor = True
        '
        'radOutBit16
        '
        Me.radOutBit16.AutoSize = True
        Me.radOutBit16.Checked = True
        Me.radOutBit16.Location = New System.Drawing.Point(137, 30)
        Me.radOutBit16.Name = "radOutBit16"
        Me.radOutBit16.Size = New System.Drawing.Size(51, 17)
        Me.radOutBit16.TabIndex = 14
        Me.radOutBit16.TabStop = True
        Me.radOutBit16.Text = "16 bit"
        Me.radOutBit16.UseVisualStyleBackColor = True
        '
        'radOutBit08dither
        '
        Me.radOutBit08dither.AutoSize = True
        Me.radOutBit08dither.Location = New System.Drawing.Point(12, 30)
        Me.radOutBit08dither.Name = "radOutBit08dither"
        Me.radOutBit08dither.Size = New System.Drawing.Size(68, 17)
        Me.radOutBit08dither.TabIndex = 13
        Me.radOutBit08dither.Text = "8 bit dith."
        Me.radOutBit08dither.UseVisualStyleBackColor = True
        '
        'fraSrcBitChanRate
        '
        Me.fraSrcBitChanRate.BackColor = System.Drawing.Color.Transparent
        Me.fraSrcBitChanRate.Controls.Add(Me.labDetChannels)
        Me.fraSrcBitChanRate.Controls.Add(Me.labDetRate)
        Me.fraSrcBitChanRate.Controls.Add(Me.labDetBitdepth)
        Me.fraSrcBitChanRate.ForeColor = System.Drawing.Color.White
        Me.fraSrcBitChanRate.Location = New System.Drawing.Point(583, 125)
        Me.fraSrcBitChanRate.Name = "fraSrcBitChanRate"
        Me.fraSrcBitChanRate.Size = New System.Drawing.Size(203, 64)
        Me.fraSrcBitChanRate.TabIndex = 16
        Me.fraSrcBitChanRate.TabStop = False
        Me.fraSrcBitChanRate.Text = "Detected depth, channels and rate"
        '
        'labDetChannels
        '
        Me.labDetChannels.AutoSize = True
        Me.labDetChannels.BackColor = System.Drawing.Color.Transparent
        Me.labDetChannels.Location = New System.Drawing.Point(59, 30)
        Me.labDetChannels.Name = "labDetChannels"
        Me.labDetChannels.Size = New System.Drawing.Size(67, 13)
        Me.labDetChannels.TabIndex = 2
        Me.labDetChannels.Text = "No channels"
        Me.labDetChannels.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'labDetRate
        '
        Me.labDetRate.AutoSize = True
        Me.labDetRate.BackColor = System.Drawing.Color.Transparent
        Me.labDetRate.Location = New System.Drawing.Point(132, 30)
        Me.labDetRate.Name = "labDetRate"
        Me.labDetRate.Size = New System.Drawing.Size(62, 13)
        Me.labDetRate.TabIndex = 3
        Me.labDetRate.Text = "No samples"
        Me.labDetRate.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'labDetBitdepth
        '
        Me.labDetBitdepth.AutoSize = True
        Me.labDetBitdepth.BackColor = System.Drawing.Color.Transparent
        Me.labDetBitdepth.Location = New System.Drawing.Point(13, 30)
        Me.labDetBitdepth.Name = "labDetBitdepth"
        Me.labDetBitdepth.Size = New System.Drawing.Size(40, 13)
        Me.labDetBitdepth.TabIndex = 0
        Me.labDetBitdepth.Text = "No bits"
        Me.labDetBitdepth.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'fraSrcRMS
        '
        Me.fraSrcRMS.BackColor = System.Drawing.Color.Transparent
        Me.fraSrcRMS.Controls.Add(Me.prgScanRmsRight)
        Me.fraSrcRMS.Controls.Add(Me.prgScanRmsLeft)
        Me.fraSrcRMS.Controls.Add(Me.labDetRmsPosRight)
        Me.fraSrcRMS.Controls.Add(Me.labDetRmsRight)
        Me.fraSrcRMS.Controls.Add(Me.picDetRmsRight)
        Me.fraSrcRMS.Controls.Add(Me.labDetRmsPosLeft)
        Me.fraSrcRMS.Controls.Add(Me.labDetRmsLeft)
        Me.fraSrcRMS.Controls.Add(Me.picDetRmsLeft)
        Me.fraSrcRMS.ForeColor = System.Drawing.Color.White
        Me.fraSrcRMS.Location = New System.Drawing.Point(195, 125)
        Me.fraSrcRMS.Name = "fraSrcRMS"
        Me.fraSrcRMS.Size = New System.Drawing.Size(382, 64)
        Me.fraSrcRMS.TabIndex = 17
        Me.fraSrcRMS.TabStop = False
        Me.fraSrcRMS.Text = "Detected RMS"
        '
        'prgScanRmsRight
        '
        Me.prgScanRmsRight.ForeColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.prgScanRmsRight.Location = New System.Drawing.Point(18, 38)
        Me.prgScanRmsRight.Name = "prgScanRmsRight"
        Me.prgScanRmsRight.Size = New System.Drawing.Size(344, 15)
        Me.prgScanRmsRight.TabIndex = 8
        Me.prgScanRmsRight.Value = 100
        Me.prgScanRmsRight.Visible = False
        '
        'prgScanRmsLeft
        '
        Me.prgScanRmsLeft.ForeColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.prgScanRmsLeft.Location = New System.Drawing.Point(18, 19)
        Me.prgScanRmsLeft.Name = "prgScanRmsLeft"
        Me.prgScanRmsLeft.Size = New System.Drawing.Size(344, 15)
        Me.prgScanRmsLeft.TabIndex = 2
        Me.prgScanRmsLeft.Value = 100
        Me.prgScanRmsLeft.Visible = False
        '
        'labDetRmsPosRight
        '
        Me.labDetRmsPosRight.AutoSize = True
        Me.labDetRmsPosRight.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labDetRmsPosRight.Location = New System.Drawing.Point(19, 37)
        Me.labDetRmsPosRight.Name = "labDetRmsPosRight"
        Me.labDetRmsPosRight.Size = New System.Drawing.Size(12, 16)
        Me.labDetRmsPosRight.TabIndex = 7
        Me.labDetRmsPosRight.Text = "|"
        Me.labDetRmsPosRight.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'labDetRmsRight
        '
        Me.labDetRmsRight.Location = New System.Drawing.Point(222, 37)
        Me.labDetRmsRight.Name = "labDetRmsRight"
        Me.labDetRmsRight.Size = New System.Drawing.Size(140, 15)
        Me.labDetRmsRight.TabIndex = 5
        Me.labDetRmsRight.Text = "Right: -inf. dB = 0 %"
        Me.labDetRmsRight.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'picDetRmsRight
        '
        Me.picDetRmsRight.BackgroundImage = CType(resources.GetObject("picDetRmsRight.BackgroundImage"), System.Drawing.Image)
        Me.picDetRmsRight.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.picDetRmsRight.Location = New System.Drawing.Point(19, 40)
        Me.picDetRmsRight.Name = "picDetRmsRight"
        Me.picDetRmsRight.Size = New System.Drawing.Size(198, 10)
        Me.picDetRmsRight.TabIndex = 6
        Me.picDetRmsRight.TabStop = False
        '
        'labDetRmsPosLeft
        '
        Me.labDetRmsPosLeft.AutoSize = True
        Me.labDetRmsPosLeft.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labDetRmsPosLeft.Location = New System.Drawing.Point(19, 18)
        Me.labDetRmsPosLeft.Name = "labDetRmsPosLeft"
        Me.labDetRmsPosLeft.Size = New System.Drawing.Size(12, 16)
        Me.labDetRmsPosLeft.TabIndex = 4
        Me.labDetRmsPosLeft.Text = "|"
        Me.labDetRmsPosLeft.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'labDetRmsLeft
        '
        Me.labDetRmsLeft.Location = New System.Drawing.Point(222, 19)
        Me.labDetRmsLeft.Name = "labDetRmsLeft"
        Me.labDetRmsLeft.Size = New System.Drawing.Size(140, 15)
        Me.labDetRmsLeft.TabIndex = 0
        Me.labDetRmsLeft.Text = "Left: -inf. dB = 0 %"
        Me.labDetRmsLeft.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'picDetRmsLeft
        '
        Me.picDetRmsLeft.BackgroundImage = CType(resources.GetObject("picDetRmsLeft.BackgroundImage"), System.Drawing.Image)
        Me.picDetRmsLeft.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.picDetRmsLeft.Location = New System.Drawing.Point(19, 24)
        Me.picDetRmsLeft.Name = "picDetRmsLeft"
        Me.picDetRmsLeft.Size = New System.Drawing.Size(198, 10)
        Me.picDetRmsLeft.TabIndex = 3
        Me.picDetRmsLeft.TabStop = False
        '
        'fraSrcTime
        '
        Me.fraSrcTime.BackColor = System.Drawing.Color.Transparent
        Me.fraSrcTime.Controls.Add(Me.labDetLength)
        Me.fraSrcTime.ForeColor = System.Drawing.Color.White
        Me.fraSrcTime.Location = New System.Drawing.Point(13, 125)
        Me.fraSrcTime.Name = "fraSrcTime"
        Me.fraSrcTime.Size = New System.Drawing.Size(176, 64)
        Me.fraSrcTime.TabIndex = 18
        Me.fraSrcTime.TabStop = False
        Me.fraSrcTime.Text = "Detected Time (H:MM:SS.ssss)"
        '
        'labDetLength
        '
        Me.labDetLength.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labDetLength.Location = New System.Drawing.Point(8, 25)
        Me.labDetLength.Name = "labDetLength"
        Me.labDetLength.Size = New System.Drawing.Size(162, 23)
        Me.labDetLength.TabIndex = 0
        Me.labDetLength.Text = "0:00:00.0000"
        Me.labDetLength.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'fraInterfaceSelect
        '
        Me.fraInterfaceSelect.BackColor = System.Drawing.Color.Transparent
        Me.fraInterfaceSelect.Controls.Add(Me.radInterfaceDither)
        Me.fraInterfaceSelect.Controls.Add(Me.labIfaceDescribeBad)
        Me.fraInterfaceSelect.Controls.Add(Me.labIfaceDescribeGood)
        Me.fraInterfaceSelect.Controls.Add(Me.radInterfaceReverb)
        Me.fraInterfaceSelect.Controls.Add(Me.radInterfaceExpander)
        Me.fraInterfaceSelect.Controls.Add(Me.radInterfaceWidth)
        Me.fraInterfaceSelect.Controls.Add(Me.radInterfaceTapeSim)
        Me.fraInterfaceSelect.Controls.Add(Me.radInterfaceClipper)
        Me.fraInterfaceSelect.Controls.Add(Me.radInterfaceRMS)
        Me.fraInterfaceSelect.Controls.Add(Me.radInterfaceAmp)
        Me.fraInterfaceSelect.Controls.Add(Me.radInterfaceLimiter)
        Me.fraInterfaceSelect.ForeColor = System.Drawing.Color.White
        Me.fraInterfaceSelect.Location = New System.Drawing.Point(13, 195)
        Me.fraInterfaceSelect.Name = "fraInterfaceSelect"
        Me.fraInterfaceSelect.Size = New System.Drawing.Size(773, 100)
        Me.fraInterfaceSelect.TabIndex = 19
        Me.fraInterfaceSelect.TabStop = False
        Me.fraInterfaceSelect.Text = "Interface type"
        '
        'radInterfaceDither
        '
        Me.radInterfaceDither.AutoSize = True
        Me.radInterfaceDither.Location = New System.Drawing.Point(253, 66)
        Me.radInterfaceDither.Name = "radInterfaceDither"
        Me.radInterfaceDither.Size = New System.Drawing.Size(121, 17)
        Me.radInterfaceDither.TabIndex = 10
        Me.radInterfaceDither.Text = "Digital Dither Engine"
        Me.radInterfaceDither.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.radInterfaceDither.UseVisualStyleBackColor = True
        '
        'labIfaceDescribeBad
        '
        Me.labIfaceDescribeBad.AutoSize = True
        Me.labIfaceDescribeBad.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labIfaceDescribeBad.ForeColor = System.Drawing.Color.White
        Me.labIfaceDescribeBad.Location = New System.Drawing.Point(25, 20)
        Me.labIfaceDescribeBad.Name = "labIfaceDescribeBad"
        Me.labIfaceDescribeBad.Size = New System.Drawing.Size(380, 13)
        Me.labIfaceDescribeBad.TabIndex = 9
        Me.labIfaceDescribeBad.Text = "Spectral-altering processes - Phase / Wave-shape distortion / E.Q. coloration..."
        '
        'labIfaceDescribeGood
        '
        Me.labIfaceDescribeGood.AutoSize = True
        Me.labIfaceDescribeGood.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labIfaceDescribeGood.ForeColor = System.Drawing.Color.White
        Me.labIfaceDescribeGood.Location = New System.Drawing.Point(433, 20)
        Me.labIfaceDescribeGood.Name = "labIfaceDescribeGood"
        Me.labIfaceDescribeGood.Size = New System.Drawing.Size(305, 13)
        Me.labIfaceDescribeGood.TabIndex = 8
        Me.labIfaceDescribeGood.Text = "Spectral-preserving processes - No clipping or E.Q. coloration..."
        '
        'radInterfaceReverb
        '
        Me.radInterfaceReverb.AutoSize = True
        Me.radInterfaceReverb.Checked = True
        Me.radInterfaceReverb.Location = New System.Drawing.Point(28, 43)
        Me.radInterfaceReverb.Name = "radInterfaceReverb"
        Me.radInterfaceReverb.Size = New System.Drawing.Size(108, 17)
        Me.radInterfaceReverb.TabIndex = 7
        Me.radInterfaceReverb.TabStop = True
        Me.radInterfaceReverb.Text = "Analogue Reverb"
        Me.radInterfaceReverb.UseVisualStyleBackColor = True
        '
        'radInterfaceExpander
        '
        Me.radInterfaceExpander.AutoSize = True
        Me.radInterfaceExpander.Location = New System.Drawing.Point(658, 47)
        Me.radInterfaceExpander.Name = "radInterfaceExpander"
        Me.radInterfaceExpander.Size = New System.Drawing.Size(80, 30)
        Me.radInterfaceExpander.TabIndex = 6
        Me.radInterfaceExpander.Text = "Auto-detect" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Noise Gate"
        Me.radInterfaceExpander.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.radInterfaceExpander.UseVisualStyleBackColor = True
        '
        'radInterfaceWidth
        '
        Me.radInterfaceWidth.AutoSize = True
        Me.radInterfaceWidth.Location = New System.Drawing.Point(28, 66)
        Me.radInterfaceWidth.Name = "radInterfaceWidth"
        Me.radInterfaceWidth.Size = New System.Drawing.Size(105, 17)
        Me.radInterfaceWidth.TabIndex = 5
        Me.radInterfaceWidth.Text = "Stereo Enhancer"
        Me.radInterfaceWidth.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.radInterfaceWidth.UseVisualStyleBackColor = True
        '
        'radInterfaceTapeSim
        '
        Me.radInterfaceTapeSim.AutoSize = True
        Me.radInterfaceTapeSim.Location = New System.Drawing.Point(253, 43)
        Me.radInterfaceTapeSim.Name = "radInterfaceTapeSim"
        Me.radInterfaceTapeSim.Size = New System.Drawing.Size(141, 17)
        Me.radInterfaceTapeSim.TabIndex = 4
        Me.radInterfaceTapeSim.Text = "Analogue Tape Modeller"
        Me.radInterfaceTapeSim.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.radInterfaceTapeSim.UseVisualStyleBackColor = True
        '
        'radInterfaceClipper
        '
        Me.radInterfaceClipper.AutoSize = True
        Me.radInterfaceClipper.Location = New System.Drawing.Point(156, 47)
        Me.radInterfaceClipper.Name = "radInterfaceClipper"
        Me.radInterfaceClipper.Size = New System.Drawing.Size(73, 30)
        Me.radInterfaceClipper.TabIndex = 3
        Me.radInterfaceClipper.Text = "Low-end" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Saturation"
        Me.radInterfaceClipper.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.radInterfaceClipper.UseVisualStyleBackColor = True
        '
        'radInterfaceRMS
        '
        Me.radInterfaceRMS.AutoSize = True
        Me.radInterfaceRMS.Location = New System.Drawing.Point(481, 66)
        Me.radInterfaceRMS.Name = "radInterfaceRMS"
        Me.radInterfaceRMS.Size = New System.Drawing.Size(142, 17)
        Me.radInterfaceRMS.TabIndex = 2
        Me.radInterfaceRMS.Text = "Anti-clip LoudnessTarget"
        Me.radInterfaceRMS.UseVisualStyleBackColor = True
        '
        'radInterfaceAmp
        '
        Me.radInterfaceAmp.AutoSize = True
        Me.radInterfaceAmp.Location = New System.Drawing.Point(542, 43)
        Me.radInterfaceAmp.Name = "radInterfaceAmp"
        Me.radInterfaceAmp.Size = New System.Drawing.Size(113, 17)
        Me.radInterfaceAmp.TabIndex = 1
        Me.radInterfaceAmp.Text = "Anti-clip Boost/Cut"
        Me.radInterfaceAmp.UseVisualStyleBackColor = True
        '
        'radInterfaceLimiter
        '
        Me.radInterfaceLimiter.AutoSize = True
        Me.radInterfaceLimiter.Location = New System.Drawing.Point(436, 43)
        Me.radInterfaceLimiter.Name = "radInterfaceLimiter"
        Me.radInterfaceLimiter.Size = New System.Drawing.Size(100, 17)
        Me.radInterfaceLimiter.TabIndex = 0
        Me.radInterfaceLimiter.Text = "Anti-clip Limiting"
        Me.radInterfaceLimiter.UseVisualStyleBackColor = True
        '
        'fraIfaceLimit
        '
        Me.fraIfaceLimit.BackColor = System.Drawing.Color.Transparent
        Me.fraIfaceLimit.ForeColor = System.Drawing.Color.White
        Me.fraIfaceLimit.Location = New System.Drawing.Point(13, 629)
        Me.fraIfaceLimit.Name = "fraIfaceLimit"
        Me.fraIfaceLimit.Size = New System.Drawing.Size(150, 50)
        Me.fraIfaceLimit.TabIndex = 20
        Me.fraIfaceLimit.TabStop = False
        Me.fraIfaceLimit.Text = "This limiter reduces sudden spikes to a specified ceiling"
        Me.fraIfaceLimit.Visible = False
        '
        'fraFileMode
        '
        Me.fraFileMode.BackColor = System.Drawing.Color.Transparent
        Me.fraFileMode.Controls.Add(Me.chkBatchSubs)
        Me.fraFileMode.Controls.Add(Me.radFileBatch)
        Me.fraFileMode.Controls.Add(Me.radFileSingle)
        Me.fraFileMode.ForeColor = System.Drawing.Color.White
        Me.fraFileMode.Location = New System.Drawing.Point(195, 12)
        Me.fraFileMode.Name = "fraFileMode"
        Me.fraFileMode.Size = New System.Drawing.Size(592, 61)
        Me.fraFileMode.TabIndex = 22
        Me.fraFileMode.TabStop = False
        Me.fraFileMode.Text = "File processing mode"
        '
        'chkBatchSubs
        '
        Me.chkBatchSubs.AutoSize = True
        Me.chkBatchSubs.Enabled = False
        Me.chkBatchSubs.Location = New System.Drawing.Point(404, 27)
        Me.chkBatchSubs.Name = "chkBatchSubs"
        Me.chkBatchSubs.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.chkBatchSubs.Size = New System.Drawing.Size(169, 17)
        Me.chkBatchSubs.TabIndex = 2
        Me.chkBatchSubs.Text = "... and include ALL sub-folders"
        Me.chkBatchSubs.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.chkBatchSubs.UseVisualStyleBackColor = True
        '
        'radFileBatch
        '
        Me.radFileBatch.AutoSize = True
        Me.radFileBatch.Location = New System.Drawing.Point(191, 26)
        Me.radFileBatch.Name = "radFileBatch"
        Me.radFileBatch.Size = New System.Drawing.Size(185, 17)
        Me.radFileBatch.TabIndex = 1
        Me.radFileBatch.Text = "Batch-process all files in a folder..."
        Me.radFileBatch.UseVisualStyleBackColor = True
        '
        'radFileSingle
        '
        Me.radFileSingle.AutoSize = True
        Me.radFileSingle.Checked = True
        Me.radFileSingle.Location = New System.Drawing.Point(22, 26)
        Me.radFileSingle.Name = "radFileSingle"
        Me.radFileSingle.Size = New System.Drawing.Size(141, 17)
        Me.radFileSingle.TabIndex = 0
        Me.radFileSingle.TabStop = True
        Me.radFileSingle.Text = "Only process a single file"
        Me.radFileSingle.UseVisualStyleBackColor = True
        '
        'cmdOpenFolder
        '
        Me.cmdOpenFolder.BackColor = System.Drawing.Color.White
        Me.cmdOpenFolder.ForeColor = System.Drawing.Color.Black
        Me.cmdOpenFolder.Location = New System.Drawing.Point(13, 89)
        Me.cmdOpenFolder.Name = "cmdOpenFolder"
        Me.cmdOpenFolder.Size = New System.Drawing.Size(176, 29)
        Me.cmdOpenFolder.TabIndex = 24
        Me.cmdOpenFolder.Text = "Specify source folder"
        Me.cmdOpenFolder.UseVisualStyleBackColor = False
        Me.cmdOpenFolder.Visible = False
        '
        'cmdSaveFolder
        '
        Me.cmdSaveFolder.BackColor = System.Drawing.Color.White
        Me.cmdSaveFolder.Enabled = False
        Me.cmdSaveFolder.ForeColor = System.Drawing.Color.Black
        Me.cmdSaveFolder.Location = New System.Drawing.Point(13, 536)
        Me.cmdSaveFolder.Name = "cmdSaveFolder"
        Me.cmdSaveFolder.Size = New System.Drawing.Size(176, 29)
        Me.cmdSaveFolder.TabIndex = 25
        Me.cmdSaveFolder.Text = "Choose destination folder"
        Me.cmdSaveFolder.UseVisualStyleBackColor = False
        Me.cmdSaveFolder.Visible = False
        '
        'labOpenFolder
        '
        Me.labOpenFolder.BackColor = System.Drawing.Color.Transparent
        Me.labOpenFolder.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.labOpenFolder.Font = New System.Drawing.Font("Courier New", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labOpenFolder.ForeColor = System.Drawing.Color.White
        Me.labOpenFolder.Location = New System.Drawing.Point(195, 89)
        Me.labOpenFolder.Name = "labOpenFolder"
        Me.labOpenFolder.Size = New System.Drawing.Size(591, 29)
        Me.labOpenFolder.TabIndex = 26
        Me.labOpenFolder.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.labOpenFolder.Visible = False
        '
        'labSaveFolder
        '
        Me.labSaveFolder.BackColor = System.Drawing.Color.Transparent
        Me.labSaveFolder.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.labSaveFolder.Font = New System.Drawing.Font("Courier New", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labSaveFolder.ForeColor = System.Drawing.Color.White
        Me.labSaveFolder.Location = New System.Drawing.Point(195, 536)
        Me.labSaveFolder.Name = "labSaveFolder"
        Me.labSaveFolder.Size = New System.Drawing.Size(591, 29)
        Me.labSaveFolder.TabIndex = 27
        Me.labSaveFolder.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.labSaveFolder.Visible = False
        '
        'fraIfaceAmp
        '
        Me.fraIfaceAmp.BackColor = System.Drawing.Color.Transparent
        Me.fraIfaceAmp.ForeColor = System.Drawing.Color.White
        Me.fraIfaceAmp.Location = New System.Drawing.Point(169, 629)
        Me.fraIfaceAmp.Name = "fraIfaceAmp"
        Me.fraIfaceAmp.Size = New System.Drawing.Size(150, 50)
        Me.fraIfaceAmp.TabIndex = 29
        Me.fraIfaceAmp.TabStop = False
        Me.fraIfaceAmp.Text = "This amplifier is designed to increase or decrease volume"
        Me.fraIfaceAmp.Visible = False
        '
        'fraIfaceRMS
        '
        Me.fraIfaceRMS.BackColor = System.Drawing.Color.Transparent
        Me.fraIfaceRMS.ForeColor = System.Drawing.Color.White
        Me.fraIfaceRMS.Location = New System.Drawing.Point(13, 670)
        Me.fraIfaceRMS.Name = "fraIfaceRMS"
        Me.fraIfaceRMS.Size = New System.Drawing.Size(150, 50)
        Me.fraIfaceRMS.TabIndex = 30
        Me.fraIfaceRMS.TabStop = False
        Me.fraIfaceRMS.Text = "This tool aims to target a specific RMS (perceived loudness)"
        Me.fraIfaceRMS.Visible = False
        '
        'labClickablePost
        '
        Me.labClickablePost.ActiveLinkColor = System.Drawing.Color.White
        Me.labClickablePost.BackColor = System.Drawing.Color.Transparent
        Me.labClickablePost.DisabledLinkColor = System.Drawing.Color.White
        Me.labClickablePost.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labClickablePost.LinkColor = System.Drawing.Color.White
        Me.labClickablePost.Location = New System.Drawing.Point(793, 21)
        Me.labClickablePost.Name = "labClickablePost"
        Me.labClickablePost.Size = New System.Drawing.Size(360, 52)
        Me.labClickablePost.TabIndex = 35
        Me.labClickablePost.TabStop = True
        Me.labClickablePost.Text = "This powerful software is protected under internationally recognised copyright law" & _
            "s and treaties. You can view this product's details (the about box) by clicking h" & _
            "ere."
        Me.labClickablePost.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.labClickablePost.Visible = False
        Me.labClickablePost.VisitedLinkColor = System.Drawing.Color.White
        '
        'picLogo
        '
        Me.picLogo.BackColor = System.Drawing.Color.Transparent
        Me.picLogo.BackgroundImage = CType(resources.GetObject("picLogo.BackgroundImage"), System.Drawing.Image)
        Me.picLogo.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.picLogo.Location = New System.Drawing.Point(12, 12)
        Me.picLogo.Name = "picLogo"
        Me.picLogo.Size = New System.Drawing.Size(177, 61)
        Me.picLogo.TabIndex = 36
        Me.picLogo.TabStop = False
        '
        'prgFolderProcess
        '
        Me.prgFolderProcess.BackColor = System.Drawing.Color.Black
        Me.prgFolderProcess.ForeColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.prgFolderProcess.Location = New System.Drawing.Point(13, 592)
        Me.prgFolderProcess.Name = "prgFolderProcess"
        Me.prgFolderProcess.Size = New System.Drawing.Size(928, 13)
        Me.prgFolderProcess.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.prgFolderProcess.TabIndex = 37
        Me.prgFolderProcess.Value = 100
        Me.prgFolderProcess.Visible = False
        '
        'cmdCancel
        '
        Me.cmdCancel.BackColor = System.Drawing.Color.White
        Me.cmdCancel.ForeColor = System.Drawing.Color.Black
        Me.cmdCancel.Location = New System.Drawing.Point(947, 576)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(136, 29)
        Me.cmdCancel.TabIndex = 38
        Me.cmdCancel.Text = "Cancel operation"
        Me.cmdCancel.UseVisualStyleBackColor = False
        '
        'fraChannelSelect
        '
        Me.fraChannelSelect.BackColor = System.Drawing.Color.Transparent
        Me.fraChannelSelect.Controls.Add(Me.radChanSelectR)
        Me.fraChannelSelect.Controls.Add(Me.radChanSelectX)
        Me.fraChannelSelect.Controls.Add(Me.radChanSelectL)
        Me.fraChannelSelect.ForeColor = System.Drawing.Color.White
        Me.fraChannelSelect.Location = New System.Drawing.Point(12, 452)
        Me.fraChannelSelect.Name = "fraChannelSelect"
        Me.fraChannelSelect.Size = New System.Drawing.Size(176, 68)
        Me.fraChannelSelect.TabIndex = 39
        Me.fraChannelSelect.TabStop = False
        Me.fraChannelSelect.Text = "Channels to modify"
        '
        'radChanSelectR
        '
        Me.radChanSelectR.AutoSize = True
        Me.radChanSelectR.Location = New System.Drawing.Point(116, 30)
        Me.radChanSelectR.Name = "radChanSelectR"
        Me.radChanSelectR.Size = New System.Drawing.Size(50, 17)
        Me.radChanSelectR.TabIndex = 2
        Me.radChanSelectR.Text = "Right"
        Me.radChanSelectR.UseVisualStyleBackColor = True
        '
        'radChanSelectX
        '
        Me.radChanSelectX.AutoSize = True
        Me.radChanSelectX.Checked = True
        Me.radChanSelectX.Location = New System.Drawing.Point(64, 30)
        Me.radChanSelectX.Name = "radChanSelectX"
        Me.radChanSelectX.Size = New System.Drawing.Size(47, 17)
        Me.radChanSelectX.TabIndex = 1
        Me.radChanSelectX.TabStop = True
        Me.radChanSelectX.Text = "Both"
        Me.radChanSelectX.UseVisualStyleBackColor = True
        '
        'radChanSelectL
        '
        Me.radChanSelectL.AutoSize = True
        Me.radChanSelectL.Location = New System.Drawing.Point(17, 30)
        Me.radChanSelectL.Name = "radChanSelectL"
        Me.radChanSelectL.Size = New System.Drawing.Size(43, 17)
        Me.radChanSelectL.TabIndex = 0
        Me.radChanSelectL.Text = "Left"
        Me.radChanSelectL.UseVisualStyleBackColor = True
        '
        'labFidelitySpecs
        '
        Me.labFidelitySpecs.BackColor = System.Drawing.Color.Transparent
        Me.labFidelitySpecs.ForeColor = System.Drawing.Color.FromArgb(CType(CType(170, Byte), Integer), CType(CType(112, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.labFidelitySpecs.Location = New System.Drawing.Point(13, 615)
        Me.labFidelitySpecs.Name = "labFidelitySpecs"
        Me.labFidelitySpecs.Size = New System.Drawing.Size(928, 17)
        Me.labFidelitySpecs.TabIndex = 40
        Me.labFidelitySpecs.Text = "Even on 32-bit architecture, this software performs 64-bit double-precision float" & _
            "ing point processing. It can handle sampling rates as high as 192 kHz per channel" & _
            "."
        Me.labFidelitySpecs.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'fraIfaceNoise
        '
        Me.fraIfaceNoise.BackColor = System.Drawing.Color.Transparent
        Me.fraIfaceNoise.ForeColor = System.Drawing.Color.White
        Me.fraIfaceNoise.Location = New System.Drawing.Point(325, 629)
        Me.fraIfaceNoise.Name = "fraIfaceNoise"
        Me.fraIfaceNoise.Size = New System.Drawing.Size(150, 50)
        Me.fraIfaceNoise.TabIndex = 41
        Me.fraIfaceNoise.TabStop = False
        Me.fraIfaceNoise.Text = "This noise gate uses auto-detect intelligence"
        Me.fraIfaceNoise.Visible = False
        '
        'fraIfaceWarmth
        '
        Me.fraIfaceWarmth.BackColor = System.Drawing.Color.Transparent
        Me.fraIfaceWarmth.ForeColor = System.Drawing.Color.White
        Me.fraIfaceWarmth.Location = New System.Drawing.Point(481, 670)
        Me.fraIfaceWarmth.Name = "fraIfaceWarmth"
        Me.fraIfaceWarmth.Size = New System.Drawing.Size(150, 50)
        Me.fraIfaceWarmth.TabIndex = 42
        Me.fraIfaceWarmth.TabStop = False
        Me.fraIfaceWarmth.Text = "This analogue simulator adds lush warmth to digital sound"
        Me.fraIfaceWarmth.Visible = False
        '
        'fraIfaceWidth
        '
        Me.fraIfaceWidth.BackColor = System.Drawing.Color.Transparent
        Me.fraIfaceWidth.ForeColor = System.Drawing.Color.White
        Me.fraIfaceWidth.Location = New System.Drawing.Point(637, 685)
        Me.fraIfaceWidth.Name = "fraIfaceWidth"
        Me.fraIfaceWidth.Size = New System.Drawing.Size(239, 38)
        Me.fraIfaceWidth.TabIndex = 43
        Me.fraIfaceWidth.TabStop = False
        Me.fraIfaceWidth.Text = "This tool alters perceived spacial stereo depth"
        Me.fraIfaceWidth.Visible = False
        '
        'fraIfaceReverb
        '
        Me.fraIfaceReverb.BackColor = System.Drawing.Color.Transparent
        Me.fraIfaceReverb.ForeColor = System.Drawing.Color.White
        Me.fraIfaceReverb.Location = New System.Drawing.Point(169, 685)
        Me.fraIfaceReverb.Name = "fraIfaceReverb"
        Me.fraIfaceReverb.Size = New System.Drawing.Size(138, 54)
        Me.fraIfaceReverb.TabIndex = 44
        Me.fraIfaceReverb.TabStop = False
        Me.fraIfaceReverb.Text = "This reverberator adds thick multi-layered delay lines"
        '
        'fraIfaceClipper
        '
        Me.fraIfaceClipper.BackColor = System.Drawing.Color.Transparent
        Me.fraIfaceClipper.ForeColor = System.Drawing.Color.White
        Me.fraIfaceClipper.Location = New System.Drawing.Point(481, 629)
        Me.fraIfaceClipper.Name = "fraIfaceClipper"
        Me.fraIfaceClipper.Size = New System.Drawing.Size(150, 50)
        Me.fraIfaceClipper.TabIndex = 45
        Me.fraIfaceClipper.TabStop = False
        Me.fraIfaceClipper.Text = "This clipper saturates peaks with a distortion curve"
        Me.fraIfaceClipper.Visible = False
        '
        'fraIfaceDither
        '
        Me.fraIfaceDither.BackColor = System.Drawing.Color.Transparent
        Me.fraIfaceDither.ForeColor = System.Drawing.Color.White
        Me.fraIfaceDither.Location = New System.Drawing.Point(637, 629)
        Me.fraIfaceDither.Name = "fraIfaceDither"
        Me.fraIfaceDither.Size = New System.Drawing.Size(150, 50)
        Me.fraIfaceDither.TabIndex = 54
        Me.fraIfaceDither.TabStop = False
        Me.fraIfaceDither.Text = "This noise-shaping engine reduces tail distortion"
        Me.fraIfaceDither.Visible = False
        '
        'fraPreviewWindow
        '
        Me.fraPreviewWindow.BackColor = System.Drawing.Color.Transparent
        Me.fraPreviewWindow.Controls.Add(Me.labEffParamDb)
        Me.fraPreviewWindow.Controls.Add(Me.labEffParamPcent)
        Me.fraPreviewWindow.Controls.Add(Me.trkParam)
        Me.fraPreviewWindow.Controls.Add(Me.labChPrevToAbout)
        Me.fraPreviewWindow.Controls.Add(Me.labChPrevFromAbout)
        Me.fraPreviewWindow.Controls.Add(Me.labChPrevFrom)
        Me.fraPreviewWindow.Controls.Add(Me.labChPrevTo)
        Me.fraPreviewWindow.Controls.Add(Me.scrPreviewLocation)
        Me.fraPreviewWindow.Controls.Add(Me.picSrcChR)
        Me.fraPreviewWindow.Controls.Add(Me.picSrcChL)
        Me.fraPreviewWindow.Controls.Add(Me.chkBypass)
        Me.fraPreviewWindow.Controls.Add(Me.cmdPreviewStop)
        Me.fraPreviewWindow.Controls.Add(Me.cmdPreviewPause)
        Me.fraPreviewWindow.Controls.Add(Me.cmdPreviewPlay)
        Me.fraPreviewWindow.ForeColor = System.Drawing.Color.White
        Me.fraPreviewWindow.Location = New System.Drawing.Point(12, 301)
        Me.fraPreviewWindow.Name = "fraPreviewWindow"
        Me.fraPreviewWindow.Size = New System.Drawing.Size(773, 144)
        Me.fraPreviewWindow.TabIndex = 63
        Me.fraPreviewWindow.TabStop = False
        Me.fraPreviewWindow.Text = "Preview mode window"
        '
        'labEffParamDb
        '
        Me.labEffParamDb.BackColor = System.Drawing.Color.Transparent
        Me.labEffParamDb.Location = New System.Drawing.Point(673, 69)
        Me.labEffParamDb.Name = "labEffParamDb"
        Me.labEffParamDb.Size = New System.Drawing.Size(94, 13)
        Me.labEffParamDb.TabIndex = 72
        Me.labEffParamDb.Text = "00.0000"
        Me.labEffParamDb.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.labEffParamDb.Visible = False
        '
        'labEffParamPcent
        '
        Me.labEffParamPcent.BackColor = System.Drawing.Color.Transparent
        Me.labEffParamPcent.ForeColor = System.Drawing.Color.White
        Me.labEffParamPcent.Location = New System.Drawing.Point(14, 115)
        Me.labEffParamPcent.Name = "labEffParamPcent"
        Me.labEffParamPcent.Size = New System.Drawing.Size(56, 16)
        Me.labEffParamPcent.TabIndex = 71
        Me.labEffParamPcent.Text = "66.67%"
        Me.labEffParamPcent.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'trkParam
        '
        Me.trkParam.BackColor = System.Drawing.Color.White
        Me.trkParam.LargeChange = 100
        Me.trkParam.Location = New System.Drawing.Point(18, 24)
        Me.trkParam.Maximum = 1000
        Me.trkParam.Name = "trkParam"
        Me.trkParam.Orientation = System.Windows.Forms.Orientation.Vertical
        Me.trkParam.Size = New System.Drawing.Size(45, 90)
        Me.trkParam.TabIndex = 70
        Me.trkParam.TickFrequency = 100
        Me.trkParam.TickStyle = System.Windows.Forms.TickStyle.Both
        Me.trkParam.Value = 666
        '
        'labChPrevToAbout
        '
        Me.labChPrevToAbout.BackColor = System.Drawing.Color.Transparent
        Me.labChPrevToAbout.ForeColor = System.Drawing.Color.FromArgb(CType(CType(170, Byte), Integer), CType(CType(112, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.labChPrevToAbout.Location = New System.Drawing.Point(662, 105)
        Me.labChPrevToAbout.Name = "labChPrevToAbout"
        Me.labChPrevToAbout.Size = New System.Drawing.Size(93, 31)
        Me.labChPrevToAbout.TabIndex = 69
        Me.labChPrevToAbout.Text = "Previewing to" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "(seconds)"
        Me.labChPrevToAbout.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'labChPrevFromAbout
        '
        Me.labChPrevFromAbout.BackColor = System.Drawing.Color.Transparent
        Me.labChPrevFromAbout.ForeColor = System.Drawing.Color.FromArgb(CType(CType(170, Byte), Integer), CType(CType(112, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.labChPrevFromAbout.Location = New System.Drawing.Point(662, 16)
        Me.labChPrevFromAbout.Name = "labChPrevFromAbout"
        Me.labChPrevFromAbout.Size = New System.Drawing.Size(93, 31)
        Me.labChPrevFromAbout.TabIndex = 68
        Me.labChPrevFromAbout.Text = "Previewing from" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "(seconds)"
        Me.labChPrevFromAbout.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'labChPrevFrom
        '
        Me.labChPrevFrom.BackColor = System.Drawing.Color.Transparent
        Me.labChPrevFrom.Location = New System.Drawing.Point(662, 50)
        Me.labChPrevFrom.Name = "labChPrevFrom"
        Me.labChPrevFrom.Size = New System.Drawing.Size(93, 15)
        Me.labChPrevFrom.TabIndex = 66
        Me.labChPrevFrom.Text = "00000.0000"
        Me.labChPrevFrom.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'labChPrevTo
        '
        Me.labChPrevTo.BackColor = System.Drawing.Color.Transparent
        Me.labChPrevTo.Location = New System.Drawing.Point(661, 87)
        Me.labChPrevTo.Name = "labChPrevTo"
        Me.labChPrevTo.Size = New System.Drawing.Size(93, 15)
        Me.labChPrevTo.TabIndex = 67
        Me.labChPrevTo.Text = "00000.0000"
        Me.labChPrevTo.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'scrPreviewLocation
        '
        Me.scrPreviewLocation.LargeChange = 1
        Me.scrPreviewLocation.Location = New System.Drawing.Point(167, 70)
        Me.scrPreviewLocation.Name = "scrPreviewLocation"
        Me.scrPreviewLocation.Size = New System.Drawing.Size(503, 12)
        Me.scrPreviewLocation.TabIndex = 62
        Me.scrPreviewLocation.Value = 50
        '
        'picSrcChR
        '
        Me.picSrcChR.BackColor = System.Drawing.Color.FromArgb(CType(CType(32, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.picSrcChR.BackgroundImage = CType(resources.GetObject("picSrcChR.BackgroundImage"), System.Drawing.Image)
        Me.picSrcChR.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.picSrcChR.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.picSrcChR.Location = New System.Drawing.Point(182, 79)
        Me.picSrcChR.Name = "picSrcChR"
        Me.picSrcChR.Size = New System.Drawing.Size(473, 49)
        Me.picSrcChR.TabIndex = 65
        Me.picSrcChR.TabStop = False
        '
        'picSrcChL
        '
        Me.picSrcChL.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(32, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.picSrcChL.BackgroundImage = CType(resources.GetObject("picSrcChL.BackgroundImage"), System.Drawing.Image)
        Me.picSrcChL.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.picSrcChL.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.picSrcChL.Location = New System.Drawing.Point(182, 21)
        Me.picSrcChL.Name = "picSrcChL"
        Me.picSrcChL.Size = New System.Drawing.Size(473, 49)
        Me.picSrcChL.TabIndex = 64
        Me.picSrcChL.TabStop = False
        '
        'chkBypass
        '
        Me.chkBypass.BackColor = System.Drawing.Color.Transparent
        Me.chkBypass.Location = New System.Drawing.Point(88, 114)
        Me.chkBypass.Name = "chkBypass"
        Me.chkBypass.Size = New System.Drawing.Size(65, 17)
        Me.chkBypass.TabIndex = 63
        Me.chkBypass.Text = "Bypass"
        Me.chkBypass.UseVisualStyleBackColor = False
        '
        'cmdPreviewStop
        '
        Me.cmdPreviewStop.BackColor = System.Drawing.Color.White
        Me.cmdPreviewStop.ForeColor = System.Drawing.Color.Black
        Me.cmdPreviewStop.Location = New System.Drawing.Point(69, 53)
        Me.cmdPreviewStop.Name = "cmdPreviewStop"
        Me.cmdPreviewStop.Size = New System.Drawing.Size(92, 23)
        Me.cmdPreviewStop.TabIndex = 61
        Me.cmdPreviewStop.Text = "[_]   STOP"
        Me.cmdPreviewStop.UseVisualStyleBackColor = False
        '
        'cmdPreviewPause
        '
        Me.cmdPreviewPause.BackColor = System.Drawing.Color.White
        Me.cmdPreviewPause.ForeColor = System.Drawing.Color.Black
        Me.cmdPreviewPause.Location = New System.Drawing.Point(69, 82)
        Me.cmdPreviewPause.Name = "cmdPreviewPause"
        Me.cmdPreviewPause.Size = New System.Drawing.Size(92, 23)
        Me.cmdPreviewPause.TabIndex = 60
        Me.cmdPreviewPause.Text = "| |   PAUSE"
        Me.cmdPreviewPause.UseVisualStyleBackColor = False
        '
        'cmdPreviewPlay
        '
        Me.cmdPreviewPlay.BackColor = System.Drawing.Color.White
        Me.cmdPreviewPlay.ForeColor = System.Drawing.Color.Black
        Me.cmdPreviewPlay.Location = New System.Drawing.Point(69, 24)
        Me.cmdPreviewPlay.Name = "cmdPreviewPlay"
        Me.cmdPreviewPlay.Size = New System.Drawing.Size(92, 23)
        Me.cmdPreviewPlay.TabIndex = 59
        Me.cmdPreviewPlay.Text = ">>   PLAY"
        Me.cmdPreviewPlay.UseVisualStyleBackColor = False
        '
        'fraHelpPanel
        '
        Me.fraHelpPanel.BackColor = System.Drawing.Color.Transparent
        Me.fraHelpPanel.Controls.Add(Me.labAdviceFooter)
        Me.fraHelpPanel.Controls.Add(Me.labAdviceBody)
        Me.fraHelpPanel.Controls.Add(Me.labAdviceHeader2)
        Me.fraHelpPanel.Controls.Add(Me.labAdviceHeader1)
        Me.fraHelpPanel.ForeColor = System.Drawing.Color.White
        Me.fraHelpPanel.Location = New System.Drawing.Point(796, 83)
        Me.fraHelpPanel.Name = "fraHelpPanel"
        Me.fraHelpPanel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraHelpPanel.Size = New System.Drawing.Size(366, 212)
        Me.fraHelpPanel.TabIndex = 64
        Me.fraHelpPanel.TabStop = False
        Me.fraHelpPanel.Text = "Interface advice panel"
        '
        'labAdviceFooter
        '
        Me.labAdviceFooter.BackColor = System.Drawing.Color.Transparent
        Me.labAdviceFooter.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labAdviceFooter.Location = New System.Drawing.Point(21, 181)
        Me.labAdviceFooter.Name = "labAdviceFooter"
        Me.labAdviceFooter.Size = New System.Drawing.Size(326, 20)
        Me.labAdviceFooter.TabIndex = 3
        Me.labAdviceFooter.Text = "Label4"
        Me.labAdviceFooter.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'labAdviceBody
        '
        Me.labAdviceBody.BackColor = System.Drawing.Color.Transparent
        Me.labAdviceBody.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labAdviceBody.Location = New System.Drawing.Point(16, 88)
        Me.labAdviceBody.Name = "labAdviceBody"
        Me.labAdviceBody.Size = New System.Drawing.Size(340, 84)
        Me.labAdviceBody.TabIndex = 2
        Me.labAdviceBody.Text = "Label3"
        Me.labAdviceBody.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'labAdviceHeader2
        '
        Me.labAdviceHeader2.BackColor = System.Drawing.Color.Transparent
        Me.labAdviceHeader2.Location = New System.Drawing.Point(20, 60)
        Me.labAdviceHeader2.Name = "labAdviceHeader2"
        Me.labAdviceHeader2.Size = New System.Drawing.Size(327, 13)
        Me.labAdviceHeader2.TabIndex = 1
        Me.labAdviceHeader2.Text = "Label2"
        Me.labAdviceHeader2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'labAdviceHeader1
        '
        Me.labAdviceHeader1.BackColor = System.Drawing.Color.Transparent
        Me.labAdviceHeader1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labAdviceHeader1.Location = New System.Drawing.Point(20, 28)
        Me.labAdviceHeader1.Name = "labAdviceHeader1"
        Me.labAdviceHeader1.Size = New System.Drawing.Size(327, 24)
        Me.labAdviceHeader1.TabIndex = 0
        Me.labAdviceHeader1.Text = "Label1"
        Me.labAdviceHeader1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'fraInterfaceTemplate
        '
        Me.fraInterfaceTemplate.BackColor = System.Drawing.Color.Transparent
        Me.fraInterfaceTemplate.Controls.Add(Me.labPreviewNote)
        Me.fraInterfaceTemplate.Controls.Add(Me.cmdGimbleType1)
        Me.fraInterfaceTemplate.Controls.Add(Me.cmdGimbleType2)
        Me.fraInterfaceTemplate.Controls.Add(Me.chkGimbleBypass)
        Me.fraInterfaceTemplate.Controls.Add(Me.cmdGimbleStop)
        Me.fraInterfaceTemplate.Controls.Add(Me.cmdGimblePause)
        Me.fraInterfaceTemplate.Controls.Add(Me.cmdGimblePlay)
        Me.fraInterfaceTemplate.Controls.Add(Me.labGimbleDbels)
        Me.fraInterfaceTemplate.Controls.Add(Me.labGimblePcent)
        Me.fraInterfaceTemplate.Controls.Add(Me.trkVerticalB)
        Me.fraInterfaceTemplate.Controls.Add(Me.trkVerticalA)
        Me.fraInterfaceTemplate.Controls.Add(Me.trkHorizontalB)
        Me.fraInterfaceTemplate.Controls.Add(Me.trkHorizontalA)
        Me.fraInterfaceTemplate.Controls.Add(Me.picGimble)
        Me.fraInterfaceTemplate.ForeColor = System.Drawing.Color.White
        Me.fraInterfaceTemplate.Location = New System.Drawing.Point(796, 301)
        Me.fraInterfaceTemplate.Name = "fraInterfaceTemplate"
        Me.fraInterfaceTemplate.Size = New System.Drawing.Size(366, 264)
        Me.fraInterfaceTemplate.TabIndex = 65
        Me.fraInterfaceTemplate.TabStop = False
        Me.fraInterfaceTemplate.Visible = False
        '
        'labPreviewNote
        '
        Me.labPreviewNote.BackColor = System.Drawing.Color.Transparent
        Me.labPreviewNote.Location = New System.Drawing.Point(23, 173)
        Me.labPreviewNote.Name = "labPreviewNote"
        Me.labPreviewNote.Size = New System.Drawing.Size(128, 72)
        Me.labPreviewNote.TabIndex = 80
        Me.labPreviewNote.Text = "If previewing sounds a bit phasey, move the slider a little - this synchronises t" & _
            "he mix. Saved output is always perfect anyhow!"
        Me.labPreviewNote.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmdGimbleType1
        '
        Me.cmdGimbleType1.BackColor = System.Drawing.Color.White
        Me.cmdGimbleType1.ForeColor = System.Drawing.Color.Black
        Me.cmdGimbleType1.Location = New System.Drawing.Point(34, 67)
        Me.cmdGimbleType1.Name = "cmdGimbleType1"
        Me.cmdGimbleType1.Size = New System.Drawing.Size(107, 23)
        Me.cmdGimbleType1.TabIndex = 79
        Me.cmdGimbleType1.Text = "Type I - Low"
        Me.cmdGimbleType1.UseVisualStyleBackColor = False
        '
        'cmdGimbleType2
        '
        Me.cmdGimbleType2.BackColor = System.Drawing.Color.White
        Me.cmdGimbleType2.ForeColor = System.Drawing.Color.Black
        Me.cmdGimbleType2.Location = New System.Drawing.Point(34, 38)
        Me.cmdGimbleType2.Name = "cmdGimbleType2"
        Me.cmdGimbleType2.Size = New System.Drawing.Size(107, 23)
        Me.cmdGimbleType2.TabIndex = 78
        Me.cmdGimbleType2.Text = "Type II - High"
        Me.cmdGimbleType2.UseVisualStyleBackColor = False
        '
        'chkGimbleBypass
        '
        Me.chkGimbleBypass.AutoSize = True
        Me.chkGimbleBypass.BackColor = System.Drawing.Color.Transparent
        Me.chkGimbleBypass.Location = New System.Drawing.Point(246, 213)
        Me.chkGimbleBypass.Name = "chkGimbleBypass"
        Me.chkGimbleBypass.Size = New System.Drawing.Size(89, 17)
        Me.chkGimbleBypass.TabIndex = 77
        Me.chkGimbleBypass.Text = "Bypass mode"
        Me.chkGimbleBypass.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.chkGimbleBypass.UseVisualStyleBackColor = False
        '
        'cmdGimbleStop
        '
        Me.cmdGimbleStop.BackColor = System.Drawing.Color.White
        Me.cmdGimbleStop.ForeColor = System.Drawing.Color.Black
        Me.cmdGimbleStop.Location = New System.Drawing.Point(228, 67)
        Me.cmdGimbleStop.Name = "cmdGimbleStop"
        Me.cmdGimbleStop.Size = New System.Drawing.Size(107, 23)
        Me.cmdGimbleStop.TabIndex = 76
        Me.cmdGimbleStop.Text = "[_]   STOP"
        Me.cmdGimbleStop.UseVisualStyleBackColor = False
        '
        'cmdGimblePause
        '
        Me.cmdGimblePause.BackColor = System.Drawing.Color.White
        Me.cmdGimblePause.ForeColor = System.Drawing.Color.Black
        Me.cmdGimblePause.Location = New System.Drawing.Point(228, 184)
        Me.cmdGimblePause.Name = "cmdGimblePause"
        Me.cmdGimblePause.Size = New System.Drawing.Size(107, 23)
        Me.cmdGimblePause.TabIndex = 75
        Me.cmdGimblePause.Text = "| |   PAUSE"
        Me.cmdGimblePause.UseVisualStyleBackColor = False
        '
        'cmdGimblePlay
        '
        Me.cmdGimblePlay.BackColor = System.Drawing.Color.White
        Me.cmdGimblePlay.ForeColor = System.Drawing.Color.Black
        Me.cmdGimblePlay.Location = New System.Drawing.Point(228, 38)
        Me.cmdGimblePlay.Name = "cmdGimblePlay"
        Me.cmdGimblePlay.Size = New System.Drawing.Size(107, 23)
        Me.cmdGimblePlay.TabIndex = 74
        Me.cmdGimblePlay.Text = ">>   PLAY"
        Me.cmdGimblePlay.UseVisualStyleBackColor = False
        '
        'labGimbleDbels
        '
        Me.labGimbleDbels.BackColor = System.Drawing.Color.Transparent
        Me.labGimbleDbels.ForeColor = System.Drawing.Color.Gray
        Me.labGimbleDbels.Location = New System.Drawing.Point(169, 132)
        Me.labGimbleDbels.Name = "labGimbleDbels"
        Me.labGimbleDbels.Size = New System.Drawing.Size(55, 16)
        Me.labGimbleDbels.TabIndex = 73
        Me.labGimbleDbels.Text = "-3.51dB"
        Me.labGimbleDbels.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'labGimblePcent
        '
        Me.labGimblePcent.BackColor = System.Drawing.Color.Transparent
        Me.labGimblePcent.ForeColor = System.Drawing.Color.Gray
        Me.labGimblePcent.Location = New System.Drawing.Point(161, 124)
        Me.labGimblePcent.Name = "labGimblePcent"
        Me.labGimblePcent.Size = New System.Drawing.Size(63, 16)
        Me.labGimblePcent.TabIndex = 72
        Me.labGimblePcent.Text = "66.67%"
        Me.labGimblePcent.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'trkVerticalB
        '
        Me.trkVerticalB.BackColor = System.Drawing.Color.White
        Me.trkVerticalB.LargeChange = 50
        Me.trkVerticalB.Location = New System.Drawing.Point(162, 38)
        Me.trkVerticalB.Maximum = 1000
        Me.trkVerticalB.Name = "trkVerticalB"
        Me.trkVerticalB.Orientation = System.Windows.Forms.Orientation.Vertical
        Me.trkVerticalB.Size = New System.Drawing.Size(45, 96)
        Me.trkVerticalB.TabIndex = 71
        Me.trkVerticalB.TickFrequency = 50
        Me.trkVerticalB.TickStyle = System.Windows.Forms.TickStyle.Both
        Me.trkVerticalB.Value = 666
        '
        'trkVerticalA
        '
        Me.trkVerticalA.BackColor = System.Drawing.Color.White
        Me.trkVerticalA.LargeChange = 50
        Me.trkVerticalA.Location = New System.Drawing.Point(162, 134)
        Me.trkVerticalA.Maximum = 0
        Me.trkVerticalA.Minimum = -1000
        Me.trkVerticalA.Name = "trkVerticalA"
        Me.trkVerticalA.Orientation = System.Windows.Forms.Orientation.Vertical
        Me.trkVerticalA.Size = New System.Drawing.Size(45, 96)
        Me.trkVerticalA.TabIndex = 70
        Me.trkVerticalA.TickFrequency = 50
        Me.trkVerticalA.TickStyle = System.Windows.Forms.TickStyle.Both
        Me.trkVerticalA.Value = -666
        '
        'trkHorizontalB
        '
        Me.trkHorizontalB.BackColor = System.Drawing.Color.White
        Me.trkHorizontalB.LargeChange = 50
        Me.trkHorizontalB.Location = New System.Drawing.Point(207, 112)
        Me.trkHorizontalB.Maximum = 1000
        Me.trkHorizontalB.Name = "trkHorizontalB"
        Me.trkHorizontalB.Size = New System.Drawing.Size(128, 45)
        Me.trkHorizontalB.TabIndex = 69
        Me.trkHorizontalB.TickFrequency = 50
        Me.trkHorizontalB.TickStyle = System.Windows.Forms.TickStyle.Both
        Me.trkHorizontalB.Value = 666
        '
        'trkHorizontalA
        '
        Me.trkHorizontalA.BackColor = System.Drawing.Color.White
        Me.trkHorizontalA.LargeChange = 50
        Me.trkHorizontalA.Location = New System.Drawing.Point(34, 112)
        Me.trkHorizontalA.Maximum = 0
        Me.trkHorizontalA.Minimum = -1000
        Me.trkHorizontalA.Name = "trkHorizontalA"
        Me.trkHorizontalA.Size = New System.Drawing.Size(128, 45)
        Me.trkHorizontalA.TabIndex = 68
        Me.trkHorizontalA.TickFrequency = 50
        Me.trkHorizontalA.TickStyle = System.Windows.Forms.TickStyle.Both
        Me.trkHorizontalA.Value = -666
        '
        'picGimble
        '
        Me.picGimble.BackColor = System.Drawing.Color.Transparent
        Me.picGimble.Image = CType(resources.GetObject("picGimble.Image"), System.Drawing.Image)
        Me.picGimble.Location = New System.Drawing.Point(19, 19)
        Me.picGimble.Name = "picGimble"
        Me.picGimble.Size = New System.Drawing.Size(328, 231)
        Me.picGimble.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.picGimble.TabIndex = 67
        Me.picGimble.TabStop = False
        '
        'picClickablePre
        '
        Me.picClickablePre.BackColor = System.Drawing.Color.Transparent
        Me.picClickablePre.BackgroundImage = CType(resources.GetObject("picClickablePre.BackgroundImage"), System.Drawing.Image)
        Me.picClickablePre.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.picClickablePre.Location = New System.Drawing.Point(820, 13)
        Me.picClickablePre.Name = "picClickablePre"
        Me.picClickablePre.Size = New System.Drawing.Size(320, 64)
        Me.picClickablePre.TabIndex = 66
        Me.picClickablePre.TabStop = False
        '
        'booUseNoisegate
        '
        '
        'picSpkOpen
        '
        Me.picSpkOpen.BackColor = System.Drawing.Color.Transparent
        Me.picSpkOpen.Image = CType(resources.GetObject("picSpkOpen.Image"), System.Drawing.Image)
        Me.picSpkOpen.Location = New System.Drawing.Point(748, 89)
        Me.picSpkOpen.Name = "picSpkOpen"
        Me.picSpkOpen.Size = New System.Drawing.Size(38, 29)
        Me.picSpkOpen.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.picSpkOpen.TabIndex = 69
        Me.picSpkOpen.TabStop = False
        '
        'picSpkSave
        '
        Me.picSpkSave.BackColor = System.Drawing.Color.Transparent
        Me.picSpkSave.Image = CType(resources.GetObject("picSpkSave.Image"), System.Drawing.Image)
        Me.picSpkSave.Location = New System.Drawing.Point(748, 536)
        Me.picSpkSave.Name = "picSpkSave"
        Me.picSpkSave.Size = New System.Drawing.Size(38, 29)
        Me.picSpkSave.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.picSpkSave.TabIndex = 70
        Me.picSpkSave.TabStop = False
        '
        'picHelp
        '
        Me.picHelp.BackColor = System.Drawing.Color.Transparent
        Me.picHelp.Image = CType(resources.GetObject("picHelp.Image"), System.Drawing.Image)
        Me.picHelp.Location = New System.Drawing.Point(1102, 571)
        Me.picHelp.Name = "picHelp"
        Me.picHelp.Size = New System.Drawing.Size(60, 60)
        Me.picHelp.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.picHelp.TabIndex = 72
        Me.picHelp.TabStop = False
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.BackgroundImage = CType(resources.GetObject("$this.BackgroundImage"), System.Drawing.Image)
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.ClientSize = New System.Drawing.Size(1174, 636)
        Me.Controls.Add(Me.picHelp)
        Me.Controls.Add(Me.picSpkSave)
        Me.Controls.Add(Me.picSpkOpen)
        Me.Controls.Add(Me.picClickablePre)
        Me.Controls.Add(Me.fraInterfaceTemplate)
        Me.Controls.Add(Me.fraHelpPanel)
        Me.Controls.Add(Me.fraIfaceReverb)
        Me.Controls.Add(Me.fraPreviewWindow)
        Me.Controls.Add(Me.fraIfaceDither)
        Me.Controls.Add(Me.fraIfaceClipper)
        Me.Controls.Add(Me.fraIfaceWarmth)
        Me.Controls.Add(Me.fraIfaceWidth)
        Me.Controls.Add(Me.fraIfaceNoise)
        Me.Controls.Add(Me.labFidelitySpecs)
        Me.Controls.Add(Me.fraChannelSelect)
        Me.Controls.Add(Me.prgFolderProcess)
        Me.Controls.Add(Me.picLogo)
        Me.Controls.Add(Me.labClickablePost)
        Me.Controls.Add(Me.fraIfaceRMS)
        Me.Controls.Add(Me.fraIfaceAmp)
        Me.Controls.Add(Me.cmdSaveFolder)
        Me.Controls.Add(Me.fraSrcRMS)
        Me.Controls.Add(Me.labSaveFolder)
        Me.Controls.Add(Me.cmdOpenFolder)
        Me.Controls.Add(Me.labOpenFolder)
        Me.Controls.Add(Me.fraFileMode)
        Me.Controls.Add(Me.fraInterfaceSelect)
        Me.Controls.Add(Me.fraSrcTime)
        Me.Controls.Add(Me.fraSrcBitChanRate)
        Me.Controls.Add(Me.fraDstBitdepth)
        Me.Controls.Add(Me.fraDstChannels)
        Me.Controls.Add(Me.prgFileProcess)
        Me.Controls.Add(Me.cmdProcess)
        Me.Controls.Add(Me.labSaveFileAs)
        Me.Controls.Add(Me.labOpenFile)
        Me.Controls.Add(Me.cmdSaveFileAs)
        Me.Controls.Add(Me.cmdOpenFile)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.fraIfaceLimit)
        Me.ForeColor = System.Drawing.Color.White
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.fraDstChannels.ResumeLayout(False)
        Me.fraDstChannels.PerformLayout()
        Me.fraDstBitdepth.ResumeLayout(False)
        Me.fraDstBitdepth.PerformLayout()
        Me.fraSrcBitChanRate.ResumeLayout(False)
        Me.fraSrcBitChanRate.PerformLayout()
        Me.fraSrcRMS.ResumeLayout(False)
        Me.fraSrcRMS.PerformLayout()
        CType(Me.picDetRmsRight, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picDetRmsLeft, System.ComponentModel.ISupportInitialize).EndInit()
        Me.fraSrcTime.ResumeLayout(False)
        Me.fraInterfaceSelect.ResumeLayout(False)
        Me.fraInterfaceSelect.PerformLayout()
        Me.fraFileMode.ResumeLayout(False)
        Me.fraFileMode.PerformLayout()
        CType(Me.picLogo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.fraChannelSelect.ResumeLayout(False)
        Me.fraChannelSelect.PerformLayout()
        Me.fraPreviewWindow.ResumeLayout(False)
        Me.fraPreviewWindow.PerformLayout()
        CType(Me.trkParam, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picSrcChR, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picSrcChL, System.ComponentModel.ISupportInitialize).EndInit()
        Me.fraHelpPanel.ResumeLayout(False)
        Me.fraInterfaceTemplate.ResumeLayout(False)
        Me.fraInterfaceTemplate.PerformLayout()
        CType(Me.trkVerticalB, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.trkVerticalA, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.trkHorizontalB, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.trkHorizontalA, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picGimble, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picClickablePre, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picSpkOpen, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picSpkSave, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picHelp, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
