Partial Public Class RSUserControl
    Inherits System.Windows.Forms.UserControl

End Class
