' Lets an operator pick a Jet (Access) database, list the applications in its archive table that
' are not yet processed, tick some and send them, and view those already processed. Both listing
' handlers set m_isDatabaseCorrect to True and then run DBValid, which clears it on any failed
' check. If it stays True, they build a grouped query from column names held in configuration and
' bind the result to DataGrid1 or DataGrid2. BtnProcess_Click walks the ticked rows of DataGrid1
' over the shared m_objConnection. For version 1.2 it builds m_objSAPApplication from the row
' flags and hands it to ProcessBCApplication, which packs each image, writes XML and emails the
' package; when processing succeeds, the archive rows are marked processed. m_strConnection is set
' by the listing handlers, so processing depends on a listing having run first.
Imports System.Windows.Forms
Imports System.Data
Imports System.Diagnostics
Imports GUI.SAPMethod
Imports GUI.ResolutionError
Imports ADODB
Imports System.Reflection

''' <summary>
''' Most configuration is read once into fields when the form is built, but Capture.Version and
''' Capture.templateIDs are read again wherever they decide a branch or filter.
''' </summary>
Public Class mainform

    '*************** Component choice *****************
    'to use iforms set this value one 
    'to use the VB interface set this value zero 
    Const m_IsiFormsUsed = False
    '''''''''''''''''''''''''''''''''''''''''''''''''''

    Private m_strConnection As String

    Private m_strToAddress As String
    ''' <summary>
    ''' This prefix is joined to each imagereference value in ProcessBCApplication with no separator
    ''' added, so any separator must come from the setting or from the stored reference.
    ''' </summary>
    Private m_strFileLocation As String = System.Configuration.ConfigurationSettings.AppSettings("Capture.FileLocation")

    ''' <summary>
    ''' This flag is shared by the validation code: the listing handlers set it to True, and DBValid
    ''' and fieldexists only ever set it to False, so one failed check holds until the next listing
    ''' click.
    ''' </summary>
    Private m_isDatabaseCorrect As Boolean = True
    ''' <summary>
    ''' Set for each ticked row in BtnProcess_Click and read throughout ProcessBCApplication, which
    ''' is only called after checking that it is not Nothing.
    ''' </summary>
    Private m_objSAPApplication As SAPApplication
    ''' <summary>
    ''' Because this is a field, its value carries over between rows and between clicks; it starts
    ''' as True.
    ''' </summary>
    Private updateDb As Boolean = True

    Private m_strWORKING_FOLDER As String = System.Configuration.ConfigurationSettings.AppSettings("Capture.WorkingFolder")
    ''' <summary>
    ''' Used only in the version label; the version branches read Capture.Version directly from
    ''' configuration.
    ''' </summary>
    Private m_strversion As String = System.Configuration.ConfigurationSettings.AppSettings("Capture.Version")
    ''' <summary>
    ''' A single connection is shared by BtnProcess_Click and ProcessBCApplication, so a reader
    ''' opened on it must be closed before the next command runs.
    ''' </summary>
    Private m_objConnection As New OleDb.OleDbConnection

    ''' <summary>
    ''' Process1 gets its program and its argument from configuration, and the argument is the
    ''' default database setting, not whatever path is later typed or chosen in the form.
    ''' </summary>
    Public Sub New()

        InitializeComponent()
        Me.Process1.StartInfo.FileName = System.Configuration.ConfigurationSettings.AppSettings("Capture.Pro.StartInfo.FileName")
        Me.Process1.StartInfo.Arguments = System.Configuration.ConfigurationSettings.AppSettings("capture.DefaultDatabaseLocation")

        ' Calling ToString on a missing setting raises an exception and jumps to the Catch block,
        ' so labels already set before that line keep their values and the later ones are left
        ' unset.
        Try
            Me.lblVersion.Text = "Code Version " & Assembly.GetExecutingAssembly().GetName().Version().ToString() & " (" & m_strversion & ")"
            Me.lblAppConfigDate.Text = "App Config : " & System.Configuration.ConfigurationSettings.AppSettings("Capture.AppConfigDate").ToString
            Me.txtDBlocation.Text = System.Configuration.ConfigurationSettings.AppSettings("Capture.DefaultDatabaseLocation").ToString
            ' The label mirrors the text box so that the path is still shown when
            ' DatabaseDisplayBoxes hides the editable box.
            Me.lblDBlocation.Text = Me.txtDBlocation.Text
            Call DatabaseDisplayBoxes(System.Configuration.ConfigurationSettings.AppSettings("Capture.ChooseDataBase"))
            Me.Text = "Capture System - " & System.Configuration.ConfigurationSettings.AppSettings("Capture.Department").ToString & " Department - " & System.Configuration.ConfigurationSettings.AppSettings("Capture.RegisteredUser").ToString
        Catch ex As Exception
            detailedError("Error initialising", "Selecting Database", False)
        End Try
    End Sub

    ''' <summary>
    ''' UCase makes the match case-insensitive: "true" or "TRUE" shows the editable box and the
    ''' choose button, while any other value, including an absent setting, shows only the read-only
    ''' label.
    ''' </summary>
    Private Sub DatabaseDisplayBoxes(ByVal v_configsetting As String)
        Dim l_locationbox As Boolean
        Dim l_label As Boolean
        Dim l_choosebutton As Boolean

        If UCase(v_configsetting) = "TRUE" Then
            l_locationbox = True
            l_choosebutton = True
            l_label = False
        Else
            l_locationbox = False
            l_choosebutton = False
            l_label = True
        End If

        Me.txtDBlocation.Visible = l_locationbox
        Me.BtnChooseDB.Visible = l_choosebutton
        Me.lblDBlocation.Visible = l_label
    End Sub

    ''' <summary>
    ''' The outcome is reported only through m_isDatabaseCorrect, because both callers ignore the
    ''' return value. Both callers pass txtDBlocation.Text, which the connection string below also
    ''' uses, so the file whose existence is checked is the same file that is opened.
    ''' </summary>
    Private Function DBValid(ByRef r_selectedDB As String)
        Dim adoConnection As New ADODB.Connection
        Dim oletblReader As OleDb.OleDbDataReader
        Dim v_oletblcommand As OleDb.OleDbCommand
        ' A missing file clears the flag and exits before any connection is attempted.
        If Not System.IO.File.Exists(r_selectedDB) Then

            detailedError("Database " & r_selectedDB & " does not exist", "Selecting Database", False)
            m_isDatabaseCorrect = False
            Exit Function
        End If

        m_strConnection = "Provider=Microsoft.Jet.OLEDB.4.0; Ole DB Services=-4;Data Source=" & Me.txtDBlocation.Text
        Try
            adoConnection.Open(m_strConnection)
        Catch ex As Exception
            ' If the open fails, the function returns here; the later Finally block belongs to the
            ' second Try, so it does not run on this path.
            detailedError(ex.Message + ":" + ex.StackTrace, "Error connecting to database" & m_strConnection, False)
            m_isDatabaseCorrect = False
            DBValid = False
            Exit Function
        End Try
        Try
            ' as soon as you find one that's not present, then the flag will be set to false
            fieldexists("processed", adoConnection)
            ' Each probe records a failure in m_isDatabaseCorrect instead of raising, so all seven
            ' probes run even after one of them has failed.
            fieldexists("templateid", adoConnection)
            fieldexists("serialnumber", adoConnection)
            fieldexists("imagereference", adoConnection)
            fieldexists("recordid", adoConnection)
            fieldexists("created", adoConnection)
            fieldexists("description", adoConnection)
        Catch ex As Exception
            detailedError(ex.Message + ":" + ex.StackTrace, "Processing Display of Data in Database", False)
            m_isDatabaseCorrect = False
        Finally
            ' Closing in the Finally block releases the ADO connection even when a probe raises an
            ' error.
            adoConnection.Close()
            adoConnection = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Binds an ADOX catalog to the caller's open connection, then looks up the table "archive" and
    ''' the named column. If either lookup fails, the error is caught and the shared flag is
    ''' cleared. The function never sets the flag to True and assigns no return value.
    ''' </summary>
    Private Function fieldexists(ByVal v_fieldname As String, ByVal v_adoconnection As ADODB.Connection)
        Dim l_oleadocatalog As New ADOX.Catalog
        Dim l_adotable As ADOX.Table
        Dim l_adocolumn As ADOX.Column

        Try
            l_oleadocatalog.ActiveConnection = v_adoconnection
            l_adotable = l_oleadocatalog.Tables("archive")
            l_adocolumn = l_adotable.Columns(v_fieldname)
        Catch
            ' If there is an error this catches the database 
            ' being in the incorrect format
            m_isDatabaseCorrect = False
        End Try
    End Function

    ''' <summary>
    ''' Lists the unprocessed applications in DataGrid1 with a tickable "Process ?" column. The
    ''' column layout produced here is exactly what BtnProcess_Click and BtnSelect_Click index into.
    ''' </summary>
    Private Sub BtnDisplay_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnDisplay.Click
        Dim NonProcessed As Integer
        Dim status As String
        Dim workapp As DataSet
        Dim v_oleconnection As OleDb.OleDbConnection
        Dim v_oleAdapt As OleDb.OleDbDataAdapter
        Dim GridDataSource As String
        Dim GridEntry1 As Integer

        Me.DataGrid2.Visible = False
        Me.DataGrid1.Visible = False
        Me.PleaseWait.Visible = True

        Try
            workapp = New DataSet()
            ' Resetting the flag before validation stops a failure from an earlier click from
            ' blocking this listing.
            m_isDatabaseCorrect = True

            ' this code is there to tidy the gui up either side of this code
            Me.LblNotProcessed.Visible = False
            Me.LblNotProcessedVal.Visible = False
            Me.LblProcessed.Visible = False
            Me.LblProcessedVal.Visible = False
            Me.lblRecordsToProcess.Visible = True
            Me.lblRecordstoProcessVal.Visible = True
            Me.BtnSelect.Visible = True
            ' The Process button is re-enabled here, which also ends the disabled state that
            ' BtnProcess_Click sets when it finishes and calls back into this handler.
            Me.BtnProcess.Enabled = True

            Me.lblRecordsToProcess.Text = "Records to be processed"
            Me.lblinfo.Text = "Getting information from database"
            ' The handler runs on the UI thread, so Update forces the status text to repaint
            ' before the slow database work blocks painting.
            Me.Update()

            ' Verify the database has correct fields for the
            ' datalaoding sub to work correctly
            Me.DBValid(Me.txtDBlocation.Text)

            If m_isDatabaseCorrect Then
                ' This string is later copied into m_objConnection by BtnProcess_Click, so the
                ' database that gets processed is the one that was last listed.
                m_strConnection = "Provider=Microsoft.Jet.OLEDB.4.0; Ole DB Services=-4;Data Source=" & Me.txtDBlocation.Text

                Try
                    v_oleconnection = New OleDb.OleDbConnection(m_strConnection)
                    Dim fns As New functions
                    ' A failure here is reported, but the listing carries on with the query below.
                    fns.PopulateTemplateIDs(m_strConnection)

                Catch ex As Exception
                    detailedError(ex.Message + ":" + ex.StackTrace, "Processing Display of Data in Database", False)
                End Try

                ' These column names from configuration are spliced into the SQL text unquoted, so
                ' each one must be a valid Jet column name in the archive table.
                Dim v_applicant1fld As String = System.Configuration.ConfigurationSettings.AppSettings("Capture.Display.applicant1fld")
                Dim v_applicant2fld As String = System.Configuration.ConfigurationSettings.AppSettings("Capture.Display.applicant2fld")
                Dim v_Location1fld As String = System.Configuration.ConfigurationSettings.AppSettings("Capture.Display.location1fld")
                Dim v_Location2fld As String = System.Configuration.ConfigurationSettings.AppSettings("Capture.Display.location2fld")
                Dim v_location3fld As String = System.Configuration.ConfigurationSettings.AppSettings("Capture.Display.location3fld")
                Dim v_worktodofield As String = System.Configuration.ConfigurationSettings.AppSettings("Capture.Display.worktodofield")
                ' The array has fifteen slots and only slots 0 to 11 are filled; Join adds nothing
                ' for the unset slots.
                Dim v_strDatabasequery(14) As String
                ' The self-join pairs each Archive row with every row of the same serial, so a
                ' group's count is the serial's row count multiplied by the number of Archive rows
                ' in that group. For example, three rows with different Created values give three
                ' lines, each showing 3.
                v_strDatabasequery(0) = "SELECT archive.SerialNumber,archive.templateID as [Application type], archive." & v_applicant1fld & " + ' ' + archive." & v_applicant2fld & " as Applicant, archive." & v_Location1fld & "  + ' ' + archive." & v_Location2fld & " + ' ' + archive." & v_location3fld & " as Location, left(archive." & v_worktodofield
                v_strDatabasequery(1) = ",15) as [Work to be done], archive.Created as [Entered Date],Count(Archive_1.RecordId) AS [# Documents] "
                v_strDatabasequery(2) = " FROM Archive INNER JOIN Archive AS Archive_1 ON Archive.SerialNumber = Archive_1.SerialNumber "
                v_strDatabasequery(3) = "GROUP BY Archive.SerialNumber, Archive.templateid, [archive].[" & v_applicant1fld
                v_strDatabasequery(4) = "]+' '+[archive].[" & v_applicant2fld
                v_strDatabasequery(5) = "], Archive." & v_Location1fld
                v_strDatabasequery(6) = "+' '+archive." & v_Location2fld
                v_strDatabasequery(7) = "+' '+archive." & v_location3fld
                v_strDatabasequery(8) = ", left(Archive." & v_worktodofield
                ' The InStr expression is repeated in the GROUP BY clause so that Jet accepts it
                ' in the HAVING clause.
                v_strDatabasequery(9) = ",15), Archive.Created, InStr(1,""" & System.Configuration.ConfigurationSettings.AppSettings("Capture.templateIDs")

                v_strDatabasequery(10) = """,archive.[templateid]), Archive.Processed "
                ' InStr keeps rows whose templateid occurs anywhere inside the configured list, so
                ' a list of "12,15" passes templateids 12, 15, 1 and 2. Processed = 0 limits the
                ' result to unprocessed rows.
                v_strDatabasequery(11) = "HAVING (((InStr(1,""" & System.Configuration.ConfigurationSettings.AppSettings("Capture.templateIDs") & """,archive.[templateid]))>0) AND ((Archive.Processed)=0));"

                GridDataSource = Join(v_strDatabasequery, "")


                v_oleAdapt = New OleDb.OleDbDataAdapter(GridDataSource, v_oleconnection)
                ' The adapter opens and closes the connection itself, so the connection created
                ' above is not opened explicitly.
                v_oleAdapt.Fill(workapp, "ApplicationsReady")
                ' make the workapp row 1 not visible and add a column at the end
                Dim isColumnAdded As Boolean
                ' Assumed True until adding the checkbox column fails; it decides whether the
                ' column move below takes place.
                isColumnAdded = True

                ' set the first column visibility to false
                Dim l_str_ChecklistBox As String
                Dim l_dataviewColumn As DataColumn
                Try
                    l_str_ChecklistBox = "Process ?"
                    ' note init values for visibility of the grid and values to the ones wanted
                    Me.DataGrid1.Cols(0).Visible = False
                    l_dataviewColumn = New DataColumn()
                    l_dataviewColumn.DataType = System.Type.GetType("System.Boolean")
                    l_dataviewColumn.ColumnName = l_str_ChecklistBox
                    ' A new column is given its DefaultValue in rows that already exist, so every
                    ' fetched application starts ticked for processing.
                    l_dataviewColumn.DefaultValue = True
                    ' ADD THE COLUMN IN THE DATASET
                    workapp.Tables("ApplicationsReady").Columns.Add(l_dataviewColumn)
                Catch
                    isColumnAdded = False
                End Try

                ' define the data source for the grid
                Me.DataGrid1.SetDataBinding(workapp, "ApplicationsReady")
                ' The grid has its fixed column 0, the seven query columns at 1 to 7, and "Process
                ' ?" at 8. Moving column 8 to 1 gives this order: 1 Process, 2 SerialNumber, 3
                ' Application type, 4 Applicant, 5 Location, 6 Work, 7 Entered Date, 8 Document
                ' count.
                If isColumnAdded Then
                    ' Moved column 8 to column 1
                    Me.DataGrid1.Cols.Move(8, 1)
                End If
                Dim columnIndex As Integer

                Dim cDateStyle As C1.Win.C1FlexGrid.CellStyle
                Dim metadataconnection As OleDb.OleDbConnection
                Dim fn As New functions
                Dim helpfuncs As New Common

                ' Make the templateid field contain words not numbers
                ' and also changes the usertype field to show the captual letter
                ' it first needs to find the full address and extract the name
                ' from the first 3 letters of the address eg a533239 by retrieving the
                ' user table from the database

                metadataconnection = helpfuncs.MakeMetaDataConnection()
                ' format the date style
                cDateStyle = Me.DataGrid1.Styles.Add("DateStyle")
                cDateStyle.Format = "dd-MM-yyyy HH:mm"
                ' Row 0 is the header row, so data rows start at 1.
                For GridEntry1 = 1 To Me.DataGrid1.Rows.Count - 1


                    If System.Configuration.ConfigurationSettings.AppSettings("Capture.Version") = "1.3" Then
                        ' In version 1.3, Applicant and Location are rebuilt from the template id
                        ' in column 3 and the serial in column 2. This must happen before column 3
                        ' is overwritten with the type name on the next line.
                        Me.DataGrid1.Rows(GridEntry1)(4) = fn.getapplicantInfo(Me.DataGrid1.Rows(GridEntry1)(3), Me.DataGrid1.Rows(GridEntry1)(2), m_strConnection, metadataconnection)
                        Me.DataGrid1.Rows(GridEntry1)(5) = fn.getLocationInfo(Me.DataGrid1.Rows(GridEntry1)(3), Me.DataGrid1.Rows(GridEntry1)(2), m_strConnection, metadataconnection)
                    End If
                    Me.DataGrid1.Rows(GridEntry1)(3) = fn.getTemplateType(Me.DataGrid1.Rows(GridEntry1)(3))
                    ' Column 7 is Entered Date after the column move.
                    Me.DataGrid1.SetCellStyle(GridEntry1, 7, cDateStyle)
                Next
                Me.DataGrid1.Visible = True
                ' Set all other fields in the display to be un-editable
                ' need to add a check to see if the field can be converted into a readable
                ' number
                For columnIndex = 2 To workapp.Tables(0).Columns.Count
                    ' The table has eight columns, so indices 2 to 8 lock every data column while
                    ' leaving column 1, the "Process ?" checkbox, editable.
                    Me.DataGrid1.Cols(columnIndex).AllowEditing = False
                Next
                ' allow the first column to be seen and to be editable
                Me.DataGrid1.Cols(1).Visible = True
                Try

                Catch ex As Exception

                End Try
                Me.DataGrid1.AutoSizeCols()
                ' This counts grouped lines, not the documents they contain.
                Me.lblRecordstoProcessVal.Text = workapp.Tables(0).Rows.Count.ToString

                Me.lblinfo.Text = "Retrieved data from database"
                Me.BtnProcess.Enabled = True
                Me.DataGrid1.Visible = True
                Me.PleaseWait.Visible = False
                Me.Update()
            Else
                ' On this path the grids stay hidden and the PleaseWait indicator remains visible.
                detailedError("Database is not in correct format", "assessing Database structure", False)
            End If

        Catch ex As Exception
            detailedError(ex.Message + ":" + ex.StackTrace, "Processing Display of Data in Database", False)


        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Reads the field's value from the first row matching the templateid and serial, then writes
    ''' that value into the single record given by recordid. An empty result makes Rows(0) raise,
    ''' which is reported by the Catch block. A null first value means no update is made.
    ''' </summary>
    Private Function ConsolidateField(ByRef r_fieldname As String, ByRef r_Serialnumber As String, ByRef r_templateid As String, ByRef r_recordid As Integer, ByVal v_boolean As Boolean)
        'Called by processing routine to remove all different values to one value
        'r_fieldname = database field to be checked
        'r_Serialnumber = applicaiton in question
        'r_templateid = applicaiton within the serialnumber in function above
        ' uses a recordid to only change one record and not all associated entries from other records from the same serialnumber

        Dim l_oleAdapt As OleDb.OleDbDataAdapter
        Dim l_strQuery As String
        Dim l_dataset As New DataSet
        Dim l_oleConnection As OleDb.OleDbConnection
        Dim l_olecommand As OleDb.OleDbCommand
        Dim l_fieldValue As String
        Dim l_strupdate As String

        Try
            ' Jet OleDb parameters are positional, so the values must be added in the same order
            ' as the ? marks: templateid first, then serialnumber.
            l_strQuery = "select " & r_fieldname & " from archive where templateid = ? and serialnumber = ?"
            l_oleConnection = New OleDb.OleDbConnection(m_strConnection)

            l_oleAdapt = New OleDb.OleDbDataAdapter(l_strQuery, l_oleConnection)
            l_oleAdapt.SelectCommand.Parameters.AddWithValue("templateid", r_templateid)
            l_oleAdapt.SelectCommand.Parameters.AddWithValue("serialnumber", r_Serialnumber)
            l_oleAdapt.Fill(l_dataset, "ApplicationsReady")

            ' if the value has not got a null value
            If IsDBNull(l_dataset.Tables(0).Rows(0).Item(0)) = False Then
                l_fieldValue = l_dataset.Tables(0).Rows(0).Item(0)

                ' see the value should be quoted in the REcordset
                If v_boolean Then
                    ' When v_boolean is True, the value is written into the SQL unquoted; for
                    ' example, value -1 and recordid 7 give "update archive set f = -1 where
                    ' recordid = 7". Otherwise the value goes through the parameter.
                    l_strupdate = "update archive set " & r_fieldname & " = " & l_fieldValue & " where recordid = " & r_recordid
                Else
                    l_strupdate = "update archive set " & r_fieldname & " = ? where recordid = " & r_recordid
                End If
                l_olecommand = New OleDb.OleDbCommand(l_strupdate)
                If Not v_boolean Then
                    l_olecommand.Parameters.AddWithValue("fieldvalue", l_fieldValue)
                End If
                l_olecommand.Connection = l_oleConnection
                If l_oleConnection.State = ConnectionState.Closed Then
                    ' Fill leaves the connection in the state it found it, here closed, so it is
                    ' opened before the update runs.
                    l_oleConnection.Open()
                End If
                l_olecommand.ExecuteNonQuery()
                l_oleConnection.Close()

            End If
        Catch
            detailedError(Err.Description, "Consolidating data for " & r_fieldname & " on application " & r_Serialnumber, False)

        End Try


    End Function
    ''' <summary>
    ''' For each ticked row of DataGrid1, reads the serial's archive rows, prepares and sends the
    ''' application according to the configured version, then marks the rows processed. The
    ''' Appsprocessed and Appsnotprocessed counters feed the summary labels shown at the end.
    ''' </summary>
    Private Sub BtnProcess_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnProcess.Click
        Dim countOfRows As Integer
        Dim Appsnotprocessed As Integer = 0, Appsprocessed As Integer = 0
        Dim TotalProcessed As Long
        Dim v_oleAdapt As OleDb.OleDbDataAdapter
        Dim dsWorkApp As New DataSet

        countOfRows = 0
        Appsnotprocessed = 0
        Appsprocessed = 0

        ' this code is there to tidy the gui up either side of this code
        Try
            ' set processing
            Me.BtnProcess.Enabled = False
            Me.BtnProcess.Text = "Processing..."
            Me.lblinfo.Text = "Processing information"
            Me.lblRecordsToProcess.Text = "Processing record :"
            Me.Update()

            Me.lblRecordsToProcess.Visible = True
            Me.lblRecordstoProcessVal.Visible = True

            Me.LblProcessed.Visible = False
            Me.LblProcessedVal.Visible = False
            Me.LblNotProcessed.Visible = False
            Me.LblNotProcessedVal.Visible = False
            Me.BtnSelect.Visible = False


        Catch ex As Exception
            detailedError(ex.Message, "Setting up buttons and labels", False)
        End Try
        ' end of general GUI tidying.
        Try
            ' m_objConnection is opened once and reused for every selected row, then closed when
            ' processing ends. It takes the connection string set by the last display.
            If m_objConnection.State = ConnectionState.Closed Then
                m_objConnection.ConnectionString = Me.m_strConnection
                m_objConnection.Open()
            End If
            ' Rows.Count includes the header row; for example, four grid rows give countOfRows
            ' values 0, 1 and 2.
            While countOfRows < Me.DataGrid1.Rows.Count - 1
                ' tiny piece of code to show who well the processing is going
                Me.lblRecordstoProcessVal.Text = (countOfRows + 1).ToString
                Me.Update()

                ' Cols(1) is the Process ? checkbox column. countOfRows counts data rows from
                ' zero and grid row 0 is the header, so data row n is grid row n + 1.
                If Me.DataGrid1.Cols(1)(countOfRows + 1) Then
                    Dim strUID As String
                    Dim sqltext As String
                    Dim strSerialNumber As String
                    Dim objcommand As OleDb.OleDbCommand
                    Dim dr As OleDb.OleDbDataReader
                    Dim toAddress As String

                    ' Column 2 holds SerialNumber because of the column move in BtnDisplay_Click.
                    strSerialNumber = Me.DataGrid1.Cols(2)(countOfRows + 1)
                    ' Rows whose templateid is 'unknown' are left out of the send but are still
                    ' marked by the update below, which filters only on serial.
                    sqltext = "select * from archive where [serialnumber] = ? and templateid <> 'unknown' "

                    objcommand = New OleDb.OleDbCommand(sqltext, m_objConnection)
                    objcommand.CommandType = CommandType.Text
                    objcommand.Parameters.AddWithValue("serialnumber", strSerialNumber.ToString)
                    dr = objcommand.ExecuteReader()
                    ' For example, a CouncilID of C and serial 1234 give "C-999-1234", which later
                    ' names the XML file and is passed to the send.
                    strUID = System.Configuration.ConfigurationSettings.AppSettings("Capture.CouncilID") & "-999-" & strSerialNumber
                    ' In version 1.2 each row reassigns m_objSAPApplication from its yes/no flags
                    ' (-1 is Access True). The last matching row decides the object that
                    ' ProcessBCApplication fills and sends; with no such row nothing is sent.
                    m_objSAPApplication = Nothing
                    While dr.Read

                        Dim FS As functions
                        Dim fns As functions

                        If System.Configuration.ConfigurationSettings.AppSettings("Capture.Version") = "1.3" Then
                            ' UpdateSASField is given the whole serial, so a serial with several
                            ' matching rows has it called once for each of those rows.
                            If InStr(System.Configuration.ConfigurationSettings.AppSettings("Capture.templateIDs"), dr("templateid")) > 0 Then
                                FS = New functions
                                FS.UpdateSASField(strSerialNumber, m_strConnection)
                            End If
                        ElseIf System.Configuration.ConfigurationSettings.AppSettings("Capture.Version") = "1.2" Then
                            fns = New functions
                            ' The checks run in order, so a row flagged as both full plans and
                            ' building notice is treated as full plans.
                            If dr("is_fullplans") = -1 Then
                                m_objSAPApplication = fns.FullPlansSubmission(dr)
                            ElseIf dr("is_buildingnotice") = -1 Then
                                m_objSAPApplication = fns.BuildingNoticeSubmission(dr)
                            ElseIf dr("is_regularisationCert") = -1 Then
                                m_objSAPApplication = fns.RegularisationCertificateSubmission(dr)
                            ElseIf dr("is_replacementDandW") = -1 Then
                                m_objSAPApplication = fns.ReplacementDoorsAndWindowsSubmission(dr)
                            Else
                                ' A row with no supported flag is reported but leaves
                                ' m_objSAPApplication as the previous row set it.
                                detailedError("", "Application type not currently supported", False)
                            End If
                        End If
                    End While
                    ' The reader must be closed here because ProcessBCApplication and the update
                    ' below run further commands on the same connection.
                    dr.Close()

                    If System.Configuration.ConfigurationSettings.AppSettings("Capture.Version") = "1.2" Then
                        If m_objSAPApplication Is Nothing Then
                            updateDb = False
                            Appsnotprocessed += 1
                        Else
                            ' The counters are passed ByRef, and ProcessBCApplication increments
                            ' one of them according to the send result.
                            updateDb = ProcessBCApplication(strSerialNumber, strUID, Appsnotprocessed, Appsprocessed)
                        End If
                    End If

                    ' For version 1.2, updateDb holds this row's send result, False when no row had
                    ' a type. For other versions nothing here assigns it, so it keeps its last
                    ' value, which starts as True.
                    If updateDb Then
                        Dim strupdate As String
                        ' The ? marks are positional, so processedwhen must be added before
                        ' serialnumber.
                        strupdate = "update archive set processed = -1, processedwhen = ? where [serialnumber] = ?"
                        objcommand.Connection = m_objConnection
                        objcommand.CommandType = CommandType.Text
                        objcommand.CommandText = strupdate
                        ' Clear removes the serialnumber parameter left over from the select;
                        ' without it, that parameter would take the first ? mark.
                        objcommand.Parameters.Clear()
                        objcommand.Parameters.Add("processedwhen", OleDb.OleDbType.Date).Value = Now
                        objcommand.Parameters.AddWithValue("serialnumber", strSerialNumber.ToString)
                        If m_objConnection.State = ConnectionState.Closed Then
                            m_objConnection.Open()
                        End If
                        ' Zero affected rows means no archive row matched the serial.
                        If objcommand.ExecuteNonQuery() = 0 Then
                            MsgBox("Failed to update record " & strupdate)
                        End If

                    End If
                Else
                    ' Unticked rows are counted as not processed.
                    Appsnotprocessed += 1
                End If
                countOfRows += 1
            End While
            Me.lblRecordsToProcess.Visible = False
            Me.lblRecordstoProcessVal.Visible = False
            Me.LblProcessed.Visible = True
            Me.LblProcessedVal.Visible = True

            Me.LblProcessedVal.Text = Appsprocessed.ToString()
            Me.LblNotProcessed.Visible = True
            Me.LblNotProcessedVal.Visible = True
            Me.LblNotProcessedVal.Text = Appsnotprocessed.ToString

            Me.lblinfo.Text = "Finished processing"
            Me.BtnProcess.Text = "Process"
            Me.BtnSelect.Visible = True
            Me.BtnDisplay_Click(sender, e)
            Me.Update()
        Catch ex As Exception
            detailedError(ex.Message + vbCrLf + ex.StackTrace, "Processing application", False)
        Finally
            ' Closing in the Finally block makes the next click reopen the connection, picking up
            ' the current m_strConnection.
            m_objConnection.Close()
            ' data refresh
            ' with the new data
            Me.BtnDisplay_Click(sender, e)
            Me.Update()

        End Try
    End Sub

    ''' <summary>
    ''' Reads every archive row of the serial. For each image, it builds a CAB file and records the
    ''' document details on m_objSAPApplication; it then writes the XML into a folder for the serial
    ''' and sends the package by email. It returns True only when the send succeeds.
    ''' </summary>
    Private Function ProcessBCApplication(ByVal v_strserail As String, ByVal v_struid As String, ByRef IntNonProcessed As Integer, ByRef IntProcessed As Integer) As Boolean
        Dim filename As String
        Dim cabresult As Long
        Dim cabfilename As String
        Dim sqltext As String
        Dim objcommand As OleDb.OleDbCommand

        Dim dr As OleDb.OleDbDataReader
        Dim objPackage As SAPPackage
        Dim objSMTP As Object
        Dim objSMTPSend As SMTPEMail.ClassResult
        Dim outputName As String
        Dim BuildingControlDirectoryLocation As String
        Dim CABARCDirectoryLocation As String
        Dim STRFile As String
        Dim strDocName As String
        Dim v_strsmtpserver As String
        Dim v_Toemail As String
        Dim v_Fromemail As String

        sqltext = "select * from archive where [serialnumber] = ?"

        objcommand = New OleDb.OleDbCommand(sqltext, m_objConnection)
        objcommand.CommandType = CommandType.Text
        objcommand.Parameters.AddWithValue("serialnumber", v_strserail.ToString)
        dr = objcommand.ExecuteReader(CommandBehavior.KeyInfo)

        BuildingControlDirectoryLocation = System.Configuration.ConfigurationSettings.AppSettings("Capture.EmailErrorLocation")
        CABARCDirectoryLocation = System.Configuration.ConfigurationSettings.AppSettings("Capture.CABARCDirectory")
        ' create and initialise the zip package interface object
        objSMTP = New SMTPEMail(BuildingControlDirectoryLocation, "Capture", CABARCDirectoryLocation)

        While dr.Read

            ' Each row's imagereference is resolved against m_strFileLocation; only the file name
            ' part becomes the document key.
            filename = m_strFileLocation & dr("imagereference")
            STRFile = System.IO.Path.GetFileName(filename)

            strDocName = SAPApplication.CheckDocumentName(STRFile)

            cabfilename = objSMTP.GetCABFileFullPath(filename)
            ' Each document gets its own CAB file, built from the image's full path.
            cabresult = objSMTP.CreateCABFile(cabfilename, filename)

            If cabresult <> SMTPEMail.ClassResult.RESULT_SUCESSFUL Then
                MsgBox("Error creating CAB file" & cabfilename & filename)
                dr.Close()
                ' A CAB failure returns early without changing either counter, so the caller
                ' leaves the application unmarked and neither total includes it.
                Return False
            End If

            m_objSAPApplication.DocumentAdd(STRFile)
            Try

                ' The details are keyed by the same file name passed to DocumentAdd, so they
                ' attach to that document.
                Me.m_objSAPApplication.DocumentDetails(STRFile, "CABFilename") = objSMTP.GetCABFileName(STRFile)

                Me.m_objSAPApplication.DocumentDetails(STRFile, "DrawingNumber") = dr("drawingnumber").ToString
                Me.m_objSAPApplication.DocumentDetails(STRFile, "RevisionNumber") = dr("revisionnumber").ToString
                Me.m_objSAPApplication.DocumentDetails(STRFile, "SheetNumber") = dr("sheetnumber").ToString
                Me.m_objSAPApplication.DocumentDetails(STRFile, "Description") = dr("description").ToString
            Catch ex As Exception
                ' A failure while setting details is reported, but the document stays added and
                ' the loop moves on to the next row.
                detailedError(Err.Description & ex.Source, "Adding values ", False)
            End Try
        End While
        dr.Close()

        ' The XML file name is the UID wrapped in braces.
        Me.m_objSAPApplication.XMLFileName = "{" & v_struid & "}"
        ' Per-application output folder. For example, Storage.Location S and serial 1234 give
        ' S/generatedoutput/1234/.
        outputName = System.Configuration.ConfigurationSettings.AppSettings("Capture.Storage.Location") & "/generatedoutput/" & v_strserail & "/"

        ' CreateDirectory is only called when the folder does not already exist.
        If Not System.IO.Directory.Exists(outputName) Then
            System.IO.Directory.CreateDirectory(outputName)
        End If

        Me.m_objSAPApplication.WriteXML(outputName)

        objPackage = New SAPPackage(System.Windows.Forms.Application.StartupPath, CABARCDirectoryLocation)
        ' send the package 

        v_strsmtpserver = System.Configuration.ConfigurationSettings.AppSettings("Capture.smtpserver")
        v_Toemail = System.Configuration.ConfigurationSettings.AppSettings("Capture.sendToEmail")
        v_Fromemail = System.Configuration.ConfigurationSettings.AppSettings("Capture.FromEmail")
        ' outputName is reused, now holding the storage root instead of the per-serial folder, and
        ' is passed to Send.
        outputName = System.Configuration.ConfigurationSettings.AppSettings("Capture.Storage.Location")
        objSMTPSend = objPackage.Send(Me.m_objSAPApplication, outputName, v_Toemail, v_Fromemail, v_struid, v_strsmtpserver)

        If objSMTPSend = SMTPEMail.ClassResult.RESULT_SUCESSFUL Then
            IntProcessed += 1
            Return True
        Else
            IntNonProcessed += 1
            Return False
        End If

    End Function

    ''' <summary>
    ''' Lists the processed applications (Processed = -1) in DataGrid2 as read-only. It uses the
    ''' same validation and query shape as BtnDisplay_Click, with no checkbox column, the submitted
    ''' date in place of the entry date, and two added SAS columns.
    ''' </summary>
    Private Sub BtnSubmittedApps_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnSubmittedApps.Click
        Dim columnIndex As Integer, GridEntry1 As Integer

        Dim v_oleconnection As OleDb.OleDbConnection
        Dim v_oleAdapt As OleDb.OleDbDataAdapter
        Dim workapp As New DataSet
        Dim GridDataSource As String
        Dim v_strTemplateType As String
        Dim cDateStyle As C1.Win.C1FlexGrid.CellStyle
        Dim metadataconnection As OleDb.OleDbConnection


        Me.DataGrid1.Visible = False
        Me.DataGrid2.Visible = False
        Me.PleaseWait.Visible = True
        Try

            ' Reset before validation, for the same reason as in BtnDisplay_Click.
            m_isDatabaseCorrect = True

            ' this code is there to tidy the gui up either side of this code
            Me.LblNotProcessed.Visible = False
            Me.LblNotProcessedVal.Visible = False
            Me.LblProcessed.Visible = False
            Me.LblProcessedVal.Visible = False
            Me.lblRecordsToProcess.Visible = True
            Me.lblRecordstoProcessVal.Visible = True
            ' Selecting and processing are hidden and disabled while this read-only view is
            ' showing.
            Me.BtnSelect.Visible = False
            Me.BtnProcess.Enabled = False

            Me.lblRecordsToProcess.Text = "Records which have been processed"
            Me.lblinfo.Text = "Getting information from database.."
            Me.Update()

            ' Verify the database has correct fields for the
            ' datalaoding sub to work correctly
            Me.DBValid(Me.txtDBlocation.Text)

            If m_isDatabaseCorrect Then
                m_strConnection = "Provider=Microsoft.Jet.OLEDB.4.0; Ole DB Services=-4;Data Source=" & Me.txtDBlocation.Text

                Try
                    v_oleconnection = New OleDb.OleDbConnection(m_strConnection)
                    Dim fns As New functions
                    fns.PopulateTemplateIDs(m_strConnection)
                Catch ex As Exception
                    detailedError(ex.Message + ":" + ex.StackTrace, "Processing Display of Data in Database", False)
                End Try

                Dim v_applicant1fld As String = System.Configuration.ConfigurationSettings.AppSettings("Capture.Display.applicant1fld")
                Dim v_applicant2fld As String = System.Configuration.ConfigurationSettings.AppSettings("Capture.Display.applicant2fld")
                Dim v_Location1fld As String = System.Configuration.ConfigurationSettings.AppSettings("Capture.Display.location1fld")
                Dim v_Location2fld As String = System.Configuration.ConfigurationSettings.AppSettings("Capture.Display.location2fld")
                Dim v_location3fld As String = System.Configuration.ConfigurationSettings.AppSettings("Capture.Display.location3fld")
                Dim v_worktodofield As String = System.Configuration.ConfigurationSettings.AppSettings("Capture.Display.worktodofield")
                Dim v_strDatabasequery(14) As String
                v_strDatabasequery(0) = "SELECT archive.SerialNumber,archive.templateID as [Application type], archive." & v_applicant1fld & " + ' ' + archive." & v_applicant2fld & " as Applicant, archive." & v_Location1fld & "  + ' ' + archive." & v_Location2fld & " + ' ' + archive." & v_location3fld & " as Location, left(archive." & v_worktodofield
                ' The result columns are SerialNumber, type, Applicant, Location, Work, Submitted
                ' Date, document count, SAS status and SAS processed time, which sit in grid
                ' columns 1 to 9 after the fixed column 0.
                v_strDatabasequery(1) = ",15) as [Work to be done], archive.processedwhen as [Submitted Date],Count(Archive_1.RecordId) AS [# Documents],Archive.SAS_Status as [SAS status], archive.SAS_ToProcess as [SAS Processed Time] "
                v_strDatabasequery(2) = " FROM Archive INNER JOIN Archive AS Archive_1 ON Archive.SerialNumber = Archive_1.SerialNumber "
                v_strDatabasequery(3) = "GROUP BY Archive.SerialNumber, Archive.templateid, [archive].[" & v_applicant1fld
                v_strDatabasequery(4) = "]+' '+[archive].[" & v_applicant2fld
                v_strDatabasequery(5) = "], Archive." & v_Location1fld
                v_strDatabasequery(6) = "+' '+archive." & v_Location2fld
                v_strDatabasequery(7) = "+' '+archive." & v_location3fld
                v_strDatabasequery(8) = ", left(Archive." & v_worktodofield
                v_strDatabasequery(9) = ",15), Archive.processedwhen, InStr(1,""" & System.Configuration.ConfigurationSettings.AppSettings("Capture.templateIDs")

                v_strDatabasequery(10) = """,archive.[templateid]), Archive.Processed,archive.SAS_status,archive.SAS_ToProcess "
                v_strDatabasequery(11) = "HAVING (((InStr(1,""" & System.Configuration.ConfigurationSettings.AppSettings("Capture.templateIDs") & """,archive.[templateid]))>0) AND ((Archive.Processed)=-1));"

                GridDataSource = Join(v_strDatabasequery, "")
                ' The generated SQL is handed to Tracer along with a file name.
                Tracer.Trace(GridDataSource, False, "SQLText.txt", False)

                v_oleAdapt = New OleDb.OleDbDataAdapter(GridDataSource, v_oleconnection)
                v_oleAdapt.Fill(workapp, "ApplicationsReady")

                Me.DataGrid2.SetDataBinding(workapp, "ApplicationsReady")
                Me.DataGrid2.Refresh()

                ' Make the templateid field contain words not numbers
                ' and also changes the usertype field to show the captual letter
                ' it first needs to find the full address and extract the name
                ' from the first 3 letters of the address eg a533239 by retrieving the
                ' user table from the database
                Dim fn As New functions
                Dim helpfuncs As New Common

                cDateStyle = Me.DataGrid2.Styles.Add("DateStyle")
                cDateStyle.Format = "dd-MM-yyyy HH:mm"
                metadataconnection = helpfuncs.MakeMetaDataConnection()
                For GridEntry1 = 1 To Me.DataGrid2.Rows.Count - 1
                    If System.Configuration.ConfigurationSettings.AppSettings("Capture.Version") = "1.3" Then
                        Try
                            ' Here the template id is in column 2 and the serial in column 1, one
                            ' column to the left of DataGrid1 because there is no checkbox column;
                            ' the lookup must run before column 2 is replaced by the type name.
                            Me.DataGrid2.Rows(GridEntry1)(3) = fn.getapplicantInfo(Me.DataGrid2.Rows(GridEntry1)(2), Me.DataGrid2.Rows(GridEntry1)(1), m_strConnection, metadataconnection)
                            Me.DataGrid2.Rows(GridEntry1)(4) = fn.getLocationInfo(Me.DataGrid2.Rows(GridEntry1)(2), Me.DataGrid2.Rows(GridEntry1)(1), m_strConnection, metadataconnection)
                        Catch

                        End Try
                    End If
                    ' Each lookup has its own Catch block, so a failing row keeps its raw values
                    ' and the loop continues.
                    Try
                        Me.DataGrid2.Rows(GridEntry1)(2) = fn.getTemplateType(Me.DataGrid2.Rows(GridEntry1)(2))
                    Catch

                    End Try

                    ' Format the date correctly
                    Me.DataGrid2.SetCellStyle(GridEntry1, 9, cDateStyle)
                    ' Columns 6 and 9 are Submitted Date and SAS Processed Time.
                    Me.DataGrid2.SetCellStyle(GridEntry1, 6, cDateStyle)
                Next
                ' Set all other fields in the display to be un-editable
                ' need to add a check to see if the field can be converted into a readable
                ' number
                For columnIndex = 2 To workapp.Tables(0).Columns.Count
                    ' The table has nine columns, so this loop covers grid columns 2 to 9; column
                    ' 1, SerialNumber, is not included.
                    Me.DataGrid2.Cols(columnIndex).AllowEditing = False
                Next
                ' Column 0 is hidden after binding.
                Me.DataGrid2.Cols(0).Visible = False
                Try

                Catch ex As Exception

                End Try
                Me.DataGrid2.AutoSizeCols()
                Me.lblRecordstoProcessVal.Text = workapp.Tables(0).Rows.Count.ToString

                Me.lblinfo.Text = "Retrieved data from database"
                Me.BtnProcess.Enabled = False
                Me.DataGrid2.Visible = True
                Me.PleaseWait.Visible = False
                Me.Update()
            Else
                detailedError("Database is not in correct format", "assessing Database structure", False)
            End If

        Catch ex As Exception
            detailedError(ex.Message + ":" + ex.StackTrace, "Processing Display of Data in Database", False)
        Finally

        End Try

    End Sub


    Private Sub info(ByVal info As String)
        MsgBox("Info:" & info)
    End Sub

    ''' <summary>
    ''' The chosen path only replaces the text box contents; it is checked and used at the next
    ''' listing click.
    ''' </summary>
    Private Sub BtnChooseDB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnChooseDB.Click
        ' Sub uses the filedialogue control with the application to
        ' choose which database to process as a maximum of only one
        ' should existing in the configuration settings of the mdb database

        ' clicking on the button will make the open box appear

        '       variables needed for file dialog control
        Dim v_strSelectedDataBase As String

        With OpenFileDialog1
            ' The filter limits the dialog to .mdb files.
            .Filter = "MS Access Databases|*.mdb"
            .ShowDialog()
            ' The dialog's result is not checked; an empty FileName leaves the current path
            ' unchanged.
            v_strSelectedDataBase = .FileName

            ' test the returned value is not nothing and likely
            ' to be a valid value
            If v_strSelectedDataBase = "" Then
                ' exit this code block because the value is not
                ' valid
            Else
                ' assign new value to address box text property
                Me.txtDBlocation.Text = .FileName
            End If
        End With
    End Sub

    ''' <summary>
    ''' Application.Exit closes the application from this button.
    ''' </summary>
    Private Sub btnExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExit.Click
        ' exit the program
        'this could bring a pop up if active transfers 
        'need to be managed
        Application.Exit()
    End Sub

    Private Sub LaunchiFormWindow(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    ''' <summary>
    ''' Ticks or unticks column 1 of every DataGrid1 data row. That is the "Process ?" column that
    ''' BtnProcess_Click reads.
    ''' </summary>
    Private Sub BtnSelect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnSelect.Click
        Dim countOfRows As Integer
        ' The comparison ignores case, so the button's text alone decides which way the toggle
        ' goes; the listing handlers never reset it.
        If UCase(Me.BtnSelect.Text) = "SELECT ALL" Then
            Me.BtnSelect.Text = "Deselect All"
            For countOfRows = 1 To Me.DataGrid1.Rows.Count - 1
                Me.DataGrid1.SetCellCheck(countOfRows, 1, C1.Win.C1FlexGrid.CheckEnum.Checked)
            Next

        Else
            Me.BtnSelect.Text = "Select All"
            For countOfRows = 1 To Me.DataGrid1.Rows.Count - 1
                Me.DataGrid1.SetCellCheck(countOfRows, 1, C1.Win.C1FlexGrid.CheckEnum.Unchecked)
            Next
        End If


    End Sub

    Private Sub BtnRegisteredUser_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        MsgBox(System.Configuration.ConfigurationSettings.AppSettings("Capture.RegisteredUser").ToString, , "Registered User")

    End Sub

    Private Sub BtnLaunchCapturePro_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnLaunchCapturePro.Click
        ' WaitForExit blocks the UI thread until the launched program closes. Close then releases
        ' the process handle, and the same StartInfo is used again on the next click.
        Me.Process1.Start()
        Me.Process1.WaitForExit()
        Me.Process1.Close()

    End Sub

    Private Sub Process1_Exited(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Process1.Exited


    End Sub

    Private Sub BtnChooseDB_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnChooseDB.MouseHover
        ' putting a help tooltip on the button
        toolTip.SetToolTip(Me.BtnChooseDB, "Click this button to choose which database you want to process applications from")

    End Sub

    Private Sub BtnSubmittedApps_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnSubmittedApps.MouseHover
        ' putting a help tooltip on the button
        toolTip.SetToolTip(Me.BtnSubmittedApps, "Click here to see details of the applications that have already been processed")
    End Sub

    Private Sub btnExit_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnExit.MouseHover
        ' putting a help tooltip on the button
        toolTip.SetToolTip(Me.btnExit, "Click here to leave the Application")
    End Sub

    Private Sub BtnLaunchCapturePro_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnLaunchCapturePro.MouseHover
        ' putting a help tooltip on the button
        toolTip.SetToolTip(Me.BtnLaunchCapturePro, "launches the Capture Pro utility to manage the indexing of scanned documents")

    End Sub

    Private Sub BtnDisplay_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnDisplay.MouseHover
        ' putting a help tooltip on the button
        toolTip.SetToolTip(Me.BtnDisplay, "Displays the applications which are ready for processing in the " & Me.txtDBlocation.Text & " database")
    End Sub

    Private Sub BtnProcess_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnProcess.MouseHover
        ' putting a help tooltip on the button
        toolTip.SetToolTip(Me.BtnProcess, "Processes the selected application listed below")
    End Sub

End Class
