''' <summary>
''' The purchase window, opened from frmMain's promo picture. Billing is not part of this build,
''' so it is a plain form.
''' </summary>
Partial Public NotInheritable Class frmWaveRider
    Inherits System.Windows.Forms.Form

End Class
