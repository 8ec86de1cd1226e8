' Sends one process by e-mail: extending SMTPEMail, Send walks the documents of a SAPApplication,
' collects their full paths, records a CAB name for each, writes the process XML into the same
' directory and hands files, XML path, subject and server to the base Send.
Option Strict On
Imports GUI.SMTPEMail

Imports System
Imports System.IO
Imports System.Windows.Forms
Imports System.Collections
Imports System.Data.OleDb
Imports System.Drawing
Imports System.Web.Mail

Public Class SAPPackage
    Inherits SMTPEMail

#Region "Constructors & Destructors"

    Public Sub New(ByVal v_strErrorLogDirectory As String, ByVal v_strCABARCDirectory As String)

        MyBase.New(v_strErrorLogDirectory, "Resolution.SAP.Packager", v_strCABARCDirectory)

        Try

        Catch excError As Exception

        End Try
    End Sub

#End Region

#Region " Private "

#End Region

#Region " Public "

    Public Overloads Function Send(ByVal v_objSAPApplication As SAPApplication, _
    ByVal v_strDocumentDirectoy As String, ByVal v_strTo As String, ByVal v_strFrom As String, ByVal v_strUniqueSubID As String, _
    ByVal v_strSMTPServer As String) _
    As SMTPEMail.ClassResult
        Try

            Dim strEMailSubject As String
            ' E-Mail subject is unique ID
            strEMailSubject = SubIDEMailSubject(v_strUniqueSubID)

            Dim intDocumentIndex As Integer
            Dim strExtractDocumentPath As String
            Dim strDocumentFilename As String
            Dim strDocumentFilenameCab As String

            Dim objMailAttachments As ArrayList
            Dim objMailFiles As ArrayList

            objMailFiles = New ArrayList()
            objMailAttachments = New ArrayList()

            ' Paths come from the directory and each stored file name; each CAB name is written
            ' back into its row before WriteXML, so the saved XML includes it.
            For intDocumentIndex = 0 To v_objSAPApplication.DocumentCount - 1
                strDocumentFilename = v_objSAPApplication.DocumentFilename(intDocumentIndex)
                strExtractDocumentPath = IO.Path.Combine(v_strDocumentDirectoy, strDocumentFilename)
                objMailFiles.Add(strExtractDocumentPath)
                strDocumentFilenameCab = GetCABFileName(strDocumentFilename)
                v_objSAPApplication.DocumentCABFilename(intDocumentIndex) = strDocumentFilenameCab
            Next

            Dim strProcessFileXML As String
            ' WriteXML returns an empty string on failure, and that value is still added as an
            ' attachment.
            strProcessFileXML = v_objSAPApplication.WriteXML(v_strDocumentDirectoy)
            objMailAttachments.Add(strProcessFileXML)

            Return Send(v_strTo, v_strFrom, strEMailSubject, "", v_strSMTPServer, objMailFiles, objMailAttachments)
        Catch excError As Exception
            ' Any exception is traced and reported as the general error result.
            Tracer.Trace(excError.Message, True, "", False)

            ' Should hopefully never fall over the top here
            Return (ClassResult.RESULT_ERROR_GENERAL)
        End Try
    End Function

    Private Function SubIDEMailSubject(ByVal v_strSubID As String) As String
        ' Example: sub ID abc gives the subject {abc}.
        Return ("{" & v_strSubID & "}")
    End Function

#End Region

End Class
