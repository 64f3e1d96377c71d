Imports System.Diagnostics
Imports Mono.Data.Sqlite

''' <summary>
''' One exam system call: a folder with a copy of the program, Csfkeyin.mdb made from schema.sql,
''' a paper made with Crypt.Encrypt and a save folder for the typing files.
''' </summary>
Public Class ExamRun
    Public ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "score-" & Guid.NewGuid().ToString("N"))
    Public ReadOnly Exe As String
    Public ReadOnly Save As String = Path.Combine(Dir, "save")

    Public Sub New(ByVal program As Reflection.Assembly, ByVal paper As String)
        Directory.CreateDirectory(Save)
        Directory.CreateDirectory(Path.Combine(Dir, "paper"))
        Exe = Path.Combine(Dir, Path.GetFileName(program.Location))
        File.Copy(program.Location, Exe)
        MakeDb(Path.Combine(Dir, "Csfkeyin.mdb"))
        Dim crypt As Object = program.CreateInstance(program.GetName().Name & ".Crypt")
        File.WriteAllText(Path.Combine(Dir, "paper", "P001.lib"), crypt.Encrypt(paper.Replace(vbLf, vbCrLf)))
    End Sub

    Public Shared Sub MakeDb(ByVal file As String)
        Query(file, IO.File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "schema.sql")))
    End Sub

    ''' <summary>Runs the program with the 15-field argument; fields 4 (WindowMode) and 9 (TestNo) vary.</summary>
    Public Sub Start(ByVal windowMode As String, ByVal testNo As String, Optional ByVal userId As String = "S001", Optional ByVal times As String = "120,120")
        Dim arg As String = String.Join(",", "01", "E001", "P001", "1.0", windowMode, userId, "Amy", "A", "05", testNo, times, "5", Path.Combine(Dir, "paper"), Save)
        Dim info As New ProcessStartInfo("mono", """" & Exe & """ " & arg) With {.UseShellExecute = False, .RedirectStandardOutput = True}
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        Using proc As Process = Process.Start(info)
            proc.StandardOutput.ReadToEndAsync()
            If Not proc.WaitForExit(60000) Then
                proc.Kill()
                Assert.True(False, "the program did not end (a message box?)")
            End If
        End Using
    End Sub

    Public Sub Typed(ByVal name As String, ByVal text As String)
        File.WriteAllText(Path.Combine(Save, name), text.Replace(vbLf, vbCrLf))
    End Sub

    ''' <summary>The .scr report, its lines ended by vbLf with no trailing spaces.</summary>
    Public Function Report(ByVal name As String) As String
        Return String.Join(vbLf, File.ReadAllLines(Path.Combine(Save, name & ".scr")).Select(Function(l) l.TrimEnd()))
    End Function

    ''' <summary>The rows of a query on a database file, each row its fields joined by "|".</summary>
    Public Shared Function Query(ByVal file As String, ByVal sql As String) As List(Of String)
        Dim rows As New List(Of String)
        Using conn As New SqliteConnection("Data Source=" & file)
            conn.Open()
            Using reader As SqliteDataReader = New SqliteCommand(sql, conn).ExecuteReader()
                While reader.Read()
                    Dim fields(reader.FieldCount - 1) As Object
                    reader.GetValues(fields)
                    rows.Add(String.Join("|", fields))
                End While
            End Using
        End Using
        Return rows
    End Function

    Public Function Db(ByVal sql As String) As List(Of String)
        Return Query(Path.Combine(Dir, "Csfkeyin.mdb"), sql)
    End Function
End Class
