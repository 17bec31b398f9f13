' Stand-in for System.Data.OleDb, through which the program reaches the recording system's SQL
' Server database. Neither SQL Server nor a working OLE DB provider is on these machines, so this
' keeps the members the program calls and hands their work to SQLite (Mono.Data.Sqlite): the
' connection string's Data Source (the server box) names a folder, and its Initial Catalog (the
' database box) the database file <name>.db in it, created from schema.sql when it is missing.
' It is compiled into the program only when it is not built on Windows.
Imports System.Data.Common
Imports System.IO
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    Public Class OleDbConnection
        Implements IDisposable

        Public Property ConnectionString As String
        Friend Database As SqliteConnection

        Public Sub Open()
            Dim settings As New DbConnectionStringBuilder With {.ConnectionString = ConnectionString}
            Dim dbFile As String = Path.Combine(CStr(settings("Data Source")), settings("Initial Catalog") & ".db")
            Dim isNew As Boolean = Not File.Exists(dbFile)
            Database = New SqliteConnection("Data Source=" & dbFile)
            Database.Open()
            If isNew Then
                Using schema As New StreamReader(GetType(OleDbConnection).Assembly.GetManifestResourceStream("schema.sql"))
                    SqliteCommands.Create(schema.ReadToEnd(), Database, New List(Of Object)).ExecuteNonQuery()
                End Using
            End If
        End Sub

        Public Sub Close()
            If Database IsNot Nothing Then Database.Close()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Close()
        End Sub
    End Class

    Public Class OleDbCommand
        Implements IDisposable

        ' SQL Server's guarded statement "IF NOT EXISTS (query) statement".
        Private Shared ReadOnly IfNotExists As New Regex("^\s*IF\s+NOT\s+EXISTS\s*\((.*)\)\s*(\w+\s.*)$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        ' INFORMATION_SCHEMA.COLUMNS, answered from SQLite's own table info.
        Private Const SchemaColumns As String = "(SELECT m.name AS TABLE_NAME, p.name AS COLUMN_NAME FROM sqlite_master m, pragma_table_info(m.name) p WHERE m.type = 'table')"

        Public Property Connection As OleDbConnection
        Public Property CommandText As String
        Public ReadOnly Property Parameters As New OleDbParameterCollection

        Public Function ExecuteNonQuery() As Integer
            Dim guarded As Match = IfNotExists.Match(CommandText)
            If Not guarded.Success Then Return Command(CommandText).ExecuteNonQuery()
            Dim query As String = Regex.Replace(guarded.Groups(1).Value, "INFORMATION_SCHEMA\.COLUMNS", SchemaColumns, RegexOptions.IgnoreCase)
            If CLng(Command("SELECT EXISTS (" & query & ")").ExecuteScalar()) = 1 Then Return 0
            Return Command(guarded.Groups(2).Value).ExecuteNonQuery()
        End Function

        Public Function ExecuteScalar() As Object
            Return Command(CommandText).ExecuteScalar()
        End Function

        Public Function ExecuteReader() As OleDbDataReader
            Return New OleDbDataReader(Command(CommandText).ExecuteReader())
        End Function

        Private Function Command(ByVal sql As String) As SqliteCommand
            Return SqliteCommands.Create(sql, Connection.Database, Parameters)
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    ''' <summary>
    ''' Values for the "?" placeholders, bound by position; the names are not used.
    ''' </summary>
    Public Class OleDbParameterCollection
        Inherits List(Of Object)

        Public Sub AddWithValue(ByVal name As String, ByVal value As Object)
            Add(value)
        End Sub
    End Class

    Public Class OleDbDataReader
        Friend ReadOnly Rows As SqliteDataReader

        Friend Sub New(ByVal reader As SqliteDataReader)
            Rows = reader
        End Sub

        Public Function Read() As Boolean
            Return Rows.Read()
        End Function

        Default Public ReadOnly Property Item(ByVal name As String) As Object
            Get
                Return Rows(name)
            End Get
        End Property

        Public Sub Close()
            Rows.Close()
        End Sub
    End Class

    Friend Module SqliteCommands
        Function Create(ByVal sql As String, ByVal database As SqliteConnection, ByVal values As List(Of Object)) As SqliteCommand
            Dim cmd As New SqliteCommand(sql, database)
            For Each value In values
                ' As the real provider does, a parameter left without a value is refused.
                If value Is Nothing Then Throw New InvalidOperationException("Parameter ?_" & (cmd.Parameters.Count + 1) & " has no default value.")
                cmd.Parameters.Add(New SqliteParameter With {.Value = value})
            Next
            Return cmd
        End Function
    End Module

End Namespace
