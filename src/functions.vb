Imports System.io
''' <summary>
''' Holds per-application state: the current SAP application, the two XML documents and a shared
''' connection. Each call overwrites these fields, so one instance should work on one application at
''' a time.
''' </summary>
Public Class functions
   Private m_objSAPApplication As SAPApplication
   Private m_objCommon As New Common
   Private m_strToAddress As String
   Private m_objConnection As OleDb.OleDbConnection
   ''' <summary>
   ''' These IDs are read once when the instance is created, so a config change needs a new
   ''' instance. A missing key leaves the field as Nothing.
   ''' </summary>
   Private m_FullPlansIDPage1 As String = System.Configuration.ConfigurationSettings.AppSettings("Capture.Barcode.Fullplans.Page1")
   Private m_BuildingNoticeIDPage1 As String = System.Configuration.ConfigurationSettings.AppSettings("Capture.Barcode.BuildingNotice.Page1")
   Private m_RegularisationCertificateIDPage1 As String = System.Configuration.ConfigurationSettings.AppSettings("Capture.Barcode.RegularisationCertificate.Page1")
   Private m_ReplacementDandWIDPage1 As String = System.Configuration.ConfigurationSettings.AppSettings("Capture.Barcode.ReplacementDandW.Page1")

   Private m_HouseholderApplicationID As String = System.Configuration.ConfigurationSettings.AppSettings("Capture.Barcode.Planning.HouseholderApplication")
   Private m_ListedBuildingID As String = System.Configuration.ConfigurationSettings.AppSettings("Capture.Barcode.Planning.ListedBuilding")
   Private m_planningapplicationID As String = System.Configuration.ConfigurationSettings.AppSettings("Capture.Barcode.Planning.PlanningApplication")
   Private m_ldc191ID As String = System.Configuration.ConfigurationSettings.AppSettings("Capture.Barcode.Planning.Ldc191")
   Private m_ldc192ID As String = System.Configuration.ConfigurationSettings.AppSettings("Capture.Barcode.Planning.Ldc192")
   Private m_WoodlandApplicationID As String = System.Configuration.ConfigurationSettings.AppSettings("Capture.Barcode.Planning.WoodlandApplication")
   Private m_AdvertisementConsentID = System.Configuration.ConfigurationSettings.AppSettings("Capture.Barcode.Planning.AdvertisementConsent")

#Region "NEW planning"

   ''' <summary>
   ''' Both documents are reloaded from their schema templates for each application, and Load
   ''' replaces the whole document, so no content carries over between calls.
   ''' </summary>
   Private m_objResolutionXMLDoc As New System.Xml.XmlDocument    'xml document that wil be the output
   Private m_datagateXMLDoc As New System.Xml.XmlDocument    'xml document for datagate

   ''' <summary>
   ''' Returns the result of ApplicationSubmission; a failure is also traced with the UID.
   ''' </summary>
   Public Function ProcessApplication(ByVal r_templateID As String, ByVal r_objdatareader As OleDb.OleDbDataReader, ByRef r_connstring As String, ByRef r_strUID As String) As Boolean

      If ApplicationSubmission(r_objdatareader, r_connstring, r_strUID) Then
         Return True
      Else
         Tracer.Trace("Failed to Process application for UID = " & r_strUID, True, "Application submission", False)
         Return False
      End If

   End Function

   Public Function UpdateSASField(ByVal v_struid As String, ByVal v_ConnectionString As String)
      Dim objConnection As New OleDb.OleDbConnection
      Try
         objConnection.ConnectionString = v_ConnectionString
         objConnection.Open()
         Dim strsql As String = "update archive set SAS_Status = 1, SAS_ToProcess = ? where [serialnumber] = ?"
         Dim objupdatecommand As New OleDb.OleDbCommand(strsql)
         ' The date is bound first and the serial number second, matching the two placeholders.
         ' SAS_ToProcess gets the current local time, and SAS_Status is always set to 1.
         objupdatecommand.Parameters.Add("?", OleDb.OleDbType.Date).Value = Now
         objupdatecommand.Parameters.AddWithValue("?", v_struid.ToString)
         objupdatecommand.Connection = objConnection
         objupdatecommand.CommandType = CommandType.Text
         ' Zero rows affected means no archive row has this serial number; the message box blocks
         ' until it is dismissed.
         If objupdatecommand.ExecuteNonQuery = 0 Then
            MsgBox("Failed to update record " & strsql)
         End If

      Catch ex As Exception
         Tracer.Trace("Error in Updating SAS." & ex.Message, True, "UpdateForSAS", False)
      Finally
         objConnection.Close()
      End Try
   End Function

   ''' <summary>
   ''' The following function is called to populate the archive table with the correct templateids
   '''  based on the fields that are filled in in the form
   ''' </summary>
   ''' <param name="m_strconnection">archive database connection string</param>
   ''' <returns></returns>
   ''' <remarks></remarks>
   Public Function PopulateTemplateIDs(ByVal m_strconnection As String) As Boolean
      m_objConnection = New OleDb.OleDbConnection(m_strconnection)
      Try
         ' The version must be exactly "1.2" or "1.3"; any other value updates nothing yet still
         ' returns True. A missing key makes ToString throw, which is traced and returns False.
         If System.Configuration.ConfigurationSettings.AppSettings("Capture.Version").ToString = "1.2" Then
            populateTemplateID("IS_fullPlans", m_FullPlansIDPage1)
            populateTemplateID("is_buildingnotice", m_BuildingNoticeIDPage1)
            populateTemplateID("is_regularisationCert", m_RegularisationCertificateIDPage1)
            populateTemplateID("is_replacementDandW", m_ReplacementDandWIDPage1)
         ElseIf System.Configuration.ConfigurationSettings.AppSettings("Capture.Version").ToString = "1.3" Then
            populateTemplateID("is_PlanningApplication", m_planningapplicationID)
            populateTemplateID("is_HouseholderApplication", m_HouseholderApplicationID)
            populateTemplateID("is_ListedBuildingApplication", m_ListedBuildingID)
            populateTemplateID("is_ldc191Application", m_ldc191ID)
            populateTemplateID("is_ldc192Application", m_ldc192ID)
            populateTemplateID("is_WoodlandApplication", m_WoodlandApplicationID)
            populateTemplateID("is_AdvertisementConsentApplication", m_AdvertisementConsentID)
         End If
         Return True
      Catch ex As Exception
         Tracer.Trace(ex.Message, True, "populating templateID", False)
         Return False
      Finally
         ' populateTemplateID leaves the shared connection open between calls, and it is closed
         ' only here, on success or failure.
         m_objConnection.Close()
      End Try
   End Function


   ''' <summary>
   ''' The following function will find the appropriate template for the application received 
   '''   This gets filled both as part of the archive retrieval process and when the template is picked at the index stage.
   ''' </summary>
   ''' <param name="v_templateID"></param>
   ''' <returns></returns>
   ''' <remarks>To Add a new template type, create an m_CONSTANT variable, add a case statement</remarks>
   Public Function getTemplateType(ByVal v_templateID As String) As String
      'dont need the templatetype code as all data will be from the barcode
      Select Case v_templateID
         ' template types for 1.2
         Case m_FullPlansIDPage1
            Return "Full Plans Submission"
         Case m_BuildingNoticeIDPage1
            Return "Building Notice"
         Case m_RegularisationCertificateIDPage1
            Return "Regularisation Certificate"
         Case m_ReplacementDandWIDPage1
            Return "Replacement Doors and Windows"

         ' Select Case takes the first match, so if a configured ID equals "10001", that earlier
         ' case wins.
         Case "10001" 'Test Template for form SAP47
            Return "Planning Application"
         ' Any other ID, including every 1.3 planning ID, is named from the application form info.
         Case Else
            'old system cleanup
            Return m_objCommon.GetApplicationFormInfo(v_templateID, "nameofform")
      End Select
   End Function

#End Region

#Region "location based details"
   ''' <summary>
   ''' The following function will find the appropriate field names (based on location)
   '''    in the XML info file, it then uses those fields to get each key and combines them
   '''   with a ' ' between each one.  If an error occurs in this proces, it is due to the XML information
   '''   in the XMLInfo file not existing or being formatted incorrectly, or that eh database fields
   '''   as defined in the XMLInofMOationFile.csv do not exist.
   '''  </summary>
   ''' <param name="r_templateID">TemplateID of record we want the location for</param>
   ''' <param name="r_serialnumber">Serial number of record we want the location for</param>
   ''' <param name="r_connstring">Connection string to the database</param>
   ''' <param name="r_dbconn">database connection object</param>
   ''' <returns>If an exception occurs, return "" otherwise return the location of the applicant as specified in the XML info file</returns>
   Public Function getLocationInfo(ByRef r_templateID As String, ByRef r_serialnumber As String, ByRef r_connstring As String, ByRef r_dbconn As OleDb.OleDbConnection)
      Dim objConnection As Object = New OleDb.OleDbConnection(r_connstring)
      Try
         ' pull out field names for the locaton (from the database)
         Dim field1 As String = m_objCommon.GetFldnameGivenXMLInfo(System.Configuration.ConfigurationSettings.AppSettings("Capture.XMLData.Location1.ElementName"), System.Configuration.ConfigurationSettings.AppSettings("Capture.XMLData.Location1.ElementParentage"), CInt(r_templateID), r_dbconn)
         Dim field2 As String = m_objCommon.GetFldnameGivenXMLInfo(System.Configuration.ConfigurationSettings.AppSettings("Capture.XMLData.Location2.ElementName"), System.Configuration.ConfigurationSettings.AppSettings("Capture.XMLData.Location2.ElementParentage"), CInt(r_templateID), r_dbconn)
         Dim field3 As String = m_objCommon.GetFldnameGivenXMLInfo(System.Configuration.ConfigurationSettings.AppSettings("Capture.XMLData.Location3.ElementName"), System.Configuration.ConfigurationSettings.AppSettings("Capture.XMLData.Location3.ElementParentage"), CInt(r_templateID), r_dbconn)


         'hopefully give the location details as they appear in the database
         Dim str_sql As String = "SELECT " & field1 & "  + ' ' + " & field2 & " + ' ' + " & field3 & " as Location " & _
                                  " FROM Archive " & _
                                  " where (  ([templateid] = ?) ) " & _
                                  "and (serialnumber = ?)"

         Dim cmd As New OleDb.OleDbCommand(str_sql, objConnection)
         cmd.CommandType = CommandType.Text
         ' OLE DB binds "?" placeholders by position, so the parameters must be added in the same
         ' order as the WHERE clause: templateid, then serialnumber.
         cmd.Parameters.AddWithValue("?", r_templateID)
         cmd.Parameters.AddWithValue("?", r_serialnumber)
         objConnection.Open()
         ' With no matching row, Read returns False and Item throws; a DBNull result makes CStr
         ' throw. Both land in the Catch and give an empty string. A non-numeric template ID such
         ' as 'Unknown' already throws at CInt above, with the same result.
         Dim drLocation As OleDb.OleDbDataReader = cmd.ExecuteReader()
         drLocation.Read()
         Dim r_strlocation As String = CStr(drLocation.Item(0))

         drLocation.Close()
         objConnection.close()
         objConnection.dispose()
         Return r_strlocation
      Catch ex As Exception
         Return ""
      Finally
         objConnection.close()
      End Try
   End Function

#End Region

#Region "Database based details"
   ''' <summary>
   ''' The following function will find the appropriate field names (based on applicants)
   '''    in the XML info file, it then uses those fields to get each key and combines them
   '''   with a ' ' between each one.  If an error occurs in this proces, it is due to the XML information
   '''   in the XMLInfo file not existing or being formatted incorrectly, or that eh database fields
   '''   as defined in the XMLInofMOationFile.csv do not exist.
   '''  </summary>
   '''<param name="r_templateID">TemplateID of record we want the location for</param>
   '''<param name="r_serialnumber">Serial number of record we want the location for</param>
   '''<returns>If an exception occurs, return "" otherwise return the Applicant as specified in the XML info file</returns>

   ''' <summary>
   ''' The following functions will retrieve applicant details from the database
   ''' </summary>
   ''' <param name="r_templateID"></param>
   ''' <param name="r_serialnumber"></param>
   ''' <param name="r_connstring"></param>
   ''' <param name="r_dbconn"></param>
   ''' <returns></returns>
   ''' <remarks></remarks>
   Public Function getapplicantInfo(ByRef r_templateID As String, ByRef r_serialnumber As String, ByRef r_connstring As String, ByRef r_dbconn As OleDb.OleDbConnection) As String
      ' Title and surname are joined with one space. The parameter order and the empty-string
      ' results on failure are the same as in getLocationInfo.
      Dim objConnection As Object = New OleDb.OleDbConnection(r_connstring)
      Try
         ' pull out field names for the applicant (from the database)
         Dim field1 As String = m_objCommon.GetFldnameGivenXMLInfo(System.Configuration.ConfigurationSettings.AppSettings("Capture.XMLData.ApplicantTitle.ElementName"), System.Configuration.ConfigurationSettings.AppSettings("Capture.XMLData.ApplicantTitle.ElementParentage"), CInt(r_templateID), r_dbconn)
         Dim field2 As String = m_objCommon.GetFldnameGivenXMLInfo(System.Configuration.ConfigurationSettings.AppSettings("Capture.XMLData.ApplicantSurname.ElementName"), System.Configuration.ConfigurationSettings.AppSettings("Capture.XMLData.ApplicantSurname.ElementParentage"), CInt(r_templateID), r_dbconn)

         Dim str_sql As String = "SELECT " & field1 & " + ' ' + " & field2 & " as Applicant " & _
                                  " FROM Archive " & _
                                  " where (  ([templateid] = ?) ) " & _
                                  "and (serialnumber = ?)"

         Dim cmd As New OleDb.OleDbCommand(str_sql, objConnection)
         cmd.CommandType = CommandType.Text
         cmd.Parameters.AddWithValue("?", r_templateID)
         cmd.Parameters.AddWithValue("?", r_serialnumber)
         objConnection.Open()
         Dim drApplicant As OleDb.OleDbDataReader = cmd.ExecuteReader()
         drApplicant.Read()
         Dim r_strApplicant As String = CStr(drApplicant.Item(0))

         drApplicant.Close()
         objConnection.close()
         Return r_strApplicant
      Catch ex As Exception
         Return ""
      Finally
         objConnection.close()
      End Try
   End Function

   ''' <summary>
   ''' The following function will populate the templateid field in the archive database for all records
   '''  matching the database field name passed in.
   ''' </summary>
   ''' <param name="v_dbfield">the database filed/column to be updated will be found based on this filed = true</param>
   ''' <param name="v_templateID">The value to insert into templateid in the archive database</param>
   ''' <returns>N/A</returns>
   ''' <remarks>Used to update the archive database based on the fields that are filled in by the customer in the barcode</remarks>
   Private Function populateTemplateID(ByVal v_dbfield As String, ByVal v_templateID As String)
      Dim dsData As New DataSet
      Try
         ' Only rows still marked 'Unknown' are updated, so the first call in PopulateTemplateIDs
         ' that matches a row fixes its template ID and later calls leave it alone. Reordering
         ' those calls changes which type wins for a row with several flags set. The column name
         ' is spliced into the SQL text because a placeholder can only stand for a value.
         Dim strSql2 As String = "update archive set templateid = ? where " & v_dbfield & " = true and templateid = 'Unknown'"
         Dim objupdatacommand As New OleDb.OleDbCommand(strSql2)
         ' A missing config key gives Nothing, which is bound as an empty string. Matching rows
         ' then stop being 'Unknown', and no later call will set them.
         objupdatacommand.Parameters.AddWithValue("?", If(v_templateID, ""))

         objupdatacommand.Connection = Me.m_objConnection
         ' One connection is shared by every populateTemplateID call in a run, so it is opened
         ' only on the first call.
         If m_objConnection.State = ConnectionState.Closed Then
            m_objConnection.Open()
         End If
         objupdatacommand.ExecuteNonQuery()

      Catch ex As Exception
         ' Under version 1.3 a failing update, such as one naming a flag column that does not
         ' exist, is ignored silently, and the remaining types are still processed.
         If System.Configuration.ConfigurationSettings.AppSettings("Capture.Version").ToString = "1.3" Then
            'do not display any error messages.
         Else
            Tracer.Trace("Updating " & v_dbfield & ex.Message, True, "", False)
         End If
      End Try
   End Function

   Private Function GetAllArchiveRecords(ByRef r_serialnumber As String, ByRef r_connstring As String) As OleDb.OleDbDataReader
      Dim m_strsql2 As String = "select * from archive where serialnumber = ?"
      ' The returned reader needs this connection open, so the connection stays open after return
      ' and the caller must close the reader. It is stored in the shared field and replaces
      ' whatever connection PopulateTemplateIDs left there.
      m_objConnection = New OleDb.OleDbConnection(r_connstring)
      Dim cmd As New OleDb.OleDbCommand(m_strsql2, m_objConnection)
      cmd.CommandType = CommandType.Text
      cmd.Parameters.AddWithValue("?", r_serialnumber)
      m_objConnection.Open()
      Dim objResult As OleDb.OleDbDataReader = cmd.ExecuteReader()
      Return objResult
   End Function

   ''' <summary>
   ''' The following function returns the application type based on the which field is set in the database.
   ''' </summary>
   ''' <param name="v_objdatareader">A datareader containing the appropriate information from the DB</param>
   '''<returns>The name of the application being processed</returns>
   ''' <remarks>Right now this assumes if more than one template type matches, the order of the statements 
   ''' determines the application type.  This really ought to be fixed to go in the database field, and be decided by
   '''  an admin person e.g. sales</remarks>
   Private Function GetApplicationType(ByVal v_objdatareader As OleDb.OleDbDataReader) As String
      ' The checks run in a fixed order, so a record with several flags set takes the first one
      ' here; Householder beats every other type. A null flag or a missing column makes CBool or
      ' Item throw, and the method then returns Nothing.
      Try
         If CBool(v_objdatareader.Item("is_householder")) Then
            Return "Householder"
         ElseIf CBool(v_objdatareader.Item("is_advertisementconsent")) Then
            Return "AdvertisementConsent"
         ElseIf CBool(v_objdatareader.Item("is_listedbuilding")) Then
            Return "ListedBuilding"
         ElseIf CBool(v_objdatareader.Item("is_ldc191")) Then
            Return "LDC191"
         ElseIf CBool(v_objdatareader.Item("is_ldc192")) Then
            Return "LDC192"
         ElseIf CBool(v_objdatareader.Item("is_woodland")) Then
            Return "WoodlandApplication"
         ElseIf CBool(v_objdatareader.Item("is_planningapplication")) Then
            Return "PlanningApplication"
         Else
            Return "Unknown type of application"
         End If
      Catch ex As Exception
         Tracer.Trace(ex.Message, True, "GetApplicationType Function", False)
         Return Nothing
      End Try
   End Function

   Private Function ApplicationSubmission(ByRef r_objdatareader As OleDb.OleDbDataReader, ByRef r_connstring As String, ByRef r_strUID As String) As Boolean
      ' This connection serves the two wrapper-stage queries below. The reader from
      ' GetAllArchiveRecords runs on its own connection. Both are closed on every path.
      Dim dbconnection As New OleDb.OleDbConnection
      Try
         ' Starts False, so a serial number with no row matching the master template ID produces
         ' no package and a False result.
         Dim r_bvaluesAdded As Boolean = False
         'create a new email object.
         Dim objMail As Object = New SMTPEMail(System.Configuration.ConfigurationSettings.AppSettings("Capture.EmailErrorLocation"), "Capture", System.Configuration.ConfigurationSettings.AppSettings("Capture.CABARCDirectory"))
         Dim srnumber As String = r_objdatareader.Item("serialnumber")
         dbconnection.ConnectionString = r_connstring
         dbconnection.Open()
         Dim dbReaderallarchive As OleDb.OleDbDataReader = GetAllArchiveRecords(srnumber, r_connstring)

         ' Archive rows with this serial number and the master template ID feed the resolution XML
         ' and the form leaves. Rows with any other template ID are sent as drawing attachments
         ' further down.
         Dim sTempalteID As Object = m_objCommon.GetmasterTemplateID(r_objdatareader.Item("templateid"))

         Dim strResolutionSchemaFileName As String = m_objCommon.GetApplicationFormInfo(r_objdatareader.Item("templateid"), "XMLDocumentTemplate")
         Dim strResolutionSchemaFile As String = IO.Path.Combine(Application.StartupPath & "/schema/", strResolutionSchemaFileName)

         Dim strDatagateSchemaFileName As String = m_objCommon.GetApplicationFormInfo(r_objdatareader.Item("templateid"), "DataSpaceXMLDocument")
         Dim strDatagateSchemaFile As String = IO.Path.Combine(Application.StartupPath & "/schema/", strDatagateSchemaFileName)
         Dim r_strapptype As String

         'load up the resolution XML schema
         m_objResolutionXMLDoc.Load(strResolutionSchemaFile)

         'get the appropriate values and add it to the resolution xml doc
         While dbReaderallarchive.Read
            'get this in the while loop as we may get more than one to update the resolution xml doc
            If dbReaderallarchive.Item("templateid") = sTempalteID Then
               ' The type comes from the flags of a matching row; later matching rows overwrite
               ' it.
               r_strapptype = GetApplicationType(dbReaderallarchive)
               If Not IsDBNull(dbReaderallarchive.Item("templateid")) Then
                  ' The flag is overwritten for every matching row, so only the result for the
                  ' last row with the master template ID decides whether the package is built.
                  r_bvaluesAdded = m_objCommon.PopulateGenericItems(m_objResolutionXMLDoc, dbReaderallarchive)
               End If
            End If
         End While
         dbReaderallarchive.Close()

         m_objCommon.PopulateNonTemplateInformation(m_objResolutionXMLDoc, srnumber)

         ' When no row matched or nothing was populated, no file is written, no mail is sent and
         ' the method returns False.
         If r_bvaluesAdded Then


            Dim r_strResolutionXMLFilename As String = r_strUID & ".XML"
            ' The CAB name is the same for every application type; different applications are kept
            ' apart only by their serial-number folder.
            Dim r_strCabFilename As String = "FullplanningProposal.CAB"
            ' this function creates the resolution XML and adds file attachments leaves to that doc
            If Common.PopulateFileAttachmentLeaves(r_connstring, r_objdatareader, m_objResolutionXMLDoc, r_strResolutionXMLFilename, r_strapptype) = False Then
               Return False
            Else
               'Save the resolution XML document in the generated output directory.

               'set up cab file location
               Dim strOutputLocation As String = System.Configuration.ConfigurationSettings.AppSettings("Capture.Storage.Location")
               ' Example: with Capture.Storage.Location "D:\Capture", serial number "S1" and UID
               ' "U1", the folder is D:\Capture/GeneratedOutput/S1/. It holds U1.XML,
               ' FullplanningProposal.CAB and Planning.XML.
               Dim strCABLocation As String = strOutputLocation + "/GeneratedOutput/" + r_objdatareader.Item("serialnumber") + "/"
               Dim XMLResolutionLocation As String = IO.Path.Combine(strCABLocation, r_strResolutionXMLFilename)
               Dim r_strResolutionCabFilename As String = IO.Path.Combine(strOutputLocation + "/GeneratedOutput/" + r_objdatareader.Item("serialnumber") + "/", r_strCabFilename)


               'create the directory
               If Not IO.Directory.Exists(strCABLocation) Then
                  ' XmlDocument.Save does not create missing folders, so the folder has to exist
                  ' before the save below.
                  IO.Directory.CreateDirectory(strCABLocation)
               End If
               ' The resolution XML has to be on disk before CreateCABFile packs it.
               m_objResolutionXMLDoc.Save(XMLResolutionLocation)

               'create the cab files
               Dim lFilesize As Long = objMail.CreateCABFile(r_strResolutionCabFilename, XMLResolutionLocation)

               'fill up the datagate XML file 
               m_datagateXMLDoc.Load(strDatagateSchemaFile)
               m_strToAddress = m_objCommon.GetApplicationFormInfo(r_objdatareader.Item("templateid"), "SendToEmailAddress")
               'populate the global fields in the datagate xml template
               m_objCommon.populateWrapperFields(m_datagateXMLDoc, r_strResolutionXMLFilename, r_objdatareader, r_strUID, m_objCommon.GetApplicationFormInfo(r_objdatareader.Item("templateid"), "NameOFForm"), m_objCommon.GetApplicationFormInfo(r_objdatareader.Item("templateid"), "id_appform"))

               'add CAB file attachment 
               Dim SqlString As String
               SqlString = "select * from archive where [serialnumber] = ? and templateid = ? "
               Dim myCommand1 As OleDb.OleDbCommand = New OleDb.OleDbCommand(SqlString, dbconnection)
               myCommand1.CommandType = CommandType.Text
               myCommand1.Parameters.AddWithValue("?", r_objdatareader.Item("serialnumber").ToString)
               ' Appending "" binds a Nothing master ID as an empty string rather than as a
               ' missing value.
               myCommand1.Parameters.AddWithValue("?", sTempalteID & "")

               Dim myReader1 As OleDb.OleDbDataReader = myCommand1.ExecuteReader()

               ' Each master-template row becomes an application form leaf described as the type
               ' plus " Development", for example "Householder Development".
               Do While myReader1.Read
                  m_objCommon.addapplicationformLeaves(m_datagateXMLDoc, myReader1.Item("filename").ToString, r_strapptype & " Development", r_strapptype, myReader1.Item("cabfilename"))
               Loop
               myReader1.Close()

               SqlString = "select * from archive where [serialnumber] = ? and templateid <> ?"
               myCommand1 = New OleDb.OleDbCommand(SqlString, dbconnection)
               myCommand1.CommandType = CommandType.Text
               myCommand1.Parameters.AddWithValue("?", r_objdatareader.Item("serialnumber").ToString)
               myCommand1.Parameters.AddWithValue("?", sTempalteID & "")
               myReader1 = myCommand1.ExecuteReader()
               Dim strDescription As String
               Dim strDrawingNumber As String
               Dim strDrawingRevision As String
               Dim strDrawingSheetNum As String
               ' Every other row is treated as a drawing; its description, number, revision and
               ' sheet come from the columns named in config.
               Do While myReader1.Read
                  strDescription = m_objCommon.GetFileDescription(myReader1, System.Configuration.ConfigurationSettings.AppSettings("Capture.Drawing.Description"))
                  strDrawingNumber = m_objCommon.GetField(myReader1, System.Configuration.ConfigurationSettings.AppSettings("Capture.Drawing.DrawingNumber"), "1")
                  strDrawingRevision = m_objCommon.GetField(myReader1, System.Configuration.ConfigurationSettings.AppSettings("Capture.Drawing.Revisionnumber"), "a")
                  strDrawingSheetNum = m_objCommon.GetField(myReader1, System.Configuration.ConfigurationSettings.AppSettings("Capture.Drawing.SheetNumber"), "1")
                  m_objCommon.addfileAttachmentLeaves(m_datagateXMLDoc, myReader1.Item("filename").ToString, strDescription, myReader1.Item("cabfilename").ToString, r_strapptype, strDrawingNumber, strDrawingSheetNum, strDrawingRevision)
               Loop
               myReader1.Close()
               m_objCommon.deletenode(m_datagateXMLDoc, "FileAttachment", 0)

               ' The same Planning.XML path is rebuilt for the attachment list below, so both must
               ' stay identical.
               m_datagateXMLDoc.Save(IO.Path.Combine(strOutputLocation & "/GeneratedOutput/" & r_objdatareader.Item("serialnumber").ToString & "/", "Planning.XML"))
               ' Now we move onto the zipping and e-mail components
               Dim alAttachmentnames As New ArrayList
               SqlString = "select * from archive where [serialnumber] = ? "
               Dim dbconnection2 As New OleDb.OleDbConnection
               dbconnection2.ConnectionString = r_connstring
               dbconnection2.Open()
               Dim myCommand2 As New OleDb.OleDbCommand(SqlString, dbconnection2)
               myCommand2.CommandType = CommandType.Text
               myCommand2.Parameters.AddWithValue("?", r_objdatareader.Item("serialnumber").ToString)

               Dim myReader2 As OleDb.OleDbDataReader = myCommand2.ExecuteReader()

               ' add CAB filenames for e-mail attachments
               While myReader2.Read
                  ' Every row for the serial number adds its CAB, master rows included. The
                  ' resolution CAB and Planning.XML are added after them, so the mail carries
                  ' those two last.
                  alAttachmentnames.Add(myReader2.Item("cabfilename"))
               End While
               myReader2.Close()
               dbconnection2.Close()
               ' Datagate wrapper xml doc
               alAttachmentnames.Add(r_strResolutionCabFilename)
               alAttachmentnames.Add(IO.Path.Combine(strOutputLocation & "/GeneratedOutput/" & r_objdatareader.Item("serialnumber").ToString & "/", "Planning.XML"))

               ' send to the appropriate department

               Dim smtpserver As String = System.Configuration.ConfigurationSettings.AppSettings("Capture.smtpserver")
               Dim strDatagateEMail As String = System.Configuration.ConfigurationSettings.AppSettings("Capture.sendToEmail")
               Dim strFromEMail As String = System.Configuration.ConfigurationSettings.AppSettings("Capture.FromEmail")
               Dim Filelocation As String = System.Configuration.ConfigurationSettings.AppSettings("Capture.FileLocation")

               ' The subject is the UID in braces, so UID 42 gives "{42}"; the body is empty.
               If m_objCommon.send(strDatagateEMail, strFromEMail, "{" & r_strUID.ToString & "}", "", smtpserver, alAttachmentnames) <> SMTPEMail.ClassResult.RESULT_SUCESSFUL Then
                  Return False
               End If
            End If
         End If

         Return r_bvaluesAdded
      Catch ex As Exception
         ' Any failure returns False, but files already written to the output folder stay there.
         Tracer.Trace(ex.Message & ex.StackTrace, True, "Template Match function", False)
         Return False
      Finally
         dbconnection.Close()
         If Not m_objConnection Is Nothing Then m_objConnection.Close()
      End Try
   End Function

#Region "Version 1.2"
   ''' <summary>
   ''' The following function will deal with the Replacement Doors and Windows form.
   ''' It is filling up the SAP form with data from the schema SAPReplacementDoorsAndWindows1_0 
   ''' </summary>
   ''' <param name="r_objdatareader">The datareader containing the record to build the XML schema for</param>
   ''' <remarks></remarks>
   Public Function ReplacementDoorsAndWindowsSubmission(ByRef r_objdatareader As OleDb.OleDbDataReader) As SAPApplication
      ' On any exception the error is traced and the function returns Nothing, so callers must
      ' check the result. The other three submission builders behave the same way.
      Try
         Dim strSchemaXSDPath As String
         Dim strSchemaXML As String = "SAPReplacementDoorsAndWindows1_0.xsd"
         strSchemaXSDPath = IO.Path.Combine(Application.StartupPath & "/schema/", strSchemaXML)
         ' m_objSAPApplication must be assigned before any addDetails call, since addDetails
         ' writes into it.
         m_objSAPApplication = New SAPApplication(Application.StartupPath, strSchemaXSDPath, "Details", "Document")

         'get the name of the Schema file used for the template type
         m_objSAPApplication.XML = strSchemaXML

         ' Each form type sets its own destination address from config.
         m_strToAddress = System.Configuration.ConfigurationSettings.AppSettings("Capture.sendToEmail.DoorsAndWindows")

         'add the common field
         'Applicant
         addDetails("App_title", r_objdatareader)
         addDetails("APP_FORENAME", r_objdatareader)
         addDetails("APP_SURNAME", r_objdatareader)
         addDetails("APP_add1", r_objdatareader)
         addDetails("APP_add2", r_objdatareader)
         addDetails("APP_add3", r_objdatareader)
         addDetails("APP_add4", r_objdatareader)
         addDetails("APP_postcode", r_objdatareader)
         addDetails("APP_tel", r_objdatareader)
         addDetails("APP_fax", r_objdatareader)
         addDetails("APP_email", r_objdatareader)

         'Applicant Agent Client
         addDetails("Age_title", r_objdatareader)
         addDetails("Age_foreNAME", r_objdatareader)
         addDetails("Age_SURNAME", r_objdatareader)
         addDetails("age_add1", r_objdatareader)
         addDetails("age_add2", r_objdatareader)
         addDetails("age_add3", r_objdatareader)
         addDetails("age_add4", r_objdatareader)
         addDetails("age_postcode", r_objdatareader)
         addDetails("age_tel", r_objdatareader)
         addDetails("age_fax", r_objdatareader)
         addDetails("age_email", r_objdatareader)

         'Work site    (Premise/property address from the "where is work proposed to take place" windows
         addDetails("loc_add1", r_objdatareader)
         addDetails("loc_add2", r_objdatareader)
         addDetails("loc_add3", r_objdatareader)
         addDetails("loc_add4", r_objdatareader)
         addDetails("loc_postcode", r_objdatareader)
         addDetails("loc_tel", r_objdatareader)
         addDetails("loc_fax", r_objdatareader)
         addDetails("loc_email", r_objdatareader)

         'application fields
         addDetails("work_desc", r_objdatareader)
         addDetails("EST_COST", r_objdatareader)

         'extra fields
         addDetails("PLANNING_PERMISSION", r_objdatareader)
         addDetails("PLANNING_PERMISSION_NUMBER", r_objdatareader)
         addDetails("GLAZING_TYPE", r_objdatareader)
         addDetails("GLAZING_GAP", r_objdatareader)
         addDetails("GLAZING_GAP_GAS", r_objdatareader)

         Return m_objSAPApplication

      Catch ex As Exception
         Tracer.Trace("Adding details to Regularisation certificate Notice XML object" + ex.Message, True, "", False)
      End Try
   End Function

   ''' <summary>
   ''' The following function will deal with the Regularisation certificates form.
   ''' It is filling up the SAP form with data from the schema SAPRegularisationCertificate1_0
   ''' </summary>
   ''' <param name="r_objdatareader">The datareader containing the record to build the XML schema for</param>
   ''' <remarks></remarks>
   Public Function RegularisationCertificateSubmission(ByRef r_objdatareader As OleDb.OleDbDataReader) As SAPApplication
      Try
         Dim strSchemaXML As String = "SAPRegularisationCertificate1_0.xsd"
         Dim strSchemaXSDPath As String = IO.Path.Combine(Application.StartupPath & "/schema/", strSchemaXML)
         m_objSAPApplication = New SAPApplication(Application.StartupPath, strSchemaXSDPath, "Details", "Document")

         'get the name of the Schema file used for the template type
         m_objSAPApplication.XML = strSchemaXML

         m_strToAddress = System.Configuration.ConfigurationSettings.AppSettings("Capture.sendToEmail.RegularisationCerts")

         'add the common fields
         'Applicant
         addDetails("App_title", r_objdatareader)
         addDetails("APP_FORENAME", r_objdatareader)
         addDetails("APP_SURNAME", r_objdatareader)
         addDetails("APP_add1", r_objdatareader)
         addDetails("APP_add2", r_objdatareader)
         addDetails("APP_add3", r_objdatareader)
         addDetails("APP_add4", r_objdatareader)
         addDetails("APP_postcode", r_objdatareader)
         addDetails("APP_tel", r_objdatareader)
         addDetails("APP_fax", r_objdatareader)
         addDetails("APP_email", r_objdatareader)

         'Applicant Agent Client
         addDetails("Age_title", r_objdatareader)
         addDetails("Age_foreNAME", r_objdatareader)
         addDetails("Age_SURNAME", r_objdatareader)
         addDetails("age_add1", r_objdatareader)
         addDetails("age_add2", r_objdatareader)
         addDetails("age_add3", r_objdatareader)
         addDetails("age_add4", r_objdatareader)
         addDetails("age_postcode", r_objdatareader)
         addDetails("age_tel", r_objdatareader)
         addDetails("age_fax", r_objdatareader)
         addDetails("age_email", r_objdatareader)

         'Work site    (Premise/property address from the "where is work proposed to take place" windows
         addDetails("loc_add1", r_objdatareader)
         addDetails("loc_add2", r_objdatareader)
         addDetails("loc_add3", r_objdatareader)
         addDetails("loc_add4", r_objdatareader)
         addDetails("loc_postcode", r_objdatareader)
         addDetails("loc_tel", r_objdatareader)
         addDetails("loc_fax", r_objdatareader)
         addDetails("loc_email", r_objdatareader)

         'application fields
         addDetails("work_desc", r_objdatareader)
         addDetails("WORK_DATE", r_objdatareader)
         addDetails("PRESENTUSE", r_objdatareader, "present_use")
         addDetails("PREVIOUSUSE", r_objdatareader, "previous_use")
         addDetails("EST_COST", r_objdatareader)


         'extra fields
         addDetails("FIREACT", r_objdatareader)
         addDetails("SERVICES_WATER", r_objdatareader)
         addDetails("SERVICES_FOUL", r_objdatareader)
         addDetails("SERVICES_SURFACE_WATER", r_objdatareader)
         Return m_objSAPApplication

      Catch ex As Exception
         Tracer.Trace("Adding details to Regularisation certificate Notice XML object" + ex.Message, True, "", False)
      End Try
   End Function

   ''' <summary>
   ''' The following function will deal with the Building Notice form.
   ''' It is filling up the SAP form with data from the schema SAPBuildingNotice1_0
   ''' </summary>
   ''' <param name="r_objdatareader">The datareader containing the record to build the XML schema for</param>
   ''' <remarks></remarks>
   Public Function BuildingNoticeSubmission(ByRef r_objdatareader As OleDb.OleDbDataReader) As SAPApplication
      Try
         Dim strSchemaXML As String = "SAPBuildingNotice1_0.xsd"
         Dim strSchemaXSDPath As String = IO.Path.Combine(Application.StartupPath & "/schema/", strSchemaXML)
         m_objSAPApplication = New SAPApplication(Application.StartupPath, strSchemaXSDPath, "Details", "Document")

         'get the name of the Schema file used for the template type
         m_objSAPApplication.XML = strSchemaXML

         m_strToAddress = System.Configuration.ConfigurationSettings.AppSettings("Capture.sendToEmail.BuildingNotice")

         'add the common fields
         'Applicant
         addDetails("App_title", r_objdatareader)
         addDetails("APP_FORENAME", r_objdatareader)
         addDetails("APP_SURNAME", r_objdatareader)
         addDetails("APP_add1", r_objdatareader)
         addDetails("APP_add2", r_objdatareader)
         addDetails("APP_add3", r_objdatareader)
         addDetails("APP_add4", r_objdatareader)
         addDetails("APP_postcode", r_objdatareader)
         addDetails("APP_tel", r_objdatareader)
         addDetails("APP_fax", r_objdatareader)
         addDetails("APP_email", r_objdatareader)

         'Applicant Agent Client
         addDetails("Age_title", r_objdatareader)
         addDetails("Age_foreNAME", r_objdatareader)
         addDetails("Age_SURNAME", r_objdatareader)
         addDetails("age_add1", r_objdatareader)
         addDetails("age_add2", r_objdatareader)
         addDetails("age_add3", r_objdatareader)
         addDetails("age_add4", r_objdatareader)
         addDetails("age_postcode", r_objdatareader)
         addDetails("age_tel", r_objdatareader)
         addDetails("age_fax", r_objdatareader)
         addDetails("age_email", r_objdatareader)

         'Work site    (Premise/property address from the "where is work proposed to take place" windows
         addDetails("loc_add1", r_objdatareader)
         addDetails("loc_add2", r_objdatareader)
         addDetails("loc_add3", r_objdatareader)
         addDetails("loc_add4", r_objdatareader)
         addDetails("loc_postcode", r_objdatareader)
         addDetails("loc_tel", r_objdatareader)
         addDetails("loc_fax", r_objdatareader)
         addDetails("loc_email", r_objdatareader)

         'application fields
         addDetails("work_desc", r_objdatareader)
         addDetails("lantac", r_objdatareader)
         addDetails("proposeduse", r_objdatareader, "use")
         addDetails("numberofstoreys", r_objdatareader, "number_storeys")
         addDetails("commencement_date", r_objdatareader)
         addDetails("est_cost", r_objdatareader)
         addDetails("add_info", r_objdatareader)

         Return m_objSAPApplication
      Catch ex As Exception
         Tracer.Trace("Adding details to Building Notice XML object : " & ex.Message, True, "", False)
      End Try
   End Function

   ''' <summary>
   ''' The following function will deal with the fullPlans submission form. 
   '''  It is filling up the SAP form with data from the schema SAPFullPlansSubmission1_0 schema.
   ''' </summary>
   ''' <param name="r_objDataReader">the database reader for the record to be built into the XML object</param>
   ''' <remarks></remarks>
   Public Function FullPlansSubmission(ByRef r_objDataReader As OleDb.OleDbDataReader) As SAPApplication
      Try
         Dim strSchemaXML As String = "SAPFullPlansSubmission1_0.xsd"
         Dim strSchemaXSDPath As String = IO.Path.Combine(Application.StartupPath & "/schema/", strSchemaXML)
         m_objSAPApplication = New SAPApplication(Application.StartupPath, strSchemaXSDPath, "Details", "Document")

         'get the name of the Schema file used for the template type
         m_objSAPApplication.XML = strSchemaXML
         m_strToAddress = System.Configuration.ConfigurationSettings.AppSettings("Capture.sendToEmail.FullPlans")
         'add the common field
         'Applicant
         addDetails("App_title", r_objDataReader)
         addDetails("APP_FORENAME", r_objDataReader)
         addDetails("APP_SURNAME", r_objDataReader)
         addDetails("APP_add1", r_objDataReader)
         addDetails("APP_add2", r_objDataReader)
         addDetails("APP_add3", r_objDataReader)
         addDetails("APP_add4", r_objDataReader)
         addDetails("APP_postcode", r_objDataReader)
         addDetails("APP_tel", r_objDataReader)
         addDetails("APP_fax", r_objDataReader)
         addDetails("APP_email", r_objDataReader)

         'Applicant Agent Client
         addDetails("Age_title", r_objDataReader)
         addDetails("Age_foreNAME", r_objDataReader)
         addDetails("Age_SURNAME", r_objDataReader)
         addDetails("age_add1", r_objDataReader)
         addDetails("age_add2", r_objDataReader)
         addDetails("age_add3", r_objDataReader)
         addDetails("age_add4", r_objDataReader)
         addDetails("age_postcode", r_objDataReader)
         addDetails("age_tel", r_objDataReader)
         addDetails("age_fax", r_objDataReader)
         addDetails("age_email", r_objDataReader)

         'Work site    (Premise/property address from the "where is work proposed to take place" windows
         addDetails("loc_add1", r_objDataReader)
         addDetails("loc_add2", r_objDataReader)
         addDetails("loc_add3", r_objDataReader)
         addDetails("loc_add4", r_objDataReader)
         addDetails("loc_postcode", r_objDataReader)
         addDetails("loc_tel", r_objDataReader)
         addDetails("loc_fax", r_objDataReader)
         addDetails("loc_email", r_objDataReader)

         'application fields
         addDetails("work_desc", r_objDataReader)
         addDetails("lantac", r_objDataReader)
         addDetails("proposeduse", r_objDataReader, "use")
         addDetails("FIREACT", r_objDataReader)
         addDetails("CONSENT", r_objDataReader)
         addDetails("est_cost", r_objDataReader)
         addDetails("add_info", r_objDataReader)
         '--------------------------------------------------------------------------------
         '  new fields not already in schema
         '--------------------------------------------------------------------------------
         addDetails("NEW_BUILDING", r_objDataReader)

         Return m_objSAPApplication
      Catch ex As Exception
         Tracer.Trace("Adding details to Full Plans XML object" + ex.Message, True, "", False)
      End Try
   End Function

#End Region

   Private Function addDetails(ByVal v_field As String, ByRef r_objDataReader As OleDb.OleDbDataReader)
      Try
         ' Empty and null values are skipped, because DBNull.ToString gives "", so the XML field
         ' stays unset. A missing column is traced, and the caller goes on with the next field.
         If r_objDataReader.Item(v_field).ToString <> "" Then
            m_objSAPApplication(v_field) = r_objDataReader.Item(v_field).ToString
         End If
      Catch ex As Exception
         Tracer.Trace("Adding " & v_field & ". Field name does not match XML field. " & ex.Message, True, "", False)
      End Try
   End Function
   ''' <summary>
   ''' Use this overload when the database column and the XML field names differ, for example
   ''' proposeduse filling use.
   ''' </summary>
   Private Function addDetails(ByVal v_DBfield As String, ByRef r_objDataReader As OleDb.OleDbDataReader, ByRef r_xmlfield As String)
      Try
         If r_objDataReader.Item(v_DBfield).ToString <> "" Then
            m_objSAPApplication(r_xmlfield) = r_objDataReader.Item(v_DBfield).ToString
         End If
      Catch ex As Exception
         Tracer.Trace("Trying to add database field: " & v_DBfield & " to XML field: " & r_xmlfield & " " & ex.Message, True, "", False)
      End Try
   End Function

#End Region

End Class
