' Runs custom report queries for a grid-based bill view, driven by the events of the
' BaseDGViewEvent object passed to Init. A click on the toolbar item named "Filter" is routed by
' the bill's m_TempID to one of the Fill/Query methods. Each of these shows a parameter dialog,
' builds a single T-SQL batch as a string, loads the batch's last result set into the grid through
' FillDataToGrid, and keeps the text in m_Bill.m_SQL. Most batches create temp tables and fill or
' walk them with T-SQL loops, so each string has to run as one batch. A double-click on template
' 43 opens template 33 with the current row's FHDangKou value, and the load-end handler then
' narrows template 33's query by that value.
Imports Pelbenor.PingTai
Imports Pelbenor.PingTai.BaseFunction
Imports Pelbenor.PingTai.SyroDor

Public Class QueryTrans
    ''' <summary>
    ''' WithEvents lets the Handles clauses below attach to this object's AEvButtonClick,
    ''' AEvDGDoubleClick and AEvFormLoadEnd events. Every handler and Fill method reads m_Bill
    ''' through it, so it must be set before any event arrives.
    ''' </summary>
    Private WithEvents m_Trans As Pelbenor.PingTai.SyroDor.BaseDGViewEvent
    ''' <summary>
    ''' Assigning an Object to the typed WithEvents field converts it at run time, so the argument
    ''' must be a BaseDGViewEvent or the assignment throws. Assigning also hooks the handlers to the
    ''' new object.
    ''' </summary>
    Public Sub Init(ByVal obj As Object)
        m_Trans = obj
    End Sub
    '2009-07-09 填充催要未定金数据
    Private Sub FillYueJieData()
        Try
            Dim fm As frmYuefilter
            fm = New frmYuefilter
            ' Collects one insert per month in the chosen range. These inserts are spliced into
            ' the dynamic batch as @str3.
            Dim Sql1 As String = ""
            '   查询时弹出的参数窗体用于确定月份范围,.
            fm.ShowDialog()
            If fm.m_OK = False Then Exit Sub
            ' DateDiff counts calendar-month boundaries, so November of one year to February of
            ' the next gives 3, and i runs 0..3 to insert four rows. If Date2 is before Date1 the
            ' count is negative, no rows are inserted, and the result is empty.
            For i As Integer = 0 To DateDiff(DateInterval.Month, fm.Date1, fm.Date2)
                Sql1 += vbCrLf & "insert into #Temp(FYear,FMonth) values(" & fm.Date1.AddMonths(i).Year & "," & fm.Date1.AddMonths(i).Month & ")"
            Next
            '定义变量
            Dim sql As String = "declare @str1 varchar(2000)" & vbCrLf
            sql += "declare @str2 varchar(8000)" & vbCrLf
            sql += "declare @str3 varchar(8000)" & vbCrLf
            sql += "declare @str4 varchar(8000)" & vbCrLf
            sql += "declare @str5 varchar(8000)" & vbCrLf
            sql += "declare @FName varchar(100)" & vbCrLf
            sql += "declare @i int, @FID int" & vbCrLf
            sql += "DECLARE MyCrsrRef1 CURSOR" & vbCrLf
            ' Categories are numbered by the cursor's fno order: the first fetched row becomes
            ' FHType1, the next FHType2, and so on. @FID keeps the category's id for the ftypeid
            ' filter.
            sql += "for select FID,FName from bssubmessage where fparentid=1 order by fno" & vbCrLf
            sql += "open MyCrsrRef1" & vbCrLf
            sql += "FETCH NEXT FROM MyCrsrRef1 into @FID, @FName" & vbCrLf
            ' @str1 grows into the create statement. With two categories it ends as create table
            ' #Temp (FYear int,FMonth int,FHType1 decimal(18,8),FHType2 decimal(18,8),FHHeJi
            ' decimal(18,8),FHChaiQiang decimal(18,8)).
            sql += "set @str1='create table #Temp (FYear int,FMonth int'" & vbCrLf
            sql += "set @i=1" & vbCrLf
            sql += "set @Str2=''" & vbCrLf
            ' Each category appends +isnull(FHTypeN,0), giving FHHeJi=0+FHType1+FHType2 and so on;
            ' a month with no row for a category counts it as 0.
            sql += "set @str4='update #Temp set FHHeJi=0'" & vbCrLf

            ' FChaiQiang is summed per year and month across all rows of yajinyue before it is
            ' joined. A month with no yajinyue rows keeps FHChaiQiang null.
            sql += "set @str5='update a set  a.FHChaiQiang=b.FChaiQiang   from #Temp a,(select fyear,fmonth ,sum(FChaiQiang) FChaiQiang from  yajinyue group by fyear,fmonth ) b where a.fyear=b.fyear and a.fmonth=b.fmonth ' + CHAR(13) + CHAR(10) " & vbCrLf
            sql += "WHILE @@FETCH_STATUS = 0" & vbCrLf
            sql += "begin" & vbCrLf
            ' convert(varchar(2),@i) gives column suffixes up to 99; the same number is used in
            ' the create, the update and the total, so all three stay in step.
            sql += "set @str1=@str1+',FHType' + convert(varchar(2),@i) + ' decimal(18,8)'" & vbCrLf


            sql += "set @str4=@str4+'+isnull(FHType' + convert(varchar(2),@i) + ',0)'" & vbCrLf
            ' Each category adds one update that copies FLAmount from yajinyue for matching year,
            ' month and ftypeid into its own FHType column. The literal continues across the line
            ' break into the next piece, so that newline becomes part of the generated statement.
            sql += "set @str2=@str2+ CHAR(13) + CHAR(10)+'update a set a.FHType' + convert(varchar(2),@i)+'='+'b.FLAmount from #Temp a ," & vbCrLf
            sql += "yajinyue b where a.fyear=b.fyear and a.fmonth=b.fmonth and b.ftypeid=' +convert(varchar(10),@FID)  " & vbCrLf

            sql += "set @i=@i+1" & vbCrLf
            sql += "FETCH NEXT FROM MyCrsrRef1 into @FID,@FName" & vbCrLf
            sql += "End" & vbCrLf
            sql += "CLOSE MyCrsrRef1 " & vbCrLf
            sql += "DEALLOCATE MyCrsrRef1" & vbCrLf
            ' The total and FHChaiQiang columns are appended after the loop, so they always come
            ' last, after every FHTypeN column.
            sql += "set @str1=@str1+',FHHeJi decimal(18,8),FHChaiQiang decimal(18,8))'" & vbCrLf
            sql += "set @str1=@str1+ CHAR(13) + CHAR(10) " & vbCrLf
            sql += "set @str2=@str2+ CHAR(13) + CHAR(10)" & vbCrLf
            ' The month inserts are wrapped in a quoted T-SQL literal. This works because they
            ' hold only digits, commas and keywords with no quote characters. The trailing CRLF
            ' keeps them apart from the updates that follow.
            sql += "set @str3='" & vbCrLf & Sql1 & "' + CHAR(13) + CHAR(10)"
            sql += "set @str4=@str4+CHAR(13) + CHAR(10)" & vbCrLf
            ' A temp table created inside exec lives only for that exec call. Creation, month
            ' rows, per-category updates, the total, FHChaiQiang and the final select therefore
            ' all have to be in this one concatenated string, in this order.
            sql += "exec  (@str1+@str3+ @str2 +@str4 + @str5 +' select fyear FHYear,fmonth FHMonth,* from #Temp order by fyear,fmonth ')"
            ' The whole script, cursor included, is sent as one batch. Only the final select
            ' produces a result set, and that is what fills the grid. The script text is then kept
            ' on m_Bill.
            Me.m_Trans.m_Bill.FillDataToGrid(BaseFunction.GetDataSet(sql, "DefaultTable"))
            m_Trans.m_Bill.m_SQL = sql
        Catch ex As Exception
            ' Any failure, including a dialog error or a SQL error, is shown to the user as the
            ' full exception text, and the grid is left as it was.
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub
    '2010-04-13 住户压金，住户欠费 设为简单显示

    Private Sub FillYueJieDataEx()
        ' Same dynamic month-by-category build as FillYueJieData, but categories come from Tgroup
        ' rows with ftype=21 and amounts come from yajinyueEx. Both template 1000003 and template
        ' 45 reach this method.
        Try
            Dim fm As frmYuefilter
            fm = New frmYuefilter
            Dim Sql1 As String = ""
            '   查询时弹出的参数窗体用于确定月份范围,.
            fm.ShowDialog()
            If fm.m_OK = False Then Exit Sub

            ' One insert per calendar month from Date1 to Date2 inclusive. A reversed range yields
            ' no rows.
            For i As Integer = 0 To DateDiff(DateInterval.Month, fm.Date1, fm.Date2)
                Sql1 += vbCrLf & "insert into #Temp(FYear,FMonth) values(" & fm.Date1.AddMonths(i).Year & "," & fm.Date1.AddMonths(i).Month & ")"
            Next
            '定义变量
            Dim sql As String = "declare @str1 varchar(2000)" & vbCrLf
            sql += "declare @str2 varchar(8000)" & vbCrLf
            sql += "declare @str3 varchar(8000)" & vbCrLf
            sql += "declare @str4 varchar(8000)" & vbCrLf
            sql += "declare @str5 varchar(8000)" & vbCrLf
            sql += "declare @FName varchar(100)" & vbCrLf
            sql += "declare @i int, @FID int" & vbCrLf
            sql += "DECLARE MyCrsrRef1 CURSOR" & vbCrLf
            sql += "for select FID,FName from Tgroup where ftype=21 order by fno" & vbCrLf
            sql += "open MyCrsrRef1" & vbCrLf
            sql += "FETCH NEXT FROM MyCrsrRef1 into @FID, @FName" & vbCrLf
            sql += "set @str1='create table #Temp (FYear int,FMonth int'" & vbCrLf
            sql += "set @i=1" & vbCrLf
            sql += "set @Str2=''" & vbCrLf
            sql += "set @str4='update #Temp set FHHeJi=0'" & vbCrLf

            ' Unlike FillYueJieData, FChaiQiang is not summed here. Distinct year, month and value
            ' rows are joined, so FHChaiQiang takes a FChaiQiang value of that month.
            sql += "set @str5='update a set  a.FHChaiQiang=b.FChaiQiang   from #Temp a,(select distinct fyear,fmonth ,FChaiQiang from  yajinyueEx  ) b where a.fyear=b.fyear and a.fmonth=b.fmonth ' + CHAR(13) + CHAR(10) " & vbCrLf
            sql += "WHILE @@FETCH_STATUS = 0" & vbCrLf
            sql += "begin" & vbCrLf
            sql += "set @str1=@str1+',FHType' + convert(varchar(2),@i) + ' decimal(18,8)'" & vbCrLf


            sql += "set @str4=@str4+'+isnull(FHType' + convert(varchar(2),@i) + ',0)'" & vbCrLf
            sql += "set @str2=@str2+ CHAR(13) + CHAR(10)+'update a set a.FHType' + convert(varchar(2),@i)+'='+'b.FLAmount from #Temp a ," & vbCrLf
            ' Each category's update filters yajinyueEx by the category's Tgroup FID, and writes
            ' into the FHType column numbered in fno order.
            sql += "yajinyueEx b where a.fyear=b.fyear and a.fmonth=b.fmonth and b.ftypeid=' +convert(varchar(10),@FID)  " & vbCrLf

            sql += "set @i=@i+1" & vbCrLf
            sql += "FETCH NEXT FROM MyCrsrRef1 into @FID,@FName" & vbCrLf
            sql += "End" & vbCrLf
            sql += "CLOSE MyCrsrRef1 " & vbCrLf
            sql += "DEALLOCATE MyCrsrRef1" & vbCrLf
            sql += "set @str1=@str1+',FHHeJi decimal(18,8),FHChaiQiang decimal(18,8))'" & vbCrLf
            sql += "set @str1=@str1+ CHAR(13) + CHAR(10) " & vbCrLf
            sql += "set @str2=@str2+ CHAR(13) + CHAR(10)" & vbCrLf
            sql += "set @str3='" & vbCrLf & Sql1 & "' + CHAR(13) + CHAR(10)"
            sql += "set @str4=@str4+CHAR(13) + CHAR(10)" & vbCrLf
            ' Must stay a single exec so #Temp survives from its create to the closing select.
            sql += "exec  (@str1+@str3+ @str2 +@str4 + @str5 +' select fyear FHYear,fmonth FHMonth,* from #Temp order by fyear,fmonth ')"
            Me.m_Trans.m_Bill.FillDataToGrid(BaseFunction.GetDataSet(sql, "DefaultTable"))
            m_Trans.m_Bill.m_SQL = sql
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub
    ''' <summary>
    ''' Monthly summary of fiyajin taken in (fhjine) and refunded (fhtuiamount), pivoted by fhtypeid
    ''' into paired columns for the chosen month range.
    ''' </summary>
    Private Sub FillFenLei()
        Try
            Dim fm As frmMingXi
            fm = New frmMingXi
            Dim Sql1 As String = ""
            '   查询时弹出的参数窗体用于确定月份范围,.
            fm.ShowDialog()
            If fm.m_OK = False Then Exit Sub
            ' FHDate is built as year, '-' and an unpadded month, so month 3 shows as '-3'.
            ' Ordering comes from the group by columns, not from this text.
            Dim sql As String = "select convert(varchar(4),cc.fyear)+'-'+convert(varchar(2),cc.fmonth) FHDate ,sum(FHShouCaQiang) FHShouCaQiang,"
            sql += "sum(FHTuiChaiQiang) FHTuiChaiQiang,sum(FHShouShuiDian) FHShouShuiDian,sum(FHTuiShuiDian) FHTuiShuiDian,sum(FHShouWuYe) FHShouWuYe,"
            sql += "sum(FHTuiWuYe) FHTuiWuYe,sum(FHShouGuanLi) FHShouGuanLi,sum(FHTuiGuianLi) FHTuiGuianLi from (" & vbCrLf
            ' Each CASE sends a row's sum into the one column for its type and zero elsewhere, so
            ' the outer sum per month collapses the types into one row.
            sql += "select a.fyear,a.fmonth, (case when a.fhtypeid=7 then FInamount else 0 end) FHShouCaQiang, (case when a.fhtypeid=7 then FOutamount else 0 end) FHTuiChaiQiang" & vbCrLf
            sql += ",(case when a.fhtypeid=18 then FInamount else 0 end) FHShouShuiDian, (case when a.fhtypeid=18 then FOutamount else 0 end) FHTuiShuiDian" & vbCrLf
            sql += ",(case when a.fhtypeid=19 then FInamount else 0 end) FHShouWuYe, (case when a.fhtypeid=19 then FOutamount else 0 end) FHTuiWuYe" & vbCrLf
            ' FHShouGuanLi takes takings of type 4, while FHTuiGuianLi takes refunds of type 5.
            sql += ",(case when a.fhtypeid=4 then FInamount else 0 end) FHShouGuanLi, (case when a.fhtypeid=5 then FOutamount else 0 end) FHTuiGuianLi" & vbCrLf
            sql += "from" & vbCrLf
            ' Sums are first grouped by year, month and type. isnull makes missing amounts count
            ' as zero, so they do not blank a whole sum.
            sql += "(select year(fhdate) fyear,month(fhdate) fmonth, a.fhtypeid, sum(isnull(fhjine,0)) FInamount,sum(isnull(fhtuiamount,0)) FOutamount from fiyajin a " & vbCrLf
            sql += "group by  year(fhdate),month(fhdate),a.fhtypeid  ) a left outer join " & vbCrLf
            sql += "(select year(fhdate) fyear,fhtypeid,month(fhdate) fmonth,sum(fhjine) famount from GuanLiFei group by year(fhdate),month(fhdate),fhtypeid) b" & vbCrLf
            sql += "on a.fyear=b.fyear and a.fmonth=b.fmonth where 1=1" & vbCrLf
            ' Months are compared as year*12+month, which keeps ranges that span a year boundary
            ' in order. For example, March of year Y is Y*12+3, and both ends of the range are
            ' inclusive.
            sql += " and a.fyear*12+a.fmonth >=" & fm.Date1.Year * 12 + fm.Date1.Month & " and a.fyear*12+a.fmonth <=" & fm.Date2.Year * 12 + fm.Date2.Month & vbCrLf
            sql += ") cc group by fyear,fmonth order by fyear,fmonth"
            Me.m_Trans.m_Bill.FillDataToGrid(BaseFunction.GetDataSet(sql, "DefaultTable"))
            m_Trans.m_Bill.m_SQL = sql
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub
    '2010-04-13 住户压金，住户欠费 设为简单显示
    Private Sub FillFenLeiEx()
        Try
            Dim fm As frmYuefilter
            fm = New frmYuefilter
            Dim Sql1 As String = ""
            ' m_TemID is set on the dialog before it is shown, so the dialog knows which template
            ' is asking.
            fm.m_TemID = 1000009
            '   查询时弹出的参数窗体用于确定月份范围,.
            fm.ShowDialog()
            If fm.m_OK = False Then Exit Sub
            ' Every output row carries the same literal period text, made of both dates as
            ' yyyy-MM-dd joined by 到, followed by the group number, the group name and the summed
            ' columns.
            Dim sql As String = "select  '" & Format(fm.Date1.Date, "yyyy-MM-dd") & "到" & Format(fm.Date2.Date, "yyyy-MM-dd") & "'FHqiJian, t2.fno FTrandNo,t2.fname FHTrade,a1.* from ("

            ' Middle level: sums the per-receipt columns for each bsdangkou parent. FHHeJi is the
            ' net of takings minus refunds.
            sql += vbCrLf & "select b.FParentid ,sum(FHGongBen) FHGongBen,sum(FHDaiShou) FHDaiShou,sum(FHShiShou) FHFHShiShou,sum(FHShiJiaoFei) FHShiJiaoFei," & _
                vbCrLf & "sum(FHShuiDian) FHShuiDian,sum(FHCaiQiang) FHCaiQiang,sum(FHShuiDianTui) FHShuiDianTui,sum(FHWuYe) FHWuYe,sum(a.FHWeiSheng) FHWeiSheng" & _
                vbCrLf & ",sum(FHTuiWuYe) FHTuiWuYe,sum(FHTuiChaqiang) FHTuiChaqiang,sum(FHShouHeJi) FHShouHeJi,sum(FHTuiHeji) FHTuiHeji ,sum(FHShouHeJi-FHTuiHeji) FHHeJi from ("

            ' Innermost level: one row per View_FiShouFei receipt. Fee items 108 and 69 are
            ' pivoted from FiShouFeiEntry (b), and deposit items 18, 19 and 7 are pivoted from
            ' FiShouYaJin (c), taking in and refunds separately. isnull keeps a missing part from
            ' nulling the totals.
            sql += vbCrLf & "select a.fhdangkouid,FHGongBen,FHDaiShou,FHShiShou,b.FHShiJiaoFei,b.FHWeiSheng,c.*," & _
                vbCrLf & "isnull(FHDaiShou,0)+isnull(FHGongBen,0)+isnull(FHShiShou,0)+isnull(FHShiJiaoFei,0)+isnull(FHWeiSheng,0)+isnull(FHShuiDian,0)+isnull(FHWuYe,0)+isnull(FHCaiQiang,0) FHShouHeJi" & _
                vbCrLf & ",isnull(FHShuiDianTui,0)+isnull(FHTuiWuYe,0)+isnull(FHTuiChaqiang,0) FHTuiHeji" & _
                vbCrLf & "from View_FiShouFei a left join (" & _
                vbCrLf & "select FEID,Sum(FHShiJiaoFei) FHShiJiaoFei,sum(FHWeiSheng)FHWeiSheng from (" & _
                vbCrLf & "select FEID,feitemid,(case when feitemid=108 then FEShiJiaoFei else 0 end) FHShiJiaoFei," & _
                vbCrLf & "(case when feitemid=69 then FEShiJiaoFei else 0 end) FHWeiSheng" & _
                vbCrLf & "from" & _
                vbCrLf & "(select FEID,feitemid,sum(FEShiJiaoFei) FEShiJiaoFei from FiShouFeiEntry a inner join View_FiShouFei b on a.feid=b.fid where b.fhdate>='" & Format(fm.Date1.Date, "yyyy-MM-dd") & "' and b.fhdate<='" & Format(fm.Date2.Date, "yyyy-MM-dd") & "' group by feid,feitemid) t1) t2" & _
                vbCrLf & "group by  t2.FEID) b on a.fid=b.feid" & _
                vbCrLf & "left join (" & _
                vbCrLf & "select FEID,sum(FHCaiQiang) FHCaiQiang,sum(FHShuiDianTui) FHShuiDianTui,sum(FHShuiDian) FHShuiDian," & _
                vbCrLf & "sum(FHWuYe) FHWuYe,sum(FHTuiWuYe) FHTuiWuYe,sum(FHTuiChaqiang) FHTuiChaqiang from (" & _
                vbCrLf & "select FEID,feitemid,(case when feitemid=18 then FEShouYajin else 0 end) FHShuiDian," & _
                vbCrLf & "(case when feitemid=19 then FEShouYajin else 0 end) FHWuYe,(case when feitemid=7 then FEShouYajin else 0 end) FHCaiQiang," & _
                vbCrLf & "(case when feitemid=18 then FETuiYaJin else 0 end) FHShuiDianTui," & _
                vbCrLf & "(case when feitemid=19 then FETuiYaJin else 0 end) FHTuiWuYe,(case when feitemid=7 then FETuiYaJin else 0 end) FHTuiChaqiang" & _
                vbCrLf & "from" & _
                vbCrLf & "(select FEID,feitemid,0 FEShiJiaoFei,sum(FEShouYajin) FEShouYajin,sum(FETuiYaJin) FETuiYaJin from FiShouYaJin a inner join View_FiShouFei b on a.feid=b.fid where b.fhdate>='" & Format(fm.Date1.Date, "yyyy-MM-dd") & "' and b.fhdate<='" & Format(fm.Date2.Date, "yyyy-MM-dd") & "' group by feid,feitemid) t1) t2" & _
                vbCrLf & "group by  t2.FEID" & _
                vbCrLf & ") c on a.fid=c.feid"

            ' The same inclusive date range is applied to the receipts here and inside both item
            ' subqueries, so the joined sums cover one period.
            sql += vbCrLf & "where a.fhdate>='" & Format(fm.Date1.Date, "yyyy-MM-dd") & "' and a.fhdate<='" & Format(fm.Date2.Date, "yyyy-MM-dd") & "'"

            ' Receipts whose FHDangKouID has no bsdangkou row get a null parent and group together
            ' under null.
            sql += vbCrLf & ") a left join bsdangkou b on a.fhdangkouid=b.fid"

            ' The inner join keeps only parents with a tgroup row, which drops the null-parent
            ' group. Rows are ordered by the group's fno.
            sql += vbCrLf & "group by b.fparentid ) a1  inner join tgroup t2  " & _
                        vbCrLf & "on a1.FParentID=t2.fid order by t2.fno"
            Me.m_Trans.m_Bill.FillDataToGrid(BaseFunction.GetDataSet(sql, "DefaultTable"))
            m_Trans.m_Bill.m_SQL = sql
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub
    '2010-03-14 增加查询住户欠费信息
    Private Sub FillQianFei()
        ' Lists contracts running in the chosen year together with the last date paid on item 69.
        ' Rows paid up to the contract end or through 31 December are dropped.
        Try
            Dim fm As frmfilterQianfei
            fm = New frmfilterQianfei
            Dim Sql1 As String = ""
            '   查询时弹出的参数窗体用于确定月份范围,.
            fm.ShowDialog()
            If fm.m_OK = False Then Exit Sub
            ' Only the year of m_Date1 is used. Every contract or entry whose start year is at or
            ' before it, and whose end year is at or after it, counts.
            Dim FYear As String = Year(fm.m_Date1).ToString
            '定义变量
            Dim sql As String
            ' An empty m_FNo means all groups. Otherwise contracts are limited to FHDangKouID rows
            ' whose parent tgroup has that fno, with quotes doubled inside the literal.
            If fm.m_FNo = "" Then
                sql = "select distinct FHDangKouID,FHChengZu,FHQiZu,FHDaoDate,-1 FID,convert(datetime,'1922-01-01') FHShangCi,a.fid FHHeTongID  into #Temp from sahetong a " & _
            " where year(FHQiZu)<=" & FYear & " and year(FHDaoDate)>=" & FYear & vbCrLf
            Else
                sql = "select distinct FHDangKouID,FHChengZu,FHQiZu,FHDaoDate,-1 FID,convert(datetime,'1922-01-01') FHShangCi,a.fid FHHeTongID  into #Temp from sahetong a " & _
            "inner join bsdangkou b on a.FHDangKouID=b.fid inner join tgroup c on b.fparentid=c.fid where c.fno= '" & fm.m_FNo.Replace("'", "''") & "' " & _
            " and year(a.FHQiZu)<=" & FYear & " and year(a.FHDaoDate)>=" & FYear & vbCrLf
            End If

            sql += "declare @FHDangKouID int,@FHChengZu varchar(100),@FHQiZu datetime,@FHDaoDate datetime" & vbCrLf
            sql += "declare @FID int,@i int" & vbCrLf
            sql += "declare @FLDate datetime" & vbCrLf
            sql += "set @i=0" & vbCrLf
            ' Rows with FID=-1 are still unprocessed. Each pass fills in one key group of contract
            ' date and tenant fields, and every row sharing those four values is updated together,
            ' so the loop advances.
            sql += "while exists(select * from #Temp where FID=-1)" & vbCrLf
            sql += "begin" & vbCrLf
            ' A SELECT that assigns variables and matches no rows leaves them unchanged. Resetting
            ' @FID here stops the previous row's receipt from carrying over to a contract with no
            ' item-69 entry.
            sql += "set @FID=0" & vbCrLf
            sql += "select top 1 @FHDangKouID=FHDangKouID,@FHChengZu=FHChengZu,@FHQiZu=FHQiZu,@FHDaoDate=FHDaoDate from #Temp where FID=-1" & vbCrLf
            sql += "select top 1 @FID=fid from View_FiShouFei a inner join FiShouFeiEntry b on a.fid=b.feid  " & vbCrLf
            sql += "where a.FHDangKouID=@FHDangKouID and FHChengZu=@FHChengZu and FHQiZu=@FHQiZu and FHDaoDate=@FHDaoDate and b.feitemid=69 and year(FEJiaoFei)<=" & FYear & " and year(FEJiaoFeiDDate)>=" & FYear & "  order by fid desc" & vbCrLf
            ' A contract with no matching receipt gets FID 0, which moves it out of the -1 set.
            sql += "update #Temp set FID=isnull(@FID,0) where FHDangKouID=@FHDangKouID and FHChengZu=@FHChengZu and FHQiZu=@FHQiZu and FHDaoDate=@FHDaoDate" & vbCrLf

            ' The paid-through date is the FEJiaoFeiDDate of the highest feindex item-69 entry on
            ' that receipt. For FID 0 nothing matches and @FLDate stays null.
            sql += "select top 1 @FLDate=FEJiaoFeiDDate  from FiShouFeiEntry where feid=@FID and feitemid=69 order by feindex desc" & vbCrLf
            sql += "if not @FLDate is null" & vbCrLf
            sql += "update #Temp set FHShangCi=@FLDate where FHDangKouID=@FHDangKouID and FHChengZu=@FHChengZu and FHQiZu=@FHQiZu and FHDaoDate=@FHDaoDate" & vbCrLf
            sql += "set @i=@i+1" & vbCrLf
            ' Cleared each pass for the same reason as @FID: a no-row select would otherwise reuse
            ' the previous contract's date.
            sql += "set @FLDate=null" & vbCrLf
            sql += "if @i=5000" & vbCrLf
            sql += "Return" & vbCrLf
            sql += "End" & vbCrLf
            ' A contract whose end date is on or before its paid-through date has nothing
            ' outstanding and is removed.
            sql += "delete from #Temp where FHDaoDate<=FHShangCi" & vbCrLf
            ' Contracts paid exactly through 31 December of the report year are removed as well.
            sql += "delete from #Temp where FHShangCi='" & FYear & "-12-31'" & vbCrLf
            ' 1922-01-01 was only the initial marker for "no paid-through date found", so rows
            ' that still carry it show an empty FHShangCi.
            sql += "update #Temp set FHShangCi=null where FHShangCi='1922-01-01'" & vbCrLf
            ' FHWeiShouDate is returned as an empty text column. FHMianYuanYin and FName come from
            ' the latest receipt's FHMianYuanYinID.
            sql += "select a.*,t1.FNo FHDangKou,t1.FHDangHao FHDangKouName,b.FHShenFen FHShenFen,b.FHLianZu, t3.FName FHTrade,t3.FNO FHTradeNo,t2.FNo FHMianYuanYin,t2.FName FName,b.FHZuJin FHZujin,b.FHQianKuan" & vbCrLf
            sql += ",'' FHWeiShouDate" & vbCrLf
            sql += "from #Temp a inner join BsDangKou t1 on a.FHDangKouID=t1.FID" & vbCrLf
            sql += "left join sahetong b on a.FHHeTongID=b.fid" & vbCrLf
            sql += "left join View_FiShouFei b1 on a.fid=b1.fid" & vbCrLf
            sql += "left join TGroup t3 on t1.FParentID= t3.FID " & vbCrLf
            sql += "left join BsSubmessage t2 on b1.FHMianYuanYinID=t2.FID order by t1.fno" & vbCrLf
            ' The drop comes after the final select, so the result set is already produced when
            ' #temp goes away.
            sql += "drop table #temp" & vbCrLf
            Me.m_Trans.m_Bill.FillDataToGrid(BaseFunction.GetDataSet(sql, "DefaultTable"))
            m_Trans.m_Bill.m_SQL = sql
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub
    ''' <summary>
    ''' Dispatches the Filter button by template id. Each matching branch sets the ByRef bCancel
    ''' flag to True and then runs its own query. Templates not listed leave bCancel untouched.
    ''' Because the ids differ, at most one branch runs per click.
    ''' </summary>
    Private Sub m_Trans_AEvButtonClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean) Handles m_Trans.AEvButtonClick
        ' Template 1000003 and template 45 share FillYueJieDataEx.
        If m_Trans.m_Bill.m_TempID = 1000003 AndAlso e.ClickedItem.Name = "Filter" Then
            bCancel = True
            FillYueJieDataEx()
        End If
        If m_Trans.m_Bill.m_TempID = 45 AndAlso e.ClickedItem.Name = "Filter" Then
            bCancel = True
            FillYueJieDataEx()
        End If
        If m_Trans.m_Bill.m_TempID = 47 AndAlso e.ClickedItem.Name = "Filter" Then
            bCancel = True
            FillFenLei()
        End If
        If m_Trans.m_Bill.m_TempID = 1000009 AndAlso e.ClickedItem.Name = "Filter" Then
            bCancel = True
            FillFenLeiEx()
        End If
        If m_Trans.m_Bill.m_TempID = 1000008 AndAlso e.ClickedItem.Name = "Filter" Then
            bCancel = True
            FillQianFei()
        End If
        If m_Trans.m_Bill.m_TempID = 1000007 AndAlso e.ClickedItem.Name = "Filter" Then
            bCancel = True
            Query1000007()
        End If
        If m_Trans.m_Bill.m_TempID = 1000005 AndAlso e.ClickedItem.Name = "Filter" Then
            bCancel = True
            FillQianZLHY()
        End If
    End Sub
    ''' <summary>
    ''' A double-click in template 43's grid opens template 33 for the current row.
    ''' </summary>
    Private Sub m_Trans_AEvDGDoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean) Handles m_Trans.AEvDGDoubleClick
        If m_Trans.m_Bill.m_TempID = 43 Then
            ShowYaJinData(33)
        End If
    End Sub
    ''' <summary>
    ''' Opens the template numbered FID through ClsPub.ShowFrom. The Hashtable carries FillData=1
    ''' and the current grid row's FHDangKou value under the key FHDangKouNO.
    ''' </summary>
    Private Sub ShowYaJinData(ByVal FID As Integer)
        Try
            Dim CCB As New ClsPub
            Dim ht As New Hashtable
            ht("FillData") = 1
            ' The key name FHDangKouNO matches the key checked by m_Trans_AEvFormLoadEnd for
            ' template 33.
            ht("FHDangKouNO") = m_Trans.m_Bill.DG.GetGridCurrentRowCellValue("FHDangKou")
            CCB.ShowFrom(Nothing, True, "ShowSelf3333", FID, ht)
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub
    ''' <summary>
    ''' Runs once the form has loaded. For template 33 opened with an FHDangKouNO parameter, it
    ''' narrows the existing query and reloads the grid.
    ''' </summary>
    Private Sub m_Trans_AEvFormLoadEnd() Handles m_Trans.AEvFormLoadEnd
        '压金查看
        If (m_Trans.m_Bill.m_TempID = 33) AndAlso Not m_Trans.m_Bill.m_ParCol Is Nothing AndAlso m_Trans.m_Bill.m_ParCol.Contains("FHDangKouNO") Then
            ' The filter is appended with a leading "and" on alias t2, so m_SQL must already end
            ' in a where clause that has a t2 table. Concatenating "" turns a missing value into
            ' an empty string, and quotes are doubled.
            m_Trans.m_Bill.m_SQL = m_Trans.m_Bill.m_SQL & " and t2.FNo='" & (m_Trans.m_Bill.m_ParCol("FHDangKouNO") & "").Replace("'", "''") & "'"
            m_Trans.m_Bill.FillDataToGrid(BaseFunction.GetDataSet(m_Trans.m_Bill.m_SQL, "DefaultTable"))
        End If

    End Sub


    ''' <summary>
    ''' Per-contract arrears for the chosen year. It sums paid, waived and other amounts from
    ''' View_FiShouFei up to that year, attaches the latest receipt's waiver reason and remark, and
    ''' lists FHDangKouID rows with no contract as blank rows.
    ''' </summary>
    Private Sub FillQianZLHY()
        Try
            Dim fm As frmFilterZLHY
            fm = New frmFilterZLHY
            Dim FirFilter As String = ""
            '   查询时弹出的参数窗体用于确定月份范围,.
            fm.ShowDialog()
            If fm.m_OK = False Then Exit Sub
            Dim FYear As String = fm.m_Date1.Year.ToString
            ' FirFilter starts with "and c.fno", so it only fits where tgroup is aliased c. Both
            ' the initial select and the later filler insert use that alias.
            If fm.m_FNo.Trim <> "" Then
                FirFilter = "and c.fno='" & fm.m_FNo.Replace("'", "''") & "'"
            End If

            '定义变量
            Dim sql As String = " select  FHDangKouID,FHChengZu,FHQiZu,FHDaoDate, convert(decimal(18,10),0.0) FHDaiShou,convert(decimal(18,10),0.0) FHGongBen,convert(decimal(18,10),0.0) FHShiShou,"
            ' SELECT INTO takes column types from the expressions, so the converts give the
            ' placeholder columns decimal and varchar(100) types wide enough for the updates that
            ' follow. FID 0 marks a row as not yet processed.
            sql += vbCrLf & " convert(decimal(18,10),0.0) FHMianAmount ,0 FID,convert(varchar(100),'') FHRemark,convert(varchar(100),'') FHMianName "
            sql += vbCrLf & "into #Temp from View_FiShouFei a inner join bsdangkou b on a.FHDangKouID=b.fid "
            sql += vbCrLf & "inner join tgroup c on b.fparentid=c.fid where 1=1"
            ' The year test keeps only contracts whose start year is at or before the report year
            ' and whose end year is at or after it.
            sql += vbCrLf & "and ((year(FHQiZu)<=" & FYear & " and year(FHDaoDate)>=" & FYear & ")"
            sql += vbCrLf & ") " & FirFilter
            sql += vbCrLf & "group by FHDangKouID,FHChengZu,FHQiZu,FHDaoDate"
            ' Amounts are summed over all receipts dated in or before the report year, so they are
            ' cumulative and not just for that year. isnull turns a missing match into 0.
            sql += vbCrLf & "update a set  a.FHDaiShou=isnull(b.FHDaiShou,0),a.FHGongBen=isnull(b.FHGongBen,0),a.FHShiShou=isnull(b.FHShiShou,0),a.FHMianAmount=isnull(b.FHMianAmount,0)"
            sql += vbCrLf & "from #Temp a ,(select sum(FHDaiShou) FHDaiShou,sum(FHGongBen) FHGongBen,sum(FHShiShou) FHShiShou,sum(FHMianAmount) FHMianAmount"
            sql += vbCrLf & ",FHDangKouID,FHChengZu,FHQiZu,FHDaoDate from View_FiShouFei where year(FHDate)<=" & FYear & "  group by FHDangKouID,FHChengZu,FHQiZu,FHDaoDate) b"
            sql += vbCrLf & "where(a.FHDangKouID = b.FHDangKouID And a.FHChengZu = b.FHChengZu And a.FHQiZu = b.FHQiZu And a.FHDaoDate = b.FHDaoDate)"

            sql += vbCrLf & "declare @FHDangKouID int,@FHChengZu varchar(100),@FHQiZu datetime,@FHDaoDate datetime"
            sql += vbCrLf & "declare @FID int,@i int"
            sql += vbCrLf & "set @i=0"
            ' Each pass takes one unprocessed key group, sets FID to that group's highest receipt
            ' fid, and so moves it out of the FID=0 set. The rows came from View_FiShouFei with
            ' the same keys, so a receipt is found.
            sql += vbCrLf & "while exists(select * from #Temp where FID=0)"
            sql += vbCrLf & "begin"
            sql += vbCrLf & "select top 1 @FHDangKouID=FHDangKouID,@FHChengZu=FHChengZu,@FHQiZu=FHQiZu,@FHDaoDate=FHDaoDate from #Temp where FID=0"
            sql += vbCrLf & "select top 1 @FID=fid from View_FiShouFei where FHDangKouID=@FHDangKouID and FHChengZu=@FHChengZu and FHQiZu=@FHQiZu and FHDaoDate=@FHDaoDate order by fid desc"
            sql += vbCrLf & "update #Temp set FID=@FID where FHDangKouID=@FHDangKouID and FHChengZu=@FHChengZu and FHQiZu=@FHQiZu and FHDaoDate=@FHDaoDate"
            ' FHMianName is the name of the first waiver reason found among that contract's
            ' receipts, ignoring reason ids 0 or below and 82. Only the row whose fid was just set
            ' is written.
            sql += vbCrLf & "update #Temp set FHMianName=(select top 1 t2.fname from View_FiShouFei a,BsSubmessage t2 where a.FHDangKouID=@FHDangKouID and a.FHChengZu=@FHChengZu "
            sql += vbCrLf & "and a.FHQiZu=@FHQiZu and a.FHDaoDate=@FHDaoDate and a.FHMianYuanYinID=t2.FID and a.FHMianYuanYinID>0 and a.FHMianYuanYinID<>82) where fid=@FID"
            sql += vbCrLf & "set @i=@i+1"
            sql += vbCrLf & "if @i=10000"
            sql += vbCrLf & "Return"
            sql += vbCrLf & "End"

            ' The remark is taken from the latest receipt chosen in the loop.
            sql += vbCrLf & "update a set a.FHRemark=b.FHRemark  from #Temp a ,View_FiShouFei b where a.fid=b.fid"

            ' FHDangKouID rows with no contract row in #Temp are added with zero amounts and FID
            ' 0, under the same group filter. This gives them null receipt fields in the final
            ' join.
            sql += vbCrLf & "insert into #Temp(FHDangKouID,FID,FHChengZu,FHQiZu,FHDaiShou,FHGongBen,FHShiShou,FHMianAmount) select a.fid,0,'',null,0,0,0,0 from bsdangkou a inner join tgroup c on a.fparentid=c.fid  where a.fid not in (select FHDangKouID from #Temp)  " + FirFilter

            ' FHQianKuan is rent minus paid minus waived; for example FHZuJin 1200, FHShiShou 800
            ' and FHMianAmount 100 give 300. Filler rows have no receipt, so their FHZuJin and
            ' FHQianKuan are null.
            sql += vbCrLf & "select * from (select a.*,t1.FNo FHDangKou,t1.FHDangHao FHDangKouName,b.FHShenFen,b.FHLianZu,b.FHDate, t3.FName FHTrade,t3.FNO FHTradeNo,t2.FNo FHMianYuanYin,t2.FName FName,b.FHZuJin FHZujin,b.FHZuJin-a.FHShiShou-a.FHMianAmount FHQianKuan" & _
                    vbCrLf & "from #Temp a inner join BsDangKou t1 on a.FHDangKouID=t1.FID" & _
                    vbCrLf & "left join View_FiShouFei b on a.fid=b.fid" & _
                    vbCrLf & "left join TGroup t3 on t1.FParentID= t3.FID " & _
                    vbCrLf & "left join BsSubmessage t2 on b.FHMianYuanYinID=t2.FID) a where 1=1 order by a.FHDangKou"

            Me.m_Trans.m_Bill.FillDataToGrid(BaseFunction.GetDataSet(sql, "DefaultTable"))
            m_Trans.m_Bill.m_SQL = sql
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub
    ''' <summary>
    ''' Builds a twelve-month grid per FHDangKouID row for the chosen year. It spreads each item-69
    ''' entry's paid amount over its months, from the last month backwards. It can optionally keep
    ''' only rows with unpaid months.
    ''' </summary>
    Private Sub Query1000007()
        Try
            Dim fm As frmfilterQianfei
            fm = New frmfilterQianfei
            Dim Sql1 As String = ""
            fm.ShowDialog()
            If fm.m_OK = False Then Exit Sub
            Dim FYear As String = Year(fm.m_Date1).ToString
            Dim sql As String

            ' nocount on stops the many inserts and updates from returning row-count messages
            ' ahead of the final select.
            sql += vbCrLf & "set nocount on"
            ' #Temp holds one row per bsdangkou row. Its identity FID numbers those rows 1..n in
            ' fno order, and the outer loop walks that order.
            sql += vbCrLf & "create table #Temp(FID int identity(1,1),FDID int,FHYueFen1 varchar(10),FHYueFen2 varchar(10),FHYueFen3 varchar(10),FHYueFen4 varchar(10),FHYueFen5 varchar(10),FHYueFen6 varchar(10),FHYueFen7 varchar(10),FHChengZu varchar(100),FHZheRen varchar(300),FHLianZu varchar(100)"
            sql += vbCrLf & ",FHYueFen8 varchar(10),FHYueFen9 varchar(10),FHYueFen10 varchar(10),FHYueFen11 varchar(10),FHYueFen12 varchar(10))"
            ' #ShouKuan is emptied and refilled for each FHDangKouID row. #SMonth collects one
            ' text cell per row and month.
            sql += vbCrLf & "create table #ShouKuan(FID int identity(1,1),FEID int,FIndex int )"
            sql += vbCrLf & "Create table #SMonth(FID int ,FMonth int,FKuan varchar(50))"
            sql += vbCrLf & "insert into #Temp(FDID)"
            ' An empty m_FNo takes every bsdangkou row. Otherwise only rows whose parent tgroup
            ' fno matches are taken. The left join means rows without a parent appear only in the
            ' unfiltered case.
            If fm.m_FNo = "" Then
                sql += vbCrLf & "select a.fid from bsdangkou a left join tgroup b on a.fparentid=b.fid where 1=1     order by a.fno"
            Else
                sql += vbCrLf & "select a.fid from bsdangkou a left join tgroup b on a.fparentid=b.fid where 1=1   And b.FNo='" & fm.m_FNo.Trim.Replace("'", "''") & "'   order by a.fno"
            End If
            sql += vbCrLf & "declare @i int,@Count int,@FID int,@FEID int,@FIndex int,@k int,@Count1 int,@j int"
            sql += vbCrLf & "declare @Yue decimal(18,2)"
            sql += vbCrLf & "declare @ShiShou decimal(18,2),@MianShou decimal(18,2),@FHYingShou decimal(18,2)"
            sql += vbCrLf & "declare @BMonth int ,@EndMonth int"
            sql += vbCrLf & "declare @MianShouYuanYin varchar(50)"
            sql += vbCrLf & "set @i=1"
            ' @i runs over #temp's identity values, which are 1..@Count because #temp is filled
            ' once without deletes.
            sql += vbCrLf & "select @Count=count(*) from #temp"
            sql += vbCrLf & "while @i<=@Count"
            sql += vbCrLf & "begin"
            ' @FID is the bsdangkou id of the row being processed, and it is the key written into
            ' #SMonth.
            sql += vbCrLf & "select @FID=FDID from #temp where fid=@i"
            sql += vbCrLf & "delete from #ShouKuan"
            ' Only item-69 entries whose period overlaps the report year are collected for this
            ' row.
            sql += vbCrLf & "insert into #ShouKuan(FEID,FIndex) select a.FeID,a.feindex from FiShouFeiEntry a ,View_FiShouFei b where b.FHDangKouID=@FID and a.feid=b.fid and a.feitemid=69  "
            sql += vbCrLf & "and year(a.FEJiaoFei)<=" & FYear & " and year(a.FEJiaoFeiDDate)>=" & FYear & ""
            ' Delete does not reset the identity, so each refill of #ShouKuan numbers from where
            ' the last left off. The range is therefore min(fid) to min(fid)+count-1. If there are
            ' no entries, @k is null and the inner loop is skipped.
            sql += vbCrLf & "select @k=min(fid) from  #ShouKuan"
            '按单位查询首款
            sql += vbCrLf & "select @Count1=count(*) from #ShouKuan"
            sql += vbCrLf & "set @Count1=@Count1+@k-1"
            sql += vbCrLf & "while @k<=@Count1"
            sql += vbCrLf & "begin"
            sql += vbCrLf & "select @FEID=FEID,@FIndex=FIndex from #ShouKuan where fid=@k"
            ' Months are counted from the report year, so an entry from 2026-11 to 2027-02 gives
            ' months 11 to 14 of 2026; months outside 1 to 12 fill no column.
            sql += vbCrLf & "select @ShiShou=FEShiJiaoFei,@MianShou=FEMJIne ,@BMonth=(year(FEJiaoFei)-" & FYear & ")*12+month(FEJiaoFei),@EndMonth=(year(FEJiaoFeiDDate)-" & FYear & ")*12+month(FEJiaoFeiDDate),@FHYingShou=FEYingShou,@MianShouYuanYin=isnull(b.fname,'')"
            sql += vbCrLf & "from FiShouFeiEntry a left join bssubmessage b on a.femianshouid=b.fid where feid=@FEID and feindex=@FIndex"
            sql += vbCrLf & "set @j=0 "
            ' @j walks from the entry's last month back to its first, writing month @EndMonth-@j,
            ' so payment is credited to the latest months first.
            sql += vbCrLf & "while @j<=(@EndMonth-@BMonth)"
            sql += vbCrLf & "begin"

            '2010-06-26 修改欠费的计算公式
            sql += vbCrLf & "if @ShiShou=0 "
            ' An entry with nothing paid marks every one of its months with the waiver reason name
            ' followed by 免收.
            sql += vbCrLf & "insert into #SMonth values(@FID,@EndMonth-@j,@MianShouYuanYin+'免收')"
            sql += vbCrLf & "Else"
            sql += vbCrLf & "begin"
            ' With FEShiJiaoFei 250, FEYingShou 100 and months 1..4, month 4 shows 100, month 3
            ' shows 100, month 2 shows the remaining 50, and month 1 gets the 免收 text.
            sql += vbCrLf & "if @ShiShou-@FHYingShou*(@j+1)>=0"
            sql += vbCrLf & "insert into  #SMonth values(@FID,@EndMonth-@j,convert(varchar(50),round(@FHYingShou,2)))"
            sql += vbCrLf & "Else"
            sql += vbCrLf & "begin"
            sql += vbCrLf & "if @ShiShou-@FHYingShou*(@j+1)<0 and @ShiShou-@FHYingShou*@j>0"
            sql += vbCrLf & "insert into  #SMonth values(@FID,@EndMonth-@j,convert(varchar(50),round(@ShiShou-@FHYingShou*@j,2)))"
            sql += vbCrLf & "Else"
            sql += vbCrLf & "insert into #SMonth values(@FID,@EndMonth-@j,@MianShouYuanYin+'免收')"
            sql += vbCrLf & "End"
            sql += vbCrLf & "End"

            sql += vbCrLf & "set @j=@j+1"
            sql += vbCrLf & "End"
            sql += vbCrLf & "set @k=@k+1"
            sql += vbCrLf & "End"

            ' Tenant fields come from the highest-fid sahetong contract for this FHDangKouID that
            ' spans the report year. They stay null when no such contract exists.
            sql += vbCrLf & "update #Temp set FHZheRen=(select top 1 FZheRen from sahetong b where FHDangKouID=@FID  " & _
                         " And year(FHQiZu)<=" & FYear & " and year(FHDaoDate)>=" & FYear & " " & _
                         " order by fid desc ) where fid=@i"
            sql += vbCrLf & "update #Temp set FHLianZu=(select top 1 FHLianZu from sahetong b where FHDangKouID=@FID  " & _
                       " And year(FHQiZu)<=" & FYear & " and year(FHDaoDate)>=" & FYear & " " & _
                       " order by fid desc ) where fid=@i"
            sql += vbCrLf & "update #Temp set FHChengZu=(select top 1 FHChengZu from sahetong b where FHDangKouID=@FID  " & _
                       " And year(FHQiZu)<=" & FYear & " and year(FHDaoDate)>=" & FYear & " " & _
                       " order by fid desc ) where fid=@i"
            sql += vbCrLf & "set @i=@i+1"
            sql += vbCrLf & "End"
            ' Copies each #SMonth cell into its month column. Months computed outside 1..12 match
            ' none of these updates and stay null.
            sql += vbCrLf & "update a set a.FHYueFen1=b.FKuan from #temp a ,#SMonth b where a.FDID=b.FID and b.FMonth=1 "
            sql += vbCrLf & "update a set a.FHYueFen2=b.FKuan from #temp a ,#SMonth b where a.FDID=b.FID and b.FMonth=2 "
            sql += vbCrLf & "update a set a.FHYueFen3=b.FKuan from #temp a ,#SMonth b where a.FDID=b.FID and b.FMonth=3 "
            sql += vbCrLf & "update a set a.FHYueFen4=b.FKuan from #temp a ,#SMonth b where a.FDID=b.FID and b.FMonth=4 "
            sql += vbCrLf & "update a set a.FHYueFen5=b.FKuan from #temp a ,#SMonth b where a.FDID=b.FID and b.FMonth=5 "
            sql += vbCrLf & "update a set a.FHYueFen6=b.FKuan from #temp a ,#SMonth b where a.FDID=b.FID and b.FMonth=6 "
            sql += vbCrLf & "update a set a.FHYueFen7=b.FKuan from #temp a ,#SMonth b where a.FDID=b.FID and b.FMonth=7 "
            sql += vbCrLf & "update a set a.FHYueFen8=b.FKuan from #temp a ,#SMonth b where a.FDID=b.FID and b.FMonth=8 "
            sql += vbCrLf & "update a set a.FHYueFen9=b.FKuan from #temp a ,#SMonth b where a.FDID=b.FID and b.FMonth=9 "
            sql += vbCrLf & "update a set a.FHYueFen10=b.FKuan from #temp a ,#SMonth b where a.FDID=b.FID and b.FMonth=10 "
            sql += vbCrLf & "update a set a.FHYueFen11=b.FKuan from #temp a ,#SMonth b where a.FDID=b.FID and b.FMonth=11 "
            sql += vbCrLf & "update a set a.FHYueFen12=b.FKuan from #temp a ,#SMonth b where a.FDID=b.FID and b.FMonth=12 "
            '2010-06-09 修改为查询只欠费
            If fm.m_ShowQianFei Then
                ' With m_ShowQianFei set, rows whose twelve months are all filled are removed,
                ' which leaves only rows with at least one empty month.
                sql += vbCrLf & "delete from #temp where FHYueFen1 is not null and FHYueFen2 is not null and FHYueFen3 is not null and FHYueFen4 is not null and FHYueFen5 is not null"
                sql += vbCrLf & "and FHYueFen6 is not null and FHYueFen7 is not null and FHYueFen8 is not null and FHYueFen9 is not null and FHYueFen10 is not null"
                sql += vbCrLf & "and FHYueFen11 is not null and FHYueFen12 is not null"
                ' Rows with no contract tenant in the year are dropped as well.
                sql += vbCrLf & "delete from #temp where FHChengZu is null"
                ' #TempLian holds item-69 entries for the year whose FHLianZhuID is not empty.
                ' Each is walked to drop linked rows whose own entry row has already been removed.
                sql += vbCrLf & "create table #TempLian(FID int identity(1,1),FEID int,FEIndex int,FHLianZhuID varchar(200),FHDangKouID int)"
                sql += vbCrLf & "insert into #TempLian(FEID, FEIndex,FHLianZhuID,FHDangKouID)"
                sql += vbCrLf & "select FEID, FEIndex,FHLianZhuID,a.FHDangKouID from FiShouFeiEntry a ,View_FiShouFei b where  a.feid=b.fid and a.feitemid=69  "
                sql += vbCrLf & "and year(a.FEJiaoFei)<=" & FYear & " and year(a.FEJiaoFeiDDate)>=" & FYear & " and fhlianzhuid<>''"
                sql += vbCrLf & "declare @FDKID varchar(20)"
                sql += vbCrLf & "declare @FDangKouID varchar(200),@FHLianZhuID varchar(200)"
                sql += vbCrLf & "set @FID=1"
                ' @FID is reused here as a counter over #TempLian's identity values, starting at
                ' 1.
                sql += vbCrLf & "while exists(select * from #TempLian where fid=@FID)"
                sql += vbCrLf & "begin"
                sql += vbCrLf & "select @FHLianZhuID=FHLianZhuID,@FDangKouID=FHDangKouID from #TempLian where  fid=@FID"
                ' A plain numeric FHLianZhuID is a single id. When this entry's FHDangKouID row is
                ' no longer in #temp, the row with that id is deleted too.
                sql += vbCrLf & "if isnumeric(@FHLianZhuID)=1"
                sql += vbCrLf & "begin"
                sql += vbCrLf & "if not exists(select * from #temp where FDID=@FDangKouID)"
                sql += vbCrLf & "delete from #temp where FDID=convert(int,@FHLianZhuID)"
                sql += vbCrLf & "End"
                ' A list separated by 、 is consumed piece by piece. For example, '12、15、20' yields
                ' 12, then 15, then the last piece 20, which is handled by the numeric check after
                ' the final split.
                sql += vbCrLf & "while(PATINDEX('%、%',@FHLianZhuID)>0)"
                sql += vbCrLf & "begin"
                ' SUBSTRING from position 0 with length p returns the p-1 characters before the
                ' separator.
                sql += vbCrLf & "set @FDKID=substring(@FHLianZhuID,0,PATINDEX('%、%',@FHLianZhuID))"
                sql += vbCrLf & "if isnumeric(@FDKID)=1"
                sql += vbCrLf & "begin"
                sql += vbCrLf & "if not exists(select * from #temp where FDID=@FDangKouID)"
                sql += vbCrLf & "delete from #temp where FDID=convert(int,@FDKID)"
                sql += vbCrLf & "End"
                ' Drops the first piece and its separator, keeping the rest for the next pass.
                sql += vbCrLf & "set @FHLianZhuID=substring(@FHLianZhuID,PATINDEX('%、%',@FHLianZhuID)+1,len(@FHLianZhuID)-PATINDEX('%、%',@FHLianZhuID))"
                sql += vbCrLf & "if isnumeric(@FHLianZhuID)=1"
                sql += vbCrLf & "begin"
                sql += vbCrLf & "if not exists(select * from #temp where FDID=@FDangKouID)"
                sql += vbCrLf & "delete from #temp where FDID=convert(int,@FHLianZhuID)"
                sql += vbCrLf & "End"
                sql += vbCrLf & "End"
                sql += vbCrLf & "set @FID=@FID+1"
                sql += vbCrLf & "End"
            End If

            ' The inner joins keep only rows that have both a bsdangkou row and a parent tgroup.
            ' Rows are ordered by bsdangkou fno.
            sql += vbCrLf & "select a.*,b.fno FHDangHao,c.fno FHTadeNo,c.fname FHTrandName "
            sql += vbCrLf & "from #temp a inner join bsdangkou b on a.FDID=b.fid inner join tgroup c on b.fparentid=c.fid  "
            sql += vbCrLf & " order by b.fno"
            sql += vbCrLf & "drop table #Temp"
            sql += vbCrLf & "drop table #SMonth"
            sql += vbCrLf & "drop table #ShouKuan"
            ' nocount is restored at the end of the batch, after the final select.
            sql += vbCrLf & "set nocount off"
            Me.m_Trans.m_Bill.FillDataToGrid(BaseFunction.GetDataSet(sql, "DefaultTable"))
            m_Trans.m_Bill.m_SQL = sql
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub


End Class
