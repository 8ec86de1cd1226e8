Namespace My
    ' Starts VB's WindowsForms application model with mainform as its main window.
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.GUI.mainform
        End Sub
    End Class
End Namespace
