' Drives a cash-ledger bill form through the events of one BaseTextEvent object. On load it fills
' head fields from an outbound or inbound stock record. While the user edits, it keeps the rate,
' income and balance fields in step. On save it checks the head and then either writes two
' BsShouKuanDan rows itself or gives the form SQL that recomputes running balances. Init must run
' first, because every handler reads the same m_trans.m_Bill, and the handlers act only when
' m_TempID is 1067 or 10117. Under template 10117 with type ID "10049", the bill is treated as a
' two-account entry: FHZhanDianNo is the incoming account and FHZHChu the outgoing one, and the
' outgoing side has its own balance fields, FHYuEChu and FHYuE1Chu.
Imports Pelbenor.PingTai.BaseFunction
Imports System.Windows.Forms
Imports Pelbenor.PingTai.SyroDor
Public Class LiuShuiZhang
    ''' <summary>
    ''' Every Handles clause below binds to this field, so assigning it attaches all the handlers at
    ''' once, and none of them run until it is set.
    ''' </summary>
    Private WithEvents m_trans As BaseTextEvent
    ''' <summary>
    ''' Assigning the Object to the WithEvents field converts it at run time, so an argument that is
    ''' not a BaseTextEvent throws here.
    ''' </summary>
    Public Sub Init(ByVal obj As Object)
        m_trans = obj
    End Sub
    ''' <summary>
    ''' After the form loads, a new bill given a parameter collection with a "Data" row is prefilled
    ''' from that row's FEID. An FType of 1043 reads StStoreOut joined to BsCust, and 1006 reads
    ''' StInStore joined to BsSupp. An already saved bill instead gets its account field locked.
    ''' </summary>
    Private Sub m_trans_AEvFormLoadEnd() Handles m_trans.AEvFormLoadEnd
        Try
            If m_trans.m_Bill.m_TempID = 1067 Or m_trans.m_Bill.m_TempID = 10117 Then
                If m_trans.m_Bill.m_IsNewRecord Then
                    If Not m_trans.m_Bill.m_ParCol Is Nothing Then
                        If m_trans.m_Bill.m_ParCol.Contains("Data") Then
                            ' Both branches read Rows(0), so a lookup that returns no row throws,
                            ' and the Catch below shows the exception text with none of these
                            ' fields filled.
                            If m_trans.m_Bill.m_ParCol("FType") = 1043 Then
                                Dim Row As System.Data.DataRow = m_trans.m_Bill.m_ParCol("Data")
                                Dim SqlStr As String
                                SqlStr = "select a.*,b.fhname FCustName from StStoreOut a,BsCust b where a.FHCustNoID=b.fid and a.fid=" & Row.Item("FEID")
                                Dim Ds As System.Data.DataSet
                                Ds = GetDataSet(SqlStr, "DefaultTable")
                                m_trans.m_Bill.SetHeadCtlText("FHCustName", Ds.Tables(0).Rows(0).Item("FCustName"))
                                m_trans.m_Bill.SetHeadCtlText("FHTuoYunDanHao", Ds.Tables(0).Rows(0).Item("FNo"))
                                ' The outstanding receivable FHWeiShou becomes income, rounded to
                                ' 2 places; the inbound branch puts FHWeiFu into expenditure the
                                ' same way.
                                m_trans.m_Bill.SetHeadCtlText("FHShouRu", RoundDec(Ds.Tables(0).Rows(0).Item("FHWeiShou"), 2))
                            End If
                            If m_trans.m_Bill.m_ParCol("FType") = 1006 Then
                                Dim Row As System.Data.DataRow = m_trans.m_Bill.m_ParCol("Data")
                                Dim SqlStr As String
                                SqlStr = "select a.*,b.fhname FCustName from StInStore a,BsSupp b where a.FHSupID=b.fid and a.fid=" & Row.Item("FEID")
                                Dim Ds As System.Data.DataSet
                                Ds = GetDataSet(SqlStr, "DefaultTable")
                                m_trans.m_Bill.SetHeadCtlText("FHSup", Ds.Tables(0).Rows(0).Item("FCustName"))
                                m_trans.m_Bill.SetHeadCtlText("FHRuKuNo", Ds.Tables(0).Rows(0).Item("FNo"))
                                m_trans.m_Bill.SetHeadCtlText("FHZhiChu", RoundDec(Ds.Tables(0).Rows(0).Item("FHWeiFu"), 2))
                            End If
                        End If
                    End If
                Else
                    m_trans.m_Bill.SetHeadCtlEnable("FHZhanDianNo", False)
                    ' The type combo is locked only for the two-account case, so a saved entry of
                    ' that kind cannot be switched to a single-account type.
                    If m_trans.m_Bill.GetHeadText("FHShouZhiType_FHShouZhiTypeID") = "10049" And m_trans.m_Bill.m_TempID = 10117 Then
                        m_trans.m_Bill.SetHeadCtlEnable("FHShouZhiType_FName", False)
                    End If
                End If
            End If

        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub
    ''' <summary>
    ''' Applies only to new bills under template 10117. Choosing type "10049" enables the outgoing
    ''' account, locks income and blanks both amounts. Any other type does the reverse and clears
    ''' the outgoing account, its ID, its name and both outgoing balances, so Save never sees stale
    ''' outgoing data. Exceptions here are dropped silently.
    ''' </summary>
    Private Sub m_trans_AEvHeadComboboxSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean) Handles m_trans.AEvHeadComboboxSelectedIndexChanged
        Try
            If m_trans.m_Bill.m_TempID = 10117 Then
                If sender.name = "FHShouZhiType_FName" And m_trans.m_Bill.m_IsNewRecord Then
                    If m_trans.m_Bill.GetHeadText("FHShouZhiType_FHShouZhiTypeID") = "10049" Then
                        m_trans.m_Bill.SetHeadCtlEnable("FHZHChu", True)
                        m_trans.m_Bill.SetHeadCtlEnable("FHShouRu", False)
                        m_trans.m_Bill.SetHeadCtlText("FHZhiChu", "")
                        m_trans.m_Bill.SetHeadCtlText("FHShouRu", "")
                    Else
                        m_trans.m_Bill.SetHeadCtlEnable("FHZHChu", False)
                        m_trans.m_Bill.SetHeadCtlEnable("FHShouRu", True)
                        m_trans.m_Bill.SetHeadCtlText("FHZHChu", "")
                        m_trans.m_Bill.SetHeadCtlText("FHZHChu_FHZHChuID", "")
                        m_trans.m_Bill.SetHeadCtlText("FHZHChu_FHZHChuName", "")
                        m_trans.m_Bill.SetHeadCtlText("FHYuEChu", "")
                        m_trans.m_Bill.SetHeadCtlText("FHYuE1Chu", "")
                    End If
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' If both accounts carry the same FHBiBie text, the rate is 1. Otherwise each account's FHRate
    ''' is looked up through BsAccNo and PelbeNorBiBie, and the FHZHChu rate is divided by the
    ''' FHZhanDianNo rate. The result is rounded to the FDec of the template row whose MapName is
    ''' FHHuiLv. Example: rates 7.2 and 1 give 7.2.
    ''' </summary>
    Private Sub SetHuiLv()
        Try
            If m_trans.m_Bill.GetHeadText("FHZhanDianNo_FHBiBie") = m_trans.m_Bill.GetHeadText("FHZHChu_FHBiBieChu") Then
                m_trans.m_Bill.SetHeadCtlText("FHHuiLv", "1")
            Else
                Dim Commbixia, Commbixiachu As Double
                Dim SqlStr As String
                SqlStr = "select b.FHRate from BsAccNo a,PelbeNorBiBie b where a.fhbibieid=b.fid and a.fid=" & Val(m_trans.m_Bill.GetHeadText("FHZhanDianNo_FHZhanDianNoID"))
                Commbixiachu = Val((ExecReturnName(SqlStr, "FHRate")))
                SqlStr = "select b.FHRate from BsAccNo a,PelbeNorBiBie b where a.fhbibieid=b.fid and a.fid=" & Val(m_trans.m_Bill.GetHeadText("FHZHChu_FHZHChuID"))
                Commbixia = Val((ExecReturnName(SqlStr, "FHRate")))
                ' Val of a missing rate is 0, so an absent or zero incoming rate also stops here.
                ' The sub exits before dividing and leaves the old FHHuiLv, FHShouRu and balances
                ' untouched.
                If Commbixiachu = 0 Then
                    ShowMsgBox("转入帐号汇率设置错误，不能为0", MsgBoxStyle.OkOnly)
                    Exit Sub
                End If
                m_trans.m_Bill.SetHeadCtlText("FHHuiLv", RoundDec(Commbixia / Commbixiachu, GetDsRowIndexValue(CType(m_trans.m_Bill, BaseForm).m_BsTemplateDs.Tables(0), "MapName", "FHHuiLv", "FDec")))
            End If
            ' Income is recomputed before balances because CalYue reads the FHShouRu value that
            ' CalShouRu has just written.
            CalShouRu()
            CalYue()
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try

    End Sub
    ''' <summary>
    ''' Income equals expenditure times rate, rounded to the FDec set for FHShouRu in the template
    ''' table. Example: FHZhiChu 100 and FHHuiLv 7.2 give FHShouRu 720.
    ''' </summary>
    Private Sub CalShouRu()
        Try
            m_trans.m_Bill.SetHeadCtlText("FHShouRu", RoundDec(Val(m_trans.m_Bill.GetHeadText("FHZhiChu")) * Val(m_trans.m_Bill.GetHeadText("FHHuiLv")), GetDsRowIndexValue(CType(m_trans.m_Bill, BaseForm).m_BsTemplateDs.Tables(0), "MapName", "FHShouRu", "FDec")))
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub
    ''' <summary>
    ''' Acts only in the two-account case; otherwise it does nothing. The incoming balance is its
    ''' prior balance FHYuE1 plus income. For new bills, the outgoing balance is FHYuE1Chu minus
    ''' expenditure. Both are rounded to 2 places. Example: 500 + 720 = 1220, and 300 − 100 = 200.
    ''' </summary>
    Private Sub CalYue()
        Try
            If m_trans.m_Bill.GetHeadText("FHShouZhiType_FHShouZhiTypeID") = "10049" And m_trans.m_Bill.m_TempID = 10117 Then
                m_trans.m_Bill.SetHeadCtlText("FHYuE", RoundDec(Val(m_trans.m_Bill.GetHeadText("FHYuE1")) + Val(m_trans.m_Bill.GetHeadText("FHShouRu")), 2))
                If m_trans.m_Bill.m_IsNewRecord Then
                    m_trans.m_Bill.SetHeadCtlText("FHYuEChu", RoundDec(Val(m_trans.m_Bill.GetHeadText("FHYuE1Chu")) - Val(m_trans.m_Bill.GetHeadText("FHZhiChu")), 2))
                End If
                Exit Sub
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try

    End Sub
    ''' <summary>
    ''' When a new bill leaves an account box, the prior balance is read from the highest-FID
    ''' BsShouKuanDan row for the account whose fno matches the typed text. Quotes are doubled
    ''' before the text goes into the SQL string. If no row matches, Val yields 0 and the prior
    ''' balance is 0.
    ''' </summary>
    Private Sub m_trans_AEvHeadTextboxLeave(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean) Handles m_trans.AEvHeadTextboxLeave
        Try
            If m_trans.m_Bill.m_TempID = 1067 Or m_trans.m_Bill.m_TempID = 10117 Then
                If sender.name = "FHZhanDianNo" And m_trans.m_Bill.m_IsNewRecord Then
                    Dim SqlStr As String
                    SqlStr = "select top 1 * from BsShouKuanDan where FHZhanDianNoID=(select fid from BsAccNo where fno='" & m_trans.m_Bill.GetHeadText("FHZhanDianNo").Replace("'", "''") & "') order by FID desc"
                    Dim FHYue As Double
                    FHYue = Val(ExecReturnName(SqlStr, "FHYuE"))
                    ' In the two-account case the incoming balance leaves out FHZhiChu, since the
                    ' expenditure is charged to the outgoing account. Other entries net both
                    ' amounts.
                    If m_trans.m_Bill.GetHeadText("FHShouZhiType_FHShouZhiTypeID") = "10049" And m_trans.m_Bill.m_TempID = 10117 Then
                        m_trans.m_Bill.SetHeadCtlText("FHYuE", RoundDec(FHYue + Val(m_trans.m_Bill.GetHeadText("FHShouRu")), 2))
                    Else
                        m_trans.m_Bill.SetHeadCtlText("FHYuE", RoundDec(FHYue + Val(m_trans.m_Bill.GetHeadText("FHShouRu")) - Val(m_trans.m_Bill.GetHeadText("FHZhiChu")), 2))
                    End If
                    m_trans.m_Bill.SetHeadCtlText("FHYuE1", RoundDec(FHYue, 2))
                End If
                ' Runs the same lookup for the outgoing account and stores both its prior balance
                ' and its balance after the expenditure. It acts only in the two-account case.
                If sender.name = "FHZHChu" And m_trans.m_Bill.m_IsNewRecord Then
                    If m_trans.m_Bill.GetHeadText("FHShouZhiType_FHShouZhiTypeID") = "10049" And m_trans.m_Bill.m_TempID = 10117 Then
                        Dim SqlStr As String
                        SqlStr = "select top 1 * from BsShouKuanDan where FHZhanDianNoID=(select fid from BsAccNo where fno='" & m_trans.m_Bill.GetHeadText("FHZHChu").Replace("'", "''") & "') order by FID desc"
                        Dim FHYue As Double
                        FHYue = Val(ExecReturnName(SqlStr, "FHYuE"))
                        m_trans.m_Bill.SetHeadCtlText("FHYuEChu", RoundDec(FHYue - Val(m_trans.m_Bill.GetHeadText("FHZhiChu")), 2))
                        m_trans.m_Bill.SetHeadCtlText("FHYuE1Chu", RoundDec(FHYue, 2))
                    End If
                End If

            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try

    End Sub
    ''' <summary>
    ''' In the two-account case on a new bill, changing either account reruns SetHuiLv, which also
    ''' refreshes income and balances. Errors raised here are dropped silently.
    ''' </summary>
    Private Sub m_trans_AEvHeadTextboxLeaveEnd(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean) Handles m_trans.AEvHeadTextboxLeaveEnd
        Try
            If m_trans.m_Bill.m_TempID = 1067 Or m_trans.m_Bill.m_TempID = 10117 Then
                If sender.name = "FHZhanDianNo" And m_trans.m_Bill.m_IsNewRecord Then
                    If m_trans.m_Bill.GetHeadText("FHShouZhiType_FHShouZhiTypeID") = "10049" And m_trans.m_Bill.m_TempID = 10117 Then
                        SetHuiLv()
                    End If
                End If
                If sender.name = "FHZHChu" And m_trans.m_Bill.m_IsNewRecord Then
                    If m_trans.m_Bill.GetHeadText("FHShouZhiType_FHShouZhiTypeID") = "10049" And m_trans.m_Bill.m_TempID = 10117 Then
                        SetHuiLv()
                    End If
                End If
            End If
        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' In the two-account case on a new bill, only edits to FHZhiChu matter: they recompute income
    ''' and then balances. Every other bill recomputes FHYuE from FHYuE1, taking the edited field's
    ''' own live text. Example: FHYuE1 1000, with 250 typed into FHShouRu and FHZhiChu at 0, gives
    ''' 1250.
    ''' </summary>
    Private Sub m_trans_AEvHeadTextChanged(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean) Handles m_trans.AEvHeadTextChanged
        Try
            If m_trans.m_Bill.m_TempID = 1067 Or m_trans.m_Bill.m_TempID = 10117 Then
                If m_trans.m_Bill.GetHeadText("FHShouZhiType_FHShouZhiTypeID") = "10049" And m_trans.m_Bill.m_IsNewRecord And m_trans.m_Bill.m_TempID = 10117 Then
                    If sender.name = "FHZhiChu" Then
                        CalShouRu()
                        CalYue()
                    End If
                Else
                    Dim FHYue As Double
                    If sender.name = "FHShouRu" Then
                        FHYue = RoundDec(Val(m_trans.m_Bill.GetHeadText("FHYuE1")) + Val(sender.text) - Val(m_trans.m_Bill.GetHeadText("FHZhiChu")), 2)
                        m_trans.m_Bill.SetHeadCtlText("FHYuE", FHYue.ToString)
                    End If
                    If sender.name = "FHZhiChu" Then
                        FHYue = RoundDec(Val(m_trans.m_Bill.GetHeadText("FHYuE1")) - Val(sender.text) + Val(m_trans.m_Bill.GetHeadText("FHShouRu")), 2)
                        m_trans.m_Bill.SetHeadCtlText("FHYuE", FHYue.ToString)
                    End If
                End If
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub
    ''' <summary>
    ''' Resets a fresh bill so the account, income and type controls are editable again. The
    ''' outgoing account stays locked until the type combo selects "10049", undoing the locks set on
    ''' load and after save.
    ''' </summary>
    Private Sub m_trans_AEvNewBillEnd() Handles m_trans.AEvNewBillEnd
        If m_trans.m_Bill.m_TempID = 1067 Or m_trans.m_Bill.m_TempID = 10117 Then
            m_trans.m_Bill.SetHeadCtlEnable("FHZhanDianNo", True)
            m_trans.m_Bill.SetHeadCtlEnable("FHZHChu", False)
            m_trans.m_Bill.SetHeadCtlEnable("FHShouRu", True)
            m_trans.m_Bill.SetHeadCtlEnable("FHShouZhiType_FName", True)
        End If
    End Sub
    ''' <summary>
    ''' Called only from the pre-save handler, after its checks pass. For a new two-account bill it
    ''' cancels the form's own save and writes two rows in one batch. Every other bill continues to
    ''' the normal save and gets m_SaveSqlAfter set to SQL that recomputes balances.
    ''' </summary>
    Private Sub Save(ByRef bCancel As Boolean)
        Try
            Dim MinFID As Integer
            Dim SqlStr, TmpBillNo As String
            SqlStr = ""
            ' Cleared on each save so SQL left from an earlier save is not run again.
            m_trans.m_Bill.m_SaveSqlBefore = ""
            If m_trans.m_Bill.GetHeadText("FHShouZhiType_FHShouZhiTypeID") = "10049" And m_trans.m_Bill.m_IsNewRecord And m_trans.m_Bill.m_TempID = 10117 Then
                bCancel = True
                ' FHSourID holds the first of the two FIDs. Zero means nothing has been reserved
                ' yet, so one is fetched from GetMaxID and written back to the head, and a later
                ' save of the same head reuses the same FIDs.
                If Val(m_trans.m_Bill.GetHeadText("FHSourID")) = 0 Then
                    MinFID = GetMaxID("BsShouKuanDan", 2)
                    m_trans.m_Bill.SetHeadCtlText("FHSourID", MinFID)
                Else
                    MinFID = m_trans.m_Bill.GetHeadText("FHSourID")
                End If

                TmpBillNo = m_trans.m_Bill.GetHeadText("FNo")
                TmpBillNo = TmpBillNo & "_1"
                m_trans.m_Bill.SetHeadCtlText("FHSourTypeName_FHSourTypeID", "1067")
                ' Deleting each FID before inserting it lets a repeated save overwrite its own
                ' rows instead of colliding with them.
                SqlStr = "delete from BsShouKuanDan where fid=" & MinFID
                SqlStr = SqlStr & vbCrLf & "insert into BsShouKuanDan(FID,FNo,FBiller,FParentID,FHZhanDianNoID,FHShouZhiTypeID,FHShouRu,FHZhiChu,FHYuE,FHTuoYunDanHao,FHYuE1,FHCustName,FHRemark,FHDate,FHSourTypeID,FHSourID,FHSourNo,FHBranchID,FHHuiLv)"
                ' The first row carries the incoming account, the income and the FHYuE balance,
                ' with zero expenditure. Numbers pass through SqlNum so they always use '.' as the
                ' decimal separator, and text has its quotes doubled.
                SqlStr = SqlStr & vbCrLf & "values(" & MinFID & ",'" & m_trans.m_Bill.GetHeadText("FNo").Replace("'", "''") & "','" & GetUserName().Replace("'", "''") & "',0," & SqlNum(m_trans.m_Bill.GetHeadText("FHZhanDianNo_FHZhanDianNoID")) & "," & SqlNum(m_trans.m_Bill.GetHeadText("FHShouZhiType_FHShouZhiTypeID")) & "," & SqlNum(m_trans.m_Bill.GetHeadText("FHShouRu")) & ",0," & SqlNum(m_trans.m_Bill.GetHeadText("FHYuE")) & ",'',"
                SqlStr = SqlStr & SqlNum(m_trans.m_Bill.GetHeadText("FHYuE1")) & ",'','" & m_trans.m_Bill.GetHeadText("FHRemark").Trim.Replace("'", "''") & "','" & Format(CDate(m_trans.m_Bill.GetHeadText("FHDate")), "yyyy-MM-dd") & "',1067," & m_trans.m_Bill.m_FID & ",'" & m_trans.m_Bill.GetHeadText("FNo").Replace("'", "''") & "',0," & SqlNum(m_trans.m_Bill.GetHeadText("FHHuiLv")) & ")"
                ' The second row takes the next FID, the outgoing account, the expenditure and
                ' FHYuEChu, and its bill number ends in "_1". Both rows point back through m_FID
                ' and the unsuffixed FNo.
                MinFID = MinFID + 1
                SqlStr = SqlStr & vbCrLf & "delete from BsShouKuanDan where fid=" & MinFID
                SqlStr = SqlStr & vbCrLf & "insert into BsShouKuanDan(FID,FNo,FBiller,FParentID,FHZhanDianNoID,FHShouZhiTypeID,FHShouRu,FHZhiChu,FHYuE,FHTuoYunDanHao,FHYuE1,FHCustName,FHRemark,FHDate,FHSourTypeID,FHSourID,FHSourNo,FHBranchID,FHHuiLv)"
                SqlStr = SqlStr & vbCrLf & "values(" & MinFID & ",'" & TmpBillNo.Replace("'", "''") & "','" & GetUserName().Replace("'", "''") & "',0," & SqlNum(m_trans.m_Bill.GetHeadText("FHZHChu_FHZHChuID")) & "," & SqlNum(m_trans.m_Bill.GetHeadText("FHShouZhiType_FHShouZhiTypeID")) & ",0," & SqlNum(m_trans.m_Bill.GetHeadText("FHZhiChu")) & "," & SqlNum(m_trans.m_Bill.GetHeadText("FHYuEChu")) & ",'',"
                SqlStr = SqlStr & SqlNum(m_trans.m_Bill.GetHeadText("FHYuE1Chu")) & ",'','" & m_trans.m_Bill.GetHeadText("FHRemark").Trim.Replace("'", "''") & "','" & Format(CDate(m_trans.m_Bill.GetHeadText("FHDate")), "yyyy-MM-dd") & "',1067," & m_trans.m_Bill.m_FID & ",'" & m_trans.m_Bill.GetHeadText("FNo").Replace("'", "''") & "',0," & SqlNum(m_trans.m_Bill.GetHeadText("FHHuiLv")) & ")"
                ' Each row was inserted with FHBranchID 0 and now copies the branch of its account
                ' from BsAccNo. MinFID − 1 addresses the first row because MinFID was already
                ' incremented.
                SqlStr = SqlStr & vbCrLf & "update a set a.FHBranchID=b.FHBranchID from BsShouKuanDan a,BsAccNo b where a.FHZhanDianNoID=b.fid and a.fid=" & (MinFID - 1)
                SqlStr = SqlStr & vbCrLf & " update a set a.FHBranchID=b.FHBranchID from BsShouKuanDan a,BsAccNo b where a.FHZhanDianNoID=b.fid and a.fid=" & MinFID

                ExecNoReturn(SqlStr)
                ShowMsgBox("保存成功", MsgBoxStyle.OkOnly)
                ' The batch is marked as saved, and AddNew then starts a fresh bill on the form.
                m_trans.m_Bill.m_IsNewRecord = False
                m_trans.m_Bill.AddNew()
            End If
            If Not m_trans.m_Bill.m_IsNewRecord Then
                ' For a saved bill, this SQL reruns the account's running balance forward. It
                ' starts from the latest balance before this FID, or 0 if there is none. Each
                ' later row in FID order then gets FHYue1 set to the running balance and FHYue set
                ' to that balance plus FHShouRu minus FHZhiChu. Example: prior 1000, then +200 and
                ' −50, gives 1200 and then 1150.
                SqlStr = "declare @FID int"
                SqlStr = SqlStr & vbCrLf & "declare @FYue decimal(18,2)"
                SqlStr = SqlStr & vbCrLf & "declare @FAmount decimal(18,2)"
                ' If no earlier row exists, the select leaves @FID at m_FID − 1, so the loop still
                ' starts at this bill's own row.
                SqlStr = SqlStr & vbCrLf & "set @FID=" & (m_trans.m_Bill.m_FID - 1)
                SqlStr = SqlStr & vbCrLf & "select top 1 @FID=fid, @FYue=FHYue from BsShouKuanDan where fid< " & m_trans.m_Bill.m_FID & " and FHZhanDianNoID=" & SqlNum(m_trans.m_Bill.GetHeadText("FHZhanDianNo_FHZhanDianNoID")) & " order by fid desc"
                SqlStr = SqlStr & vbCrLf & "if @FYue is null  set @FYue=0"
                SqlStr = SqlStr & vbCrLf & "while exists(select * from BsShouKuanDan where fid>@FID and FHZhanDianNoID=" & SqlNum(m_trans.m_Bill.GetHeadText("FHZhanDianNo_FHZhanDianNoID")) & ")"
                SqlStr = SqlStr & vbCrLf & "begin"
                SqlStr = SqlStr & vbCrLf & "select top 1 @FID=fid,@FAmount=fhshouru-fhzhichu from BsShouKuanDan where fid>@FID and FHZhanDianNoID=" & SqlNum(m_trans.m_Bill.GetHeadText("FHZhanDianNo_FHZhanDianNoID")) & " order by fid"
                SqlStr = SqlStr & vbCrLf & "update BsShouKuanDan set fhyue=@FYue+@FAmount,fhyue1=@FYue where fid=@FID"
                SqlStr = SqlStr & vbCrLf & "set @FYue=@FYue+@FAmount"
                SqlStr = SqlStr & vbCrLf & "End"

                m_trans.m_Bill.m_SaveSqlAfter = SqlStr
            Else
                ' A new bill only needs its own row set, using the latest earlier balance for the
                ' account, or 0 if there is none.
                SqlStr = "declare @FHYue decimal(18,10)"
                SqlStr = SqlStr & vbCrLf & "select top 1 @FHYue=FHYue from BsShouKuanDan where fid< " & m_trans.m_Bill.m_FID & " and FHZhanDianNoID=" & SqlNum(m_trans.m_Bill.GetHeadText("FHZhanDianNo_FHZhanDianNoID")) & " order by fid desc"
                SqlStr = SqlStr & vbCrLf & "if @FHYue is null  set @FHYue=0"
                SqlStr = SqlStr & vbCrLf & "update BsShouKuanDan set FHYue1=@FHYue,FHYue=@FHYue+FHShouRu-FHZhiChu where fid=" & m_trans.m_Bill.m_FID
                m_trans.m_Bill.m_SaveSqlAfter = SqlStr
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
            bCancel = True
        End Try
    End Sub
    ''' <summary>
    ''' Val reads the leading numeric part of the text, so empty or non-numeric text becomes 0.
    ''' Formatting with the invariant culture keeps '.' as the decimal mark. Example: "12.5" becomes
    ''' "12.5", and "" becomes "0".
    ''' </summary>
    Private Function SqlNum(ByVal Text As String) As String
        Return Val(Text).ToString(System.Globalization.CultureInfo.InvariantCulture)
    End Function
    ''' <summary>
    ''' Runs its checks in order; the first one that fails shows a message, sets bCancel and exits.
    ''' Income and expenditure may not both be set except for type "10049". A new bill needs at
    ''' least one of them. The two account IDs must differ, so two blank IDs also count as equal and
    ''' block the save. Only after every check passes does Save run.
    ''' </summary>
    Private Sub m_trans_AEvSaveBefor(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean) Handles m_trans.AEvSaveBefor
        Try
            If m_trans.m_Bill.m_TempID = 1067 Or m_trans.m_Bill.m_TempID = 10117 Then
                If Val(m_trans.m_Bill.GetHeadText("FHShouRu")) <> 0 And Val(m_trans.m_Bill.GetHeadText("FHZhiChu")) <> 0 And m_trans.m_Bill.GetHeadText("FHShouZhiType_FHShouZhiTypeID") <> "10049" Then
                    ShowMsgBox("收入和支出必需且只能录入一个！", MsgBoxStyle.OkOnly)
                    bCancel = True
                    Exit Sub
                End If
                If m_trans.m_Bill.m_IsNewRecord Then
                    If Val(m_trans.m_Bill.GetHeadText("FHShouRu")) = 0 And Val(m_trans.m_Bill.GetHeadText("FHZhiChu")) = 0 Then
                        ShowMsgBox("收入和支出必需录入一个！", MsgBoxStyle.OkOnly)
                        bCancel = True
                        Exit Sub
                    End If
                End If
                If m_trans.m_Bill.GetHeadText("FHZhanDianNo_FHZhanDianNoID") = m_trans.m_Bill.GetHeadText("FHZHChu_FHZHChuID") Then
                    ShowMsgBox("转出和转入的帐号不能相同！", MsgBoxStyle.OkOnly)
                    bCancel = True
                    Exit Sub
                End If
                If m_trans.m_Bill.GetHeadText("FHShouZhiType_FHShouZhiTypeID") = "10049" And m_trans.m_Bill.m_TempID = 10117 Then
                    If m_trans.m_Bill.GetHeadText("FHZHChu_FHZHChuID") = "" Then
                        ShowMsgBox("必须录入转出帐号！", MsgBoxStyle.OkOnly)
                        bCancel = True
                        Exit Sub
                    End If
                End If
                Save(bCancel)
            End If

        Catch ex As Exception
            ' Any exception cancels the save without showing a message.
            bCancel = True
        End Try
    End Sub
    ''' <summary>
    ''' Once a bill has been saved, its account field is locked so the balance chain cannot be moved
    ''' to another account.
    ''' </summary>
    Private Sub m_trans_AEvSaveEnd(ByVal Ht As System.Collections.Hashtable) Handles m_trans.AEvSaveEnd
        Try
            If m_trans.m_Bill.m_TempID = 1067 Or m_trans.m_Bill.m_TempID = 10117 Then
                If Not m_trans.m_Bill.m_IsNewRecord Then
                    m_trans.m_Bill.SetHeadCtlEnable("FHZhanDianNo", False)
                End If
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

End Class
