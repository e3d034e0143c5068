''' <summary>
''' The details window, opened from frmMain's labClickablePost link.
''' </summary>
Partial Public NotInheritable Class frmAbout
    Inherits System.Windows.Forms.Form

End Class
