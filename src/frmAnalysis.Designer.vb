<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAnalysis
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.prgAnalysisA = New System.Windows.Forms.ProgressBar
        Me.prgAnalysisB = New System.Windows.Forms.ProgressBar
        Me.prgAnalysisC = New System.Windows.Forms.ProgressBar
        Me.SuspendLayout()
        '
        'prgAnalysisA
        '
        Me.prgAnalysisA.Location = New System.Drawing.Point(12, 12)
        Me.prgAnalysisA.Name = "prgAnalysisA"
        Me.prgAnalysisA.Size = New System.Drawing.Size(360, 16)
        Me.prgAnalysisA.TabIndex = 0
        '
        'prgAnalysisB
        '
        Me.prgAnalysisB.Location = New System.Drawing.Point(12, 36)
        Me.prgAnalysisB.Name = "prgAnalysisB"
        Me.prgAnalysisB.Size = New System.Drawing.Size(360, 16)
        Me.prgAnalysisB.TabIndex = 1
        '
        'prgAnalysisC
        '
        Me.prgAnalysisC.Location = New System.Drawing.Point(12, 60)
        Me.prgAnalysisC.Name = "prgAnalysisC"
        Me.prgAnalysisC.Size = New System.Drawing.Size(360, 16)
        Me.prgAnalysisC.TabIndex = 2
        '
        'frmAnalysis
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(384, 88)
        Me.Controls.Add(Me.prgAnalysisC)
        Me.Controls.Add(Me.prgAnalysisB)
        Me.Controls.Add(Me.prgAnalysisA)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAnalysis"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Building the preview..."
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents prgAnalysisA As System.Windows.Forms.ProgressBar
    Friend WithEvents prgAnalysisB As System.Windows.Forms.ProgressBar
    Friend WithEvents prgAnalysisC As System.Windows.Forms.ProgressBar

End Class
