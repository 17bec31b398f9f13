Imports System.Reflection
Imports CylaDor.My
Imports Mono.Data.Sqlite

''' <summary>
''' One test's folders (src, img, log, db, res), its destination database with the department
''' "Recorder" and a resource path, and the main window's default instance pointed at them.
''' </summary>
Public Class Workspace
    Implements IDisposable

    Public ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "cyladortest-" & Guid.NewGuid().ToString("N"))
    Public ReadOnly Form As frmMain

    Public Sub New()
        For Each name In {"src", "img", "log", "db", "res"}
            Directory.CreateDirectory(Folder(name))
        Next
        MyProject.Forms.frmMain = Nothing
        Form = MyProject.Forms.frmMain
        Form.txtSrcData.Text = Folder("src")
        Form.txtSrcImages.Text = Folder("img")
        Form.txtLog.Text = Folder("log")
        Form.txtDestSql.Text = Folder("db")
        Form.txtDestDatabase.Text = "Recorder"
        Form.LoadDepartments()
        Execute("INSERT INTO Departments (DeptName) VALUES ('Recorder')")
        Execute("INSERT INTO Options (OptionKey, OptionValue) VALUES ('resource_path', ?)", Folder("res"))
        Form.LoadDepartments()
        Form.cboDepartments.SelectedItem = "Recorder"
    End Sub

    Public Function Folder(ByVal name As String) As String
        Return Path.Combine(Root, name)
    End Function

    ''' <summary>Writes a source export, one line a row.</summary>
    Public Sub Source(ByVal fileName As String, ByVal ParamArray lines() As String)
        File.WriteAllLines(Path.Combine(Folder("src"), fileName), lines)
    End Sub

    ''' <summary>Checks the boxes, runs Convert as the window does, and unchecks them.</summary>
    Public Sub Convert(ByVal ParamArray boxes() As CheckBox)
        For Each box In boxes
            box.Checked = True
        Next
        Form.Convert()
        For Each box In boxes
            box.Checked = False
        Next
    End Sub

    Public ReadOnly Property Log As String
        Get
            Return File.ReadAllText(Path.Combine(Folder("log"), "log.txt"))
        End Get
    End Property

    Public Sub Execute(ByVal sql As String, ByVal ParamArray values() As Object)
        Using con As New SqliteConnection("Data Source=" & Path.Combine(Folder("db"), "Recorder.db")), cmd As New SqliteCommand(sql, con)
            con.Open()
            For Each value In values
                cmd.Parameters.Add(New SqliteParameter With {.Value = value})
            Next
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>The rows a query gives, each as its values joined with "|".</summary>
    Public Function Rows(ByVal sql As String) As List(Of String)
        Rows = New List(Of String)
        Using con As New SqliteConnection("Data Source=" & Path.Combine(Folder("db"), "Recorder.db")), cmd As New SqliteCommand(sql, con)
            con.Open()
            Using reader = cmd.ExecuteReader()
                While reader.Read()
                    Rows.Add(String.Join("|", Enumerable.Range(0, reader.FieldCount).Select(Function(i) reader.GetValue(i).ToString())))
                End While
            End Using
        End Using
    End Function

    ''' <summary>Raises one of a control's events, as a user's click or focus change does.</summary>
    Public Shared Sub Raise(ByVal control As Control, ByVal onEvent As String, ByVal e As EventArgs)
        control.GetType().GetMethod(onEvent, BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, {e.GetType()}, Nothing).Invoke(control, {e})
    End Sub

    ''' <summary>
    ''' Runs action while a timer answers each modal window it opens with the button captioned
    ''' buttonText, and gives each window's caption and message.
    ''' </summary>
    Public Function Answer(ByVal action As Action, Optional ByVal buttonText As String = "OK") As List(Of String)
        Dim seen As New List(Of String)
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick, Sub()
                                   Dim window As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f IsNot Form AndAlso f.Visible)
                                   If window Is Nothing Then Return
                                   Dim message As FieldInfo = window.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                                   seen.Add(window.Text & ": " & If(message Is Nothing, String.Empty, message.GetValue(window)))
                                   window.Controls.OfType(Of Button)().First(Function(b) b.Text = buttonText).PerformClick()
                               End Sub
        timer.Start()
        action()
        timer.Dispose()
        Return seen
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(Root, True)
    End Sub
End Class
