Partial Public Class RSForm
    Inherits System.Windows.Forms.Form

End Class
