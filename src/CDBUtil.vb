Namespace POSMySQL.POSControl
    Public Class CDBUtil
        ' Opens a connection to the database that Web.config's connection string "POSMySQL" names.
        Public Function EstablishConnection() As MySqlConnection
            Dim cnn As New MySqlConnection(Configuration.ConfigurationManager.ConnectionStrings("POSMySQL").ConnectionString)
            cnn.Open()
            Return cnn
        End Function

        ' Runs a query whose values stand as @p0, @p1, ... in the order given.
        Public Function List(ByVal sql As String, ByVal cnn As MySqlConnection, ByVal ParamArray values() As Object) As DataTable
            Dim cmd As New MySqlCommand(sql, cnn)
            For i As Integer = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, values(i))
            Next
            Dim dt As New DataTable
            Using adapter As New MySqlDataAdapter(cmd)
                adapter.Fill(dt)
            End Using
            Return dt
        End Function
    End Class
End Namespace
