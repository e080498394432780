''' <summary>
''' Edits the calculation formulas stored in BsFormu for the bstemplate fields of one template type,
''' m_FTempID. Load fills DGField and DGFieldEvent with the template's fields, selects the first
''' DGFieldEvent row as m_MapName, and loads into DG the fields with coltype=2 and FEditType=0,
''' left-joined to any formula saved under that name. TextBox1 edits the formula of DG row m_Row. On
''' a DG row change or on Save, the text is written back as FHText, FHFormu (display names swapped
''' for map names) and FHValueField (dependency list). Save deletes every BsFormu row for the
''' template and m_MapName, then runs DG.GetInsertUpdateSQL in the same batch. m_FormulaChanged is
''' raised by any text change and makes a DGFieldEvent row change ask whether to save first.
''' </summary>
Public Class Formula
    Public m_Trantype As Integer '0新增，1删除，2保存
    ''' <summary>
    ''' Concatenated into every query as ftype or FHTempID, so it must be assigned before the form
    ''' loads.
    ''' </summary>
    Public m_FTempID As Integer 'bstemplate表 ftype
    ''' <summary>
    ''' MapName of the chosen DGFieldEvent row; FillFormula and Save's delete both use it as the
    ''' FHName key.
    ''' </summary>
    Public m_MapName As String '表头当前选中行的字段名
    ''' <summary>
    ''' Index of the DG row whose formula TextBox1 shows; FillFormula resets it to 0 and
    ''' DG_CellEnter moves it only after writing the box back.
    ''' </summary>
    Private m_Row As Integer '当前选中的行 
    ''' <summary>
    ''' Lookup of HeadText to MapName for the computed fields; ReplaceFieldName, GetValueFieldName
    ''' and the Button7 test return or work unchanged while it is Nothing.
    ''' </summary>
    Private m_FieldDt As DataTable '左表头数据集
    ''' <summary>
    ''' True throughout Load so DG_CellEnter ignores row-enter events raised while the data is
    ''' filled.
    ''' </summary>
    Private m_Loading As Boolean
    Private m_Path As String
    Private m_Section As String = "ColWidth" & "10020"
    ''' <summary>
    ''' Raised by every TextChanged, including programmatic ones, so code that loads text saves and
    ''' restores it around the assignment.
    ''' </summary>
    Private m_FormulaChanged As Boolean '公式已经修改的标志


    Private Sub InitGrid()
        Try
            DG.m_TempID = 10020
            DG.m_FPage = 0
            DG.m_TableName = "BsFormu"
            DG.m_HeadCol = BaseFunction.PackageHeadTextEx(10020)
            DG.InitRun()
            DG.AllowUserToAddRows = False

            m_Path = BaseFunction.GetAppPath() + ""
            ' Widths are restored under the same key and section that FormClosing saves to.
            DG.SetColWidth(Me.Name & "10020", m_Section)
        Catch ex As Exception
            BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    Private Sub InitGridField()
        Try
            Dim col As New Collection
            col.Add(BaseFunction.PackageHeadText("HeadText", "字段名", True, 1, False, Nothing, 4, 1, ""))
            col.Add(BaseFunction.PackageHeadText("MapName", "字段", False, 1, False, Nothing, 4, 1, ""))
            ' Collection indexes from 1, so col(2) is the MapName header entry.
            col(2)("FVisibleEdit") = 0

            DGField.m_HeadCol = col
            DGField.InitRun()

            ' DGFieldEvent gets the same header collection as DGField, so both show HeadText and
            ' MapName columns.
            DGFieldEvent.m_HeadCol = col
            DGFieldEvent.InitRun()

        Catch ex As Exception
            BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    Private Sub Formula_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            ' Any failure while saving widths is swallowed so it cannot stop the form closing.
            DG.SaveColWidth(Me.Name & "10020", m_Section)
        Catch ex As Exception
        End Try
    End Sub
    Private Sub Formula_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        m_Loading = True

        ' Order matters: FillData sets DG.m_DataTable to Nothing, so it must run before
        ' FillDataDgEvent, which loads DG; swapped, the formulas would be wiped.
        InitGrid()
        InitGridField()

        FillData()


        FillDataDgEvent()

        m_Loading = False
    End Sub

    Private Sub FillDataDgEvent()
        Try
            Dim strSQL As String

            ' When checked, only fields already used as an FHName in BsFormu for this template are
            ' listed.
            If Me.CheckBox1.Checked Then
                strSQL = "select * from bstemplate where fedittype=0 and ftype=" & Me.m_FTempID & " and mapname in (select fhname from BsFormu where fhtempid=" & Me.m_FTempID & ") order by fid "
            Else
                strSQL = "select * from bstemplate where fedittype=0 and ftype=" & Me.m_FTempID & " order by fid "
            End If
            Me.DGFieldEvent.m_DataTable = BaseFunction.GetDataTable(strSQL, "DefaultTable")
            ' An empty result makes Rows(0) throw; the catch shows the error and m_MapName keeps
            ' its old value.
            Me.m_MapName = Me.DGFieldEvent.Rows(0).Cells("MapName").Value
            FillFormula()
        Catch ex As Exception
            BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    '加载公式部分
    Private Sub FillFormula()
        ' The left join keeps every computed field, with null formula columns where nothing is
        ' saved under this FHName. When the join returns no rows, DG instead gets a table from
        ' bstemplate alone holding only the header, template and name columns.
        Try
            ' Apostrophes are doubled so the name can sit inside a SQL literal, e.g. O'x becomes
            ' O''x.
            Dim mapName As String = Replace(Me.m_MapName, "'", "''")
            Dim strSQL As String
            strSQL = "select HeadText FHHeadText,MapName FHMapName ," & Me.m_FTempID & " FHTempID,'" & mapName & "' FHName,b.FID,b.FBiller,b.FHValueField ,b.FHName,b.FHNo,b.FHText,b.FHFormu,b.FHZXSX,b.FHXSZXGC from bstemplate a left join BsFormu b on a.ftype=b.FHTempID and a.mapname=b.fhmapname and  b.FHName='" & mapName & "' where a.ftype= " & Me.m_FTempID & "  and coltype=2 and  FEditType=0 order by a.fid"
            Dim ds As DataSet = BaseFunction.GetDataSet(strSQL, "DefaultTable")
            If ds.Tables(0).Rows.Count = 0 Then
                strSQL = "select HeadText FHHeadText,MapName FHMapName ," & Me.m_FTempID & " FHTempID,'" & mapName & "' FHName from bstemplate where ftype= " & Me.m_FTempID & "  and coltype=2 and  FEditType=0 order by fid"
                Dim ds1 As DataSet = BaseFunction.GetDataSet(strSQL, "DefaultTable")
                DG.m_DataTable = ds1.Tables(0)
                DG.SetOrderNoRollUp("FHZXSX")
            Else
                DG.m_DataTable = ds.Tables(0)
            End If
            ' With no rows, TextBox1 and Label3 keep whatever they showed before.
            If DG.m_DataTable.Rows.Count = 0 Then
                Exit Sub
            End If
            ' Setting TextBox1 raises TextChanged, so the flag is restored afterwards and loading
            ' does not count as an edit.
            Dim bChanged As Boolean = m_FormulaChanged
            m_Row = 0
            Me.TextBox1.Text = DG.Rows(0).Cells("FHText").Value
            m_FormulaChanged = bChanged

            ' Text holds the display prefix, Tag the stored one: HeadText Amount with MapName FAmt
            ' gives "[Amount]=" and "FAmt=", which ReplaceFieldName swaps.
            Me.Label3.Text = "[" & DG.Rows(0).Cells("FHHeadText").Value & "]" & "="
            Me.Label3.Tag = DG.Rows(0).Cells("FHMapName").Value & "="


        Catch ex As Exception
            BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    '加载报表左侧字段部分
    Private Sub FillData()
        ' Fills DGField from the computed fields and keeps the same table in m_FieldDt. If the
        ' query returns Nothing, m_FieldDt keeps its previous value; with zero rows it is set but
        ' DGField stays empty.
        Try
            DGField.m_DataTable = Nothing
            DG.m_DataTable = Nothing

            Dim strSQL As String

            strSQL = "select * from bstemplate where ftype= " & Me.m_FTempID & "  and coltype=2 and  FEditType=0 order by fid"
            Dim ds As DataSet = BaseFunction.GetDataSet(strSQL, "DefaultTable")
            If ds Is Nothing Then
                Exit Sub
            End If
            m_FieldDt = ds.Tables(0)
            If ds.Tables(0).Rows.Count = 0 Then
                Exit Sub
            End If

            ' RowCount is set first so Rows(i) exists; cells 0 and 1 follow the header order from
            ' InitGridField.
            DGField.RowCount = ds.Tables(0).Rows.Count
            For i As Integer = 0 To ds.Tables(0).Rows.Count - 1
                DGField.Rows(i).Cells(0).Value = BaseFunction.GetDsValue(ds, i, "HeadText")
                DGField.Rows(i).Cells(1).Value = BaseFunction.GetDsValue(ds, i, "MapName")
            Next
        Catch ex As Exception
            BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6.Click
        Me.Close()
    End Sub


    ' ┌──────────────────────────────────────┐
    ' │数据表格类事件记录操作                                                                                                     │
    ' └──────────────────────────────────────┘
    '表格DG的行进入事件
    Private Sub DG_CellEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs, ByRef bCancel As Boolean) Handles DG.AEvDGRowEnter
        ' Writes TextBox1 back into row m_Row before showing the entered row, so switching rows
        ' never loses an edit. bCancel is left untouched.
        If m_Loading Then Exit Sub
        If DG.CurrentCell Is Nothing Then Exit Sub '第一次加载到就是这个第一个节点
        ' Re-entering the row already shown has nothing to save or reload. m_Row is the row the
        ' box shows (under Mono RowEnter comes after CurrentRow has already moved).
        If m_Row = e.RowIndex Then Exit Sub

        DG.Rows(m_Row).Cells("FHText").Value = Me.TextBox1.Text '把最后一行保存下来                                    
        DG.Rows(m_Row).Cells("FHFormu").Value = ReplaceFieldName(Me.TextBox1.Text.Trim()) '在往数据库存储的时候，强制把fhText写到FHFormu 中的isnull的会出错，先处理下
        DG.Rows(m_Row).Cells("FHValueField").Value = GetValueFieldName(Me.TextBox1.Text.Trim()) '计算与哪些字段有关
        ' Updated only after the write-back so the text lands on the row being left.
        m_Row = e.RowIndex

        '把计算公式显示到第二个表格中去
        Dim bChanged As Boolean = m_FormulaChanged
        Me.TextBox1.Text = DG.Rows(e.RowIndex).Cells("FHText").Value
        m_FormulaChanged = bChanged


        Me.Label3.Text = "[" & DG.Rows(e.RowIndex).Cells("FHHeadText").Value & "]" & "="  '通过单据上的值带入 

        Me.Label3.Tag = DG.Rows(e.RowIndex).Cells("FHMapName").Value & "="

    End Sub

    Private Sub DG1_CellDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DGField.CellDoubleClick
        Try
            ' Reassigning Text moves the caret, so it is saved first. Inserting "Qty" at caret 3
            ' adds "[Qty]" and puts the caret at 3+2+3=8, after the closing bracket.
            Dim indexn As Integer = Me.TextBox1.SelectionStart
            Me.TextBox1.Text = Me.TextBox1.Text.Insert(Me.TextBox1.SelectionStart, "[" & DGField.CurrentCell.Value & "]")
            Me.TextBox1.SelectionStart = indexn + 2 + DGField.CurrentCell.Value.ToString.Length
            Me.TextBox1.Focus()

        Catch ex As Exception
        End Try
    End Sub

    ' ┌──────────────────────────────────────┐
    ' │处理函数类按钮                                                                                                               │
    ' └──────────────────────────────────────┘
    '加法
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Try
            ' The same caret handling is used by the other sign buttons: insert at the caret, then
            ' step past what was inserted.
            Dim indexn As Integer = Me.TextBox1.SelectionStart
            Me.TextBox1.Text = Me.TextBox1.Text.Insert(Me.TextBox1.SelectionStart, "+")
            Me.TextBox1.SelectionStart = indexn + 1
            Me.TextBox1.Focus()
        Catch ex As Exception
        End Try
    End Sub

    '减法
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Try
            Dim indexn As Integer = Me.TextBox1.SelectionStart
            Me.TextBox1.Text = Me.TextBox1.Text.Insert(Me.TextBox1.SelectionStart, "-")
            Me.TextBox1.SelectionStart = indexn + 1
            Me.TextBox1.Focus()
        Catch ex As Exception
        End Try
    End Sub

    '乘
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Try
            Dim indexn As Integer = Me.TextBox1.SelectionStart
            Me.TextBox1.Text = Me.TextBox1.Text.Insert(Me.TextBox1.SelectionStart, "*")
            Me.TextBox1.SelectionStart = indexn + 1
            Me.TextBox1.Focus()
        Catch ex As Exception
        End Try
    End Sub

    '除
    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        Try
            Dim indexn As Integer = Me.TextBox1.SelectionStart
            Me.TextBox1.Text = Me.TextBox1.Text.Insert(Me.TextBox1.SelectionStart, "/")
            Me.TextBox1.SelectionStart = indexn + 1
            Me.TextBox1.Focus()
        Catch ex As Exception
        End Try
    End Sub

    ' ┌──────────────────────────────────────┐
    ' │公式检测，把所有公式替换为1.0进行测试                                                              │
    ' └──────────────────────────────────────┘
    '所有字段都赋值为1.0 测试公式
    Private Sub Button7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button7.Click
        ' Each "[HeadText]" of m_FieldDt becomes 1.0 before evaluation, e.g. "[Qty]*2+[Price]"
        ' gives "1.0*2+1.0". Errors show only their message.
        Try
            Dim str As String
            str = Me.TextBox1.Text.Trim '替换后的计算公式
            If Not m_FieldDt Is Nothing Then
                For i As Integer = 0 To m_FieldDt.Rows.Count - 1
                    str = str.Replace("[" & m_FieldDt.Rows(i)("HeadText") & "]", "1.0")
                Next
            End If
            str = BaseFunction.ExecFormula(str).ToString
            BaseFunction.ShowMsgBox("对应字段值全部取1.0 ，测试结果" & str, MsgBoxStyle.OkOnly)
        Catch ex As Exception
            BaseFunction.ShowMsgBox(ex.Message, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    '插入括号
    Private Sub Button8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button8.Click
        Try
            Dim indexn As Integer = Me.TextBox1.SelectionStart
            Me.TextBox1.Text = Me.TextBox1.Text.Insert(Me.TextBox1.SelectionStart, "()")
            ' Stepping one place leaves the caret between the two brackets.
            Me.TextBox1.SelectionStart = indexn + 1
            Me.TextBox1.Focus()
        Catch ex As Exception
        End Try
    End Sub

    '把[中文] 改为map
    Private Function ReplaceFieldName(ByVal str As String) As String
        ' Turns the display formula into the stored one. It first swaps Label3's prefix for its
        ' Tag, then every [HeadText] for [MapName] in row order: "[Amount]=[Qty]*[Price]" becomes
        ' "FAmt=[FQty]*[FPrice]". Blank input returns "", a missing m_FieldDt returns the input
        ' unchanged, and an error returns "".
        Dim i As Integer

        Try
            If str.Trim = "" Then
                Return ""
            End If
            If m_FieldDt Is Nothing Then
                Return str
            End If

            str = str.Replace(Me.Label3.Text, Me.Label3.Tag)

            For i = 0 To m_FieldDt.Rows.Count - 1
                str = str.Replace("[" & m_FieldDt.Rows(i)("HeadText") & "]", "[" & m_FieldDt.Rows(i)("MapName") & "]")
            Next
            Return str
        Catch ex As Exception
            MsgBox(ex.ToString)
            Return ""
        End Try
    End Function

    '获取值依赖字段
    Private Function GetValueFieldName(ByVal str As String) As String
        ' Lists the MapName of each field whose "[HeadText]" appears, joined by commas, once each
        ' and in m_FieldDt row order, not text order. With the Qty row before the Price row,
        ' "[Price]*[Qty]+[Qty]" gives "FQty,FPrice". A missing m_FieldDt or an error gives "".
        Dim i As Integer, s As String = ""

        Try
            If m_FieldDt Is Nothing Then
                Return s
            End If
            For i = 0 To m_FieldDt.Rows.Count - 1
                If str.IndexOf("[" & m_FieldDt.Rows(i)("HeadText") & "]") <> -1 Then  '是否存在
                    If s = "" Then
                        s = m_FieldDt.Rows(i)("MapName")
                    Else
                        s = s & "," & m_FieldDt.Rows(i)("MapName")
                    End If
                End If
            Next
            Return s
        Catch ex As Exception
            MsgBox(ex.ToString)
            Return ""
        End Try


    End Function

    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        Save()
    End Sub
    ''' <summary>
    ''' Writes the box into DG's current row, then sends the delete and the insert/update text as
    ''' one batch. When that text is blank, nothing is deleted and the changed flag stays set. The
    ''' flag clears only after the batch runs without error.
    ''' </summary>
    Private Sub Save()
        Try
            If DG.CurrentCell IsNot Nothing Then
                DG.Rows(DG.CurrentRow.Index).Cells("FHText").Value = Me.TextBox1.Text '把最后一行保存下来
                DG.Rows(DG.CurrentRow.Index).Cells("FHFormu").Value = ReplaceFieldName(Me.TextBox1.Text.Trim()) '在往数据库存储的时候，强制把fhText写到FHFormu 中的isnull的会出错，先处理下
                DG.Rows(DG.CurrentRow.Index).Cells("FHValueField").Value = GetValueFieldName(Me.TextBox1.Text.Trim()) '计算与哪些字段有关
            End If

            Dim str As String = DG.GetInsertUpdateSQL
            If str.Trim = "" Then Exit Sub
            Dim strSQL As String
            strSQL = "delete from BsFormu where FHTempID=" & m_FTempID & " and FHName='" & Replace(m_MapName, "'", "''") & "'"
            strSQL = strSQL + vbCrLf + str
            BaseFunction.ExecNoReturn(strSQL)
            m_FormulaChanged = False

            BaseFunction.ShowMsgSaveSuccess()
        Catch ex As Exception
            BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub


    '单据上出入IF的基本格式
    Private Sub Button9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button9.Click
        Try
            Dim indexn As Integer = Me.TextBox1.SelectionStart

            ' Index 3 is after "if " within the blank before then, where the condition is typed.
            Dim str As String = "if   then" & vbCrLf & vbCrLf & "else" & vbCrLf & vbCrLf & "end if" & vbCrLf

            Me.TextBox1.Text = Me.TextBox1.Text.Insert(Me.TextBox1.SelectionStart, str)
            Me.TextBox1.SelectionStart = indexn + 3
            Me.TextBox1.Focus()
        Catch ex As Exception
        End Try
    End Sub

    '结果等于
    Private Sub Button10_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button10.Click
        Try
            Dim indexn As Integer = Me.TextBox1.SelectionStart
            ' Inserts the display prefix, e.g. "[Amount]=", which ReplaceFieldName later turns
            ' into the Tag form.
            Me.TextBox1.Text = Me.TextBox1.Text.Insert(Me.TextBox1.SelectionStart, Me.Label3.Text)
            Me.TextBox1.SelectionStart = indexn + Me.Label3.Text.Length
            Me.TextBox1.Focus()
        Catch ex As Exception
        End Try
    End Sub

    '提示
    Private Sub Button11_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button11.Click
        Try
            Dim indexn As Integer, str As String
            str = "此处替换为提示内容"
            indexn = Me.TextBox1.SelectionStart
            ' "msgbox " plus the opening quote is 8 characters, so the selection covers exactly
            ' the placeholder and typing replaces it.
            Me.TextBox1.Text = Me.TextBox1.Text.Insert(Me.TextBox1.SelectionStart, "msgbox " & Chr(34) & str & Chr(34))
            Me.TextBox1.SelectionStart = indexn + 8
            Me.TextBox1.SelectionLength = str.Length
            Me.TextBox1.Focus()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub Button12_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button12.Click
        Try
            ' Shown modally and disposed when closed.
            Using f As New FormulaIFHelp
                f.ShowDialog()
            End Using
        Catch ex As Exception
        End Try
    End Sub



    Private Sub CheckBox1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox1.CheckedChanged
        ' Reloads the field list and the formulas of its first row under the new filter.
        FillDataDgEvent()
    End Sub

    Private Sub DGFieldEvent_RowEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DGFieldEvent.RowEnter

        '保存原有的计算函数
        Try
            ' Save runs before m_MapName moves to the new row, so the pending edits are stored
            ' under the name that was being edited.
            If m_FormulaChanged Then
                If BaseFunction.ShowMsgBox("公式以及改变，是否需要保存", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                    Save()
                End If
            End If
            ' Cleared whatever the answer, so choosing No discards the edits.
            m_FormulaChanged = False


            ' The save prompt above still runs during initialisation; only the reload is skipped.
            If Me.DGFieldEvent.m_BillLoading Then Exit Sub '正在初始化的话结束运行

            m_MapName = Me.DGFieldEvent.Rows(e.RowIndex).Cells("MapName").Value
            FillFormula()
        Catch ex As Exception
            BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    Private Sub TextBox1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox1.TextChanged
        m_FormulaChanged = True
    End Sub

    Private Sub DGFieldEvent_CellContentClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DGFieldEvent.CellContentClick

    End Sub
End Class
