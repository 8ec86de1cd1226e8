' Writes timestamped trace messages to daily text files under a configured log folder, and can
' copy them to a shared information log. Trace builds its file paths through GetTraceDir, which
' reads the base folder from app settings via GetWWACSetting and creates any missing directories.
' Each file gets a header when it is first created, and later messages are appended to it. A
' shared indent level, raised by Indent and lowered by Outdent, adds two spaces per level before
' each message, and AppTrace resets it to zero.
Imports system.Runtime.InteropServices
Imports System.IO
Imports system.Configuration
Imports System.Data.Odbc

Public Class Tracer 

   ''' <summary>
   ''' Shared by every caller in the process, so nested Indent/Outdent pairs from different code
   ''' paths affect each other's output.
   ''' </summary>
   Private Shared m_indent As Long

   Public Shared Sub AppTrace()

      m_indent = 0

   End Sub

   Public Shared Function GetSysErrorText() As String

      Return Tracer.GetWWACSetting("SysErrorText", "A system error has occurred. Please contact Resolution DM support.")

   End Function


   Public Shared Sub Indent()

      m_indent = m_indent + 1

   End Sub

   Public Shared Sub Outdent()


      ' Clamped at zero, so an extra Outdent cannot make the indent negative.
      If m_indent > 0 Then m_indent = m_indent - 1

   End Sub
   Public Shared Function GetTraceDir(ByVal v_username) As String

      Dim retpath As String

      ' Falls back to the C:\ root when the LogDir setting is missing or empty.
      retpath = Tracer.GetWWACSetting("LogDir", "C:\")

      If (retpath.Substring(retpath.Length - 1) <> "/") Then
         retpath = retpath & "/"
      End If

      retpath = Path.Combine(retpath, v_username)
      ' Adds a day folder named yyyyMMdd below the user folder, so each day's logs start in fresh
      ' files.
      retpath = Path.Combine(retpath, Now.ToString("yyyyMMdd"))

      If System.IO.Directory.Exists(retpath) = False Then
         System.IO.Directory.CreateDirectory(retpath)
      End If

      Return retpath

   End Function

   Private Shared Function GetWWACSetting(ByVal setting As String, ByVal defaultValue As String) As String


         Dim MySetting As String

         ' A missing key yields Nothing, which VB compares as equal to "", so missing and empty
         ' settings both return the default.
         If ConfigurationSettings.AppSettings(setting) <> "" Then
            MySetting = ConfigurationSettings.AppSettings(setting)
         Else
            MySetting = defaultValue
         End If

         Return MySetting

   End Function

   Private Shared Sub CloseWriter(ByVal _writer As System.IO.StreamWriter)

      _writer.Flush()
      _writer.Close()

   End Sub

   Public Shared Sub Trace(ByVal msg As String, Optional ByVal v_stacktrace As Boolean = True, Optional ByVal v_filename As String = "", Optional ByVal v_AddToGeneric As Boolean = False)

      Dim msgIndented As String
      Dim msgSpecific As String
      Dim msgGeneric As String
      ' These are fixed values, so every trace goes to the Unknown user folder and the header
      ' always shows 999.
      Dim userID As Integer = 999
      Dim username As String = "Unknown"

      Dim specificFile As String
      Dim genericFile As String = ""

      Try

         If v_filename = "" Then
            specificFile = GetTraceDir(username) & "/" & "WW.TRC.txt"
         Else
            specificFile = GetTraceDir(username) & "/" & "WW." & v_filename & ".txt"
         End If

         If v_AddToGeneric Then
            genericFile = GetTraceDir(username) & "/" & "Information.txt"

            ' The header is written only when the file is created, so it appears once per file per
            ' day.
            If Not File.Exists(genericFile) Then
               ' Create a new generic log file if one does not exist.
               Dim writer As StreamWriter = File.CreateText(genericFile)

               writer.Write("Information Log for " & FormatDateTime(Today(), DateFormat.LongDate) & ControlChars.NewLine)

               writer.Write("CoreWWAC DLL version: " & System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly().Location).FileVersion & ControlChars.NewLine)

               CloseWriter(writer)
            End If
         End If
         If Not File.Exists(specificFile) Then
            ' Create a new specific log file if one does not exist.
            Dim writer As StreamWriter = File.CreateText(specificFile)

            writer.Write("Trace Log " & Format(Now(), "") & ControlChars.NewLine)

            writer.Write("CoreWWAC DLL version: " & System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly().Location).FileVersion & ControlChars.NewLine)

            writer.Write("User ID : " & userID & " (" & username & ")" & ControlChars.NewLine & ControlChars.NewLine)

            CloseWriter(writer)
         End If
         ' For example, an indent level of 3 gives six leading spaces.
         msgIndented = Space(m_indent * 2)
         If v_stacktrace Then
            Dim st As New StackTrace(True)
            ' Frame 0 is Trace itself and frame 1 is its direct caller, so this reports the method
            ' one level above the caller.
            Dim sf As StackFrame = st.GetFrame(2)

            msgSpecific = Now.ToString("HH:mm:ss") & " : Method Name: " & sf.GetMethod.Name & ", Line Number: " & sf.GetFileLineNumber & ". " & msgIndented & msg
         Else
            'Used for hiding stack trace for less-important messages
            msgSpecific = Now.ToString("HH:mm:ss") & " : ~ " & msgIndented & msg
         End If

         ' The log file should exist by the time we get here.
         Dim _writer As StreamWriter = File.AppendText(specificFile)
         _writer.WriteLine(msgSpecific)
         CloseWriter(_writer)

         ' genericFile is set only when v_AddToGeneric is true, which is also the only case that
         ' reaches this append.
         If v_AddToGeneric Then
            msgGeneric = Now.ToString("HH:mm:ss") & " ~ " & msgIndented & msg

            ' The log file should exist by the time we get here.
            _writer = File.AppendText(genericFile)
            _writer.WriteLine(msgGeneric)
            CloseWriter(_writer)
         End If
      Catch e As IOException
      End Try

   End Sub


End Class
