' Lets the user pick, order and check the grid columns saved under m_FSaveKey, and set quick-find,
' full-text search, frozen-column and refresh options for one bill template. Load fills the
' quick-find combos, builds lvHead from HeadCol in the order saved in DisplayIndex.ini, then
' applies check states and options from ColVisibleSetting.ini. It also copies any missing
' SysItemBase rows flagged FHQTKJ=1 into SysItem for this bill and loads them into CSLG for
' editing. On OK, SaveSetToInitFile writes the list order, check states and options back to both
' ini files, and Save writes the CSLG values to SysItem or the ini. Callers set m_HeadCol,
' m_FSaveKey and m_FTempID before showing the form, and read m_OK afterwards.
Imports Pelbenor.PingTai.PelbeNorPublicEnum
Imports Pelbenor.PingTai.ElsaNix

Public Class FrmSetUp
    ''' <summary>
    ''' Column descriptors, read 1-based; each item is keyed by "HeadText", "MapName", "Visible",
    ''' "FVisibleEdit" and "FEditType", and FillMsGrid may add a "SetColIndex" key to it.
    ''' </summary>
    Dim HeadCol As Collection

    Public m_FSaveKey As String ''此值必定有
    ''' <summary>
    ''' Any value other than 0 filters columns on "FVisibleEdit" instead of "Visible".
    ''' </summary>
    Public m_FType As Integer ''0表示显示设置，1表示列设置
    ''' <summary>
    ''' Concatenated straight into SQL, as SysItem.FBillID and as bstemplate.ftype.
    ''' </summary>
    Public m_FTempID As Integer   '' 单据ID
    ''' <summary>
    ''' Loaded from m_FTempID on Load when the caller leaves it Nothing; only row 0 is read.
    ''' </summary>
    Public m_BstransactionDs As DataSet          '' bstransaction表记录: FID,FType,FHBillTypeID,FName,FSaveKey
    Public Property m_HeadCol() As Microsoft.VisualBasic.Collection
        Get
            Return HeadCol
        End Get
        Set(ByVal value As Microsoft.VisualBasic.Collection)
            HeadCol = value
        End Set
    End Property
    ''' <summary>
    ''' Comma-separated MapNames; read from the ini, rebuilt by Button7 and written back only when
    ''' OK is pressed.
    ''' </summary>
    Private m_QuitFilterStr As String    ''常用条件: "BaseDgQuitFilterSetting"
    Public m_OK As Boolean      '' 此值为True表示确定;
    ''' <summary>
    ''' SysItem rows for this bill; Save looks up each row's FHAffectType here by FNo.
    ''' </summary>
    Public m_Ds As DataSet      ''  其他设置数据

    ''' <summary>
    ''' Load order matters: the combo items exist before FillMsGrid, whose GetSettingFromInitFile
    ''' then sets CoboQuitFind.Text and cmbLuoJi.Text from the ini.
    ''' </summary>
    Private Sub frmPrintSetup_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try

            If m_BstransactionDs Is Nothing Then
                m_BstransactionDs = BaseFunction.GetBsTransaction(m_FTempID)
            End If
            ''进货退货
            If m_BstransactionDs.Tables(0).Rows(0).Item("FType") = TransactionType.ptPurchaseReturn Then
                CheckBox2.Enabled = False ''全文检索
            End If
            Me.FillCoboQuitFind()
            FillMsGrid()
            If m_BstransactionDs.Tables(0).Rows.Count > 0 Then
                ' Only scan bills enable the common-conditions checkbox and its button; other
                ' transaction types keep the designer state.
                If m_BstransactionDs.Tables(0).Rows(0).Item("FType") = TransactionType.ptBill Then
                    If m_BstransactionDs.Tables(0).Rows(0).Item("FHBillTypeID") = BillType.ptScanBill Then
                        CheckBox3.Enabled = True
                        Button7.Enabled = True
                    Else
                        CheckBox3.Enabled = False
                        Button7.Enabled = False
                    End If
                End If
            End If
            '' 填充其他设置
            CSLG.m_ColorRow = 0
            CSLG.InitRun()
            ' One batch copies SysItemBase rows with FHQTKJ=1 into #Temp and drops those whose
            ' FHKey this bill already has, so a rerun adds only new keys. It then retargets the
            ' rest to this bill, shifts their FID by the current max to avoid collisions and
            ' inserts them: with max fid 500, template fid 3 becomes 503.
            Dim strsql As String = "set nocount on"
            strsql = strsql & vbCrLf & "select * into #Temp from SysItemBase where FHQTKJ=1"
            strsql = strsql & vbCrLf & "delete a from  #Temp a ,SysItem b where a.FHKey=b.FHKey and b.FBillID= " & m_FTempID
            strsql = strsql & vbCrLf & "update #Temp set FBillID=" & m_FTempID
            strsql = strsql & vbCrLf & "declare @FID int"
            strsql = strsql & vbCrLf & "select @FID=max(fid) from SysItem"
            strsql = strsql & vbCrLf & "update #Temp set fid=fid+@FID"
            strsql = strsql & vbCrLf & "insert into SysItem(FID,FNo,FBiller, FParentID,FHCDate,FHeadText,FHValue ,FHRemark,FHRealValue,FHColTypeID,FHListValue ,FBillID,FHKey,FDeleted,FHNamePingYin,FHName,FHQTKJ)  "
            strsql = strsql & vbCrLf & "select FID,FNo,FBiller, FParentID,FHCDate,FHeadText,FHValue ,FHRemark,FHRealValue,FHColTypeID,FHListValue ,FBillID,FHKey,FDeleted,FHNamePingYin,FHName,FHQTKJ from #Temp"
            strsql = strsql & vbCrLf & "drop table #Temp"
            strsql = strsql & vbCrLf & "set nocount off"
            BaseFunction.ExecNoReturn(strsql)
            ' a.FID is aliased as FNo, so the "FNo" that Save reads from the grid is the SysItem
            ' FID used in its where clause; the left join keeps rows that have no column type.
            strsql = "select  1 FInDb,t1.FNo FHColType,a.FHeadText FHeadText,a.FHKey FHKey,a.FHValue FHValue,a.FHRemark FHRemark,a.FHRealValue FHRealValue,a.FHListValue FHListValue,a.FHQTKJ FHQTKJ,a.FID FNo,a.FBiller FBiller,a.FParentID FParentID,a.FBillID FBillID,t1.FName FHColType_FName,a.FHColTypeID FHColType_FHColTypeID,a.FHColTypeID,a.FHAffectType"
            strsql = strsql & vbCrLf & "from SysItem a left join bssubmessage t1 on a.FHColTypeID=t1.FID WHERE a.FHQTKJ=1 and a.FBillID= " & m_FTempID

            m_Ds = BaseFunction.GetDataSet(strsql, "DefaultTable")
            CSLG.FillData(m_Ds)
        Catch exception As Exception
            BaseFunction.ShowMsgBox(exception.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    ''' <summary>
    ''' Each lvHead item takes HeadText as its text and MapName as its tag, and
    ''' GetSettingFromInitFile runs afterwards to check items by position.
    ''' </summary>
    Private Sub FillMsGrid()
        ''根据FSaveKey填充lvHead,如果为空则列出所有
        Try
            Dim ArrCol() As String
            Dim ColFKey As String
            Dim Idx As Integer
            Dim li As ListViewItem
            Dim ColIdx As Integer

            Dim StrCols As String
            Dim ColInfo As String
            Dim ColSort As String

            ColFKey = ""
            ' When m_FType is 1, only columns with a nonzero FVisibleEdit are listed; a list's
            ' display settings (0) list its visible columns.
            If m_FType = 0 Then
                ColFKey = "Visible"
            Else
                ColFKey = "FVisibleEdit"
            End If

            ' The list has a single column, stretched to the control's width.
            lvHead.Columns(0).Width = lvHead.Width

            ColInfo = BaseFunction.GetAppPath & "\DisplayIndex.ini"
            ' The saved value is the comma-separated MapName list that SaveSetToInitFile writes as
            ' ColAll.
            ColSort = BaseFunction.GetIniFileInfo(ColInfo, "DisplayIndex", m_FSaveKey)
            ' With no saved order, the columns appear in HeadCol order, skipping those whose
            ' filter flag is 0.
            If Trim(ColSort) = "" Then
                With lvHead
                    .Items.Clear()
                    For I As Integer = 1 To HeadCol.Count
                        If HeadCol.Item(I).Item(ColFKey) = 0 Then
                        Else
                            li = .Items.Add(HeadCol.Item(I).Item("HeadText"))
                            li.Tag = HeadCol.Item(I).Item("MapName")
                        End If
                    Next
                End With
            Else
                ' The first pass appends saved columns that still exist and pass the filter, in
                ' saved order, and marks them. The second appends the unmarked ones, so new
                ' columns go to the end. Saved "B,A" with HeadCol A,B,C gives "B,hB,A,hA,C,hC".
                ArrCol = Split(ColSort, ",")
                For Idx = 0 To UBound(ArrCol)
                    ' Saved names that no longer match a HeadCol entry give a negative index and
                    ' are dropped.
                    ColIdx = BaseFunction.GetCtlIndex(HeadCol, ArrCol(Idx))
                    If ColIdx >= 0 Then
                        If HeadCol.Item(ColIdx)(ColFKey) <> 0 Then
                            If StrCols = "" Then
                                StrCols = HeadCol.Item(ColIdx)("MapName") & "," & HeadCol.Item(ColIdx)("HeadText")
                            Else
                                StrCols = StrCols & "," & HeadCol.Item(ColIdx)("MapName") & "," & HeadCol.Item(ColIdx)("HeadText")
                            End If

                            ' The marker is written onto the caller's HeadCol item, so it stays
                            ' after the form closes.
                            HeadCol.Item(ColIdx)("SetColIndex") = 1
                        End If
                    End If
                Next
                For Idx = 1 To HeadCol.Count
                    If HeadCol.Item(Idx)(ColFKey) <> 0 Then
                        If HeadCol.Item(Idx).Contains("SetColIndex") Then
                            If HeadCol.Item(Idx)("SetColIndex") = 1 Then
                                Continue For
                            Else
                                If StrCols = "" Then
                                    StrCols = HeadCol.Item(Idx)("MapName") & "," & HeadCol.Item(Idx)("HeadText")
                                Else
                                    StrCols = StrCols & "," & HeadCol.Item(Idx)("MapName") & "," & HeadCol.Item(Idx)("HeadText")
                                End If
                            End If
                        Else
                            If StrCols = "" Then
                                StrCols = HeadCol.Item(Idx)("MapName") & "," & HeadCol.Item(Idx)("HeadText")
                            Else
                                StrCols = StrCols & "," & HeadCol.Item(Idx)("MapName") & "," & HeadCol.Item(Idx)("HeadText")
                            End If
                        End If
                    End If
                Next
                ' Even indexes are read as MapName and the next one as HeadText, which requires
                ' that neither value contains a comma.
                ArrCol = Split(StrCols, ",")
                With lvHead
                    .Items.Clear()
                    For Idx = 0 To UBound(ArrCol)
                        If Idx Mod 2 = 0 Then
                            li = .Items.Add(ArrCol(Idx + 1))
                            li.Tag = ArrCol(Idx)
                        End If
                    Next
                End With
            End If

            ''显示配置文件
            GetSettingFromInitFile()
        Catch exception As Exception
            BaseFunction.ShowMsgBox(exception.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Out-of-range rows are ignored, and the checked state is assigned only when it differs.
    ''' </summary>
    Private Sub SelectRow(ByVal RowIndex As Integer, ByVal IsSelected As Boolean)
        With lvHead
            If RowIndex >= .Items.Count Then Exit Sub
            If .Items.Item(RowIndex).Checked = IsSelected Then Exit Sub
            .Items.Item(RowIndex).Checked = IsSelected
        End With
    End Sub

    ''' <summary>
    ''' Matches MapName case-insensitively and returns its HeadText only when Visible is 1;
    ''' otherwise it returns "".
    ''' </summary>
    Private Function GetHeadTextByField(ByVal FKey As String) As String
        If HeadCol Is Nothing Then Return ""

        For Idx As Integer = 1 To HeadCol.Count
            If HeadCol.Item(Idx)("MapName").ToLower = FKey.ToLower Then
                If HeadCol.Item(Idx)("Visible") = 1 Then
                    Return HeadCol.Item(Idx)("HeadText")
                End If
            End If
        Next
        Return ""
    End Function

    ''' <summary>
    ''' Matches on HeadText, case-sensitively, and updates only the first match; the returned string
    ''' carries no information.
    ''' </summary>
    Private Function SetHeadColVisible(ByVal FKey As String, ByVal FVisible As Boolean) As String
        If HeadCol Is Nothing Then Return ""

        For Idx As Integer = 1 To HeadCol.Count
            If HeadCol.Item(Idx)("HeadText") = FKey Then
                HeadCol.Item(Idx)("Visible") = FVisible
                Return ""
            End If
        Next

    End Function

    ''' <summary>
    ''' Returns the checked state of the first item whose text matches, or False when none does.
    ''' </summary>
    Private Function GetItemSelected(ByVal FKey As String) As Boolean
        For Idx As Integer = 0 To lvHead.Items.Count - 1
            If lvHead.Items.Item(Idx).Text = FKey Then
                Return lvHead.Items.Item(Idx).Checked
            End If
        Next
    End Function

    ''' <summary>
    ''' False for an empty list or when nothing is checked.
    ''' </summary>
    Private Function CheckItemSelect() As Boolean
        For Idx As Integer = 0 To lvHead.Items.Count - 1
            If lvHead.Items.Item(Idx).Checked = True Then
                Return True
            End If
        Next
    End Function

    ''' <summary>
    ''' The ColVisible entry holds "checked,MapName" pairs in list order; only the flags are read,
    ''' and they are applied by position. This matches because DisplayIndex.ini is saved from the
    ''' same order. "True,A,False,B" checks item 0 and unchecks item 1.
    ''' </summary>
    Private Sub GetSettingFromInitFile()
        Dim TmpInt As Integer
        Dim ColInfo As String
        Dim ColSort As String
        Dim ArrCol As Object
        Try
            ColInfo = BaseFunction.GetAppPath & "\ColVisibleSetting.ini"
            ColSort = BaseFunction.GetIniFileInfo(ColInfo, "ColVisible", m_FSaveKey)
            ' With no saved entry, every column starts checked.
            If Trim(ColSort) = "" Then
                For Idx As Integer = 0 To lvHead.Items.Count - 1
                    lvHead.Items.Item(Idx).Checked = True
                Next
            Else
                ArrCol = Split(ColSort, ",")
                For Idx As Integer = 0 To UBound(ArrCol)
                    If Idx Mod 2 = 0 Then
                        ' Idx is even here, so the division is exact.
                        TmpInt = Idx / 2
                        If TmpInt < lvHead.Items.Count Then
                            lvHead.Items(TmpInt).Checked = IIf(ArrCol(Idx) = "True", True, False)
                        End If
                    End If
                Next
            End If

            ' These options use m_FSaveKey as the section name, while the ColVisible and
            ' DisplayIndex entries use it as the key.
            TextBox1.Text = BaseFunction.GetIniFileInfo(ColInfo, m_FSaveKey, "FrozenCol")

            CheckBox1.Checked = IIf(BaseFunction.GetIniFileInfo(ColInfo, m_FSaveKey, "ShowQuitFind") = "True", True, False)
            CheckBox2.Checked = IIf(BaseFunction.GetIniFileInfo(ColInfo, m_FSaveKey, "FullTextSearch") = "True", True, False)
            ' Unlike the other options, this one defaults to checked unless the stored value is
            ' exactly "False".
            CheckBox4.Checked = IIf(BaseFunction.GetIniFileInfo(ColInfo, m_FSaveKey, "RefleshAfterEdit") = "False", False, True)

            CoboQuitFind.Text = BaseFunction.GetIniFileInfo(ColInfo, m_FSaveKey, "ShowQuitFindItem")
            m_QuitFilterStr = BaseFunction.GetIniFileInfo(ColInfo, m_FSaveKey, "BaseDgQuitFilterSetting")

            cmbLuoJi.Text = BaseFunction.GetIniFileInfo(ColInfo, m_FSaveKey, "ShowQuitFindLuoJi")
            ' The assignment to CheckBox1.Checked above raises CheckedChanged when the value
            ' changes, and that handler also sets cmbLuoJi.
            If CheckBox1.Checked = True Then
                CoboQuitFind.Enabled = True
            Else
                CoboQuitFind.Enabled = False
            End If
        Catch exception As Exception
            BaseFunction.ShowMsgBox(exception.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' The check flags and MapNames are written in the current list order, so the user's reordering
    ''' is saved as both visibility and display order.
    ''' </summary>
    Private Sub SaveSetToInitFile()
        Dim ColAll As String
        Dim ColInfo As String
        Dim ColSort As String
        Try
            ColInfo = BaseFunction.GetAppPath & "\ColVisibleSetting.ini"
            For Idx As Integer = 0 To lvHead.Items.Count - 1
                If Idx = 0 Then
                    ColSort = IIf(lvHead.Items.Item(Idx).Checked = True, "True", "False") & "," & lvHead.Items(Idx).Tag
                    ColAll = lvHead.Items(Idx).Tag
                Else
                    ' The list is built from HeadCol, so this holds for every listed item.
                    If Idx < HeadCol.Count Then
                        ColSort = ColSort & "," & IIf(lvHead.Items.Item(Idx).Checked = True, "True", "False") & "," & lvHead.Items(Idx).Tag
                        ColAll = ColAll & "," & lvHead.Items(Idx).Tag
                    End If

                End If
            Next
            ''列标题显示与否存入ColVisibleSetting.ini中
            BaseFunction.SaveSettingIniFile(ColInfo, "ColVisible", m_FSaveKey, ColSort)

            ''冻结列存入ColVisibleSetting.ini中
            BaseFunction.SaveSettingIniFile(ColInfo, m_FSaveKey, "FrozenCol", TextBox1.Text)
            ''是否可以快速查找
            BaseFunction.SaveSettingIniFile(ColInfo, m_FSaveKey, "ShowQuitFindItem", CoboQuitFind.Text)
            BaseFunction.SaveSettingIniFile(ColInfo, m_FSaveKey, "ShowQuitFindLuoJi", cmbLuoJi.Text)
            BaseFunction.SaveSettingIniFile(ColInfo, m_FSaveKey, "ShowQuitFind", IIf(CheckBox1.Checked = True, "True", "False"))
            ''是否可以全文检索
            BaseFunction.SaveSettingIniFile(ColInfo, m_FSaveKey, "FullTextSearch", IIf(CheckBox2.Checked = True, "True", "False"))
            ''是否单据设置后刷新
            BaseFunction.SaveSettingIniFile(ColInfo, m_FSaveKey, "RefleshAfterEdit", IIf(CheckBox4.Checked = True, "True", "False"))
            ''录入面板常用条件
            BaseFunction.SaveSettingIniFile(ColInfo, m_FSaveKey, "BaseDgQuitFilterSetting", m_QuitFilterStr)

            ''此处记录自定义设置
            ColInfo = BaseFunction.GetAppPath & "\DisplayIndex.ini"
            ' FillMsGrid reads this MapName list back to restore the order on the next open.
            BaseFunction.SaveSettingIniFile(ColInfo, "DisplayIndex", m_FSaveKey, ColAll)
        Catch exception As Exception
            BaseFunction.ShowMsgBox(exception.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Moves the focused column up by swapping text, tag and check state with the item above. Focus
    ''' and selection follow it, so repeated clicks keep moving the same column; the top item stays
    ''' put.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Try
            If lvHead.FocusedItem Is Nothing Then Return
            Dim text As String
            Dim tag As String
            Dim Id As Integer
            Dim bl As Boolean
            text = lvHead.FocusedItem.Text
            tag = lvHead.FocusedItem.Tag
            Id = lvHead.FocusedItem.Index
            bl = lvHead.FocusedItem.Checked
            lvHead.FocusedItem.Selected = False
            If Id - 1 >= 0 Then
                lvHead.FocusedItem.Text = lvHead.Items(Id - 1).Text
                lvHead.FocusedItem.Tag = lvHead.Items(Id - 1).Tag
                lvHead.FocusedItem.Checked = lvHead.Items(Id - 1).Checked

                lvHead.Items.Item(Id - 1).Text = text
                lvHead.Items.Item(Id - 1).Tag = tag
                lvHead.Items.Item(Id - 1).Checked = bl
                lvHead.Items.Item(Id - 1).Focused = True
                lvHead.Items.Item(Id - 1).Selected = True
            End If
        Catch exception As Exception
            BaseFunction.ShowMsgBox(exception.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Mirror of Button1: swaps with the item below, and the last item stays put.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Try
            If lvHead.FocusedItem Is Nothing Then Return
            Dim Text, tag As String
            Dim Id As Integer
            Dim bl As Boolean
            Text = lvHead.FocusedItem.Text
            tag = lvHead.FocusedItem.Tag
            Id = lvHead.FocusedItem.Index
            bl = lvHead.FocusedItem.Checked
            lvHead.FocusedItem.Selected = False
            If Id + 1 <= lvHead.Items.Count - 1 Then
                lvHead.FocusedItem.Text = lvHead.Items(Id + 1).Text
                lvHead.FocusedItem.Tag = lvHead.Items(Id + 1).Tag
                lvHead.FocusedItem.Checked = lvHead.Items(Id + 1).Checked

                lvHead.Items.Item(Id + 1).Checked = bl
                lvHead.Items.Item(Id + 1).Text = Text
                lvHead.Items.Item(Id + 1).Tag = tag
                lvHead.Items.Item(Id + 1).Focused = True
                lvHead.Items.Item(Id + 1).Selected = True
            End If
        Catch exception As Exception
            BaseFunction.ShowMsgBox(exception.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Both quick-find combos follow CheckBox1.
    ''' </summary>
    Private Sub CheckBox1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox1.CheckedChanged
        If CheckBox1.Checked = True Then
            CoboQuitFind.Enabled = True
            cmbLuoJi.Enabled = True
        Else
            CoboQuitFind.Enabled = False
            cmbLuoJi.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Lists visible columns with FEditType 0 as quick-find candidates, and offers only two rows of
    ''' the logic table in cmbLuoJi. Items are appended without clearing, since Load is the only
    ''' caller.
    ''' </summary>
    Private Sub FillCoboQuitFind()
        Try
            For Idx As Integer = 1 To HeadCol.Count
                If HeadCol.Item(Idx)("FEditType") = 0 And HeadCol.Item(Idx)("Visible") = 1 Then
                    CoboQuitFind.Items.Add(HeadCol.Item(Idx)("HeadText"))
                End If
            Next

            For i As Integer = 0 To PelbeNorEnum.g_FilterDS_LuoJi.Tables("-1000105").Rows.Count - 1
                If PelbeNorEnum.g_FilterDS_LuoJi.Tables("-1000105").Rows(i)("FID") = -306 Then ''等于
                    cmbLuoJi.Items.Add(PelbeNorEnum.g_FilterDS_LuoJi.Tables("-1000105").Rows(i)("FName"))
                ElseIf PelbeNorEnum.g_FilterDS_LuoJi.Tables("-1000105").Rows(i)("FID") = -312 Then ''包含
                    cmbLuoJi.Items.Add(PelbeNorEnum.g_FilterDS_LuoJi.Tables("-1000105").Rows(i)("FName"))
                End If
            Next

        Catch exception As Exception
            BaseFunction.ShowMsgBox(exception.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Checks every column; Button6 unchecks every column.
    ''' </summary>
    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        For Idx As Integer = 0 To lvHead.Items.Count - 1
            SelectRow(Idx, True)
        Next Idx
    End Sub

    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6.Click
        For Idx As Integer = 0 To lvHead.Items.Count - 1
            SelectRow(Idx, False)
        Next Idx
    End Sub


    ''' <summary>
    ''' The ini settings are written before Save, and m_OK is set only on this path.
    ''' </summary>
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        SaveSetToInitFile()
        Save()
        m_OK = True
        Me.Close()
    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        m_OK = False
        Me.Close()
    End Sub


    ''' <summary>
    ''' Full-text search and quick find exclude each other; clearing CheckBox1 here also disables
    ''' both quick-find combos through its own handler.
    ''' </summary>
    Private Sub CheckBox2_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox2.CheckedChanged
        If CheckBox2.Checked Then
            CheckBox1.Enabled = False
            CheckBox1.Checked = False
        Else
            CheckBox1.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Button7 is usable only while CheckBox3 is checked.
    ''' </summary>
    Private Sub CheckBox3_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox3.CheckedChanged
        If CheckBox3.Checked Then
            Button7.Enabled = True

        Else
            Button7.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Offers the template's visible columns with FEditType 0 for multi-select, with the ones
    ''' already in m_QuitFilterStr pre-marked.
    ''' </summary>
    Private Sub Button7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button7.Click
        Try
            Dim Result As Collection
            Dim SelectResultDataSet As DataSet
            Dim retmousebt As Integer
            '返回1为单据选择结果,可多选
            'FHColType FHHeadText FHMapName FHSelected
            Dim HeadCol As New Collection
            HeadCol = BaseFunction.PackageHeadTextEx(7516)
            Dim strsql As String
            strsql = "select ColType FHColType,HeadText FHHeadText,MapName FHMapName,0 FHSelected from bstemplate where ftype=" & m_FTempID & " and fedittype=0 and visible=1 order by fid"
            SelectResultDataSet = BaseFunction.GetDataSet(strsql)
            If m_QuitFilterStr <> "" Then
                Dim ArrData() As String
                Dim ArrRowIndex, Idx As Integer
                ArrData = m_QuitFilterStr.Split(",")
                For Idx = 0 To ArrData.Length - 1
                    ' Stored MapNames missing from the template return -1 and are ignored.
                    ArrRowIndex = BaseFunction.GetDsRowIndex(SelectResultDataSet, "FHMapName", ArrData(Idx))
                    If ArrRowIndex <> -1 Then
                        SelectResultDataSet.Tables(0).Rows(ArrRowIndex).Item("FHSelected") = 1
                    End If

                Next
            End If
            Result = ElsaNix.ClsSelectItem.SelectItemMutiSelect(HeadCol, SelectResultDataSet, "SelectTemplate", retmousebt, Nothing)
            ' Only a result of 1 replaces the stored list; any other result keeps the previous
            ' string. The new list follows the result order and skips empty MapNames.
            If retmousebt = 1 Then
                m_QuitFilterStr = ""
                For Idx As Integer = 1 To Result.Count
                    ''编辑单据时,模板选择业务类型
                    If Result.Item(Idx).Item("FHSelected") = 1 And Result.Item(Idx).Item("FHMapName") <> "" Then
                        If m_QuitFilterStr = "" Then
                            m_QuitFilterStr = Result.Item(Idx).Item("FHMapName")
                        Else
                            m_QuitFilterStr = m_QuitFilterStr & "," & Result.Item(Idx).Item("FHMapName")
                        End If
                    End If
                Next

            End If
        Catch exception As Exception
            BaseFunction.ShowMsgBox(exception.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Rows whose FHAffectType is "overall" (any case) are batched as SysItem updates that apply to
    ''' every user. All other rows go to ColVisibleSetting.ini under m_FSaveKey, keyed by FNo.
    ''' </summary>
    Private Sub Save()
        Try
            Dim FForInput As String

            Dim StrSql As String = ""
            Dim ColInfo As String = BaseFunction.GetAppPath & "\ColVisibleSetting.ini"

            CSLG.SetCtlVisible()
            Dim Col As Collection = CSLG.GetAllGridData()
            ' An empty or missing grid result writes nothing.
            If Col Is Nothing Then Exit Sub
            If Col.Count = 0 Then Exit Sub
            For I As Integer = 1 To Col.Count
                FForInput = BaseFunction.GetDsRowIndexValue(m_Ds.Tables(0), "FNo", Col.Item(I)("FNo"), "FHAffectType")
                If FForInput.ToLower = "overall" Then

                    ' Appending "" turns a null value into an empty string before single quotes
                    ' are doubled. FNo 503 gives "... where fid=503".
                    StrSql = StrSql & vbCrLf & "update SysItem set FHValue='" & (Col.Item(I)("FHValue") & "").Replace("'", "''") & "',FHRealValue='" & (Col.Item(I)("FHRealValue") & "").Replace("'", "''") & "' where fid=" & Val(Col.Item(I)("FNo"))

                Else
                    BaseFunction.SaveSettingIniFile(ColInfo, m_FSaveKey, Col.Item(I)("FNo"), Col.Item(I)("FHRealValue"))
                End If
            Next
            ' All updates run as one batch, and only when at least one row was "overall".
            If StrSql.Length > 0 Then
                BaseFunction.ExecNoReturn(StrSql)
            End If
        Catch exception As Exception
            BaseFunction.ShowMsgBox(exception.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

End Class
