Imports CalsaVan.SoftTools

''' <summary>
''' Bill numbers and scripts on the SQL Server stand-in: BaseFunction.GetID (prefix + server date +
''' four-digit sequence, the prefix from SysItem BillNoFront of the table's transaction) and 038's
''' tool, whose insert script leaves out the identity column found through syscolumns.
''' </summary>
<Collection("Database")>
Public Class Part035_NumberingTests
    Implements IDisposable
    Private ReadOnly m_Db As DatabaseFixture
    ''' <summary>
    ''' The constructor keeps the shared g_BillNoFrontDs here and sets it to Nothing, and Dispose
    ''' puts it back. The tests therefore run with that shared value empty and leave it as they
    ''' found it.
    ''' </summary>
    Private ReadOnly m_SavedFront As DataSet

    Public Sub New(db As DatabaseFixture)
        m_Db = db
        m_SavedFront = PelbeNorEnum.g_BillNoFrontDs
        PelbeNorEnum.g_BillNoFrontDs = Nothing
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        PelbeNorEnum.g_BillNoFrontDs = m_SavedFront
        ' This runs after each test of the class, the tool test included. It removes the
        ' transaction and SysItem rows with id 35001 that the GetID test inserts.
        BaseFunction.ExecNoReturn("delete from SysItem where FBillID=35001" & vbCrLf & "delete from BsTransaction where FID=35001")
    End Sub

    <Fact>
    Public Sub GetID_gives_the_next_number_of_today_with_and_without_prefix()
        Dim today As String = Format(Now, "yyyyMMdd")
        BaseFunction.ExecNoReturn("create table T35Plain (FID int not null default(0), FNo varchar(50) not null default(''))" & vbCrLf &
                                  "create table T35Front (FID int not null default(0), FNo varchar(50) not null default(''))" & vbCrLf &
                                  "insert into BsTransaction(FID,FHeadTable) values(35001,'T35Front')" & vbCrLf &
                                  "insert into SysItem(FID,FHKey,FHValue,FBillID) values(35001,'BillNoFront','XS',35001)")
        Try
            ' On an empty table the sequence starts at 0001 after today's date.
            Assert.Equal(today & "0001", BaseFunction.GetID("T35Plain"))
            BaseFunction.ExecNoReturn("insert into T35Plain(FID,FNo) values(1,'" & today & "0007')" & vbCrLf &
                                      "insert into T35Plain(FID,FNo) values(2,'20000101" & "0099')")
            ' The row dated 20000101 has the higher sequence, 0099, yet the result is 0008. Only
            ' numbers with today's date count, and the sequence is the highest of them (0007) plus
            ' one.
            Assert.Equal(today & "0008", BaseFunction.GetID("T35Plain"))
            ' T35Front is the head table of transaction 35001, whose SysItem BillNoFront value is
            ' XS, so its numbers begin with XS.
            Assert.Equal("XS" & today & "0001", BaseFunction.GetID("T35Front"))
            BaseFunction.ExecNoReturn("insert into T35Front(FID,FNo) values(1,'XS" & today & "0003')")
            Assert.Equal("XS" & today & "0004", BaseFunction.GetID("T35Front"))
        Finally
            ' The tables are dropped even when an assertion fails, because create table on the
            ' next run would fail if they were still there.
            BaseFunction.ExecNoReturn("drop table T35Plain" & vbCrLf & "drop table T35Front")
        End Try
    End Sub

    <Fact>
    Public Sub Tool_script_of_a_table_leaves_out_its_identity_column()
        Using f As New tool
            ModalDriver.Watch(Sub()
                                  f.Show()
                                  f.Controls.Find("TextBox3", True)(0).Text = "BsMsg"
                                  CType(f.Controls.Find("Button4", True)(0), Button).PerformClick()
                              End Sub)
            ' The expected script lists the columns of BsMsg without its identity column.
            Assert.Equal("insert into BsMsg(FNo,FHMsg,FHDate,FHCDate,FHSendDate,FBiller,FParentID,FHSender,FHAccManID,FHBillID,FHTempID,FHTiXingID,FHadRead)",
                         f.Controls.Find("RichTextBox1", True)(0).Text)
            f.Close()
        End Using
    End Sub
End Class
