' Stand-in for the Access database engine (the Jet/ACE OLE DB provider), which this platform lacks.
' Compiled into each program only when not building on Windows; VB binds these types ahead of
' System.Data's, so the programs' calls stay as they are. The .mdb named by Data Source is a SQLite
' file (made from schema.sql) and the SQL runs in SQLite through Mono.Data.Sqlite.
Imports System.Data.Common
Imports System.IO
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    Public Class OleDbConnectionStringBuilder
        Inherits DbConnectionStringBuilder

        Public Property Provider As String
            Get
                Return CStr(Me("Provider"))
            End Get
            Set(value As String)
                Me("Provider") = value
            End Set
        End Property

        Public Property DataSource As String
            Get
                Return CStr(Me("Data Source"))
            End Get
            Set(value As String)
                Me("Data Source") = value
            End Set
        End Property
    End Class

    Public Class OleDbConnection
        Friend Inner As SqliteConnection

        Public Property ConnectionString As String

        Public Sub New()
        End Sub

        Public Sub New(ByVal connectionString As String)
            Me.ConnectionString = connectionString
        End Sub

        Public ReadOnly Property State As ConnectionState
            Get
                If Inner Is Nothing Then Return ConnectionState.Closed
                Return Inner.State
            End Get
        End Property

        ''' <summary>
        ''' Opens the SQLite file named by Data Source. A missing file fails, as Jet does, and no
        ''' empty database is made.
        ''' </summary>
        Public Sub Open()
            Dim builder As New OleDbConnectionStringBuilder With {.ConnectionString = ConnectionString}
            Dim path As String = builder.DataSource.Replace("\", "/")
            If Not File.Exists(path) Then
                Throw New FileNotFoundException("Could not find file '" & path & "'.", path)
            End If
            SqliteFunction.RegisterFunction(GetType(JetFormat))
            Inner = New SqliteConnection("Data Source=" & path & ";FailIfMissing=True")
            Inner.Open()
        End Sub

        Public Sub Close()
            If Inner IsNot Nothing Then Inner.Close()
        End Sub
    End Class

    Public Class OleDbParameterCollection
        Inherits List(Of Object)

        Public Function AddWithValue(ByVal parameterName As String, ByVal value As Object) As Object
            Add(value)
            Return value
        End Function
    End Class

    Public Class OleDbCommand
        Public Property Connection As OleDbConnection
        Public Property CommandText As String
        Public ReadOnly Property Parameters As New OleDbParameterCollection

        ''' <summary>
        ''' The command in SQLite: Jet's "Delete * from" becomes "Delete from", and the ? marks
        ''' take the parameters in order.
        ''' </summary>
        Friend Function ToSqlite() As SqliteCommand
            If Connection Is Nothing OrElse Connection.State <> ConnectionState.Open Then
                Throw New InvalidOperationException("The connection is not open.")
            End If
            Dim sql As String = Regex.Replace(CommandText, "^\s*Delete\s+\*\s+from", "Delete from", RegexOptions.IgnoreCase)
            Dim cmd As New SqliteCommand(sql, Connection.Inner)
            For Each value As Object In Parameters
                cmd.Parameters.Add(New SqliteParameter With {.Value = value})
            Next
            Return cmd
        End Function

        Public Function ExecuteNonQuery() As Integer
            Return ToSqlite().ExecuteNonQuery()
        End Function

        Public Function ExecuteReader() As OleDbDataReader
            Return New OleDbDataReader(ToSqlite().ExecuteReader())
        End Function
    End Class

    Public Class OleDbDataReader
        Private ReadOnly inner As SqliteDataReader

        Friend Sub New(ByVal reader As SqliteDataReader)
            inner = reader
        End Sub

        Public Function Read() As Boolean
            Return inner.Read()
        End Function

        Default Public ReadOnly Property Item(ByVal name As String) As Object
            Get
                Return inner(name)
            End Get
        End Property

        Public Sub Close()
            inner.Close()
        End Sub
    End Class

    Public Class OleDbDataAdapter
        Private ReadOnly command As OleDbCommand

        Public Sub New(ByVal selectCommand As OleDbCommand)
            command = selectCommand
        End Sub

        Public Function Fill(ByVal table As DataTable) As Integer
            Using reader As SqliteDataReader = command.ToSqlite().ExecuteReader()
                table.Load(reader)
            End Using
            Return table.Rows.Count
        End Function
    End Class

    ''' <summary>
    ''' Jet's Format(value, 'yyyy/MM/dd') on a stored date.
    ''' </summary>
    <SqliteFunction(Name:="Format", Arguments:=2, FuncType:=FunctionType.Scalar)>
    Public Class JetFormat
        Inherits SqliteFunction

        Public Overrides Function Invoke(ByVal args() As Object) As Object
            Dim d As DateTime
            If DateTime.TryParse(Convert.ToString(args(0)), Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, d) Then
                Return d.ToString(CStr(args(1)), Globalization.CultureInfo.InvariantCulture)
            End If
            Return args(0)
        End Function
    End Class
End Namespace
