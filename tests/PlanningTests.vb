' J11: functions.ProcessApplication builds and mails a planning package; with the rules it rests on.
Public Class PlanningTests

    ''' <summary>
    ''' One empty file entry shared by both templates; the resolution checked below ends up with
    ''' three entries built from this single element, one per file.
    ''' </summary>
    Private Const Attachment As String = "<FileAttachment><FileName/><Description/><CABFilename/><DrawingNumber/><RevisionNumber/><SheetNumber/><AssociatedApplication/></FileAttachment>"

    ''' <summary>
    ''' Writes the resolution and wrapper templates into the schema folder for ProcessApplication to
    ''' fill; SchemaFiles deletes them again when disposed.
    ''' </summary>
    Private Shared Sub AddTemplates(ByVal schemas As SchemaFiles)
        schemas.Add("resolution.xml", "<Proposal><RefNum/><FormattedRefNum/><Applicant><PersonTitle/><PersonFamilyName/></Applicant>" &
                    "<SiteLocation><AddressLine1/><AddressLine2/><PostCode/></SiteLocation><FileAttachments>" & Attachment & "</FileAttachments></Proposal>")
        ' The wrapper holds the entry twice, under FileAttachments and under Householder, so the
        ' test can tell which pages go to which list.
        schemas.Add("wrapper.xml", "<DSPlanningPortalProposal1_1><RefNum/><FormattedRefNum/><ContactsFrom/><Description/><Applicant><PersonFamilyName/></Applicant>" &
                    "<ProposalXML><FileName/><CABFilename/><DrawingNumber/><RevisionNumber/><SheetNumber/><Description/></ProposalXML>" &
                    "<FileAttachments>" & Attachment & "</FileAttachments><Householder>" & Attachment & "</Householder></DSPlanningPortalProposal1_1>")
    End Sub

    <Fact>
    Public Sub ProcessApplicationWritesAndMailsPackage()
        NewSetup("1.3")
        ListTests.AddPlanningMetadata()
        ' Serial 1234 gets a householder form page with the applicant's names, then a consolidated
        ' plan page without names; recordid follows this order.
        AddPage("1234", "is_householder", "form.tif", "Ann", "Brown")
        AddPage("1234", "consolidated", "plan.tif", Nothing, Nothing)
        ' The form carries template 2002, the same id passed to ProcessApplication, and the title
        ' that PersonTitle must show.
        Execute("archive", "update archive set templateid = '2002', app_title = 'Mrs' where imagereference = 'form.tif'")
        Execute("archive", "update archive set templateid = '2012', drawingnumber = 'D7', mem01 = 'Site plan', description = 'Plan of the site' where imagereference = 'plan.tif'")
        Using objSchemas As New SchemaFiles, objMail As New MailReceiver
            AddTemplates(objSchemas)
            ' The reader stands on the first row by recordid, here form.tif.
            Dim objReader As Object = ArchiveReader("1234")
            ' U42 names the resolution file U42.XML and appears braced as the mail subject.
            Assert.True(New GUI.functions().ProcessApplication("2002", objReader, ConnectionString("archive"), "U42"))

            ' Closing the reader releases its own connection, so any archive file still open
            ' afterwards was left by ProcessApplication.
            objReader.Close()
            Assert.Equal(0, OpenFiles("archive"))

            Dim strOutput As String = Path("documents/GeneratedOutput/1234/")
            Dim objResolution As New Xml.XmlDocument
            objResolution.Load(strOutput & "U42.XML")
            Assert.Equal("1234", objResolution.SelectSingleNode("/Proposal/RefNum").InnerText)
            ' The formatted reference pads the serial to eight digits behind DC-, so 1234 becomes
            ' DC-00001234.
            Assert.Equal("DC-00001234", objResolution.SelectSingleNode("/Proposal/FormattedRefNum").InnerText)
            Assert.Equal("Mrs", objResolution.SelectSingleNode("/Proposal/Applicant/PersonTitle").InnerText)
            Assert.Equal("Brown", objResolution.SelectSingleNode("/Proposal/Applicant/PersonFamilyName").InnerText)
            Assert.Equal("1 High St", objResolution.SelectSingleNode("/Proposal/SiteLocation/AddressLine1").InnerText)
            Dim objEntries As Xml.XmlNodeList = objResolution.SelectNodes("/Proposal/FileAttachments/FileAttachment")
            ' The resolution lists itself first, then each page in recordid order.
            Assert.Equal({"U42.XML", "form.tif", "plan.tif"}, objEntries.Cast(Of Xml.XmlNode)().Select(Function(n) n("FileName").InnerText))
            ' The resolution takes this description from mem01, while the wrapper's entry for the
            ' same page uses the description column.
            Assert.Equal("Site plan", objEntries(2)("Description").InnerText)
            Assert.Equal("plan.CAB", objEntries(2)("CABFilename").InnerText)
            ' The plan page has no type flag of its own, yet is tagged Householder like the form
            ' page flagged is_householder.
            Assert.Equal("Householder", objEntries(2)("AssociatedApplication").InnerText)
            ' The combined package must begin with MSCF, the signature of a cabinet file.
            Assert.Equal("MSCF", IO.File.ReadAllText(strOutput & "FullplanningProposal.CAB").Substring(0, 4))

            Dim objWrapper As New Xml.XmlDocument
            objWrapper.Load(strOutput & "Planning.XML")
            Dim objRoot As Xml.XmlNode = objWrapper.DocumentElement
            Assert.Equal("1234", objRoot("RefNum").InnerText)
            Assert.Equal("Householder Application", objRoot("ContactsFrom").InnerText)
            Assert.Equal("Brown", objRoot.SelectSingleNode("Applicant/PersonFamilyName").InnerText)
            Assert.Equal("U42.XML", objRoot.SelectSingleNode("ProposalXML/FileName").InnerText)
            Assert.Equal("form.tif", objRoot.SelectSingleNode("Householder/FileAttachment/FileName").InnerText)
            Assert.Equal("form.CAB", objRoot.SelectSingleNode("Householder/FileAttachment/CABFilename").InnerText)
            ' The householder entry gets a fixed description rather than the page's own text.
            Assert.Equal("Householder Development", objRoot.SelectSingleNode("Householder/FileAttachment/Description").InnerText)
            Dim objPlan As Xml.XmlNode = objRoot.SelectSingleNode("FileAttachments/FileAttachment")
            ' The form page goes under Householder only, leaving the plan as the single general
            ' attachment.
            Assert.Equal(1, objRoot.SelectNodes("FileAttachments/FileAttachment").Count)
            ' RevisionNumber and SheetNumber are never set by this test, yet come out as a and 1.
            Assert.Equal({"plan.tif", "Plan of the site", "plan.CAB", "D7", "a", "1"}, {"FileName", "Description", "CABFilename", "DrawingNumber", "RevisionNumber", "SheetNumber"}.Select(Function(n) objPlan(n).InnerText))

            ' Each row's cabfilename is rewritten to the full path of its CAB in the documents
            ' folder, not in the output folder.
            Assert.Equal({Path("documents/form.CAB"), Path("documents/plan.CAB")}, Query("archive", "select cabfilename from archive order by recordid").Rows.Cast(Of Data.DataRow)().Select(Function(r) r(0)))
            Dim strMail As String = objMail.Messages.Single()
            Assert.Contains("Subject: {U42}", strMail)
            Assert.Contains("To: <submissions@localhost>", strMail)
            ' Both page CABs, the full proposal CAB and the wrapper travel in the one message.
            For Each strName As String In {"form.CAB", "plan.CAB", "FullplanningProposal.CAB", "Planning.XML"}
                Assert.Contains("filename=""" & strName & """", strMail)
            Next
        End Using
    End Sub

    <Fact>
    Public Sub NoMasterPageOrFailedMailIsReported()
        NewSetup("1.3")
        ListTests.AddPlanningMetadata()
        AddPage("1234", "consolidated", "plan.tif", Nothing, Nothing)
        ' Only a plan page exists, with every row on template 2012.
        Execute("archive", "update archive set templateid = '2012'")
        Using objSchemas As New SchemaFiles
            AddTemplates(objSchemas)
            Dim objReader As Object = ArchiveReader("1234")
            ' With only the plan page present the call reports failure.
            Assert.False(New GUI.functions().ProcessApplication("2012", objReader, ConnectionString("archive"), "U1"))
            objReader.Close()

            ' plan.tif was inserted first, so the reader's first row is still the plan page.
            AddPage("1234", "is_householder", "form.tif", "Ann", "Brown")
            Execute("archive", "update archive set templateid = '2002' where imagereference = 'form.tif'")
            objReader = ArchiveReader("1234")
            ' No MailReceiver runs here, so the call returns False even though the wrapper gets
            ' written.
            Assert.False(New GUI.functions().ProcessApplication("2012", objReader, ConnectionString("archive"), "U2"))
            objReader.Close()
            Assert.True(IO.File.Exists(Path("documents/GeneratedOutput/1234/Planning.XML")))
        End Using
        ' With no MailReceiver running, a send to localhost returns the send error code.
        Assert.Equal(GUI.SMTPEMail.ClassResult.RESULT_ERROR_MESSAGE_SEND, New GUI.Common().send("to@localhost", "from@localhost", "s", "", "localhost", Nothing))
    End Sub

    <Fact>
    Public Sub ParentageMatchesNearestFirstIgnoringCaseAndWritesFirstMatchOnly()
        NewSetup("1.3")
        AddPage("1", "is_householder", "a.tif", "Ann", "Brown")
        Dim objDoc As New Xml.XmlDocument
        ' Four Name elements: under Agent, under Proposal/Applicant, under Site/Applicant, and
        ' under a lower-case applicant of Proposal.
        objDoc.LoadXml("<Proposal><Agent><Name/></Agent><Applicant><Name/></Applicant><Site><Applicant><Name/></Applicant></Site><applicant><Name/></applicant></Proposal>")
        Dim objReader As Object = ArchiveReader("1")
        ' The pipe-separated parentage lists the nearest ancestor first and is compared ignoring
        ' case; the second and fourth Name both match, but only the first match, the second Name,
        ' gets Brown.
        GUI.Common.addDetailsPlanning(objDoc, "app_surname", objReader, "Name", "APPLICANT|proposal")
        Assert.Equal({"", "Brown", "", ""}, objDoc.GetElementsByTagName("Name").Cast(Of Xml.XmlNode)().Select(Function(n) n.InnerText))
        ' Empty segments from leading and trailing pipes do not stop a match, so Applicant then
        ' Site picks the third Name for Ann.
        GUI.Common.addDetailsPlanning(objDoc, "app_forename", objReader, "Name", "|Applicant|Site|")
        Assert.Equal({"", "Brown", "Ann", ""}, objDoc.GetElementsByTagName("Name").Cast(Of Xml.XmlNode)().Select(Function(n) n.InnerText))
        objReader.Close()
    End Sub

    <Fact>
    Public Sub ApplicationTypeFollowsTheOrderOfFlags()
        NewSetup("1.3")
        ' Serial 1 also gets is_householder and serial 2 is_woodland, so each of the two carries
        ' two flags.
        AddPage("1", "is_planningapplication", "a.tif", "A", "A")
        AddPage("2", "is_ldc192", "b.tif", "B", "B")
        AddPage("3", "consolidated", "c.tif", "C", "C")
        Execute("archive", "update archive set is_householder = -1 where serialnumber = '1'")
        Execute("archive", "update archive set is_woodland = -1 where serialnumber = '2'")
        ' GetApplicationType is a private instance method, so it is reached by reflection.
        Dim objMethod As Reflection.MethodInfo = GetType(GUI.functions).GetMethod("GetApplicationType", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        Dim objTypes = {"1", "2", "3"}.Select(Function(s) objMethod.Invoke(New GUI.functions, {ArchiveReader(s)}))
        ' Householder wins over is_planningapplication and LDC192 over is_woodland, so the flags
        ' are tested in a fixed order; a consolidated page alone gives the unknown text.
        Assert.Equal({"Householder", "LDC192", "Unknown type of application"}, objTypes)
    End Sub
End Class
