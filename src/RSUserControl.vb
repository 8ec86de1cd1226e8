Option Strict On

Partial Public Class RSUserControl

    ''' <summary>
    ''' Result codes for this control's members: 1 means success and -1 means a general error.
    ''' </summary>
    Enum ClassResult As Int32
        RESULT_SUCESSFUL = 1
        RESULT_ERROR_GENERAL = -1
    End Enum

    ''' <summary>
    ''' Status codes that the Status property maps one-to-one onto RSObject.ClassStatus.
    ''' </summary>
    Enum ClassStatus As Int32
        STATUS_VALID = 1
        STATUS_INVALID = -1
    End Enum

    ''' <summary>
    ''' Holds the logging, status and error-message state that every member below delegates to; it
    ''' stays Nothing if its construction throws.
    ''' </summary>
    Private m_objRSObject As RSObject

#Region "CodeNeededToBeAddedToAllClasses"
    'Protected Classes NOT derived from system controls only
    Public Sub New()
        Try
            ' The property reads run while this field is still Nothing, so the names come from
            ' Application.ProductName and the directory from the executable's folder.
            m_objRSObject = New RSObject(ErrorLogName, ErrorLogDirectory, ApplicationName)
            ' The control starts valid only when the wrapped object was created and accepted the
            ' status.
            Status = ClassStatus.STATUS_VALID
        Catch ex As Exception
            ' If the field is still Nothing, this assignment fails inside the setter and is caught
            ' there.
            Status = ClassStatus.STATUS_INVALID
        End Try
    End Sub

    Protected Sub SetError(ByVal v_strErrorMessage As String)
        ' Sets the invalid status before the message, so the two are read together.
        Try
            Status = ClassStatus.STATUS_INVALID
            ErrorMessage = v_strErrorMessage
        Catch ex As Exception
        End Try
    End Sub

    Public Function WriteError(ByVal v_strErrorMessage As String) As Boolean
        ' Gives True only when the wrapped object's call returns normally; any exception gives
        ' False.
        Try
            m_objRSObject.WriteError(v_strErrorMessage)
            WriteError = True
        Catch ex As Exception
            WriteError = False
        End Try
    End Function

    Public Function WriteInfo(ByVal v_strInfoMessage As String) As Boolean
        Try
            m_objRSObject.WriteInfo(v_strInfoMessage)
            WriteInfo = True
        Catch ex As Exception
            WriteInfo = False
        End Try
    End Function

    Public Function WriteWarning(ByVal v_strWarningMessage As String) As Boolean
        Try
            m_objRSObject.WriteWarning(v_strWarningMessage)
            WriteWarning = True
        Catch ex As Exception
            WriteWarning = False
        End Try
    End Function

    Public ReadOnly Property ErrorLogName() As String
        Get
            Try
                ' Same value as ApplicationName; the fixed name is used only if that getter
                ' throws.
                ErrorLogName = ApplicationName
            Catch ex As Exception
                ErrorLogName = "ErrorLog"
            End Try
        End Get
    End Property

    Public ReadOnly Property ErrorLogDirectory() As String
        Get
            Try
                ' While the field is Nothing, the folder of the running executable is used, e.g.
                ' C:\App\Tool.exe gives C:\App.
                If m_objRSObject Is Nothing Then
                    ErrorLogDirectory = IO.Path.GetDirectoryName(System.Windows.Forms.Application.ExecutablePath)
                Else
                    ErrorLogDirectory = m_objRSObject.ErrorLogDirectory
                End If
            Catch ex As Exception
                ErrorLogDirectory = "C:\"
            End Try
        End Get
    End Property

    Public ReadOnly Property ApplicationName() As String
        Get
            Try
                ' Return skips the assignment below until the wrapped object exists.
                If m_objRSObject Is Nothing Then Return System.Windows.Forms.Application.ProductName
                ApplicationName = m_objRSObject.ApplicationName
            Catch ex As Exception
                ApplicationName = "Resolution.Product"
            End Try
        End Get
    End Property

    Public Property ErrorMessage() As String
        Get
            Try
                ErrorMessage = m_objRSObject.ErrorMessage
            Catch ex As Exception
                ErrorMessage = "Error getting error message"
            End Try
        End Get
        Set(ByVal Value As String)
            ' Unlike the getter, a failure here is swallowed, so the message is silently not
            ' stored.
            Try
                m_objRSObject.ErrorMessage = Value
            Catch ex As Exception
            End Try
        End Set
    End Property

    Public Property Status() As ClassStatus
        Get
            Try
                ' Only the two known RSObject statuses are translated; an exception gives
                ' STATUS_INVALID.
                Select Case m_objRSObject.Status
                    Case RSObject.ClassStatus.STATUS_INVALID
                        Return ClassStatus.STATUS_INVALID
                    Case RSObject.ClassStatus.STATUS_VALID
                        Return ClassStatus.STATUS_VALID
                End Select
            Catch ex As Exception
                Status = ClassStatus.STATUS_INVALID
            End Try
        End Get
        Set(ByVal Value As ClassStatus)
            Try
                ' Values other than the two members leave the wrapped status unchanged.
                Select Case Value
                    Case ClassStatus.STATUS_INVALID
                        m_objRSObject.Status = RSObject.ClassStatus.STATUS_INVALID
                    Case ClassStatus.STATUS_VALID
                        m_objRSObject.Status = RSObject.ClassStatus.STATUS_VALID
                End Select
            Catch ex As Exception
                ' A failure while setting the status is recorded as the exception's full text
                ' through the ErrorMessage setter, which swallows its own errors.
                ErrorMessage = ex.ToString
            End Try
        End Set
    End Property

    Public ReadOnly Property ErrorLogFileName() As String
        Get
            Try
                ' An empty string means the file name could not be read.
                ErrorLogFileName = m_objRSObject.ErrorLogFileName
            Catch ex As Exception
                ErrorLogFileName = ""
            End Try
        End Get
    End Property

#End Region

End Class
