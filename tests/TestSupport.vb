Imports Mono.Data.Sqlite
Imports System.Net.Sockets

' Shared set-up for the tests: settings in this test run's own config file, a fresh folder with
' databases made from stubs/*.sql, the main window, and a small mail receiver on this machine.
Module TestSupport
    Public ReadOnly ProjectDir As String = FindProjectDir()
    Public Folder As String

    Private Function FindProjectDir() As String
        Dim strDir As String = AppDomain.CurrentDomain.BaseDirectory
        While Not IO.Directory.Exists(IO.Path.Combine(strDir, "stubs"))
            strDir = IO.Path.GetDirectoryName(strDir.TrimEnd("/"c))
        End While
        Return strDir
    End Function

    ' Sets the keys (name, value, name, value...) in the settings this run has loaded, which the
    ' program reads again at each use; Nothing removes a key.
    Public Sub SetSettings(ByVal ParamArray pairs() As String)
        Dim objSystem As Object = GetType(System.Configuration.ConfigurationManager).GetField("configSystem", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).GetValue(Nothing)
        Dim objConfig As System.Configuration.Configuration = objSystem.GetType().GetField("cfg", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(objSystem)
        Dim objSettings As System.Configuration.KeyValueConfigurationCollection = objConfig.AppSettings.Settings
        For intIndex As Integer = 0 To pairs.Length - 1 Step 2
            objSettings.Remove(pairs(intIndex))
            If Not pairs(intIndex + 1) Is Nothing Then objSettings.Add(pairs(intIndex), pairs(intIndex + 1))
        Next
    End Sub

    ' A fresh folder with empty archive and metadata databases, and settings pointing at it; the
    ' program's own settings fill the keys this run's config does not set.
    Public Sub NewSetup(ByVal version As String)
        Dim objProgram As New Xml.XmlDocument
        objProgram.Load(IO.Path.Combine(ProjectDir, "src", "App.config"))
        For Each objAdd As Xml.XmlElement In objProgram.SelectNodes("/configuration/appSettings/add")
            If System.Configuration.ConfigurationManager.AppSettings(objAdd.GetAttribute("key")) Is Nothing Then
                SetSettings(objAdd.GetAttribute("key"), objAdd.GetAttribute("value"))
            End If
        Next
        Folder = IO.Path.Combine(IO.Path.GetTempPath(), "gui-tests", Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(IO.Path.Combine(Folder, "documents"))
        MakeDatabase("archive")
        MakeDatabase("metadata")
        SetSettings("Capture.Version", version,
                    "Capture.DefaultDatabaseLocation", Path("archive.mdb"),
                    "Capture.MetaDataBase.Location", Path("metadata.mdb"),
                    "Capture.FileLocation", Path("documents") & "/",
                    "Capture.Storage.Location", Path("documents"),
                    "Capture.EmailErrorLocation", Folder,
                    "ErrorFileLocation", Folder,
                    "LogDir", Folder,
                    "Capture.CABARCDirectory", IO.Path.Combine(ProjectDir, "stubs"),
                    "Capture.Pro.StartInfo.FileName", IO.Path.Combine(ProjectDir, "stubs", "scanning"))
    End Sub

    Public Function Path(ByVal name As String) As String
        Return IO.Path.Combine(Folder, name)
    End Function

    Public Function ConnectionString(ByVal database As String) As String
        Return "Provider=Microsoft.Jet.OLEDB.4.0; Ole DB Services=-4;Data Source=" & Path(database & ".mdb")
    End Function

    Private Sub MakeDatabase(ByVal name As String)
        Execute(name, IO.File.ReadAllText(IO.Path.Combine(ProjectDir, "stubs", name & ".sql")))
    End Sub

    ' A command on archive.mdb or metadata.mdb, with @p1, @p2... bound to the values; its
    ' connection is open and closes with the command's reader or with Execute.
    Private Function MakeCommand(ByVal database As String, ByVal sql As String, ByVal values() As Object) As SqliteCommand
        Dim objConnection As New SqliteConnection("Data Source=" & Path(database & ".mdb") & ";Journal Mode=WAL")
        objConnection.Open()
        Dim objCommand As New SqliteCommand(sql, objConnection)
        For intIndex As Integer = 0 To values.Length - 1
            objCommand.Parameters.AddWithValue("@p" & (intIndex + 1), values(intIndex))
        Next
        Return objCommand
    End Function

    Public Function Execute(ByVal database As String, ByVal sql As String, ByVal ParamArray values() As Object) As Integer
        Using objCommand As SqliteCommand = MakeCommand(database, sql, values)
            Try
                Return objCommand.ExecuteNonQuery()
            Finally
                objCommand.Connection.Close()
            End Try
        End Using
    End Function

    Public Function Query(ByVal database As String, ByVal sql As String, ByVal ParamArray values() As Object) As Data.DataTable
        Using objCommand As SqliteCommand = MakeCommand(database, sql, values)
            Dim objTable As New Data.DataTable
            objTable.Load(objCommand.ExecuteReader(Data.CommandBehavior.CloseConnection))
            Return objTable
        End Using
    End Function

    ' One scanned page of an application, with its image file in the documents folder.
    Public Sub AddPage(ByVal serial As String, ByVal flag As String, ByVal image As String, ByVal forename As String, ByVal surname As String)
        Execute("archive", "insert into archive (serialnumber, imagereference, created, description, app_forename, app_surname, loc_add1, loc_add2, loc_postcode, work_desc, " & flag & ") values (@p1, @p2, @p3, 'page', @p4, @p5, '1 High St', 'Town', 'AB1 2CD', 'Rear extension to the house', -1)",
                serial, image, New DateTime(2026, 12, 1, 10, 30, 0), forename, surname)
        IO.File.WriteAllText(Path("documents/" & image), "scanned page " & image)
    End Sub

    ' The program's reader on the first archive row of a serial number, made through its own OleDb
    ' classes; closing it closes its connection.
    Public Function ArchiveReader(ByVal serial As String) As Object
        Dim objAssembly As Reflection.Assembly = GetType(GUI.mainform).Assembly
        Dim objConnection As Object = Activator.CreateInstance(objAssembly.GetType("System.Data.OleDb.OleDbConnection"), ConnectionString("archive"))
        objConnection.Open()
        Dim objCommand As Object = Activator.CreateInstance(objAssembly.GetType("System.Data.OleDb.OleDbCommand"), "select * from archive where serialnumber = ? order by recordid", objConnection)
        objCommand.Parameters.AddWithValue("serialnumber", serial)
        Dim objReader As Object = objCommand.ExecuteReader(Data.CommandBehavior.CloseConnection)
        objReader.Read()
        Return objReader
    End Function

    Public Function ShowMainForm() As GUI.mainform
        Dim objForm As New GUI.mainform
        objForm.Show()
        Application.DoEvents()
        Return objForm
    End Function

    ' How many files of this run's archive or metadata database, journals included, the test
    ' process holds open. SQLite keeps a closed connection's files open while another connection
    ' to the same database is open, so this counts leaks once all others are closed.
    Public Function OpenFiles(ByVal database As String) As Integer
        Return IO.Directory.GetFiles("/proc/self/fd").Count(Function(f) New Mono.Unix.UnixSymbolicLinkInfo(f).ContentsPath.StartsWith(Path(database & ".mdb")))
    End Function

    Public Function ErrorLog() As String
        Dim strFile As String = Path("Error.Log")
        Return If(IO.File.Exists(strFile), IO.File.ReadAllText(strFile), "")
    End Function

    ' Runs the action on the next timer tick, so a modal window opened meanwhile can be driven.
    Public Sub OnNextTick(ByVal action As Action)
        Dim objTimer As New Timer With {.Interval = 500}
        AddHandler objTimer.Tick, Sub()
                                      objTimer.Stop()
                                      action()
                                  End Sub
        objTimer.Start()
    End Sub

    ' The controls of a window and of everything inside it.
    Public Function AllControls(ByVal parent As Control) As List(Of Control)
        Dim objControls As New List(Of Control)
        For Each objControl As Control In parent.Controls
            objControls.Add(objControl)
            objControls.AddRange(AllControls(objControl))
        Next
        Return objControls
    End Function
End Module

' A mail receiver on port 25 of this machine: answers SMTP and keeps each message as text.
Public Class MailReceiver
    Implements IDisposable

    Public ReadOnly Messages As New List(Of String)
    Private m_objListener As New TcpListener(Net.IPAddress.Loopback, 25)

    Public Sub New()
        m_objListener.Start()
        m_objListener.BeginAcceptTcpClient(AddressOf Accept, Nothing)
    End Sub

    Private Sub Accept(ByVal result As IAsyncResult)
        Dim objClient As TcpClient
        Try
            objClient = m_objListener.EndAcceptTcpClient(result)
        Catch
            Return
        End Try
        m_objListener.BeginAcceptTcpClient(AddressOf Accept, Nothing)
        Using objClient
            Dim objReader As New IO.StreamReader(objClient.GetStream())
            Dim objWriter As New IO.StreamWriter(objClient.GetStream()) With {.AutoFlush = True, .NewLine = vbCrLf}
            objWriter.WriteLine("220 localhost")
            Do
                Dim strLine As String = objReader.ReadLine()
                If strLine Is Nothing Then Exit Do
                Select Case strLine.ToUpper().Split(" "c)(0)
                    Case "DATA"
                        objWriter.WriteLine("354 go ahead")
                        Dim objMessage As New Text.StringBuilder
                        strLine = objReader.ReadLine()
                        While strLine <> "."
                            objMessage.AppendLine(strLine)
                            strLine = objReader.ReadLine()
                        End While
                        SyncLock Messages
                            Messages.Add(objMessage.ToString())
                        End SyncLock
                        objWriter.WriteLine("250 queued")
                    Case "QUIT"
                        objWriter.WriteLine("221 bye")
                        Exit Do
                    Case Else
                        objWriter.WriteLine("250 ok")
                End Select
            Loop
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m_objListener.Stop()
    End Sub
End Class

' Files put where the program looks for its schema folder (beside the program that runs, here the
' test host), removed again on Dispose.
Public Class SchemaFiles
    Implements IDisposable

    Private m_objFiles As New List(Of String)

    Public Sub Add(ByVal name As String, ByVal text As String)
        Dim strFile As String = IO.Path.Combine(Application.StartupPath, "schema", name)
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(strFile))
        IO.File.WriteAllText(strFile, text)
        m_objFiles.Add(strFile)
    End Sub

    Public Sub AddProgramSchemas()
        For Each strFile As String In IO.Directory.GetFiles(IO.Path.Combine(ProjectDir, "src", "schema"))
            Add(IO.Path.GetFileName(strFile), IO.File.ReadAllText(strFile))
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m_objFiles.ForEach(AddressOf IO.File.Delete)
    End Sub
End Class
