' Keeps bsrightlist permission rows in step with the entity a menu record is linked to, by
' handling events of a bill-editing transaction. Init must be called first so the handlers are
' hooked. The load and save handlers act only when the bill's m_TempID is -100. On form load, the
' parent group's FParentID is cached in m_FGroppID, and the pre-save handler later hands it to
' PubMod.SetRightList. Before saving, right rows for the old entity or for the template's item
' classes are deleted; after saving, SetRightList is called for those item classes and for the
' bill type.
Imports Pelbenor.PingTai.PelbeNorPublicEnum
Imports System.Windows.Forms
Imports Pelbenor.PingTai.SyroDor
Public Class ManuEditTrans
    '定义事务接口
    Private WithEvents m_Trans As BaseTextEvent
    '记录当前菜单的上级菜单的所属组ID，主要用于菜单关联对象的权限分配！
    Private m_FGroppID As Integer
    ''' <summary>
    ''' 初始化事务
    ''' </summary>
    Public Sub Init(ByVal obj As Object)
        ' Assigning the WithEvents field attaches the handlers below; until this runs, none of
        ' them fire.
        m_Trans = obj
    End Sub
    ''' <summary>
    ''' The Try body is empty, so button clicks trigger no action and bCancel is left as received.
    ''' </summary>
    Private Sub m_Trans_AEvButtonClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean) Handles m_Trans.AEvButtonClick
        Try
        Catch ex As Exception
            ShowMsgBox(ex.ToString(), MsgBoxStyle.OkOnly)
        End Try
    End Sub

    Private Sub m_Trans_AEvFormLoadEnd() Handles m_Trans.AEvFormLoadEnd
        ' Only bills whose template ID is -100 need the group ID; for any other bill, m_FGroppID
        ' stays 0.
        If Me.m_Trans.m_Bill.m_TempID <> -100 Then Exit Sub
        ' Reads FParentID from the tgroup row whose fid is the bill's parent ID; Val turns a
        ' non-numeric result into 0.
        Me.m_FGroppID = Val(ExecReturnName("select * from tgroup where fid=" & Me.m_Trans.m_Bill.m_ParentID, "FParentID"))
    End Sub

    ''' <summary>
    ''' The Try body is empty, so header double-clicks trigger no action.
    ''' </summary>
    Private Sub m_Trans_AEvheadTextboxDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean) Handles m_Trans.AEvheadTextboxDoubleClick
        Try
        Catch ex As Exception
            ShowMsgBox(ex.ToString(), MsgBoxStyle.OkOnly)
        End Try

    End Sub

    Private Sub m_Trans_AEvSaveBefor(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean) Handles m_Trans.AEvSaveBefor
        Dim itype As Integer
        Dim selectsql As String
        Dim ds As DataSet
        Try
            If Me.m_Trans.m_Bill.m_TempID = -100 Then
                Dim fbilltype As Integer
                ' A value of 0 takes the general-menu branch; any other value is looked up as a
                ' bstransaction fid.
                fbilltype = Val(Me.m_Trans.m_Bill.GetHeadText("FHManuNo_FTypeID"))
                If fbilltype = 0 Then
                    '处理一般菜单不能重新关联实体的漏洞问题！
                    '获取原来的实体ID
                    selectsql = "select * from sysmanu where FParentID=" & Me.m_Trans.m_Bill.m_ParentID
                    ' FTypeID of the sysmanu row under the same parent is the entity linked before
                    ' this edit; 0 means there are no rights to clear.
                    itype = Val(ExecReturnName(selectsql, "FTypeID"))
                    If Val(itype) = 0 Then
                       Exit Sub
                    End If
                    '将原来实体的ID的权限清掉！
                    selectsql = "delete from bsrightlist where FID ='" & itype & "_001'" & vbNewLine
                    selectsql += "delete from bsrightlist where FID ='" & itype & "_002'" & vbNewLine
                    selectsql += "delete from bsrightlist where FID ='" & itype & "_003'" & vbNewLine
                    selectsql += "delete from bsrightlist where FID ='" & itype & "_004'" & vbNewLine
                    selectsql += "delete from bsrightlist where FID ='" & itype & "_005'" & vbNewLine
                    selectsql += "delete from bsrightlist where FID ='" & itype & "_006'" & vbNewLine
                    selectsql += "delete from bsrightlist where FID ='" & itype & "_007'" & vbNewLine
                    selectsql += "delete from bsrightlist where FID ='" & itype & "_008'" & vbNewLine
                    selectsql += "delete from bsrightlist where FID ='" & itype & "_009'" & vbNewLine
                    selectsql += "delete from bsrightlist where FID ='" & itype & "_010'" & vbNewLine
                    selectsql += "delete from bsrightlist where FID ='" & itype & "_011'" & vbNewLine
                    selectsql += "delete from bsrightlist where FID ='" & itype & "_012'" & vbNewLine
                    ' Runs the whole batch in one call, then leaves bCancel untouched so the save
                    ' continues.
                    ExecNoReturn(selectsql)
                    Exit Sub
                End If
                ds = GetDataSet("select * from bstransaction where fid=" & fbilltype, "DefaultTable")
                ' Rows(0) is read without a count check; if no bstransaction row matches, the
                ' exception reaches the Catch and the save is cancelled.
                itype = ds.Tables(0).Rows(0)("FType")

                '对单据的上级菜单进行赋值控制！
                If CType(itype, ManuClass) = ManuClass.manuclassicdoc Or CType(itype, ManuClass) = ManuClass.manuclassiconroedit Then

                    ' Each template row's SelItemCls is an entity whose twelve right rows are
                    ' cleared here; AEvSaveEnd calls SetRightList for the same ids after saving.
                    ds = BaseFunction.GetBsTemplate(fbilltype)
                    For i As Integer = 0 To ds.Tables(0).Rows.Count - 1
                        itype = Val(ds.Tables(0).Rows(i)("SelItemCls"))
                        selectsql = "delete from bsrightlist where FID ='" & itype & "_001'" & vbNewLine
                        selectsql += "delete from bsrightlist where FID ='" & itype & "_002'" & vbNewLine
                        selectsql += "delete from bsrightlist where FID ='" & itype & "_003'" & vbNewLine
                        selectsql += "delete from bsrightlist where FID ='" & itype & "_004'" & vbNewLine
                        selectsql += "delete from bsrightlist where FID ='" & itype & "_005'" & vbNewLine
                        selectsql += "delete from bsrightlist where FID ='" & itype & "_006'" & vbNewLine
                        selectsql += "delete from bsrightlist where FID ='" & itype & "_007'" & vbNewLine
                        selectsql += "delete from bsrightlist where FID ='" & itype & "_008'" & vbNewLine
                        selectsql += "delete from bsrightlist where FID ='" & itype & "_009'" & vbNewLine
                        selectsql += "delete from bsrightlist where FID ='" & itype & "_010'" & vbNewLine
                        selectsql += "delete from bsrightlist where FID ='" & itype & "_011'" & vbNewLine
                        selectsql += "delete from bsrightlist where FID ='" & itype & "_012'" & vbNewLine
                        ExecNoReturn(selectsql)
                    Next

                Else  '其他的情况
                    ' Uses the group ID cached on form load, so AEvFormLoadEnd must have run
                    ' first; bCancel is passed through to the call.
                    PubMod.SetRightList(Me.m_FGroppID, fbilltype, Me.m_Trans.m_Bill.m_ParentID, Val(Me.m_Trans.m_Bill.GetHeadText("FVisible")), bCancel)
                End If
                Exit Sub
            End If
        Catch ex As Exception
            ' Any failure in the lookups or deletes cancels the save before the message is shown.
            bCancel = True
            ShowMsgBox(ex.ToString(), MsgBoxStyle.OkOnly)
        End Try
    End Sub

    Private Sub m_Trans_AEvSaveEnd(ByVal Ht As System.Collections.Hashtable) Handles m_Trans.AEvSaveEnd
        Try
            '设置相关实体的权限！
            Dim bCancel As Boolean
            Dim ds As DataSet
            Dim itype As Integer
            If Me.m_Trans.m_Bill.m_TempID <> -100 Then Exit Sub
            ds = GetDataSet("select * from bstransaction where fid=" & Val(Me.m_Trans.m_Bill.GetHeadText("FHManuNo_FTypeID")), "DefaultTable")
            ' Unlike AEvSaveBefor, a missing bstransaction row just ends the handler.
            If ds.Tables(0).Rows.Count = 0 Then Exit Sub
            itype = ds.Tables(0).Rows(0)("FType")
            If CType(itype, ManuClass) = ManuClass.manuclassicdoc Or CType(itype, ManuClass) = ManuClass.manuclassiconroedit Then

                ds = BaseFunction.GetBsTemplate(Val(Me.m_Trans.m_Bill.GetHeadText("FHManuNo_FTypeID")))
                For i As Integer = 0 To ds.Tables(0).Rows.Count - 1
                    itype = Val(ds.Tables(0).Rows(i)("SelItemCls"))
                    ' The parent ID fills both the group and the parent arguments here, whereas
                    ' AEvSaveBefor passes m_FGroppID as the group; Visible comes from the template
                    ' row.
                    PubMod.SetRightList(Me.m_Trans.m_Bill.m_ParentID, itype, Me.m_Trans.m_Bill.m_ParentID, Val(Val(ds.Tables(0).Rows(i)("Visible"))), bCancel)
                Next
                ' After the template's item classes, the bill type itself is passed to
                ' SetRightList with the header's FVisible flag.
                PubMod.SetRightList(Me.m_Trans.m_Bill.m_ParentID, Val(Me.m_Trans.m_Bill.GetHeadText("FHManuNo_FTypeID")) _
                           , Me.m_Trans.m_Bill.m_ParentID, Val(Me.m_Trans.m_Bill.GetHeadText("FVisible")), bCancel)
            End If
        Catch ex As Exception
            ' The record is already saved, so errors here are only shown.
            ShowMsgBox(ex.ToString(), MsgBoxStyle.OkOnly)
        End Try
    End Sub
End Class
