' Presents a form where the user picks a source template from a tree, sees that template's column
' definitions in the grid DG, ticks the columns to use, and saves them as the template numbered
' m_TempID. Load builds the tree's fixed branches and the grid's header. Each selection loads
' child nodes on demand and shows columns only for leaf nodes. Save replaces every BsTemplate row
' of m_TempID with copies of the ticked source rows.
Imports System.Windows.Forms
Imports Pelbenor.PingTai.RalteZa
Imports Pelbenor.PingTai.GalriFen
Public Class frmImportTemplate
    ''' <summary>
    ''' Target template type: saved rows get this as FType, and all existing rows with it are
    ''' deleted first.
    ''' </summary>
    Public m_TempID As Integer

    Private Sub Run()
        Try

            Dim FatherNode As TreeNode
            Dim Node As TreeNode
            ' The root gets no Tag, so Val on it gives 0 and selecting it clears the grid.
            FatherNode = TV.Nodes.Add("自定义工具")
            Node = FatherNode.Nodes.Add("树型单表")
            Node.Tag = "-1"
            Node = FatherNode.Nodes.Add("单表")
            Node.Tag = -2
            FatherNode.Expand()

            ' Each Col(n) line right after an Add sets SelItemCls on the entry just added, so the
            ' Add order fixes the index.
            Dim Col As Collection
            Col = New Collection
            Col.Add(PackageHeadText("HeadText", "名称", True, 1, True, Nothing, 4, 1, ""))
            Col(1)("SelItemCls") = ""
            Col.Add(PackageHeadText("FUseRpt", "使用", False, 5, True, Nothing, 4, 1, ""))
            Col(2)("SelItemCls") = ""
            Col.Add(PackageHeadText("ColType", "列类型", False, 1, True, Nothing, 4, 1, ""))
            Col(3)("SelItemCls") = ""
            Col.Add(PackageHeadText("MapName", "列名", True, 1, False, Nothing, 4, 1, ""))
            Col(4)("SelItemCls") = ""
            Col.Add(PackageHeadText("FID", "内码", False, 1, False, Nothing, 4, 1, ""))
            Col(5)("SelItemCls") = ""
            ' The header collection must be assigned before InitRun builds the grid from it.
            DG.m_HeadCol = Col
            DG.InitRun()
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub


    Private Sub frmImportTemplate_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Call Run()
    End Sub

    Private Sub TreeViewAfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs)
        Dim Str As String
        Try
            ' A zero tag means no template type, so there is nothing to list.
            If Val(e.Node.Tag) = 0 Then
                DG.m_DataTable = Nothing
                Exit Sub
            End If
            Dim DS As DataSet
            ' Checked marks that a node's children were already loaded, so the query and
            ' AddTreeNode run only on the first selection.
            If e.Node.Checked = False Then
                e.Node.Checked = True
                Str = "select FID, fid FNo,FDescription FName,ftype FParentid from bstransaction where  fid>0 and ftype=" & Val(e.Node.Tag) & " order by fid"
                DS = GetDataSet(Str, "DefaultTable")
                Call AddTreeNode(DS.Tables(0), TV.SelectedNode, 0)
                TV.SelectedNode.Expand()
            End If
            ' Only nodes without children show columns. A branch that loaded children clears the
            ' grid instead.
            If e.Node.Nodes.Count = 0 Then
                Str = "select * from bstemplate where ftype=" & Val(e.Node.Tag) & " and fpage=0 and fedittype=0 order by findex, FID"
                DS = GetDataSet(Str, "DefaultTable")
                DG.m_DataTable = DS.Tables(0)
            Else
                DG.m_DataTable = Nothing
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
            ' Marking the node as loaded after a failure stops later selections from querying it
            ' again.
            e.Node.Checked = True
        End Try
    End Sub

    Private Sub TV_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TV.AfterSelect
        TreeViewAfterSelect(sender, e)
    End Sub


    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Try
            ' Save reports its own errors, so this catch has nothing left to handle.
            Call Save()
        Catch ex As Exception

        End Try
    End Sub
    Private Sub Save()
        Try
            Dim str, str1, SrcStr As String
            Dim i As Integer
            str = ""
            str1 = ""
            SrcStr = ""
            ' Builds an SQL IN list from the FID of each row whose FUseRpt cell is 1. For example,
            ' ticked FIDs 7 and 12 give "(7,12)".
            For i = 0 To DG.RowCount - 1
                If CDbl(DG.GetGridCellValue(i, "FUseRpt")) = 1 Then
                    If str <> "" Then
                        str = str & "," & Val(DG.GetGridCellValue(i, "FID"))
                    Else
                        str = "(" & Val(DG.GetGridCellValue(i, "FID"))
                    End If
                End If
            Next
            If str = "" Then
                ShowMsgBox("必须至少选择一列", MsgBoxStyle.OkOnly)
                Exit Sub
            End If
            str = str & ")"
            ' Deletes, then inserts copies of the chosen rows with FType set to m_TempID and FPage
            ' set to 0, sent together in one batch.
            str1 = "delete from BsTemplate where ftype=" & m_TempID & vbNewLine
            str1 = str1 & "insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,FReadOnly,ColType,Visible,DValue,FDec,NeedSave,SelFieldName,SelItemCls,FEditType,FIsSum,FAction,FNo,FParentID,FMustInput,CtlTop,CtlLeft,CtlHeight,CtlWidth,LabelTop,LabelLeft,LabelHeight,LabelWidth,FMutiLine,FIsFilter,FVisibleEdit,FDispName,SelParentID)" & vbNewLine
            str1 = str1 & "select " & m_TempID & ",0,FIndex,MapName,HeadText,FReadOnly,ColType,Visible,DValue,FDec,NeedSave,SelFieldName,SelItemCls,FEditType,FIsSum,FAction,FNo,FParentID,FMustInput,CtlTop,CtlLeft,CtlHeight,CtlWidth,LabelTop,LabelLeft,LabelHeight,LabelWidth,FMutiLine,FIsFilter,FVisibleEdit,FDispName,SelParentID" & vbNewLine
            str1 = str1 & "from BsTemplate where fid in " & vbNewLine & str & vbNewLine
            ExecNoReturn(str1)
            ShowMsgBox("保存成功", MsgBoxStyle.OkOnly)
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' Closes without saving. Nothing is written unless Save has run.
        Me.Close()
    End Sub

End Class
