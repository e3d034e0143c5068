''' <summary>
''' Shown while the preview renders are built (frmMain.buildGenerics); its three bars follow
''' the effect render, the plain copy and the mix.
''' </summary>
Partial Public NotInheritable Class frmAnalysis
    Inherits System.Windows.Forms.Form

End Class
