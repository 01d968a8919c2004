Partial Public Class dv2kerio
    Inherits System.Windows.Forms.Form

End Class
