Imports MySql.Data.MySqlClient
Imports RewardModule.RewardPoint
'runs ManageReward against the server of db/start.sh, or the one that REWARD_DB names
Public Class ManageRewardTests
    Implements IDisposable

    ''' <summary>
    ''' REWARD_DB wins when it is set. Otherwise If() falls back to the local server on port 3307.
    ''' Each test instance owns its own connection.
    ''' </summary>
    Dim objCnn As New MySqlConnection(If(Environment.GetEnvironmentVariable("REWARD_DB"), _
        "Server=127.0.0.1;Port=3307;Database=rewardpoint;Uid=reward;Pwd=reward"))
    Dim objReward As New ManageReward

    ''' <summary>
    ''' xUnit creates a new instance for each Fact, so every test opens its own connection here and
    ''' Dispose closes it.
    ''' </summary>
    Sub New()
        objCnn.Open()
    End Sub

    Sub Dispose() Implements IDisposable.Dispose
        objCnn.Close()
    End Sub

    Private Function Scalar(ByVal strSQL As String) As Object
        ' ExecuteScalar returns the first column of the first row, or Nothing when the statement
        ' returns no rows, so this serves queries, INSERTs and UPDATEs alike.
        Return New MySqlCommand(strSQL, objCnn).ExecuteScalar()
    End Function

    ''' <summary>
    ''' LAST_INSERT_ID is kept per connection, so it must be read on objCnn straight after the
    ''' INSERT. The Object result is converted implicitly to Integer.
    ''' </summary>
    Private Function Insert(ByVal strSQL As String) As Integer
        Scalar(strSQL)
        Return Scalar("SELECT LAST_INSERT_ID()")
    End Function

    ''' <summary>
    ''' Every other argument is fixed. A nonzero RewardPointID updates that row, and CalculateType
    ''' lets a test inject a value that makes the SQL fail.
    ''' </summary>
    Private Function Save(ByVal RewardPointID As Integer, ByVal RewardName As String, ByVal RewardType As String, _
    Optional ByVal Activated As Integer = 0, Optional ByVal WeeklyString As String = "", Optional ByVal CalculateType As String = "1") As String
        Return objReward.AddUpdateReward(RewardPointID, RewardName, RewardType, CalculateType, "0", "0", 2, 10.5D, 3D, "'2026-01-01'", _
            "'2026-12-31'", "'08:00'", "'20:00'", WeeklyString, "", Activated, 1, 1, "NOW()", "NOW()", 0, objCnn)
    End Function

    ''' <summary>
    ''' The reward's insert must be the last insert on this connection for LAST_INSERT_ID to return
    ''' its ID.
    ''' </summary>
    Private Function Add(ByVal RewardName As String, Optional ByVal Activated As Integer = 0, Optional ByVal WeeklyString As String = "") As Integer
        Assert.Equal("Success", Save(0, RewardName, "1", Activated, WeeklyString))
        Return Scalar("SELECT LAST_INSERT_ID()")
    End Function

    Private Function Ids(ByVal objTable As DataTable, Optional ByVal strColumn As String = "RewardPointID") As List(Of Integer)
        ' Rows keep the table's order, so comparing against an array also checks the order of the
        ' rows.
        Return objTable.Rows.Cast(Of DataRow).Select(Function(r) CInt(r(strColumn))).ToList()
    End Function

    <Fact>
    Sub GetRewardInfo_FiltersByIdAndActivated_LeavesOutDeleted()
        Dim idOn As Integer = Add("On", 1)
        Dim idOff As Integer = Add("Off", 0)
        Dim idGone As Integer = Add("Gone", 1)
        ' The row is marked deleted in SQL directly, so this test does not depend on DelReward.
        Scalar("UPDATE RewardPoint SET Deleted=1 WHERE RewardPointID=" & idGone)

        ' The ID filter alone returns idOff. Adding Activated=1 returns nothing, because idOff was
        ' added with Activated 0, which shows the two filters combine.
        Assert.Equal({idOff}, Ids(objReward.GetRewardInfo(idOff, -1, "", objCnn)))
        Assert.Empty(objReward.GetRewardInfo(idOff, 1, "", objCnn).Rows)
        ' Rows left by earlier tests share the database, so membership is checked rather than
        ' equality.
        Dim lstAll As List(Of Integer) = Ids(objReward.GetRewardInfo(-1, -1, "", objCnn))
        Assert.Contains(idOn, lstAll) : Assert.Contains(idOff, lstAll) : Assert.DoesNotContain(idGone, lstAll)
        Dim lstOn As List(Of Integer) = Ids(objReward.GetRewardInfo(-1, 1, "", objCnn))
        Assert.Contains(idOn, lstOn) : Assert.DoesNotContain(idOff, lstOn) : Assert.DoesNotContain(idGone, lstOn)
    End Sub

    <Fact>
    Sub ActivateReward_SetsActivated()
        Dim id As Integer = Add("Activate")
        Assert.Equal("Success", objReward.ActivateReward(id, 1, objCnn))
        Assert.Equal(1, CInt(Scalar("SELECT Activated FROM RewardPoint WHERE RewardPointID=" & id)))
    End Sub

    <Fact>
    Sub DelReward_SetsDeleted()
        Dim id As Integer = Add("Delete")
        Assert.Equal("Success", objReward.DelReward(id, objCnn))
        Assert.Equal(1, CInt(Scalar("SELECT Deleted FROM RewardPoint WHERE RewardPointID=" & id)))
        ' A deleted row stays hidden even when asked for by its ID.
        Assert.Empty(objReward.GetRewardInfo(id, -1, "", objCnn).Rows)
    End Sub

    <Fact>
    Sub ActivateAndDelReward_ReturnTheExceptionText_WhenTheyFail()
        ' With the connection closed, each call is expected to return text naming the exception
        ' instead of throwing.
        objCnn.Close()
        Assert.Contains("InvalidOperationException", objReward.ActivateReward(1, 1, objCnn))
        Assert.Contains("InvalidOperationException", objReward.DelReward(1, objCnn))
        objCnn.Open()
    End Sub

    <Fact>
    Sub AddUpdateReward_AddsAndUpdates_NameAsGiven_EmptyStringsAsNull()
        ' An apostrophe and a backslash are both special in MySQL string literals, and the name
        ' must come back unchanged.
        Dim id As Integer = Add("It's C:\Rewards", 0, "1010100")
        Dim objRow As DataRow = objReward.GetRewardInfo(id, -1, "", objCnn).Rows(0)
        Assert.Equal("It's C:\Rewards", CStr(objRow("RewardName")))
        Assert.Equal("1010100", CStr(objRow("WeeklyString")))
        ' An empty string is expected to be stored as NULL.
        Assert.Equal(DBNull.Value, objRow("MonthlyString"))
        Assert.Equal(10.5D, CDec(objRow("PriceAmount")))

        ' The nonzero ID makes this an update. A single space in WeeklyString is expected to
        ' become NULL as well.
        Assert.Equal("Success", Save(id, "Renamed", "1", 1, " "))
        objRow = objReward.GetRewardInfo(id, -1, "", objCnn).Rows(0)
        Assert.Equal("Renamed", CStr(objRow("RewardName")))
        Assert.Equal(1, CInt(objRow("Activated")))
        Assert.Equal(DBNull.Value, objRow("WeeklyString"))
    End Sub

    <Fact>
    Sub AddUpdateReward_DeletesRewardProducts_OnlyWhenRewardTypeChanges()
        Dim id As Integer = Add("Type")
        Dim strCount As String = "SELECT COUNT(*) FROM RewardProducts WHERE RewardPointID=" & id
        ' The values fill the columns in table order: RewardPointID, ProductID, points.
        Scalar("INSERT INTO RewardProducts VALUES (" & id & ",1,5),(" & id & ",2,5)")
        Assert.Equal("Success", Save(id, "Type", "1"))
        Assert.Equal(2, CInt(Scalar(strCount)))
        ' Saving again with the same type "1" keeps both rows; only changing the type to "2"
        ' removes them.
        Assert.Equal("Success", Save(id, "Type", "2"))
        Assert.Equal(0, CInt(Scalar(strCount)))
    End Sub

    <Fact>
    Sub AddUpdateReward_ReturnsTheSql_WhenItFails()
        Dim strResult As String = Save(0, "Bad", "1", 0, "", "NoSuchColumn")
        Assert.StartsWith("INSERT INTO RewardPoint", strResult)
        Assert.Contains("NoSuchColumn", strResult)
    End Sub

    <Fact>
    Sub RewardProduct_FiltersTheTree_AndJoinsTheGivenRewardsPoints()
        ' Group codes and department order are reversed against ID order. idProduct1 gets the
        ' lower ID but sits in the group with code '2', so the expected order {idProduct2,
        ' idProduct1} follows codes, not IDs.
        Dim idLevel As Integer = Insert("INSERT INTO ProductLevel () VALUES ()")
        Dim idGroup1 As Integer = Insert("INSERT INTO ProductGroup (ProductLevelID,ProductGroupCode) VALUES (" & idLevel & ",'2')")
        Dim idGroup2 As Integer = Insert("INSERT INTO ProductGroup (ProductLevelID,ProductGroupCode) VALUES (" & idLevel & ",'1')")
        Dim idDept2 As Integer = Insert("INSERT INTO ProductDept (ProductGroupID,ProductDeptCode) VALUES (" & idGroup2 & ",'1')")
        Dim idDept1 As Integer = Insert("INSERT INTO ProductDept (ProductGroupID,ProductDeptCode) VALUES (" & idGroup1 & ",'1')")
        Dim idProduct1 As Integer = Insert("INSERT INTO Products (ProductDeptID,ProductCode) VALUES (" & idDept1 & ",'1')")
        Dim idProduct2 As Integer = Insert("INSERT INTO Products (ProductDeptID,ProductCode) VALUES (" & idDept2 & ",'1')")
        ' One product has ProductSet 2 and the other has Deleted 1. Neither appears in the
        ' expected level result.
        Scalar("INSERT INTO Products (ProductDeptID,ProductCode,ProductSet,Deleted) VALUES (" & idDept1 & ",'2',2,0),(" & idDept1 & ",'3',0,1)")
        Dim idOtherLevel As Integer = Insert("INSERT INTO ProductLevel () VALUES ()")
        Dim idOtherGroup As Integer = Insert("INSERT INTO ProductGroup (ProductLevelID,ProductGroupCode) VALUES (" & idOtherLevel & ",'1')")
        Dim idOtherDept As Integer = Insert("INSERT INTO ProductDept (ProductGroupID,ProductDeptCode) VALUES (" & idOtherGroup & ",'1')")
        Dim idOtherProduct As Integer = Insert("INSERT INTO Products (ProductDeptID,ProductCode) VALUES (" & idOtherDept & ",'1')")
        Dim idReward As Integer = Add("Products"), idOtherReward As Integer = Add("Other products")
        ' idProduct1 carries 5 points for idReward and 7 for idOtherReward; only the 5 should be
        ' joined.
        Scalar("INSERT INTO RewardProducts VALUES (" & idReward & "," & idProduct1 & ",5),(" & idOtherReward & "," & idProduct1 & ",7)")
        'the scratch table of another terminal's RewardProduct, filled and not yet read
        Scalar("CREATE OR REPLACE TABLE rewardproducts_temp SELECT ProductID,ProductPoints AS DiscountAmount FROM RewardProducts WHERE RewardPointID=" & idOtherReward)

        Dim objTable As DataTable = objReward.RewardProduct(idLevel, 0, 0, 0, idReward, objCnn)
        Assert.Equal({idProduct2, idProduct1}, Ids(objTable, "ProductID"))
        ' idProduct2 has no RewardProducts row for idReward, so it still appears, but with a NULL
        ' amount.
        Assert.Equal(DBNull.Value, objTable.Rows(0)("DiscountAmount"))
        Assert.Equal(5D, CDec(objTable.Rows(1)("DiscountAmount")))
        Assert.Equal({idOtherProduct}, Ids(objReward.RewardProduct(idOtherLevel, 0, 0, 0, idReward, objCnn), "ProductID"))
        ' Each remaining filter is used alone: a group, a department, then a single product.
        Assert.Equal({idProduct1}, Ids(objReward.RewardProduct(0, idGroup1, 0, 0, idReward, objCnn), "ProductID"))
        Assert.Equal({idProduct2}, Ids(objReward.RewardProduct(0, 0, idDept2, 0, idReward, objCnn), "ProductID"))
        Assert.Equal({idProduct1}, Ids(objReward.RewardProduct(0, 0, 0, idProduct1, idReward, objCnn), "ProductID"))
        ' After every call, the table created beforehand still holds 7, so RewardProduct is
        ' expected to leave another terminal's table untouched.
        Assert.Equal(7D, CDec(Scalar("SELECT DiscountAmount FROM rewardproducts_temp")))
    End Sub

End Class
