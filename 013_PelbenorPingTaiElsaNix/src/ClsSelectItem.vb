' Opens selection dialogs and returns what the user picked, as a DataRow, a Collection of rows, a
' name string or a form. Most overloads build a column header collection plus SQL, or a Hashtable
' of settings (HeadCol, BsTransactionDs, BsTemplateDs, FSettingName, Filter, SelParentID), and
' hand it to ClsPub. The others create frmSelectItem, MutiGroupSelect or ItemSelect directly, set
' their public fields, show them and then read result fields back. The success flag comes back
' through the ByRef FSelected/Selected argument. Where a Try block catches an exception, the text
' is shown in a message box and the function returns Nothing.
Imports Pelbenor.PingTai.PelbeNorDataView
Imports Pelbenor.PingTai.BaseFunction
Imports Pelbenor.PingTai.PelbeNorPublicEnum

Public Class ClsSelectItem

    ''' <summary>
    ''' 根据SQL语句选择记录,可以是选择一条或者多条，还支持分页选择，现在分页选择只支持SqlServer。选择的窗体根据配置文件自动处理。
    ''' </summary>
    ''' <param name="Headcol">传入的Headcol，整个数据窗体的所有字段属性</param>
    ''' <param name="SQL">需要取数据的SQL语句</param>
    ''' <param name="SelSetting">传入的窗体的自定义部分名称，用于运行时改变窗体字段为自定义字段，可以</param>
    ''' <param name="FSelected">1:表示选择成功，选择失败或者点击取消都不成功</param>
    ''' <returns>DataRow表示字段记录</returns>
    Public Shared Function SelectItem(ByVal Headcol As Microsoft.VisualBasic.Collection, ByVal SQL As String, Optional ByVal SelSetting As String = "", Optional ByRef FSelected As Integer = 1) As System.Data.DataRow
        Dim Cpub As New ClsPub()
        ' The ClsPub SQL overload takes FSelected before SelSetting, so the arguments are
        ' reordered here.
        SelectItem = Cpub.SelectItem(Headcol, SQL, FSelected, SelSetting)
    End Function

    ''' <summary>
    ''' 根据传入的Dataset选择记录，可以是选择一条或者多条。选择的窗体根据配置文件自动处理。
    ''' </summary>
    ''' <param name="Headcol">传入的Headcol，整个数据窗体的所有字段属性</param>
    ''' <param name="Ds">需要取数据的Dataset</param>
    ''' <param name="SelSetting">传入的窗体的自定义部分名称，用于运行时改变窗体字段为自定义字段，可以</param>
    ''' <param name="FSelected">1:表示选择成功，选择失败或者点击取消都不成功</param>
    Public Shared Function SelectItem(ByVal Headcol As Microsoft.VisualBasic.Collection, ByVal Ds As DataSet, Optional ByVal SelSetting As String = "", Optional ByRef FSelected As Integer = 1) As DataRow
        Dim Cpub As New ClsPub()
        ' The ClsPub DataSet overload takes SelSetting before FSelected, the reverse of the SQL
        ' overload above.
        SelectItem = Cpub.SelectItem(Headcol, Ds, SelSetting, FSelected)
    End Function

#Region "select"
    ''' <summary>
    ''' 选择编号和名称字段，返回所选择的记录字段
    ''' </summary>
    ''' <param name="FType">传入要选择的类型</param>
    ''' <param name="SelSetting">不用管这个参数，内部使用</param>
    ''' <param name="FSelected">返回参数，是否选择成功，1:选择成功，0:选择失败</param>
    ''' <returns>所选行的DataRow</returns>
    Public Shared Function SelectItem(ByVal FType As Long, Optional ByVal SelSetting As String = "", Optional ByRef FSelected As Integer = 1) As DataRow
        Dim Cpub As New ClsPub()
        Dim Headcol As New Microsoft.VisualBasic.Collection
        Dim SQL As String
        ' Every bssubmessage and tgroup picker in this class shows the same two columns, FNo and
        ' FName.
        Headcol.Add(PackageHeadText("FNo", "编号", True), )
        Headcol.Add(PackageHeadText("FName", "名称", True), )
        ' FType is a Long, so it is concatenated as plain digits. For example, FType=3 gives
        ' "select * from bssubmessage where fparentid=3 order by FNo".
        SQL = "select * from bssubmessage where fparentid=" & FType & " order by FNo"
        SelectItem = Cpub.SelectItem(Headcol, SQL, FSelected, SelSetting)
    End Function

    ''' <summary>
    ''' Multi-select over a caller-supplied DataSet. ShowDialog blocks until the form closes; m_OK
    ''' is then mapped to 1 or 0 and the collection of chosen rows is returned.
    ''' </summary>
    Public Shared Function SelectItemMutiSelect(ByVal Headcol As Microsoft.VisualBasic.Collection, ByVal Ds As DataSet, _
                                                ByVal SelSetting As String, ByRef FSelected As Integer, Optional ByVal Ht As System.Collections.Hashtable = Nothing) As Microsoft.VisualBasic.Collection
        Try
            Dim SelectItem As New frmSelectItem
            SelectItem.m_HeadCol = Headcol
            SelectItem.m_Ds = Ds
            SelectItem.m_FSettingName = SelSetting
            SelectItem.m_MutiSelect = 1
            SelectItem.ShowDialog()
            FSelected = IIf(SelectItem.m_OK, 1, 0)
            Dim SelDataCol As Microsoft.VisualBasic.Collection = SelectItem.m_SelDataCol
            ' m_SelDataCol is copied into a local before Dispose, so the collection is still
            ' returned after the form is released.
            SelectItem.Dispose()
            Return SelDataCol
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Function

    ''' <summary>
    ''' Same multi-select dialog, but the form works from a template id instead of a supplied
    ''' DataSet.
    ''' </summary>
    Public Shared Function SelectItemMutiSelect(ByVal m_TempID As Integer, ByVal SelSetting As String, ByRef FSelected As Integer, Optional ByVal Ht As System.Collections.Hashtable = Nothing) As Microsoft.VisualBasic.Collection
        Try
            Dim SelectItem As New frmSelectItem
            SelectItem.m_TempID = m_TempID
            SelectItem.m_FSettingName = SelSetting
            SelectItem.m_MutiSelect = 1
            If Ht IsNot Nothing Then
                ' Only the "LockSelect" key is tested. The field-name and value keys are then read
                ' unchecked, and a missing Hashtable key yields Nothing.
                If Ht.Contains("LockSelect") Then
                    SelectItem.m_LockSelect = Ht("LockSelect")
                    SelectItem.m_LockSelectFieldName = Ht("LockSelectFieldName")
                    SelectItem.m_LockSelectValue = Ht("LockSelectValue")
                End If
            End If
            SelectItem.ShowDialog()
            FSelected = IIf(SelectItem.m_OK, 1, 0)
            Dim SelDataCol As Microsoft.VisualBasic.Collection = SelectItem.m_SelDataCol
            SelectItem.Dispose()
            Return SelDataCol
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Same query as the FType overload above, but FSelected is the second parameter, so callers
    ''' can pass it by position. SelItemTreeViewList uses this one for template id -105.
    ''' </summary>
    Public Shared Function SelectItem(ByVal FType As Long, ByRef FSelected As Integer, Optional ByVal SelSetting As String = "") As DataRow
        Dim Cpub As New ClsPub()
        Dim Headcol As New Microsoft.VisualBasic.Collection
        Dim SQL As String
        Headcol.Add(PackageHeadText("FNo", "编号", True), )
        Headcol.Add(PackageHeadText("FName", "名称", True), )
        SQL = "select * from bssubmessage where fparentid=" & FType & " order by FNo"
        SelectItem = Cpub.SelectItem(Headcol, SQL, FSelected, SelSetting)
    End Function

    ''' <summary>
    ''' 已经不再使用，请使用FunctionEx的模块
    ''' </summary>
    Public Shared Function SelectItemReturnName(ByVal FType As Long, ByVal FField As String, Optional ByVal SelSetting As String = "") As String
        Dim Cpub As New ClsPub()
        Dim Headcol As New Microsoft.VisualBasic.Collection
        ' The dialog outcome goes into a local that is discarded. Callers see only a name or "".
        Dim FSelected As Integer
        Dim SQL As String
        Headcol.Add(PackageHeadText("FNo", "编号", True), )
        Headcol.Add(PackageHeadText("FName", "名称", True), )
        ' Filters bssubmessage by ftype, whereas the two SelectItem(FType) overloads filter by
        ' fparentid.
        SQL = "select * from bssubmessage where ftype=" & FType & " order by FNo"
        Dim tempRow As DataRow = Cpub.SelectItem(Headcol, SQL, FSelected, SelSetting)
        ' A Nothing row (nothing chosen) gives "". Otherwise the FField column of the chosen row
        ' is converted to String on assignment.
        If tempRow Is Nothing Then
            Return ""
        Else
            SelectItemReturnName = tempRow.Item(FField)
        End If
    End Function

    Public Shared Function SelectTGroup(ByVal FType As Long, Optional ByVal SelSetting As String = "") As DataRow
        Dim Cpub As New ClsPub()
        Dim Headcol As New Microsoft.VisualBasic.Collection
        Dim FSelected As Integer
        Dim SQL As String
        Headcol.Add(PackageHeadText("FNo", "编号", True), )
        Headcol.Add(PackageHeadText("FName", "名称", True), )
        ' Same pattern as the bssubmessage pickers, against the tgroup table filtered by ftype.
        SQL = "select * from tgroup where ftype=" & FType & " order by FNo"
        SelectTGroup = Cpub.SelectItem(Headcol, SQL, FSelected, SelSetting)
    End Function

    Public Shared Function SelectTGroupName(ByVal FType As Long, ByVal FFiled As String, Optional ByVal SelSetting As String = "") As String
        Dim Cpub As New ClsPub()
        Dim Headcol As New Microsoft.VisualBasic.Collection
        Dim FSelected As Integer
        Dim SQL As String
        Headcol.Add(PackageHeadText("FNo", "编号", True), )
        Headcol.Add(PackageHeadText("FName", "名称", True), )
        SQL = "select * from tgroup where ftype=" & FType & " order by FNo"
        Dim tempRow As DataRow = Cpub.SelectItem(Headcol, SQL, FSelected, SelSetting)
        ' As in SelectItemReturnName, no selection returns "" and a selection returns the FFiled
        ' column as a string.
        If tempRow Is Nothing Then
            Return ""
        Else
            SelectTGroupName = tempRow.Item(FFiled)
        End If
    End Function

    ''' <summary>
    ''' Group multi-select by template id. Selected is copied straight from the form's m_Selected
    ''' after the modal dialog closes.
    ''' </summary>
    Public Shared Function MutiSelectTGroup(ByVal FTempID As Long, ByRef Selected As Integer, Optional ByVal Ht As System.Collections.Hashtable = Nothing) As Microsoft.VisualBasic.Collection
        Try
            Dim SelectGroup As New MutiGroupSelect
            SelectGroup.m_TempID = FTempID
            SelectGroup.ShowDialog()
            Selected = SelectGroup.m_Selected
            Return SelectGroup.m_DataCol
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Function

    Public Shared Function SelectItem(ByVal FKey As String, Optional ByVal Filter As String = "", Optional ByVal SelSetting As String = "") As System.Data.DataRow
        ' An empty key returns Nothing at once, without creating ClsPub or showing anything.
        If FKey = "" Then Exit Function
        Dim Cpub As New ClsPub()
        SelectItem = Cpub.SelectItem(FKey, Filter, SelSetting)
    End Function

    Public Shared Function SelectItemNoForm(ByVal FKey As String, Optional ByVal Filter As String = "", Optional ByVal SelSetting As String = "", Optional ByVal SelParentID As Integer = 0) As System.Data.DataRow
        If FKey = "" Then Exit Function
        Dim Cpub As New ClsPub()
        ' Same empty-key guard as SelectItem(FKey). The parent id is passed through to
        ' ClsPub.SelectItemNotShowForm.
        SelectItemNoForm = Cpub.SelectItemNotShowForm(FKey, Filter, SelSetting, SelParentID)
    End Function

    Public Shared Function SelectItemReturnName(ByVal FKey As String, Optional ByVal Filter As String = "", Optional ByVal SelSetting As String = "") As String
        Dim Cpub As New ClsPub()
        ' Unlike the two FKey overloads above, there is no empty-key check here, so "" reaches
        ' ClsPub.
        SelectItemReturnName = Cpub.SelectItemReturnName(FKey, Filter, SelSetting)
    End Function

    Public Shared Function SelectBill(ByVal FKey As String, Optional ByVal Ht As System.Collections.Hashtable = Nothing) As Microsoft.VisualBasic.Collection
        Dim Cpub As ClsPub
        Try
            Cpub = New ClsPub
            SelectBill = Cpub.SelectBill(FKey, Ht)
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
            ' Nothing is assigned explicitly here, so a failed call yields Nothing.
            SelectBill = Nothing
        End Try
    End Function

    Public Shared Function SelItemTreeViewList(ByVal Ht As System.Collections.Hashtable, ByRef Selected As Integer, Optional ByVal FIniFileName As String = "") As DataRow
        Try
            Dim Cpub As New ClsPub()
            ' A missing Hashtable is replaced by an empty one, so the FSettingName assignment
            ' below cannot fail.
            If Ht Is Nothing Then Ht = New System.Collections.Hashtable
            ' FSettingName is always overwritten with FIniFileName, even if the caller had set it
            ' in Ht.
            Ht("FSettingName") = FIniFileName
            SelItemTreeViewList = Cpub.SelItemTreeViewList(Ht, Selected)
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Function

    Public Shared Function SelItemTreeViewList(ByVal HeadCol As Microsoft.VisualBasic.Collection, ByVal Ds As DataSet, ByRef Selected As Integer, Optional ByVal FIniFileName As String = "") As DataRow
        Try
            Dim Cpub As New ClsPub()
            Dim Ht As New System.Collections.Hashtable
            ' The caller's column set and data go under the "Ds" and "HeadCol" keys that
            ' ClsPub.SelItemTreeViewList reads.
            Ht("Ds") = Ds
            Ht("HeadCol") = HeadCol
            Ht("FSettingName") = FIniFileName
            SelItemTreeViewList = Cpub.SelItemTreeViewList(Ht, Selected)
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Function

    ''' <summary>
    ''' 返回的是DataRow,如果定义了Ht("OpType")=True,则返回的对象是DataGridViewRow
    ''' </summary>
    Public Shared Function SelItemTreeViewList(ByVal FTempID As Integer, ByVal FFilter As String, ByRef Selected As Integer, Optional ByVal FIniFileName As String = "", _
                                               Optional ByVal SelParentID As Integer = 0) As DataRow
        Try
            Dim Cpub As New ClsPub()
            Dim Ht As New System.Collections.Hashtable
            Dim FilterCol As New Microsoft.VisualBasic.Collection
            'ItemTreeView中使用此参数，可以选择下级单位等
            If FTempID = -105 Then
                Return SelectItem(SelParentID, Selected, "")
            End If
            Dim FTemplateID As Short
            ' A result of -1 means the template is not in g_SelectedTemplateCol, so both DataSets
            ' are loaded through BaseFunction. Any other value is the index of the entry whose
            ' "BsTransaction" and "BsTemplate" DataSets are reused.
            FTemplateID = PublicFunction.GetBufferTemplate(FTempID)
            If FTemplateID = -1 Then
                Ht("BsTransactionDs") = BaseFunction.GetBsTransaction(FTempID)
                Ht("BsTemplateDs") = BaseFunction.GetBsTemplate(FTempID)
            Else
                Ht("BsTransactionDs") = PelbeNorEnum.g_SelectedTemplateCol.Item(FTemplateID)("BsTransaction")
                Ht("BsTemplateDs") = PelbeNorEnum.g_SelectedTemplateCol.Item(FTemplateID)("BsTemplate")
            End If
            ' HeadCol is derived from the template DataSet, so it must be built after the branch
            ' above has filled BsTemplateDs.
            Ht("HeadCol") = PackageHeadTextEx(CType(Ht("BsTemplateDs"), DataSet))
            Ht("FSettingName") = FIniFileName
            Ht("SelParentID") = SelParentID
            If FFilter <> "" Then
                ' FFilter is passed unchanged as the operand of an "in" condition on FNo. When
                ' FFilter is empty, no Filter key is added.
                FilterCol.Add(PackageFilter("编号", "in", FFilter, "FNo", ColumnType.Text, "", 0, ""))
                Ht("Filter") = FilterCol
            End If
            ' On an exception, the message box is shown and the DataRow result is Nothing.
            SelItemTreeViewList = Cpub.SelItemTreeViewList(Ht, Selected)
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Function

    ''' <summary>
    ''' 如果Ht("OpType")=True,则返回的对象DataGridViewRow
    ''' </summary>
    Public Shared Function SelItemTreeViewList(ByVal HeadCol As Microsoft.VisualBasic.Collection, ByVal BsTransactionDs As System.Data.DataSet, ByVal BsTemplateDs As System.Data.DataSet, _
                                                       ByVal FFilter As String, ByRef Selected As Integer, Optional ByVal FIniFileName As String = "") As DataRow
        Try
            Dim Cpub As New ClsPub()
            Dim Ht As New System.Collections.Hashtable
            Dim FilterCol As New Microsoft.VisualBasic.Collection
            ' The caller supplies both DataSets, so no template lookup happens. SelParentID is not
            ' set in this overload.
            Ht("BsTransactionDs") = BsTransactionDs
            Ht("BsTemplateDs") = BsTemplateDs
            Ht("HeadCol") = HeadCol
            Ht("FSettingName") = FIniFileName
            If FFilter <> "" Then
                FilterCol.Add(PackageFilter("编号", "in", FFilter, "FNo", ColumnType.Text, "", 0, ""))
                Ht("Filter") = FilterCol
            End If
            SelItemTreeViewList = Cpub.SelItemTreeViewList(Ht, Selected)
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Function

#Region "根据拼音进行的选择"
    ''' <summary>
    ''' No return type is declared, so this returns Object: the ItemSelect form itself, shown
    ''' modeless and top-most. The caller reads its result later.
    ''' </summary>
    Public Shared Function SelectItemByPinYin(ByVal Ht As System.Collections.Hashtable)
        Try
            Dim ItemSelect As New ItemSelect
            ItemSelect.m_Ht = Ht
            ItemSelect.m_TopMost = True
            If Ht.Contains("TempID") Then
                ItemSelect.m_HeadCol = PackageHeadTextEx(Ht("TempID"))
                ' The branch filter is added only when branch accounting is on, a branch id is set
                ' and the header has a FHBranch_FHBranchID column. For example, g_BranchID=7 gives
                ' " and a.FHBranchID in (select fhbarnchid from PelbeNorBranch where fhpbranchid=7
                ' )".
                If g_BranchAccount And g_BranchID <> 0 Then
                    If GetCtlIndex(ItemSelect.m_HeadCol, "FHBranch_FHBranchID") <> -1 Then
                        Ht("FilterSQL") = " and a.FHBranchID in (select fhbarnchid from PelbeNorBranch where fhpbranchid=" & g_BranchID & " )"
                    End If
                End If
                ' FilterSQL must already be in Ht here, because Ht is passed to
                ' GetSelectSQLByTemplateIDEx.
                ItemSelect.m_SQL = GetSelectSQLByTemplateIDEx(Ht("TempID"),, Ht)
            End If
            ' Without a "TempID" key, the form is shown with neither m_HeadCol nor m_SQL set here.
            ItemSelect.Show()
            Return ItemSelect
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Function

    ''' <summary>
    ''' Modal counterpart of SelectItemByPinYin. It returns the chosen DataRow, and Selected comes
    ''' from the form after it closes.
    ''' </summary>
    Public Shared Function SelectItemByPinYinEx(ByVal Ht As System.Collections.Hashtable, _
                                              ByRef Selected As Integer, Optional ByVal FIniFileName As String = "") As DataRow
        Try
            Dim ItemSelect As New ItemSelect
            Dim FSQL As String
            ItemSelect.m_Ht = Ht
            ItemSelect.m_TopMost = False
            If Ht.Contains("TempID") Then
                Dim FTemplateID As Short
                ' -1 means the template is not in g_SelectedTemplateCol, so the header is built
                ' from the template id. Otherwise the stored DataSets are written into the
                ' caller's Hashtable and the header is built from them.
                FTemplateID = PublicFunction.GetBufferTemplate(Ht("TempID"))
                If FTemplateID = -1 Then
                    ItemSelect.m_HeadCol = PackageHeadTextEx(Ht("TempID"))
                Else
                    Ht("BsTransactionDs") = PelbeNorEnum.g_SelectedTemplateCol.Item(FTemplateID)("BsTransaction")
                    Ht("BsTemplateDs") = PelbeNorEnum.g_SelectedTemplateCol.Item(FTemplateID)("BsTemplate")
                    ItemSelect.m_HeadCol = PackageHeadTextEx(Ht("BsTemplateDs"))
                End If
                If Ht.Contains("FType") Then
                    ' With FType -5, the SQL text comes from the FSQL column of the BsSQL row
                    ' whose fid equals TempID, after ReplaceglobalPar. If that text is blank,
                    ' Ht("SQL") is used. The branch filter is not applied on this path.
                    If Ht("FType") = -5 Then
                        FSQL = "select * from BsSQL where fid=" & CInt(Ht("TempID"))
                        FSQL = ExecReturnName(FSQL, "FSQL")
                        If Not FSQL.Trim = "" Then
                            FSQL = ReplaceglobalPar(FSQL, CInt(Ht("TempID")))
                            ItemSelect.m_SQL = FSQL
                        Else
                            ItemSelect.m_SQL = Ht("SQL")
                        End If
                    Else
                        ' Any other FType falls into the same branch filter and template SQL as
                        ' the no-FType case below.
                        If g_BranchAccount And g_BranchID <> 0 Then
                            If GetCtlIndex(ItemSelect.m_HeadCol, "FHBranch_FHBranchID") <> -1 Then
                                Ht("FilterSQL") = " and a.FHBranchID in (select fhbarnchid from PelbeNorBranch where fhpbranchid=" & g_BranchID & " )"
                            End If
                        End If
                        ItemSelect.m_SQL = GetSelectSQLByTemplateIDEx(Ht("TempID"),, Ht)
                    End If
                Else
                    If g_BranchAccount And g_BranchID <> 0 Then
                        If GetCtlIndex(ItemSelect.m_HeadCol, "FHBranch_FHBranchID") <> -1 Then
                            Ht("FilterSQL") = " and a.FHBranchID in (select fhbarnchid from PelbeNorBranch where fhpbranchid=" & g_BranchID & " )"
                        End If
                    End If
                    ItemSelect.m_SQL = GetSelectSQLByTemplateIDEx(Ht("TempID"),, Ht)
                End If
            End If
            ' The pinyin filter and filter map name are optional and are copied only when present.
            If Ht.Contains("PingYinFilter") Then ItemSelect.m_Filter = Ht("PingYinFilter")
            If Ht.Contains("FilterMapName") Then ItemSelect.m_FilterMapName = Ht("FilterMapName")
            ItemSelect.ShowDialog()
            ' If the dialog throws, Selected is left unchanged and the function returns Nothing.
            Selected = ItemSelect.m_Selected
            Return ItemSelect.m_SelDataRow
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Function

#End Region

End Class
