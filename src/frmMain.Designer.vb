<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents cmdOpenFile As System.Windows.Forms.Button
    Friend WithEvents cmdSaveFileAs As System.Windows.Forms.Button
    Friend WithEvents labOpenFile As System.Windows.Forms.Label
    Friend WithEvents labSaveFileAs As System.Windows.Forms.Label
    Friend WithEvents cmdProcess As System.Windows.Forms.Button
    Friend WithEvents prgFileProcess As System.Windows.Forms.ProgressBar
    Friend WithEvents fraDstChannels As System.Windows.Forms.GroupBox
    Friend WithEvents radOutCh2 As System.Windows.Forms.RadioButton
    Friend WithEvents radOutCh1 As System.Windows.Forms.RadioButton
    Friend WithEvents fraDstBitdepth As System.Windows.Forms.GroupBox
    Friend WithEvents radOutBit08 As System.Windows.Forms.RadioButton
    Friend WithEvents radOutBit32 As System.Windows.Forms.RadioButton
    Friend WithEvents radOutBit24 As System.Windows.Forms.RadioButton
    Friend WithEvents radOutBit16 As System.Windows.Forms.RadioButton
    Friend WithEvents radOutBit08dither As System.Windows.Forms.RadioButton
    Friend WithEvents fraSrcBitChanRate As System.Windows.Forms.GroupBox
    Friend WithEvents fraSrcRMS As System.Windows.Forms.GroupBox
    Friend WithEvents fraSrcTime As System.Windows.Forms.GroupBox
    Friend WithEvents labDetRmsLeft As System.Windows.Forms.Label
    Friend WithEvents labDetLength As System.Windows.Forms.Label
    Friend WithEvents fraInterfaceSelect As System.Windows.Forms.GroupBox
    Friend WithEvents fraIfaceLimit As System.Windows.Forms.GroupBox
    Friend WithEvents fraFileMode As System.Windows.Forms.GroupBox
    Friend WithEvents radFileSingle As System.Windows.Forms.RadioButton
    Friend WithEvents radFileBatch As System.Windows.Forms.RadioButton
    Friend WithEvents cmdOpenFolder As System.Windows.Forms.Button
    Friend WithEvents cmdSaveFolder As System.Windows.Forms.Button
    Friend WithEvents labOpenFolder As System.Windows.Forms.Label
    Friend WithEvents labSaveFolder As System.Windows.Forms.Label
    Friend WithEvents radOutBitSrc As System.Windows.Forms.RadioButton
    Friend WithEvents radOutChSrc As System.Windows.Forms.RadioButton
    Friend WithEvents chkBatchSubs As System.Windows.Forms.CheckBox
    Friend WithEvents prgScanRmsLeft As System.Windows.Forms.ProgressBar
    Friend WithEvents labDetBitdepth As System.Windows.Forms.Label
    Friend WithEvents labDetChannels As System.Windows.Forms.Label
    Friend WithEvents fraIfaceAmp As System.Windows.Forms.GroupBox
    Friend WithEvents fraIfaceRMS As System.Windows.Forms.GroupBox
    Friend WithEvents labDetRate As System.Windows.Forms.Label
    Friend WithEvents picDetRmsLeft As System.Windows.Forms.PictureBox
    Friend WithEvents labDetRmsPosLeft As System.Windows.Forms.Label
    Friend WithEvents labClickablePost As System.Windows.Forms.LinkLabel
    Friend WithEvents picLogo As System.Windows.Forms.PictureBox
    Friend WithEvents labDetRmsPosRight As System.Windows.Forms.Label
    Friend WithEvents labDetRmsRight As System.Windows.Forms.Label
    Friend WithEvents picDetRmsRight As System.Windows.Forms.PictureBox
    Friend WithEvents prgScanRmsRight As System.Windows.Forms.ProgressBar
    Friend WithEvents prgFolderProcess As System.Windows.Forms.ProgressBar
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents fraChannelSelect As System.Windows.Forms.GroupBox
    Friend WithEvents radChanSelectR As System.Windows.Forms.RadioButton
    Friend WithEvents radChanSelectX As System.Windows.Forms.RadioButton
    Friend WithEvents radChanSelectL As System.Windows.Forms.RadioButton
    Friend WithEvents radInterfaceReverb As System.Windows.Forms.RadioButton
    Friend WithEvents radInterfaceExpander As System.Windows.Forms.RadioButton
    Friend WithEvents radInterfaceWidth As System.Windows.Forms.RadioButton
    Friend WithEvents radInterfaceTapeSim As System.Windows.Forms.RadioButton
    Friend WithEvents radInterfaceClipper As System.Windows.Forms.RadioButton
    Friend WithEvents radInterfaceRMS As System.Windows.Forms.RadioButton
    Friend WithEvents radInterfaceAmp As System.Windows.Forms.RadioButton
    Friend WithEvents radInterfaceLimiter As System.Windows.Forms.RadioButton
    Friend WithEvents labIfaceDescribeGood As System.Windows.Forms.Label
    Friend WithEvents labIfaceDescribeBad As System.Windows.Forms.Label
    Friend WithEvents labFidelitySpecs As System.Windows.Forms.Label
    Friend WithEvents fraIfaceNoise As System.Windows.Forms.GroupBox
    Friend WithEvents fraIfaceWarmth As System.Windows.Forms.GroupBox
    Friend WithEvents fraIfaceWidth As System.Windows.Forms.GroupBox
    Friend WithEvents fraIfaceReverb As System.Windows.Forms.GroupBox
    Friend WithEvents fraIfaceClipper As System.Windows.Forms.GroupBox
    Friend WithEvents radInterfaceDither As System.Windows.Forms.RadioButton
    Friend WithEvents fraIfaceDither As System.Windows.Forms.GroupBox
    Friend WithEvents fraPreviewWindow As System.Windows.Forms.GroupBox
    Friend WithEvents labChPrevFrom As System.Windows.Forms.Label
    Friend WithEvents labChPrevTo As System.Windows.Forms.Label
    Friend WithEvents scrPreviewLocation As System.Windows.Forms.HScrollBar
    Friend WithEvents picSrcChR As System.Windows.Forms.PictureBox
    Friend WithEvents picSrcChL As System.Windows.Forms.PictureBox
    Friend WithEvents chkBypass As System.Windows.Forms.CheckBox
    Friend WithEvents cmdPreviewStop As System.Windows.Forms.Button
    Friend WithEvents cmdPreviewPause As System.Windows.Forms.Button
    Friend WithEvents cmdPreviewPlay As System.Windows.Forms.Button
    Friend WithEvents labChPrevToAbout As System.Windows.Forms.Label
    Friend WithEvents labChPrevFromAbout As System.Windows.Forms.Label
    Friend WithEvents fraHelpPanel As System.Windows.Forms.GroupBox
    Friend WithEvents labAdviceFooter As System.Windows.Forms.Label
    Friend WithEvents labAdviceBody As System.Windows.Forms.Label
    Friend WithEvents labAdviceHeader2 As System.Windows.Forms.Label
    Friend WithEvents labAdviceHeader1 As System.Windows.Forms.Label
    Friend WithEvents trkParam As System.Windows.Forms.TrackBar
    Friend WithEvents labEffParamDb As System.Windows.Forms.Label
    Friend WithEvents labEffParamPcent As System.Windows.Forms.Label
    Friend WithEvents fraInterfaceTemplate As System.Windows.Forms.GroupBox
    Friend WithEvents picGimble As System.Windows.Forms.PictureBox
    Friend WithEvents trkVerticalB As System.Windows.Forms.TrackBar
    Friend WithEvents trkVerticalA As System.Windows.Forms.TrackBar
    Friend WithEvents trkHorizontalB As System.Windows.Forms.TrackBar
    Friend WithEvents trkHorizontalA As System.Windows.Forms.TrackBar
    Friend WithEvents labGimblePcent As System.Windows.Forms.Label
    Friend WithEvents labGimbleDbels As System.Windows.Forms.Label
    Friend WithEvents chkGimbleBypass As System.Windows.Forms.CheckBox
    Friend WithEvents cmdGimbleStop As System.Windows.Forms.Button
    Friend WithEvents cmdGimblePause As System.Windows.Forms.Button
    Friend WithEvents cmdGimblePlay As System.Windows.Forms.Button
    Friend WithEvents cmdGimbleType1 As System.Windows.Forms.Button
    Friend WithEvents cmdGimbleType2 As System.Windows.Forms.Button
    Friend WithEvents labPreviewNote As System.Windows.Forms.Label
    Friend WithEvents picClickablePre As System.Windows.Forms.PictureBox
    Friend WithEvents booUseNoisegate As System.Windows.Forms.Timer
    Friend WithEvents picSpkOpen As System.Windows.Forms.PictureBox
    Friend WithEvents picSpkSave As System.Windows.Forms.PictureBox
    Friend WithEvents picHelp As System.Windows.Forms.PictureBox

End Class
