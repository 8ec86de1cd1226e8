' Stand-in for the ADODB and ADOX COM libraries (Connection; Catalog, Table, Column), which mainform
' uses to check the archive table's columns. There is no COM here: these read the same database
' files as the OleDb stand-in, through it. A missing table or column throws, as ADOX does.
Namespace Global.ADODB
    Public Class Connection
        Friend Database As System.Data.OleDb.OleDbConnection

        Public Sub Open(ByVal connectionString As String)
            Database = New System.Data.OleDb.OleDbConnection(connectionString)
            Database.Open()
        End Sub

        Public Sub Close()
            Database.Close()
        End Sub
    End Class
End Namespace

Namespace Global.ADOX
    Public Class Catalog
        Public ActiveConnection As ADODB.Connection

        Public ReadOnly Property Tables(ByVal name As String) As Table
            Get
                Dim objColumns As New List(Of String)
                Dim objReader As System.Data.OleDb.OleDbDataReader = New System.Data.OleDb.OleDbCommand("PRAGMA table_info([" & name & "])", ActiveConnection.Database).ExecuteReader()
                While objReader.Read()
                    objColumns.Add(CStr(objReader("name")))
                End While
                objReader.Close()
                If objColumns.Count = 0 Then Throw New ArgumentException("Item cannot be found in the collection: table " & name)
                Return New Table(objColumns)
            End Get
        End Property
    End Class

    Public Class Table
        Private m_objColumns As List(Of String)

        Friend Sub New(ByVal columns As List(Of String))
            m_objColumns = columns
        End Sub

        Public ReadOnly Property Columns(ByVal name As String) As Column
            Get
                If Not m_objColumns.Exists(Function(c) String.Equals(c, name, StringComparison.OrdinalIgnoreCase)) Then
                    Throw New ArgumentException("Item cannot be found in the collection: column " & name)
                End If
                Return New Column()
            End Get
        End Property
    End Class

    Public Class Column
    End Class
End Namespace
