' Stand-in for OLE DB with the Jet provider (System.Data.OleDb and the Access file), which can't be
' had off Windows. It opens the file that "Data Source=" names as an SQLite database through
' Mono.Data.Sqlite and hands it the program's own SQL. Only the members that frmPrincipal calls.
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    Public Class OleDbConnection
        Public Property ConnectionString As String
        Friend Sqlite As SqliteConnection

        Public Sub Open()
            Dim Cadena As New Common.DbConnectionStringBuilder()
            Cadena.ConnectionString = ConnectionString
            Dim sArchivo As String = CStr(Cadena("Data Source")).Replace("\", IO.Path.DirectorySeparatorChar)
            ' As Jet does, a missing file is an error: FailIfMissing keeps SQLite from creating it.
            Sqlite = New SqliteConnection("Data Source=" & sArchivo & ";FailIfMissing=True")
            Sqlite.Open()
        End Sub

        Public Sub Close()
            Sqlite.Close()
        End Sub
    End Class

    Public Class OleDbCommand
        Public Property Connection As OleDbConnection
        Public Property CommandType As CommandType
        Public Property CommandText As String
        Public ReadOnly Property Parameters As New OleDbParameterCollection

        Public Function ExecuteNonQuery() As Integer
            Using Cmd As SqliteCommand = Connection.Sqlite.CreateCommand()
                Cmd.CommandText = CommandText
                ' OLE DB binds the ? placeholders by position and ignores the parameters' names.
                For Each Valor As Object In Parameters
                    Cmd.Parameters.Add(New SqliteParameter() With {.Value = Valor})
                Next
                Return Cmd.ExecuteNonQuery()
            End Using
        End Function
    End Class

    Public Class OleDbParameterCollection
        Inherits Collections.Generic.List(Of Object)

        Public Sub AddWithValue(ByVal parameterName As String, ByVal value As Object)
            Add(value)
        End Sub
    End Class

End Namespace
