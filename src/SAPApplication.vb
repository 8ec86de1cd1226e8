' Keeps one process record and its list of documents in a DataSet built from an XML schema, and
' saves them as an XML file. The constructor loads the schema and adds one blank row to the
' application table. Every detail read or write goes to that first row, while document rows live
' in a second table found by name and are looked up by file name key or by position. WriteXML
' serializes the DataSet, rewrites the two date fields as text, and saves to the given directory
' under XMLFileName. Most members catch failures and report them as empty strings, False, Nothing
' or text in ErrorMessage.
Option Strict On
Imports GUI.SMTPEMail

Imports System
Imports System.IO
Imports System.Windows.Forms
Imports System.Xml
Imports System.Xml.XPath
Imports System.Xml.Xsl
Imports System.Data.OleDb
Imports System.Data
Imports System.Drawing

Public Class SAPApplication
    Inherits RSObject

#Region "Constants"
    Private m_strProcessXMLSchema As String

    Private m_strSchemaApplicationElement As String
    Private m_strSchemaDocumentElement As String

    ''' <summary>
    ''' Holds the application table with its single row and the documents table. It stays Nothing if
    ''' the schema load failed, so every detail and document member then falls back to its failure
    ''' result.
    ''' </summary>
    Private m_objProcessXMLDataSet As DataSet

    Private m_intDocumentCountMax As Integer
    Private m_intDocumentCountMin As Integer

    Private m_strXMLName As String

    ' CONST'S
    ' XML for selected process
    Private Const m_strPROCESS_XML_FILE_NAME As String = "Process"
    Private Const m_strPROCESS_XML_EXTENSION As String = ".XML"

    Private Const m_strFILENAME_XML_TAG As String = "FileName"
    Private Const m_strCAB_FILENAME_XML_TAG As String = "CABFilename"

    ''' <summary>
    ''' Sentinel compared by IsProcessEmptyDate; being a public field, changing it changes which
    ''' stored date is written out blank.
    ''' </summary>
    Public PROCESS_EMPTY_DATE As String = "1111-11-11"

#End Region

#Region " Constructors & Destructors "

    ''' <summary>
    ''' The element names must be stored before LoadProcessSchema, which uses
    ''' SchemaApplicationElement to find the table it seeds. The name defaults to Process only on
    ''' success; otherwise ErrorMessage holds the failure text and XML stays Nothing, so XMLFileName
    ''' is just .XML.
    ''' </summary>
    Public Sub New(ByVal v_strErrorLogDirectory As String, ByVal v_strSAPApplicationSchemaFullPath As String, ByVal v_strSchemaApplicationElement As String, ByVal v_strSchemaDocumentElement As String)

        MyBase.New(v_strErrorLogDirectory, "Resolution.SAP.Packager")

        Try
            m_strSchemaApplicationElement = v_strSchemaApplicationElement
            m_strSchemaDocumentElement = v_strSchemaDocumentElement
            m_strProcessXMLSchema = v_strSAPApplicationSchemaFullPath
            ErrorMessage = LoadProcessSchema()
            If ErrorMessage = "" Then
                XML = m_strPROCESS_XML_FILE_NAME
            End If
        Catch excError As Exception
            ErrorMessage = excError.ToString()
        End Try
    End Sub

#End Region

#Region "Public"

#Region "Applciation Details"

    ''' <summary>
    ''' An unknown column or missing row throws and gives False; a known column returns its value or
    ''' DBNull, which is not Nothing, so an existing column yields True even when unset.
    ''' </summary>
    Public Function ApplicationDetailExists(ByVal v_strXMLTag As String) As Boolean
        Try
            ' Check element access sucessful and that it's not nothing
            If ApplicationDetailsDataRow()(v_strXMLTag) Is Nothing Then
                Return False
            Else
                Return True
            End If
        Catch excError As Exception
            Return False
        End Try
    End Function

#End Region

#Region "Document Details"

    ' Return the document data row selected by it's filename given
    Private Function Document(ByVal v_strFilename As String) As DataRow
        Try
            ' Rows.Find searches the table's primary key; if there is no key or no table, the
            ' exception becomes Nothing, which DocumentAdd treats as not present.
            Return DocumentsTable().Rows.Find(v_strFilename)
        Catch excError As Exception
            Return Nothing
        End Try
    End Function

    Private Function Document(ByVal v_intIndex As Integer) As DataRow
        Try
            ' An index past the end throws and yields Nothing, which the DocumentDetails members
            ' report as a missing document.
            Return DocumentsTable().Rows(v_intIndex)
        Catch excError As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the name when a row was added, and an empty string when that key already exists or
    ''' anything fails, so adding a name twice keeps one row.
    ''' </summary>
    Public Function DocumentAdd(ByVal v_strFileName As String) As String
        Try
            ' Check it's ok to add a new document
            ' If the document already exists then don't add it
            Dim objDocumentDataRow As DataRow
            objDocumentDataRow = Document(v_strFileName)
            If objDocumentDataRow Is Nothing Then
                ' not exist so add a row and add to it
                ' The file name is the key, so it is set before the row is added.
                objDocumentDataRow = DocumentsTable.NewRow()
                objDocumentDataRow.Item(m_strFILENAME_XML_TAG) = v_strFileName
                DocumentsTable.Rows.Add(objDocumentDataRow)
                Return (v_strFileName)
            Else
                Return ("")
            End If
        Catch excError As Exception
            Return ("")
        End Try
    End Function

    ' Remove a document
    Public Function DocumentDelete(ByVal v_strFilename As String) As Boolean
        Try
            Dim objDocumentDataRow As DataRow
            objDocumentDataRow = Document(v_strFilename)
            If objDocumentDataRow Is Nothing Then
                ErrorMessage = "Can't find passed document"
                Return (False)
            End If
            ' A row added and not yet accepted is removed outright; any other row is only marked
            ' Deleted and stays in Rows, still counted by DocumentCount.
            objDocumentDataRow.Delete()
            Return (True)
        Catch excError As Exception
            Return (False)
        End Try
    End Function

    ' Remove all the documents
    Public Function DocumentsClear() As String
        Try
            DocumentsTable.Clear()
        Catch excError As Exception
            Return ("")
        End Try
    End Function

    ''' <summary>
    ''' Shared, so no instance is needed. Example: my file.v2.doc keeps .doc while my file.v2
    ''' becomes my_file_v2, giving my_file_v2.doc. A null name or an extension over 50 characters
    ''' throws inside and gives an empty string.
    ''' </summary>
    Public Shared Function CheckDocumentName(ByVal v_strDocumentName As String) As String
        Try
            Dim intMaxDocumentNameLength As Integer
            Dim intIndex As Integer
            Dim strInvalidCharacter As String
            Dim strReplacementCharacter As String
            Dim strInvalidCharacters As String
            Dim strDocumentNameExtension As String
            Dim strDocumentName As String

            ' Get extension
            strDocumentNameExtension = IO.Path.GetExtension(v_strDocumentName)
            ' Get name without extension
            strDocumentName = IO.Path.GetFileNameWithoutExtension(v_strDocumentName)

            ' Now get rid of bad characters
            strInvalidCharacters = " '."
            strReplacementCharacter = "_"
            ' Only the base name is scanned, so the dot before the extension survives.
            For intIndex = 0 To strInvalidCharacters.Length - 1
                strInvalidCharacter = strInvalidCharacters.Substring(intIndex, 1)
                strDocumentName = strDocumentName.Replace(strInvalidCharacter, strReplacementCharacter)
            Next

            ' Now trim to keep valid
            intMaxDocumentNameLength = 50
            ' The limit covers name plus extension. Example: a 48-character base with .docx totals
            ' 53, so the base is cut to 45 and the result is exactly 50 long.
            If strDocumentName.Length + strDocumentNameExtension.Length > intMaxDocumentNameLength Then
                ' Trim
                strDocumentName = strDocumentName.Substring(0, intMaxDocumentNameLength - strDocumentNameExtension.Length)
            End If
            Return (strDocumentName + strDocumentNameExtension)
        Catch excError As Exception
            Return ("")
        End Try
    End Function

    ''' <summary>
    ''' Cleans only the file name part and rejoins it; an empty cleaned name or an exception from a
    ''' malformed path makes the whole result empty.
    ''' </summary>
    Private Function CheckDocumentPath(ByVal v_strFullDocumentPath As String) As String
        Try
            Dim strDocumentDirectory As String
            Dim strDocumentName As String

            strDocumentDirectory = IO.Path.GetDirectoryName(v_strFullDocumentPath)
            strDocumentName = IO.Path.GetFileName(v_strFullDocumentPath)

            ' Check the document name and exctract a valid one if necessary
            strDocumentName = CheckDocumentName(strDocumentName)

            If strDocumentName = "" Then
                Return ("")
            End If

            Return (IO.Path.Combine(strDocumentDirectory, strDocumentName))
        Catch excError As Exception
            Return ("")
        End Try
    End Function

#End Region

#Region " Process Details XML "

    Private Function SaveProcessXML(ByRef r_objProcessXML As XmlDocument, _
    ByVal v_strXMLDirectoryRelativePath As String) As String
        Try
            Dim strFullXMLPath As String
            ' Dates are rewritten before saving, so the file carries their text form, or blanks
            ' for the sentinel, instead of the serialized values.
            FormatProcessXMLDates(r_objProcessXML)
            strFullXMLPath = XMLPath(v_strXMLDirectoryRelativePath)
            ' Save overwrites any existing file; a Nothing document or save failure sets
            ' ErrorMessage and returns an empty string.
            r_objProcessXML.Save(strFullXMLPath)
            Return (strFullXMLPath)
        Catch excError As Exception
            ErrorMessage = excError.ToString()
            Return ("")
        End Try
    End Function

    Private Function GetProcessXMLDocument() As XmlDocument
        Try
            Dim objProcessXMLDocument = New XmlDocument()
            ' GetXml writes the data without the schema; reparsing it gives a separate document
            ' that can be edited without touching the DataSet.
            objProcessXMLDocument.LoadXml(m_objProcessXMLDataSet.GetXml())
            Return (objProcessXMLDocument)
        Catch excError As Exception
            Return (Nothing)
        End Try
    End Function

    ''' <summary>
    ''' Only these two tags are treated as dates. Each call catches its own failures, so this
    ''' returns True even when the nodes are absent.
    ''' </summary>
    Private Function FormatProcessXMLDates(ByRef r_objProcessXML As XmlDocument) As Boolean
        Try
            FormatXMLDate(r_objProcessXML, "COMMENCEMENT_DATE")
            FormatXMLDate(r_objProcessXML, "WORK_DATE")
            Return (True)
        Catch excError As Exception
            Return (False)
        End Try
    End Function

    Private Function FormatXMLDate(ByRef r_objProcessXML As XmlDocument, _
    ByVal v_strXMLTag As String) As Boolean
        Try
            Dim objDateNode As XmlNode
            objDateNode = GetApplicationDeailsNode(r_objProcessXML, v_strXMLTag)
            If Not (objDateNode Is Nothing) Then
                ' Reads the stored value through ApplicationDetails, so culture-formatted text is
                ' compared with the sentinel converted the same way.
                If IsProcessEmptyDate(Me.ApplicationDetails(v_strXMLTag)) Then
                    objDateNode.InnerText = ""
                Else
                    ' The node gets the row value as CStr and trimmed by ApplicationDetails; node
                    ' Name equals the tag because the node was selected by it.
                    objDateNode.InnerText = Me.ApplicationDetails(objDateNode.Name)
                End If
            End If
            Return (True)
        Catch excError As Exception
            Return (False)
        End Try
    End Function

    ''' <summary>
    ''' Looks for a Details child directly under the root; without one, date formatting finds no
    ''' nodes and leaves the document unchanged.
    ''' </summary>
    Private Function GetDetailsNode(ByVal v_objProcessXML As XmlDocument) As XmlNode
        Try
            ' Get the details node from this XML document
            Return (v_objProcessXML.DocumentElement.SelectSingleNode("Details"))
        Catch excError As Exception
            Return (Nothing)
        End Try
    End Function


    ''' <summary>
    ''' A null document or missing Details node throws on the chained call and becomes Nothing, so
    ''' callers need one null check.
    ''' </summary>
    Private Function GetApplicationDeailsNode(ByVal v_objProcessXML As XmlDocument, _
    ByVal v_strXMLTag As String) As XmlNode
        Try
            ' Get the specific node from the details node instead
            Return (GetDetailsNode(v_objProcessXML).SelectSingleNode(v_strXMLTag))
        Catch excError As Exception
            Return (Nothing)
        End Try
    End Function

#End Region

#Region " Data Table "

    ' Return the process row of the process table
    Private Function ApplicationDetailsDataRow() As DataRow
        Try
            ' Row 0 is the blank row LoadProcessSchema adds, so all application details live in
            ' that single row.
            Return (m_objProcessXMLDataSet.Tables(SchemaApplicationElement).Rows(0))
        Catch excError As Exception
            ErrorMessage = excError.ToString
            Return (Nothing)
        End Try
    End Function

    Private Function DocumentsTable() As DataTable
        Try
            Return (m_objProcessXMLDataSet.Tables(SchemaDocumentElement))
        Catch excError As Exception
            ErrorMessage = excError.ToString
            Return (Nothing)
        End Try
    End Function

    Private Function ProcessTable() As DataTable
        Try
            Return (m_objProcessXMLDataSet.Tables(SchemaDocumentElement))
        Catch excError As Exception
            ErrorMessage = excError.ToString
            Return (Nothing)
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Returns an empty string on success or the exception text, which the constructor copies into
    ''' ErrorMessage.
    ''' </summary>
    Private Function LoadProcessSchema() As String
        Dim strErrorMessage As String
        Dim objFileXMLTextReader As XmlTextReader

        Try
            ' With no path the DataSet is never created, so later members fall back to their
            ' failure results.
            If m_strProcessXMLSchema = "" Then
                Return ("Error : No process schema set")
            End If
            m_objProcessXMLDataSet = New DataSet()
            m_objProcessXMLDataSet.ReadXmlSchema(m_strProcessXMLSchema)
            ' Clears the namespace taken from the schema, so GetXml writes the root element
            ' without it.
            m_objProcessXMLDataSet.Namespace = ""
            Dim objProcessDataRow As DataRow
            Dim objProcessDataTable As DataTable = m_objProcessXMLDataSet.Tables(SchemaApplicationElement)
            ' Seeding one row gives ApplicationDetails a row 0 to use; a table name missing from
            ' the schema makes Tables return Nothing, and NewRow throws into the catch.
            objProcessDataRow = objProcessDataTable.NewRow
            objProcessDataTable.Rows.Add(objProcessDataRow)
            Return ("")
        Catch excError As FileNotFoundException
            strErrorMessage = excError.ToString
            Return (strErrorMessage)
        Catch excError As DirectoryNotFoundException
            strErrorMessage = excError.ToString
            Return (strErrorMessage)
        Catch excError As Exception
            strErrorMessage = excError.ToString
            Return (strErrorMessage)
        End Try
    End Function

    Public Function IsProcessEmptyDate(ByVal v_strValue As String) As Boolean
        Try
            ' CDate parses the sentinel and CStr turns it into the current culture's date text,
            ' the form a date column gives through ApplicationDetails; a null value throws and
            ' counts as not empty.
            If v_strValue.Trim = CStr(CDate(PROCESS_EMPTY_DATE)).Trim Then
                Return (True)
            End If
            Return (False)
        Catch excError As Exception
            Return (False)
        End Try
    End Function

    ''' <summary>
    ''' Returns the saved file's full path, or an empty string with ErrorMessage set when
    ''' serializing or saving fails.
    ''' </summary>
    Public Function WriteXML(ByVal v_strXMLDirectoryRelativePath As String) As String
        Try
            Dim objProcessXMLDocument As XmlDocument
            objProcessXMLDocument = GetProcessXMLDocument()
            Return (SaveProcessXML(objProcessXMLDocument, v_strXMLDirectoryRelativePath))
        Catch excError As Exception
            ErrorMessage = excError.ToString
            Return (ErrorMessage)
        End Try
    End Function

    Private Function ReadProcessXML(ByVal v_strXMLDirectory As String) As String
        Try
            ' Uses the same path WriteXML saves to, reading into the DataSet that already holds
            ' the schema and the seeded row.
            m_objProcessXMLDataSet.ReadXml(XMLPath(v_strXMLDirectory))
            Return ("")
        Catch excError As Exception
            ErrorMessage = excError.ToString
            Return (ErrorMessage)
        End Try
    End Function

#End Region

#Region "Properties"

    ' Read and write to the element passed in here

    Default Public Property ApplicationDetails(ByVal v_strXMLTag As String) As String
        Get
            Try
                ' Get the element that's passed in as a string
                Dim strTagValue As String = CStr(ApplicationDetailsDataRow.Item(v_strXMLTag)).Trim
                Return (strTagValue.Trim)
            Catch excError As Exception
                Return ("")
            End Try
        End Get
        Set(ByVal Value As String)
            Try
                ' Set the element that's passed in as a string
                ApplicationDetailsDataRow.Item(v_strXMLTag) = Value.Trim
            Catch excError As Exception
                ErrorMessage = excError.ToString
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Same store as the setter, but it reports success as a Boolean, leaves ErrorMessage alone and
    ''' keeps any value that passes.
    ''' </summary>
    Public Function ApplicationDetailsValidate(ByVal v_strXMLTag As String, ByVal v_strValue As String) As Boolean
        Try
            ' Set the element that's passed in as a string
            ApplicationDetailsDataRow.Item(v_strXMLTag) = v_strValue.Trim
            Return (True)
        Catch excError As Exception
            Return (False)
        End Try
    End Function

    ''' <summary>
    ''' Resolves through the index overload, so the argument is a row position, not a file name.
    ''' </summary>
    Public Property DocumentFilename(ByVal v_intIndex As Integer) As String
        Get
            Return (DocumentDetails(v_intIndex, m_strFILENAME_XML_TAG))
        End Get
        Set(ByVal Value As String)
            DocumentDetails(v_intIndex, m_strFILENAME_XML_TAG) = Value
        End Set
    End Property

    Public Property DocumentCABFilename(ByVal v_intIndex As Integer) As String
        Get
            Return (DocumentDetails(v_intIndex, m_strCAB_FILENAME_XML_TAG))
        End Get
        Set(ByVal Value As String)
            DocumentDetails(v_intIndex, m_strCAB_FILENAME_XML_TAG) = Value
        End Set
    End Property

    ''' <summary>
    ''' Looks the row up by file name key; a missing row sets ErrorMessage and reads as empty or
    ''' skips the write. The setter stores values untrimmed, and setting FileName changes the key
    ''' later lookups need.
    ''' </summary>
    Public Property DocumentDetails(ByVal v_strFileName As String, ByVal v_strXMLTag As String) As String
        Get
            Try
                Dim objDocumentDataRow As DataRow
                objDocumentDataRow = Document(v_strFileName)
                If objDocumentDataRow Is Nothing Then
                    ErrorMessage = "Can't find passed document"
                    Return ("")
                End If
                Return (CStr(objDocumentDataRow.Item(v_strXMLTag)).Trim)
            Catch excError As Exception
                ErrorMessage = excError.ToString
                Return ("")
            End Try
        End Get
        Set(ByVal strValue As String)
            Try
                Dim objDocumentDataRow As DataRow
                objDocumentDataRow = Document(v_strFileName)
                If objDocumentDataRow Is Nothing Then
                    ErrorMessage = "Can't find passed document"
                    Exit Property
                End If
                objDocumentDataRow.Item(v_strXMLTag) = strValue
            Catch excError As Exception
                ErrorMessage = excError.ToString()
            End Try
        End Set
    End Property

    Public Property DocumentDetails(ByVal v_intIndex As Integer, ByVal v_strXMLTag As String) As String
        Get
            Try
                Dim objDocumentDataRow As DataRow
                objDocumentDataRow = Document(v_intIndex)
                If objDocumentDataRow Is Nothing Then
                    ErrorMessage = "Can't find passed document"
                    Return ("")
                End If
                Return (CStr(objDocumentDataRow.Item(v_strXMLTag)).Trim)
            Catch excError As Exception
                ErrorMessage = excError.ToString
                Return ("")
            End Try
        End Get
        Set(ByVal strValue As String)
            Try
                Dim objDocumentDataRow As DataRow
                objDocumentDataRow = Document(v_intIndex)
                If objDocumentDataRow Is Nothing Then
                    ErrorMessage = "Can't find passed document"
                    Exit Property
                End If
                objDocumentDataRow.Item(v_strXMLTag) = strValue
            Catch excError As Exception
                ErrorMessage = excError.ToString()
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Returns -1 when the table cannot be reached, so a loop to DocumentCount - 1 runs zero times.
    ''' </summary>
    Public ReadOnly Property DocumentCount() As Integer
        Get
            Try
                Return (DocumentsTable.Rows.Count)
            Catch excError As Exception
                ErrorMessage = excError.ToString()
                Return (-1)
            End Try
        End Get
    End Property

    Public ReadOnly Property SchemaApplicationElement() As String
        Get
            Try
                Return (m_strSchemaApplicationElement)
            Catch excError As Exception
                Return ("")
            End Try
        End Get
    End Property

    Public ReadOnly Property SchemaDocumentElement() As String
        Get
            Try
                Return (m_strSchemaDocumentElement)
            Catch excError As Exception
                Return ("")
            End Try
        End Get
    End Property

    Public Property XML() As String
        Get
            Try
                Return (m_strXMLName)
            Catch excError As Exception
                Return (m_strPROCESS_XML_FILE_NAME)
            End Try
        End Get
        Set(ByVal Value As String)
            m_strXMLName = Value
        End Set
    End Property

    Public Property XMLFileName() As String
        Get
            Try
                Return (XML & m_strPROCESS_XML_EXTENSION)
            Catch excError As Exception
                Return ("")
            End Try
        End Get
        Set(ByVal Value As String)
            ' This stores the bare name, and the getter appends ".XML". Setting "A.XML" stores "A",
            ' so it reads back as "A.XML".
            If Value IsNot Nothing AndAlso Value.EndsWith(m_strPROCESS_XML_EXTENSION, StringComparison.OrdinalIgnoreCase) Then Value = Value.Substring(0, Value.Length - m_strPROCESS_XML_EXTENSION.Length)
            m_strXMLName = Value
        End Set
    End Property

    ''' <summary>
    ''' Example: XML Process with directory out gives out\Process.XML.
    ''' </summary>
    Public ReadOnly Property XMLPath(ByVal v_strXMLDirectory As String) As String
        Get
            Try
                Return (IO.Path.Combine(v_strXMLDirectory, XMLFileName))
            Catch excError As Exception
                Return ("")
            End Try
        End Get
    End Property

    Public ReadOnly Property XMLSchema() As String
        Get
            Try
                Return (m_strProcessXMLSchema)
            Catch excError As Exception
                Return ("")
            End Try
        End Get
    End Property

#End Region

End Class
