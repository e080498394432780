' Lets the user map each field of a destination bill type to a field of a source bill type, saves
' that mapping to BsSelBillData, and builds a SELECT that reads source rows under the destination
' field names. Load reads the destination template fields left-joined with any saved mapping and
' hands them to DG. F7 or a double-click in FHSourText calls SelectBill to pick a source field.
' Save replaces the stored mapping and leaves the generated query in m_Sql. The caller sets
' m_FDestType, m_FSourType and m_SourBillName before the form loads, and reads m_Sql after it
' closes.
Imports Pelbenor.PingTai.PelbeNorEnum
Imports Pelbenor.PingTai.ElsaNix
Imports Pelbenor.PingTai.RalteZa
Imports System.Math
Public Class SelItemData
    ''' <summary>
    ''' Destination bill type id, used in the mapping query and in the delete done by Save.
    ''' </summary>
    Public m_FDestType As Integer
    Public m_FSourType As Integer
    ''' <summary>
    ''' Set true after each picker call and cleared on every Timer1 tick; while it is true,
    ''' SelectBill only cancels the key or click.
    ''' </summary>
    Private m_F3Selecting As Boolean
    ''' <summary>
    ''' Filled only by a successful Save; it is left unchanged if Save throws.
    ''' </summary>
    Public m_Sql As String '运行的SQL语句
    Public m_SourBillName As String  '源单名称
    ''' <summary>
    ''' Source field list from PackageHeadTextEx; CreateSql checks derived ID field names against
    ''' it.
    ''' </summary>
    Dim m_colSour As Microsoft.VisualBasic.Collection
    Dim m_colDest As Microsoft.VisualBasic.Collection
    ''' <summary>
    ''' Only the first row's FType is read, to decide whether CreateSql emits FEIndex.
    ''' </summary>
    Dim m_SourBilltransactionDt As DataTable
    Private Sub SelItemData_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Dim strSql As String
            m_SourBilltransactionDt = GetBsTransaction(m_FSourType).Tables(0)
            DG.m_TempID = -112
            DG.m_FPage = 0
            DG.m_TableName = "BsSelBillData"
            DG.InitRun()

            'Fdest是给DataSource绑定
            strSql = "select 0 FInDb,b.fpage FHPage,b.HeadText FHDestText,b.mapname FHDestField,b.coltype FHColType,a.FHSourText,a.FHSourField,a.FHSourColType,b.ftype FHDestType,b.SelItemCls FDestSelItemCls,a.FSourSelItemCls," & m_FSourType & " FHSourType,a.FID,a.FBiller,a.FParentID" & vbCrLf
            '用bstemplate表的来控制显示，确保只表示单据本身的意思，不出现nvarchar 格式备注所对应的字段。
            '因为这些字段只在填写源单的时候起作用。
            '而实现的时候在处理函数中另行处理。
            strSql = strSql & "from bstemplate b left join BsSelBillData a on b.ftype=a.FHDestType and b.mapname=a.FHDestField  and a.FHSourType=" & m_FSourType & "  " & _
            "WHERE 1=1 and visible=1 and fedittype=0 and b.ftype=" & m_FDestType & " and coltype<>8 order by fpage"

            ' One row per visible destination template field with fedittype 0 and coltype other
            ' than 8, ordered by page; the left join keeps unmapped fields, with empty source
            ' columns.
            Dim DsCardData As DataSet = GetDataSet(strSql, "DefaultTable")
            DG.m_DataTable = DsCardData.Tables(0)
            ' Ticks from here on keep resetting m_F3Selecting.
            Timer1.Start()
            m_colSour = PackageHeadTextEx(m_FSourType)
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try

    End Sub

    Private Sub DG_AEvDGCellValidatedEnd(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs, ByRef bCancel As Boolean) Handles DG.AEvDGCellValidatedEnd
        ' Emptying the source text also clears the source field and type, so CreateSql skips that
        ' row.
        If DG.Columns.Item(e.ColumnIndex).Name = "FHSourText" Then
            If DG.GetGridCellValue(e.RowIndex, "FHSourText") = "" Then
                DG.SetGridCurrentRowCellText("FHSourText", "")
                DG.SetGridCurrentRowCellText("FHSourField", "")
                DG.SetGridCurrentRowCellText("FHSourColType", "")
            End If
        End If
    End Sub
    Private Sub DG_AEvDGTextBoxKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs, ByRef bCancel As Boolean) Handles DG.AEvDGTextBoxKeyDown
        If e.KeyCode = Keys.F7 Then
            SelectBill(sender, bCancel)
        End If
    End Sub

    ''' <summary>
    ''' bCancel becomes true whenever the current column is FHSourText, even when the selection
    ''' itself is skipped.
    ''' </summary>
    Private Sub SelectBill(ByVal sender As Object, ByRef bCancel As Boolean)
        '如果是列头，则取消掉以汉字启动副处理函数
        If DG.Columns.Item(DG.CurrentCell.ColumnIndex).Name = "FHSourText" Then
            bCancel = True
        End If
        If DG.Columns.Item(DG.CurrentCell.ColumnIndex).Name = "FHSourText" And Not m_F3Selecting Then
            Dim dr As DataRow
            Dim strSql As String

            Dim colList As New Microsoft.VisualBasic.Collection
            colList.Add(PackageHeadText("HeadText", "名称", True, 1, True, Nothing, 4, 1, ""))
            colList.Add(PackageHeadText("MapName", "字段", True, 1, False, Nothing, 4, 1, ""))
            colList.Add(PackageHeadText("ColType", "列类型", True, 2, False, 0, 4, 1, ""))
            colList.Add(PackageHeadText("FDec", "小数", True, 2, False, 0, 4, 1, ""))
            colList.Add(PackageHeadText("Visible", "可见", True, 2, False, 0, 4, 1, ""))
            colList.Add(PackageHeadText("FReadOnly", "只读", True, 2, False, 0, 4, 1, ""))

            ' Val gives 0 for an empty cell, so a missing type falls to the last branch and offers
            ' every field on the page.
            Dim coltype As Integer = CInt(Val(DG.GetGridCurrentRowCellValue("FHColType")))
            Dim page As Integer = CInt(Val(DG.GetGridCurrentRowCellValue("FHPage")))

            ' Example: a destination field of coltype 4 offers source fields on the same page with
            ' coltype 5, 7, 2 or 4; coltype 6 offers only coltype 6.
            If coltype = 5 Or coltype = 7 Or coltype = 2 Or coltype = 4 Then
                strSql = "select * FROM Bstemplate where ftype=" & m_FSourType & _
                        "  and fpage=" & page & " and coltype in (5,7,2,4)"
            ElseIf coltype = 6 Then
                strSql = "select * FROM Bstemplate where ftype=" & m_FSourType & _
                        "  and fpage=" & page & " and coltype =6"
            Else
                strSql = "select * FROM Bstemplate where ftype=" & m_FSourType & _
                        "  and fpage=" & page
            End If
            ' Returns the chosen template row, or Nothing when no row is picked.
            dr = ClsSelectItem.SelectItem(colList, strSql, "", 1)

            ' Set after the picker returns, so a second trigger before the next Timer1 tick does
            ' nothing.
            m_F3Selecting = True

            '选完后的处理
            If dr Is Nothing Then
                sender.text = ""

                DG.SetGridCurrentRowCellText("FHSourColType", "")
                DG.SetGridCurrentRowCellText("FHSourField", "")
                DG.SetGridCurrentRowCellText("FHSourText", "")
                DG.SetGridCurrentRowCellText("FSourSelItemCls", "")
            Else
                sender.text = dr("HeadText")
                DG.SetGridCurrentRowCellText("FHSourText", dr("HeadText"))
                DG.SetGridCurrentRowCellText("FHSourField", dr("MapName"))
                DG.SetGridCurrentRowCellText("FHSourColType", dr("ColType"))
                DG.SetGridCurrentRowCellText("FSourSelItemCls", dr("SelItemCls"))
            End If

        End If
    End Sub
    Private Sub TB_ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles TB.ButtonClick
        ' Dispatch is by button caption: "退出" closes without saving and "确定" saves.
        Select Case e.Button.Text
            Case "退出"
                Me.Close()
            Case "确定"
                Save()
        End Select

    End Sub
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        m_F3Selecting = False
    End Sub
    ''' <summary>
    ''' The delete and the inserts run as one batch, so the saved pairs fully replace earlier ones;
    ''' on an exception the form stays open.
    ''' </summary>
    Private Sub Save()
        Try

            Dim strSql As String

            strSql = "delete from BsSelBillData where FHDestType=" & m_FDestType & " and FHSourType=" & m_FSourType & vbCrLf
            strSql = strSql & DG.GetInsertUpdateSQL
            ExecNoReturn(strSql)
            ' Built from the values in DG after the save.
            m_Sql = CreateSql()
            Me.Close()
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    ''' <summary>
    ''' Example: a row with FHSourField FCust, FHDestField FClient and FDestSelItemCls 3 gives
    ''' "select a.[FCust] [FClient], a.[FCust_FCustID] [FClient_FClientID]" if m_colSour has
    ''' FCust_FCustID; otherwise the second item is "a.FID [FClient_FClientID]". Source-tracking
    ''' columns follow, and the list wraps the template query as "from (...) a where 1=1".
    ''' </summary>
    Private Function CreateSql() As String
        Try
            Dim strSql As String
            Dim colGridValue As Microsoft.VisualBasic.Collection
            Dim i As Integer
            Dim strFDestField = ""
            Dim FDestField As String
            colGridValue = DG.GetAllGridData
            If colGridValue Is Nothing Then Return ""
            If colGridValue.Count = 0 Then Return ""

            strSql = GetSelectSQLByTemplateIDEx(m_FSourType, 0, Nothing) '不查字段是日期型的值
            If strSql = "" Then
                Return ""
            End If
            For i = 1 To colGridValue.Count
                ' Only rows with both a source and a destination field add output columns.
                If colGridValue(i)("FHSourField") <> "" And colGridValue(i)("FHDestField") <> "" Then
                    If strFDestField = "" Then
                        strFDestField = "select a." & QuoteName(CStr(colGridValue(i)("FHSourField"))) & " " & QuoteName(CStr(colGridValue(i)("FHDestField")))
                    Else
                        strFDestField = strFDestField & ", a." & QuoteName(CStr(colGridValue(i)("FHSourField"))) & " " & QuoteName(CStr(colGridValue(i)("FHDestField")))
                    End If
                    '是引用基础表
                    If Val(colGridValue(i)("FDestSelItemCls")) > 0 Then
                        FDestField = colGridValue(i)("FHSourField") & "_" & colGridValue(i)("FHSourField") & "ID"
                        If GetCtlIndex(m_colSour, FDestField) <> -1 Then

                            strFDestField = strFDestField & ", a." & QuoteName(FDestField) & " " & QuoteName(CStr(colGridValue(i)("FHDestField")) & "_" & CStr(colGridValue(i)("FHDestField")) & "ID")
                        Else
                            strFDestField = strFDestField & ", a.FID " & QuoteName(CStr(colGridValue(i)("FHDestField")) & "_" & CStr(colGridValue(i)("FHDestField")) & "ID")
                        End If
                    End If
                End If

            Next
            ' No mapped row means no query.
            If strFDestField = "" Then Return ""
            ' For FType -4 or -3 the source row index is also carried as FESourIndex.
            If m_SourBilltransactionDt.Rows(0)("FType") = -4 Or m_SourBilltransactionDt.Rows(0)("FType") = -3 Then
                ' FID and FNo are each output under both the FE and FH aliases, and the bill name
                ' is quoted by doubling single quotes.
                strFDestField = strFDestField & ",a.FID FESourID,a.FID FHSourID,a.FEIndex FESourIndex,a.FNo FESourNo,a.FNo FHSourNo,'" & Replace(m_SourBillName, "'", "''") & "' FESourTypeName," & m_FSourType & " FESourTypeName_FESourTypeID ," & "'" & Replace(m_SourBillName, "'", "''") & "' FHSourTypeName," & m_FSourType & " FHSourTypeName_FHSourTypeID "
            Else
                strFDestField = strFDestField & ",a.FID FESourID,a.FID FHSourID,a.FNo FESourNo,a.FNo FHSourNo,'" & Replace(m_SourBillName, "'", "''") & "' FESourTypeName," & m_FSourType & " FESourTypeName_FESourTypeID ," & "'" & Replace(m_SourBillName, "'", "''") & "' FHSourTypeName," & m_FSourType & " FHSourTypeName_FHSourTypeID "
            End If

            strSql = strFDestField & vbCrLf & " from (" & strSql & ") a where 1=1 "
            Return strSql
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Function

    ''' <summary>
    ''' Brackets the name and doubles any closing bracket, so a]b becomes [a]]b].
    ''' </summary>
    Private Function QuoteName(ByVal name As String) As String
        Return "[" & Replace(name, "]", "]]") & "]"
    End Function

    ''' <summary>
    ''' bCancel is set first and then passed to SelectBill.
    ''' </summary>
    Private Sub DG_AEvDGTextDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean) Handles DG.AEvDGTextDoubleClick
        bCancel = True
        SelectBill(sender, bCancel)
    End Sub
End Class
