Imports Pelbenor.PingTai.DormeZo

''' <summary>
''' 011 messages on the SQL Server stand-in: Msg.SendMsg writes a BsMsg row for the receiver, and
''' Msg.SaveMsg fires the BsMsgTrans rule of a template and event.
''' </summary>
<Collection("Database")>
Public Class Part011_MsgTests
    Implements IDisposable
    ''' <summary>
    ''' Held only so that xUnit hands each test the shared database fixture of the "Database"
    ''' collection.
    ''' </summary>
    Private ReadOnly m_Db As DatabaseFixture
    ''' <summary>
    ''' The signed-in user's id and name as they were before this test, put back in Dispose so that
    ''' later tests see them unchanged.
    ''' </summary>
    Private ReadOnly m_Saved As Object()

    Public Sub New(db As DatabaseFixture)
        m_Db = db
        m_Saved = {PelbeNorEnum.g_UserFID, PelbeNorEnum.g_UserName}
        PelbeNorEnum.g_UserFID = 11001
        ' The apostrophe in the name has to come back unchanged in FBiller, so writing it must not
        ' break or alter the SQL text.
        PelbeNorEnum.g_UserName = "O'Brien"
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' xUnit builds a new instance for each test, so this runs after each one and removes the
        ' messages for receivers 11002 and 11003 and the rule row. Reruns then start with no rows.
        BaseFunction.ExecNoReturn("delete from BsMsg where FHAccManID in (11002,11003)" & vbCrLf & "delete from BsMsgTrans where FID=11001")
        PelbeNorEnum.g_UserFID = m_Saved(0) : PelbeNorEnum.g_UserName = m_Saved(1)
    End Sub

    <Fact>
    Public Sub SendMsg_writes_the_message_for_the_receiver_and_marks_earlier_ones_read()
        Dim m As New Msg
        ModalDriver.Watch(Sub() m.SendMsg("first", 11002, 500, 12, 0))
        ' The second message has surrounding spaces and is expected to be stored trimmed. Sending
        ' it must also set FHadRead to 1 on the first message, which was sent to the same
        ' receiver.
        ModalDriver.Watch(Sub() m.SendMsg(" it's due ", 11002, 500, 12, 1))
        Dim t = BaseFunction.GetDataTable("select FNo,FHMsg,FBiller,FHBillID,FHTempID,FHadRead,convert(varchar(10),FHDate,120) FDay from BsMsg where FHAccManID=11002 order by FID", "T")
        Assert.Equal(2, t.Rows.Count)
        Assert.Equal(1, CInt(t.Rows(0)("FHadRead")))
        Dim r = t.Rows(1)
        Assert.Equal("it's due", r("FHMsg"))
        Assert.Equal("O'Brien", r("FBiller"))
        Assert.Equal(500, CInt(r("FHBillID")))
        Assert.Equal(12, CInt(r("FHTempID")))
        Assert.Equal(0, CInt(r("FHadRead")))
        Assert.Equal(Format(Now, "yyyy-MM-dd"), r("FDay"))
        ' The number is today's date as yyyyMMdd followed by exactly four digits.
        Assert.Matches("^" & Format(Now, "yyyyMMdd") & "\d{4}$", CStr(r("FNo")))
    End Sub

    <Fact>
    Public Sub SaveMsg_fires_the_rule_of_the_template_and_event()
        BaseFunction.ExecNoReturn("insert into BsMsgTrans(FID,FHClosedID,FHTempID,FHSenderID,FHEventID,FHMsg,FHRecID) values(11001,54,77,0,3,'已审核',11003)")
        Dim m As New Msg
        ' Only the rule's event 3 matches, so the call with event 4 must add nothing and the count
        ' stays 1.
        ModalDriver.Watch(Sub() m.SaveMsg(900, 77, 3, "A1", "订单", Nothing))
        ModalDriver.Watch(Sub() m.SaveMsg(900, 77, 4, "A1", "订单", Nothing))
        Dim t = BaseFunction.GetDataTable("select FHMsg,FHBillID,FHTempID from BsMsg where FHAccManID=11003", "T")
        Assert.Equal(1, t.Rows.Count)
        ' The text joins the rule text, a colon, the title, two spaces, 编号: and the number.
        Assert.Equal("已审核:订单  编号:A1", t.Rows(0)("FHMsg"))
        Assert.Equal(900, CInt(t.Rows(0)("FHBillID")))
        Assert.Equal(77, CInt(t.Rows(0)("FHTempID")))
    End Sub
End Class
