Option Strict On
Option Explicit On

Public Class SMTPEMail
    ''' <summary>
    ''' Success is the only positive value and every failure is negative, so callers compare against
    ''' RESULT_SUCESSFUL rather than testing for zero.
    ''' </summary>
    Public Enum ClassResult
        RESULT_SUCESSFUL = 1
        RESULT_ERROR_GENERAL = -1
        RESULT_ERROR_MESSAGE_CREATING_BASE = -2
        RESULT_ERROR_MESSAGE_TO_NOT_SET = -3
        RESULT_ERROR_MESSAGE_FROM_NOT_SET = -4
        RESULT_ERROR_MESSAGE_SEND = -5
        RESULT_ERROR_ATTACHMENT_NOT_FOUND = -6
        RESULT_ERROR_ATTACHMENT_ADD = -7
        RESULT_ERROR_CREATING_CAB = -8
        RESULT_ERROR_CABARC_NOT_FOUND = -9
        RESULT_ERROR_CABARC_COMMAND_LINE = -10
        RESULT_ERROR_MESSAGE_ACCESSING_CDO = -11
    End Enum

    Private m_lngMailFormat As System.Web.Mail.MailFormat

    Private Const m_lngDEFAULT_MAIL_FORMAT As System.Web.Mail.MailFormat = Web.Mail.MailFormat.Text
    Private Const m_strCABARC_FILE_NAME As String = "CABARC.EXE"
    Private m_strCABARCDirectory As String

    Private errormessage As String


    ''' <summary>
    ''' Constructor for the object
    ''' </summary>
    ''' <param name="v_strCABARCDirectory">Location where the CABARC application can be found</param>
    Public Sub New(ByVal v_strErrorLogDirectory As String, ByVal v_strApplicationName As String, ByVal v_strCABARCDirectory As String)

        MailFormat = m_lngDEFAULT_MAIL_FORMAT

        m_strCABARCDirectory = v_strCABARCDirectory
    End Sub

    ''' <summary>
    ''' Sends an e-mail message to an SMTP server
    ''' </summary>
    ''' <param name="v_strTo">Recipient email address</param>
    ''' <param name="v_strFrom">Sender email address</param>
    ''' <param name="v_strSubject">Email subject</param>
    ''' <param name="v_strEMailBody">Message to be sent</param>
    ''' <param name="v_strSMTPServer">SMTP server name</param>
    ''' <param name="v_objCABAttachments">Files to be compress and sent as a Cabinet file attachment (.CAB)</param>
    ''' <param name="v_objAttachments">Attachments to be sent without compression</param>
    Public Function Send(ByVal v_strTo As String, _
                            ByVal v_strFrom As String, _
                            ByVal v_strSubject As String, _
                            ByVal v_strEMailBody As String, _
                            ByVal v_strSMTPServer As String, _
                            ByVal v_objCABAttachments As ArrayList, _
                            ByVal v_objAttachments As ArrayList) As ClassResult

        Dim lngResult As ClassResult
        Dim mmsgApplicationEMail As System.Web.Mail.MailMessage

        Try
            'Verify the used ha specified a recipient for the message
            If v_strTo = "" Then
                Send = ClassResult.RESULT_ERROR_MESSAGE_TO_NOT_SET

            'Verify the used ha specified a sender of the e-mail
            ElseIf v_strFrom = "" Then
                Send = ClassResult.RESULT_ERROR_MESSAGE_FROM_NOT_SET

                'Create the base message and specify the format
            Else

                ' This also sets the shared SmtpMail.SmtpServer, so the server chosen here applies
                ' to every later send in the process until it is set again.
                mmsgApplicationEMail = CreateBaseMailMessage(v_strSMTPServer)

                'Check to make sure the MailMessage object was created correctly (all the required file were ther)
                If mmsgApplicationEMail Is Nothing Then

                    ' CreateBaseMailMessage catches its own exceptions and returns Nothing,
                    ' leaving the cause in errormessage.
                    Send = ClassResult.RESULT_ERROR_MESSAGE_CREATING_BASE

                    'Set the standard properties of the e-mail message
                Else
                    mmsgApplicationEMail.To = v_strTo
                    mmsgApplicationEMail.From = v_strFrom

                    mmsgApplicationEMail.Subject = v_strSubject
                    mmsgApplicationEMail.Body = v_strEMailBody


                    'Does which of the files to be compressed into a CAB file attachment (.CAB) exist.
                    If Not (v_objCABAttachments Is Nothing) Then

                        'If yes try and create and attach the CAB files
                        lngResult = AddCABAttachments(mmsgApplicationEMail, v_objCABAttachments)
                        ' CAB attachments are built and added before the plain ones. On the first
                        ' failure the message is never sent, and the step's own code (for example
                        ' -8 or -9) is returned.
                        If lngResult <> ClassResult.RESULT_SUCESSFUL Then

                            Return lngResult
                        End If
                    End If

                    'Does which files to be attached to the e-mail exist.
                    If Not (v_objAttachments Is Nothing) Then

                        'If yes try and attach these files to the e-mail
                        lngResult = AddAttachments(mmsgApplicationEMail, v_objAttachments)
                        If lngResult <> ClassResult.RESULT_SUCESSFUL Then

                            Return lngResult
                        End If
                    End If

                    'Send the e-mail message
                    System.Web.Mail.SmtpMail.Send(mmsgApplicationEMail)
                    ' Only this point reports success. Exceptions from the attachment steps are
                    ' caught inside them, so the catch below mainly covers SmtpMail.Send and the
                    ' property sets.
                    Send = ClassResult.RESULT_SUCESSFUL

                End If
            End If

        Catch ex As Exception
            errormessage = ex.ToString()
            Send = ClassResult.RESULT_ERROR_MESSAGE_SEND

        End Try

    End Function

    ''' <summary>
    ''' Attaches files to the provided MailMessage
    ''' </summary>
    ''' <param name="r_msgApplicationEMail">E-mail that is getting the file attached to it</param>
    ''' <param name="v_strAttachements">Collections of the attachments to be sent</param>
    Public Function AddAttachments(ByRef r_msgApplicationEMail As System.Web.Mail.MailMessage, ByVal v_strAttachements As ArrayList) As ClassResult

        Dim objMailAttachment As System.Web.Mail.MailAttachment
        Dim lngIndex As Integer
        Dim blnError As Boolean

        Try

            'Loop through each of the attachments
            For lngIndex = 0 To v_strAttachements.Count - 1
                ' CStr throws for an item that cannot convert to a string. That ends the loop with
                ' RESULT_ERROR_GENERAL, and attachments already added stay on the message.
                Dim v_strFileAttachmentPath As String = CStr(v_strAttachements(lngIndex))

                'Create the attachments object and set the location of the file
                objMailAttachment = New System.Web.Mail.MailAttachment(v_strFileAttachmentPath)

                'Check to make sure the attachment object was created correctly (incase the file was not found)
                If objMailAttachment Is Nothing Then

                    'If unsucessful, set error flag
                    blnError = True
                Else

                    'Add the attachment to the e-mail
                    r_msgApplicationEMail.Attachments.Add(objMailAttachment)
                End If

            Next

            ' Success here means only that no exception was raised while building and adding the
            ' attachments.
            AddAttachments = ClassResult.RESULT_SUCESSFUL

        Catch ex As Exception
            errormessage = ex.ToString()
            AddAttachments = ClassResult.RESULT_ERROR_GENERAL

        End Try

    End Function

    Public Function AddCABAttachments(ByRef r_msgApplicationEMail As System.Web.Mail.MailMessage, ByVal v_strCABAttachements As ArrayList) As ClassResult

        Dim objMailAttachment As System.Web.Mail.MailAttachment
        Dim lngIndex As Integer
        Dim lngResult As ClassResult
        Dim blnError As Boolean

        Try

            ' CABARC is checked once here and again in CreateCABFile for each file, so a missing
            ' tool returns -9 from either place.
            If CABARCExists Then

                'Loop through each of the attachments
                For lngIndex = 0 To v_strCABAttachements.Count - 1
                    Dim v_strFileToCompress As String = CStr(v_strCABAttachements(lngIndex))
                    ' The CAB is written next to its source file, and only the extension is
                    ' swapped. Two sources in one folder that share a base name, such as app.log
                    ' and app.txt, map to the same CAB path.
                    Dim v_strCABFullPath As String = GetCABFileFullPath(v_strFileToCompress)

                    lngResult = CreateCABFile(v_strCABFullPath, v_strFileToCompress)

                    Select Case (lngResult)
                        Case ClassResult.RESULT_SUCESSFUL
                            'Create the attachments object and set the location of the file
                            objMailAttachment = New System.Web.Mail.MailAttachment(v_strCABFullPath)

                            'Check to make sure the attachment object was created correctly (incase the file was not found)
                            If objMailAttachment Is Nothing Then

                                'If unsucessful, set error flag
                                blnError = True
                            Else

                                'Add the attachment to the e-mail
                                r_msgApplicationEMail.Attachments.Add(objMailAttachment)
                            End If
                        Case Else
                            Return lngResult
                    End Select

                Next

                AddCABAttachments = ClassResult.RESULT_SUCESSFUL
            Else
                AddCABAttachments = ClassResult.RESULT_ERROR_CABARC_NOT_FOUND
            End If

        Catch ex As Exception
            errormessage = ex.ToString()
            AddCABAttachments = ClassResult.RESULT_ERROR_GENERAL


        End Try

    End Function

    ''' <summary>
    ''' Creates the basic mailmessage with a specific mail format
    ''' </summary>
    Public Function CreateBaseMailMessage(ByVal v_strSMTPServer As String) As System.Web.Mail.MailMessage

        Try
            'Create the base message and specify the format
            Dim mmsgApplicationEMail As System.Web.Mail.MailMessage = New System.Web.Mail.MailMessage
            ' The constructor sets MailFormat to Text.
            mmsgApplicationEMail.BodyFormat = Me.MailFormat


            'Set the SMTP Server
            System.Web.Mail.SmtpMail.SmtpServer = v_strSMTPServer

            Return mmsgApplicationEMail

        Catch ex As Exception
            errormessage = ex.ToString()
            CreateBaseMailMessage = Nothing

        End Try

    End Function

    ''' <summary>
    ''' Create the CABINET attachment.  This is a Microsoft file compression format commonly used
    ''' for sending compressed files through e-mail or uploading to 
    ''' Uses the CABARC.EXE developed by Microsoft 
    '''     http://msdn.microsoft.com/library/default.asp?url=/library/en-us/cabsdk/htm/_dncabsdk_cabarc_exe.asp
    ''' </summary>
    ''' <param name="v_strCABFullPath">Path to the location of the CABINET file (.CAB)</param>
    ''' <param name="v_strFileToCompressFullPath">Path to the file to be compressed</param>
    Public Function CreateCABFile(ByVal v_strCABFullPath As String, ByVal v_strFileToCompressFullPath As String) As ClassResult

        Dim lngShellReturn As Integer

        Try
            'Check if the CABARC executable exists 
            If CABARCExists() Then
                ' Each path is quoted so spaces survive, giving for example "C:\Tools\CABARC.EXE"
                ' n "C:\logs\app.CAB" "C:\logs\app.log".
                Dim strCabarcCommandLine As String = GetCARBARCCommandLine(v_strCABFullPath, v_strFileToCompressFullPath)

                ' An empty line comes back only when building the string threw.
                If strCabarcCommandLine = "" Then
                    errormessage = ClassResult.RESULT_ERROR_CABARC_COMMAND_LINE.ToString()
                    Return ClassResult.RESULT_ERROR_CABARC_COMMAND_LINE
                End If
                ' A CAB left from an earlier run must not pass for this run's result.
                If System.IO.File.Exists(v_strCABFullPath) Then System.IO.File.Delete(v_strCABFullPath)
                'Execute the shell command and wait for it to finish
                lngShellReturn = Shell(strCabarcCommandLine, AppWinStyle.MinimizedFocus, True)

                ' errormessage holds the command line after every run, even when the CAB is
                ' created, so it is not only an error text.
                errormessage = strCabarcCommandLine

                'If the file was created the class was successful
                If System.IO.File.Exists(v_strCABFullPath) Then
                    Return ClassResult.RESULT_SUCESSFUL
                Else
                    Return ClassResult.RESULT_ERROR_CREATING_CAB
                End If

            Else
                errormessage = ClassResult.RESULT_ERROR_CABARC_NOT_FOUND.ToString()
                Return ClassResult.RESULT_ERROR_CABARC_NOT_FOUND
            End If

        Catch ex As Exception
            errormessage = ex.ToString()
            Return ClassResult.RESULT_ERROR_GENERAL

        End Try

    End Function

    Public Shared Function GetCABFileName(ByVal v_strFileName As String) As String

        Dim strFileName As String

        Try
            'Get the primary name of the file and add the CAB extension
            strFileName = System.IO.Path.GetFileNameWithoutExtension(v_strFileName) & ".CAB"
            Return strFileName

        Catch
            ' Any exception from the path call, such as invalid characters, gives "".
            Return ""

        End Try

    End Function

    Public Function GetCABFileFullPath(ByVal v_strFileFullPath As String) As String

        Dim strCABFileName As String
        Dim strLocation As String

        Try
            'Get the primary CAB file path
            strCABFileName = SMTPEMail.GetCABFileName(v_strFileFullPath)
            ' A bare file name has an empty directory part, so the CAB path becomes just the file
            ' name and resolves against the current directory.
            strLocation = System.IO.Path.GetDirectoryName(v_strFileFullPath)
            Return System.IO.Path.Combine(strLocation, strCABFileName)

        Catch ex As Exception
            errormessage = ex.ToString()
            Return ""

        End Try

    End Function

    Public Function GetCARBARCCommandLine(ByVal v_strCABFullPath As String, ByVal v_strFileToCompressFullPath As String) As String

        Dim strCommandLine As String

        Try

            'Create the command line
            strCommandLine = """" & Me.CABARCPath & """ n"

            'Add the .cab file path and file to compress path.
            strCommandLine = strCommandLine & " """ & v_strCABFullPath & """ """ & v_strFileToCompressFullPath & """"

            Return strCommandLine

        Catch ex As Exception
            errormessage = ex.ToString()
            Return ""

        End Try
    End Function

    Protected Property MailFormat() As System.Web.Mail.MailFormat
        Get
            Return m_lngMailFormat
        End Get
        Set(ByVal Value As System.Web.Mail.MailFormat)
            m_lngMailFormat = Value
        End Set
    End Property

    Private ReadOnly Property CABARCDirectory() As String
        Get
            Return m_strCABARCDirectory
        End Get
    End Property

    Private ReadOnly Property CABARCPath() As String
        Get
            ' A Nothing directory makes Path.Combine throw. The callers above catch this and
            ' return RESULT_ERROR_GENERAL.
            Return System.IO.Path.Combine(Me.CABARCDirectory, m_strCABARC_FILE_NAME)
        End Get
    End Property

    Private ReadOnly Property CABARCExists() As Boolean
        Get
            Return System.IO.File.Exists(Me.CABARCPath)
        End Get
    End Property
End Class
