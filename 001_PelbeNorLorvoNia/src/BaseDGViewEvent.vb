' Adds per-template behaviour to a bill grid by handling the events of the host's BaseDGViewEvent
' object passed to Init. Toolbar clicks are dispatched on the bill's m_TempID. For deletes, the
' handler writes SQL into m_SaveSqlBefore that reverses the bill's effect on the fzstoreqty stock
' table. For template 10100 it takes over check and uncheck and runs the stock changes itself, and
' other templates open dialogs. On form load it adds or hides buttons, or narrows the bill query
' to the current branch's stores. Stock rows are keyed by store, item, size and colour, and each
' adjustment sums entry quantity and quantity times price per key; Init must run before any event
' fires.
Imports System.Windows.Forms
Imports Pelbenor.PingTai.SyroDor
Imports Pelbenor.PingTai
Imports Pelbenor.PingTai.PelbeNorEnum
Imports PelbeNor.ZentaFen
Imports System.Data

''' <summary>
''' Every handler reaches the bill through m_trans.m_Bill; the only other state is the combo box and
''' table used for size-column filtering.
''' </summary>
Public Class BaseDGViewEvent
    ''' <summary>
    ''' WithEvents lets the Handles clauses below attach to whatever object is stored here; while it
    ''' is Nothing no handler runs, and assigning a new object moves the handlers to it.
    ''' </summary>
    Private WithEvents m_trans As Pelbenor.PingTai.SyroDor.BaseDGViewEvent
    ''' <summary>
    ''' CType throws InvalidCastException when the object is of another type, so a wrong host fails
    ''' here rather than inside a handler.
    ''' </summary>
    Public Sub Init(ByVal o As Object)
        m_trans = CType(o, Pelbenor.PingTai.SyroDor.BaseDGViewEvent)
    End Sub
    ''' <summary>
    ''' Runs for each toolbar click on the bill. The template id picks the branch, and one id can
    ''' match more than one branch, as 10100 is tested twice. Branches that only set m_SaveSqlBefore
    ''' leave bCancel alone, and any exception is shown in a message box instead of propagating.
    ''' </summary>
    Private Sub m_trans_AEvButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean) Handles m_trans.AEvButtonClick
        Try
            If m_trans.m_Bill.m_TempID = 10073 Then
                If e.ClickedItem.Name.ToLower() = "delete" Then
                    ' Subtracts the bill's summed entry quantity, and quantity times header price,
                    ' per store, item, size and colour. For example, entries of 3 and 2 pieces at
                    ' price 10 on one key give FEQty 5 and FAmout 50, so a stock row of 20 pieces
                    ' and 200 becomes 15 and 150. The #FID# token is left in the text, not
                    ' replaced here.
                    Dim strSql As String = "update a set a.FQty=a.FQty-b.FEQty, a.FAmount=a.FAmount-b.FAmout from fzstoreqty a," & vbCrLf
                    strSql += "(select FHStNoID,FHItemNoID,FESize,FEColorNoID,sum(FEQty) FEQty,sum(FEQty*FHPrice) FAmout  from FZInStore a,FZInStoreEntry b where a.fid=b.feid and a.fid=#FID#" & vbCrLf
                    strSql += "group by FHStNoID,FHItemNoID,FESize,FEColorNoID) b where a.fid=b.FHItemNoID and a.FStID=b.FHStNoID and a.FSizeID=b.FESize and a.FColorID=b.FEColorNoID " & vbCrLf

                    ' Only the SQL text is stored; nothing is executed in this handler, so when it
                    ' runs depends on whatever reads m_SaveSqlBefore.
                    m_trans.m_Bill.m_SaveSqlBefore = strSql
                End If
            End If
            If m_trans.m_Bill.m_TempID = 10077 Then
                If e.ClickedItem.Name.ToLower() = "delete" Then
                    ' Mirror of the branch above for FZOutStore: the summed quantities and
                    ' FHStPrice amounts are added to stock rather than subtracted.
                    Dim strSql As String = "update a set a.FQty=a.FQty+b.FEQty, a.FAmount=a.FAmount+b.FAmout from fzstoreqty a," & vbCrLf
                    strSql += "(select FHStNoID,FHItemNoID,FESize,FEColorNoID,sum(FEQty) FEQty,sum(FEQty*FHStPrice) FAmout  from FZOutStore a,FZOutStoreEntry b where a.fid=b.feid and a.fid=#FID#" & vbCrLf
                    strSql += "group by FHStNoID,FHItemNoID,FESize,FEColorNoID) b where a.fid=b.FHItemNoID and a.FStID=b.FHStNoID and a.FSizeID=b.FESize and a.FColorID=b.FEColorNoID " & vbCrLf

                    m_trans.m_Bill.m_SaveSqlBefore = strSql
                End If
            End If
            If m_trans.m_Bill.m_TempID = 10083 Then
                If e.ClickedItem.Name.ToLower() = "delete" Then
                    Dim strSql As String = "update a set a.FQty=a.FQty+b.FEQty, a.FAmount=a.FAmount+b.FAmout from fzstoreqty a," & vbCrLf
                    ' Same add-back as for 10077, but the item id and price come from the entry
                    ' rows (FEItemNoID, FEStPrice) instead of the header.
                    strSql += "(select FHStNoID,FEItemNoID,FESize,FEColorNoID,sum(FEQty) FEQty,sum(FEQty*FEStPrice) FAmout  from FZOutStoreEx a,FZOutStoreExEntry b where a.fid=b.feid and  a.fid=#FID#" & vbCrLf
                    strSql += "group by FHStNoID,FEItemNoID,FESize,FEColorNoID) b where a.fid=b.FEItemNoID and a.FStID=b.FHStNoID and a.FSizeID=b.FESize and a.FColorID=b.FEColorNoID " & vbCrLf

                    m_trans.m_Bill.m_SaveSqlBefore = strSql
                End If
            End If
            If m_trans.m_Bill.m_TempID = 10090 Then
                If e.ClickedItem.Name.ToLower() = "delete" Then
                    Dim strSql As String = "update a set a.FQty=a.FQty-b.FEQty, a.FAmount=a.FAmount-b.FAmout from fzstoreqty a," & vbCrLf
                    ' Same subtraction as for 10073, with item id and price taken from the
                    ' FZInStoreExEntry rows.
                    strSql += "(select FHStNoID,FEItemNoID,FESize,FEColorNoID,sum(FEQty) FEQty,sum(FEQty*FEPrice) FAmout  from FZInStoreEx a,FZInStoreExEntry b where a.fid=b.feid and  a.fid=#FID#" & vbCrLf
                    strSql += "group by FHStNoID,FEItemNoID,FESize,FEColorNoID) b where a.fid=b.FEItemNoID and a.FStID=b.FHStNoID and a.FSizeID=b.FESize and a.FColorID=b.FEColorNoID " & vbCrLf

                    m_trans.m_Bill.m_SaveSqlBefore = strSql
                End If
            End If

            If m_trans.m_Bill.m_TempID = 10100 Then
                If e.ClickedItem.Name.ToLower() = "delete" Then
                    ' Reads the flag from the first row of the first transaction table, and an
                    ' empty table makes Rows(0) throw into the Catch below. When the flag is 1, no
                    ' delete SQL is set here and stock is handled by the check and uncheck code
                    ' further down.
                    If m_trans.m_Bill.m_BsTransactionDs.Tables(0).Rows(0).Item("FUpdateStoreQty") <> 1 Then
                        ' Two statements go into one string: the first subtracts the transfer's
                        ' totals from the FHStNoID store, and the second adds them to the
                        ' FHStNoIDChu store. With 4 pieces at FEStPrice 25, the FHStNoID row loses
                        ' 4 and 100 while the FHStNoIDChu row gains 4 and 100.
                        m_trans.m_Bill.m_SaveSqlBefore = "update a set a.FQty=a.FQty-b.FEQty, a.FAmount=a.FAmount-b.FAmout from fzstoreqty a," & vbCrLf
                        m_trans.m_Bill.m_SaveSqlBefore += "(select FHStNoID,FEItemNoID,FESize,FEColorNoID,sum(FEQty) FEQty,sum(FEQty*FEStPrice) FAmout from FZDiaoBoDan a,FZDiaoBoDanEntry b where a.fid=b.feid and a.fid=#FID#" & vbCrLf
                        m_trans.m_Bill.m_SaveSqlBefore += "group by FHStNoID,FEItemNoID,FESize,FEColorNoID) b where a.fid=b.FEItemNoID and a.FStID=b.FHStNoID and a.FSizeID=b.FESize and a.FColorID=b.FEColorNoID " & vbCrLf
                        m_trans.m_Bill.m_SaveSqlBefore += vbCrLf + "update a set a.FQty=a.FQty+b.FEQty, a.FAmount=a.FAmount+b.FAmout from fzstoreqty a," & vbCrLf
                        m_trans.m_Bill.m_SaveSqlBefore += "(select FHStNoIDChu,FEItemNoID,FESize,FEColorNoID,sum(FEQty) FEQty,sum(FEQty*FEStPrice) FAmout from FZDiaoBoDan a,FZDiaoBoDanEntry b where a.fid=b.feid and a.fid=#FID#" & vbCrLf
                        m_trans.m_Bill.m_SaveSqlBefore += "group by FHStNoIDChu,FEItemNoID,FESize,FEColorNoID) b where a.fid=b.FEItemNoID and a.FStID=b.FHStNoIDChu and a.FSizeID=b.FESize and a.FColorID=b.FEColorNoID " & vbCrLf
                    End If
                End If
            End If

            If m_trans.m_Bill.m_TempID = 10076 Then
                If e.ClickedItem.Name = "FDetail" Then
                    ' Without a current cell the id columns cannot be read, so the click is
                    ' ignored.
                    If m_trans.m_Bill.DG.CurrentCell Is Nothing Then
                        Exit Sub
                    End If

                    Dim f As New frmSizeColor
                    ' The ids are read from the current grid row's cells, so they follow the
                    ' grid's sort and filter.
                    f.m_FID = CInt(m_trans.m_Bill.DG.GetGridCurrentRowCellValue("FItemNoID"))
                    f.m_FStID = CInt(m_trans.m_Bill.DG.GetGridCurrentRowCellValue("FStNoID"))
                    ' ShowDialog blocks until the form closes, and nothing is read back from it.
                    f.ShowDialog()
                End If
            End If

            ' This branch does not test the clicked item's name, so the SQL is assigned on every
            ' toolbar click for this template.
            If m_trans.m_Bill.m_TempID = 10222 Then
                ' Order matters. Every stock row matched by this bill's entries is first set to 0,
                ' and the statements that follow rebuild it from other documents, so moving this
                ' reset after them would discard those sums.
                Dim StrSql As String = "update c set c.FQty=0 ,c.FAmount=0 from FZPanDian a,FZPanDianEntry b,fzstoreqty c "
                StrSql += vbCrLf + "where(a.fid = b.feid And b.FEColorNoID = c.FColorID And b.FEItemNoID = c.FID And b.FESize = c.FSizeID And a.FHStNoID = c.FStID And a.fid = #FID#)"

                '冲销里面已入的
                StrSql += vbCrLf + "update a set a.FQty=a.FQty+b.FEQty, a.FAmount=a.FAmount+b.FAmout from fzstoreqty a,"
                ' Sums every FZInStoreEx entry of the same store whose item, size and colour match
                ' an entry of this bill, across all such documents rather than just one.
                StrSql += vbCrLf + "(select c.FHStNoID,d.FEItemNoID,d.FESize,d.FEColorNoID,sum(d.FEQty) FEQty,sum(d.FEQty*d.FEPrice) FAmout  from FZPanDian a,FZPanDianEntry b,FZInStoreEx c,FZInStoreExEntry d"
                StrSql += vbCrLf + "where(a.fid = b.feid And a.fid = #FID# And c.fid = d.feid And c.FHStNoID = a.FHStNoID And b.FEItemNoID = d.FEItemNoID And b.FESize = d.FESize And b.FEColorNoID = d.FEColorNoID)"
                StrSql += vbCrLf + "group by c.FHStNoID,d.FEItemNoID,d.FESize,d.FEColorNoID) b where a.fid=b.FEItemNoID and a.FStID=b.FHStNoID and a.FSizeID=b.FESize and a.FColorID=b.FEColorNoID "

                '冲销里面未入的（未保存的）
                StrSql += vbCrLf + "update a set a.FQty=a.FQty+b.FEQty, a.FAmount=a.FAmount+b.FAmout from fzstoreqty a,"
                StrSql += vbCrLf + "(select c.FHStNoID,d.FEItemNoID,d.FESize,d.FEColorNoID,sum(d.FEQty) FEQty,sum(d.FEQty*d.FEPrice) FAmout  from FZPanDian a,FZPanDianEntry b,FZPanDian c,FZPanDianEntry d"
                ' c.fid <> #FID# keeps this bill's own rows out of the sum, so its counted
                ' quantities are not added to the reset rows.
                StrSql += vbCrLf + "where(a.fid = b.feid And a.fid = #FID# And c.fid <> #FID# And c.fid = d.feid And c.FHStNoID = a.FHStNoID And b.FEItemNoID = d.FEItemNoID And b.FESize = d.FESize And b.FEColorNoID = d.FEColorNoID)"
                StrSql += vbCrLf + "group by c.FHStNoID,d.FEItemNoID,d.FESize,d.FEColorNoID) b where a.fid=b.FEItemNoID and a.FStID=b.FHStNoID and a.FSizeID=b.FESize and a.FColorID=b.FEColorNoID "

                '冲销 出的
                StrSql += vbCrLf + "update a set a.FQty=a.FQty-b.FEQty, a.FAmount=a.FAmount-b.FAmout from fzstoreqty a,"
                ' Outgoing quantities and FEStPrice amounts of FZOutStoreEx documents for this
                ' store are subtracted.
                StrSql += vbCrLf + "(select c.FHStNoID,d.FEItemNoID,d.FESize,d.FEColorNoID,sum(d.FEQty) FEQty,sum(d.FEQty*d.FEStPrice) FAmout  from FZPanDian a,FZPanDianEntry b,FZOutStoreEx c,FZOutStoreExEntry d"
                StrSql += vbCrLf + "where(a.fid = b.feid And a.fid =  #FID# And c.fid = d.feid And c.FHStNoID = a.FHStNoID And b.FEItemNoID = d.FEItemNoID And b.FESize = d.FESize And b.FEColorNoID = d.FEColorNoID)"
                StrSql += vbCrLf + "group by c.FHStNoID,d.FEItemNoID,d.FESize,d.FEColorNoID) b where a.fid=b.FEItemNoID and a.FStID=b.FHStNoID and a.FSizeID=b.FESize and a.FColorID=b.FEColorNoID "

                '冲销 调入
                StrSql += vbCrLf + "update a set a.FQty=a.FQty+b.FEQty, a.FAmount=a.FAmount+b.FAmout from fzstoreqty a,"
                ' Transfers whose FHStNoID is this bill's store add to its stock.
                StrSql += vbCrLf + "(select c.FHStNoID,d.FEItemNoID,d.FESize,d.FEColorNoID,sum(d.FEQty) FEQty,sum(d.FEQty*d.FEStPrice) FAmout  from FZPanDian a,FZPanDianEntry b,FZDiaoBoDan c,FZDiaoBoDanEntry d"
                StrSql += vbCrLf + "where(a.fid = b.feid And a.fid =  #FID#  And c.fid = d.feid And c.FHStNoID = a.FHStNoID And b.FEItemNoID = d.FEItemNoID And b.FESize = d.FESize And b.FEColorNoID = d.FEColorNoID)"
                StrSql += vbCrLf + "group by c.FHStNoID,d.FEItemNoID,d.FESize,d.FEColorNoID) b where a.fid=b.FEItemNoID and a.FStID=b.FHStNoID and a.FSizeID=b.FESize and a.FColorID=b.FEColorNoID "

                '冲销 调出
                StrSql += vbCrLf + "update a set a.FQty=a.FQty-b.FEQty, a.FAmount=a.FAmount-b.FAmout from fzstoreqty a,"
                ' Transfers whose FHStNoIDChu is this bill's store subtract from it; the alias
                ' FHStNoID lets the outer join keep the same column names.
                StrSql += vbCrLf + "(select c.FHStNoIDChu FHStNoID,d.FEItemNoID,d.FESize,d.FEColorNoID,sum(d.FEQty) FEQty,sum(d.FEQty*d.FEStPrice) FAmout  from FZPanDian a,FZPanDianEntry b,FZDiaoBoDan c,FZDiaoBoDanEntry d"
                StrSql += vbCrLf + "where(a.fid = b.feid And a.fid =  #FID#  And c.fid = d.feid And c.FHStNoIDChu = a.FHStNoID And b.FEItemNoID = d.FEItemNoID And b.FESize = d.FESize And b.FEColorNoID = d.FEColorNoID)"
                StrSql += vbCrLf + "group by c.FHStNoIDChu,d.FEItemNoID,d.FESize,d.FEColorNoID) b where a.fid=b.FEItemNoID and a.FStID=b.FHStNoID and a.FSizeID=b.FESize and a.FColorID=b.FEColorNoID "

                ' Example for one key: after the reset to 0, inputs of 10, other count bills of 2,
                ' outputs of 4, transfers in of 3 and transfers out of 1 leave FQty 10
                ' (0+10+2-4+3-1).
                m_trans.m_Bill.m_SaveSqlBefore = StrSql
            End If

            If m_trans.m_Bill.m_TempID = 10223 Then
                If e.ClickedItem.Name = "FYueJie" Then
                    ' Opened modally with no values passed in.
                    Dim f As New StYueJie

                    f.ShowDialog()
                End If
            End If
            If m_trans.m_Bill.m_TempID = 10100 Then
                ' With the flag at 1, this template's check and uncheck run here; the flag is read
                ' from the first row again, as in the delete branch.
                If m_trans.m_Bill.m_BsTransactionDs.Tables(0).Rows(0).Item("FUpdateStoreQty") = 1 Then
                    If e.ClickedItem.Name.ToLower() = "check" Then
                        ' Set before any early exit, so bCancel is True on every path out of this
                        ' branch, including the exits below.
                        bCancel = True
                        ' Only one row may be processed, because the id and store columns are read
                        ' from the current grid row alone.
                        If m_trans.m_Bill.DG.SelectedRows.Count > 1 Then
                            ShowMsgBox("只能选中一行", MsgBoxStyle.OkOnly)
                            Exit Sub
                        End If
                        Dim FID As Integer = CInt(m_trans.m_Bill.DG.GetGridCurrentRowCellValue("FID"))
                        Dim Ht As New Hashtable
                        Dim cf As New CheckFunction

                        Ht("FieldName") = ""
                        Ht("BsTransaction") = m_trans.m_Bill.m_BsTransactionDs
                        Ht("BsTemplate") = m_trans.m_Bill.m_BsTemplateDs
                        ' CheckBill gets the transaction and template datasets through Ht, and
                        ' this code then reads UpDateSQL and FLevel back from the same table.
                        cf.CheckBill(m_trans.m_Bill.m_TempID, FID, Ht)

                        ' An empty UpDateSQL skips all stock work and shows no message.
                        If Ht("UpDateSQL") <> "" Then
                            ' FLevel 0 takes the transfer's stock out of the FHStNoIDChu store,
                            ' and any other level adds it to the FHStNoID store. The store column
                            ' matching the branch goes to CheckStoreForCheck, and a False result
                            ' ends the click without running UpDateSQL.
                            If Ht("FLevel") = 0 Then
                                If Not CheckStoreForCheck(CInt(m_trans.m_Bill.DG.GetGridCurrentRowCellValue("FHStNoChu_FHStNoIDChu"))) Then
                                    Exit Sub
                                End If
                                ' Before the update, a zero row is inserted for each item, size
                                ' and colour of the bill that has no fzstoreqty row yet, once per
                                ' store, because the join-based update can only change existing
                                ' rows. Keys already present are first deleted from the temp
                                ' table, so no duplicate row is inserted.
                                Dim sqlUnStore As String = "select distinct FHStNoID,FEItemNoID,FESize,FEColorNoID into #TempItem from FZDiaoBoDan a,FZDiaoBoDanEntry b where a.fid=b.feid and a.fid=" & FID & vbCrLf
                                sqlUnStore = sqlUnStore + "delete b from  #TempItem b ,fzstoreqty a where a.fid=b.FEItemNoID and a.FStID=b.FHStNoID and a.FSizeID=b.FESize and a.FColorID=b.FEColorNoID" & vbCrLf
                                sqlUnStore = sqlUnStore + "insert into fzstoreqty(FStID,FID,FSizeID,FColorID,FQty,FAmount )" & vbCrLf
                                sqlUnStore = sqlUnStore + "select FHStNoID,FEItemNoID,FESize,FEColorNoID,0,0 from #TempItem" & vbCrLf
                                sqlUnStore = sqlUnStore + "drop table #TempItem" & vbCrLf

                                ' #TempItem was dropped above, so the second store uses a separate
                                ' #TempItem1; both stores are seeded even though only one is
                                ' updated below.
                                sqlUnStore = sqlUnStore + "select distinct FHStNoIDChu FHStNoID,FEItemNoID,FESize,FEColorNoID into #TempItem1 from FZDiaoBoDan a,FZDiaoBoDanEntry b where a.fid=b.feid and a.fid=" & FID & vbCrLf
                                sqlUnStore = sqlUnStore + "delete b from  #TempItem1 b ,fzstoreqty a where a.fid=b.FEItemNoID and a.FStID=b.FHStNoID and a.FSizeID=b.FESize and a.FColorID=b.FEColorNoID" & vbCrLf
                                sqlUnStore = sqlUnStore + "insert into fzstoreqty(FStID,FID,FSizeID,FColorID,FQty,FAmount )" & vbCrLf
                                sqlUnStore = sqlUnStore + "select FHStNoID,FEItemNoID,FESize,FEColorNoID,0,0 from #TempItem1" & vbCrLf
                                sqlUnStore = sqlUnStore + "drop table #TempItem1" & vbCrLf

                                sqlUnStore = sqlUnStore + "update a set a.FQty=a.FQty-b.FEQty, a.FAmount=a.FAmount-b.FAmout from fzstoreqty a," & vbCrLf
                                ' FID is concatenated as an integer here, so this text has no
                                ' #FID# token.
                                sqlUnStore = sqlUnStore + "(select FHStNoIDChu,FEItemNoID,FESize,FEColorNoID,sum(FEQty) FEQty,sum(FEQty*FEStPrice) FAmout from FZDiaoBoDan a,FZDiaoBoDanEntry b where a.fid=b.feid and a.fid=" & FID & vbCrLf
                                sqlUnStore = sqlUnStore + "group by FHStNoIDChu,FEItemNoID,FESize,FEColorNoID) b where a.fid=b.FEItemNoID and a.FStID=b.FHStNoIDChu and a.FSizeID=b.FESize and a.FColorID=b.FEColorNoID " & vbCrLf

                                ' UpDateSQL and the stock SQL go to the database in one call,
                                ' joined by a line break, after which Reflash reloads the grid.
                                ExecNoReturn(Ht("UpDateSQL") & vbCrLf & sqlUnStore)
                                ShowMsgBox("审核成功", MsgBoxStyle.OkOnly)

                                m_trans.m_Bill.Reflash()
                            Else
                                If Not CheckStoreForCheck(CInt(m_trans.m_Bill.DG.GetGridCurrentRowCellValue("FHStNo_FHStNoID"))) Then
                                    Exit Sub
                                End If
                                ' Same seeding of both stores as in the level 0 branch.
                                Dim sqlUnStore As String = "select distinct FHStNoID,FEItemNoID,FESize,FEColorNoID into #TempItem from FZDiaoBoDan a,FZDiaoBoDanEntry b where a.fid=b.feid and a.fid=" & FID & vbCrLf
                                sqlUnStore = sqlUnStore + "delete b from  #TempItem b ,fzstoreqty a where a.fid=b.FEItemNoID and a.FStID=b.FHStNoID and a.FSizeID=b.FESize and a.FColorID=b.FEColorNoID" & vbCrLf
                                sqlUnStore = sqlUnStore + "insert into fzstoreqty(FStID,FID,FSizeID,FColorID,FQty,FAmount )" & vbCrLf
                                sqlUnStore = sqlUnStore + "select FHStNoID,FEItemNoID,FESize,FEColorNoID,0,0 from #TempItem" & vbCrLf
                                sqlUnStore = sqlUnStore + "drop table #TempItem" & vbCrLf

                                sqlUnStore = sqlUnStore + "select distinct FHStNoIDChu FHStNoID,FEItemNoID,FESize,FEColorNoID into #TempItem1 from FZDiaoBoDan a,FZDiaoBoDanEntry b where a.fid=b.feid and a.fid=" & FID & vbCrLf
                                sqlUnStore = sqlUnStore + "delete b from  #TempItem1 b ,fzstoreqty a where a.fid=b.FEItemNoID and a.FStID=b.FHStNoID and a.FSizeID=b.FESize and a.FColorID=b.FEColorNoID" & vbCrLf
                                sqlUnStore = sqlUnStore + "insert into fzstoreqty(FStID,FID,FSizeID,FColorID,FQty,FAmount )" & vbCrLf
                                sqlUnStore = sqlUnStore + "select FHStNoID,FEItemNoID,FESize,FEColorNoID,0,0 from #TempItem1" & vbCrLf
                                sqlUnStore = sqlUnStore + "drop table #TempItem1" & vbCrLf

                                ' Adds the transfer's summed quantities and FEStPrice amounts to
                                ' the FHStNoID store.
                                sqlUnStore = sqlUnStore + vbCrLf + "update a set a.FQty=a.FQty+b.FEQty, a.FAmount=a.FAmount+b.FAmout from fzstoreqty a," & vbCrLf
                                sqlUnStore = sqlUnStore + "(select FHStNoID,FEItemNoID,FESize,FEColorNoID,sum(FEQty) FEQty,sum(FEQty*FEStPrice) FAmout from FZDiaoBoDan a,FZDiaoBoDanEntry b where a.fid=b.feid and a.fid=" & FID & vbCrLf
                                sqlUnStore = sqlUnStore + "group by FHStNoID,FEItemNoID,FESize,FEColorNoID) b where a.fid=b.FEItemNoID and a.FStID=b.FHStNoID and a.FSizeID=b.FESize and a.FColorID=b.FEColorNoID " & vbCrLf

                                ExecNoReturn(Ht("UpDateSQL") & vbCrLf & sqlUnStore)
                                ShowMsgBox("审核成功", MsgBoxStyle.OkOnly)

                                m_trans.m_Bill.Reflash()
                            End If

                        End If
                    End If

                    ' Uncheck reverses the check path: level 0 adds the quantities back to
                    ' FHStNoIDChu, and any other level subtracts them from FHStNoID. No zero rows
                    ' are seeded here, so only keys that already have a fzstoreqty row change.
                    If e.ClickedItem.Name.ToLower() = "uncheck" Then
                        bCancel = True

                        Dim Ht As New Hashtable
                        Dim cf As New CheckFunction
                        If m_trans.m_Bill.DG.SelectedRows.Count > 1 Then
                            ShowMsgBox("只能选中一行", MsgBoxStyle.OkOnly)
                            Exit Sub
                        End If
                        Dim FID As Integer = CInt(m_trans.m_Bill.DG.GetGridCurrentRowCellValue("FID"))

                        Ht("FieldName") = ""
                        Ht("BsTransaction") = m_trans.m_Bill.m_BsTransactionDs
                        Ht("BsTemplate") = m_trans.m_Bill.m_BsTemplateDs
                        ' UpDateSQL and FLevel are then read from Ht, as in the check path.
                        cf.UnCheckBill(m_trans.m_Bill.m_TempID, FID, Ht)
                        If Ht("UpDateSQL") <> "" Then
                            If Ht("FLevel") = 0 Then
                                '审核到二级就不做库存更新
                                If Not CheckStoreForCheck(CInt(m_trans.m_Bill.DG.GetGridCurrentRowCellValue("FHStNoChu_FHStNoIDChu"))) Then
                                    Exit Sub
                                End If

                                ' Example: 4 pieces at FEStPrice 25 taken out by the check path
                                ' are returned here, raising the FHStNoIDChu row by 4 and 100.
                                Dim sqlUnStore As String = "update a set a.FQty=a.FQty+b.FEQty, a.FAmount=a.FAmount+b.FAmout from fzstoreqty a," & vbCrLf
                                sqlUnStore = sqlUnStore + "(select FHStNoIDChu,FEItemNoID,FESize,FEColorNoID,sum(FEQty) FEQty,sum(FEQty*FEStPrice) FAmout from FZDiaoBoDan a,FZDiaoBoDanEntry b where a.fid=b.feid and a.fid=" & FID & vbCrLf
                                sqlUnStore = sqlUnStore + "group by FHStNoIDChu,FEItemNoID,FESize,FEColorNoID) b where a.fid=b.FEItemNoID and a.FStID=b.FHStNoIDChu and a.FSizeID=b.FESize and a.FColorID=b.FEColorNoID " & vbCrLf

                                ExecNoReturn(Ht("UpDateSQL") & vbCrLf & sqlUnStore)
                                ShowMsgBox("反审核成功", MsgBoxStyle.OkOnly)

                                m_trans.m_Bill.Reflash()
                            Else
                                If Not CheckStoreForCheck(CInt(m_trans.m_Bill.DG.GetGridCurrentRowCellValue("FHStNo_FHStNoID"))) Then
                                    Exit Sub
                                End If

                                ' Subtracts what the check path added to the FHStNoID store.
                                Dim sqlUnStore As String = "update a set a.FQty=a.FQty-b.FEQty, a.FAmount=a.FAmount-b.FAmout from fzstoreqty a," & vbCrLf
                                sqlUnStore = sqlUnStore + "(select FHStNoID,FEItemNoID,FESize,FEColorNoID,sum(FEQty) FEQty,sum(FEQty*FEStPrice) FAmout from FZDiaoBoDan a,FZDiaoBoDanEntry b where a.fid=b.feid and a.fid=" & FID & vbCrLf
                                sqlUnStore = sqlUnStore + "group by FHStNoID,FEItemNoID,FESize,FEColorNoID) b where a.fid=b.FEItemNoID and a.FStID=b.FHStNoID and a.FSizeID=b.FESize and a.FColorID=b.FEColorNoID " & vbCrLf

                                ExecNoReturn(Ht("UpDateSQL") & vbCrLf & sqlUnStore)
                                ShowMsgBox("反审核成功", MsgBoxStyle.OkOnly)

                                m_trans.m_Bill.Reflash()
                            End If

                        End If
                    End If
                End If
            End If

        Catch Ex As Exception
            ShowMsgBox(Ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub
    ''' <summary>
    ''' Handles the host's form-load-end event, adding buttons, hiding buttons or narrowing the
    ''' query depending on the template.
    ''' </summary>
    Private Sub m_trans_AEvFormLoadEnd() Handles m_trans.AEvFormLoadEnd
        Try
            If m_trans.m_Bill.m_TempID = 10076 Then
                ' The name FDetail must match the one tested in the click handler above.
                m_trans.m_Bill.AddButton("详细", "FDetail", "", "", True)
            End If

            If m_trans.m_Bill.m_TempID = 10223 Then
                m_trans.m_Bill.AddButton("月结", "FYueJie", "", "", True)
            End If

            If m_trans.m_Bill.m_TempID = 10100 Then
                Dim strSql As String = "select fid from BsStore where FHBuMenID in (select FHBarnchID from PelbeNorBranch where FHPBranchID=" & g_BranchID & ")"
                Dim Dt1 As DataTable = GetDataTable(strSql, "DefaultTable")
                ' The list starts with 0 so the IN clause stays valid SQL when no store is found:
                ' no rows give (0), and stores 5 and 7 give (0,5,7).
                Dim strID As String = "(0"
                Dim i As Integer
                For i = 0 To Dt1.Rows.Count - 1
                    strID = strID & "," & Dt1.Rows(i).Item("FID")
                Next
                strID += ")"

                ' A transfer is kept when either its FHStNoID or its FHStNoIDChu store is in the
                ' list. The same clause is appended to m_SQLOrg, copied into m_SQL and stored in
                ' m_FilterStringInside.
                m_trans.m_Bill.m_SQLOrg = m_trans.m_Bill.m_SQLOrg + " and (" & "a.FHStNoID IN " & strID & " or A.FHStNoIDChu IN " & strID & ") "
                m_trans.m_Bill.m_SQL = m_trans.m_Bill.m_SQLOrg
                m_trans.m_Bill.m_FilterStringInside = " and (" & "a.FHStNoID IN " & strID & " or A.FHStNoIDChu IN " & strID & ") "
            End If

            If m_trans.m_Bill.m_TempID = 10222 Then
                ' Button names are passed as Check and UnCheck, while the click handler compares
                ' them after ToLower.
                m_trans.m_Bill.SetButtonVisible("Check", False)
                m_trans.m_Bill.SetButtonVisible("UnCheck", False)
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub


    ''' <summary>
    ''' Both fields are read by ComboboxSelectIndexChange, where M_Dt's rows line up with Tb's
    ''' entries shifted by one.
    ''' </summary>
    Dim Tb As ToolStripComboBox
    Dim M_Dt As DataTable
    ''' <summary>
    ''' Index 0 passes 0 to SetColumnsVisible10076, and index n uses the FID of M_Dt row n - 1, so
    ''' index 3 reads row 2. A Tb or M_Dt of Nothing, or too few rows, raises an exception that the
    ''' Catch shows.
    ''' </summary>
    Private Sub ComboboxSelectIndexChange(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            If Tb.SelectedIndex = 0 Then
                SetColumnsVisible10076(0)
                Exit Sub
            End If
            SetColumnsVisible10076(M_Dt.Rows(Tb.SelectedIndex - 1).Item("FID"))


        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    ''' <summary>
    ''' Shows only the FHSize_ columns listed for the given FHCMFZID; when the query returns no
    ''' rows, every column whose name contains FHSize_ is shown instead.
    ''' </summary>
    Private Sub SetColumnsVisible10076(ByVal FID As Integer)
        Try
            Dim strSql As String = "select b.* from PelbeNorCMFZ a,PelbeNorCMFZEntry b where a.fid=b.feid and a.FHCMFZID=" & FID
            Dim dt As DataTable = GetDataTable(strSql, "DefaultTable")
            If dt.Rows.Count > 0 Then
                Dim i As Integer
                For i = 0 To m_trans.m_Bill.DG.Columns.Count - 1
                    ' IndexOf matches FHSize_ anywhere in the name, not only at the start.
                    If m_trans.m_Bill.DG.Columns(i).Name.IndexOf("FHSize_") <> -1 Then
                        m_trans.m_Bill.DG.Columns(i).Visible = False
                    End If
                Next

                For i = 0 To dt.Rows.Count - 1
                    ' Each entry's FEChiMaID picks a column by name. A value with no matching
                    ' column raises an exception that the Catch reports, and the columns for later
                    ' rows stay hidden.
                    m_trans.m_Bill.DG.Columns("FHSize_" & dt.Rows(i).Item("FEChiMaID").ToString).Visible = True
                Next
            Else
                Dim i As Integer
                For i = 0 To m_trans.m_Bill.DG.Columns.Count - 1
                    If m_trans.m_Bill.DG.Columns(i).Name.IndexOf("FHSize_") <> -1 Then
                        m_trans.m_Bill.DG.Columns(i).Visible = True
                    End If
                Next
            End If


        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    ''' <summary>
    ''' For 10076 the branch is empty, so Ht and bCancel come back unchanged.
    ''' </summary>
    Private Sub m_trans_AEvShowFilterEnd(ByVal Ht As System.Collections.Hashtable, ByRef bCancel As Boolean) Handles m_trans.AEvShowFilterEnd
        Try
            If m_trans.m_Bill.m_TempID = 10076 Then

            End If

        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub
End Class
