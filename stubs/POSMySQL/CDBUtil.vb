'Stand-in for the POS's own database library (POSMySQL), which can't be had:
'only the two members that ManageReward calls, doing their work through MySql.Data.
Imports MySql.Data.MySqlClient
Namespace POSControl
    Public Class CDBUtil

        'returns the rows of the query as a DataTable, on the caller's open connection
        Function List(ByVal strSQL As String, ByVal objCnn As MySqlConnection) As DataTable
            Dim objTable As New DataTable
            Using objAdapter As New MySqlDataAdapter(strSQL, objCnn)
                objAdapter.Fill(objTable)
            End Using
            Return objTable
        End Function

        'executes the statement on the caller's open connection
        Sub sqlExecute(ByVal strSQL As String, ByVal objCnn As MySqlConnection)
            Using objCmd As New MySqlCommand(strSQL, objCnn)
                objCmd.ExecuteNonQuery()
            End Using
        End Sub

    End Class
End Namespace
