' Stand-in for System.Data.OleDb with the Microsoft Jet provider. Mono's own OleDb classes throw
' NotImplementedException (even in the constructor) and there is no Jet engine off Windows, so
' these classes hand the program's Jet SQL on to SQLite through Mono.Data.Sqlite: the .mdb file a
' Jet connection string names is an SQLite database file here (see archive.sql and metadata.sql).
' Declared in System.Data.OleDb, these types are taken before System.Data's. Only the members the
' program calls are here. Where SQLite differs from Jet, the SQL is mended on its way: ? binds by
' position, + joins text, Left and three-argument InStr are functions, True and False are -1 and 0.
Imports Mono.Data.Sqlite
Imports System.Text.RegularExpressions

Namespace Global.System.Data.OleDb

    Public Enum OleDbType
        [Date] = 7
    End Enum

    Public Class OleDbConnection
        Implements IDisposable

        Private m_strConnectionString As String
        Friend Inner As SqliteConnection
        ' Readers made on this connection; Close closes them first, as OLE DB does, since SQLite
        ' keeps the file open while one of them is open.
        Friend Readers As New List(Of SqliteDataReader)

        Shared Sub New()
            SqliteFunction.RegisterFunction(GetType(JetLeft))
            SqliteFunction.RegisterFunction(GetType(JetInStr))
        End Sub

        Public Sub New()
        End Sub

        Public Sub New(ByVal connectionString As String)
            m_strConnectionString = connectionString
        End Sub

        Public Property ConnectionString() As String
            Get
                Return m_strConnectionString
            End Get
            Set(ByVal Value As String)
                m_strConnectionString = Value
            End Set
        End Property

        ' The file named by "Data Source=" in the Jet connection string.
        Friend ReadOnly Property DataSource() As String
            Get
                Dim objMatch As Match = Regex.Match(m_strConnectionString & "", "Data Source\s*=\s*([^;]*)", RegexOptions.IgnoreCase)
                Return objMatch.Groups(1).Value.Trim()
            End Get
        End Property

        Public ReadOnly Property State() As ConnectionState
            Get
                If Inner Is Nothing Then Return ConnectionState.Closed
                Return Inner.State
            End Get
        End Property

        Public Sub Open()
            ' Jet opens only an existing database; SQLite would make a new empty one.
            If Not IO.File.Exists(DataSource) Then
                Throw New IO.FileNotFoundException("Could not find file '" & DataSource & "'.", DataSource)
            End If
            Inner = New SqliteConnection("Data Source=" & DataSource & ";Journal Mode=WAL")
            Inner.Open()
        End Sub

        Public Sub Close()
            Readers.ForEach(Sub(r) r.Close())
            Readers.Clear()
            If Not Inner Is Nothing Then Inner.Close()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Close()
        End Sub

        Public Function BeginTransaction(ByVal isolationLevel As IsolationLevel) As OleDbTransaction
            Return New OleDbTransaction(Inner.BeginTransaction())
        End Function
    End Class

    Public Class OleDbTransaction
        Friend Inner As SqliteTransaction

        Friend Sub New(ByVal transaction As SqliteTransaction)
            Inner = transaction
        End Sub

        Public Sub Commit()
            Inner.Commit()
        End Sub

        Public Sub Rollback()
            Inner.Rollback()
        End Sub
    End Class

    Public Class OleDbParameter
        Public ParameterName As String
        Public Value As Object

        Friend Sub New(ByVal name As String, ByVal value As Object)
            ParameterName = name
            Me.Value = value
        End Sub
    End Class

    ' OLE DB binds ? by position: the names given here are ignored.
    Public Class OleDbParameterCollection
        Private m_objItems As New List(Of OleDbParameter)

        Public Function Add(ByVal name As String, ByVal value As Object) As OleDbParameter
            Dim objParameter As New OleDbParameter(name, value)
            m_objItems.Add(objParameter)
            Return objParameter
        End Function

        Public Function Add(ByVal name As String, ByVal type As OleDbType) As OleDbParameter
            Return Add(name, CObj(Nothing))
        End Function

        Public Function AddWithValue(ByVal name As String, ByVal value As Object) As OleDbParameter
            Return Add(name, value)
        End Function

        Public Sub Clear()
            m_objItems.Clear()
        End Sub

        Friend ReadOnly Property Items() As List(Of OleDbParameter)
            Get
                Return m_objItems
            End Get
        End Property
    End Class

    Public Class OleDbCommand
        Implements IDisposable

        Public Connection As OleDbConnection
        Public CommandText As String
        Public CommandType As CommandType = CommandType.Text
        Public Transaction As OleDbTransaction
        Private m_objParameters As New OleDbParameterCollection

        Public Sub New(ByVal sql As String)
            CommandText = sql
        End Sub

        Public Sub New(ByVal sql As String, ByVal connection As OleDbConnection)
            Me.New(sql)
            Me.Connection = connection
        End Sub

        Public Sub New(ByVal sql As String, ByVal connection As OleDbConnection, ByVal transaction As OleDbTransaction)
            Me.New(sql, connection)
            Me.Transaction = transaction
        End Sub

        Public ReadOnly Property Parameters() As OleDbParameterCollection
            Get
                Return m_objParameters
            End Get
        End Property

        ' Jet's SQL as SQLite reads it. Quoted text and [names] pass unchanged.
        Friend Shared Function ToSqlite(ByVal sql As String) As String
            Dim intParameter As Integer = 0
            Return Regex.Replace(sql, "'[^']*'|""[^""]*""|\[[^\]]*\]|\?|\+|\bleft\s*\(|\btrue\b|\bfalse\b", _
                Function(m As Match)
                    Select Case m.Value.Substring(0, 1).ToLower()
                        Case "?"
                            intParameter += 1
                            Return "@p" & intParameter
                        Case "+"
                            Return "||"
                        Case "l"
                            Return "JetLeft("
                        Case "t"
                            Return "-1"
                        Case "f"
                            Return "0"
                        Case Else
                            Return m.Value
                    End Select
                End Function, RegexOptions.IgnoreCase)
        End Function

        Private Function MakeCommand() As SqliteCommand
            Dim objCommand As New SqliteCommand(ToSqlite(CommandText), Connection.Inner)
            If Not Transaction Is Nothing Then objCommand.Transaction = Transaction.Inner
            For intIndex As Integer = 0 To m_objParameters.Items.Count - 1
                objCommand.Parameters.AddWithValue("@p" & (intIndex + 1), If(m_objParameters.Items(intIndex).Value, DBNull.Value))
            Next
            Return objCommand
        End Function

        Public Function ExecuteReader() As OleDbDataReader
            Return ExecuteReader(CommandBehavior.Default)
        End Function

        ' CloseConnection is handed on; the other behaviours read as the default here. The SQLite
        ' command is disposed at once, which SQLite defers until its reader closes; an undisposed
        ' command would keep the file open after the connection closes.
        Public Function ExecuteReader(ByVal behavior As CommandBehavior) As OleDbDataReader
            Dim objCommand As SqliteCommand = MakeCommand()
            Dim objReader As SqliteDataReader = objCommand.ExecuteReader(behavior And CommandBehavior.CloseConnection)
            objCommand.Dispose()
            Connection.Readers.Add(objReader)
            Return New OleDbDataReader(objReader)
        End Function

        Public Function ExecuteNonQuery() As Integer
            Using objCommand As SqliteCommand = MakeCommand()
                Return objCommand.ExecuteNonQuery()
            End Using
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class OleDbDataReader
        Friend Inner As SqliteDataReader

        Friend Sub New(ByVal reader As SqliteDataReader)
            Inner = reader
        End Sub

        Public Function Read() As Boolean
            Return Inner.Read()
        End Function

        Default Public ReadOnly Property Item(ByVal name As String) As Object
            Get
                Return Inner.GetValue(Inner.GetOrdinal(name))
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As Object
            Get
                Return Inner.GetValue(index)
            End Get
        End Property

        Public ReadOnly Property HasRows() As Boolean
            Get
                Return Inner.HasRows
            End Get
        End Property

        Public ReadOnly Property FieldCount() As Integer
            Get
                Return Inner.FieldCount
            End Get
        End Property

        Public Function GetName(ByVal index As Integer) As String
            Return Inner.GetName(index)
        End Function

        Public Sub Close()
            Inner.Close()
        End Sub
    End Class

    Public Class OleDbDataAdapter
        Public SelectCommand As OleDbCommand

        Public Sub New(ByVal sql As String, ByVal connection As OleDbConnection)
            SelectCommand = New OleDbCommand(sql, connection)
        End Sub

        ' Opens and closes the connection itself when it was closed, as OLE DB's adapter does.
        Public Function Fill(ByVal dataSet As DataSet, ByVal tableName As String) As Integer
            Dim blnOpened As Boolean = SelectCommand.Connection.State = ConnectionState.Closed
            If blnOpened Then SelectCommand.Connection.Open()
            Try
                Dim objTable As DataTable = dataSet.Tables.Add(tableName)
                Dim objReader As OleDbDataReader = SelectCommand.ExecuteReader()
                objTable.Load(objReader.Inner)
                objReader.Close()
                Return objTable.Rows.Count
            Finally
                If blnOpened Then SelectCommand.Connection.Close()
            End Try
        End Function
    End Class

    ' Jet's Left(text, count).
    <SqliteFunction(Name:="JetLeft", Arguments:=2, FuncType:=FunctionType.Scalar)> _
    Friend Class JetLeft
        Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args() As Object) As Object
            If IsDBNull(args(0)) Then Return DBNull.Value
            Return Left(CStr(args(0)), CInt(args(1)))
        End Function
    End Class

    ' Jet's InStr(start, text, sought), comparing without case.
    <SqliteFunction(Name:="InStr", Arguments:=3, FuncType:=FunctionType.Scalar)> _
    Friend Class JetInStr
        Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args() As Object) As Object
            If IsDBNull(args(1)) OrElse IsDBNull(args(2)) Then Return DBNull.Value
            Return InStr(CInt(args(0)), CStr(args(1)), CStr(args(2)), CompareMethod.Text)
        End Function
    End Class

End Namespace
