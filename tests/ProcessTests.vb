' J5, J6, J8: processing the ticked applications under both versions, and the Scanning button;
' with the rules they rest on.
Public Class ProcessTests

    ''' <summary>
    ''' S1 gets two pages, the first with a space in its image name, and S2 gets one; after Display
    ''' the grid holds one application per row from index 1, with the tick in column 1 and the
    ''' serial in column 2, and clearing row 2's tick leaves S2 out.
    ''' </summary>
    Private Shared Function ShowPendingList() As GUI.mainform
        AddPage("S1", "is_fullplans", "s1 p1.tif", "John", "Smith")
        AddPage("S1", "consolidated", "s1p2.tif", Nothing, Nothing)
        AddPage("S2", "is_buildingnotice", "s2p1.tif", "Jane", "Doe")
        Dim objForm As GUI.mainform = ShowMainForm()
        objForm.BtnDisplay.PerformClick()
        objForm.DataGrid1.Rows(2)(1) = False
        Return objForm
    End Function

    ''' <summary>
    ''' The status columns of every row of one serial, read straight from archive.mdb.
    ''' </summary>
    Private Shared Function Processed(ByVal serial As String) As Data.DataTable
        Return Query("archive", "select processed, processedwhen, SAS_Status, SAS_ToProcess, cabfilename from archive where serialnumber = @p1", serial)
    End Function

    <Fact>
    Public Sub ProcessUnderVersion12MailsPackageAndMarksRows()
        NewSetup("1.2")
        Using objSchemas As New SchemaFiles, objMail As New MailReceiver
            ' Copies the program's own schema files in, unlike the small templates used in
            ' PlanningTests.
            objSchemas.AddProgramSchemas()
            Using objForm As GUI.mainform = ShowPendingList()
                objForm.BtnProcess.PerformClick()
                ' S1 counts as processed and the unticked S2 as not processed, and only S2 is left
                ' in the list.
                Assert.Equal("1", objForm.LblProcessedVal.Text)
                Assert.Equal("1", objForm.LblNotProcessedVal.Text)
                Assert.Equal({"S2"}, Enumerable.Range(1, objForm.DataGrid1.Rows.Count - 1).Select(Function(r) objForm.DataGrid1.Rows(r)(2)))
            End Using

            Dim strMail As String = objMail.Messages.Single()
            ' The subject is the braced package name, which ends in the serial number.
            Assert.Contains("Subject: {BC01-999-S1}", strMail)
            Assert.Contains("To: <submissions@localhost>", strMail)
            ' One CAB per page, with the space kept in its name, plus the package XML named after
            ' the subject.
            For Each strName As String In {"s1 p1.CAB", "s1p2.CAB", "{BC01-999-S1}.XML"}
                Assert.Contains("filename=""" & strName & """", strMail)
            Next
            ' Each page's CAB is written beside its image in the documents folder.
            Assert.Equal("MSCF", IO.File.ReadAllText(Path("documents/s1 p1.CAB")).Substring(0, 4))

            Dim objXml As New Xml.XmlDocument
            ' Under 1.2 the package XML goes to generatedoutput/<serial>/ and is named like the
            ' subject.
            objXml.Load(Path("documents/generatedoutput/S1/{BC01-999-S1}.XML"))
            ' Details holds APP_FORENAME and loc_postcode with the values AddPage stored for S1.
            Assert.Equal("John", objXml.SelectSingleNode("/*/Details/APP_FORENAME").InnerText)
            Assert.Equal("AB1 2CD", objXml.SelectSingleNode("/*/Details/loc_postcode").InnerText)
            Dim objDocuments As Xml.XmlNodeList = objXml.SelectNodes("/*/Document")
            ' One Document element per page, in recordid order, each naming its image and its CAB.
            Assert.Equal({"s1 p1.tif", "s1p2.tif"}, objDocuments.Cast(Of Xml.XmlNode)().Select(Function(d) d("FileName").InnerText))
            Assert.Equal({"s1 p1.CAB", "s1p2.CAB"}, objDocuments.Cast(Of Xml.XmlNode)().Select(Function(d) d("CABFilename").InnerText))
            Assert.Equal("page", objDocuments(0)("Description").InnerText)

            ' Every row of a sent application is marked processed (-1) with a time, while the
            ' unticked S2 stays at 0.
            Assert.All(Processed("S1").Rows.Cast(Of Data.DataRow)(), Sub(r)
                                                                        Assert.Equal(-1L, r("processed"))
                                                                        Assert.IsType(Of DateTime)(r("processedwhen"))
                                                                    End Sub)
            Assert.Equal(0L, Processed("S2").Rows(0)("processed"))
        End Using
    End Sub

    <Fact>
    Public Sub ApplicationWithoutTypeIsNotSent()
        NewSetup("1.2")
        AddPage("S1", "is_fullplans", "s1p1.tif", "John", "Smith")
        ' S3 has no application-type flag, only consolidated, and both applications stay ticked.
        AddPage("S3", "consolidated", "s3p1.tif", "Tom", "Hill")
        Execute("archive", "update archive set templateid = '1001' where serialnumber = 'S3'")
        Using objSchemas As New SchemaFiles, objMail As New MailReceiver
            objSchemas.AddProgramSchemas()
            Using objForm As GUI.mainform = ShowMainForm()
                objForm.BtnDisplay.PerformClick()
                objForm.BtnProcess.PerformClick()
                ' S1 is sent and S3 is counted as not processed.
                Assert.Equal("1", objForm.LblProcessedVal.Text)
                Assert.Equal("1", objForm.LblNotProcessedVal.Text)
            End Using
            Assert.Contains("Subject: {BC01-999-S1}", objMail.Messages.Single())
        End Using
        ' S3 is left unmarked.
        Assert.Equal(0L, Processed("S3").Rows(0)("processed"))
    End Sub

    <Fact>
    Public Sub ProcessAfterChoosingAnotherDatabaseMarksThatDatabase()
        NewSetup("1.3")
        ListTests.AddPlanningMetadata()
        AddPage("P1", "is_HouseholderApplication", "p1.tif", "Ann", "Lee")
        ' The copy is taken after P1 was added, so it holds the same pending row.
        IO.File.Copy(Path("archive.mdb"), Path("second.mdb"))
        Using objForm As GUI.mainform = ShowMainForm()
            objForm.BtnDisplay.PerformClick()
            ' This first run works on archive.mdb.
            objForm.BtnProcess.PerformClick()
            ' Typing a new location and pressing Display again must make Process work on
            ' second.mdb, not on the database it first opened.
            objForm.txtDBlocation.Text = Path("second.mdb")
            objForm.BtnDisplay.PerformClick()
            objForm.BtnProcess.PerformClick()
        End Using
        ' No mail receiver runs under 1.3, yet the copy's row is marked processed.
        Assert.Equal(-1L, Query("second", "select processed from archive").Rows(0)(0))
    End Sub

    <Fact>
    Public Sub FailedSendLeavesRowsPending()
        NewSetup("1.2")
        ' Points the SMTP server at this machine, where no MailReceiver listens, so sending fails.
        SetSettings("Capture.smtpserver", "localhost")
        Using objSchemas As New SchemaFiles
            objSchemas.AddProgramSchemas()
            Using objForm As GUI.mainform = ShowPendingList()
                objForm.BtnProcess.PerformClick()
                ' The failed S1 joins the unticked S2 as not processed, and the grid keeps its
                ' three rows, the first plus one per application.
                Assert.Equal("0", objForm.LblProcessedVal.Text)
                Assert.Equal("2", objForm.LblNotProcessedVal.Text)
                Assert.Equal(3, objForm.DataGrid1.Rows.Count)
            End Using
            ' A failed send must not mark any row of S1.
            Assert.All(Processed("S1").Rows.Cast(Of Data.DataRow)(), Sub(r) Assert.Equal(0L, r("processed")))
        End Using
    End Sub

    <Fact>
    Public Sub ProcessUnderVersion13FlagsRowsForSas()
        NewSetup("1.3")
        ListTests.AddPlanningMetadata()
        AddPage("P1", "is_HouseholderApplication", "p1.tif", "Ann", "Lee")
        AddPage("P2", "is_HouseholderApplication", "p2.tif", "Bob", "Ray")
        Using objForm As GUI.mainform = ShowMainForm()
            objForm.BtnDisplay.PerformClick()
            ' Unticks P2 so that only P1 is processed.
            objForm.DataGrid1.Rows(2)(1) = False
            objForm.BtnProcess.PerformClick()
            Assert.Equal("1", objForm.LblNotProcessedVal.Text)
            Assert.Equal("P2", objForm.DataGrid1.Rows(1)(2))
            Assert.Equal(2, objForm.DataGrid1.Rows.Count)
            ' The Submitted Apps button lists P1 in the second grid.
            objForm.BtnSubmittedApps.PerformClick()
            Assert.Equal("P1", objForm.DataGrid2.Rows(1)(1))
        End Using
        Dim objRow As Data.DataRow = Processed("P1").Rows(0)
        Assert.Equal(-1L, objRow("processed"))
        ' Under 1.3 processing sets SAS_Status to 1 and stamps SAS_ToProcess, while P2's status
        ' stays null.
        Assert.Equal(1L, objRow("SAS_Status"))
        Assert.IsType(Of DateTime)(objRow("SAS_ToProcess"))
        Assert.IsType(Of DateTime)(objRow("processedwhen"))
        Assert.Equal(0L, Processed("P2").Rows(0)("processed"))
        Assert.IsType(Of DBNull)(Processed("P2").Rows(0)("SAS_Status"))
        ' Once the form is closed, no file of archive.mdb may remain open.
        Assert.Equal(0, OpenFiles("archive"))
    End Sub

    <Fact>
    Public Sub ScanningStartsTheScanningProgramEachTime()
        NewSetup("1.2")
        ' The stub is copied, made executable, then named in the setting the Scanning button
        ' starts.
        IO.File.Copy(IO.Path.Combine(ProjectDir, "stubs", "scanning"), Path("scanning"))
        Shell("chmod +x " & Path("scanning"), AppWinStyle.Hide, True)
        SetSettings("Capture.Pro.StartInfo.FileName", Path("scanning"))
        Using objForm As GUI.mainform = ShowMainForm()
            ' Two clicks must start the program twice; each log line ends with the archive path it
            ' was started with.
            objForm.BtnLaunchCapturePro.PerformClick()
            objForm.BtnLaunchCapturePro.PerformClick()
            ' The form must still respond after launching.
            objForm.BtnDisplay.PerformClick()
            Assert.True(objForm.DataGrid1.Visible)
        End Using
        Dim strLines() As String = IO.File.ReadAllLines(Path("scanning.log"))
        Assert.Equal(2, strLines.Length)
        Assert.All(strLines, Sub(l) Assert.EndsWith("started with: " & Path("archive.mdb"), l))
    End Sub

    <Fact>
    Public Sub CabFileNeedsCabarc()
        NewSetup("1.2")
        IO.File.WriteAllText(Path("page.tif"), "page")
        ' The third argument is the folder searched for cabarc; a missing folder gives
        ' CABARC_NOT_FOUND and writes no CAB.
        Dim objWithout As New GUI.SMTPEMail(Folder, "Capture", Path("no-such-folder"))
        Assert.Equal(GUI.SMTPEMail.ClassResult.RESULT_ERROR_CABARC_NOT_FOUND, objWithout.CreateCABFile(Path("page.CAB"), Path("page.tif")))
        Assert.False(IO.File.Exists(Path("page.CAB")))
        ' With the stubs folder, the same call succeeds.
        Dim objWith As New GUI.SMTPEMail(Folder, "Capture", IO.Path.Combine(ProjectDir, "stubs"))
        Assert.Equal(GUI.SMTPEMail.ClassResult.RESULT_SUCESSFUL, objWith.CreateCABFile(Path("page.CAB"), Path("page.tif")))
    End Sub

    <Fact>
    Public Sub SendNeedsRecipientAndSender()
        Dim objMail As New GUI.SMTPEMail(".", "Capture", ".")
        ' An empty recipient and an empty sender are each reported by their own code.
        Assert.Equal(GUI.SMTPEMail.ClassResult.RESULT_ERROR_MESSAGE_TO_NOT_SET, objMail.Send("", "from@localhost", "s", "", "localhost", Nothing, Nothing))
        Assert.Equal(GUI.SMTPEMail.ClassResult.RESULT_ERROR_MESSAGE_FROM_NOT_SET, objMail.Send("to@localhost", "", "s", "", "localhost", Nothing, Nothing))
    End Sub

    <Fact>
    Public Sub DocumentNamesAreCleanedAndCut()
        ' Spaces and every dot but the last become underscores, so my report.v2.doc becomes
        ' my_report_v2.doc.
        Assert.Equal("my_report_v2.doc", GUI.SAPApplication.CheckDocumentName("my report.v2.doc"))
        ' An apostrophe also becomes an underscore.
        Assert.Equal("o_brien.tif", GUI.SAPApplication.CheckDocumentName("o'brien.tif"))
        ' A 60-character base name is cut to 46 and the extension kept, giving 50 characters.
        Assert.Equal(New String("a"c, 46) & ".doc", GUI.SAPApplication.CheckDocumentName(New String("a"c, 60) & ".doc"))
        ' Nothing gives an empty name.
        Assert.Equal("", GUI.SAPApplication.CheckDocumentName(Nothing))
    End Sub
End Class
