Namespace My
    ' Starts VB's WindowsForms application model with mainform as its main window.
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.GUI.mainform
            AddHandler System.Windows.Forms.Application.Idle, AddressOf EndWhenNoFormIsOpen
        End Sub

        ' Under Mono, Application.Exit from a modal dialog ends only the dialog's loop, so the main loop ends here.
        Private Sub EndWhenNoFormIsOpen(ByVal sender As Object, ByVal e As System.EventArgs)
            If System.Windows.Forms.Application.OpenForms.Count = 0 Then
                Me.ApplicationContext.MainForm = Nothing
                System.Windows.Forms.Application.ExitThread()
            End If
        End Sub
    End Class
End Namespace
