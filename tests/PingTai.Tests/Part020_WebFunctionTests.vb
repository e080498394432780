Imports Pelbenor.PingTai.BaseFunctionWeb

''' <summary>
''' 020 BaseFunctionWeb (no caller in the program) through its public calls on the SQL Server
''' stand-in: the rights check a web front end makes, a bill saved from the values of its head and
''' lines by its template's SQL, and deleted again.
''' </summary>
<Collection("Database")>
Public Class Part020_WebFunctionTests
    ''' <summary>
    ''' Joins the "Database" collection; nothing is kept from the fixture.
    ''' </summary>
    Public Sub New(db As DatabaseFixture)
    End Sub

    <Fact>
    Public Sub RightsCheck_AndABillSavedFromItsValuesAndDeleted()
        ' Creates a user with exactly one granted right.
        BaseFunction.ExecNoReturn("insert into bsuser(FID,FNo,FName) values(2021,'u2021','周七') insert into bsrightgrant(FUserID,FRightID) values('u2021','2020_001')")
        Assert.True(WebFunction.CheckRight("2020_001", "u2021", "周七"))
        Assert.False(WebFunction.CheckRight("2020_003", "u2021", "周七"))
        ' Admin passes without a grant of its own.
        Assert.True(WebFunction.CheckRight("2020_003", "Admin", "管理员"))
        ' Each of the three checks writes one log row. The [_] makes the underscore literal, since
        ' in LIKE it matches any one character.
        Assert.Equal(3, BaseFunction.ExecReturnRowCount("select * from BsLog where FRithtID like '2020[_]%'"))
        ' Creates head and line tables for the bill, plus a BsMaxID row for the head table
        ' starting at 0.
        BaseFunction.ExecNoReturn("create table T20Bill(FID int primary key, FNo varchar(50), FName varchar(50))" & vbCrLf &
            "create table T20BillE(FEID int, FEIndex int, FEName varchar(50), FEQty decimal(18,2))" & vbCrLf & "insert into BsMaxID(FTable,FID) values('T20Bill',0)")
        ' In the template, columns marked 0 belong to the head table and columns marked 1 to the
        ' line table.
        Part007_FormTests.Template(2020, -4, "T20Bill", "T20BillE", {"0|FID|内码|7", "0|FNo|单号|1", "0|FName|客户|1", "1|FEID|单据|7", "1|FEIndex|行|7", "1|FEName|品名|1", "1|FEQty|数量|2"})
        ' Both lines come with FEIndex 0, yet they are stored as 0 and 1.
        Dim lines As New ObjectModel.Collection(Of Hashtable) From {New Hashtable From {{"FEIndex", 0}, {"FEName", "苹果"}, {"FEQty", 3}},
                                                                   New Hashtable From {{"FEIndex", 0}, {"FEName", "梨"}, {"FEQty", 5}}}
        ' FID 0 and an empty FNo are filled in by the save, and the number begins with today's
        ' date as yyyyMMdd.
        Dim values As New Hashtable From {{"HeadData", New Hashtable From {{"FID", 0}, {"FNo", ""}, {"FName", "客户甲"}}}, {"BodyData", lines}}
        WebFunction.CeateSaveSQLAndExec(2020, values)
        Dim fid As Integer = CInt(BaseFunction.ExecReturnName("select FID from T20Bill where FName='客户甲'", "FID"))
        Assert.StartsWith(Now.ToString("yyyyMMdd"), BaseFunction.ExecReturnName("select FNo from T20Bill where FID=" & fid, "FNo"))
        Assert.Equal({"0|苹果|3", "1|梨|5"}, BaseFunction.GetDataSet("select FEIndex,FEName,FEQty from T20BillE where FEID=" & fid & " order by FEIndex").Tables(0).Rows.Cast(Of DataRow).Select(Function(r) r(0) & "|" & r(1) & "|" & CDec(r(2)).ToString("0.##")).ToArray())
        ' The delete reports success and leaves no head row.
        Assert.True(WebFunction.DeleteData(fid, 2020))
        Assert.Equal(0, BaseFunction.ExecReturnRowCount("select * from T20Bill"))
    End Sub
End Class
