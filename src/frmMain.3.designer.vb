Partial Public NotInheritable Class frmMain
    Inherits System.Windows.Forms.Form

End Class
