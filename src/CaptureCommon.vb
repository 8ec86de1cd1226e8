' Fills XML proposal documents from database rows and form metadata, sends mail through the
' inherited SMTPEMail, packs archived files into CAB files, and copies field values between
' archive records that share a serial number. Metadata lookups open connections from the data
' source set in AppSettings through MakeMetaDataConnection, while archive work uses a connection
' string the caller passes in. Values are placed by finding elements by tag name and checking the
' names of their ancestors, either as fixed names in the addDetailsdirect overloads or as a
' "|"-separated parentage string in addDetailsPlanning. Most failures are caught and reported
' through ResolutionError.detailedError rather than thrown, so callers see an unfilled element,
' Nothing, an empty value or False.
Imports System.Configuration
Imports System.Data.OleDb
Imports System.Web.Mail

''' <summary>
''' ClassResult, CreateBaseMailMessage and AddAttachments come from the SMTPEMail base and are
''' called directly here.
''' </summary>
Public Class CaptureCommon : Inherits SMTPEMail

    ''' <summary>
    ''' Holds the full ToString text of the last exception caught in send, including the stack
    ''' trace.
    ''' </summary>
    Private errorMessage As String
    ''' <summary>
    ''' Built once per instance by appending the AppSettings value Capture.MetaDataBase.Location as
    ''' the data source; every metadata connection in this class is opened from this string.
    ''' </summary>
    Private m_strMetaDataConnString As String = "Provider=Microsoft.Jet.OLEDB.4.0; Ole DB Services=-4;Data Source=" + System.Configuration.ConfigurationSettings.AppSettings("Capture.MetaDataBase.Location")

    Sub New()
        ' Passes the Errors folder under the application's startup directory, a name, and an empty
        ' third argument to the base constructor.
        MyBase.New(Application.StartupPath & "\Errors\", "Capture1.3", "")
    End Sub

    ''' <summary>
    ''' Checks the addresses, builds the message through CreateBaseMailMessage with the given
    ''' server, fills it, adds any attachments and sends it. Missing addresses or no message give
    ''' RESULT_ERROR_GENERAL, a failed attachment gives that attachment's own result code, and any
    ''' failure during or before the send gives RESULT_ERROR_MESSAGE_SEND.
    ''' </summary>
    Public Overloads Function send(ByVal v_strTo As String, ByVal v_strFrom As String, ByVal v_strSubject As String, ByVal v_strEMailBody As String, ByVal v_strSMTPServer As String, ByVal v_objAttachments As ArrayList) As SMTPEMail.ClassResult
        Try
            ' In Visual Basic a Nothing string compares equal to "", so a missing recipient also
            ' stops here.
            If v_strTo = "" Then
                ResolutionError.detailedError("Email to not set", "Sending Email", False)
                Return ClassResult.RESULT_ERROR_GENERAL
            End If
            If v_strFrom = "" Then
                ResolutionError.detailedError("Email from not set", "Sending Email", False)
                Return ClassResult.RESULT_ERROR_GENERAL
            End If

            Dim eMail As MailMessage = CreateBaseMailMessage(v_strSMTPServer)

            If eMail Is Nothing Then
                ResolutionError.detailedError("Email message not created", "Sending Email", False)
                Return ClassResult.RESULT_ERROR_GENERAL
            End If
            eMail.To = v_strTo
            eMail.From = v_strFrom
            eMail.Subject = v_strSubject
            eMail.Body = v_strEMailBody

            ' Attachments are optional: Nothing skips this step, while an empty list is still
            ' handed to AddAttachments.
            If Not v_objAttachments Is Nothing Then
                Dim intResult As SMTPEMail.ClassResult
                intResult = AddAttachments(eMail, v_objAttachments)
                ' The specific code from AddAttachments is returned unchanged, so the caller can
                ' tell which attachment problem occurred.
                If intResult <> ClassResult.RESULT_SUCESSFUL Then
                    ResolutionError.detailedError("Error creating" & CStr(intResult), "Sending Email - Adding attachment", False)
                    Return intResult
                End If
            End If

            Try
                SmtpMail.Send(eMail)
                Return ClassResult.RESULT_SUCESSFUL
            Catch ex As Exception
                errorMessage = ex.ToString
                ResolutionError.detailedError(ex.Message, "Final Sending Email", False)
                ' Logs each nested exception in turn; ex is reassigned to its inner exception so
                ' the loop ends with the last link of the chain.
                While Not ex.InnerException Is Nothing
                    ResolutionError.WriteErrorOnly(ex.InnerException.ToString, "InnerException details")
                    ex = ex.InnerException
                End While
                Return SMTPEMail.ClassResult.RESULT_ERROR_MESSAGE_SEND
            End Try
        Catch expError As System.Exception
            ' Failures outside the inner Try, such as in CreateBaseMailMessage, only set
            ' errorMessage and are not passed to ResolutionError.
            errorMessage = expError.ToString
            Return SMTPEMail.ClassResult.RESULT_ERROR_MESSAGE_SEND
        End Try
    End Function
    ''' <summary>
    ''' Writes the serial number and its formatted form into RefNum and FormattedRefNum under a
    ''' parent named Proposal, matched without regard to case. For example, serial "4521" gives
    ''' "DC-00004521".
    ''' </summary>
    Public Function PopulateNonTemplateInformation(ByRef m_objResolutionXMLDoc As Xml.XmlDocument, ByVal v_serialnumber As String)
        addDetailsdirect(m_objResolutionXMLDoc, v_serialnumber, "RefNum", "Proposal")
        addDetailsdirect(m_objResolutionXMLDoc, formatRefNo(v_serialnumber), "FormattedRefNum", "Proposal")
    End Function

    ''' <summary>
    ''' Reads templateid from the row the caller's reader is positioned on, loads every metadata
    ''' field on that template's pages, and copies each usable field's column from that reader into
    ''' the XML through addDetailsPlanning. Returns True once all rows are processed and False after
    ''' logging any exception.
    ''' </summary>
    Public Function PopulateGenericItems(ByRef m_objResolutionXMLDoc As System.Xml.XmlDocument, ByRef r_objDataReader As System.Data.OleDb.OleDbDataReader) As Boolean
        Dim oleconn As OleDbConnection
        Try
            'need to lookup questions in the application form
            oleconn = MakeMetaDataConnection()
            Dim strsql As String = "SELECT Fields.*, AppFormPages.TemplateID  FROM AppFormPages INNER JOIN Fields ON AppFormPages.ID_AppFormPage = Fields.ID_AppFormPage" & _
            " WHERE (((AppFormPages.TemplateID)=?));"
            Dim oleCmd As OleDbCommand = New OleDbCommand(strsql, oleconn)
            oleCmd.CommandType = CommandType.Text
            ' OleDb parameters are positional, so this value binds to the single ? in the WHERE
            ' clause regardless of the name given.
            oleCmd.Parameters.AddWithValue("?", r_objDataReader.Item("templateid").ToString)
            Dim oleDR As OleDbDataReader = oleCmd.ExecuteReader
            Dim carryon As Boolean
            ' carryon starts True for each row and any of the checks below can clear it; rows
            ' lacking a source column, an element name or a parentage are skipped silently.
            While oleDR.Read
                carryon = True
                ' The source column name is only tested for null, while the element name and
                ' parentage must also be non-empty.
                If IsDBNull(oleDR.Item("scanimagefieldname")) Then
                    carryon = False
                End If
                If IsDBNull(oleDR.Item("XMLelementName")) Then
                    carryon = False
                Else
                    If Len(oleDR.Item("XMLelementName")) = 0 Then
                        carryon = False
                    End If
                End If
                If IsDBNull(oleDR.Item("xmlparentage")) Then
                    carryon = False
                Else
                    If Len(oleDR.Item("xmlparentage")) = 0 Then
                        carryon = False
                    End If
                End If
                If carryon Then
                    ' The scanimagefieldname value names the column to read from r_objDataReader,
                    ' so it must exist in that reader's result set.
                    addDetailsPlanning(m_objResolutionXMLDoc, oleDR.Item("scanimagefieldname"), r_objDataReader, oleDR.Item("XMLelementName"), oleDR.Item("xmlparentage"))
                End If
            End While
            oleDR.Close()
            oleconn.Close()
            Return True
        Catch expError As System.Exception
            ResolutionError.detailedError(expError.Message, "Error in PopulateGenericItems", False)
            Return False
        Finally
            ' Runs after the explicit Close on success as well; closing an already closed
            ' OleDbConnection does nothing.
            If Not oleconn Is Nothing Then oleconn.Close()
        End Try


    End Function

    ''' <summary>
    ''' Sets the text of the first element with the given tag whose ancestors match the parentage,
    ''' taking the value from column v_field of the reader. The parentage lists ancestors from the
    ''' nearest upward, and each non-empty part must equal the next ancestor's name without regard
    ''' to case. For example "Applicant|Proposal" selects a Name element whose parent is Applicant
    ''' and whose grandparent is Proposal. Empty parts are skipped, so "Applicant||Proposal" behaves
    ''' the same.
    ''' </summary>
    Public Shared Function addDetailsPlanning(ByRef r_objResolutionXMLDoc As Xml.XmlDocument, _
                                     ByVal v_field As String, _
                                      ByRef r_objDataReader As OleDbDataReader, _
                                       ByVal v_XMLElementname As String, _
                                        ByVal v_parentage As String)
        Try
            Dim x As System.Xml.XmlNodeList
            Dim i, j, y As Integer
            Dim xNode As System.Xml.XmlNode
            Dim pNode As System.Xml.XmlNode

            Dim parts = v_parentage.Split("|")


            'if the elements have the same name at different places in the xml tree, 
            'use parentage to distinguish between them.
            Dim bFieldDone As Boolean
            ' The search covers the whole document, so the parentage is what separates elements of
            ' the same name in different places.
            x = r_objResolutionXMLDoc.GetElementsByTagName(v_XMLElementname) 'gets tags specified in name. returns array.  
            ' When no element carries the tag, bFieldDone stays True with xNode Nothing; the
            ' assignment below then throws and the catch logs the mismatch message.
            bFieldDone = True
            For i = 0 To x.Count - 1 '.Count Is no of tags with this name. 
                xNode = x.Item(i)
                bFieldDone = True
                pNode = xNode.ParentNode
                ' Ancestors are climbed one level only when a part matches, so a single mismatch
                ' marks this candidate as rejected.
                For y = 0 To parts.length - 1
                    If parts(y) <> "" Then
                        If UCase(pNode.Name.ToString) = UCase(parts(y)) Then
                            pNode = pNode.ParentNode
                        Else
                            bFieldDone = False
                        End If
                    End If
                Next
                ' Only the first matching element is written; later elements with the same tag and
                ' parentage keep their text.
                If bFieldDone Then
                    Exit For
                End If
            Next
            ' If every candidate was rejected, nothing is written and nothing is logged.
            If bFieldDone Then
                ' ToString turns a DBNull column into an empty string, so a null value clears the
                ' element's text.
                xNode.InnerText = r_objDataReader.Item(v_field).ToString
            End If
        Catch expError As System.Exception
            ResolutionError.detailedError(expError.Message, "Adding " & v_field & ". Field name (" & v_field & ") does not match XML field (" & v_XMLElementname & " - " & v_parentage & ")", False)
        End Try

    End Function


    ''' <summary>
    ''' Writes the value into every element with the tag whose parent, grandparent,
    ''' great-grandparent and great-great-grandparent names all match exactly, case included. Unlike
    ''' addDetailsPlanning, all matches are written. If an element sits too close to the document
    ''' root, reading a missing ancestor's name throws and the catch logs it; elements already
    ''' written keep their new text.
    ''' </summary>
    Public Shared Function addDetailsdirect(ByRef r_objResolutionXMLDoc As Xml.XmlDocument, _
                                         ByVal v_valuetoInsert As String, _
                                          ByRef r_elementname As String, _
                                           ByRef r_parentName As String, _
                                             ByRef r_grandParentName As String, _
                                              ByRef r_GreatGrandParentName As String, _
                                               ByRef r_GreatGreatGrandParentName As String)
        Try
            Dim i As Integer
            Dim xNode As System.Xml.XmlNode
            Dim x As System.Xml.XmlNodeList

            x = r_objResolutionXMLDoc.GetElementsByTagName(r_elementname) 'gets tags specified in name. returns array.
            For i = 0 To x.Count - 1 '.Count Is no of tags with this name.  
                If x.Item(i).ParentNode.Name.ToString = r_parentName Then
                    If x.Item(i).ParentNode.ParentNode.Name.ToString = r_grandParentName Then
                        If x.Item(i).ParentNode.ParentNode.ParentNode.Name.ToString = r_GreatGrandParentName Then
                            If x.Item(i).ParentNode.ParentNode.ParentNode.ParentNode.Name.ToString = r_GreatGreatGrandParentName Then
                                xNode = x.Item(i)
                                xNode.InnerText = v_valuetoInsert.ToString
                            End If
                        End If
                    End If
                End If
            Next
        Catch expError As System.Exception
            ResolutionError.detailedError(expError.Message, "Trying to add database value: " & v_valuetoInsert & " to XML field: " & r_elementname, False)
        End Try

    End Function

    ''' <summary>
    ''' Same as the overload above, but the chain stops at the great-grandparent; names are compared
    ''' with case.
    ''' </summary>
    Public Shared Function addDetailsdirect(ByRef r_objResolutionXMLDoc As Xml.XmlDocument, _
                                         ByVal v_valuetoInsert As String, _
                                          ByRef r_elementname As String, _
                                           ByRef r_parentName As String, _
                                             ByRef r_grandParentName As String, _
                                              ByRef r_GreatGrandParentName As String)
        Try
            Dim i As Integer
            Dim xNode As System.Xml.XmlNode
            Dim x As System.Xml.XmlNodeList

            x = r_objResolutionXMLDoc.GetElementsByTagName(r_elementname) 'gets tags specified in name. returns array.
            For i = 0 To x.Count - 1 '.Count Is no of tags with this name.  
                If x.Item(i).ParentNode.Name.ToString = r_parentName Then
                    If x.Item(i).ParentNode.ParentNode.Name.ToString = r_grandParentName Then
                        If x.Item(i).ParentNode.ParentNode.ParentNode.Name.ToString = r_GreatGrandParentName Then
                            xNode = x.Item(i)
                            xNode.InnerText = v_valuetoInsert.ToString
                        End If
                    End If
                End If
            Next
        Catch expError As System.Exception
            ResolutionError.detailedError(expError.Message, "Trying to add database value: " & v_valuetoInsert & " to XML field: " & r_elementname, False)
        End Try

    End Function

    ''' <summary>
    ''' Same matching with only parent and grandparent names, compared with case; every matching
    ''' element is written.
    ''' </summary>
    Public Shared Function addDetailsdirect(ByRef r_objResolutionXMLDoc As Xml.XmlDocument, _
                                       ByVal v_valuetoInsert As String, _
                                        ByRef r_elementname As String, _
                                         ByRef r_parentName As String, _
                                           ByRef r_grandParentName As String)
        Try
            Dim i As Integer
            Dim xNode As System.Xml.XmlNode
            Dim x As System.Xml.XmlNodeList

            x = r_objResolutionXMLDoc.GetElementsByTagName(r_elementname) 'gets tags specified in name. returns array.
            For i = 0 To x.Count - 1 '.Count Is no of tags with this name.  
                If x.Item(i).ParentNode.Name.ToString = r_parentName Then
                    If x.Item(i).ParentNode.ParentNode.Name.ToString = r_grandParentName Then
                        xNode = x.Item(i)
                        xNode.InnerText = v_valuetoInsert.ToString
                    End If

                End If
            Next
        Catch expError As System.Exception
            ResolutionError.detailedError(expError.Message, "Trying to add database value: " & v_valuetoInsert & " to XML field: " & r_elementname, False)
        End Try

    End Function


    ''' <summary>
    ''' Compares the parent name without regard to case, unlike the deeper overloads, so
    ''' "proposalxml" matches an element under ProposalXML. Every element with the tag under a
    ''' parent of that name gets the value.
    ''' </summary>
    Public Shared Function addDetailsdirect(ByRef r_objResolutionXMLDoc As Xml.XmlDocument, _
                                    ByVal v_valuetoInsert As String, _
                                     ByRef r_elementname As String, _
                                      ByRef r_parentName As String)
        Try
            Dim i As Integer
            Dim xNode As System.Xml.XmlNode
            Dim x As System.Xml.XmlNodeList

            x = r_objResolutionXMLDoc.GetElementsByTagName(r_elementname) 'gets tags specified in name. returns array.
            For i = 0 To x.Count - 1 '.Count Is no of tags with this name.  
                If (UCase(x.Item(i).ParentNode.Name.ToString)) = (UCase(r_parentName)) Then
                    xNode = x.Item(i)
                    xNode.InnerText = v_valuetoInsert.ToString
                End If
            Next
        Catch expError As System.Exception
            ResolutionError.detailedError(expError.Message, "Trying to add database value: " & v_valuetoInsert & " to XML field: " & r_elementname, False)
        End Try

    End Function
    ''' <summary>
    ''' For each archive row with the caller's current serial number, builds the document path,
    ''' makes one CAB file for that row, stores the CAB path and document path back on the row, and
    ''' appends a file attachment entry to the XML. Afterwards the first FileName element gets
    ''' r_XMLFilename. Returns True when all rows are done and False on the first CAB failure, an
    ''' empty path or any exception.
    ''' </summary>
    Public Shared Function PopulateFileAttachmentLeaves( _
                                           ByRef r_ConnString As String, _
                                            ByRef r_objDataReader As OleDbDataReader, _
                                            ByVal v_objXMLdocument As System.Xml.XmlDocument, _
                                            ByRef r_XMLFilename As String, _
                                            ByVal v_apptype As String) As Boolean
        Dim strSQL As String
        Dim strCabdir As String
        Dim strEMailerrors As String
        Dim result As Long
        Dim strNewFileName As String
        Dim strDocName As String
        Dim cbok As Boolean
        ' A connection with an open data reader cannot run another command, so the updates use
        ' a second connection built from the same string. Both are closed on every path.
        Dim oleconnread As New OleDbConnection
        Dim oleconnupdate As New OleDbConnection

        Try

            oleconnread.ConnectionString = r_ConnString
            oleconnread.Open()
            oleconnupdate.ConnectionString = r_ConnString

            Dim oleCmd As OleDbCommand
            strSQL = "select * from archive where [serialnumber] = ?"
            oleCmd = New OleDbCommand(strSQL, oleconnread)
            oleCmd.CommandType = CommandType.Text
            ' Taken from the caller's reader, which must already be positioned on a row.
            oleCmd.Parameters.AddWithValue("?", r_objDataReader.Item("serialnumber").ToString)
            Dim oleDR As OleDbDataReader = oleCmd.ExecuteReader

            strEMailerrors = System.Configuration.ConfigurationSettings.AppSettings("Capture.EmailErrorLocation")
            strCabdir = System.Configuration.ConfigurationSettings.AppSettings("Capture.CABARCDirectory")
            ' Declared as Object, so GetCABFileFullPath and CreateCABFile below are resolved at
            ' run time; the error location and CAB directory come from AppSettings.
            Dim eMail As Object = New SMTPEMail(strEMailerrors, "Capture", strCabdir)


            Dim strdocumentlocation As String
            Dim strCABFileName As String
            Dim dthistrecorddate As Date
            Dim strFileDescription As String

            While oleDR.Read
                'make a CAB file and update the cab file name field
                'since the cab file is being created per row in the archive file.
                'this is different from other installations which put several rows into 1 CAB file!
                strdocumentlocation = System.Configuration.ConfigurationSettings.AppSettings("Capture.FileLocation") & oleDR.Item("imagereference")
                strFileDescription = oleDR.Item("mem01").ToString
                strDocName = System.IO.Path.GetFileName(strdocumentlocation)
                ' The name from SAPApplication.CheckDocumentName goes into the XML entry, while
                ' the archive row receives the full document path.
                strNewFileName = SAPApplication.CheckDocumentName(strDocName)
                strCABFileName = eMail.GetCABFileFullPath(strdocumentlocation)  'to get the full path to the destination CAB file
                ' Because the configured prefix is included, the path is empty only when both the
                ' setting and imagereference are empty. Returning here leaves updates committed
                ' for earlier rows.
                If strdocumentlocation <> "" Then
                    result = eMail.CreateCABFile(strCABFileName, strdocumentlocation)
                    ' Any other result ends the whole run.
                    If result <> SMTPEMail.ClassResult.RESULT_SUCESSFUL Then
                        MsgBox("Error creating CAB file")
                        cbok = False
                        Return False
                    End If
                    cbok = True
                Else
                    cbok = False
                    Return False
                End If
                If cbok Then
                    'Update the archive record with the cab file name
                    If oleconnupdate.State <> ConnectionState.Open Then
                        oleconnupdate.Open()
                    End If

                    strSQL = "update archive set cabfilename=?, filename = ? where recordid = ?"
                    Dim txntest As System.Data.OleDb.OleDbTransaction
                    Dim oleCmdupdate As System.Data.OleDb.OleDbCommand

                    ' Each row's update runs in its own transaction, so a rollback affects only
                    ' that row.
                    txntest = oleconnupdate.BeginTransaction(IsolationLevel.ReadCommitted)
                    oleCmdupdate = New OleDbCommand(strSQL, oleconnupdate, txntest)
                    oleCmdupdate.CommandType = CommandType.Text
                    ' A Nothing CAB path is stored as an empty string; the full CAB path is stored
                    ' here, while the XML entry gets only its file name.
                    oleCmdupdate.Parameters.AddWithValue("?", If(strCABFileName, ""))
                    oleCmdupdate.Parameters.AddWithValue("?", strdocumentlocation)
                    oleCmdupdate.Parameters.AddWithValue("?", oleDR.Item("recordid"))
                    Dim irows As Integer
                    irows = oleCmdupdate.ExecuteNonQuery()
                    ' More than one updated row rolls this row back, yet the loop goes on and the
                    ' XML entry for the row is still added.
                    If irows > 1 Then
                        txntest.Rollback()
                        MsgBox("too many records affected - cancelling process")
                    Else
                        txntest.Commit()
                    End If
                    oleCmdupdate.Dispose()
                    oleconnupdate.Close()
                    Dim objcommon As New Common
                    ' Each archive row adds its own attachment entry, carrying the checked
                    ' document name, the mem01 text as description and the CAB path.
                    objcommon.addfileAttachmentLeavesPP(v_objXMLdocument, strNewFileName, strFileDescription, If(strCABFileName, ""), v_apptype)
                End If
            End While
            oleDR.Close()
            Dim x As Xml.XmlNode
            ' Takes the first FileName element anywhere in the document; if there is none, x is
            ' Nothing and the catch returns False.
            x = v_objXMLdocument.GetElementsByTagName("FileName").Item(0)
            x.InnerText = r_XMLFilename
            oleconnread.Close()
            Return True
        Catch ex As System.Exception
            ' Errors are shown as two message boxes, the message first and then the source.
            MsgBox(ex.Message)
            MsgBox(ex.Source)
            Return False
        Finally
            ' Closing the connections also closes the reader and rolls back an open transaction.
            oleconnread.Close()
            oleconnupdate.Close()
        End Try

    End Function

    ''' <summary>
    ''' Fills the leaves of the first child of the first element named after the application type,
    ''' storing only file names without directories; "C:\cab\x.CAB" becomes "x.CAB". Drawing,
    ''' revision and sheet get the fixed values "1", "a" and "1".
    ''' </summary>
    Public Function addapplicationformLeaves(ByVal v_objXMLdocument As Xml.XmlDocument, _
                                    ByVal v_strCheckFileName As String, _
                                    ByVal v_filedescription As String, _
                                    ByVal v_apptype As String, _
                                    ByVal v_CabFileName As String)
        Try
            Dim x, y As Xml.XmlNode
            y = v_objXMLdocument.GetElementsByTagName(v_apptype).Item(0)
            x = y.FirstChild
            addnodevalue("FileName", x, System.IO.Path.GetFileName(v_strCheckFileName))
            addnodevalue("Description", x, v_filedescription)
            addnodevalue("CABFilename", x, System.IO.Path.GetFileName(v_CabFileName))
            addnodevalue("DrawingNumber", x, "1")
            addnodevalue("RevisionNumber", x, "a")
            addnodevalue("SheetNumber", x, "1")
            addnodevalue("AssociatedApplication", x, v_apptype)
        Catch ex As System.Exception
            ResolutionError.detailedError(ex.Message, "Populating Wrapper file attachment leaves", False)
        End Try
    End Function

    ''' <summary>
    ''' SelectNodes treats the name as an XPath step relative to r_node, so only direct children
    ''' match and case matters; the first one is set. A missing child throws, and the exception is
    ''' swallowed without any report.
    ''' </summary>
    Private Function addnodevalue(ByVal v_nodename As String, ByRef r_node As Xml.XmlNode, ByVal v_nodevalue As String)
        Try
            Dim x As Xml.XmlNodeList
            x = r_node.SelectNodes(v_nodename)
            Dim y As Xml.XmlNode
            y = x.Item(0)
            y.InnerText = v_nodevalue
        Catch
        End Try
    End Function
    ''' <summary>
    ''' Scans the direct children comparing names without regard to case and sets the first match. A
    ''' missing child leaves the node unchanged and nothing is reported.
    ''' </summary>
    Private Function addnodevaluePP(ByVal v_nodename As String, ByRef r_node As Xml.XmlNode, ByVal v_nodevalue As String)
        Try
            Dim i As Integer
            Dim x As Xml.XmlNodeList
            x = r_node.ChildNodes()
            Dim y As Xml.XmlNode
            For i = 0 To x.Count
                If UCase(x.Item(i).Name) = UCase(v_nodename) Then
                    y = x.Item(i)
                    y.InnerText = v_nodevalue
                    Exit For
                End If
            Next
        Catch
        End Try
    End Function

    ''' <summary>
    ''' r_index is zero-based, in document order, among all elements with that tag. RemoveAll clears
    ''' children and attributes before the node is detached; there is no Try, so a bad index raises
    ''' an exception to the caller.
    ''' </summary>
    Public Function deletenode(ByVal v_objXMLdocument As Xml.XmlDocument, ByVal v_nodename As String, ByRef r_index As Integer)
        Dim x As Xml.XmlNode
        x = v_objXMLdocument.GetElementsByTagName(v_nodename).Item(r_index) 'this identifies the node to be deleted
        x.RemoveAll()
        x.ParentNode.RemoveChild(x)
    End Function

    ''' <summary>
    ''' Deep-clones the first FileAttachment element, appends the copy to the first FileAttachments
    ''' element and overwrites its leaves, matched without regard to case. Leaves not named here
    ''' keep whatever the first entry held. Since copies go to the end, repeated calls keep cloning
    ''' the same first entry.
    ''' </summary>
    Public Function addfileAttachmentLeavesPP(ByVal v_objXMLdocument As Xml.XmlDocument, _
                                    ByVal v_strCheckFileName As String, _
                                    ByVal v_filedescription As String, _
                                    ByVal v_CABFileName As String, _
                                    ByVal v_Applicationtype As String)
        Try
            Dim x As Xml.XmlNode
            Dim yfirst, ysecond, ythird As Xml.XmlNode
            Dim ylist As Xml.XmlNodeList
            x = v_objXMLdocument.GetElementsByTagName("FileAttachments").Item(0)
            yfirst = v_objXMLdocument.GetElementsByTagName("FileAttachment").Item(0)
            ysecond = yfirst.CloneNode(True)
            x.AppendChild(ysecond)
            addnodevaluePP("FileName", ysecond, System.IO.Path.GetFileName(v_strCheckFileName))
            addnodevaluePP("Description", ysecond, v_filedescription)
            addnodevaluePP("CABFilename", ysecond, System.IO.Path.GetFileName(v_CABFileName))
            addnodevaluePP("DrawingNumber", ysecond, "1")
            addnodevaluePP("RevisionNumber", ysecond, "a")
            addnodevaluePP("SheetNumber", ysecond, "1")
            addnodevaluePP("AssociatedApplication", ysecond, v_Applicationtype)
        Catch ex As System.Exception
            ResolutionError.detailedError(ex.Message, "Populating Wrapper file attachment leaves", False)
        End Try

    End Function
    ''' <summary>
    ''' Same cloning as addfileAttachmentLeavesPP, but drawing, sheet and revision come from the
    ''' caller and leaves are found through addnodevalue, so names must match with case.
    ''' </summary>
    Public Function addfileAttachmentLeaves(ByVal v_objXMLdocument As Xml.XmlDocument, _
                                    ByVal v_strCheckFileName As String, _
                                    ByVal v_filedescription As String, _
                                    ByVal v_CABFileName As String, _
                                    ByVal v_Applicationtype As String, _
                                    ByVal v_DrawingNumber As String, _
                                    ByVal v_SheetNumber As String, _
                                    ByVal v_RevisionNumber As String)
        Try
            Dim x As Xml.XmlNode
            Dim yfirst, ysecond, ythird As Xml.XmlNode
            Dim ylist As Xml.XmlNodeList
            x = v_objXMLdocument.GetElementsByTagName("FileAttachments").Item(0)
            yfirst = v_objXMLdocument.GetElementsByTagName("FileAttachment").Item(0)
            ysecond = yfirst.CloneNode(True)
            x.AppendChild(ysecond)
            addnodevalue("FileName", ysecond, System.IO.Path.GetFileName(v_strCheckFileName))
            addnodevalue("Description", ysecond, v_filedescription)
            addnodevalue("CABFilename", ysecond, System.IO.Path.GetFileName(v_CABFileName))
            addnodevalue("DrawingNumber", ysecond, v_DrawingNumber)
            addnodevalue("RevisionNumber", ysecond, v_RevisionNumber)
            addnodevalue("SheetNumber", ysecond, v_SheetNumber)
            addnodevalue("AssociatedApplication", ysecond, v_Applicationtype)
        Catch ex As System.Exception
            ResolutionError.detailedError(ex.Message, "Populating Wrapper file attachment leaves", False)
        End Try

    End Function
    ''' <summary>
    ''' Left-pads the serial with "0" to eight characters and prefixes "DC-": "123" gives
    ''' "DC-00000123", while "123456789" stays unpadded as "DC-123456789". The parameter is untyped,
    ''' so PadLeft is resolved at run time on the value passed.
    ''' </summary>
    Private Function formatRefNo(ByVal v_serialnumber) As String
        formatRefNo = "DC-" & v_serialnumber.padleft(8, "0")
    End Function
    ''' <summary>
    ''' Fills the ProposalXML wrapper leaves with the XML file name and fixed values, writes the
    ''' reference numbers and form name under DSPlanningPortalProposal1_1, and then copies every
    ''' question mapped for the application form. All writes use the one-parent overload, so parent
    ''' names match without regard to case.
    ''' </summary>
    Public Function populateWrapperFields(ByRef XMLDoc As Xml.XmlDocument, ByRef XMLFileName As String, ByRef r_objDataReader As System.Data.OleDb.OleDbDataReader, ByRef r_strUID As String, ByRef r_nameofform As String, ByRef r_appformid As String)
        Try
            addDetailsdirect(XMLDoc, XMLFileName, "FileName", "ProposalXML")
            addDetailsdirect(XMLDoc, "FullPlanningProposal.CAB", "CABFilename", "ProposalXML")
            addDetailsdirect(XMLDoc, "1", "DrawingNumber", "ProposalXML")
            addDetailsdirect(XMLDoc, "a", "RevisionNumber", "ProposalXML")
            addDetailsdirect(XMLDoc, "1", "SheetNumber", "ProposalXML")
            addDetailsdirect(XMLDoc, "Capture Proposal Complete XML", "Description", "ProposalXML")
            addDetailsdirect(XMLDoc, r_objDataReader("SerialNumber"), "RefNum", "DSPlanningPortalProposal1_1")
            Dim myformattedrefnum As String
            myformattedrefnum = formatRefNo(r_objDataReader("SerialNumber"))
            addDetailsdirect(XMLDoc, myformattedrefnum, "FormattedRefNum", "DSPlanningPortalProposal1_1")
            addDetailsdirect(XMLDoc, r_nameofform, "ContactsFrom", "DSPlanningPortalProposal1_1")
            ' Description is written under both parents; the parent name decides which element
            ' gets which text.
            addDetailsdirect(XMLDoc, r_nameofform, "Description", "DSPlanningPortalProposal1_1")
            'now do the ones from the questions themselves
            Dim oleDAT As System.Data.OleDb.OleDbDataReader
            ' r_appformid is converted to Integer here; a non-numeric value throws and is logged
            ' by this method's catch.
            oleDAT = GetWrapperQuestions(r_appformid)
            While oleDAT.Read
                ' Unlike PopulateGenericItems, rows are not filtered for null or empty metadata
                ' columns before the call.
                addDetailsPlanning(XMLDoc, oleDAT.Item("ScanImageFieldName"), r_objDataReader, oleDAT.Item("XMLelementName"), oleDAT.Item("XMLParentage"))
            End While
            oleDAT.Close()
        Catch expError As System.Exception
            ResolutionError.detailedError(expError.Message, "Populating Wrapper Fields", False)
        End Try

    End Function
    ''' <summary>
    ''' Returns the column as a string, or the default when the value is DBNull or the column cannot
    ''' be read, for example when no such column exists.
    ''' </summary>
    Public Function GetField(ByVal v_objdatareader As OleDbDataReader, ByVal v_field As String, ByVal v_DefaultValue As String) As String
        'this function just checks for nulls and returns a default value if necessary
        Try
            If IsDBNull(v_objdatareader.Item(v_field)) Then
                GetField = v_DefaultValue
            Else
                GetField = v_objdatareader.Item(v_field)
            End If
        Catch
            GetField = v_DefaultValue
        End Try

    End Function

    ''' <summary>
    ''' Returns the named column, "description" by default, or "" when it is null. If that inner
    ''' read throws, sd stays Nothing and Nothing is returned. Reading templateID first sends a row
    ''' without that column to the outer catch, which logs and also returns Nothing.
    ''' </summary>
    Public Function GetFileDescription(ByVal v_objdatareader As OleDbDataReader, Optional ByVal v_fieldname As String = "description")
        'needs to determine the correct description to use for the file attachment

        Try
            Dim intapptype As String
            Dim sd As String
            intapptype = v_objdatareader.Item("templateID")
            Try
                If IsDBNull(v_objdatareader.Item(v_fieldname)) Then
                    sd = ""
                Else
                    sd = v_objdatareader.Item(v_fieldname)
                End If
            Catch
            End Try
            GetFileDescription = sd
        Catch expError As System.Exception
            ResolutionError.detailedError(expError.Message, "Getting File attachment description", False)
            Exit Function
        End Try
    End Function
    ''' <summary>
    ''' Returns the first value of the named column of applicationforms for the form that owns the
    ''' given template page. The column name is placed into the SQL text, since identifiers cannot
    ''' be parameters, so it must be a real column. With no row, Item throws, and the catch logs and
    ''' returns Nothing.
    ''' </summary>
    Public Function GetApplicationFormInfo(ByRef r_templateID As String, ByRef r_fieldname As String) As String
        Dim dbConn As OleDbConnection
        Try
            Dim strSQL As String
            Dim name As String
            dbConn = MakeMetaDataConnection()
            strSQL = "select " & r_fieldname & " from applicationforms where id_appform = (select id_appform from appformpages where templateid=?)"
            Dim oleCmd As OleDbCommand = New OleDbCommand(strSQL, dbConn)
            oleCmd.CommandType = CommandType.Text
            ' A Nothing template ID binds as an empty string.
            oleCmd.Parameters.AddWithValue("?", If(r_templateID, ""))
            Dim oleDR As OleDbDataReader = oleCmd.ExecuteReader

            oleDR.Read()
            name = oleDR.Item(0)
            dbConn.Close()
            Return name
        Catch expError As System.Exception
            ResolutionError.detailedError(expError.Message, "Getting application form information", False)
            Exit Function
        Finally
            If Not dbConn Is Nothing Then dbConn.Close()
        End Try
    End Function

    ''' <summary>
    ''' Finds the template ID of page 1 of the same application form as the given template;
    ''' pagenumber is compared as the text '1'. With no such row the fixed string "10001" is
    ''' returned, and on failure Nothing is returned after logging.
    ''' </summary>
    Public Function GetmasterTemplateID(ByRef r_templateID) As String
        Dim dbConn As OleDbConnection
        Try
            dbConn = MakeMetaDataConnection()

            Dim strSQL As String
            strSQL = "select templateid from appformpages where id_appform = (select id_appform from appformpages where templateid=?) and pagenumber='1'"
            Dim oleCmd As OleDbCommand = New OleDbCommand(strSQL, dbConn)
            oleCmd.CommandType = CommandType.Text
            oleCmd.Parameters.AddWithValue("?", "" & r_templateID)
            Dim oleDR As OleDbDataReader = oleCmd.ExecuteReader
            oleDR.Read()
            ' HasRows reports whether the result set has any rows, independent of the earlier
            ' Read.
            If oleDR.HasRows Then
                Return oleDR.Item(0)
            Else
                Return "10001"
            End If
        Catch expError As System.Exception
            ResolutionError.detailedError(expError.Message, "Getting master Template ID", False)
            Exit Function
        Finally
            If Not dbConn Is Nothing Then dbConn.Close()
        End Try

    End Function
    'this module moves information from secondary to master documents
    'it moves information that now has a value. The check for which fields it checks is determined from the metadata setup of fields

    Public Function consolidate(ByVal m_strconnection As String)
        Dim ContactTemplates() As String
        ' The setting is split on "||", so "A||B" yields the template IDs "A" and "B".
        ContactTemplates = Split(System.Configuration.ConfigurationSettings.AppSettings("Capture.templateIDs"), "||")
        Dim t As Integer
        Dim i As Integer

        Try
            For t = 0 To ContactTemplates.length - 1
                'do an update and not mark the master document as to be indexed
                Dim strTemplateID As String
                strTemplateID = ContactTemplates(t)
                Dim strsqldocs, strsqlallvariants As String
                Dim variantsds, docsds, archivedatards As OleDb.OleDbDataReader
                ' Template IDs and serial numbers are quoted with single quotes doubled, so values
                ' containing quotes still form valid SQL.
                strsqldocs = "select serialnumber,recordid from archive where consolidated = 0 and templateid = '" & Replace(strTemplateID.ToString, "'", "''") & "'"
                ' Each getArchiveDataSet call opens its own connection, so the nested readers
                ' below run at the same time on separate connections.
                docsds = getArchiveDataSet(strsqldocs, m_strconnection)
                While docsds.Read
                    strsqlallvariants = "select * from archive where serialnumber = '" & Replace(docsds.Item("serialnumber").ToString, "'", "''") & "' and templateid <> '" & Replace(strTemplateID.ToString, "'", "''") & "'"
                    variantsds = getArchiveDataSet(strsqlallvariants, m_strconnection)
                    While variantsds.Read
                        ' recordid is inserted without quotes, so it is compared as a number.
                        strsqlallvariants = "select * from archive where recordid = " & variantsds.Item("recordid")

                        archivedatards = getArchiveDataSet(strsqlallvariants, m_strconnection)
                        archivedatards.Read()
                        For i = 0 To archivedatards.FieldCount - 1
                            Dim fldname As String
                            fldname = archivedatards.GetName(i)
                            If checkfieldname(fldname) Then
                                'now check the value
                                If Not IsDBNull(archivedatards.Item(i)) Then
                                    Dim bAdddata As Boolean
                                    bAdddata = True
                                    ' if the field is of a numeric type then skip the 0 values.
                                    If UCase(Left(fldname, 3)) = "NUM" AndAlso archivedatards.Item(i) = 0 Then
                                        bAdddata = False
                                    End If
                                    If bAdddata Then
                                        ' Quotes are doubled, as in the queries above.
                                        strsqlallvariants = "update archive set " & fldname & " = '" & Replace(archivedatards.Item(i).ToString, "'", "''") & "' where recordid = " & docsds.Item("recordid")
                                        ' The update goes through the reader helper and the reader
                                        ' is closed at once, which also closes its connection. If
                                        ' the helper returned Nothing, Close throws and the outer
                                        ' catch ends the whole run.
                                        getArchiveDataSet(strsqlallvariants, m_strconnection).Close()
                                    End If
                                End If
                            End If
                        Next
                        archivedatards.Close()
                    End While
                    variantsds.Close()
                End While
                docsds.Close()
            Next
        Catch expError As System.Exception
            ResolutionError.detailedError(expError.Message, "consolidating fields", False)
        End Try
    End Function

    ''' <summary>
    ''' Decides by the runtime type name: DBNull gives False, a Double gives False when it is zero
    ''' and True otherwise (0.0 gives False, 2.5 gives True), and any other type keeps the default
    ''' False.
    ''' </summary>
    Private Function checkfieldvalue(ByRef r_type As Type, ByRef r_value As String) As Boolean
        Dim sdatatype As String
        'check for known text types one by one
        sdatatype = UCase(r_type.FullName)
        Select Case sdatatype
            Case "SYSTEM.DBNULL"
                checkfieldvalue = False
            Case "SYSTEM.DOUBLE"
                If CDbl(r_value) = 0 Then
                    checkfieldvalue = False

                Else
                    checkfieldvalue = True
                End If
            Case Else
        End Select
    End Function

    ''' <summary>
    ''' Returns True for names beginning with FLD, NUM or MEM, or with YN, without regard to case:
    ''' "fld04a", "mem01" and "ynflag" pass, "recordid" does not. An empty name gives False.
    ''' </summary>
    Private Function checkfieldname(ByRef r_fldname As String) As Boolean
        'if member of a group of known fields to carry out consolidation then return True
        'what characteristic do they share?
        'all start wtih FLD > the fld stands for field - so the metadata field an element in this case as mandated by capture is 
        'named in a particular way, it two digits - preceded by fld to describ efields.
        'because multiple entities can exist on the form, the feature adding field 04 and some letter suffix distinguishes each 
        'entity from another in the order that it appears on the form.
        'mem -mem01-> denotes the memo fields
        'num denotes numeric fields which again appear inside an item like the flds
        'prime - mandated by this installation > it determines which field instance should be populated on the key screen.
        Try
            Dim firstthree As String
            Dim firsttwo As String

            firstthree = UCase(Left(r_fldname, 3))
            firsttwo = UCase(Left(r_fldname, 2))
            If firstthree = "FLD" Or firstthree = "NUM" Or firstthree = "MEM" Or firsttwo = "YN" Then
                checkfieldname = True
            Else
                checkfieldname = False
            End If
        Catch expError As System.Exception
            ResolutionError.detailedError(expError.Message, "Performing field name check", False)
            Exit Function
        End Try

    End Function

    ''' <summary>
    ''' Runs the query on the caller's already open connection, which the caller keeps and closes;
    ''' the returned reader must be closed before another command uses that connection. Returns
    ''' Nothing after logging on failure.
    ''' </summary>
    Private Function getMetaDataSet(ByRef r_strsql As String, ByRef r_dbconn As OleDb.OleDbConnection) As OleDb.OleDbDataReader
        Try
            Dim oleCommand As OleDbCommand
            oleCommand = New OleDbCommand(r_strsql, r_dbconn)
            oleCommand.CommandType = CommandType.Text
            Dim r As OleDbDataReader
            r = oleCommand.ExecuteReader
            Return r
        Catch expError As System.Exception
            ResolutionError.detailedError(expError.Message, "Carrying out SQL action against metadata", False)
            Exit Function
        End Try

    End Function

    ''' <summary>
    ''' A new connection is opened on every call; closing the returned reader closes it.
    ''' </summary>
    Private Function getArchiveDataSet(ByRef r_strsql As String, ByRef r_connstring As String) As OleDb.OleDbDataReader
        ' Returns Nothing after logging when the connection or query fails, so a caller that then
        ' calls Read or Close throws.
        Try
            Dim dbconn As OleDbConnection = MakeArchiveDataConnection(r_connstring)
            Dim oledc As OleDbCommand = New OleDbCommand(r_strsql, dbconn)
            oledc.CommandType = CommandType.Text
            Dim r As OleDbDataReader
            r = oledc.ExecuteReader(CommandBehavior.CloseConnection)
            Return r
        Catch expError As System.Exception
            ResolutionError.detailedError(expError.Message, "Carrying out SQL action against archive database", False)
            Exit Function
        End Try

    End Function

    ''' <summary>
    ''' Joins pages, fields and XML mappings for every page of the application form. The ID is an
    ''' Integer, so it is placed into the SQL as a number. Returns Nothing after logging on failure.
    ''' </summary>
    Private Function GetWrapperQuestions(ByVal v_appformID As Integer) As OleDb.OleDbDataReader
        Dim dbconn As OleDbConnection
        Try
            dbconn = MakeMetaDataConnection()
            Dim strsql As String
            strsql = "SELECT Fields.ScanImageFieldName, AppFormPages.ID_AppForm, Fields.QuestionText, XMLdocFields.XMLElementName, XMLdocFields.XMLParentage " & _
             " FROM (AppFormPages INNER JOIN Fields ON AppFormPages.ID_AppFormPage = Fields.ID_AppFormPage) " & _
             "INNER JOIN XMLdocFields ON Fields.ID_XMLDocField = XMLdocFields.ID_XMLDocField" & _
             " WHERE (((AppFormPages.ID_AppForm)=" & v_appformID & "));"
            ' Closing the returned reader closes dbconn.
            Return New OleDbCommand(strsql, dbconn).ExecuteReader(CommandBehavior.CloseConnection)
        Catch expError As System.Exception
            ResolutionError.detailedError(expError.Message, "Getting Wrapper Questions", False)
            Exit Function
        End Try
    End Function
    ''' <summary>
    ''' Opens a new connection on every call, and the caller is responsible for closing it. On
    ''' failure the error and the full connection string are logged and Nothing is returned.
    ''' </summary>
    Public Function MakeMetaDataConnection() As OleDbConnection
        Try
            'user should already have rights to the meta database to run the app.
            Dim dbConn As OleDbConnection = New OleDbConnection(m_strMetaDataConnString)
            dbConn.Open()
            Return dbConn
        Catch expError As System.Exception
            ResolutionError.detailedError(expError.Message & expError.StackTrace, "Error Connecting to MetaData Database (no connection string specified - general " & m_strMetaDataConnString & ")", False)
            Exit Function
        End Try


    End Function
    ''' <summary>
    ''' Same as MakeMetaDataConnection but for the caller's connection string; the caller closes the
    ''' result.
    ''' </summary>
    Private Function MakeArchiveDataConnection(ByRef r_connstring As String) As OleDbConnection
        Try
            Dim dbconn As OleDbConnection = New OleDbConnection(r_connstring)
            dbconn.Open()
            Return dbconn
        Catch expError As System.Exception
            ResolutionError.detailedError(expError.Message, "Error Connecting to MetaData Database (with " & r_connstring & " connection string ", False)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Looks up the source column name for an element name and parentage on the given template,
    ''' using the caller's open connection. With no matching row it returns "description", and if
    ''' the lookup throws it returns "fld1".
    ''' </summary>
    Public Function GetFldnameGivenXMLInfo(ByVal v_XMLelementName As String, ByVal v_XMLParentage As String, ByVal v_idappform As Integer, ByRef r_dbconn As System.Data.OleDb.OleDbConnection) As String
        'description field may not be used as base name can be derived from knowing how many sheets have been scanned to a given serial.
        'but put in a get from metadatabase just in case - we can change it later if that proves to cause a problem.
        Try
            Dim r As OleDbDataReader
            Dim fldname, ssql As String

            Try
                ' The template ID is compared as quoted text, and quotes in the element name and
                ' parentage are doubled.
                ssql = "select scanimagefieldname from fields  inner join appformpages on appformpages.id_appformpage = fields.id_appformpage  where templateid = '" & v_idappform & "' and  xmlelementname = '" & Replace(v_XMLelementName, "'", "''") & "' and xmlparentage = '" & Replace(v_XMLParentage, "'", "''") & "'"
                r = getMetaDataSet(ssql, r_dbconn)
                r.Read()
                If r.HasRows Then
                    fldname = r.Item(0)
                    r.Close()
                    Return fldname
                Else
                    r.Close()
                    Return "description"
                End If
            Catch ex As Exception
                ' Also reached when getMetaDataSet returns Nothing, since the Read call then
                ' throws.
                Return "fld1"
            End Try

        Finally
        End Try
    End Function
End Class
