''' <summary>
''' Fills fields of an XML document with values from OleDb data readers. It uses a Jet metadata
''' database that maps each scan-image field name to an XML element name and a pipe-separated chain
''' of ancestor names. For each archive row of a serial number it packs the image into a CAB file
''' and appends a cloned FileAttachment entry to the document. The metadata queries open their
''' connections through MakeMetaDataConnection, except GetFldnameGivenXMLInfo, which uses the
''' caller's connection; archive queries take a connection string from the caller. consolidate
''' copies non-empty FLD, NUM, MEM and YN column values between archive rows that share a serial
''' number but belong to different templates. Most methods catch their own exceptions, trace them
''' and return False, Nothing or a fallback value, so callers see failures only through those
''' returns.
''' </summary>
Public Class Common
    Inherits GUI.SMTPEMail
    ''' <summary>
    ''' Receives the full text of the exception caught in send, from either the mail call or the
    ''' outer handler.
    ''' </summary>
    Private errorMessage As String
    ''' <summary>
    ''' Jet OLE DB connection string, built once in the constructor and used to open a new
    ''' connection on every MakeMetaDataConnection call.
    ''' </summary>
    Private m_strMetaDataConnString As String
    ''' <summary>
    ''' Gives the base class the Errors folder under the application's start folder, the name
    ''' "Capture1.3" and an empty third argument, then builds the metadata connection string.
    ''' </summary>
    Public Sub New()
        'Set all class level variables
        MyBase.New(System.Windows.Forms.Application.StartupPath & "\Errors\", "Capture1.3", "")
        ' The location setting is appended unchanged, so if it is missing the Data Source is empty
        ' and every MakeMetaDataConnection call traces a failure and returns Nothing.
        m_strMetaDataConnString = "Provider=Microsoft.Jet.OLEDB.4.0; Ole DB Services=-4;Data Source=" & _
       System.Configuration.ConfigurationSettings.AppSettings("Capture.MetaDataBase.Location")
    End Sub

#Region "Populate XML information"


    ''' <summary>
    ''' Writes the raw serial number into every RefNum element, and its formatRefNo form into every
    ''' FormattedRefNum element, whose parent is named Proposal, ignoring case; serial "42" gives
    ''' "DC-00000042".
    ''' </summary>
    Public Function PopulateNonTemplateInformation(ByRef m_objResolutionXMLDoc As System.Xml.XmlDocument, ByVal v_serialnumber As String)
        'This function will add all of the information specific to this job
        'Add to document header
        addDetailsdirect(m_objResolutionXMLDoc, v_serialnumber, "RefNum", "Proposal")
        addDetailsdirect(m_objResolutionXMLDoc, formatRefNo(v_serialnumber), "FormattedRefNum", "Proposal")
    End Function

    ''' <summary>
    ''' Copies answers from the caller's current row into the document, one for each field defined
    ''' in the metadata for that row's templateid; the caller's reader must already be positioned on
    ''' a row. Returns True once every field row has been walked, and False after any exception,
    ''' which also skips the remaining fields.
    ''' </summary>
    Public Function PopulateGenericItems(ByRef m_objResolutionXMLDoc As System.Xml.XmlDocument, ByRef r_objDataReader As System.Data.OleDb.OleDbDataReader) As Boolean
        Dim conn As System.Data.OleDb.OleDbConnection
        Dim cmd As System.Data.OleDb.OleDbCommand
        Dim objDataReader2 As System.Data.OleDb.OleDbDataReader
        Dim strSQl As String
        Dim AddtoXML As Boolean
        Dim strdocumentType As String
        Try
            ' If the connection cannot be opened this is Nothing, ExecuteReader below throws, and
            ' the catch returns False.
            conn = MakeMetaDataConnection()
            'Get all of the answers
            strSQl = "SELECT Fields.*, AppFormPages.TemplateID " & _
                    " FROM AppFormPages INNER JOIN Fields ON AppFormPages.ID_AppFormPage = Fields.ID_AppFormPage " & _
                    " WHERE (((AppFormPages.TemplateID)=?));"
            cmd = New System.Data.OleDb.OleDbCommand(strSQl, conn)
            cmd.CommandType = CommandType.Text
            ' Convert.ToString turns a DBNull template id into "" rather than throwing, so the
            ' query still runs.
            cmd.Parameters.Add("?", Convert.ToString(r_objDataReader("templateid")))
            objDataReader2 = cmd.ExecuteReader
            ' A field row is used only when its scan-image name is non-null and both its XML
            ' element name and its parentage are non-null and non-empty; an empty scan-image name
            ' still passes, because only null is tested for it.
            While objDataReader2.Read()
                AddtoXML = True
                If IsDBNull(objDataReader2("scanimagefieldname")) Then AddtoXML = False
                If IsDBNull(objDataReader2("XMLelementName")) Then
                    AddtoXML = False
                Else
                    If Len(objDataReader2("XMLelementName")) = 0 Then AddtoXML = False
                End If
                If IsDBNull(objDataReader2("xmlparentage")) Then
                    AddtoXML = False
                Else
                    If Len(objDataReader2("xmlparentage")) = 0 Then AddtoXML = False
                End If
                ' addDetailsPlanning catches its own errors, so an element it cannot place or a
                ' column the reader lacks is traced and the loop moves on to the next field.
                If AddtoXML Then addDetailsPlanning(m_objResolutionXMLDoc, objDataReader2("scanimagefieldname"), r_objDataReader, objDataReader2("XMLelementName"), objDataReader2("xmlparentage"))
            End While
            objDataReader2.Close()
            conn.Close()
            Return True
        Catch ex As Exception
            Tracer.Trace("Error in PopulateGenericItems" & ex.Message, True, "", False)
            Return False
        Finally
            ' Runs on both paths; closing an OleDbConnection that is already closed is allowed.
            If Not conn Is Nothing Then conn.Close()
        End Try
    End Function

    ''' <summary>
    ''' Checks the addresses, builds the message through the inherited CreateBaseMailMessage with
    ''' the given SMTP server, adds attachments through AddAttachments and sends it. Returns
    ''' RESULT_SUCESSFUL on success, RESULT_ERROR_GENERAL for a missing address or message,
    ''' AddAttachments' own code unchanged when that step fails, and RESULT_ERROR_MESSAGE_SEND for
    ''' any exception.
    ''' </summary>
    Public Function send(ByVal v_strTo As String, ByVal v_strFrom As String, ByVal v_strSubject As String, _
                         ByVal v_strEMailBody As String, ByVal v_strSMTPServer As String, _
                         ByVal v_objAttachments As System.Collections.ArrayList) As ClassResult
        Dim objSMTP As System.Web.Mail.SmtpMail
        Dim objMessage As System.Web.Mail.MailMessage
        Dim retcode As ClassResult
        Dim ex As Exception
        Try
            ' In Visual Basic a Nothing string also equals "", so an unset address is rejected
            ' here as well.
            If v_strTo = "" Then
                Tracer.Trace("Email to not set", True, "Sending Email", False)
                Return ClassResult.RESULT_ERROR_GENERAL
            End If
            If v_strFrom = "" Then
                Tracer.Trace("Email from not set", True, "Sending Email", False)
                Return ClassResult.RESULT_ERROR_GENERAL
            End If
            objMessage = CreateBaseMailMessage(v_strSMTPServer)
            If objMessage Is Nothing Then
                Tracer.Trace("Email message not created", True, "Sending Email", False)
                Return ClassResult.RESULT_ERROR_GENERAL
            End If
            objMessage.To = v_strTo
            objMessage.From = v_strFrom
            objMessage.Subject = v_strSubject
            objMessage.Body = v_strEMailBody
            ' Nothing means no attachments; an empty list is still handed to AddAttachments.
            If Not v_objAttachments Is Nothing Then
                retcode = AddAttachments(objMessage, v_objAttachments)
                If retcode <> ClassResult.RESULT_SUCESSFUL Then
                    Tracer.Trace("Sending Email - Adding attachment""Error creating" & retcode, True, "", False)
                    Return retcode
                End If
            End If
            ' objSMTP is never assigned, but Send is a shared member of SmtpMail, so Visual Basic
            ' calls it without evaluating the variable.
            Try
                'Send e-mail
                objSMTP.Send(objMessage)
                Return ClassResult.RESULT_SUCESSFUL
            Catch objException As Exception
                errorMessage = objException.ToString
                Tracer.Trace("Final Sending Email" & objException.Message, True, "", False)
                ' Walks the InnerException chain to its end and traces each level, so every nested
                ' cause reaches the trace, not only the outermost message.
                Do Until IsNothing(objException.InnerException)
                    Tracer.Trace("InnerException details" & objException.InnerException.ToString, True, "", False)
                    objException = objException.InnerException
                Loop
                Return ClassResult.RESULT_ERROR_MESSAGE_SEND
            End Try
        Catch exError As Exception
            errorMessage = exError.ToString
            Return ClassResult.RESULT_ERROR_MESSAGE_SEND
        End Try
    End Function

    ''' <summary>
    ''' Among all elements named v_XMLElementname, taken in document order, finds the first whose
    ''' ancestors match the pipe-separated v_parentage, nearest parent first, and sets its text to
    ''' r_objDataReader(v_field).ToString. For example, "Applicant|Proposal" matches an element
    ''' whose parent is Applicant and whose grandparent is Proposal, compared ignoring case. Empty
    ''' segments, as in "Applicant||Proposal", are skipped. If no element matches, nothing is
    ''' written.
    ''' </summary>
    Public Shared Function addDetailsPlanning(ByRef r_objResolutionXMLDoc As System.Xml.XmlDocument, ByVal v_field As String, ByRef r_objDataReader As System.Data.OleDb.OleDbDataReader, ByVal v_XMLElementname As String, ByVal v_parentage As String)
        'add an individual answer to the resolution and planning XML Document
        'basically iterate through all the different XML tags with this name until we find the right one.
        Dim objXMLNode As System.Xml.XmlNode
        Dim objNodeList As System.Xml.XmlNodeList
        Dim objXMLParentNode As System.Xml.XmlNode
        Dim Count As Integer
        Dim objNodesplit
        Dim intfield As Integer
        Dim intsplitpoint As Integer
        Dim boolmatch
        Dim arrargs As System.Object()
        Dim Name As String
        Dim Value As Object

        Try
            objNodesplit = v_parentage.Split("|")
            objNodeList = r_objResolutionXMLDoc.GetElementsByTagName(v_XMLElementname)
            ' boolmatch starts True, so when the document has no element of this name the loop is
            ' skipped, objXMLNode stays Nothing, and the write below throws into the catch, which
            ' traces the element and its parentage.
            boolmatch = True
            For Count = 0 To objNodeList.Count - 1 Step 1
                objXMLNode = objNodeList.Item(Count)
                boolmatch = True
                objXMLParentNode = objXMLNode.ParentNode
                ' Each matching segment moves the check one level up. After a mismatch the walk
                ' stays on the same ancestor, and boolmatch remains False for this element
                ' whatever the later segments give.
                For intfield = 0 To objNodesplit.length - 1 Step 1
                    If Not objNodesplit(intfield) = "" Then
                        If UCase((objXMLParentNode.Name.ToString)) = UCase(objNodesplit(intfield)) Then
                            objXMLParentNode = objXMLParentNode.ParentNode
                        Else
                            boolmatch = False
                        End If
                    End If
                Next
                ' Stops at the first matching element, so later elements with the same name and
                ' ancestry keep their text.
                If boolmatch Then Exit For
            Next
            If boolmatch Then
                ' The column is looked up by name, and a v_field the reader lacks throws into the
                ' catch; a DBNull answer gives "" through ToString, which clears the element.
                objXMLNode.InnerText = r_objDataReader(v_field).ToString
            End If
        Catch ex As Exception

            Tracer.Trace(ex.Message, True, "Adding " & v_field & ". Field name (" & v_field & ") does not match XML field (" & v_XMLElementname & " - " & v_parentage & ")", False)


        End Try
    End Function

    ''' <summary>
    ''' Writes v_valuetoInsert into every element named r_elementname whose parent, grandparent,
    ''' great-grandparent and great-great-grandparent names equal the four given names. The names
    ''' are compared with = rather than the UCase used by the one-ancestor overload. A partial match
    ''' that runs out of ancestors meets a Nothing parent and throws; the catch then ends the loop,
    ''' so later elements are not written.
    ''' </summary>
    Public Shared Function addDetailsdirect(ByRef r_objResolutionXMLDoc As System.Xml.XmlDocument, ByVal v_valuetoInsert As String, ByRef r_elementname As String, ByRef r_parentName As String, ByRef r_grandParentName As String, ByRef r_GreatGrandParentName As String, ByRef r_GreatGreatGrandParentName As String)
        Dim Count As Integer
        Dim objNodeList As System.Xml.XmlNodeList
        Dim objXMLNode As System.Xml.XmlNode
        Dim ex As Exception
        Try
            objNodeList = r_objResolutionXMLDoc.GetElementsByTagName(r_elementname)
            For Count = 0 To objNodeList.Count - 1 Step 1
                If objNodeList.Item(Count).ParentNode.Name.ToString = r_parentName Then
                    If objNodeList.Item(Count).ParentNode.ParentNode.Name.ToString = r_grandParentName Then
                        If objNodeList.Item(Count).ParentNode.ParentNode.ParentNode.Name.ToString = r_GreatGrandParentName Then
                            If objNodeList.Item(Count).ParentNode.ParentNode.ParentNode.ParentNode.Name.ToString = r_GreatGreatGrandParentName Then
                                objXMLNode = objNodeList.Item(Count)
                                objXMLNode.InnerText = v_valuetoInsert.ToString
                            End If
                        End If
                    End If
                End If
            Next
        Catch ex
            Tracer.Trace(ex.Message, True, "Trying to add database value: " & v_valuetoInsert & " to XML field: " & r_elementname, False)
        End Try
    End Function
    ''' <summary>
    ''' Same search as the four-ancestor overload, checking parent, grandparent and
    ''' great-grandparent; every matching element is written, not only the first.
    ''' </summary>
    Public Shared Function addDetailsdirect(ByRef r_objResolutionXMLDoc As System.Xml.XmlDocument, ByVal v_valuetoInsert As String, ByRef r_elementname As String, ByRef r_parentName As String, ByRef r_grandParentName As String, ByRef r_GreatGrandParentName As String)
        Dim Count As Integer
        Dim objNodeList As System.Xml.XmlNodeList
        Dim objXMLNode As System.Xml.XmlNode
        Dim ex As Exception
        Try
            objNodeList = r_objResolutionXMLDoc.GetElementsByTagName(r_elementname)
            For Count = 0 To objNodeList.Count - 1 Step 1
                If objNodeList.Item(Count).ParentNode.Name.ToString = r_parentName Then
                    If objNodeList.Item(Count).ParentNode.ParentNode.Name.ToString = r_grandParentName Then
                        If objNodeList.Item(Count).ParentNode.ParentNode.ParentNode.Name.ToString = r_GreatGrandParentName Then
                            objXMLNode = objNodeList.Item(Count)
                            objXMLNode.InnerText = v_valuetoInsert.ToString
                        End If
                    End If
                End If
            Next
        Catch ex
            Tracer.Trace(ex.Message, True, "Trying to add database value: " & v_valuetoInsert & " to XML field: " & r_elementname, False)
        End Try
    End Function
    ''' <summary>
    ''' Same search checking only parent and grandparent names, with = comparison; every match is
    ''' written, and a partial match with no grandparent ends the loop through the catch.
    ''' </summary>
    Public Shared Function addDetailsdirect(ByRef r_objResolutionXMLDoc As System.Xml.XmlDocument, ByVal v_valuetoInsert As String, ByRef r_elementname As String, ByRef r_parentName As String, ByRef r_grandParentName As String)
        Dim Count As Integer
        Dim objNodeList As System.Xml.XmlNodeList
        Dim objXMLNode As System.Xml.XmlNode
        Dim ex As Exception
        Try
            objNodeList = r_objResolutionXMLDoc.GetElementsByTagName(r_elementname)
            For Count = 0 To objNodeList.Count - 1 Step 1
                If objNodeList.Item(Count).ParentNode.Name.ToString = r_parentName Then
                    If objNodeList.Item(Count).ParentNode.ParentNode.Name.ToString = r_grandParentName Then
                        objXMLNode = objNodeList.Item(Count)
                        objXMLNode.InnerText = v_valuetoInsert.ToString
                    End If
                End If
            Next
        Catch ex
            Tracer.Trace(ex.Message, True, "Trying to add database value: " & v_valuetoInsert & " to XML field: " & r_elementname, False)
        End Try
    End Function

    ''' <summary>
    ''' This is the only overload that compares the parent name ignoring case. Because it never
    ''' looks past the parent, it cannot run out of ancestors, and every element of that name under
    ''' such a parent receives the value.
    ''' </summary>
    Public Shared Function addDetailsdirect(ByRef r_objResolutionXMLDoc As System.Xml.XmlDocument, ByVal v_valuetoInsert As String, ByRef r_elementname As String, ByRef r_parentName As String)
        Dim Count As Integer
        Dim objNodeList As System.Xml.XmlNodeList
        Dim objXMLNode As System.Xml.XmlNode
        Dim ex As Exception
        Try
            objNodeList = r_objResolutionXMLDoc.GetElementsByTagName(r_elementname)
            For Count = 0 To objNodeList.Count - 1 Step 1
                If UCase(objNodeList.Item(Count).ParentNode.Name.ToString) = UCase(r_parentName) Then
                    objXMLNode = objNodeList.Item(Count)
                    objXMLNode.InnerText = v_valuetoInsert.ToString
                End If
            Next
        Catch ex
            Tracer.Trace(ex.Message, True, "Trying to add database value: " & v_valuetoInsert & " to XML field: " & r_elementname, False)
        End Try

    End Function

    ''' <summary>
    ''' For each archive row with the reader's current serial number, packs the image file into a
    ''' CAB, stores the CAB and file paths on that row, and appends a FileAttachment entry to
    ''' v_objXMLdocument. It then writes r_XMLFilename into the first FileName element. Returns True
    ''' after all rows, or False when a path is empty, a CAB cannot be made, or any exception
    ''' occurs. Rows handled before a failure keep their committed updates and their XML entries.
    ''' </summary>
    Public Shared Function PopulateFileAttachmentLeaves(ByRef r_ConnString As String, ByRef r_objDataReader As System.Data.OleDb.OleDbDataReader, ByVal v_objXMLdocument As System.Xml.XmlDocument, ByRef r_XMLFilename As String, ByVal v_apptype As String) As Boolean
        Dim objOleDbConnection As System.Data.OleDb.OleDbConnection
        Dim objOleDbConnectionLOCAL As System.Data.OleDb.OleDbConnection
        Dim objOleDbCommandLOCAL As System.Data.OleDb.OleDbCommand
        Dim objOleDbCommand1 As System.Data.OleDb.OleDbCommand
        Dim objOleDbTrans2 As System.Data.OleDb.OleDbTransaction
        Dim objOleDbDataReader As System.Data.OleDb.OleDbDataReader
        Dim strSQL As String
        Dim strSQL1 As String
        Dim intaffectedrecords As Integer
        Dim errMsg As String
        Dim blnrollback As Boolean
        Dim strFilePath As String
        Dim strCheckFileName As String
        Dim objCommon As Common

        Dim strCABFilePath As String
        Dim lngResult As Long
        Dim retcode As Boolean
        Dim strEmailErrorPath As String
        Dim strCABarcDirectory As String
        Dim objException As Exception
        Dim objXMLNode As System.Xml.XmlNode
        Dim objSMTP As SMTPEMail
        Dim fileall As Boolean
        Dim strFileDescription As String
        Try
            ' Two connections on the same database are used. The first carries the archive reader
            ' for the whole loop; the second runs each update while that reader is still open and
            ' is opened and closed once per row.
            objOleDbConnection = New System.Data.OleDb.OleDbConnection
            objOleDbConnection.ConnectionString = r_ConnString
            objOleDbConnection.Open()
            objOleDbConnectionLOCAL = New System.Data.OleDb.OleDbConnection
            objOleDbConnectionLOCAL.ConnectionString = r_ConnString
            strSQL = "select * from archive where [serialnumber] = ?"
            objOleDbCommandLOCAL = New System.Data.OleDb.OleDbCommand(strSQL, objOleDbConnection)
            objOleDbCommandLOCAL.CommandType = CommandType.Text
            objOleDbCommandLOCAL.Parameters.Add("?", r_objDataReader("serialnumber").ToString)
            objOleDbDataReader = objOleDbCommandLOCAL.ExecuteReader
            strEmailErrorPath = System.Configuration.ConfigurationSettings.AppSettings("Capture.EmailErrorLocation")
            strCABarcDirectory = System.Configuration.ConfigurationSettings.AppSettings("Capture.CABARCDirectory")
            ' Built once before the loop from the e-mail error and CAB archiver settings; here it
            ' is used only for its CAB path and CAB creation helpers.
            objSMTP = New SMTPEMail(strEmailErrorPath, "Capture", strCABarcDirectory)
            While objOleDbDataReader.Read
                'Retrieve the images
                strFilePath = System.Configuration.ConfigurationSettings.AppSettings("Capture.FileLocation") & objOleDbDataReader("imagereference")
                strFileDescription = objOleDbDataReader("mem01").ToString
                strCheckFileName = System.IO.Path.GetFileName(strFilePath)

                ' The checked name goes into the FileName leaf of the XML, while strFilePath is
                ' stored unchanged in the archive row.
                strCheckFileName = SAPApplication.CheckDocumentName(strCheckFileName)
                strCABFilePath = objSMTP.GetCABFileFullPath(strFilePath)
                ' An empty path or a failed CAB returns False at once and stops the remaining
                ' rows; only the CAB failure shows a message box.
                If strFilePath <> "" Then
                    lngResult = objSMTP.CreateCABFile(strCABFilePath, strFilePath)
                    If lngResult <> ClassResult.RESULT_SUCESSFUL Then
                        MsgBox("Error creating CAB file")
                        retcode = False
                        Return False
                    Else
                        retcode = True
                    End If
                Else
                    retcode = False
                    Return False
                End If

                If retcode Then
                    'Update document list
                    If objOleDbConnectionLOCAL.State <> ConnectionState.Open Then
                        objOleDbConnectionLOCAL.Open()
                    End If
                    ' recordid selects the row just packed; it receives the full CAB path and the
                    ' full source path.
                    strSQL1 = "update archive set cabfilename=?, filename = ? where recordid = ?"
                    objOleDbTrans2 = objOleDbConnectionLOCAL.BeginTransaction(IsolationLevel.ReadCommitted)
                    objOleDbCommand1 = New System.Data.OleDb.OleDbCommand(strSQL1, objOleDbConnectionLOCAL, objOleDbTrans2)
                    objOleDbCommand1.CommandType = CommandType.Text
                    objOleDbCommand1.Parameters.Add("?", strCABFilePath & "")
                    objOleDbCommand1.Parameters.Add("?", strFilePath)
                    objOleDbCommand1.Parameters.Add("?", objOleDbDataReader("recordid"))
                    intaffectedrecords = objOleDbCommand1.ExecuteNonQuery()
                    ' More than one affected row rolls the update back; zero or one row commits,
                    ' so a recordid that matches nothing goes through without notice.
                    If intaffectedrecords > 1 Then
                        objOleDbTrans2.Rollback()
                        MsgBox("too many records affected - cancelling process")
                    Else
                        objOleDbTrans2.Commit()
                    End If
                    objOleDbCommand1.Dispose()
                    ' Closing the connection after each row lets the State check above reopen it
                    ' for the next row.
                    objOleDbConnectionLOCAL.Close()

                    'Add XML file leaf
                    objCommon = New Common()
                    objCommon.addfileAttachmentLeavesPP(v_objXMLdocument, strCheckFileName, strFileDescription, strCABFilePath & "", v_apptype)
                End If
            End While
            objOleDbDataReader.Close()
            ' With no FileName element Item(0) is Nothing, and the exception lands in the catch,
            ' which returns False even though every row was already processed.
            objXMLNode = v_objXMLdocument.GetElementsByTagName("FileName").Item(0)
            objXMLNode.InnerText = r_XMLFilename
            objOleDbConnection.Close()
            Return True
        Catch exError As Exception
            ' This method reports to the user through message boxes rather than through Tracer.
            MsgBox(exError.Message)
            MsgBox(exError.Source)
            Return False
        Finally
            ' Closing the connections also closes the reader and rolls back an open transaction.
            If Not objOleDbConnection Is Nothing Then objOleDbConnection.Close()
            If Not objOleDbConnectionLOCAL Is Nothing Then objOleDbConnectionLOCAL.Close()
        End Try
    End Function

    ''' <summary>
    ''' Fills the first child of the first element named v_apptype in place, without cloning, using
    ''' addnodevalue, so child names must match exactly and missing children are skipped silently.
    ''' The application type comes before the CAB file name here, unlike in
    ''' addfileAttachmentLeavesPP. Drawing, revision and sheet are fixed at "1", "a" and "1".
    ''' </summary>
    Public Function addapplicationformLeaves(ByVal v_objXMLdocument As System.Xml.XmlDocument, ByVal v_strCheckFileName As String, ByVal v_filedescription As String, ByVal v_apptype As String, ByVal v_CabFileName As String)
        Dim objAttachementsNode As System.Xml.XmlNode
        Dim objFileAttachmentNode As System.Xml.XmlNode
        Try
            objAttachementsNode = v_objXMLdocument.GetElementsByTagName(v_apptype).Item(0)
            objFileAttachmentNode = objAttachementsNode.FirstChild
            addnodevalue("FileName", objFileAttachmentNode, System.IO.Path.GetFileName(v_strCheckFileName))
            addnodevalue("Description", objFileAttachmentNode, v_filedescription)
            addnodevalue("CABFilename", objFileAttachmentNode, System.IO.Path.GetFileName(v_CabFileName))
            addnodevalue("DrawingNumber", objFileAttachmentNode, "1")
            addnodevalue("RevisionNumber", objFileAttachmentNode, "a")
            addnodevalue("SheetNumber", objFileAttachmentNode, "1")
            addnodevalue("AssociatedApplication", objFileAttachmentNode, v_apptype)
        Catch ex As Exception
            Tracer.Trace(ex.Message, True, "Populating Wrapper file attachment leaves", False)
        End Try
    End Function

    ''' <summary>
    ''' Selects direct children through the XPath name v_nodename, so the match is case-sensitive,
    ''' and sets the text of the first one. When none exists, Item(0) is Nothing and the exception
    ''' is swallowed, so the value is dropped without any trace.
    ''' </summary>
    Private Function addnodevalue(ByVal v_nodename As String, ByRef r_node As System.Xml.XmlNode, ByVal v_nodevalue As String)
        Try
            Dim NodeList As System.Xml.XmlNodeList
            Dim objxmlItemNode As System.Xml.XmlNode
            NodeList = r_node.SelectNodes(v_nodename)
            objxmlItemNode = NodeList.Item(0)
            objxmlItemNode.InnerText = v_nodevalue
        Catch
        End Try
    End Function

    ''' <summary>
    ''' Scans the direct children and sets the text of the first whose name equals v_nodename
    ''' ignoring case, then returns; unlike addnodevalue it matches "filename" as well as
    ''' "FileName". If no child matches, nothing is written and nothing is reported.
    ''' </summary>
    Private Function addnodevaluePP(ByVal v_nodename As String, ByRef r_node As System.Xml.XmlNode, ByVal v_nodevalue As String)
        Try
            Dim NodeList As System.Xml.XmlNodeList
            Dim objxmlItemNode As System.Xml.XmlNode
            Dim count As Integer
            NodeList = r_node.ChildNodes
            For count = 0 To NodeList.Count
                If UCase(NodeList.Item(count).Name) = UCase(v_nodename) Then
                    objxmlItemNode = NodeList.Item(count)
                    objxmlItemNode.InnerText = v_nodevalue
                    Exit Function
                End If
            Next
        Catch
        End Try
    End Function

    ''' <summary>
    ''' Removes the zero-based r_index-th element named v_nodename in document order, clearing its
    ''' children and attributes before detaching it. Each call queries the document afresh, so after
    ''' index 0 is removed the former index 1 becomes index 0. There is no handler: an index at or
    ''' past the element count gives Nothing, and the exception reaches the caller.
    ''' </summary>
    Public Function deletenode(ByVal v_objXMLdocument As System.Xml.XmlDocument, ByVal v_nodename As String, ByRef r_index As Integer)
        'This deletes a node from the XML doc - the one selected by an index
        Dim objXMLNode As System.Xml.XmlNode
        Dim node2 As System.Xml.XmlNode
        objXMLNode = v_objXMLdocument.GetElementsByTagName(v_nodename).Item(r_index)
        objXMLNode.RemoveAll()
        objXMLNode.ParentNode.RemoveChild(objXMLNode)
    End Function

    ''' <summary>
    ''' Deep-clones the first FileAttachment element, appends the copy as the last child of the
    ''' first FileAttachments element, and fills its leaves through addnodevaluePP. Leaves that are
    ''' not found keep the text copied from the original. Drawing, revision and sheet are fixed at
    ''' "1", "a" and "1". A missing FileAttachments or FileAttachment element throws at the clone or
    ''' the append, and the catch traces it.
    ''' </summary>
    Public Function addfileAttachmentLeavesPP(ByVal v_objXMLdocument As System.Xml.XmlDocument, ByVal v_strCheckFileName As String, ByVal v_filedescription As String, ByVal v_CABFileName As String, ByVal v_Applicationtype As String)
        Dim objAttachementsNode As System.Xml.XmlNode
        Dim objFileAttachmentNode As System.Xml.XmlNode
        Dim objFileAttachmentNodeOriginal As System.Xml.XmlNode
        Dim objFileAttachmentNodeList As System.Xml.XmlNodeList
        Try
            objAttachementsNode = v_objXMLdocument.GetElementsByTagName("FileAttachments").Item(0)
            objFileAttachmentNodeOriginal = v_objXMLdocument.GetElementsByTagName("FileAttachment").Item(0)
            objFileAttachmentNode = objFileAttachmentNodeOriginal.CloneNode(True)
            objAttachementsNode.AppendChild(objFileAttachmentNode)
            ' Only the file-name parts of the two paths are written; a path ending in "scan1.cab"
            ' gives "scan1.cab".
            addnodevaluePP("FileName", objFileAttachmentNode, System.IO.Path.GetFileName(v_strCheckFileName))
            addnodevaluePP("Description", objFileAttachmentNode, v_filedescription)
            addnodevaluePP("CABFilename", objFileAttachmentNode, System.IO.Path.GetFileName(v_CABFileName))
            addnodevaluePP("DrawingNumber", objFileAttachmentNode, "1")
            addnodevaluePP("RevisionNumber", objFileAttachmentNode, "a")
            addnodevaluePP("SheetNumber", objFileAttachmentNode, "1")
            addnodevaluePP("AssociatedApplication", objFileAttachmentNode, v_Applicationtype)
        Catch ex As Exception
            Tracer.Trace(ex.Message, True, "Populating Wrapper file attachment leaves", False)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same cloning as addfileAttachmentLeavesPP, but fills the leaves through
    ''' addnodevalue, so names must match case exactly. Drawing, sheet and revision come from the
    ''' caller; the arguments arrive in that order, while the leaves are written as drawing,
    ''' revision, sheet.
    ''' </summary>
    Public Function addfileAttachmentLeaves(ByVal v_objXMLdocument As System.Xml.XmlDocument, ByVal v_strCheckFileName As String, ByVal v_filedescription As String, ByVal v_CABFileName As String, ByVal v_Applicationtype As String, ByVal v_DrawingNumber As String, ByVal v_SheetNumber As String, ByVal v_RevisionNumber As String)
        Dim objAttachementsNode As System.Xml.XmlNode
        Dim objFileAttachmentNode As System.Xml.XmlNode
        Dim objFileAttachmentNodeOriginal As System.Xml.XmlNode
        Dim objFileAttachmentNodeList As System.Xml.XmlNodeList
        Try
            objAttachementsNode = v_objXMLdocument.GetElementsByTagName("FileAttachments").Item(0)
            objFileAttachmentNodeOriginal = v_objXMLdocument.GetElementsByTagName("FileAttachment").Item(0)
            objFileAttachmentNode = objFileAttachmentNodeOriginal.CloneNode(True)
            objAttachementsNode.AppendChild(objFileAttachmentNode)
            addnodevalue("FileName", objFileAttachmentNode, System.IO.Path.GetFileName(v_strCheckFileName))
            addnodevalue("Description", objFileAttachmentNode, v_filedescription)
            addnodevalue("CABFilename", objFileAttachmentNode, System.IO.Path.GetFileName(v_CABFileName))
            addnodevalue("DrawingNumber", objFileAttachmentNode, v_DrawingNumber)
            addnodevalue("RevisionNumber", objFileAttachmentNode, v_RevisionNumber)
            addnodevalue("SheetNumber", objFileAttachmentNode, v_SheetNumber)
            addnodevalue("AssociatedApplication", objFileAttachmentNode, v_Applicationtype)
        Catch ex As Exception
            Tracer.Trace(ex.Message, True, "Populating Wrapper file attachment leaves", False)
        End Try
    End Function
    ''' <summary>
    ''' Prefixes "DC-" to the serial number, left-padded with zeros to at least eight characters:
    ''' "123" gives "DC-00000123", and "123456789" stays as it is, giving "DC-123456789". The
    ''' parameter is untyped and PadLeft is bound at run time, so the value passed must be a String.
    ''' </summary>
    Private Function formatRefNo(ByVal v_serialnumber) As String
        Return "DC-" & v_serialnumber.padleft(8, "0")
    End Function
    ''' <summary>
    ''' Writes fixed leaf values and XMLFileName under every ProposalXML element, and the serial
    ''' number, formatted reference and r_nameofform under DSPlanningPortalProposal1_1. It then
    ''' fills every wrapper question of application form r_appformid from r_objDataReader's current
    ''' row through addDetailsPlanning. Any exception, such as a non-numeric r_appformid converted
    ''' for GetWrapperQuestions or a DBNull serial number converted to String, stops the remaining
    ''' steps and is traced.
    ''' </summary>
    Public Function populateWrapperFields(ByRef XMLDoc As System.Xml.XmlDocument, ByRef XMLFileName As String, ByRef r_objDataReader As System.Data.OleDb.OleDbDataReader, ByRef r_strUID As String, ByRef r_nameofform As String, ByRef r_appformid As String)
        Dim strFormattedRefNo As String
        Dim objDataReader As System.Data.OleDb.OleDbDataReader
        Dim ex As Exception
        Try
            'Add data into XML Doc
            addDetailsdirect(XMLDoc, XMLFileName, "FileName", "ProposalXML")
            ' The CAB name, numbers and description under ProposalXML are constants; only FileName
            ' varies between calls.
            addDetailsdirect(XMLDoc, "FullPlanningProposal.CAB", "CABFilename", "ProposalXML")
            addDetailsdirect(XMLDoc, "1", "DrawingNumber", "ProposalXML")
            addDetailsdirect(XMLDoc, "a", "RevisionNumber", "ProposalXML")
            addDetailsdirect(XMLDoc, "1", "SheetNumber", "ProposalXML")
            ' The Description under ProposalXML gets this fixed text, and the Description under
            ' DSPlanningPortalProposal1_1 gets r_nameofform below; the parent name keeps the two
            ' apart.
            addDetailsdirect(XMLDoc, "Capture Proposal Complete XML", "Description", "ProposalXML")
            'Add data into form
            addDetailsdirect(XMLDoc, r_objDataReader("SerialNumber"), "RefNum", "DSPlanningPortalProposal1_1")
            strFormattedRefNo = formatRefNo(r_objDataReader("SerialNumber"))
            addDetailsdirect(XMLDoc, strFormattedRefNo, "FormattedRefNum", "DSPlanningPortalProposal1_1")
            addDetailsdirect(XMLDoc, r_nameofform, "ContactsFrom", "DSPlanningPortalProposal1_1")
            addDetailsdirect(XMLDoc, r_nameofform, "Description", "DSPlanningPortalProposal1_1")
            ' Unlike PopulateGenericItems, the rows are not filtered, so a null element name or
            ' parentage fails the String conversion for addDetailsPlanning and ends the loop
            ' through the catch. A Nothing reader from GetWrapperQuestions fails at Read and goes
            ' to the same catch.
            objDataReader = GetWrapperQuestions(r_appformid)
            While objDataReader.Read
                addDetailsPlanning(XMLDoc, objDataReader("ScanImageFieldName"), r_objDataReader, objDataReader("XMLelementName"), objDataReader("XMLParentage"))
            End While
            ' Closing the reader also closes its metadata connection, because GetWrapperQuestions
            ' opened the reader with CloseConnection.
            objDataReader.Close()
        Catch ex
            Tracer.Trace(ex.Message, True, "Populating Wrapper Fields", False)
        End Try

    End Function

    ''' <summary>
    ''' Returns the column converted to String. It returns v_DefaultValue when the value is DBNull
    ''' or the lookup throws, for example for an unknown column name or a reader not positioned on a
    ''' row.
    ''' </summary>
    Public Function GetField(ByVal v_objdatareader As System.Data.OleDb.OleDbDataReader, ByVal v_field As String, ByVal v_DefaultValue As String) As String
        Try
            If IsDBNull((v_objdatareader.Item(v_field))) Then
                Return v_DefaultValue
            Else
                Return v_objdatareader.Item(v_field)
            End If
        Catch
            Return v_DefaultValue
        End Try
    End Function
    ''' <summary>
    ''' Returns the v_fieldname column as text, "" when it is DBNull, and Nothing when that column
    ''' is missing, because the inner catch leaves r_description unset. The templateID read comes
    ''' first, so a reader without that column goes to the outer catch, is traced, and returns
    ''' Nothing.
    ''' </summary>
    Public Function GetFileDescription(ByVal v_objdatareader As System.Data.OleDb.OleDbDataReader, Optional ByVal v_fieldname As String = "description")
        'Gets the file description for a document
        Dim ex As Exception
        Dim r_description As String
        Try
            Dim templateID As String = v_objdatareader("templateID")
            Try
                If IsDBNull((v_objdatareader.Item(v_fieldname))) Then
                    r_description = ""
                Else
                    r_description = v_objdatareader.Item(v_fieldname)
                End If
            Catch
            End Try
            Return r_description
        Catch ex
            Tracer.Trace(ex.Message, True, "Getting File attachment description", False)
            Exit Function
        End Try
    End Function
    ''' <summary>
    ''' Returns column r_fieldname of the application form that owns template r_templateID. The
    ''' column name is joined into the SQL text, so it must be a valid column of applicationforms;
    ''' only the template id is bound as a parameter. No row or a DBNull value throws into the
    ''' catch, which traces and returns Nothing.
    ''' </summary>
    Public Function GetApplicationFormInfo(ByRef r_templateID As String, ByRef r_fieldname As String) As String
        Dim conn As System.Data.OleDb.OleDbConnection
        Dim cmd As System.Data.OleDb.OleDbCommand
        Dim objDataRecord As System.Data.OleDb.OleDbDataReader
        Dim str_result As String
        Dim strSQL As String
        Dim ex As Exception
        Try
            conn = MakeMetaDataConnection()
            strSQL = "select " & r_fieldname & " from applicationforms where id_appform = (select id_appform from appformpages where templateid=?)"
            cmd = New System.Data.OleDb.OleDbCommand(strSQL, conn)
            cmd.CommandType = CommandType.Text
            ' Appending "" turns a Nothing template id into "" before it is bound.
            cmd.Parameters.Add("?", r_templateID & "")
            objDataRecord = cmd.ExecuteReader
            objDataRecord.Read()
            str_result = objDataRecord(0)
            conn.Close()
            Return str_result
        Catch ex
            Tracer.Trace("Getting application form information. " & ex.Message, True, "", False)
            Exit Function
        Finally
            If Not conn Is Nothing Then conn.Close()
        End Try
    End Function

    ''' <summary>
    ''' Finds the template id of page '1' of the same application form as r_templateID, with
    ''' pagenumber compared against the text '1'. A form without such a page returns the fallback
    ''' "10001"; a failed query is traced and returns Nothing.
    ''' </summary>
    Public Function GetmasterTemplateID(ByRef r_templateID) As String
        Dim conn As System.Data.OleDb.OleDbConnection
        Dim cmd As System.Data.OleDb.OleDbCommand
        Dim objDataRecord As System.Data.OleDb.OleDbDataReader
        Dim str_result As String
        Dim strSQL As String
        Try
            conn = MakeMetaDataConnection()
            strSQL = "select templateid from appformpages where id_appform = (select id_appform from appformpages where templateid=?) and pagenumber='1'"
            cmd = New System.Data.OleDb.OleDbCommand(strSQL, conn)
            cmd.CommandType = CommandType.Text
            cmd.Parameters.Add("?", Convert.ToString(r_templateID))
            objDataRecord = cmd.ExecuteReader
            objDataRecord.Read()
            ' HasRows reports whether the query produced any row, whatever Read returned. The
            ' returned value is read before Finally closes the connection.
            If objDataRecord.HasRows Then
                Return objDataRecord(0)
            Else
                Return "10001"
            End If
        Catch ex As Exception
            Tracer.Trace("Getting master Template ID. " & ex.Message, True, "", False)
            Exit Function
        Finally
            If Not conn Is Nothing Then conn.Close()
        End Try
    End Function

#Region "Consolidate Fields"
    'This will consolidate the fields for page1 applicationpdf form
    Public Function consolidate(m_strconnection As String)
        ' Template ids come from the setting split on "||", so "101||102" gives "101" and "102".
        ' For each template, every archive row of that template with consolidated = 0 receives the
        ' usable FLD, NUM, MEM and YN values of the archive rows that share its serial number
        ' under another template.
        Dim arrTemplates As System.Object = Split(System.Configuration.ConfigurationSettings.AppSettings("Capture.templateIDs"), "||")
        Dim Count As Integer
        Dim strTemplateID As String
        Dim strSQL As String
        Dim objOleDbDataReaderArchive1 As System.Data.OleDb.OleDbDataReader
        Dim objOleDbDataReaderArchive2 As System.Data.OleDb.OleDbDataReader
        Dim columnCount As Integer
        Dim objOleDbDataReaderArchiveRecord As System.Data.OleDb.OleDbDataReader
        Dim boolusevalue As Boolean
        Dim strfielname As String
        Dim ex As Exception
        Try
            For Count = 0 To arrTemplates.length - 1 Step 1
                strTemplateID = arrTemplates(Count)
                strSQL = "select serialnumber,recordid from archive where consolidated = 0 and templateid = ?"
                objOleDbDataReaderArchive1 = getArchiveDataSet(strSQL, m_strconnection, strTemplateID.ToString)
                'Now get records from other archives with the same serial number excluding this archive
                While objOleDbDataReaderArchive1.Read
                    strSQL = "select * from archive where serialnumber = ? and templateid <> ?"
                    ' Later rows from this reader overwrite values written from earlier ones, so
                    ' for each column the last other-template row read with a usable value wins.
                    objOleDbDataReaderArchive2 = getArchiveDataSet(strSQL, m_strconnection, objOleDbDataReaderArchive1("serialnumber").ToString, strTemplateID.ToString)
                    While objOleDbDataReaderArchive2.Read
                        strSQL = "select * from archive where recordid = ?"
                        objOleDbDataReaderArchiveRecord = getArchiveDataSet(strSQL, m_strconnection, objOleDbDataReaderArchive2("recordid"))
                        objOleDbDataReaderArchiveRecord.Read()
                        ' Example: rows A (template 101) and B (template 102) share serial 5. If B
                        ' has fldName "X", num3 0 and mem01 null, only fldName is copied to A.
                        ' recordid, serialnumber and templateid fail checkfieldname, so they are
                        ' never copied.
                        For columnCount = 0 To objOleDbDataReaderArchiveRecord.FieldCount - 1 Step 1
                            strfielname = objOleDbDataReaderArchiveRecord.GetName(columnCount)
                            If checkfieldname(strfielname) Then
                                If Not IsDBNull(objOleDbDataReaderArchiveRecord(columnCount)) Then
                                    boolusevalue = True
                                    'if it is numeric then make sure it is not zero 
                                    If (UCase(Left(strfielname, 3)) = "NUM") AndAlso (objOleDbDataReaderArchiveRecord(columnCount) = 0) Then boolusevalue = False
                                    If boolusevalue Then
                                        ' The column name goes into the SQL text; only names that
                                        ' pass checkfieldname reach this point. The value is bound
                                        ' before the target recordid, matching the order of the
                                        ' placeholders.
                                        strSQL = "update archive set " & strfielname & " = ? where recordid = ?"
                                        ' The update comes back as a reader on its own connection,
                                        ' and Close releases that connection at once.
                                        getArchiveDataSet(strSQL, m_strconnection, objOleDbDataReaderArchiveRecord(columnCount), objOleDbDataReaderArchive1("recordid")).Close()
                                    End If
                                End If
                            End If
                        Next
                        objOleDbDataReaderArchiveRecord.Close()
                    End While
                    objOleDbDataReaderArchive2.Close()
                End While
                objOleDbDataReaderArchive1.Close()
            Next
        Catch ex
            ' Any exception, including a Nothing reader from a failed getArchiveDataSet, stops the
            ' whole run; rows already updated stay updated.
            Tracer.Trace("consolidating fields." & ex.Message, True, "", False)
        End Try
    End Function
    ''' <summary>
    ''' Returns False for DBNull and for a Double equal to 0, and True for a non-zero Double. Any
    ''' other type matches no Case and reaches End Function, which returns the Boolean default,
    ''' False. CDbl requires r_value to be numeric text.
    ''' </summary>
    Private Function checkfieldvalue(ByRef r_type As System.Type, ByRef r_value As String) As Boolean
        Select Case UCase(r_type.FullName)
            Case "SYSTEM.DBNULL"
                Return False
            Case "SYSTEM.DOUBLE"
                If CDbl(r_value) = 0 Then
                    'leave the value
                    Return False
                Else
                    Return True
                End If
        End Select
    End Function
    ''' <summary>
    ''' Accepts names whose first three letters are FLD, NUM or MEM, or whose first two letters are
    ''' YN, ignoring case: "Fld12" and "ynConsent" pass, "description" does not. A name shorter than
    ''' three letters is compared whole, so "NU" fails.
    ''' </summary>
    Private Function checkfieldname(ByRef r_fldname As String) As Boolean
        Try
            Dim str3chars As String
            Dim str2chars As String
            str3chars = UCase(Left(r_fldname, 3))
            str2chars = UCase(Left(r_fldname, 2))
            If str3chars = "FLD" Or str3chars = "NUM" Or str3chars = "MEM" Or str2chars = "YN" Then
                Return True
            End If
            Return False
        Catch ex As Exception
            Tracer.Trace("Performing field name check. " & ex.Message, True, "", False)
            Exit Function
        End Try
    End Function
    ''' <summary>
    ''' Runs r_strsql on the caller's open connection, binding the parameters in order to the ?
    ''' placeholders and sending Nothing as "". The reader is opened without CloseConnection, so
    ''' closing the connection stays the caller's job. A failure is traced and returns Nothing.
    ''' </summary>
    Private Function getMetaDataSet(ByRef r_strsql As String, ByRef r_dbconn As System.Data.OleDb.OleDbConnection, ByVal ParamArray v_parameters() As Object) As System.Data.OleDb.OleDbDataReader
        Dim objOleDbCommand As System.Data.OleDb.OleDbCommand
        Dim objOleDbDatareader As System.Data.OleDb.OleDbDataReader
        Dim objParameter As Object
        Try
            objOleDbCommand = New System.Data.OleDb.OleDbCommand(r_strsql, r_dbconn)
            objOleDbCommand.CommandType = CommandType.Text
            For Each objParameter In v_parameters
                If objParameter Is Nothing Then objParameter = ""
                objOleDbCommand.Parameters.Add("?", objParameter)
            Next
            objOleDbDatareader = objOleDbCommand.ExecuteReader
            Return objOleDbDatareader
        Catch ex As Exception
            Tracer.Trace("Carrying out SQL action against metadata" & ex.Message, True, "", False)
            Exit Function
        End Try
    End Function
    ''' <summary>
    ''' Each call opens its own connection and leaves it open for the returned reader, which is what
    ''' lets consolidate hold three archive readers at once; closing the reader closes it. Returns
    ''' Nothing if the connection or the query fails.
    ''' </summary>
    Private Function getArchiveDataSet(ByRef r_strsql As String, ByRef r_connstring As String, ByVal ParamArray v_parameters() As Object) As System.Data.OleDb.OleDbDataReader
        Dim objOleDbCommand As System.Data.OleDb.OleDbCommand
        Dim objOleDbDatareader As System.Data.OleDb.OleDbDataReader
        Dim ex As Exception
        Dim dbconn As System.Data.OleDb.OleDbConnection
        Dim objParameter As Object
        Try
            dbconn = MakeArchiveDataConnection(r_connstring)
            objOleDbCommand = New System.Data.OleDb.OleDbCommand(r_strsql, dbconn)
            objOleDbCommand.CommandType = CommandType.Text
            For Each objParameter In v_parameters
                ' OleDb matches ? placeholders by position, not by name, so the arguments must
                ' come in the order of the placeholders.
                If objParameter Is Nothing Then objParameter = ""
                objOleDbCommand.Parameters.Add("?", objParameter)
            Next
            objOleDbDatareader = objOleDbCommand.ExecuteReader(CommandBehavior.CloseConnection)
            Return objOleDbDatareader
        Catch ex
            Tracer.Trace("Carrying out SQL action against archive database." & ex.Message, True, "", False)
            Exit Function
        End Try

    End Function

#End Region
    ''' <summary>
    ''' v_appformID is an Integer, so only a number reaches the SQL text. The inner join returns
    ''' only fields that have an XMLdocFields row. The returned reader keeps conn open until it is
    ''' closed.
    ''' </summary>
    Private Function GetWrapperQuestions(ByVal v_appformID As Integer) As System.Data.OleDb.OleDbDataReader
        Dim conn As System.Data.OleDb.OleDbConnection
        Dim strSQL As String
        Dim cmd As System.Data.OleDb.OleDbCommand
        Try
            'Return all of the questions that need to be populated
            conn = MakeMetaDataConnection()
            'Get all of the answers
            strSQL = "SELECT Fields.ScanImageFieldName, AppFormPages.ID_AppForm, Fields.QuestionText, XMLdocFields.XMLElementName, XMLdocFields.XMLParentage " & _
                    " FROM (AppFormPages INNER JOIN Fields ON AppFormPages.ID_AppFormPage = Fields.ID_AppFormPage) INNER JOIN XMLdocFields ON Fields.ID_XMLDocField = XMLdocFields.ID_XMLDocField " & _
                    " WHERE (((AppFormPages.ID_AppForm)=" & v_appformID & "));"
            'Put the query for all questions of this appform into a data reader and return that;
            ' closing the reader closes conn.
            Return New System.Data.OleDb.OleDbCommand(strSQL, conn).ExecuteReader(CommandBehavior.CloseConnection)
        Catch ex As Exception
            Tracer.Trace("Getting Wrapper Questions. " & ex.Message, True, "", False)
            Exit Function
        End Try

    End Function
#End Region

#Region "Connectivity"
    ''' <summary>
    ''' Opens a new connection on m_strMetaDataConnString on every call, and the caller owns it and
    ''' must close it. On failure the error is traced with the connection string and Nothing is
    ''' returned, so the caller's first command then throws.
    ''' </summary>
    Public Function MakeMetaDataConnection() As System.Data.OleDb.OleDbConnection
        Dim objOLEDBConnection As System.Data.OleDb.OleDbConnection
        Dim ex As Exception
        Try
            objOLEDBConnection = New System.Data.OleDb.OleDbConnection(m_strMetaDataConnString)
            objOLEDBConnection.Open()
            Return objOLEDBConnection
        Catch ex
            Tracer.Trace("Error Connecting to MetaData Database (no connection string specified - general " & m_strMetaDataConnString & ")" & ex.Message & ex.StackTrace, True, "", False)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Works like MakeMetaDataConnection but with a connection string from the caller; Exit
    ''' Function in the catch returns Nothing.
    ''' </summary>
    Private Function MakeArchiveDataConnection(ByRef r_connstring As String) As System.Data.OleDb.OleDbConnection
        Dim objOLEDBConnection As System.Data.OleDb.OleDbConnection
        Dim ex As Exception
        Try
            objOLEDBConnection = New System.Data.OleDb.OleDbConnection(r_connstring)
            objOLEDBConnection.Open()
            Return objOLEDBConnection
        Catch ex
            Tracer.Trace("Error Connecting to MetaData Database (with " & r_connstring & " connection string " & ex.Message, True, "", False)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Finds the scan-image field name mapped to an XML element name and parentage, with
    ''' v_idappform bound as text to templateid, and returns the first matching row. No row returns
    ''' "description". Any exception, such as a Nothing reader from getMetaDataSet or a DBNull field
    ''' name, returns "fld1". r_dbconn stays open for the caller.
    ''' </summary>
    Public Function GetFldnameGivenXMLInfo(ByVal v_XMLelementName As String, ByVal v_XMLParentage As String, ByVal v_idappform As Integer, ByRef r_dbconn As System.Data.OleDb.OleDbConnection) As String
        Dim strSQl As String
        Dim objOleDbDatareader As System.Data.OleDb.OleDbDataReader
        Dim fieldname As String
        Try
            strSQl = "select scanimagefieldname from fields " & _
            " inner join appformpages on appformpages.id_appformpage = fields.id_appformpage " & _
            " where templateid = ? and  xmlelementname = ? and xmlparentage = ?"
            objOleDbDatareader = getMetaDataSet(strSQl, r_dbconn, CStr(v_idappform), v_XMLelementName, v_XMLParentage)
            objOleDbDatareader.Read()
            If objOleDbDatareader.HasRows Then
                fieldname = objOleDbDatareader.Item(0)
                objOleDbDatareader.Close()
                Return fieldname
            Else
                objOleDbDatareader.Close()
                ' This fallback equals the default column name used by GetFileDescription.
                Return "description"
            End If
        Catch ex As Exception
            Return "fld1"
            Exit Function
        Finally

        End Try
    End Function
#End Region

End Class
