Partial Public Class frmSentiStrengthMain
    Inherits System.Windows.Forms.Form

End Class
