Imports System.IO
Imports System.Data.SqlClient

<Collection("Database")>
Public Class Part035_DatabaseTests
    ''' <summary>
    ''' xUnit builds a new instance for each test, so this runs before every test and points the
    ''' shared connection string of every BaseFunction call at the fixture's database.
    ''' </summary>
    Public Sub New(ByVal db As DatabaseFixture)
        PelbeNorEnum.g_ConnString = db.ConnString
    End Sub

    <Fact>
    Public Sub Rows_written_through_BaseFunction_come_back_typed_and_an_edit_is_saved()
        BaseFunction.ExecNoReturn("create table T035Rows (FID int not null primary key, FName varchar(50) not null default(''), FQty decimal(28,10) null, FDate datetime null)")
        BaseFunction.ExecNoReturn("insert into T035Rows(FID,FName,FQty,FDate) values(1,'螺丝',2.5,'2026-12-01')")
        Dim ds As DataSet = BaseFunction.GetDataSet("select * from T035Rows")
        Dim row As DataRow = ds.Tables(0).Rows(0)
        Assert.Equal(2.5D, CDec(row("FQty")))
        Assert.Equal(New DateTime(2026, 12, 1), CDate(row("FDate")))
        Assert.Equal("螺丝", BaseFunction.ExecReturnName("select FName from T035Rows where FID=1", "FName"))
        row("FName") = "螺母"
        ' The edited row is saved through the same select it was read with; the name is then read
        ' back by a separate query, so the new value must have reached the table and not only the
        ' DataSet.
        BaseFunction.SaveData("select * from T035Rows", ds)
        Assert.Equal("螺母", BaseFunction.ExecReturnName("select FName from T035Rows where FID=1", "FName"))
    End Sub

    <Fact>
    Public Sub A_bad_statement_raises_the_servers_message()
        Dim ex As SqlException = Assert.Throws(Of SqlException)(Sub() BaseFunction.ExecNoReturn("insert into NoSuchTable035(FID) values(1)"))
        Assert.Contains("NoSuchTable035", ex.Message)
    End Sub

    <Fact>
    Public Sub GetMaxID_reserves_a_block_of_ids()
        BaseFunction.ExecNoReturn("insert into BsMaxID(FTable,FID) values('T035Max',100)")
        ' With 100 stored for T035Max, asking for 5 ids returns 101 and moves the stored value
        ' past the whole block 101 to 105, so the next call, for 1 id, returns 106.
        Assert.Equal(101, BaseFunction.GetMaxID("T035Max", 5))
        Assert.Equal(106, BaseFunction.GetMaxID("T035Max", 1))
    End Sub

    <Fact>
    Public Sub A_file_saved_into_the_database_comes_back_whole()
        BaseFunction.ExecNoReturn("create table T035File (FID int identity(1,1) primary key, FHName varchar(100) null, FHDescription varchar(200) null, FHFile image null)")
        Dim src As String = Path.GetTempFileName()
        Dim back As String = Path.GetTempFileName()
        Dim bytes As Byte() = New Byte(4999) {}
        ' Seed 7 gives the same 5000 bytes on every run.
        Call New Random(7).NextBytes(bytes)
        File.WriteAllBytes(src, bytes)
        PublicFunction.SaveFileToDataBase("select * from T035File", src, "a.bin", "test")
        PublicFunction.DownloadFileFromDataBase("select * from T035File where FHName='a.bin'", back)
        Assert.Equal(bytes, File.ReadAllBytes(back))
    End Sub
End Class
