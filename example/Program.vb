Imports MySql.Data.MySqlClient
Imports RewardModule.RewardPoint
'calls each function of ManageReward once; the connection string is the first argument
Module Program
    Sub Main(ByVal args As String())
        ' The connection string must be the first command-line argument; with no arguments,
        ' args(0) throws IndexOutOfRangeException.
        Dim objCnn As New MySqlConnection(args(0))
        Dim objReward As New ManageReward
        Dim objTable As DataTable
        ' The connection is opened once and passed to every ManageReward call, so all of them run
        ' on it.
        objCnn.Open()
        ' ID 0 adds a new reward. Dates and times are passed as SQL literals with their own
        ' quotes, and NOW() is passed unquoted as an SQL expression.
        Console.WriteLine("AddUpdateReward: " & objReward.AddUpdateReward(0, "Example", "1", "1", "0", "0", 1, 10D, 5D, _
            "'2026-01-01'", "'2026-12-31'", "'08:00'", "'20:00'", "", "", 0, 1, 1, "NOW()", "NOW()", 0, objCnn))
        ' -1 for both ID and Activated lists every reward not marked deleted.
        objTable = objReward.GetRewardInfo(-1, -1, "", objCnn)
        For Each objRow As DataRow In objTable.Rows
            Console.WriteLine("GetRewardInfo: " & objRow("RewardPointID").ToString & " " & objRow("RewardName").ToString & " Activated=" & objRow("Activated").ToString)
        Next
        ' The last row's ID drives the remaining calls; on an empty table the index is -1 and the
        ' indexer throws.
        Dim RewardPointID As Integer = objTable.Rows(objTable.Rows.Count - 1)("RewardPointID")
        Console.WriteLine("ActivateReward: " & objReward.ActivateReward(RewardPointID, 1, objCnn))
        Console.WriteLine("RewardProduct: " & objReward.RewardProduct(0, 0, 0, 0, RewardPointID, objCnn).Rows.Count.ToString & " products")
        Console.WriteLine("DelReward: " & objReward.DelReward(RewardPointID, objCnn))
        objCnn.Close()
    End Sub
End Module
