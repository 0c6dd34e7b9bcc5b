Option Strict Off
Option Explicit On

Imports MySql.Data.MySqlClient
Public Class ManageReward

    Dim objDB As New POSMySQL.POSControl.CDBUtil

    'QUAVORIA#Comment Section Start
    'QUAVORIA#Section Name: Function GetRewardInfo
    'QUAVORIA#Description: Gets the set of Reward Point that meets the passed parameters
    'QUAVORIA#Arguments(data type:length): 
    'QUAVORIA*   RewardPointID(Integer) -Reward Point ID of the Reward Point to retrieve; pass a negative value to retrieve all Reward Point
    'QUAVORIA*   Activated(Integer) -Activated of the Reward Point to retrieve; pass a negative value to ignore
    'QUAVORIA*   StringParam(String) -not used
    'QUAVORIA*   objCnn(MySqlConnection) -database connection
    'QUAVORIA#Returns(data type:length): return the DataTable of the set of Reward Point
    'QUAVORIA#Called By: GUI FORM
    'QUAVORIA#Sample Use:
    '-----------------------------------------------------------------------
    'QUAVORIA#Comment Section End
    Function GetRewardInfo(ByVal RewardPointID As Integer, ByVal Activated As Integer, _
    ByVal StringParam As String, ByVal objCnn As MySqlConnection) As DataTable
        Dim strFilt As String = ""
        Dim strOrder As String = " RewardPointID"
        Dim strSQL As String

        If IsNumeric(RewardPointID) And RewardPointID >= 0 Then
            strFilt = strFilt & " AND RewardPointID=" & RewardPointID.ToString
        End If
        If IsNumeric(Activated) And Activated >= 0 Then
            strFilt = strFilt & " AND Activated=" & Activated.ToString
        End If
        strSQL = "SELECT * FROM RewardPoint WHERE Deleted=0" & strFilt & " ORDER BY " & strOrder
        Return objDB.List(strSQL, objCnn)

    End Function

    'QUAVORIA#Comment Section Start
    'QUAVORIA#Section Name: Function ActivateReward
    'QUAVORIA#Description: Activate Reward
    'QUAVORIA#Arguments(data type:length): 
    'QUAVORIA*   RewardPointID(Integer) -Reward Point ID of the Reward Point to activate
    'QUAVORIA*   Activation(Integer) -Activation of the Reward Point to activate
    'QUAVORIA*   objCnn(MySqlConnection) -database connection
    'QUAVORIA#Returns(data type:length): return "Success" if success, the exception text if failed
    'QUAVORIA#Called By: GUI FORM
    'QUAVORIA#Sample Use:
    '-----------------------------------------------------------------------
    'QUAVORIA#Comment Section End
    Function ActivateReward(ByVal RewardPointID As Integer, ByVal Activation As Integer, _
    ByVal objCnn As MySqlConnection) As String

        Dim strSQL As String
        strSQL = "UPDATE RewardPoint SET Activated=" & Activation.ToString & _
            " WHERE RewardPointID=" & RewardPointID.ToString
        Try
            objDB.sqlExecute(strSQL, objCnn)
            Return "Success"
        Catch ex As Exception
            Return (ex.ToString)
        End Try

    End Function

    'QUAVORIA#Comment Section Start
    'QUAVORIA#Section Name: Function DelReward
    'QUAVORIA#Description: Delete reward point details (actually just set the Deleted flag in database)
    'QUAVORIA#Arguments(data type:length): 
    'QUAVORIA*   RewardPointID(Integer) -Reward Point ID of the Reward Point to delete
    'QUAVORIA*   objCnn(MySqlConnection) -database connection
    'QUAVORIA#Returns(data type:length): return "Success" if success, the exception text if failed
    'QUAVORIA#Called By: GUI FORM
    'QUAVORIA#Sample Use:
    '-----------------------------------------------------------------------
    'QUAVORIA#Comment Section End
    Function DelReward(ByVal RewardPointID As Integer, _
    ByVal objCnn As MySqlConnection) As String

        Dim strSQL As String
        strSQL = "UPDATE RewardPoint SET Deleted=1 WHERE RewardPointID=" & RewardPointID.ToString
        Try
            objDB.sqlExecute(strSQL, objCnn)
            Return "Success"
        Catch ex As Exception
            Return (ex.ToString)
        End Try

    End Function

    'QUAVORIA#Comment Section Start
    'QUAVORIA#Section Name: Function AddUpdateReward
    'QUAVORIA#Description: Add new reward point or update the details of the reward point
    'QUAVORIA#Arguments(data type:length): 
    'QUAVORIA*   RewardPointID(Integer) -Reward Point ID of the Reward Point to add/update
    'QUAVORIA*   RewardName(String) -
    'QUAVORIA*   RewardType(String) -
    'QUAVORIA*   CalculateType(String) -
    'QUAVORIA*   EveryNType (String) -
    'QUAVORIA*   EveryNSame (String) -
    'QUAVORIA*   ProductAmount (Integer) -
    'QUAVORIA*   PriceAmount (Decimal) -
    'QUAVORIA*   RewardPoint(decimal) -  
    'QUAVORIA*   RewardFromDate(String) - 
    'QUAVORIA*   RewardToDate(String) -     
    'QUAVORIA*   RewardFromTime(String) -
    'QUAVORIA*   RewardToTime(String) -  
    'QUAVORIA*   WeeklyString(String) -
    'QUAVORIA*   MonthlyString(String) -
    'QUAVORIA*   Activated(Integer) -  
    'QUAVORIA*   InputBy(Integer) -
    'QUAVORIA*   UpdateBy(Integer) -
    'QUAVORIA*   InsertDate(String) - 
    'QUAVORIA*   UpdateDate(String) -
    'QUAVORIA*   AutoExec(Integer) - 
    'QUAVORIA*   objCnn(MySqlConnection) -database connection
    'QUAVORIA#Returns(data type:length): return the success message if success, the SQL statement in string if failed.
    'QUAVORIA#Called By: GUI FORM
    'QUAVORIA#Sample Use:
    '-----------------------------------------------------------------------
    'QUAVORIA#Comment Section End
    Function AddUpdateReward(ByVal RewardPointID As Integer, ByVal RewardName As String, _
    ByVal RewardType As String, ByVal CalculateType As String, ByVal EveryNType As String, _
    ByVal EveryNSame As String, ByVal ProductAmount As Integer, ByVal PriceAmount As Decimal, _
    ByVal RewardPoint As Decimal, ByVal RewardFromDate As String, ByVal RewardToDate As String, _
    ByVal RewardFromTime As String, ByVal RewardToTime As String, ByVal WeeklyString As String, _
    ByVal MonthlyString As String, ByVal Activated As Integer, ByVal InputBy As Integer, _
    ByVal UpdateBy As Integer, ByVal InsertDate As String, ByVal UpdateDate As String, _
    ByVal AutoExec As Integer, ByVal objCnn As MySqlConnection) As String
        Dim strSQL As String
        Dim strSQL2 As String = ""
        Dim sWeekly As String = "NULL"
        Dim sMonthly As String = "NULL"
        Dim objRewardPoint As DataTable
        Dim ex As Exception

        If Trim(WeeklyString) <> "" Then
            sWeekly = "'" & EscapeSql(WeeklyString) & "'"
        End If

        If Trim(MonthlyString) <> "" Then
            sMonthly = "'" & EscapeSql(MonthlyString) & "'"
        End If

        If RewardPointID = 0 Then
            'add mode
            strSQL = "INSERT INTO RewardPoint (RewardName,RewardType,CalculateType,EveryNType,EveryNSame,ProductAmount,PriceAmount,RewardPoint," & _
                "RewardFromDate,RewardToDate,RewardFromTime,RewardToTime,WeeklyString,MonthlyString,Activated,InputBy,UpdateBy,InsertDate,UpdateDate,AutoExec) " & _
                "values ('" & EscapeSql(RewardName) & "'," & RewardType & "," & CalculateType & "," & EveryNType & "," & EveryNSame & "," & ProductAmount.ToString & "," & PriceAmount.ToString & "," & RewardPoint.ToString & "," & _
                RewardFromDate & "," & RewardToDate & "," & RewardFromTime & "," & RewardToTime & "," & sWeekly & "," & sMonthly & "," & Activated.ToString & "," & InputBy.ToString & "," & UpdateBy.ToString & "," & InsertDate & "," & UpdateDate & "," & AutoExec.ToString & ")"
        Else
            'update mode
            strSQL = "UPDATE RewardPoint SET RewardName='" & EscapeSql(RewardName) & "',RewardFromDate=" & RewardFromDate & _
            ",RewardToDate=" & RewardToDate & ",RewardFromTime=" & RewardFromTime & ",RewardToTime=" & RewardToTime & _
            ",WeeklyString=" & sWeekly & ",MonthlyString=" & sMonthly & _
            ",Activated=" & Activated.ToString & ",UpdateBy=" & UpdateBy.ToString & ",UpdateDate=" & UpdateDate & _
            ",RewardType=" & RewardType & ",CalculateType=" & CalculateType & ",EveryNType=" & EveryNType & _
            ",EveryNSame=" & EveryNSame & ",ProductAmount=" & ProductAmount.ToString & ",PriceAmount=" & PriceAmount.ToString & ",RewardPoint=" & RewardPoint.ToString & _
            ",AutoExec=" & AutoExec.ToString & " WHERE RewardPointID=" & RewardPointID.ToString
            objRewardPoint = objDB.List("SELECT RewardPointID,RewardType FROM RewardPoint WHERE RewardPointID=" & RewardPointID.ToString, objCnn)
            If objRewardPoint.Rows.Count > 0 Then
                If objRewardPoint.Rows(0)("RewardType") <> CInt(RewardType) Then
                    'delete all products admitted to reward programme as change of reward type
                    strSQL2 = "DELETE FROM RewardProducts WHERE RewardPointID=" & RewardPointID.ToString
                End If
            End If
        End If
        Try

            objDB.sqlExecute(strSQL, objCnn)
            If Trim(strSQL2) <> "" Then objDB.sqlExecute(strSQL2, objCnn)
            Return "Success"
        Catch ex
            Return (strSQL)
        End Try

    End Function

    'escapes a text value to be placed between single quotes in a SQL statement
    Private Function EscapeSql(ByVal Value As String) As String
        Return Replace(Replace(Value, "\", "\\"), "'", "''")
    End Function

    'QUAVORIA#Comment Section Start
    'QUAVORIA#Section Name: Function RewardProduct
    'QUAVORIA#Description: Gets the set of Reward Point Products that meets the passed parameters
    'QUAVORIA#Arguments(data type:length): 
    'QUAVORIA*   ProductLevelID(Integer) -Product Level ID to filter; if no ID, pass 0 to retrieve all the products
    'QUAVORIA*   ProductGroupID(Integer) -Product Group ID to filter; if no ID, pass Nothing to retrieve all the products
    'QUAVORIA*   ProductDeptID(Integer) -Product Dept ID to filter; if no ID, pass Nothing to retrieve all the products
    'QUAVORIA*   ProductID(Integer) -Product ID to filter; if no ID, pass Nothing to retrieve all the products
    'QUAVORIA*   RewardPointID(Integer) -Reward Point ID whose product points are joined to the products
    'QUAVORIA*   objCnn(MySqlConnection) -database connection
    'QUAVORIA#Returns(data type:length): return the DataTable of the set of Reward Point Products
    'QUAVORIA#Called By: GUI FORM
    'QUAVORIA#Sample Use:
    '-----------------------------------------------------------------------
    'QUAVORIA#Comment Section End
    Function RewardProduct(ByVal ProductLevelID As Integer, ByVal ProductGroupID As Integer, _
    ByVal ProductDeptID As Integer, ByVal ProductID As Integer, ByVal RewardPointID As Integer, _
    ByVal objCnn As MySqlConnection) As DataTable
        Dim strFilt As String = ""
        Dim strSQL As String
        Dim sRewardPointFilter As String

        If RewardPointID > 0 And IsNumeric(RewardPointID) Then
            sRewardPointFilter = " RewardPointID=" & RewardPointID.ToString
        Else
            'reward point id must be given
            sRewardPointFilter = " RewardPointID=0"
        End If

        objDB.sqlExecute("DROP TEMPORARY TABLE IF EXISTS rewardproducts_temp", objCnn)
        strSQL = "CREATE TEMPORARY TABLE rewardproducts_temp (RewardPointID int(11) NOT NULL default '0',ProductID int(11) NOT NULL default '0',DiscountAmount decimal(18,2) NOT NULL default '0.00',DiscountPercent decimal(18,2) NOT NULL default '0.00',AmountOrPercent tinyint(1) NOT NULL default '0',PRIMARY KEY  (RewardPointID,ProductID)) ENGINE=InnoDB"
        objDB.sqlExecute(strSQL, objCnn)
        objDB.sqlExecute("insert into rewardproducts_temp (RewardPointID,productid,discountamount,discountpercent,amountorpercent) select RewardPointID,productid,ProductPoints,0,1 from rewardproducts where " & sRewardPointFilter, objCnn)

        If ProductLevelID <> 0 And IsNumeric(ProductLevelID) Then
            strFilt = strFilt & " AND a.ProductLevelID=" & ProductLevelID.ToString
        End If

        If (ProductGroupID > 0 And IsNumeric(ProductGroupID)) Or ProductGroupID = -1 Then
            strFilt = strFilt & " AND b.ProductGroupID=" & ProductGroupID.ToString
        End If

        If (ProductDeptID > 0 And IsNumeric(ProductDeptID)) Or ProductDeptID = -1 Then
            strFilt = strFilt & " AND c.ProductDeptID=" & ProductDeptID.ToString
        End If

        If ProductID > 0 And IsNumeric(ProductID) Then
            strFilt = strFilt & " AND d.ProductID=" & ProductID.ToString
        End If

        strSQL = "SELECT CAST(ProductGroupCode AS UNSIGNED INTEGER) AS GroupCodeOrder,CAST(ProductDeptCode AS UNSIGNED INTEGER) AS DeptCodeOrder,CAST(ProductCode AS UNSIGNED INTEGER) AS ProductCodeOrder,a.*,b.*,c.*,d.*,e.* FROM ProductLevel a " & _
            "LEFT OUTER JOIN ProductGroup b ON a.ProductLevelID=b.ProductLevelID " & _
            "LEFT OUTER JOIN ProductDept c ON b.ProductGroupID=c.ProductGroupID " & _
            "LEFT OUTER JOIN Products d ON c.ProductDeptID=d.ProductDeptID " & _
            "LEFT OUTER JOIN RewardProducts_Temp e ON d.ProductID=e.ProductID " & _
            "WHERE a.Deleted=0 AND b.Deleted=0 AND c.Deleted=0 AND d.Deleted=0 AND d.ProductSet<>2 " & strFilt & " ORDER BY GroupCodeOrder,DeptCodeOrder,ProductCodeOrder"
        RewardProduct = objDB.List(strSQL, objCnn)

        objDB.sqlExecute("DROP TEMPORARY TABLE IF EXISTS rewardproducts_temp", objCnn)

    End Function

End Class
