' J1, J2, J9, J10: the main window's start, the database choice, leaving, and error reports.
Public Class MainWindowTests

    <Fact>
    Public Sub StartShowsTitleAndLabelsFromSettings()
        NewSetup("1.2")
        ' The title joins the Department and RegisteredUser settings, with the word Department
        ' added. ChooseDataBase true shows the editable path and its button in place of the fixed
        ' label.
        SetSettings("Capture.Department", "Planning", "Capture.RegisteredUser", "Front Desk", "Capture.AppConfigDate", "01-02-2026", "Capture.ChooseDataBase", "true")
        Using objForm As GUI.mainform = ShowMainForm()
            Assert.Equal("Capture System - Planning Department - Front Desk", objForm.Text)
            Assert.Equal("App Config : 01-02-2026", objForm.lblAppConfigDate.Text)
            Assert.EndsWith("(1.2)", objForm.lblVersion.Text)
            Assert.StartsWith("Code Version ", objForm.lblVersion.Text)
            Assert.Equal(Path("archive.mdb"), objForm.txtDBlocation.Text)
            Assert.True(objForm.txtDBlocation.Visible)
            Assert.True(objForm.BtnChooseDB.Visible)
            Assert.False(objForm.lblDBlocation.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub FixedDatabaseShowsAsLabel()
        NewSetup("1.2")
        ' Upper-case FALSE is still read as false, so the path shows as a plain label.
        SetSettings("Capture.ChooseDataBase", "FALSE")
        Using objForm As GUI.mainform = ShowMainForm()
            Assert.True(objForm.lblDBlocation.Visible)
            Assert.Equal(Path("archive.mdb"), objForm.lblDBlocation.Text)
            Assert.False(objForm.txtDBlocation.Visible)
            Assert.False(objForm.BtnChooseDB.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub MissingSettingReportsErrorInitialising()
        NewSetup("1.2")
        ' With Department removed, the title stays at its bare start and the failure is logged
        ' rather than thrown.
        SetSettings("Capture.Department", Nothing)
        Using objForm As GUI.mainform = ShowMainForm()
            Assert.Equal("Capture System", objForm.Text)
            Assert.Contains("Error initialising", ErrorLog())
        End Using
    End Sub

    Private Function DriveFileDialog(ByVal fileName As String) As String
        Using objForm As GUI.mainform = ShowMainForm()
            ' The handler is queued before the click, because the modal open dialog holds the
            ' click until it closes. The dialog is taken as the last open form. The name is typed
            ' into its visible editable combo box and Open is pressed, or Cancel is pressed when
            ' no name is given.
            OnNextTick(Sub()
                           Dim objDialog As Form = Application.OpenForms.Cast(Of Form)().Last()
                           Dim objButtons = AllControls(objDialog).OfType(Of Button)()
                           If fileName Is Nothing Then
                               objButtons.First(Function(b) b.Text.Contains("Cancel")).PerformClick()
                           Else
                               AllControls(objDialog).OfType(Of ComboBox)().First(Function(c) c.Visible AndAlso c.DropDownStyle = ComboBoxStyle.DropDown).Text = fileName
                               objButtons.First(Function(b) b.Text.Contains("Open")).PerformClick()
                           End If
                       End Sub)
            objForm.BtnChooseDB.PerformClick()
            Return objForm.txtDBlocation.Text
        End Using
    End Function

    <Fact>
    Public Sub ChosenDatabaseFillsLocation()
        NewSetup("1.2")
        Dim strChosen As String = Path("other.mdb")
        ' The chosen file must exist for the dialog to accept it. Empty content is enough, since
        ' only the returned path is checked.
        IO.File.WriteAllText(strChosen, "")
        Assert.Equal(strChosen, DriveFileDialog(strChosen))
    End Sub

    <Fact>
    Public Sub CancelledChoiceLeavesLocation()
        NewSetup("1.2")
        Assert.Equal(Path("archive.mdb"), DriveFileDialog(Nothing))
    End Sub

    <Fact>
    Public Sub ExitClosesTheWindow()
        NewSetup("1.2")
        Dim objForm As GUI.mainform = ShowMainForm()
        objForm.btnExit.PerformClick()
        ' DoEvents lets the pending close run before the window is checked.
        Application.DoEvents()
        Assert.False(objForm.Visible)
        Assert.DoesNotContain(objForm, Application.OpenForms.Cast(Of Form)())
    End Sub

    <Fact>
    Public Sub ErrorShowsDialogAndIsLogged()
        NewSetup("1.2")
        ' Verbose makes detailedError show the DisplayError dialog as well as logging. The queued
        ' handler reads the dialog's labels and dismisses it, and the setting is put back
        ' afterwards.
        SetSettings("Resolution.Verbose", "True")
        Dim strWhere As String = Nothing, strMessage As String = Nothing
        OnNextTick(Sub()
                       Dim objDialog As GUI.DisplayError = Application.OpenForms.OfType(Of GUI.DisplayError)().Single()
                       strWhere = objDialog.LblWhereErrorOccured.Text
                       strMessage = objDialog.LblDetailedErrorMsg.Text
                       objDialog.Button1.PerformClick()
                   End Sub)
        GUI.ResolutionError.detailedError("Disk is full", "Saving package")
        SetSettings("Resolution.Verbose", "False")
        Assert.Equal("Saving package", strWhere)
        Assert.Equal("Disk is full", strMessage)
        ' The log must parse as XML rooted at a Capture element that holds both the message and
        ' the place.
        Dim objLog As New Xml.XmlDocument
        objLog.LoadXml(ErrorLog())
        Assert.Equal("Capture", objLog.DocumentElement.Name)
        Assert.Contains("Disk is full", objLog.DocumentElement.InnerText)
        Assert.Contains("Saving package", objLog.DocumentElement.InnerText)
    End Sub

    <Fact>
    Public Sub ErrorLogInMissingFolderIsNotTakenAsWritten()
        ' A random folder name under the temp path does not exist, so the log object is invalid
        ' and a write reports failure instead of throwing.
        Dim objLog As New GUI.RSObject("Error", IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N")), "General")
        Assert.Equal(GUI.RSObject.ClassStatus.STATUS_INVALID, objLog.Status)
        Assert.False(objLog.WriteError("Disk is full"))
    End Sub
End Class
