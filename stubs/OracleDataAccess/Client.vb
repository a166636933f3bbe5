' Stand-in for Oracle.DataAccess.Client (ODP.NET): no Oracle server is to be had, so the connection opens the MariaDB server at the data source's HOST and PORT, with its SERVICE_NAME as database, and runs the same SQL there.
Imports System.Text.RegularExpressions
Imports MySql.Data.MySqlClient

Namespace Oracle.DataAccess.Client

    Public Class OracleConnection
        Implements IDisposable

        Friend ReadOnly Inner As New MySqlConnection

        Public Property ConnectionString As String

        Private Function Part(name As String) As String
            Dim m As Match = Regex.Match(ConnectionString, "\b" & name & "\s*=\s*([^);]*)", RegexOptions.IgnoreCase)
            Return m.Groups(1).Value.Trim()
        End Function

        Public Sub Open()
            Inner.ConnectionString = "Server=" & Part("HOST") & ";Port=" & Part("PORT") & ";Database=" & Part("SERVICE_NAME") &
                ";User Id=" & Part("User Id") & ";Password=" & Part("Password") & ";"
            Inner.Open()
        End Sub

        Public Sub Close()
            Inner.Close()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Inner.Dispose()
        End Sub
    End Class

    Public Class OracleCommand
        Public Property Connection As OracleConnection
        Public Property CommandText As String
        Public Property CommandType As CommandType = CommandType.Text
    End Class

    Public Class OracleDataAdapter
        Public Property SelectCommand As OracleCommand

        Public Function Fill(dataSet As DataSet) As Integer
            Dim command As New MySqlCommand(SelectCommand.CommandText, SelectCommand.Connection.Inner)
            command.CommandType = SelectCommand.CommandType
            Return New MySqlDataAdapter(command).Fill(dataSet)
        End Function
    End Class

End Namespace
