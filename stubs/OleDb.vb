' Stand-in for the Jet OLE DB provider (System.Data.OleDb) and ADOX, which are Windows COM parts.
' It keeps only the members that dbADO, the example and the tests call, and hands the work on to
' SQLite through Microsoft.Data.Sqlite. Of a Jet connection string it reads Data Source alone
' ("\" is taken as a path separator); the password and the other keywords are ignored, as SQLite
' has no database password. The files it makes are SQLite databases, not Access ones.

Namespace System.Data.OleDb
    Public Class OleDbConnection
        Friend Sqlite As SqliteConnection

        Public Property ConnectionString As String

        Public Sub New()
        End Sub

        Public Sub New(connectionString As String)
            Me.ConnectionString = connectionString
        End Sub

        Friend ReadOnly Property FilePath As String
            Get
                Dim builder As New Common.DbConnectionStringBuilder With {.ConnectionString = ConnectionString}
                Return CStr(builder("Data Source")).Replace("\", "/")
            End Get
        End Property

        ' Like Jet, opening a file that is not there throws.
        Public Sub Open()
            Open(SqliteOpenMode.ReadWrite)
        End Sub

        Friend Sub Open(mode As SqliteOpenMode)
            Sqlite = New SqliteConnection(New SqliteConnectionStringBuilder With {.DataSource = FilePath, .Mode = mode}.ToString())
            Sqlite.Open()
        End Sub

        Public Sub Close()
            If Sqlite IsNot Nothing Then Sqlite.Close()
        End Sub

        Public ReadOnly Property State As ConnectionState
            Get
                Return If(Sqlite Is Nothing, ConnectionState.Closed, Sqlite.State)
            End Get
        End Property

        ' Only the Columns schema is kept: a row for each column of the table named third in restrictions.
        Public Function GetOleDbSchemaTable(schema As Guid, restrictions As Object()) As DataTable
            Dim command = Sqlite.CreateCommand()
            command.CommandText = "SELECT name AS COLUMN_NAME FROM pragma_table_info($table)"
            command.Parameters.AddWithValue("$table", restrictions(2))
            Dim table As New DataTable
            table.Load(command.ExecuteReader())
            Return table
        End Function
    End Class

    Public NotInheritable Class OleDbSchemaGuid
        Public Shared ReadOnly Columns As Guid
    End Class

    Public Class OleDbParameterCollection
        Friend ReadOnly Values As New List(Of Object)

        ' OLE DB binds by position; the name is not used.
        Public Sub AddWithValue(name As String, value As Object)
            Values.Add(value)
        End Sub
    End Class

    Public Class OleDbCommand
        Private ReadOnly sql As String
        Private ReadOnly connection As OleDbConnection

        Public ReadOnly Property Parameters As New OleDbParameterCollection

        Public Sub New(sql As String, connection As OleDbConnection)
            Me.sql = sql
            Me.connection = connection
        End Sub

        ' Numbers each ? mark outside quotes (?1, ?2 ...) and binds the values to them in order.
        Friend Function Prepared() As SqliteCommand
            Dim text As New Text.StringBuilder, quote As Char, count As Integer
            For Each c As Char In sql
                If quote <> Nothing Then
                    If c = quote Then quote = Nothing
                ElseIf c = "'"c OrElse c = """"c Then
                    quote = c
                ElseIf c = "?"c Then
                    count += 1
                    text.Append("?" & count)
                    Continue For
                End If
                text.Append(c)
            Next
            Dim command = connection.Sqlite.CreateCommand()
            command.CommandText = text.ToString()
            For i = 0 To Parameters.Values.Count - 1
                command.Parameters.AddWithValue("?" & (i + 1), Parameters.Values(i))
            Next
            Return command
        End Function

        Public Function ExecuteNonQuery() As Integer
            Return Prepared().ExecuteNonQuery()
        End Function

        Public Function ExecuteReader() As OleDbDataReader
            Return New OleDbDataReader(Prepared().ExecuteReader())
        End Function
    End Class

    Public Class OleDbDataReader
        Private ReadOnly reader As SqliteDataReader

        Friend Sub New(reader As SqliteDataReader)
            Me.reader = reader
        End Sub

        Public Function Read() As Boolean
            Return reader.Read()
        End Function

        Default Public ReadOnly Property Item(name As String) As Object
            Get
                Return reader(name)
            End Get
        End Property

        Public Sub Close()
            reader.Close()
        End Sub
    End Class

    Public Class OleDbDataAdapter
        Private ReadOnly command As OleDbCommand

        Public Sub New(sql As String, connection As OleDbConnection)
            command = New OleDbCommand(sql, connection)
        End Sub

        Public Sub Fill(dataSet As DataSet, table As String)
            Dim filled = If(dataSet.Tables(table), dataSet.Tables.Add(table))
            filled.Load(command.Prepared().ExecuteReader())
        End Sub
    End Class
End Namespace

Namespace ADOX
    Public Class Catalog
        Public Property ActiveConnection As Object

        ' Makes a new empty database file at the Data Source and keeps it open.
        Public Sub Create(connectionString As String)
            Dim connection As New Data.OleDb.OleDbConnection(connectionString)
            If IO.File.Exists(connection.FilePath) Then
                Throw New Runtime.InteropServices.COMException("Database already exists.")
            End If
            Try
                connection.Open(SqliteOpenMode.ReadWriteCreate)
            Catch ex As SqliteException
                Throw New Runtime.InteropServices.COMException(ex.Message)
            End Try
            ActiveConnection = connection
        End Sub
    End Class
End Namespace
