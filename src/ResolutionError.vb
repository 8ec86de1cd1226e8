Option Explicit On 


''' -----------------------------------------------------------------------------
''' Project	 : Log
''' Class	 : ResolutionError
''' 
''' -----------------------------------------------------------------------------
''' <summary>
''' Shows the details of an error to the user and writes them to the error log.
''' </summary>
''' <remarks>
''' </remarks>
''' -----------------------------------------------------------------------------
Public Class ResolutionError

    '--------------------------------------------------------------How to Call---
    'Msg - a string containing the details of the error
    'where - the name of the function, sub, or class that raised the error
    '
    ' detailedError(Msg, "My Function Name")
    '----------------------------------------------------------------------------

    Public Shared Function detailedError(ByVal Msg As String, ByVal where As String, Optional ByVal r_OverideVerbose As Boolean = False)
        Dim objRSObject As Object 'object to write log
        Dim verbose As Boolean 'verbosity flag
        Dim strLogLocation As String
        Dim strLogFile As String

        Try
            ' A missing or non-Boolean Resolution.Verbose setting makes this conversion throw, so
            ' the dialog is shown by default unless the setting reads as False.
            verbose = CType(System.Configuration.ConfigurationSettings.AppSettings("Resolution.Verbose"), Boolean)
        Catch
            verbose = True
        End Try

        ' r_OverideVerbose forces the dialog even when the setting turns it off. It can never
        ' suppress the dialog.
        If verbose Or r_OverideVerbose = True Then
            ' populate the controls with verbose Message
            Dim DisplayError As New DisplayError

            'where - the name of the function, sub, or class that raised the error
            DisplayError.LblWhereErrorOccured.Text = where
            'Msg - a string containing the details of the error
            DisplayError.LblDetailedErrorMsg.Text = Msg

            ' ShowDialog is modal, so the log entry below is written only after the user closes
            ' the dialog.
            DisplayError.ShowDialog()
            DisplayError.Dispose()
        End If


        ' writes log to a file for offline review

        'configuration has to be set in appSettings part of the web.config or app.config of the application whish is making the log calls
        'the ErrorFileLocation key has to be defined there with the value pointing to the folder that is going to contain the file
        strLogLocation = System.Configuration.ConfigurationSettings.AppSettings("ErrorFileLocation")
        ' A missing key returns Nothing, which VB compares equal to an empty string, so a missing
        ' key and an empty value both fall back to the fixed default folder.
        If strLogLocation = "" Then
            strLogLocation = "C:/program files/resolution/"
        End If

        ' SystemName names the root element of a new log file, not the file. The file is always
        ' Error.Log inside strLogLocation.
        strLogFile = System.Configuration.ConfigurationSettings.AppSettings("SystemName")
        If strLogFile = "" Then
            strLogFile = "General"
        End If

        ' Exceptions inside RSObject are caught there, so the write does not throw back to this
        ' caller. A failed write goes unreported.
        objRSObject = New RSObject("Error", strLogLocation, strLogFile)
        objRSObject.WriteError(Msg & " " & vbCrLf & where)
        objRSObject = Nothing

    End Function

    ''' <summary>
    ''' Writes the same log entry as detailedError but never shows a dialog. Returns the folder
    ''' actually used, including the default when the setting is empty.
    ''' </summary>
    Public Shared Function WriteErrorOnly(ByVal Msg As String, ByVal where As String) As String


        ' writes log to a file for offline review

        'configuration has to be set in appSettings part of the web.config or app.config of the application whish is making the log calls
        'the ErrorFileLocation key has to be defined there with the value pointing to the folder that is going to contain the file
        Dim strLogLocation As String
        Dim strLogFile As String
        Dim objRSObject As Object 'object to write log

        strLogLocation = System.Configuration.ConfigurationSettings.AppSettings("ErrorFileLocation")
        If strLogLocation = "" Then
            strLogLocation = "C:/program files/resolution/"
        End If

        strLogFile = System.Configuration.ConfigurationSettings.AppSettings("SystemName")
        If strLogFile = "" Then
            strLogFile = "General"
        End If

        objRSObject = New RSObject("Error", strLogLocation, strLogFile)
        objRSObject.WriteError(Msg & " " & vbCrLf & where)
        objRSObject = Nothing

        Return strLogLocation
    End Function

End Class
