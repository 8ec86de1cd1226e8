Imports System.Xml
Imports System.IO

''' -----------------------------------------------------------------------------
''' 
''' Class	: RSObject
''' <summary>
''' Generic handpoint object which exposes all important methods in order to decrease
''' code redundancy within the RS libraries
''' </summary>
''' <remarks>
''' This class was created to decrease the amount of code redundancy within the RS 
'''   libraries. By using this class objects inheriting from this one will have exposed 
'''   procedures which have been extensively tested.
'''   This class implements the following procedures (see their description for details):
'''       - ErrorLogDirectory()
'''       - ErrorLogFileName()
'''       - ErrorMessage()
'''       - Status()
'''       - ApplicationName()
'''       - WriteError()
'''       - WriteInfo()
'''       - WriteWarning()
''' </remarks>
'''-----------------------------------------------------------------------------
Public Class RSObject

    '-----------------------------------------------------------------------------
    ' Public enumerations
    '-----------------------------------------------------------------------------
    Public Enum ClassResult
        ''' <summary>
        ''' No member of these enums has the value zero, so an unset field of either type matches no
        ''' member.
        ''' </summary>
        RESULT_SUCESSFUL = 1
        RESULT_ERROR_GENERAL = -1
    End Enum

    Public Enum ClassStatus
        STATUS_VALID = 1
        STATUS_INVALID = -1
    End Enum

    '-----------------------------------------------------------------------------
    ' Private variables
    '-----------------------------------------------------------------------------
    Private m_strErrorMessage As String
    Private m_strErrorLogDirectory As String
    ''' <summary>
    ''' Initialise sets this on every path, so after construction it is always STATUS_VALID or
    ''' STATUS_INVALID.
    ''' </summary>
    Private m_lngStatus As ClassStatus

    Private m_objErrorLog As XmlDocument
    Private m_strErrorLogName As String

    '-----------------------------------------------------------------------------
    ' Private constants XML error log file structure
    '-----------------------------------------------------------------------------
    Private Const m_strERROR_LOG_FILE_NAME_EXTENSION As String = ".Log"
    ''' <summary>
    ''' The two-argument constructor uses this name, which gives the file name Error.Log.
    ''' </summary>
    Private Const m_strERROR_LOG_FILE_NAME As String = "Error"
    Private Const m_strNODE_ERROR As String = "Error"       '--- error node
    Private Const m_strNODE_INFO As String = "Info"         '--- info node
    Private Const m_strNODE_WARNING As String = "Warning"   '--- warning node
    Private Const m_strNODE_MESSAGE As String = "Message"   '--- message node
    Private Const m_strNODE_DATE As String = "Date"         '--- date node
    Private Const m_strNODE_TIME As String = "Time"         '--- time node

    '-----------------------------------------------------------------------------
    ' Public methods
    '-----------------------------------------------------------------------------
    '''-----------------------------------------------------------------------------
    ''' 
    ''' Class	: RSObject
    ''' Function: New
    ''' <summary>
    ''' Will use v_strErrorLogName to determine which log file to use, a copy will be 
    ''' stored in v_strErrorLogDirectory
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' <example>
    '''Dim objError as RSObject
    '''objError = New RSObject("AppError", "C:\Temp", "TestApp")
    ''' </example>
    ''' -----------------------------------------------------------------------------
    Public Sub New(ByVal v_strErrorLogName As String, _
                   ByVal v_strErrorLogDirectory As String, _
                   ByVal v_strApplicationName As String)
        ' Initialise catches its own exceptions, so this Try is a second guard. A failed
        ' constructor leaves Status INVALID instead of throwing, so callers must check Status or
        ' the Boolean write results.
        Try
            Initialise(v_strErrorLogName, _
                       v_strErrorLogDirectory, _
                       v_strApplicationName)
        Catch a_objException As Exception
            SetError(a_objException.ToString)
        End Try
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' 
    ''' Class	: RSObject
    ''' Function: New
    ''' <summary>
    ''' Will create a new RSObject and set the error log directory to v_strErrorLogDirectory
    ''' and the application name to v_strApplicationName
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' <example>
    '''Dim objError as RSObject
    '''objError = New RSObject("C:\Temp", "TestApp")
    ''' </example>
    ''' -----------------------------------------------------------------------------
    Public Sub New(ByVal v_strErrorLogDirectory As String, _
                   ByVal v_strApplicationName As String)
        Try
            Initialise(m_strERROR_LOG_FILE_NAME, _
                       v_strErrorLogDirectory, _
                       v_strApplicationName)
        Catch a_objException As Exception
            SetError(a_objException.ToString)
        End Try
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' 
    ''' Class	: RSObject
    ''' Function: SetError
    ''' <param name="v_strErrorMessage">Error message to set</param>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Protected Sub SetError(ByVal v_strErrorMessage As String)
        ' Status is set first. Assigning ErrorMessage then also writes the message into the log,
        ' which only succeeds if the log document is already loaded.
        Status = ClassStatus.STATUS_INVALID
        ErrorMessage = v_strErrorMessage
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' 
    ''' Class	: RSObject
    ''' Function: WriteError
    ''' <summary>
    ''' Will write an error to the error log
    ''' </summary>
    ''' <param name="v_strErrorMessage">Error message to write</param>
    ''' <returns>true if write succeded, false otherwise</returns>
    ''' <remarks>
    ''' </remarks>
    ''' <example>
    '''objError.WriteError("MyFunction: file XXX not found")
    ''' </example>
    ''' -----------------------------------------------------------------------------
    Public Function WriteError(ByVal v_strErrorMessage As String) As Boolean
        Dim a_objError As XmlNode

        Try
            ' A Nothing document means construction failed to open the log, so every write returns
            ' False instead of throwing.
            If m_objErrorLog Is Nothing Then
                Return False
            Else
                ' Long date and time strings follow the current culture, so the text in Date and
                ' Time differs between machines.
                a_objError = GetErrorNode(m_objErrorLog.DocumentElement, _
                                          v_strErrorMessage, _
                                          DateTime.Now.ToLongDateString, _
                                          DateTime.Now.ToLongTimeString)
                If a_objError Is Nothing Then
                    Return False
                End If

                ' The entry is attached only after it is fully built, so a failure in GetErrorNode
                ' never leaves a partial entry in the document.
                m_objErrorLog.DocumentElement.AppendChild(a_objError)
                ' The whole document is rewritten on every write, so the cost grows with the size
                ' of the log. True means the entry reached the file.
                Return Save()
            End If

        Catch a_objException As Exception
            Return False
        End Try
    End Function

    ''' -----------------------------------------------------------------------------
    ''' 
    ''' Class	: RSObject
    ''' Function: WriteInfo
    ''' <param name="v_strInfoMessage">Information message</param>
    ''' <returns>false</returns>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Function WriteInfo(ByVal v_strInfoMessage As String) As Boolean

        Try
            If m_objErrorLog Is Nothing Then
                Return False
            End If

        Catch a_objException As Exception
            Return False
        End Try
    End Function

    ''' -----------------------------------------------------------------------------
    ''' 
    ''' Class	: RSObject
    ''' Function: WriteWarning
    ''' <param name="v_strWarningMessage">Warning message</param>
    ''' <returns>false</returns>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Function WriteWarning(ByVal v_strWarningMessage As String) As Boolean
        Try
            If m_objErrorLog Is Nothing Then
                Return False
            End If
        Catch a_objException As Exception
            Return False
        End Try
    End Function

    '-----------------------------------------------------------------------------
    ' private procedures
    '-----------------------------------------------------------------------------
    ''' -----------------------------------------------------------------------------
    ''' 
    ''' Class	: RSObject
    ''' Function: Initialise
    ''' <param name="v_strErrorLogDirectory">Error log file directory</param>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Private Function Initialise(ByVal v_strErrorLogName As String, _
                                ByVal v_strErrorLogDirectory As String, _
                                ByVal v_strApplicationName As String) As Boolean
        Try
            '--- set up variables
            m_strErrorLogName = v_strErrorLogName
            ' Both fields must be set before GetErrorLog runs, because ErrorLogPath reads them
            ' through the properties.
            m_strErrorLogDirectory = v_strErrorLogDirectory

            '--- retrieve the error log
            m_objErrorLog = GetErrorLog(v_strApplicationName)
            ' Returning here skips Save, so an existing log file that could not be loaded is left
            ' untouched on disk.
            If m_objErrorLog Is Nothing Then
                Status = ClassStatus.STATUS_INVALID
                Return False
            End If

            '--- save the error log to ensure that it is created
            If Not Save() Then
                Status = ClassStatus.STATUS_INVALID
                Return False
            End If

            Status = ClassStatus.STATUS_VALID
            Return True

        Catch a_objException As Exception
            SetError(a_objException.ToString)
            Return False
        End Try
    End Function

    ''' -----------------------------------------------------------------------------
    ''' 
    ''' Class	: RSObject
    ''' Function: ErrorLogPath
    ''' <summary>
    ''' Returns the complete path of the error log
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Private Function ErrorLogPath() As String
        Try
            ' Example: directory C:\Temp and file name Error.Log give C:\Temp\Error.Log. A Nothing
            ' directory or invalid path characters make Path.Combine throw, and the empty path
            ' returned here makes the later Save fail.
            Return Path.Combine(ErrorLogDirectory, ErrorLogFileName)
        Catch a_objException As Exception
            Return ""
        End Try
    End Function

    ''' -----------------------------------------------------------------------------
    ''' 
    ''' Class	: RSObject
    ''' Function: GetErrorLog
    ''' <param name="v_strApplicationName">
    '''     The name of the application to use. 
    '''     A new section will be create with this name for errors, info and warning messages
    ''' </param>
    ''' <returns>
    ''' The error log if succesfull, or nothing if fail
    ''' </returns>
    ''' <remarks>
    ''' </remarks>
    ''' <example>
    '''dim objErrorLog as XmlDocument
    '''objErrorLog = GetErrorLog("TestApp") 
    ''' </example>
    ''' -----------------------------------------------------------------------------
    Private Function GetErrorLog(ByVal v_strApplicationName As String) As XmlDocument
        Try
            Dim l_objErrorLog As New XmlDocument
            Dim l_objNode As XmlNode

            ' With no resolver, loading an existing file does not fetch external DTDs or entities
            ' it refers to.
            l_objErrorLog.XmlResolver = Nothing
            ' An existing file keeps its own root element, so v_strApplicationName is used only
            ' when the file does not exist yet. A malformed file makes Load throw, and the method
            ' returns Nothing.
            If File.Exists(ErrorLogPath) Then
                l_objErrorLog.Load(ErrorLogPath)
            Else
                ' The application name must be a valid XML element name. An empty name or one
                ' containing spaces throws, and no log is opened.
                l_objNode = l_objErrorLog.CreateElement(v_strApplicationName)
                ' With Nothing as the reference node, the element is inserted first, which makes
                ' it the document element that entries are appended to.
                l_objErrorLog.InsertAfter(l_objNode, Nothing)
            End If
            Return l_objErrorLog

        Catch a_objException As Exception
            Return Nothing
        End Try
    End Function

    ''' -----------------------------------------------------------------------------
    ''' 
    ''' Class	: RSObject
    ''' Function: GetErrorNode
    ''' <summary>
    ''' Creates a node in form:
    ''' <entry>
    '''     <message>message</message>
    '''     <date>date</date>
    '''     <time>time</time>
    ''' </entry>
    ''' </summary>
    ''' <returns>
    ''' if succesfull, the created node. Nothing otherwise
    ''' </returns>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Private Function GetErrorNode( _
        ByVal v_objParentNode As XmlNode, _
        ByVal v_strMessage As String, _
        ByVal v_strDate As String, _
        ByVal v_strTime As String) _
        As XmlNode

        Try
            Dim l_objNodeDate As XmlNode
            Dim l_objNodeTime As XmlNode
            Dim l_objNodeMessage As XmlNode
            Dim l_objNodeEntry As XmlNode

            ' Every entry is an Error element, whatever the log name. It is created in the owner
            ' document but not attached; WriteError appends it.
            l_objNodeEntry = GetSetNode(v_objParentNode.OwnerDocument, m_strNODE_ERROR, "", False)
            If l_objNodeEntry Is Nothing Then
                Return Nothing
            End If

            ' On failure the half-filled entry is simply dropped, since it has no parent yet.
            If SetDetailsNode(l_objNodeEntry, _
                              v_strMessage, _
                              v_strDate, _
                              v_strTime) Then
                Return l_objNodeEntry
            Else
                Return Nothing
            End If

        Catch a_objException As Exception
            Return Nothing
        End Try

    End Function

    ''' -----------------------------------------------------------------------------
    ''' 
    ''' Class	: RSObject
    ''' Function: SetDetailsNode
    ''' <summary>
    ''' Sets the date, time, and message nodes into the parent node
    ''' </summary>
    ''' <param name="v_objParent">The PARENT. MODIFIED.</param>
    ''' <param name="v_strMessage">The message</param>
    ''' <param name="v_strDate">The date</param>
    ''' <param name="v_strTime">The time</param>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Private Function SetDetailsNode( _
        ByVal v_objParent As XmlNode, _
        ByVal v_strMessage As String, _
        ByVal v_strDate As String, _
        ByVal v_strTime As String) As Boolean

        Try
            Dim l_objNodeDate As XmlNode
            Dim l_objNodeTime As XmlNode
            Dim l_objNodeMessage As XmlNode
            ' The message goes in CDATA so that characters such as < and & and the CRLF added by
            ' callers stay literal text. Date and time go through InnerXml and so are parsed as
            ' markup.
            l_objNodeMessage = GetSetNode(v_objParent.OwnerDocument, m_strNODE_MESSAGE, v_strMessage, True)
            l_objNodeDate = GetSetNode(v_objParent.OwnerDocument, m_strNODE_DATE, v_strDate, False)
            l_objNodeTime = GetSetNode(v_objParent.OwnerDocument, m_strNODE_TIME, v_strTime, False)
            ' Children are always appended in the order Message, Date, Time.
            v_objParent.AppendChild(l_objNodeMessage)
            v_objParent.AppendChild(l_objNodeDate)
            v_objParent.AppendChild(l_objNodeTime)
            Return True

        Catch a_objException As Exception
            Return False
        End Try

    End Function

    ''' -----------------------------------------------------------------------------
    ''' 
    ''' Class	: RSObject
    ''' Function: GetSetXmlNode
    ''' <summary>
    ''' Creates a node, sets the name and the inner xml to v_NodeValue
    ''' </summary>
    ''' <param name="v_objErrorLog">The error log document to generate</param>
    ''' <param name="v_strNodeName">Name of the node</param>
    ''' <param name="v_NodeValue">Values to insert</param>
    ''' <param name="v_blnCDATA"></param>
    ''' <returns></returns>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Private Function GetSetNode( _
        ByVal v_objErrorLog As XmlDocument, _
        ByVal v_strNodeName As String, _
        ByVal v_NodeValue As String, _
        ByVal v_blnCDATA As Boolean) As XmlNode

        Try
            Dim lNode As XmlNode
            Dim lNodeCDATA As XmlNode

            lNode = v_objErrorLog.CreateElement(v_strNodeName)
            If lNode Is Nothing Then
                Return Nothing
            End If

            ' Nothing and an empty string both compare equal to "" here, and either one leaves the
            ' element empty.
            If v_NodeValue <> "" Then
                If v_blnCDATA Then
                    '-- set as CDATA
                    lNodeCDATA = v_objErrorLog.CreateCDataSection(v_NodeValue)
                    lNode.AppendChild(lNodeCDATA)
                Else
                    ' InnerXml parses the value, so text that is not well-formed XML throws and
                    ' the method returns Nothing.
                    lNode.InnerXml = v_NodeValue
                End If
            End If
            Return lNode
        Catch a_objException As Exception
            Return Nothing
        End Try
    End Function

    ''' -----------------------------------------------------------------------------
    ''' 
    ''' Class	: RSObject
    ''' Function: Save
    ''' <returns>
    ''' true if succesful, false otherwise
    ''' </returns>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Private Function Save() As Boolean
        Try
            ' Overwrites the file at ErrorLogPath with the full document. A missing folder is not
            ' created, so a missing folder, an empty path or an unwritable location all make this
            ' return False.
            m_objErrorLog.Save(ErrorLogPath)
            Return True
        Catch a_objException As Exception
            Return False
        End Try
    End Function

    '-----------------------------------------------------------------------------
    ' Public properties
    '-----------------------------------------------------------------------------
    ''' -----------------------------------------------------------------------------
    ''' 
    ''' Class	: RSObject
    ''' Property: ErrorLogName
    ''' <summary>
    ''' Read Only property to retrieve the error log name
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public ReadOnly Property ErrorLogName() As String
        Get
            Return m_strErrorLogName
        End Get
    End Property

    ''' -----------------------------------------------------------------------------
    ''' 
    ''' Class	: RSObject
    ''' Property: ErrorLogDirectory
    ''' <summary>
    ''' Read Only property to retrieve the error log directory
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public ReadOnly Property ErrorLogDirectory() As String
        Get
            Return m_strErrorLogDirectory
        End Get
    End Property

    ''' -----------------------------------------------------------------------------
    ''' 
    ''' Class	: RSObject
    ''' Property: ErrorLogFileName
    ''' <summary>
    ''' Read Only property to retrieve the error log file name
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public ReadOnly Property ErrorLogFileName() As String
        Get
            ' Example: ErrorLogName Error gives Error.Log.
            Return ErrorLogName & m_strERROR_LOG_FILE_NAME_EXTENSION
        End Get
    End Property

    ''' -----------------------------------------------------------------------------
    ''' 
    ''' Class	: RSObject
    ''' Property: ErrorMessage
    ''' <summary>
    ''' Read/Write property for error message
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Property ErrorMessage() As String
        Get
            Try
                Return m_strErrorMessage
            Catch a_objException As Exception
                Return "Error getting error message"
            End Try
        End Get

        Set(ByVal Value As String)
            ' Setting the message also logs it as an entry, so every assignment has a file write
            ' as a side effect.
            m_strErrorMessage = Value
            WriteError(Value)
        End Set
    End Property

    ''' -----------------------------------------------------------------------------
    ''' 
    ''' Class	: RSObject
    ''' Property: Status
    ''' <summary>
    ''' Read/Write property for class status
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Property Status() As ClassStatus
        Get
            Try
                Return m_lngStatus
            Catch a_objException As Exception
                Return ClassStatus.STATUS_INVALID
            End Try
        End Get

        Set(ByVal Value As ClassStatus)
            Try
                m_lngStatus = Value
            Catch a_objException As Exception
                ErrorMessage = a_objException.ToString
                m_lngStatus = ClassStatus.STATUS_INVALID
            End Try
            Return
        End Set
    End Property

    ''' -----------------------------------------------------------------------------
    ''' 
    ''' Class	: RSObject
    ''' Property: ApplicationName
    ''' <summary>
    ''' Read Only property for the application name
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public ReadOnly Property ApplicationName() As String
        Get
            Try
                ' This is the root element name, which equals the constructor's application name
                ' only when the log file was new. With no document loaded, the access throws and
                ' an empty string is returned.
                Return m_objErrorLog.DocumentElement.Name
            Catch a_objException As Exception
                Return ""
            End Try
        End Get
    End Property

End Class
