' J3, J4, J7: the pending list, ticking all, and the submitted list; with the rules they rest on.
Public Class ListTests

    Private Shared Sub AddApplications()
        AddPage("S1", "is_fullplans", "s1p1.tif", "John", "Smith")
        AddPage("S1", "consolidated", "s1p2.tif", Nothing, Nothing)
        AddPage("S2", "is_buildingnotice", "s2p1.tif", "Jane", "Doe")
        AddPage("S3", "is_fullplans", "s3p1.tif", "Old", "Case")
        Execute("archive", "update archive set processed = -1, processedwhen = @p1, SAS_Status = 1, SAS_ToProcess = @p1 where serialnumber = 'S3'", New DateTime(2026, 12, 2, 9, 15, 0))
    End Sub

    ' The planning metadata: a householder form of two pages with applicant and site fields mapped.
    Friend Shared Sub AddPlanningMetadata()
        ' Form 1 has two pages, 10 and 11, carrying the values '2002' and '2012'. getTemplateType
        ' maps 2012 to this form's name, and the lookups below pass 2002.
        Execute("metadata", "insert into ApplicationForms values (1, 'Householder Application', 'resolution.xml', 'wrapper.xml', 'planning@localhost')")
        Execute("metadata", "insert into AppFormPages values (10, 1, '2002', '1'), (11, 1, '2012', '2')")
        Execute("metadata", "insert into XMLdocFields values (1, 'PersonFamilyName', 'Applicant')")
        ' All five fields sit on page 10, and only the surname row points at XMLdocFields entry 1.
        ' No field maps a forename, so the applicant shown under 1.3 is the title plus the
        ' surname.
        Execute("metadata", "insert into Fields (ID_AppFormPage, ID_XMLDocField, ScanImageFieldName, QuestionText, XMLElementName, XMLParentage) values " &
                "(10, NULL, 'app_title', 'Title', 'PersonTitle', 'Applicant'), (10, 1, 'app_surname', 'Surname', 'PersonFamilyName', 'Applicant'), " &
                "(10, NULL, 'loc_add1', 'Site', 'AddressLine1', 'SiteLocation'), (10, NULL, 'loc_add2', 'Town', 'AddressLine2', 'SiteLocation'), " &
                "(10, NULL, 'loc_postcode', 'Post code', 'PostCode', 'SiteLocation')")
    End Sub

    ''' <summary>
    ''' Gives the data values of one grid column, top to bottom. Rows.Count includes header row 0,
    ''' so with three grid rows Range(1, 2) reads rows 1 and 2.
    ''' </summary>
    Private Shared Function Column(ByVal grid As C1.Win.C1FlexGrid.C1FlexGrid, ByVal col As Integer) As List(Of Object)
        Return Enumerable.Range(1, grid.Rows.Count - 1).Select(Function(r) grid.Rows(r)(col)).ToList()
    End Function

    <Fact>
    Public Sub DisplayListsPendingApplications()
        NewSetup("1.2")
        AddApplications()
        Using objForm As GUI.mainform = ShowMainForm()
            objForm.BtnDisplay.PerformClick()
            Dim objGrid = objForm.DataGrid1
            ' The three rows are the header, S1 and S2: S3 is processed, and S1's two pages make a
            ' single row.
            Assert.Equal(3, objGrid.Rows.Count)
            Assert.Equal("Process ?", objGrid.Rows(0)(1))
            Assert.Equal({True, True}, Column(objGrid, 1).Cast(Of Boolean)())
            Assert.Equal({"S1", "S2"}, Column(objGrid, 2).Cast(Of String)())
            Assert.Equal({"Full Plans Submission", "Building Notice"}, Column(objGrid, 3).Cast(Of String)())
            Assert.Equal({"John Smith", "Jane Doe"}, Column(objGrid, 4).Cast(Of String)())
            Assert.Equal("1 High St Town AB1 2CD", objGrid.Rows(1)(5))
            Assert.Equal("Rear extension ", objGrid.Rows(1)(6))
            ' objGrid(7, 0) is the DataGridView cell indexer, which takes the column first. Its
            ' row 0 is grid row 1, because the grid keeps no header row of its own. FormattedValue
            ' applies the cell's style format, giving day-month-year and 24-hour time.
            Assert.Equal("01-12-2026 10:30", objGrid(7, 0).FormattedValue)
            Assert.Equal({2L, 1L}, Column(objGrid, 8).Cast(Of Long)())
            ' Counts applications (2), not pending pages (3).
            Assert.Equal("2", objForm.lblRecordstoProcessVal.Text)
            Assert.True(objForm.BtnProcess.Enabled)
            Assert.Equal("", ErrorLog())
        End Using
    End Sub

    <Fact>
    Public Sub DisplayUnderVersion13LooksUpApplicantAndLocation()
        ' Under 1.3 the type name, applicant and site come from the metadata. The title set here
        ' joins the surname, and the first address line leads the site text.
        NewSetup("1.3")
        AddPlanningMetadata()
        AddPage("P1", "is_HouseholderApplication", "p1.tif", "Ann", "Lee")
        Execute("archive", "update archive set app_title = 'Mrs', loc_add1 = '5 Mill Lane'")
        Using objForm As GUI.mainform = ShowMainForm()
            objForm.BtnDisplay.PerformClick()
            Assert.Equal("P1", objForm.DataGrid1.Rows(1)(2))
            Assert.Equal("Householder Application", objForm.DataGrid1.Rows(1)(3))
            Assert.Equal("Mrs Lee", objForm.DataGrid1.Rows(1)(4))
            Assert.Equal("5 Mill Lane Town AB1 2CD", objForm.DataGrid1.Rows(1)(5))
        End Using
    End Sub

    <Fact>
    Public Sub LookupOfMissingApplicationGivesEmptyTextAndClosesDatabase()
        NewSetup("1.3")
        AddPlanningMetadata()
        ' Both objects are held As Object, so the calls below bind late. A serial with no archive
        ' rows must give empty text, and no handle on the archive file may remain once the
        ' metadata connection closes.
        Dim objMetadata As Object = New GUI.Common().MakeMetaDataConnection()
        Dim objFunctions As Object = New GUI.functions
        Assert.Equal("", objFunctions.getapplicantInfo("2002", "none", ConnectionString("archive"), objMetadata))
        Assert.Equal("", objFunctions.getLocationInfo("2002", "none", ConnectionString("archive"), objMetadata))
        objMetadata.Close()
        Assert.Equal(0, OpenFiles("archive"))
    End Sub

    <Fact>
    Public Sub DisplayReportsMissingOrWrongDatabase()
        NewSetup("1.2")
        Using objForm As GUI.mainform = ShowMainForm()
            ' A missing file is reported by name. The log is then deleted, so the next check sees
            ' only the second message.
            objForm.txtDBlocation.Text = Path("none.mdb")
            objForm.BtnDisplay.PerformClick()
            Assert.Contains("Database " & Path("none.mdb") & " does not exist", ErrorLog())
            IO.File.Delete(Path("Error.Log"))

            ' This database exists and has an archive table, but with only some of its columns.
            ' The ADOX column check therefore throws, and the list is reported as being in the
            ' wrong format and stays hidden.
            Execute("other", "create table archive (recordid integer, serialnumber text, templateid text, imagereference text, created datetime, processed integer)")
            objForm.txtDBlocation.Text = Path("other.mdb")
            objForm.BtnDisplay.PerformClick()
            Assert.Contains("Database is not in correct format", ErrorLog())
            Assert.False(objForm.DataGrid1.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub SelectAllAndDeselectAllFlipEveryTick()
        NewSetup("1.2")
        AddApplications()
        Using objForm As GUI.mainform = ShowMainForm()
            objForm.BtnDisplay.PerformClick()
            ' Displaying ticks every row, so the button first offers to clear the ticks. Each
            ' click flips both its caption and every tick.
            Assert.Equal("Deselect All", objForm.BtnSelect.Text)
            objForm.BtnSelect.PerformClick()
            Assert.Equal("Select All", objForm.BtnSelect.Text)
            Assert.Equal({False, False}, Column(objForm.DataGrid1, 1).Cast(Of Boolean)())
            objForm.BtnSelect.PerformClick()
            Assert.Equal("Deselect All", objForm.BtnSelect.Text)
            Assert.Equal({True, True}, Column(objForm.DataGrid1, 1).Cast(Of Boolean)())
        End Using
    End Sub

    <Fact>
    Public Sub SubmittedAppsListsProcessedApplications()
        NewSetup("1.2")
        AddApplications()
        Using objForm As GUI.mainform = ShowMainForm()
            objForm.BtnSubmittedApps.PerformClick()
            ' DataGrid2 has no tick column, so the serial is in column 1 rather than 2. Its two
            ' rows are the header and S3.
            Dim objGrid = objForm.DataGrid2
            Assert.True(objGrid.Visible)
            Assert.False(objForm.BtnProcess.Enabled)
            Assert.Equal(2, objGrid.Rows.Count)
            Assert.Equal("S3", objGrid.Rows(1)(1))
            Assert.Equal("Full Plans Submission", objGrid.Rows(1)(2))
            ' Columns 6 and 9 both show the one time bound to @p1 when S3 was marked processed.
            Assert.Equal("02-12-2026 09:15", objGrid(6, 0).FormattedValue)
            Assert.Equal(1L, objGrid.Rows(1)(7))
            Assert.Equal(1L, objGrid.Rows(1)(8))
            Assert.Equal("02-12-2026 09:15", objGrid(9, 0).FormattedValue)
            Assert.Equal("1", objForm.lblRecordstoProcessVal.Text)
        End Using
    End Sub

    <Fact>
    Public Sub TemplateTypeNamesComeFromBarcodesOrMetadata()
        NewSetup("1.3")
        AddPlanningMetadata()
        Dim objFunctions As New GUI.functions
        ' Numbers 1001 to 1004 and 10001 have fixed names. 2012 is found in the metadata's form
        ' pages, and an unknown number gives Nothing.
        Assert.Equal("Full Plans Submission", objFunctions.getTemplateType("1001"))
        Assert.Equal("Building Notice", objFunctions.getTemplateType("1002"))
        Assert.Equal("Regularisation Certificate", objFunctions.getTemplateType("1003"))
        Assert.Equal("Replacement Doors and Windows", objFunctions.getTemplateType("1004"))
        Assert.Equal("Planning Application", objFunctions.getTemplateType("10001"))
        Assert.Equal("Householder Application", objFunctions.getTemplateType("2012"))
        Assert.Null(objFunctions.getTemplateType("9999"))
    End Sub

    <Fact>
    Public Sub PopulateTemplateIDsTakesFirstFlagAndOnlyUnknownRows()
        NewSetup("1.2")
        AddPage("A", "is_buildingnotice", "a.tif", "A", "A")
        AddPage("B", "is_regularisationCert", "b.tif", "B", "B")
        AddPage("C", "is_replacementDandW", "c.tif", "C", "C")
        ' A carries two flags and gets 1001, so full plans is taken ahead of building notice. B
        ' already has 1004 and keeps it despite its regularisation flag, because only rows without
        ' a known template are filled. C's replacement flag gives 1004.
        Execute("archive", "update archive set is_fullplans = -1 where serialnumber = 'A'")
        Execute("archive", "update archive set templateid = '1004' where serialnumber = 'B'")
        Assert.True(New GUI.functions().PopulateTemplateIDs(ConnectionString("archive")))
        Dim objIds = Query("archive", "select templateid from archive order by serialnumber").Rows.Cast(Of Data.DataRow)().Select(Function(r) r(0)).ToArray()
        Assert.Equal({"1001", "1004", "1004"}, objIds)

        ' The version changes without a new setup, so A to C stay. Under 1.3, D's planning flag
        ' wins over its householder flag and gives 2001.
        SetSettings("Capture.Version", "1.3")
        AddPage("D", "is_HouseholderApplication", "d.tif", "D", "D")
        Execute("archive", "update archive set is_PlanningApplication = -1 where serialnumber = 'D'")
        Assert.True(New GUI.functions().PopulateTemplateIDs(ConnectionString("archive")))
        Assert.Equal("2001", Query("archive", "select templateid from archive where serialnumber = 'D'").Rows(0)(0))
    End Sub
End Class
