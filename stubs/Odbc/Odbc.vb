' Stand-in for System.Data.Odbc with the Microsoft text driver, through which the program reads
' the recorder's legacy exports. That driver is not on these machines, so this does its work for
' the members the program calls: the table after FROM is a file in the dbq folder, matched
' without regard to case; its format comes from the folder's Schema.ini section for that file
' (Format, ColNameHeader, ColN=Name Type), else comma-delimited, double-quoted text with the column
' names in the first row; an empty field is NULL, and a column with no declared type is a number
' when every value in it is one. The file is loaded into an in-memory SQLite table
' (Mono.Data.Sqlite), where the statement runs, TOP n becoming LIMIT n. It is compiled into the
' program only when it is not built on Windows.
Imports System.Data.Common
Imports System.Data.OleDb
Imports System.IO
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace Global.System.Data.Odbc

    Public Class OdbcConnection
        Implements IDisposable

        Public Property ConnectionString As String
        Friend Database As SqliteConnection
        Private mFolder As String
        Private mLoaded As HashSet(Of String)

        Public Sub Open()
            Dim settings As New DbConnectionStringBuilder(True) With {.ConnectionString = ConnectionString}
            mFolder = CStr(settings("dbq")).Replace("\"c, "/"c)
            mLoaded = New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            Database = New SqliteConnection("Data Source=:memory:")
            Database.Open()
        End Sub

        Public Sub Close()
            If Database IsNot Nothing Then Database.Close()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Close()
        End Sub

        ''' <summary>
        ''' Loads the file named table into a table of that name, once a connection.
        ''' </summary>
        Friend Sub Load(ByVal table As String)
            If mLoaded.Contains(table) Then Return
            Dim textFile As String = FindFile(table)
            If textFile Is Nothing Then Throw New FileNotFoundException("The text driver could not find the file '" & table & "'.", table)

            Dim delimiter As String = ","
            Dim header As Boolean = True
            Dim names As New List(Of String)
            Dim declared As New List(Of String)
            For Each line In SchemaSection(Path.GetFileName(textFile))
                Dim key As String = line.Substring(0, line.IndexOf("="c)).Trim()
                Dim value As String = line.Substring(line.IndexOf("="c) + 1).Trim()
                Dim column As Match = Regex.Match(value, "^""?(.+?)""?\s+(\w+)")
                If key.Equals("Format", StringComparison.OrdinalIgnoreCase) Then
                    If value.Equals("TabDelimited", StringComparison.OrdinalIgnoreCase) Then delimiter = vbTab
                    If value.StartsWith("Delimited(", StringComparison.OrdinalIgnoreCase) Then delimiter = value.Substring(10, 1)
                ElseIf key.Equals("ColNameHeader", StringComparison.OrdinalIgnoreCase) Then
                    header = value.Equals("True", StringComparison.OrdinalIgnoreCase)
                ElseIf Regex.IsMatch(key, "^Col\d+$", RegexOptions.IgnoreCase) AndAlso column.Success Then
                    names.Add(column.Groups(1).Value)
                    declared.Add(column.Groups(2).Value)
                End If
            Next

            Dim rows As New List(Of String())
            Using parser As New FileIO.TextFieldParser(textFile)
                parser.SetDelimiters(delimiter)
                parser.HasFieldsEnclosedInQuotes = True
                parser.TrimWhiteSpace = False
                If header AndAlso Not parser.EndOfData Then
                    Dim headings As String() = parser.ReadFields()
                    If names.Count = 0 Then names.AddRange(headings)
                End If
                While Not parser.EndOfData
                    rows.Add(parser.ReadFields())
                End While
            End Using

            ' A column is INTEGER or REAL when every value in it is such a number, else TEXT.
            Dim types(names.Count - 1) As String
            For i As Integer = 0 To names.Count - 1
                Dim col As Integer = i
                Dim values = rows.Select(Function(r) If(col < r.Length, r(col).Trim(), String.Empty)).Where(Function(v) v <> String.Empty).ToList()
                types(i) = "TEXT"
                If i < declared.Count AndAlso declared(i).Equals("Text", StringComparison.OrdinalIgnoreCase) OrElse values.Count = 0 Then Continue For
                If values.All(Function(v) Regex.IsMatch(v, "^[+-]?\d{1,18}$")) Then
                    types(i) = "INTEGER"
                ElseIf values.All(Function(v) Regex.IsMatch(v, "^[+-]?(\d+\.?\d*|\.\d+)$")) Then
                    types(i) = "REAL"
                End If
            Next

            Dim quoted As Func(Of String, String) = Function(name) """" & name.Replace("""", """""") & """"
            Dim create As String = "CREATE TABLE " & quoted(table) & " (" & String.Join(", ", names.Select(Function(n, i) quoted(n) & " " & types(i))) & ")"
            Dim insert As String = "INSERT INTO " & quoted(table) & " VALUES (" & String.Join(", ", names.Select(Function(n) "?")) & ")"
            Using transaction = Database.BeginTransaction()
                SqliteCommands.Create(create, Database, New List(Of Object)).ExecuteNonQuery()
                For Each row In rows
                    Dim values As New List(Of Object)
                    For i As Integer = 0 To names.Count - 1
                        Dim text As String = If(i < row.Length, row(i), String.Empty)
                        If text.Trim() = String.Empty Then
                            values.Add(DBNull.Value)
                        ElseIf types(i) = "TEXT" Then
                            values.Add(text)
                        Else
                            values.Add(Decimal.Parse(text.Trim(), Globalization.CultureInfo.InvariantCulture))
                        End If
                    Next
                    SqliteCommands.Create(insert, Database, values).ExecuteNonQuery()
                Next
                transaction.Commit()
            End Using
            mLoaded.Add(table)
        End Sub

        Private Function FindFile(ByVal name As String) As String
            Return Directory.GetFiles(mFolder).FirstOrDefault(Function(f) Path.GetFileName(f).Equals(name, StringComparison.OrdinalIgnoreCase))
        End Function

        ''' <summary>
        ''' The key=value lines of Schema.ini's section for one file; none when there is no such section.
        ''' </summary>
        Private Function SchemaSection(ByVal fileName As String) As IEnumerable(Of String)
            Dim schema As String = FindFile("Schema.ini")
            If schema Is Nothing Then Return New String() {}
            Return File.ReadAllLines(schema).
                SkipWhile(Function(l) Not l.Trim().Equals("[" & fileName & "]", StringComparison.OrdinalIgnoreCase)).Skip(1).
                TakeWhile(Function(l) Not l.TrimStart().StartsWith("[")).
                Where(Function(l) l.Contains("="))
        End Function
    End Class

    Public Class OdbcCommand
        Implements IDisposable

        Private Shared ReadOnly TopClause As New Regex("^(\s*SELECT\s+(?:DISTINCT\s+)?)TOP\s+(\d+)\s+", RegexOptions.IgnoreCase)
        Private Shared ReadOnly FromClause As New Regex("\bFROM\s+(\[[^\]]+\]|[^\s\[\]]+)", RegexOptions.IgnoreCase)

        Public Property Connection As OdbcConnection
        Public Property CommandText As String
        Public ReadOnly Property Parameters As New OleDbParameterCollection

        Public Function ExecuteReader() As OdbcDataReader
            Dim sql As String = CommandText
            Dim limit As String = String.Empty
            Dim top As Match = TopClause.Match(sql)
            If top.Success Then
                sql = TopClause.Replace(sql, "$1")
                limit = " LIMIT " & top.Groups(2).Value
            End If
            Dim table As String = FromClause.Match(sql).Groups(1).Value.Trim("["c, "]"c)
            Connection.Load(table)
            sql = FromClause.Replace(sql, Function(m) "FROM """ & table & """", 1) & limit
            Return New OdbcDataReader(SqliteCommands.Create(sql, Connection.Database, Parameters).ExecuteReader())
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    ''' <summary>
    ''' Reads rows as the destination's reader does.
    ''' </summary>
    Public Class OdbcDataReader
        Inherits OleDbDataReader

        Friend Sub New(ByVal reader As SqliteDataReader)
            MyBase.New(reader)
        End Sub
    End Class

    Public Class OdbcDataAdapter
        Public Property SelectCommand As OdbcCommand

        Public Function Fill(ByVal table As DataTable) As Integer
            Dim reader As OdbcDataReader = SelectCommand.ExecuteReader()
            table.Load(reader.Rows)
            reader.Close()
            Return table.Rows.Count
        End Function
    End Class

End Namespace
