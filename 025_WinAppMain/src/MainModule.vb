' Builds and runs T-SQL batches: one function resets per-subsystem id counters and returns a menu
' tree of group rows flattened in visit order, and two subs turn the scheduled reminder rows in
' PelbeNorDingQiTiXing into BsMsg message rows. All SQL is assembled as text with the current user
' id g_UserFID and helper results concatenated in, then sent as a single batch through
' ExecNoReturn or GetDataSet. Both reminder subs use the same recipient rule and frequency ids;
' SengTiXingSql keeps one duplicate window per id, while SenTiXingMsgEx also marks stale messages
' read and closes due 10042 reminders. Every method reports exceptions through ShowMsgBox instead
' of rethrowing.
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports Pelbenor.PingTai.BaseFunction
Imports Pelbenor.PingTai.PelbeNorEnum
Imports System.Security.Principal
Imports Pelbenor.PingTai.DormeZo
Module MainModule
#Region "获取多用户管理的树形菜单"
    ''''''''''''''''''''''''''''''
    '语  法：MutiManuExpand()
    '作  用：获取多用户管理树形菜单
    '入口参数: cmdStr:不同的窗口调用时的标示。
    '          LoginText:指向的窗口标示体系。比如餐饮000002
    '返回值：多用户管理树形菜单数据集
    Public Function MutiManuExpand(ByVal cmdStr As String, ByVal LoginText As String) As DataSet
        ' str is reused: first for the bsmaxid reset batch, then rebuilt from scratch at the "Set
        ' nocount on" line for the menu query.
        Dim str As String = ""
        Dim myDs As DataSet

        ' Any exception, from the reset, the profile call or the query, is shown in a message box
        ' and the function then ends without a Return, so callers receive Nothing.
        Try

            ' Resets each bsmaxid counter to the highest fid inside this subsystem's range. The
            ' ranges are: below 10000 (floor 1) for PingTai, between 10000 and 1000000 (floor
            ' 10001) for PelbeNorSys, and the top range (floor 1000001) otherwise.
            If cmdStr = "PingTai" Then
                str = "update bsmaxid set fid=isnull((select max(fid) from BsSubmessage where fid<10000 ),1) where ftable='BsSubmessage'"
                str = str & vbNewLine & "update bsmaxid set fid=isnull((select max(fid) from BsTransaction where fid<10000 ),1) where ftable='BsTransaction'"
                str = str & vbNewLine & "update bsmaxid set fid=isnull((select max(fid) from Tgroup where fid<10000),1) where ftable='Tgroup'"
                str = str & vbNewLine & "update bsmaxid set fid=isnull((select max(fid) from SysManu where fid<10000),1) where ftable='SysManu'"
                ExecNoReturn(str)
            ElseIf cmdStr = "PelbeNorSys" Then
                str = "update bsmaxid set fid=isnull((select max(fid) from BsSubmessage where fid<1000000 and fid>10000),10001) where ftable='BsSubmessage'"
                str = str & vbNewLine & "update bsmaxid set fid=isnull((select max(fid) from BsTransaction where fid<1000000 and fid>10000),10001) where ftable='BsTransaction'"
                str = str & vbNewLine & "update bsmaxid set fid=isnull((select max(fid) from Tgroup where fid<1000000 and fid>10000),10001) where ftable='Tgroup'"
                str = str & vbNewLine & "update bsmaxid set fid=isnull((select max(fid) from SysManu where fid<1000000 and fid>10000),10001) where ftable='SysManu'"
                ExecNoReturn(str)
            Else
                ' str is still empty here, so prefixing vbNewLine only gives the batch a leading
                ' blank line, which the server ignores.
                str = str & vbNewLine & "update bsmaxid set fid=isnull((select max(fid) from BsSubmessage where fid>=1000000),1000001) where ftable='BsSubmessage'"
                str = str & vbNewLine & "update bsmaxid set fid=isnull((select max(fid) from BsTransaction where fid>1000000),1000001) where ftable='BsTransaction'"
                str = str & vbNewLine & "update bsmaxid set fid=isnull((select max(fid) from Tgroup where fid>1000000),1000001) where ftable='Tgroup'"
                str = str & vbNewLine & "update bsmaxid set fid=isnull((select max(fid) from SysManu where fid>1000000),1000001) where ftable='SysManu'"
                ExecNoReturn(str)
            End If
            ' Runs after the counter reset and before the menu batch is built; LoginText is passed
            ' under the LoginSystemType key and is used again below to pick the root group by
            ' name.
            SetSystemProfile("LoginSystemType", LoginText, "")
            ' NOCOUNT suppresses the row-count messages of the many inserts and deletes in the
            ' expansion loop; it is switched back off at the end of the batch.
            str = "Set nocount on      "
            ' #TBom is the stack of groups still to expand, and #TBom1 receives them in the order
            ' they are visited; the identity column fiid records insertion order, which drives
            ' both the pop order and the final sort.
            str = str & vbNewLine & "create table #TBom (fiid int not null identity(1,1),FID int ,Expend int not null default(0))      "
            str = str & vbNewLine & "create table #TBom1 (fiid int not null identity(1,1),FID int ,Expend int not null default(0))    "
            ' These four callers seed the stack with the fixed groups -32 and -10 and use root 0;
            ' -10 is inserted last, so with the higher fiid it is expanded first.
            If cmdStr = "WorkLogin" Or cmdStr = "PingTai" Or cmdStr = "PelbeNorSys" Or cmdStr = "StartServer" Then
                str = str & vbNewLine & "insert into #TBom(FID,Expend)   values(-32,0)    "
                str = str & vbNewLine & "insert into #TBom(FID,Expend)   values(-10,0)   "
                str = str & vbNewLine & "declare @FPID int   set @FPID=0"
            Else
                str = str & vbNewLine & "declare @FPID int   "
                ' Checked on the client before the batch runs: with no visible top-level FType
                ' -100 group other than -10, -31 and -32, the root is looked up by a name equal to
                ' LoginText (single quotes doubled); otherwise the first visible top-level group
                ' is taken. If the chosen select finds no row, @FPID stays NULL, no child matches
                ' fparentid=@FPID and only -10 is expanded.
                If ExecReturnRowCount("select * from tgroup where FType=-100 and fparentid=0 and fvisible=1 and fid<>-10 and fid<>-31  and fid<>-32  ") = 0 Then
                    str = str & vbNewLine & "select top 1 @FPID=fid from tgroup where FType=-100   and fname='" & Replace(LoginText, "'", "''") & "' and fid<>-10  and fid<>-32 "
                Else
                    str = str & vbNewLine & "select top 1 @FPID=fid from tgroup where FType=-100 and fparentid=0 and fvisible=1 and fid<>-10 and fid<>-31  and fid<>-32 "
                End If

                ' Seeds the stack with the root's direct children, skipping any group that is the
                ' fparentid of a hidden SysManu row, then appends -10, which is popped first.
                str = str & vbNewLine & "insert into #TBom(FID,Expend)  "
                str = str & vbNewLine & "select FID ,0 Expend  from tgroup where FType=-100 and fparentid=@FPID and fid not in       "
                str = str & vbNewLine & "(select fparentid from sysmanu where fvisible=0) Order by FNo desc      "
                str = str & vbNewLine & "insert into #TBom(FID,Expend)   values(-10,0)   "

            End If
            str = str & vbNewLine & "declare @FID int      "
            ' Depth-first walk: each pass pops the unexpanded row with the highest fiid, copies it
            ' to #TBom1, deletes every #TBom row with that FID and pushes its children. Children
            ' are pushed in descending FNo, so the lowest FNo gets the highest fiid: children 01,
            ' 02, 03 get fiid 5, 6, 7 as 03, 02, 01, so 01 and its subtree come out before 02.
            ' Expend is never set to 1; rows leave by deletion, which relies on tgroup parent
            ' links having no cycle.
            str = str & vbNewLine & "while exists(select * from #TBom where Expend=0 )      "
            str = str & vbNewLine & "begin"
            str = str & vbNewLine & "select top 1 @FID=FID from #TBom where Expend=0 order by fiid desc      "
            str = str & vbNewLine & "insert into #TBom1(FID,Expend)      "
            str = str & vbNewLine & "select FID,Expend from #TBom where FID=@FID       "
            str = str & vbNewLine & "delete from  #TBom  where FID=@FID      "
            str = str & vbNewLine & "insert into #TBom(FID,Expend)      "
            ' The same hidden-SysManu exclusion as the seed applies here, so an excluded group's
            ' whole subtree is never reached.
            str = str & vbNewLine & "select FID ,0 Expend  from tgroup where FType=-100 and fparentid=@FID  and fid not in (select fparentid from sysmanu where fvisible=0) Order by FNo desc      "
            str = str & vbNewLine & "End"
            ' Children of the root report FParentID 0 so the caller sees them as top-level nodes;
            ' with @FPID NULL the comparison is never true and the real parent id is kept. The
            ' left join can yield several rows per group when several SysManu rows share that
            ' fparentid, and groups without one get 0 or empty defaults.
            str = str & vbNewLine & "select b.FID,b.FNo,b.FName,(case when b.fparentid=@FPID then 0 else b.fparentid end) FParentID,isnull(c.FTypeID,0) FTransID,isnull(c.FHTransName,'') FHTransName,isnull(c.FHTransType,'') FHTransType,isnull(c.FHKey,'') FHKey"
            str = str & vbNewLine & ",isnull(c.FHStringFormat,'') FHStringFormat,isnull(c.FHUserID,'') FHUserID,isnull(c.FHPWD,'') FHPWD,isnull(FHShowEdit,0) FHShowEdit from #TBom1 a inner join tgroup b on a.fid=b.fid left join sysmanu "
            str = str & vbNewLine & "c on b.fid=c.fparentid      "
            ' Sorting by the fiid of #TBom1 returns rows in visit order, each parent followed by
            ' its subtree.
            str = str & vbNewLine & "order by a.fiid      "
            str = str & vbNewLine & "drop table #TBom      "
            str = str & vbNewLine & "drop table #TBom1      "
            str = str & vbNewLine & "Set nocount off      "
            ' The temp tables are dropped inside the batch; the result table is named
            ' DefaultTable.
            myDs = GetDataSet(str, "DefaultTable")
            Return myDs
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Function
#End Region

    ''' <summary>
    ''' Adds today's reminder messages for the current user to BsMsg in one batch of five
    ''' if-exists/insert blocks, one per frequency id; each block repeats its insert's filter in the
    ''' exists test so the insert runs only when a row qualifies.
    ''' </summary>
    Public Sub SengTiXingSql()
        Dim str As String
        Dim i As Int16

        Try
            ' DayOfWeek runs from 0 for Sunday to 6 for Saturday, so 10062+i selects one of
            ' 10062..10068; on a Wednesday i is 3 and the SQL reads fhpinlvid=10062+3, which the
            ' server evaluates as 10065.
            i = Pelbenor.PingTai.PelbeNorEnum.g_SystemTime.DayOfWeek    '获取日期列属于周几

            ' Recipient rule shared by all blocks: the reminder names this user in FHGRJieshouID,
            ' or names neither a user nor a group, or its fhgroupid is a branch whose parent
            ' branch equals the user's fparentid. A reminder is skipped when any BsMsg row for it
            ' is unread or, for this block, has fhcdate today; that check is not limited to this
            ' user's messages.
            str = "if exists(select 1 from PelbeNorDingQiTiXing a where a.fhpinlvid=10062+" & i & " and (FHGRJieshouID=" & g_UserFID & " or (FHGRJieshouID=0 " & _
                  "and fhgroupid=0) or fhgroupid in " & _
                  "(select fhbarnchid from PelbeNorBranch where fhpbranchid=(select fparentid from bsuser where fid=" & g_UserFID & "))) " & _
                  "and a.fid not in (select FHTiXingID from BsMsg b where (b.FHadRead=0 or (year(b.fhcdate)=year(getdate()) and " & _
                  "month(b.fhcdate)=month(getdate()) and day(b.fhcdate)=day(getdate())) and FHTiXingID>0)))"
            str = str & vbNewLine & "begin"

            str = str & vbNewLine & "insert into BsMsg(FNo,FHMsg,FHDate,FBiller,FParentID,FHAccManID,FHBillID,FHTempID,FHTiXingID)"
            ' FBiller takes GetUserName with single quotes doubled, FParentID is 0 and FHAccManID
            ' is the current user, while the reminder's source id, source type and own fid go to
            ' FHBillID, FHTempID and FHTiXingID.
            str = str & vbNewLine & "select 'DQTX'+fno,FHItem,dbo.formatdate(getdate()),'" & Replace(GetUserName(), "'", "''") & "',0," & g_UserFID & ",FHSourID,FHSourTypeID,a.fid from PelbeNorDingQiTiXing a "
            str = str & vbNewLine & "where a.fhpinlvid=10062+" & i & " and (FHGRJieshouID=" & g_UserFID & " or (FHGRJieshouID=0 and fhgroupid=0) or fhgroupid in (select " & _
                  "fhbarnchid from PelbeNorBranch where fhpbranchid=(select fparentid from bsuser where fid=" & g_UserFID & "))) and a.fid not in (select " & _
                  "FHTiXingID from BsMsg b where (b.FHadRead=0 or (year(b.fhcdate)=year(getdate()) and " & _
                  "month(b.fhcdate)=month(getdate()) and day(b.fhcdate)=day(getdate())) and FHTiXingID>0))"

            str = str & vbNewLine & "End"

            ' For 10042 any existing BsMsg row with this FHTiXingID blocks the insert, read or
            ' not, so such a reminder yields at most one message through this sub.
            str = str & vbNewLine & "if exists(select 1 from PelbeNorDingQiTiXing a where a.fhpinlvid=10042 and (FHGRJieshouID=" & g_UserFID & " or (FHGRJieshouID=0 " & _
                  "and fhgroupid=0) or fhgroupid in " & _
                  "(select fhbarnchid from PelbeNorBranch where fhpbranchid=(select fparentid from bsuser where fid=" & g_UserFID & "))) " & _
                  "and a.fid not in (select FHTiXingID from BsMsg where FHTiXingID>0 ))"
            str = str & vbNewLine & "begin"

            str = str & vbNewLine & "insert into BsMsg(FNo,FHMsg,FHDate,FBiller,FParentID,FHAccManID,FHBillID,FHTempID,FHTiXingID)"
            str = str & vbNewLine & "select 'DQTX'+fno,FHItem,dbo.formatdate(getdate()),'" & Replace(GetUserName(), "'", "''") & "',0," & g_UserFID & ",FHSourID,FHSourTypeID,a.fid from PelbeNorDingQiTiXing a "
            str = str & vbNewLine & "where a.fhpinlvid=10042 and (FHGRJieshouID=" & g_UserFID & " or (FHGRJieshouID=0 and fhgroupid=0) or fhgroupid in (select " & _
                  "fhbarnchid from PelbeNorBranch where fhpbranchid=(select fparentid from bsuser where fid=" & g_UserFID & "))) and a.fid not in (select " & _
                  "FHTiXingID from BsMsg where FHTiXingID>0 )"
            str = str & vbNewLine & "End"

            ' 10043 uses the same today window as the weekday block.
            str = str & vbNewLine & "if exists(select 1 from PelbeNorDingQiTiXing a where a.fhpinlvid=10043 and (FHGRJieshouID=" & g_UserFID & " or (FHGRJieshouID=0 " & _
                  "and fhgroupid=0) or fhgroupid in " & _
                  "(select fhbarnchid from PelbeNorBranch where fhpbranchid=(select fparentid from bsuser where fid=" & g_UserFID & "))) " & _
                  "and a.fid not in (select FHTiXingID from BsMsg b where (b.FHadRead=0 or (year(b.fhcdate)=year(getdate()) and " & _
                  "month(b.fhcdate)=month(getdate()) and day(b.fhcdate)=day(getdate())) and FHTiXingID>0)))"
            str = str & vbNewLine & "begin"

            str = str & vbNewLine & "insert into BsMsg(FNo,FHMsg,FHDate,FBiller,FParentID,FHAccManID,FHBillID,FHTempID,FHTiXingID)"
            str = str & vbNewLine & "select 'DQTX'+fno,FHItem,dbo.formatdate(getdate()),'" & Replace(GetUserName(), "'", "''") & "',0," & g_UserFID & ",FHSourID,FHSourTypeID,a.fid from PelbeNorDingQiTiXing a "
            str = str & vbNewLine & "where a.fhpinlvid=10043 and (FHGRJieshouID=" & g_UserFID & " or (FHGRJieshouID=0 and fhgroupid=0) or fhgroupid in (select " & _
                  "fhbarnchid from PelbeNorBranch where fhpbranchid=(select fparentid from bsuser where fid=" & g_UserFID & ")))  and a.fid not in (select " & _
                  "FHTiXingID from BsMsg b where (b.FHadRead=0 or (year(b.fhcdate)=year(getdate()) and " & _
                  "month(b.fhcdate)=month(getdate()) and day(b.fhcdate)=day(getdate())) and FHTiXingID>0))"
            str = str & vbNewLine & "End"

            ' For 10044 the window widens to the current month: a message created earlier this
            ' month blocks a new one even when read.
            str = str & vbNewLine & "if exists(select 1 from PelbeNorDingQiTiXing a where a.fhpinlvid=10044 and (FHGRJieshouID=" & g_UserFID & " or (FHGRJieshouID=0 " & _
                  "and fhgroupid=0) or fhgroupid in " & _
                  "(select fhbarnchid from PelbeNorBranch where fhpbranchid=(select fparentid from bsuser where fid=" & g_UserFID & "))) " & _
                  "and a.fid not in (select FHTiXingID from BsMsg b where (b.FHadRead=0 or (year(b.fhcdate)=year(getdate()) and " & _
                  "month(b.fhcdate)=month(getdate())) and FHTiXingID>0)))"
            str = str & vbNewLine & "begin"

            str = str & vbNewLine & "insert into BsMsg(FNo,FHMsg,FHDate,FBiller,FParentID,FHAccManID,FHBillID,FHTempID,FHTiXingID)"
            str = str & vbNewLine & "select 'DQTX'+fno,FHItem,dbo.formatdate(getdate()),'" & Replace(GetUserName(), "'", "''") & "',0," & g_UserFID & ",FHSourID,FHSourTypeID,a.fid from PelbeNorDingQiTiXing a "
            str = str & vbNewLine & "where a.fhpinlvid=10044 and (FHGRJieshouID=" & g_UserFID & " or (FHGRJieshouID=0 and fhgroupid=0) or fhgroupid in (select " & _
                  "fhbarnchid from PelbeNorBranch where fhpbranchid=(select fparentid from bsuser where fid=" & g_UserFID & "))) and a.fid not in (select " & _
                  "FHTiXingID from BsMsg b where (b.FHadRead=0 or (year(b.fhcdate)=year(getdate()) and " & _
                  "month(b.fhcdate)=month(getdate())) and FHTiXingID>0))"
            str = str & vbNewLine & "End"

            ' For 10045 the window is the current year.
            str = str & vbNewLine & "if exists(select 1 from PelbeNorDingQiTiXing a where a.fhpinlvid=10045 and (FHGRJieshouID=" & g_UserFID & " or (FHGRJieshouID=0 " & _
                  "and fhgroupid=0) or fhgroupid in " & _
                  "(select fhbarnchid from PelbeNorBranch where fhpbranchid=(select fparentid from bsuser where fid=" & g_UserFID & "))) " & _
                  "and a.fid not in (select FHTiXingID from BsMsg b where (b.FHadRead=0 or (year(b.fhcdate)=year(getdate())) and FHTiXingID>0)))"
            str = str & vbNewLine & "begin"

            str = str & vbNewLine & "insert into BsMsg(FNo,FHMsg,FHDate,FBiller,FParentID,FHAccManID,FHBillID,FHTempID,FHTiXingID)"
            str = str & vbNewLine & "select 'DQTX'+fno,FHItem,dbo.formatdate(getdate()),'" & Replace(GetUserName(), "'", "''") & "',0," & g_UserFID & ",FHSourID,FHSourTypeID,a.fid from PelbeNorDingQiTiXing a "
            str = str & vbNewLine & "where a.fhpinlvid=10045 and (FHGRJieshouID=" & g_UserFID & " or (FHGRJieshouID=0 and fhgroupid=0) or fhgroupid in (select " & _
                  "fhbarnchid from PelbeNorBranch where fhpbranchid=(select fparentid from bsuser where fid=" & g_UserFID & "))) and a.fid not in (select " & _
                  "FHTiXingID from BsMsg b where (b.FHadRead=0 or (year(b.fhcdate)=year(getdate())) and FHTiXingID>0))"
            str = str & vbNewLine & "End"

            ' All five blocks go to the server as one batch; if it raises, the message box shows
            ' it and nothing is retried.
            ExecNoReturn(str) '执行SQL语句

        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub


    ''' <summary>
    ''' Gathers open reminders (fhclosedid 54) into #Temp, marks stale messages read, removes
    ''' candidates not yet due or already delivered in their period, closes due 10042 reminders and
    ''' inserts one message per recipient. The order matters because each delete reads BsMsg as left
    ''' by the earlier updates.
    ''' </summary>
    Public Sub SenTiXingMsgEx()
        Dim str As String

        Try
            ' Rows are only ever removed from #Temp below; whatever remains after the deletes is
            ' what gets sent.
            str = "select FHPinLvID, dbo.formatdate(getdate()) FHSendDate,a.fid,a.FHDate into #Temp from PelbeNorDingQiTiXing a "
            ' 10042 reminders with any group are taken regardless of user, since they are later
            ' sent to every member; other rows need this user as receiver, no receiver and no
            ' group, or the user's fparentid being a child branch of the reminder's group.
            str = str & vbNewLine & "where  ((fhgroupid<>0 and FHPinLvID=10042) or FHGRJieshouID=" & g_UserFID & " or (FHGRJieshouID=0 and fhgroupid=0) or " & _
                    "(select fparentid from bsuser where fid=" & g_UserFID & ") in (select fhbarnchid from PelbeNorBranch where fhpbranchid=fhgroupid)) and fhclosedid=54"
            '关闭"不再提醒"的提醒
            str = str & vbNewLine & "update a set a.FHadRead=1 from BsMsg a,PelbeNorDingQiTiXing b where a.FHadRead=0 and FHAccManID=" & g_UserFID & " and a.FHTiXingID=b.fid and " & _
                                    "b.FHPinLvID>=10062 and b.FHPinLvID<=10068 and a.FHDate<'" & GetWeekBeginEndDate(0) & "' and b.FHPinLvID-10062<" & _
                                    g_SystemTime.DayOfWeek

            ' Like the weekday update before it, this runs before the duplicate checks so that a
            ' monthly 10044 message left unread from an earlier month stops blocking the new one.
            ' It is marked read once today's day of month reaches the reminder's: reminder on the
            ' 15th, message from last month, today the 20th gives datediff 1 and 15<=20, so it is
            ' marked; on the 10th it stays unread.
            str = str & vbNewLine & "update a set a.FHadRead=1 from BsMsg a,PelbeNorDingQiTiXing b where a.FHadRead=0 and FHAccManID=" & g_UserFID & " and " & _
                                    "a.FHTiXingID=b.fid and b.FHPinLvID=10044 and datediff(month,a.FHDate,getdate())>0 and day(b.FHDate)<=day(getdate())"

            ' A reminder with an unread message for this user is not sent again, whatever its
            ' frequency.
            str = str & vbNewLine & "delete from #Temp where fid in (select FHTiXingID from BsMsg where FHAccManID=" & g_UserFID & " and FHadRead=0 and " & _
                                    "FHTiXingID>0)"

            ' One already delivered and read today is skipped too, so repeated calls on the same
            ' day add nothing new.
            str = str & vbNewLine & "delete from #Temp where fid in (select FHTiXingID from BsMsg where FHAccManID=" & g_UserFID & " and FHadRead=1 and " & _
                                    "FHDate=dbo.formatdate(getdate()))"

            ' Weekday reminders whose day index FHPinLvID-10062 is later than today's DayOfWeek
            ' are not due; on Tuesday (2) a 10065 reminder (3) is dropped while 10063 (1) stays.
            ' The next statement drops those already sent between GetWeekBeginEndDate(0) and (1),
            ' so a missed earlier day is still delivered once that week.
            str = str & vbNewLine & "delete from #Temp where FHPinLvID>=10062 and FHPinLvID<=10068 and FHPinLvID-10062>" & _
                                    g_SystemTime.DayOfWeek

            '说明：获取周几的日期数
            str = str & vbNewLine & "delete from #Temp where FHPinLvID>=10062 and FHPinLvID<=10068 and fid in (select FHTiXingID from BsMsg where FHAccManID=" & _
                                    g_UserFID & " and FHDate>='" & GetWeekBeginEndDate(0) & "' " & _
                                    "and FHDate<='" & GetWeekBeginEndDate(1) & "' and FHTiXingID>0)"

            ' A 10042 reminder dated after today is not due yet.
            str = str & vbNewLine & "delete from #Temp where FHPinLvID=10042 and FHDate>dbo.formatdate(getdate())"

            ' Closes due 10042 reminders in the base table, for all users, after #Temp was filled:
            ' rows already in #Temp are still sent in this run, but the fhclosedid=54 filter keeps
            ' them out of every later run.
            str = str & vbNewLine & "update PelbeNorDingQiTiXing set fhclosedid=55 where FHPinLvID=10042 and FHDate<=dbo.formatdate(getdate()) and fhclosedid=54"
            ' Monthly reminders fire from their day of month onward: reminder on the 25th, today
            ' the 20th, dropped; the next statement allows only one message per calendar month for
            ' this user.
            str = str & vbNewLine & "delete from #Temp where FHPinLvID=10044 and day(FHDate)>day(getdate())"
            str = str & vbNewLine & "delete from #Temp where FHPinLvID=10044 and fid in (select FHTiXingID from BsMsg  where FHAccManID=" & _
                                    g_UserFID & " and year(FHDate)=year(getdate()) and month(FHDate)=month(getdate()) and FHTiXingID>0)"

            ' Shifts FHDate into the current year by adding the year difference and drops the
            ' reminder while that date is still ahead; an August reminder checked in May lands on
            ' August this year, later than today, so it waits. The next statement allows one
            ' message per year.
            str = str & vbNewLine & "delete from #Temp where FHPinLvID=10045 and dateadd(year,datediff(year,fhdate,getdate()),FHDate)>dbo.formatdate(getdate())"
            str = str & vbNewLine & "delete from #Temp where FHPinLvID=10045 and fid in (select FHTiXingID from BsMsg  where FHAccManID=" & _
                                    g_UserFID & " and year(FHDate)=year(getdate()) and FHTiXingID>0)"

            ' Non-10042 reminders go to the current user only; a source id that is not positive
            ' falls back to the reminder's own fid and a missing source type to 10084. FBiller
            ' comes from the reminder, not from the logged-in user.
            str = str & vbNewLine & "insert into BsMsg(FNo,FHMsg,FHDate,FBiller,FParentID,FHAccManID,FHBillID,FHTempID,FHTiXingID)"
            str = str & vbNewLine & "select 'DQTX'+fno,FHItem,dbo.formatdate(getdate()),a.FBiller,0," & g_UserFID & ",case when FHSourID>0 then FHSourID else a.fid end,case when FHSourTypeID>0 then FHSourTypeID else 10084 end,a.fid " & _
                                    "from PelbeNorDingQiTiXing a ,#Temp b where a.fid=b.fid and a.FHPinLvID<>10042"

            ' 10042 reminders with a named receiver are addressed to that receiver, not to the
            ' current user.
            str = str & vbNewLine & "insert into BsMsg(FNo,FHMsg,FHDate,FBiller,FParentID,FHAccManID,FHBillID,FHTempID,FHTiXingID)"
            str = str & vbNewLine & "select 'DQTX'+fno,FHItem,dbo.formatdate(getdate()),a.FBiller,0,FHGRJieshouID,case when FHSourID>0 then FHSourID else a.fid end,case when FHSourTypeID>0 then FHSourTypeID else 10084 end,a.fid"
            str = str & vbNewLine & "from PelbeNorDingQiTiXing a ,#Temp b  where a.fid=b.fid and a.FHPinLvID=10042 and FHGRJieshouID<>0"

            ' Group 10042 reminders produce one message for each bsuser whose fparentid is a child
            ' branch of the reminder's group, excluding user fid 1.
            str = str & vbNewLine & "insert into BsMsg(FNo,FHMsg,FHDate,FBiller,FParentID,FHAccManID,FHBillID,FHTempID,FHTiXingID)"
            str = str & vbNewLine & "select 'DQTX'+a.fno,FHItem,dbo.formatdate(getdate()),a.FBiller,0,d.fid,case when FHSourID>0 then FHSourID else a.fid end,case when FHSourTypeID>0 then FHSourTypeID else 10084 end,a.fid"
            str = str & vbNewLine & "from PelbeNorDingQiTiXing a ,#Temp b ,PelbeNorBranch c,bsuser d"
            str = str & vbNewLine & "where(a.fid = b.fid And a.FHPinLvID = 10042 And a.FHGRJieshouID = 0 And a.fhgroupid <> 0 And c.fhpbranchid = a.fhgroupid And c.fhbarnchid = d.fparentid  and d.fid<>1)"

            ' 10042 reminders with neither receiver nor group produce one message for each bsuser
            ' except fid 1.
            str = str & vbNewLine & "insert into BsMsg(FNo,FHMsg,FHDate,FBiller,FParentID,FHAccManID,FHBillID,FHTempID,FHTiXingID)"
            str = str & vbNewLine & "select 'DQTX'+a.fno,FHItem,dbo.formatdate(getdate()),a.FBiller,0,d.fid,case when FHSourID>0 then FHSourID else a.fid end,case when FHSourTypeID>0 then FHSourTypeID else 10084 end,a.fid"
            str = str & vbNewLine & "from PelbeNorDingQiTiXing a ,#Temp b ,bsuser d"
            str = str & vbNewLine & "where(a.fid = b.fid And a.FHPinLvID = 10042 And a.FHGRJieshouID = 0 And a.fhgroupid = 0 And a.FHGRJieshouID <> d.fid  and d.fid<>1)"

            ' Dropping #Temp at the end lets a later call in the same session run the select into
            ' again.
            str = str & vbNewLine & "drop table #Temp"

            ' Exceptions from the batch are shown in an OK-only message box; the caller gets no
            ' sign of failure.
            ExecNoReturn(str) '执行SQL语句
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub
End Module
