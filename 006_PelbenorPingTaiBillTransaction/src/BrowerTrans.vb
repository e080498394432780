''' <summary>
''' Handles the toolbar, tree, grid and context-menu events of the bill host object given to Init,
''' and acts only when the host's m_TempID is -102 or -108. Under -102 the tree holds groups and
''' bstransaction entries; an entry node is recognised by a "_" in its text. Selecting an entry
''' caches its bstransaction row in m_BsTransaction and fills DG with its page-0 bstemplate rows and
''' DGB with its other pages. Later buttons such as SQL, Double, Edit and Delete read FType from
''' that cached row. Under -108 the tree lists bstransaction rows flagged fmuticheck, DG shows their
''' FHChecker% template columns and DGB the BsMutiCheck users of one column. Most paths build SQL
''' text, run it through GetDataSet or ExecNoReturn, then reload the tree or grids, and many set the
''' ByRef bCancel flag to True.
''' </summary>
Public Class BrowerTrans
    ''' <summary>
    ''' The Handles clauses below are hooked only when Init assigns this field, so no handler runs
    ''' before Init; every handler then reaches the tree and grids through m_Trans.m_Bill.
    ''' </summary>
    Private WithEvents m_Trans As SyroDor.BaseTreeBillEvent
    ''' <summary>
    ''' Rights code checked with CheckRight before the -102 Add, Edit and SQL buttons; Delete, Past
    ''' and the other buttons do not check it.
    ''' </summary>
    Private m_ModifyRight As String = "-102_002"
    ''' <summary>
    ''' FID of the bstransaction entry marked by the "Cut" button, consumed by "Past"; 0 means
    ''' nothing is pending, and both a successful paste and a Cut on a group node reset it to 0.
    ''' </summary>
    Dim m_JianFID As Integer
    ''' <summary>
    ''' Transaction row cached by TreeViewAfterSelect for the entry node last selected, and set back
    ''' to Nothing when a group node is selected; SQL, Double, EditTransaction, EditTemplate, Delete
    ''' and DelTemplate read Rows(0)("FType") from it.
    ''' </summary>
    Dim m_BsTransaction As DataSet
    Public Sub Init(ByVal obj As Object)
        ' obj is assigned from Object by implicit conversion, so a value that is not a
        ' SyroDor.BaseTreeBillEvent raises an InvalidCastException here at run time.
        m_Trans = obj
    End Sub
    ''' <summary>
    ''' Opens the EditButton dialog for the selected tree node, passing Val of its Tag as m_FTempID.
    ''' </summary>
    Private Sub EditButton()
        Try
            If m_Trans.m_Bill.TV.SelectedNode Is Nothing Then Exit Sub
            ' Only a positive Val(Tag) goes on, so the root node with Tag "0" and any non-numeric
            ' Tag (Val gives 0) are skipped silently.
            If Val(m_Trans.m_Bill.TV.SelectedNode.Tag) <= 0 Then Exit Sub
            Dim frmBill As New EditButton
            frmBill.m_FTempID = Val(m_Trans.m_Bill.TV.SelectedNode.Tag)
            frmBill.ShowDialog()
        Catch ex As Exception
            ShowMsgBox(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Opens grid editor -109 over the BsMutiCheck users of the DG row under the cursor; reached
    ''' under -108 from Add, Edit and double-clicks on either grid.
    ''' </summary>
    Private Sub EditMutichecker()
        Try
            Dim ClsPub As New SyroDor.ClsPub
            Dim ht As New Hashtable
            If m_Trans.m_Bill.DG.CurrentCell Is Nothing Then Exit Sub
            ' A row with an empty MapName stops here, so a blank or missing grid row never reaches
            ' the query.
            If m_Trans.m_Bill.DG.GetGridCurrentRowCellValue("MapName") = "" Then Exit Sub
            ' ht("FType") comes from the tree node's Tag while the query uses the grid row's
            ' FType; under -108 both are equal, because FillData loads DG with ftype equal to that
            ' Tag.
            ht("FType") = Val(m_Trans.m_Bill.TV.SelectedNode.Tag)
            ht("MapName") = m_Trans.m_Bill.DG.GetGridCurrentRowCellValue("MapName")
            Dim lngText As String
            ' The extra columns copy fname into FNo_FName and add a constant 1 as FInDb; Replace
            ' doubles quotes, so a MapName of O'x becomes 'O''x' and stays one literal.
            lngText = "select *,fname FNo_FName,1 FInDb from BsMutiCheck where " _
            & "ftype=" & Val(m_Trans.m_Bill.DG.GetGridCurrentRowCellValue("FType")) & " and fmapname='" _
            & Replace(m_Trans.m_Bill.DG.GetGridCurrentRowCellValue("MapName"), "'", "''") & "'"
            Dim ds As DataSet = GetDataSet(lngText)
            ClsPub.ShowBaseDG("EditMutichecker", -109, 0, ds, ht)
        Catch ex As Exception
            ShowMsgBox(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Opens grid editor 1111 over the PelbeNorDbTitle rows whose FHTempID equals the DG row's
    ''' FType; the "Double" button reaches it only when the cached FType is -5 or -2.
    ''' </summary>
    Private Sub Edit1111()
        Try
            Dim ClsPub As New SyroDor.ClsPub
            Dim ht As New Hashtable
            ' An empty FType cell stops here; ht("TempID") then keeps the raw cell text, while the
            ' query uses Val of the same cell.
            If m_Trans.m_Bill.DG.GetGridCurrentRowCellValue("FType") = "" Then Exit Sub
            ht("TempID") = m_Trans.m_Bill.DG.GetGridCurrentRowCellValue("FType")
            Dim lngText As String
            lngText = "select *,1 FInDb from PelbeNorDbTitle where " _
            & "FHTempID =" & Val(m_Trans.m_Bill.DG.GetGridCurrentRowCellValue("FType"))
            Dim ds As DataSet = GetDataSet(lngText)
            ClsPub.ShowBaseDG("EditMutichecker_1111", 1111, 0, ds, ht)
        Catch ex As Exception
            ShowMsgBox(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Opens grid editor -116 over the items of one entry: rows already in SysItem for the bill,
    ''' together with the SysItemBase rows not yet used by it.
    ''' </summary>
    Private Sub Edit_116()
        Try
            If m_Trans.m_Bill.TV.SelectedNode Is Nothing Then Exit Sub
            ' Only entry nodes (text with "_") pass, and TempID is taken from the DG row's FType,
            ' which under -102 equals the selected entry's FID.
            If m_Trans.m_Bill.TV.SelectedNode.Text.IndexOf("_") = -1 Then Exit Sub
            Dim ClsPub As New SyroDor.ClsPub
            Dim ht As New Hashtable
            If m_Trans.m_Bill.DG.GetGridCurrentRowCellValue("FType") = "" Then Exit Sub
            ht("TempID") = m_Trans.m_Bill.DG.GetGridCurrentRowCellValue("FType")
            Dim lngText As String
            ' The whole batch runs in one GetDataSet call: copy SysItemBase into #Temp, delete the
            ' keys the bill already has, reset fid, select, and drop #Temp.
            lngText = "select * into #Temp from SysItemBase "
            ' Removes every base row whose FHKey already exists in SysItem for this FBillID, so a
            ' key shows up only once, as its SysItem row.
            lngText += vbCrLf & "delete a from  #Temp a ,SysItem b where a.FHKey=b.FHKey and b.FBillID= " & Val(ht("TempID"))
            ' Every row taken from SysItemBase therefore reaches the result with FID 0.
            lngText += vbCrLf & "update #Temp set fid=0"
            ' The first half flags saved rows with FInDb 1 and the second half base rows with
            ' FInDb 0; because FInDb differs, UNION never merges a row from one half with a row
            ' from the other.
            lngText += vbCrLf & "select  1 FInDb,t1.FNo FHColType,a.FHeadText FHeadText,a.FHKey FHKey,a.FHValue FHValue,a.FHRemark FHRemark,a.FHRealValue FHRealValue,a.FHListValue FHListValue,a.FHQTKJ FHQTKJ,a.FID FID,a.FNo FNo,a.FBiller FBiller,a.FParentID FParentID,a.FBillID FBillID,t1.FName FHColType_FName,a.FHColTypeID FHColType_FHColTypeID"
            lngText += vbCrLf & "from SysItem a left join bssubmessage t1 on a.FHColTypeID=t1.FID WHERE 1=1  and a.FBillID= " & Val(ht("TempID"))
            lngText += vbCrLf & "union"
            lngText += vbCrLf & "select  0 FInDb,t1.FNo FHColType,a.FHeadText FHeadText,a.FHKey FHKey,a.FHValue FHValue,a.FHRemark FHRemark,a.FHRealValue FHRealValue,a.FHListValue FHListValue,a.FHQTKJ FHQTKJ,a.FID FID,a.FNo FNo,a.FBiller FBiller,a.FParentID FParentID,a.FBillID FBillID,t1.FName FHColType_FName,a.FHColTypeID FHColType_FHColTypeID"
            lngText += vbCrLf & "from #Temp a left join bssubmessage t1 on a.FHColTypeID=t1.FID WHERE 1=1  "
            ' Dropping #Temp in the same batch lets the next call create it again with SELECT
            ' INTO.
            lngText += vbCrLf & "drop table #Temp"
            Dim ds As DataSet = GetDataSet(lngText)
            ClsPub.ShowBaseDG("EditMutichecker", -116, 0, ds, ht)
        Catch ex As Exception
            ShowMsgBox(ex.ToString)
        End Try
    End Sub
    Private Sub EditMsgTrans()
        Try

        Catch ex As Exception
            ShowMsgBox(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Two Select Case blocks on m_TempID: the first serves -102 buttons by ClickedItem.Name, the
    ''' second serves -108, so one click acts in one block only. SQL, Format, PaiXu, Button, Double,
    ''' CreatBill, Export, TransactionCompile and EventFunction leave bCancel as they received it.
    ''' </summary>
    Private Sub m_Trans_AEvButtonClick1(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean) Handles m_Trans.AEvButtonClick
        Select Case m_Trans.m_Bill.m_TempID
            Case -102
                Select Case e.ClickedItem.Name
                    Case "Add"
                        ' bCancel is set before the rights check, so it stays True even when
                        ' CheckRight refuses.
                        bCancel = True
                        If Not CheckRight(m_ModifyRight, True) Then Exit Sub
                        ' With the tree active, Add creates a new transaction under the selected
                        ' group; with a grid active, EditTemplate(0) adds a new field.
                        If m_Trans.m_Bill.m_ActiveCtl = PelbeNorEnum.ActiveCtl.TV Then
                            If m_Trans.m_Bill.TV.SelectedNode Is Nothing Then ShowMsgBox("请先选中分组") : Exit Sub
                            ' Val(Tag) = 0 marks the root node, which cannot hold an entry, so the
                            ' user is asked to pick a group.
                            If Val(m_Trans.m_Bill.TV.SelectedNode.Tag) = 0 Then ShowMsgBox("请先选中分组") : Exit Sub
                            EditTransaction(0)
                        Else
                            EditTemplate(0)
                        End If
                    Case "Edit"
                        bCancel = True
                        If Not CheckRight(m_ModifyRight, True) Then Exit Sub
                        If m_Trans.m_Bill.m_ActiveCtl = PelbeNorEnum.ActiveCtl.TV Then
                            If m_Trans.m_Bill.TV.SelectedNode Is Nothing Then Exit Sub
                            ' Edit on the tree works only on entry nodes; group nodes have no "_"
                            ' and are ignored.
                            If m_Trans.m_Bill.TV.SelectedNode.Text.IndexOf("_") = -1 Then Exit Sub
                            EditTransaction(Val(m_Trans.m_Bill.TV.SelectedNode.Tag))
                        ElseIf m_Trans.m_Bill.m_ActiveCtl = PelbeNorEnum.ActiveCtl.Top Then
                            ' Top edits the DG row's field; any other active control (Bottom
                            ' included) edits the DGB row.
                            EditTemplate(Val(m_Trans.m_Bill.DG.GetGridCurrentRowCellValue("FID")))
                        Else
                            EditTemplate(Val(m_Trans.m_Bill.DGB.GetGridCurrentRowCellValue("FID")))
                        End If
                    Case "Reflash"
                        bCancel = True
                        ' Rebuilds the tree through the host's own InitTree; m_BsTransaction keeps
                        ' whatever entry was cached last.
                        m_Trans.m_Bill.TV.InitTree()
                    Case "SQL"
                        If Not CheckRight(m_ModifyRight, True) Then Exit Sub
                        If m_Trans.m_Bill.TV.SelectedNode Is Nothing Then Exit Sub
                        If Val(m_Trans.m_Bill.TV.SelectedNode.Tag) = 0 Then Exit Sub
                        ' The cache is Nothing while a group is selected, so the data dialogs open
                        ' only for a selected entry.
                        If m_BsTransaction Is Nothing Then Exit Sub

                        ' The FType checks are separate Ifs but exclusive, so at most one action
                        ' runs; FTypes -5/-14 and -6/-4/-2 open Filter with m_FType set, -7 opens
                        ' it without, -8 runs AutoSelectData, and any other FType does nothing.
                        If m_BsTransaction.Tables(0).Rows(0)("FType") = -5 Or _
                        m_BsTransaction.Tables(0).Rows(0)("FType") = -14 Then
                            Dim fr As New Filter
                            fr.m_TempID = Val(m_Trans.m_Bill.TV.SelectedNode.Tag)
                            fr.m_FType = m_BsTransaction.Tables(0).Rows(0)("FType")
                            fr.ShowDialog()
                        End If
                        If m_BsTransaction.Tables(0).Rows(0)("FType") = -6 Or _
                        m_BsTransaction.Tables(0).Rows(0)("FType") = -4 Or _
                        m_BsTransaction.Tables(0).Rows(0)("FType") = -2 Then
                            Dim fr As New Filter
                            fr.m_TempID = Val(m_Trans.m_Bill.TV.SelectedNode.Tag)
                            fr.m_FType = m_BsTransaction.Tables(0).Rows(0)("FType")
                            fr.ShowDialog()
                        End If
                        If m_BsTransaction.Tables(0).Rows(0)("FType") = -7 Then
                            Dim fr As New Filter
                            fr.m_TempID = Val(m_Trans.m_Bill.TV.SelectedNode.Tag)
                            fr.ShowDialog()
                        End If
                        If m_BsTransaction.Tables(0).Rows(0)("FType") = -8 Then
                            AutoSelectData()
                        End If
                    ' Delete does not check m_ModifyRight; the tree removes a whole entry, Top
                    ' removes a DG field with page 0, and Bottom a DGB field with page 1.
                    Case "Delete"
                        bCancel = True
                        If m_Trans.m_Bill.m_ActiveCtl = PelbeNorEnum.ActiveCtl.TV Then
                            If m_Trans.m_Bill.TV.SelectedNode Is Nothing Then Exit Sub
                            Delete(Val(m_Trans.m_Bill.TV.SelectedNode.Tag))
                        ElseIf m_Trans.m_Bill.m_ActiveCtl = PelbeNorEnum.ActiveCtl.Top Then
                            ' The row's FType is passed as FTempid, the FID of the transaction
                            ' that owns the field.
                            DelTemplate(Val(m_Trans.m_Bill.DG.GetGridCurrentRowCellValue("FID")), m_Trans.m_Bill.DG.GetGridCurrentRowCellValue("MapName"), 0, Val(m_Trans.m_Bill.DG.GetGridCurrentRowCellValue("FType")))
                        ElseIf m_Trans.m_Bill.m_ActiveCtl = PelbeNorEnum.ActiveCtl.Bottom Then
                            DelTemplate(Val(m_Trans.m_Bill.DGB.GetGridCurrentRowCellValue("FID")), m_Trans.m_Bill.DGB.GetGridCurrentRowCellValue("MapName"), 1, Val(m_Trans.m_Bill.DGB.GetGridCurrentRowCellValue("FType")))
                        End If
                    Case "Format"
                        Format()
                    Case "PaiXu"
                        PaiXu()
                    Case "Button"
                        EditButton()
                    Case "Double"
                        If m_BsTransaction Is Nothing Then Exit Sub
                        ' Merge data is edited only for cached FType -5 or -2.
                        If m_BsTransaction.Tables(0).Rows(0)("FType") = -5 Or m_BsTransaction.Tables(0).Rows(0)("FType") = -2 Then
                            Edit1111()
                        End If
                    Case "CreatBill"
                        CreateBill()
                    Case "Msg"
                    Case "Cut"
                        ' Only an entry node can be cut; cutting a group node clears any pending
                        ' cut.
                        If m_Trans.m_Bill.TV.SelectedNode.Text.IndexOf("_") <> -1 Then
                            bCancel = True
                            m_JianFID = Val(m_Trans.m_Bill.TV.SelectedNode.Tag)
                        Else
                            m_JianFID = 0
                        End If
                    ' Paste moves the cut entry under the selected group; for example, cut entry
                    ' 37 and paste on group 5 runs "update bstransaction set fparentid=5 where
                    ' fid=37", then rebuilds the tree.
                    Case "Past"
                        If m_Trans.m_Bill.TV.SelectedNode Is Nothing Then Exit Sub
                        ' The target must be a group node (no "_") other than the root Tag "0";
                        ' And evaluates both tests.
                        If m_Trans.m_Bill.TV.SelectedNode.Text.IndexOf("_") = -1 And m_Trans.m_Bill.TV.SelectedNode.Tag <> "0" Then
                            If m_JianFID <> 0 Then
                                bCancel = True
                                Dim strSql As String
                                strSql = "update bstransaction set fparentid=" & Val(m_Trans.m_Bill.TV.SelectedNode.Tag) & " where fid=" & m_JianFID.ToString
                                ExecNoReturn(strSql)
                                m_JianFID = 0
                                ShowMsgBox("粘贴成功")
                                m_Trans.m_Bill.TV.InitTree()
                            End If
                        End If
                    Case "Find"
                        bCancel = True
                        FindItem()
                    ' The tool dialog gets the selected entry's FID from the tree, or the first DG
                    ' row's FType when a grid is active; otherwise m_TempID keeps the form's
                    ' default.
                    Case "Export"
                        Dim frm As New CalsaVan.PingTai.SoftTools.tool
                        If m_Trans.m_Bill.m_ActiveCtl = PelbeNorEnum.ActiveCtl.TV Then
                            If Not m_Trans.m_Bill.TV.SelectedNode Is Nothing Then
                                If m_Trans.m_Bill.TV.SelectedNode.Text.IndexOf("_") <> -1 Then
                                    frm.m_TempID = Val(m_Trans.m_Bill.TV.SelectedNode.Tag)
                                End If
                            End If
                        Else
                            ' Row 0 is enough because every DG row was loaded with the same ftype,
                            ' the selected transaction's FID.
                            If Val(m_Trans.m_Bill.DG.GetGridCellValue(0, "FType")) <> 0 Then
                                frm.m_TempID = Val(m_Trans.m_Bill.DG.GetGridCellValue(0, "FType"))
                            End If
                        End If
                        frm.ShowDialog()

                    ' Setup runs only while the tree is the active control.
                    Case "Setup"
                        bCancel = True
                        If m_Trans.m_Bill.m_ActiveCtl = PelbeNorEnum.ActiveCtl.TV Then
                            Edit_116()
                        End If
                    Case "TransactionCompile"
                        If m_Trans.m_Bill.TV.SelectedNode Is Nothing Then Exit Sub
                        Dim frm As New CalsaVan.PingTai.SoftTools.TransactionCompileTools
                        frm.m_TempID = Val(m_Trans.m_Bill.TV.SelectedNode.Tag)
                        ' Shown modeless with Show, unlike the other dialogs opened from this
                        ' handler.
                        frm.Show()
                    Case "EventFunction"
                        If m_Trans.m_Bill.TV.SelectedNode Is Nothing Then Exit Sub
                        Dim oCls As New SyroDor.ClsPub
                        Dim ht As New Hashtable
                        ht("TempID") = Val(m_Trans.m_Bill.TV.SelectedNode.Tag)
                        ' Opens form 1143 owned by the bill's parent, with TempID set to the
                        ' selected node's Tag.
                        oCls.ShowFrom(m_Trans.m_Bill.Parent, True, "EventFunction1143", 1143, ht)
                End Select
        End Select
        Select Case m_Trans.m_Bill.m_TempID
            Case -108
                Select Case e.ClickedItem.Name
                    ' Add and Edit open the same editor; EditMutichecker works out which checker
                    ' column to use from the DG row.
                    Case "Add", "Edit"
                        EditMutichecker()
                        bCancel = True
                    Case "Delete"
                        bCancel = True
                        ' DeleteMutiChecker decides from the active control whether to remove a
                        ' whole checker column or one user.
                        If m_Trans.m_Bill.TV.SelectedNode Is Nothing Then Exit Sub
                        DeleteMutiChecker()
                End Select
        End Select
    End Sub
    ''' <summary>
    ''' Runs after the host's own Add handling; under -102 with the tree active, it reloads the
    ''' child entries of the affected group. The empty Catch drops any exception from here without a
    ''' message.
    ''' </summary>
    Private Sub m_Trans_AEvButtonClickEnd(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean) Handles m_Trans.AEvButtonClickEnd
        Try
            If m_Trans.m_Bill.m_TempID = -102 Then
                If e.ClickedItem.Name = "Add" Then
                    If m_Trans.m_Bill.m_ActiveCtl = PelbeNorEnum.ActiveCtl.TV Then
                        Dim strSql As String
                        ' If an entry is selected, selection moves to its parent group so the
                        ' group's children are reloaded.
                        If m_Trans.m_Bill.TV.SelectedNode.Text.IndexOf("_") <> -1 Then
                            m_Trans.m_Bill.TV.SelectedNode = m_Trans.m_Bill.TV.SelectedNode.Parent
                            m_Trans.m_Bill.TV.SelectedNode.Nodes.Clear()
                            ' Checked is used as a "children loaded" mark; TreeViewAfterSelect
                            ' reloads a group only when it is not Checked.
                            m_Trans.m_Bill.TV.SelectedNode.Checked = True
                            ' A PingTai login lists every entry; any other login adds a.fid>0 and
                            ' hides entries with FID 0 or less. FNo is built as the FID plus "_"
                            ' (37 gives "37_") and FName as FDescription, "_" and the bssubmessage
                            ' name, and the ftype column comes back under the alias FParentid.
                            If g_LoginType = "PingTai" Then
                                strSql = "select a.FID,convert(varchar(20),a.fid) +'_' FNo,FDescription+'_'+b.fname FName,a.ftype FParentid from bstransaction a inner join bssubmessage b on a.ftype=b.fid where   a.FParentid=" & Val(m_Trans.m_Bill.TV.SelectedNode.Tag) & " order by a.fid"
                            Else
                                strSql = "select a.FID,convert(varchar(20),a.fid) +'_' FNo,FDescription+'_'+b.fname FName,a.ftype FParentid from bstransaction a inner join bssubmessage b on a.ftype=b.fid where  a.fid>0 and a.FParentid=" & Val(m_Trans.m_Bill.TV.SelectedNode.Tag) & " order by a.fid"
                            End If
                            Dim ds As DataSet = GetDataSet(strSql)
                            m_Trans.m_Bill.FillTreeNodesbyDs(ds)
                        Else
                            ' For a group node: clear its children, run the host's FillTreeNodes
                            ' with Checked False, then set Checked and add the entries from the
                            ' query.
                            m_Trans.m_Bill.TV.SelectedNode.Nodes.Clear()
                            m_Trans.m_Bill.TV.SelectedNode.Checked = False
                            m_Trans.m_Bill.FillTreeNodes()
                            m_Trans.m_Bill.TV.SelectedNode.Checked = True
                            If g_LoginType = "PingTai" Then
                                strSql = "select a.FID,convert(varchar(20),a.fid) +'_' FNo,FDescription+'_'+b.fname FName,a.ftype FParentid from bstransaction a inner join bssubmessage b on a.ftype=b.fid where   a.FParentid=" & Val(m_Trans.m_Bill.TV.SelectedNode.Tag) & " order by a.fid"
                            Else
                                strSql = "select a.FID,convert(varchar(20),a.fid) +'_' FNo,FDescription+'_'+b.fname FName,a.ftype FParentid from bstransaction a inner join bssubmessage b on a.ftype=b.fid where  a.fid>0 and a.FParentid=" & Val(m_Trans.m_Bill.TV.SelectedNode.Tag) & " order by a.fid"
                            End If
                            Dim ds As DataSet = GetDataSet(strSql)
                            m_Trans.m_Bill.FillTreeNodesbyDs(ds)
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Bottom-grid context item: exports the DGB current row's field by MapName and FType; this
    ''' handler has no Try, unlike the top-grid one.
    ''' </summary>
    Private Sub m_Trans_AEvCMenuItemClickedBottom(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean) Handles m_Trans.AEvCMenuItemClickedBottom
        If m_Trans.m_Bill.m_TempID = -102 Then
            If e.ClickedItem.Name = "FDaoChuRow" Then

                ' No current cell means no row, so nothing is exported.
                If m_Trans.m_Bill.DGB.CurrentCell Is Nothing Then Exit Sub
                ExportOneRow(m_Trans.m_Bill.DGB.GetGridCurrentRowCellValue("MapName"), Val(m_Trans.m_Bill.DGB.GetGridCurrentRowCellValue("FType")))
            End If
        End If
    End Sub
    Private Sub m_Trans_AEvCMenuItemClickedTop(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean) Handles m_Trans.AEvCMenuItemClickedTop
        Try
            If m_Trans.m_Bill.m_TempID = -102 Then
                If e.ClickedItem.Name = "FDaoChuRow" Then

                    If m_Trans.m_Bill.DG.CurrentCell Is Nothing Then Exit Sub
                    ExportOneRow(m_Trans.m_Bill.DG.GetGridCurrentRowCellValue("MapName"), Val(m_Trans.m_Bill.DG.GetGridCurrentRowCellValue("FType")))
                End If
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString)
        End Try

    End Sub
    ''' <summary>
    ''' Clicking the bottom grid switches the Add, Edit and Delete captions to the field set; the
    ''' tree click handler switches them back to the bill set.
    ''' </summary>
    Private Sub m_Trans_AEvDGClickBottom(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean) Handles m_Trans.AEvDGClickBottom
        If m_Trans.m_Bill.m_TempID = -102 Then

            ' The caption test skips the renaming when the field set is already shown.
            If Not Me.m_Trans.m_Bill.GetButtonText("Add") = "新增字段" Then
                m_Trans.m_Bill.ReNameButton("Add", "新增字段")
                m_Trans.m_Bill.ReNameButton("Edit", "修改字段")
                m_Trans.m_Bill.ReNameButton("Delete", "删除字段")
            End If
        End If
    End Sub

    Private Sub m_Trans_AEvDGClickTop(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean) Handles m_Trans.AEvDGClickTop
        ' bCancel is set for every template, not only for -102 and -108.
        bCancel = True
        If m_Trans.m_Bill.m_TempID = -108 Then
            ' Under -108, clicking a checker column reloads DGB with that column's users.
            FillEntryData()
        End If
        If m_Trans.m_Bill.m_TempID = -102 Then
            If Not Me.m_Trans.m_Bill.GetButtonText("Add") = "新增字段" Then
                m_Trans.m_Bill.ReNameButton("Add", "新增字段")
                m_Trans.m_Bill.ReNameButton("Edit", "修改字段")
                m_Trans.m_Bill.ReNameButton("Delete", "删除字段")
            End If
        End If
    End Sub
    ''' <summary>
    ''' Loads DGB with the BsMutiCheck users (fno as FUserNo, fname as FUserName) of the DG row's
    ''' FType and MapName; the same filter as EditMutichecker.
    ''' </summary>
    Private Sub FillEntryData()
        Try
            Dim lngText As String
            lngText = "select fno FUserNo,fname FUserName from BsMutiCheck where " _
            & "ftype=" & Val(m_Trans.m_Bill.DG.GetGridCurrentRowCellValue("FType")) & " and fmapname='" _
            & Replace(m_Trans.m_Bill.DG.GetGridCurrentRowCellValue("MapName"), "'", "''") & "'"
            Dim ds As DataSet = GetDataSet(lngText)
            m_Trans.m_Bill.DGB.m_DataTable = ds.Tables(0)

        Catch ex As Exception
            ShowMsgBox(ex.ToString)
        End Try

    End Sub
    Private Sub m_Trans_AEvDGDoubleClickBottom(ByVal sender As System.Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean) Handles m_Trans.AEvDGDoubleClickBottom
        Try
            If m_Trans.m_Bill.m_TempID = -102 Then
                bCancel = True
                ' With no current row, a double-click on the bottom grid adds a new field (FID 0)
                ' instead of editing one.
                If m_Trans.m_Bill.DGB.CurrentCell Is Nothing Then EditTemplate(0) : Exit Sub
                EditTemplate(Val(m_Trans.m_Bill.DGB.GetGridCurrentRowCellValue("FID")))
            End If
            If m_Trans.m_Bill.m_TempID = -108 Then
                ' Under -108 both grids open the editor for the DG row, because EditMutichecker
                ' reads only DG.
                EditMutichecker()
                bCancel = True
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString)
        End Try
    End Sub
    Private Sub m_Trans_AEvDGDoubleClickTop(ByVal sender As System.Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean) Handles m_Trans.AEvDGDoubleClickTop
        Try
            If m_Trans.m_Bill.m_TempID = -102 Then
                bCancel = True
                ' Double-clicking a top row edits that field; EditTemplate treats the current
                ' active control as the page.
                EditTemplate(Val(m_Trans.m_Bill.DG.GetGridCurrentRowCellValue("FID")))
            End If
            If m_Trans.m_Bill.m_TempID = -108 Then
                EditMutichecker()
                bCancel = True
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString)
        End Try

    End Sub

    Private Sub m_Trans_AEvDGRowEnterTop(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs, ByRef bCancel As Boolean) Handles m_Trans.AEvDGRowEnterTop
        ' Cancels the host's row-enter handling for every template.
        bCancel = True
    End Sub

    Private Sub m_Trans_AEvFillData(ByRef bCancel As Boolean) Handles m_Trans.AEvFillData
        Select Case m_Trans.m_Bill.m_TempID
            Case -102
                ' For -102 the grids are filled by TreeViewAfterSelect and DelTemplate, not by the
                ' host's fill.
                bCancel = True
        End Select
    End Sub

    Private Sub m_Trans_AEvFormLoadEnd() Handles m_Trans.AEvFormLoadEnd
        If m_Trans.m_Bill.m_TempID = -102 Then
            ' The three group buttons are hidden by caption, and the added buttons carry the names
            ' that the button-click handler matches in its Case labels.
            m_Trans.m_Bill.SetButtonVisible("新组", False)
            m_Trans.m_Bill.SetButtonVisible("改组", False)
            m_Trans.m_Bill.SetButtonVisible("删组", False)
            m_Trans.m_Bill.AddToolStripButton("刷新", "Reflash", "", "", True)
            m_Trans.m_Bill.AddToolStripButton("数据", "SQL", "", "", True)
            m_Trans.m_Bill.AddToolStripButton("排序", "PaiXu", "", "", True)
            m_Trans.m_Bill.AddToolStripButton("格式", "Format", "", "", True)

            m_Trans.m_Bill.AddToolStripButton("按钮", "Button", "", "", True)
            m_Trans.m_Bill.AddToolStripButton("合并", "Double", "", "", True)
            m_Trans.m_Bill.AddToolStripButton("生成", "CreatBill", "", "", True)
            m_Trans.m_Bill.AddToolStripButton("事件函数", "EventFunction", "", "", True)
            m_Trans.m_Bill.AddToolStripButton("二次开发", "TransactionCompile", "", "", True)
            ' Both grids get the same "FDaoChuRow" item, served by the Top and Bottom context-menu
            ' handlers.
            m_Trans.m_Bill.DG.AddContextMenu("导出本行", "FDaoChuRow")
            m_Trans.m_Bill.DGB.AddContextMenu("导出本行", "FDaoChuRow")
        End If
        If m_Trans.m_Bill.m_TempID = -108 Then
            m_Trans.m_Bill.SetButtonVisible("新组", False)
            m_Trans.m_Bill.SetButtonVisible("改组", False)
            m_Trans.m_Bill.SetButtonVisible("删组", False)
            ' -108 builds its tree with this class's InitTree, not the host's TV.InitTree.
            InitTree()
        End If
    End Sub

    Private Sub m_Trans_AEvTreeViewAfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs, ByRef bCancel As Boolean) Handles m_Trans.AEvTreeViewAfterSelect
        Select Case m_Trans.m_Bill.m_TempID
            Case -102
                ' -102 loads the selected node through TreeViewAfterSelect; -108 cancels the
                ' host's handling and loads the checker columns.
                TreeViewAfterSelect(m_Trans.m_Bill.TV.SelectedNode, bCancel)
            Case -108
                bCancel = True
                FillData(bCancel)
        End Select
    End Sub
    ''' <summary>
    ''' Three cases: the root (Val(Tag) = 0) clears both grids; a group not yet Checked gets its
    ''' entries loaded; an entry is cached and its templates loaded. Callers that pass Nothing or
    ''' True for bCancel hand in a temporary, so the assignment made here does not reach them.
    ''' </summary>
    Private Sub TreeViewAfterSelect(ByVal Nd As TreeNode, ByRef bCancel As Boolean)
        Try
            If Val(Nd.Tag) = 0 Then
                m_Trans.m_Bill.FillEntryData(Nothing)
                m_Trans.m_Bill.FillData(Nothing)
                Exit Sub
            End If
            ' Only unchecked group nodes are expanded, so a group marked Checked by the Add
            ' refresh is not queried again.
            If Not Nd.Checked And Nd.Text.IndexOf("_") = -1 Then

                Dim lngText As String
                If g_LoginType = "PingTai" Then
                    lngText = "select a.FID,convert(varchar(20),a.fid) +'_' FNo,FDescription+'_'+b.fname FName,a.ftype FParentid from bstransaction a inner join bssubmessage b on a.ftype=b.fid where   a.FParentid=" & Val(Nd.Tag) & " order by a.fid"
                Else
                    lngText = "select a.FID,convert(varchar(20),a.fid) +'_' FNo,FDescription+'_'+b.fname FName,a.ftype FParentid from bstransaction a inner join bssubmessage b on a.ftype=b.fid where  a.fid>0 and a.FParentid=" & Val(Nd.Tag) & " order by a.fid"
                End If
                Dim ds As DataSet = GetDataSet(lngText)
                m_Trans.m_Bill.FillTreeNodesbyDs(ds)
            End If
            ' For an entry such as Tag "37", DG gets bstemplate ftype=37, fpage=0 in findex order,
            ' and DGB gets the rows with fpage<>0, sorted by page and then findex.
            If Nd.Text.IndexOf("_") <> -1 Then
                bCancel = True
                ' Cached so that later buttons read this entry's FType without another query.
                m_BsTransaction = GetBsTransaction(Val(Nd.Tag))
                Dim lngText As String
                lngText = "select * from bstemplate where " _
                & "ftype=" & Val(Nd.Tag) & " and fpage=0 and fedittype=0 order by findex, FID"
                Dim ds As DataSet = GetDataSet(lngText)
                m_Trans.m_Bill.FillData(ds)

                lngText = "select * from bstemplate where ftype=" & Val(Nd.Tag) & " and fpage<>0 and fedittype=0  order by fpage, findex, FID"
                ds = GetDataSet(lngText)
                m_Trans.m_Bill.FillEntryData(ds)
                ' The entry is marked loaded only after both grids are filled.
                Nd.Checked = True
            Else
                ' A group node clears the cache and both grids, which turns the SQL and Double
                ' buttons off.
                m_BsTransaction = Nothing
                m_Trans.m_Bill.FillEntryData(Nothing)
                m_Trans.m_Bill.FillData(Nothing)
            End If

        Catch ex As Exception
            ShowMsgBox(ex.ToString)
            ' On failure the node is still marked Checked, so the same group is not expanded again
            ' on the next select.
            Nd.Checked = True
        End Try
    End Sub
    ''' <summary>
    ''' Under -108 loads DG with the selected transaction's FHChecker% template columns, then DGB
    ''' with the users of the first column by MapName order, not of the clicked row.
    ''' </summary>
    Private Sub FillData(ByRef bCancel As Boolean)
        Try
            Dim lngTextTemp As String
            ' FLevel maps fhchecker1/2/3 to 1/2/3 and anything else to 4; the CASE compares
            ' lowercase literals, so 'FHChecker2' gets 2 only under a case-insensitive collation.
            lngTextTemp = "SELECT a.FType,a.MapName,a.HeadText,case mapname " & _
            "when 'fhchecker1' then 1 " & _
            "when 'fhchecker2' then 2 " & _
            "when 'fhchecker3' then 3 else 4 end FLevel " & _
            "FROM BSTEMPLATE a  WHERE  MAPNAME like 'FHChecker%' and a.ftype= " & Val(m_Trans.m_Bill.TV.SelectedNode.Tag) & " order by MAPNAME"
            Dim ds1 As DataSet = GetDataSet(lngTextTemp)
            m_Trans.m_Bill.DG.m_DataTable = ds1.Tables(0)
            If Not ds1 Is Nothing AndAlso ds1.Tables(0).Rows.Count > 0 Then
                ' The first row's FType and MapName pick which users DGB shows, with quotes
                ' doubled as elsewhere.
                lngTextTemp = "select fno FUserNo,fname FUserName from BsMutiCheck where ftype=" & ds1.Tables(0).Rows(0)("FType") & " and fmapname='" & Replace(ds1.Tables(0).Rows(0)("MapName").ToString, "'", "''") & "'"
                ds1 = GetDataSet(lngTextTemp)
                m_Trans.m_Bill.DGB.m_DataTable = ds1.Tables(0)
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString)
        End Try

    End Sub
    ''' <summary>
    ''' Opens editor -103 for a transaction: with FID set it edits that entry (FType from the cache,
    ''' parent from the node's parent); with FID 0 it adds one under the selected group, or under an
    ''' entry's parent group.
    ''' </summary>
    Private Sub EditTransaction(ByVal FID As Integer)
        Try
            Dim ClsPub As New SyroDor.ClsPub
            If m_Trans.m_Bill.TV.SelectedNode Is Nothing Then Exit Sub
            Dim ht As New Hashtable
            If FID <> 0 Then
                ht("FType") = m_BsTransaction.Tables(0).Rows(0)("FType")
                ht("FParentID") = Val(m_Trans.m_Bill.TV.SelectedNode.Parent.Tag)
                ht("FID") = FID
            Else
                If m_Trans.m_Bill.TV.SelectedNode.Text.IndexOf("_") = -1 Then
                    ht("FType") = 0
                    ht("FParentID") = Val(m_Trans.m_Bill.TV.SelectedNode.Tag)
                Else
                    ht("FType") = 0
                    ht("FParentID") = Val(m_Trans.m_Bill.TV.SelectedNode.Parent.Tag)
                End If

            End If
            Dim Gong As SyroDor.BaseText
            Gong = ClsPub.ShowBaseText(Me, True, "BaseEdit-103", -103, ht)
            ' A refresh happens only when a save created a different record; for example, adding
            ' gives m_FID 52, which is not 0, and node "52" is selected afterwards, while editing
            ' entry 37 returns 37 and leaves the tree as it is.
            If Gong.m_HadUpdateData And FID <> Gong.m_FID Then
                If m_Trans.m_Bill.TV.SelectedNode.Text.IndexOf("_") <> -1 Then
                    m_Trans.m_Bill.TV.SelectedNode = m_Trans.m_Bill.TV.SelectedNode.Parent
                End If
                ' Clearing the children and unchecking the group makes TreeViewAfterSelect reload
                ' it, so the new entry appears.
                m_Trans.m_Bill.TV.SelectedNode.Nodes.Clear()
                m_Trans.m_Bill.TV.SelectedNode.Checked = False

                TreeViewAfterSelect(m_Trans.m_Bill.TV.SelectedNode, Nothing)

                m_Trans.m_Bill.TV.FindNodeAndSelected(m_Trans.m_Bill.TV.SelectedNode, Gong.m_FID.ToString)
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Deletes a transaction entry after confirmation, in one batch: the bill's physical tables
    ''' first, then its rows in every configuration table keyed by FID, and finally the tree node.
    ''' </summary>
    Private Sub Delete(ByVal FID As Integer)
        Try
            Dim strSql As String = ""

            If m_Trans.m_Bill.TV.SelectedNode Is Nothing Then Exit Sub
            ' Group nodes cannot be deleted here; only entry nodes carry "_".
            If m_Trans.m_Bill.TV.SelectedNode.Text.IndexOf("_") = -1 Then
                ShowMsgBox("不能删除组别", MsgBoxStyle.Critical)
                Exit Sub
            End If


            If ShowMsgBox(" 将会删除当前这张模版，是否删除当前模版?", MsgBoxStyle.YesNo) = MsgBoxResult.No Then Exit Sub
            Dim tm As DataSet
            If FID <> 0 Then tm = GetBsTransaction(FID)
            ' The head and entry tables are dropped only when they are named and the cached FType
            ' is not JingHaoDuoJi.
            If GetDsValue(tm, 0, "FHeadTable") <> "" And m_BsTransaction.Tables(0).Rows(0)("FType") <> Pelbenor.PingTai.PelbeNorEnum.BillType.JingHaoDuoJi Then
                strSql += "drop table " & GetDsValue(tm, 0, "FHeadTable") & vbCrLf
            End If
            If GetDsValue(tm, 0, "FEntryTable") <> "" And m_BsTransaction.Tables(0).Rows(0)("FType") <> Pelbenor.PingTai.PelbeNorEnum.BillType.JingHaoDuoJi Then
                strSql += "drop table " & GetDsValue(tm, 0, "FEntryTable") & vbCrLf
            End If
            ' The same FID is matched against a different key column in each table, such as ftype,
            ' fhdesttype and fhtype.
            strSql += "delete from bstransaction where fid=" & FID & vbCrLf
            strSql += "delete from bstemplate where ftype=" & FID & vbCrLf
            strSql += "delete from bsfilter where fid=" & FID & vbCrLf
            strSql += "delete from bssql where fid=" & FID & vbCrLf
            strSql += "delete from sysmanu where ftypeid=" & FID & vbCrLf
            strSql += "delete from BsSelBillData where fhdesttype=" & FID & vbCrLf
            strSql += "delete from BsSelBills where fhdesttype=" & FID & vbCrLf
            strSql += "delete from BsButton where fhtype=" & FID & vbCrLf
            strSql += "delete from BsMuticheck where ftype=" & FID & vbCrLf
            ExecNoReturn(strSql)
            ' The node is removed only after ExecNoReturn returns; an exception skips both the
            ' removal and the success message.
            m_Trans.m_Bill.TV.SelectedNode.Remove()
            ShowMsgBox("删除成功")
        Catch ex As Exception
            ShowMsgBox(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Top removes every user of the DG checker column and reloads through FillData; Bottom removes
    ''' only the DGB user with that fno in the same column and reloads DGB alone.
    ''' </summary>
    Private Sub DeleteMutiChecker()
        Try
            Dim strSql As String = ""

            If m_Trans.m_Bill.TV.SelectedNode Is Nothing Then Exit Sub
            If m_Trans.m_Bill.m_ActiveCtl = PelbeNorEnum.ActiveCtl.Top Then
                If ShowMsgBox(" 将会删除当前审核用户，是否删除?", MsgBoxStyle.YesNo) = MsgBoxResult.No Then Exit Sub
                ' A whole checker column is matched by FType plus FMapName.
                strSql = "delete from bsmuticheck where ftype=" & Val(m_Trans.m_Bill.DG.GetGridCurrentRowCellValue("FType")) & _
                " and FMapName='" & Replace(m_Trans.m_Bill.DG.GetGridCurrentRowCellValue("MapName"), "'", "''") & "'"
                ExecNoReturn(strSql)
                ShowMsgBox("删除成功")
                FillData(Nothing)
            ElseIf m_Trans.m_Bill.m_ActiveCtl = PelbeNorEnum.ActiveCtl.Bottom Then
                If ShowMsgBox(" 将会删除当前审核用户，是否删除?", MsgBoxStyle.YesNo) = MsgBoxResult.No Then Exit Sub
                ' One user is matched by FType, FUserNo from DGB and MapName from the DG row still
                ' selected.
                strSql = "delete from bsmuticheck where ftype=" & Val(m_Trans.m_Bill.DG.GetGridCurrentRowCellValue("FType")) & _
                " and fno='" & Replace(m_Trans.m_Bill.DGB.GetGridCurrentRowCellValue("FUserNo"), "'", "''") & "' and FMapName='" & Replace(m_Trans.m_Bill.DG.GetGridCurrentRowCellValue("MapName"), "'", "''") & "'"
                ExecNoReturn(strSql)
                ShowMsgBox("删除成功")
                FillEntryData()
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Edits or adds one field of the cached transaction, with FTempid set to that transaction's
    ''' FID; FType -10 or -11 uses editor -118 for either grid, -12 uses it only for Top, and every
    ''' other FType uses frmSelfDefAdd.
    ''' </summary>
    Private Sub EditTemplate(ByVal FID As Integer)
        Try
            Dim FTempid As Integer
            If Not m_BsTransaction Is Nothing Then
                FTempid = m_BsTransaction.Tables(0).Rows(0)("FID")
            Else
                Exit Sub
            End If

            If m_BsTransaction.Tables(0).Rows(0)("FType") = -10 Or m_BsTransaction.Tables(0).Rows(0)("FType") = -11 Then
                Dim oCls As New SyroDor.ClsPub
                Dim ls As New Hashtable
                ' Either way ls gets FType = FTempid and FParentID = 0; FID is added only when
                ' editing an existing row.
                If FID <> 0 Then
                    ls("FType") = FTempid
                    ls("FParentID") = 0
                    ls("FID") = FID
                Else
                    If Val(m_Trans.m_Bill.TV.SelectedNode.Tag) > 0 Then
                        ls("FType") = FTempid
                        ls("FParentID") = 0
                    Else
                        ls("FType") = FTempid
                        ls("FParentID") = 0
                    End If
                End If
                oCls.ShowBaseText(Nothing, True, "BaseText-118", -118, ls)
                ' Reloads both grids for the selected entry after the dialog closes, whether or
                ' not anything was saved.
                TreeViewAfterSelect(m_Trans.m_Bill.TV.SelectedNode, True)
                Exit Sub
            End If
            ' With FType -12 and a control other than Top, none of the branches runs and nothing
            ' opens.
            If m_BsTransaction.Tables(0).Rows(0)("FType") = -12 Then
                If m_Trans.m_Bill.m_ActiveCtl = PelbeNorEnum.ActiveCtl.Top Then
                    Dim oCls As New SyroDor.ClsPub
                    Dim ls As New Hashtable
                    If FID <> 0 Then
                        ls("FType") = FTempid
                        ls("FParentID") = 0
                        ls("FID") = FID
                    Else
                        If Val(m_Trans.m_Bill.TV.SelectedNode.Tag) > 0 Then
                            ls("FType") = FTempid
                            ls("FParentID") = 0
                        Else
                            ls("FType") = FTempid
                            ls("FParentID") = 0
                        End If
                    End If
                    oCls.ShowBaseText(Nothing, True, "BaseText-118", -118, ls)
                    TreeViewAfterSelect(m_Trans.m_Bill.TV.SelectedNode, True)
                    Exit Sub
                End If
            Else
                Dim frm As New frmSelfDefAdd
                If m_Trans.m_Bill.TV.SelectedNode Is Nothing Then Exit Sub
                ' Adding on the bottom grid is refused when FTempid is -1, -2, -5 or -6.
                If m_Trans.m_Bill.m_ActiveCtl = PelbeNorEnum.ActiveCtl.Bottom And (FTempid = -1 Or FTempid = -2 Or FTempid = -5 Or FTempid = -6) Then
                    ShowMsgBox("单表或单据没有表体")
                    Exit Sub
                End If
                frm.m_FTempID = FTempid
                ' The page follows the active control: Top is 0, anything else is 1.
                If m_Trans.m_Bill.m_ActiveCtl = PelbeNorEnum.ActiveCtl.Top Then
                    frm.m_FPage = 0
                Else
                    frm.m_FPage = 1
                End If
                frm.m_FID = FID
                frm.ShowDialog()
                ' The grids are reloaded only when the form reports m_OK.
                If frm.m_OK Then TreeViewAfterSelect(m_Trans.m_Bill.TV.SelectedNode, True)
            End If

        Catch ex As Exception
            ShowMsgBox(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Opens the bill format editor; the root node opens key "BillEdit0" with id -103, and an entry
    ''' such as Tag "37" opens "BillEdit37" with 37 as id.
    ''' </summary>
    Private Sub Format()
        Try

            If m_Trans.m_Bill.TV.SelectedNode Is Nothing Then Exit Sub
            If Val(m_Trans.m_Bill.TV.SelectedNode.Tag) = 0 Then
                Dim oCls As New RalteZa.ClsPub
                oCls.ShowBillFormatEdit(Nothing, True, "BillEdit" & m_Trans.m_Bill.TV.SelectedNode.Tag, -103, Nothing)
                Exit Sub
            End If
            Dim ds As DataSet = GetBsTransaction(Val(m_Trans.m_Bill.TV.SelectedNode.Tag))
            Dim FTempid As Integer = ds.Tables(0).Rows(0)("FType")

            ' FType -4, -6 or -3, or bill type -141, or FType -14 opens the editor; any other type
            ' returns without opening anything.
            If FTempid = -4 Or FTempid = -6 Or FTempid = -3 Then
                Dim oCls As New RalteZa.ClsPub
                oCls.ShowBillFormatEdit(Nothing, True, "BillEdit" & m_Trans.m_Bill.TV.SelectedNode.Tag, m_Trans.m_Bill.TV.SelectedNode.Tag, Nothing)
                Exit Sub
            End If

            If ds.Tables(0).Rows(0)("FHBillTypeID") = -141 Or ds.Tables(0).Rows(0)("FType") = -14 Then
                Dim oCls As New RalteZa.ClsPub
                oCls.ShowBillFormatEdit(Nothing, True, "BillEdit" & m_Trans.m_Bill.TV.SelectedNode.Tag, m_Trans.m_Bill.TV.SelectedNode.Tag, Nothing)
                Exit Sub
            End If

        Catch ex As Exception
            ShowMsgBox(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Opens the print setup form with a header collection built from the selected node's
    ''' bstemplate rows.
    ''' </summary>
    Private Sub PaiXu()
        Try
            If m_Trans.m_Bill.TV.SelectedNode Is Nothing Then Exit Sub
            Dim frm1 As New frmPrintSetup
            frm1.HeadCol = PackageHeadTextEx(GetBsTemplate(Val(m_Trans.m_Bill.TV.SelectedNode.Tag)))
            frm1.ShowDialog()
        Catch ex As Exception
            ShowMsgBox(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' -108 tree: selects the first root node, then adds under it every bstransaction flagged
    ''' fmuticheck=1, ordered by fno, with FDescription as the name.
    ''' </summary>
    Private Sub InitTree()
        Try
            m_Trans.m_Bill.TV.SelectedNode = m_Trans.m_Bill.TV.TV.Nodes(0)
            Dim lngText As String
            lngText = "select  FNo,FID,FDescription FName from bstransaction where " _
            & " fmuticheck=1 order by fno"
            Dim ds As DataSet = GetDataSet(lngText)
            m_Trans.m_Bill.FillTreeNodesbyDs(ds)
        Catch ex As Exception
            ShowMsgBox(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Deletes one field of transaction FTempid on page FPage in a single batch: the template row,
    ''' group-box references to it, its "MapName_" sub-rows, and its BsFormu entry; it also drops
    ''' the physical column when the table is empty.
    ''' </summary>
    Private Sub DelTemplate(ByVal FID As Integer, ByVal FMapName As String, ByVal FPage As Integer, ByVal FTempid As Integer)
        Try
            Dim strSql As String
            ' FID 0 means no row is selected, so nothing is deleted.
            If FID = 0 Then Exit Sub
            Dim lngTemp As String = ""
            If ShowDelMsg() = MsgBoxResult.No Then Exit Sub
            strSql = "delete from bstemplate where fid=" & FID & vbCrLf
            strSql += "update  bstemplate set FGroupBoxName='' where ftype=" & FTempid & " and FGroupBoxName='" & Replace(FMapName, "'", "''") & "'" & vbCrLf
            ' [_] makes the underscore literal in LIKE, so 'FHA[_]%' matches FHA_1 but not FHAB.
            strSql += "delete from bstemplate where mapname like '" & Replace(FMapName, "'", "''") & "[_]%' and fpage=" & FPage & " and ftype=" & FTempid & vbCrLf
            ' FHSelBills also takes the FHSour% and FESour% fields of the same page with it.
            If FMapName = "FHSelBills" Then
                strSql += "delete from bstemplate where mapname like 'FHSour%' and fpage=" & FPage & " and ftype=" & FTempid & vbCrLf
                strSql += "delete from bstemplate where mapname like 'FESour%' and fpage=" & FPage & " and ftype=" & FTempid & vbCrLf
            End If
            Dim FDelTableName As String
            ' Page 0 names the head table and any other page the entry table of the same
            ' transaction.
            If FPage = 0 Then
                FDelTableName = GetBsTransaction(FTempid).Tables(0).Rows(0)("FHeadTable")
            Else
                FDelTableName = GetBsTransaction(FTempid).Tables(0).Rows(0)("FEntryTable")
            End If
            If FDelTableName <> "" And m_BsTransaction.Tables(0).Rows(0)("FType") <> Pelbenor.PingTai.PelbeNorEnum.BillType.JingHaoDuoJi Then
                Dim lngText As String

                Dim fzValue As Integer '项目分组
                Dim Fld As String
                If FPage = 0 Then
                    fzValue = Val(m_Trans.m_Bill.DG.GetGridCurrentRowCellValue("SelItemCls"))
                Else
                    fzValue = Val(m_Trans.m_Bill.DGB.GetGridCurrentRowCellValue("SelItemCls"))
                End If
                ' A positive SelItemCls means the column is stored with an ID suffix; FMapName
                ' "FHAmount" with SelItemCls 3 gives the column FHAmountID, and with 0 gives
                ' FHAmount.
                If fzValue > 0 Then
                    Fld = FMapName & "ID"
                Else
                    Fld = FMapName
                End If
                Dim kp As String
                ' Columns are dropped only while the table holds no rows.
                If ExecReturnRowCount("select top 1 * from " & FDelTableName) = 0 Then
                    lngText = "Select syscolumns.* from syscolumns,sysobjects where syscolumns.id=sysobjects.id and sysobjects.name='" & Replace(FDelTableName, "'", "''") & "' and syscolumns.name='" & Replace(Fld, "'", "''") & "'"
                    ' Finds the column's colid, then the default constraint (xtype 'D ') whose
                    ' info equals that colid, because SQL Server will not drop a column still
                    ' bound to a default.
                    kp = ExecReturnName(lngText, "colid")
                    If kp <> "" Then
                        kp = "  select * from sysobjects where parent_obj =object_id('" & Replace(FDelTableName, "'", "''") & "') and xtype in ( 'D ')  and info=" & kp
                        kp = ExecReturnName(kp, "name")
                    End If
                    If kp <> "" Then
                        strSql += "alter table " & FDelTableName & " drop CONSTRAINT " & kp & vbCrLf
                    End If
                    ' The If Exists guard skips the drop when the column is already gone.
                    strSql += "If Exists(Select 1 from syscolumns,sysobjects where syscolumns.id=sysobjects.id and sysobjects.name='" & Replace(FDelTableName, "'", "''") & "' and syscolumns.name='" & Replace(Fld, "'", "''") & "')" & vbCrLf
                    strSql += "alter table " & FDelTableName & " drop column " & Fld
                End If
            End If
            strSql += vbCrLf & "delete from BsFormu where FHName='" & Replace(FMapName, "'", "''") & "' and FHTempID=" & FTempid
            ExecNoReturn(strSql)
            ShowMsgBox("删除成功")
            ' The grid is reloaded with fpage=0 or fpage=1 only, ordered by FID.
            If FPage = 0 Then
                lngTemp = "select * from bstemplate where ftype=" & FTempid & " and fpage=0 and fedittype=0 order by FID"
                Dim ds As DataSet = GetDataSet(lngTemp)
                m_Trans.m_Bill.FillData(ds)
            Else
                lngTemp = "select * from bstemplate where ftype=" & FTempid & " and fpage=1 and fedittype=0  order by FID"
                Dim ds As DataSet = GetDataSet(lngTemp)
                m_Trans.m_Bill.FillEntryData(ds)
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString)
        End Try

    End Sub
    ''' <summary>
    ''' Opens the import form for the selected node; reached from the SQL button when the cached
    ''' FType is -8.
    ''' </summary>
    Private Sub AutoSelectData()
        Try
            Dim cls As New frmImportTemplate
            cls.m_TempID = Val(m_Trans.m_Bill.TV.SelectedNode.Tag)
            cls.ShowDialog()
        Catch ex As Exception
            ShowMsgBox(ex.ToString)
        End Try

    End Sub
    ''' <summary>
    ''' Searches BsTransaction; only the first match is used: its parent group is expanded and its
    ''' FNo selected, and then its FID is looked up among that node's children.
    ''' </summary>
    Private Sub FindItem()
        Try
            Dim oFrm As New FindItem
            oFrm.m_FType = 0
            oFrm.m_TableName = "BsTransaction"
            oFrm.ShowDialog()
            If oFrm.m_OK Then
                If oFrm.m_Ds Is Nothing OrElse oFrm.m_Ds.Tables(0).Rows.Count = 0 Then
                    ShowMsgBox("数据库没有相关记录")
                    Exit Sub
                End If
                m_Trans.m_Bill.ExpandAndSelectTreeNode(oFrm.m_Ds.Tables(0).Rows(0)("FParentID"), oFrm.m_Ds.Tables(0).Rows(0)("FNo"))
                FindNode(m_Trans.m_Bill.TV.SelectedNode, oFrm.m_Ds.Tables(0).Rows(0)("FID"))
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Looks only at nd's direct children, not deeper; the first child whose Tag equals FKey
    ''' becomes the selected node and is returned, otherwise Nothing. FindItem ignores the return
    ''' value.
    ''' </summary>
    Private Function FindNode(ByVal nd As TreeNode, ByVal FKey As String) As TreeNode
        Try
            If nd Is Nothing Then Return Nothing
            If nd.Nodes.Count > 0 Then
                Dim nexNode As TreeNode
                For Each nexNode In nd.Nodes
                    If nexNode.Tag = FKey Then
                        m_Trans.m_Bill.TV.SelectedNode = nexNode
                        Return nexNode
                    End If
                Next
            End If
            Return Nothing
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
            Return Nothing
        End Try

    End Function
    ''' <summary>
    ''' Chooses which target bills the selected entry can generate; with a group node selected
    ''' FTempID stays 0.
    ''' </summary>
    Private Sub CreateBill()
        Try
            If m_Trans.m_Bill.TV.SelectedNode Is Nothing Then Exit Sub
            Dim FTempID As Integer
            If m_Trans.m_Bill.TV.SelectedNode.Text.IndexOf("_") <> -1 Then
                FTempID = Val(m_Trans.m_Bill.TV.SelectedNode.Tag)
            End If
            ShowMsgBox("请选中需要生成的目标单据，点选择<选择并返回>按钮")
            Dim Coll As New Collection
            Coll.Add(PackageHeadText("FID", "单据ID", False, 1), Nothing, Nothing, Nothing)
            Coll.Add(PackageHeadText("FDescription", "单据名称", False, 1), Nothing, Nothing, Nothing)
            Dim lngText As String
            ' Lists the bsselbills targets of this source, with FHSelected returned as the
            ' #Selected column.
            lngText = "select b.FID,FDescription,a.FHSelected #Selected from bsselbills a,bstransaction b " & _
            " where a.fhdesttype=b.fid and  a.fhsourtype=" & FTempID & " ORDER BY A.fhdesttype"

            Dim ds As DataSet = GetDataSet(lngText)
            Dim opType As Int16
            Dim coll1 As Collection = ElsaNix.ClsSelectItem.SelectItemMutiSelect(Coll, ds, "CreateBill", opType)
            ' Only opType 1 with at least one row chosen saves anything.
            If opType = 1 AndAlso Not coll1 Is Nothing AndAlso coll1.Count > 0 Then
                ' One batch first clears every target of the source, then sets the chosen ones;
                ' picking FIDs 40 and 41 gives one reset and two updates. The Collection is
                ' 1-based, hence 1 To Count.
                lngText = "update bsselbills set FHSelected=0 where fhsourtype=" & FTempID
                For i As Int16 = 1 To coll1.Count
                    lngText += vbCrLf & "update bsselbills set FHSelected=1 where fhsourtype=" & FTempID & " AND  fhdesttype=" & coll1(i)("FID")
                Next
                ExecNoReturn(lngText)
                ShowMsgSaveSuccess()
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString)
        End Try
    End Sub

    Private Sub m_Trans_AEvTreeViewClick(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean) Handles m_Trans.AEvTreeViewClick
        Select Case m_Trans.m_Bill.m_TempID
            Case -102
                ' Clicking the tree restores the bill caption set on Add, Edit and Delete,
                ' reversing the grid click handlers.
                If Not Me.m_Trans.m_Bill.GetButtonText("Add") = "新增单据" Then
                    m_Trans.m_Bill.ReNameButton("Add", "新增单据")
                    m_Trans.m_Bill.ReNameButton("Edit", "修改单据")
                    m_Trans.m_Bill.ReNameButton("Delete", "删除单据")
                End If
        End Select
    End Sub
End Class
