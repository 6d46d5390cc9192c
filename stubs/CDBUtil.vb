Option Strict On
Option Explicit On

Namespace POSMySQL.POSControl

    ''' <summary>
    ''' Stand-in for the shop's database utility: connects with the one account that stubs/pos.sql
    ''' creates, and runs the other stand-ins' SQL with its values as parameters @p0, @p1, ...
    ''' </summary>
    Public Class CDBUtil

        ''' <summary>
        ''' Opens and returns a connection; throws when the server or the database can't be reached.
        ''' </summary>
        Public Function EstablishConnection(ByVal sIPAddress As String, ByVal sDBName As String) As MySqlConnection
            Dim conn As New MySqlConnection("Server=" & sIPAddress & ";Database=" & sDBName & ";Uid=posuser;Pwd=pospass;SslMode=None;CharSet=utf8mb4")
            conn.Open()
            Return conn
        End Function

        ''' <summary>
        ''' Runs the SQL, an INSERT too, and returns the rows it selects.
        ''' </summary>
        Public Function List(ByVal sSQL As String, ByVal conn As MySqlConnection, ByVal ParamArray aValues() As Object) As DataTable
            Dim dtResult As New DataTable
            Using adapter As New MySqlDataAdapter(sSQL, conn)
                For i As Integer = 0 To aValues.Length - 1
                    adapter.SelectCommand.Parameters.AddWithValue("@p" & i, aValues(i))
                Next
                adapter.Fill(dtResult)
            End Using
            Return dtResult
        End Function
    End Class
End Namespace
