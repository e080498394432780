Imports Pelbenor.PingTai.BaseFunction
Imports Pelbenor.PingTai.PelbeNorDataView

' The members of the field editor that the other pieces call and no piece defined: the form's
' constructor and Dispose, the handler wiring, the advanced-property grid (DDG, saved as
' BsTemplate.FHProperty "Key^Value|Key^Value"), the column-name suggestion, the reserved-name
' check and the follow-on bill rows of a select-bill field.
Partial Public Class frmSelfDefAdd
    Inherits System.Windows.Forms.Form

    ''' <summary>Formula slot (row of DG) that Button1 writes; set by DG_Click.</summary>
    Private m_Row As Integer

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' Load has no Handles clause; it wires the remaining handlers at its end (AddHandlerCtl).
        AddHandler Me.Load, AddressOf frmSelfDefAdd_Load
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    ''' <summary>Attaches the handlers that carry no Handles clause in the other pieces.</summary>
    Private Sub AddHandlerCtl()
        AddHandler TB.ButtonClick, AddressOf TB_ButtonClick
        AddHandler Me.Activated, AddressOf frmSelfDefAdd_Activated
        AddHandler Me.FormClosed, AddressOf frmSelfDefAdd_FormClosed
        AddHandler TextBox2.KeyPress, AddressOf TextBox2_KeyPress
        AddHandler TextBox3.KeyPress, AddressOf TextBox3_KeyPress
        AddHandler TextBox4.KeyPress, AddressOf TextBox4_KeyPress1
        AddHandler TxtHeadText.Leave, AddressOf TxtHeadText_Leave
        AddHandler RadioSelBill.CheckedChanged, AddressOf RadioButton2_CheckedChanged
        ' "数据关联": the select-bill SQL of a saved select-bill field.
        AddHandler ButtonSelbill.Click, AddressOf Button3_Click
        AddHandler CheckBox3.CheckedChanged, AddressOf CheckBox3_CheckedChanged
        AddHandler ComboFieldType.SelectedIndexChanged, AddressOf ComboFieldType_SelectedIndexChanged
        AddHandler TxtSelItemCls.DoubleClick, AddressOf TxtSelItemCls_DoubleClick
        AddHandler TxtSelFieldName.DoubleClick, AddressOf TxtSelFieldName_DoubleClick
    End Sub

    ''' <summary>
    ''' "保留字段": a reserved field fixes the column name (read-only, so Save/AddCloumn treat it
    ''' as reserved: FHChecker1 also adds FHStatusID) and the caption; closed and void fields pick
    ''' their status lists (auxiliary data categories 386 and 387). The names are those FillData
    ''' recognises; the blank item gives a reserved name back to the user.
    ''' </summary>
    Private Sub ComboFieldType_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If m_Loading Or m_FID <> 0 Then Exit Sub
        Dim FName As String = ""
        Dim FList As String = ""
        Select Case ComboFieldType.Text.Trim
            Case "审核人一" : FName = "FHChecker1"
            Case "审核人二" : FName = "FHChecker2"
            Case "审核人三" : FName = "FHChecker3"
            Case "审核人四" : FName = "FHChecker4"
            Case "关闭/反关闭" : FName = "FHClosed" : FList = "386"
            Case "作废/反作废" : FName = "FHZuoFei" : FList = "387"
            Case "批号" : FName = "FEBatchNo"
            Case "仓库" : FName = "FEStNo"
            Case "数量" : FName = "FEQty"
            Case "金额" : FName = "FEAmount"
        End Select
        If FName = "" Then
            ' The data-type handler also resets this combo to the blank item; a name the user
            ' typed stays, only a reserved one is given back.
            If Not TxtColName.ReadOnly Then Exit Sub
            TxtColName.ReadOnly = False
            TxtColName.Text = IIf(m_FPage = 0, "FH", "FE")
            TxtSelItemCls.Text = ""
            TxtSelFieldName.Text = ""
            Exit Sub
        End If
        TxtColName.Text = FName
        TxtColName.ReadOnly = True
        TxtHeadText.Text = ComboFieldType.Text.Trim.Split("/"c)(0)
        If FList <> "" Then
            TxtSelItemCls.Text = "-105 辅助资料"
            TxtSelFieldName.Text = ExecReturnName("select fno +' ' + FName  FName from tgroup where ftype=-105 and fno='" & FList & "'", "FName")
        End If
    End Sub

    ''' <summary>
    ''' "基础资料(双击选择)": the source of a lookup field, "-105 辅助资料" (auxiliary lists),
    ''' "-115 组别资料" (tree groups of a form) or a form "FID FDescription".
    ''' </summary>
    Private Sub TxtSelItemCls_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Dim HeadCol As New Collection
            HeadCol.Add(PackageHeadText("FID", "ID", True))
            HeadCol.Add(PackageHeadText("FDescription", "名称", True))
            Dim Ds As DataSet = GetDataSet("select -105 FID,'辅助资料' FDescription union all select -115,'组别资料' union all " & _
                "select FID,FDescription from bstransaction where FType in (-1,-2,-3,-4,-6) and FHeadTable<>''", "DefaultTable")
            Dim FSelected As Integer
            Dim DRow As DataRow = ElsaNix.ClsSelectItem.SelectItem(HeadCol, Ds, "SelfDefAddSelItemCls", FSelected)
            If FSelected <> 1 Or DRow Is Nothing Then Exit Sub
            TxtSelItemCls.Text = DRow("FID").ToString & " " & DRow("FDescription").ToString
            TxtSelFieldName.Text = ""
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    ''' <summary>
    ''' The second half of the lookup: for -105 the list category ("FNo FName" of tgroup FType
    ''' -105), for -115 the form whose groups are picked ("FID FDescription"), otherwise the field
    ''' of the source form whose value is kept (its HeadText).
    ''' </summary>
    Private Sub TxtSelFieldName_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Dim FSour As String = GetTextNo(TxtSelItemCls.Text.Trim, " ")
            If FSour = "" Then Exit Sub
            Dim HeadCol As New Collection
            Dim SQL As String
            If FSour = "-105" Then
                HeadCol.Add(PackageHeadText("FNo", "编号", True))
                HeadCol.Add(PackageHeadText("FName", "名称", True))
                SQL = "select FNo,FName from tgroup where FType=-105 order by FNo"
            ElseIf FSour = "-115" Then
                HeadCol.Add(PackageHeadText("FNo", "ID", True))
                HeadCol.Add(PackageHeadText("FName", "名称", True))
                SQL = "select convert(varchar(20),FID) FNo,FDescription FName from bstransaction where FType in (-1,-3,-11) order by FID"
            Else
                HeadCol.Add(PackageHeadText("FNo", "字段", True))
                HeadCol.Add(PackageHeadText("FName", "名称", True))
                SQL = "select MapName FNo,HeadText FName from bstemplate where ftype=" & Val(FSour) & " and FPage=0 and NeedSave=1 order by FIndex,FID"
            End If
            Dim FSelected As Integer
            Dim DRow As DataRow = ElsaNix.ClsSelectItem.SelectItem(HeadCol, GetDataSet(SQL, "DefaultTable"), "SelfDefAddSelFieldName", FSelected)
            If FSelected <> 1 Or DRow Is Nothing Then Exit Sub
            If FSour = "-105" Or FSour = "-115" Then
                TxtSelFieldName.Text = DRow("FNo").ToString & " " & DRow("FName").ToString
            Else
                TxtSelFieldName.Text = DRow("FName").ToString
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    Private Sub TxtHeadText_Leave(ByVal sender As Object, ByVal e As System.EventArgs)
        TxtHeadTextLeave()
    End Sub

    ''' <summary>
    ''' While the column name is still the bare page prefix (FH/FE) and editable, proposes prefix +
    ''' the pinyin initials of the caption (dbo.f_GetPy), as AddCloumn does at save time.
    ''' </summary>
    Private Sub TxtHeadTextLeave()
        Try
            If m_Loading Then Exit Sub
            If TxtColName.ReadOnly Then Exit Sub
            If TxtHeadText.Text.Trim = "" Then Exit Sub
            Dim FPrefix As String = IIf(m_FPage = 0, "FH", "FE")
            If TxtColName.Text.Trim <> "" And TxtColName.Text.Trim <> FPrefix Then Exit Sub
            Dim FPy As String = ExecReturnName("select dbo.f_GetPy('" & Replace(TxtHeadText.Text.Trim, "'", "''") & "') FName", "FName")
            TxtColName.Text = FPrefix & FPy
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    ''' <summary>
    ''' False when the column name is one the platform creates or manages itself (the columns of
    ''' the CREATE TABLEs of -103, the source-bill columns, the reserved status fields chosen
    ''' elsewhere), unless the name was fixed by the dialog (read-only name box).
    ''' </summary>
    Private Function CheckColumnName() As Boolean
        Dim FName As String = TxtColName.Text.Trim.ToUpper
        If TxtColName.ReadOnly Then Return True
        Dim Reserved() As String = {"FID", "FNO", "FBILLER", "FPARENTID", "FHBRANCHID", "FHCDATE", "FHNAME", "FDELETED", _
            "FHNAMEPINGYIN", "FEID", "FEINDEX", "FINDB", "FHSTATUSID", "FHSOURTYPEID", "FHSOURID", "FHSOURNO", "FHSOURINDEX", _
            "FESOURTYPEID", "FESOURID", "FESOURNO", "FESOURINDEX", "FHSELBILLS", "FHCHECKER1", "FHCHECKER2", "FHCHECKER3", _
            "FHCHECKER4", "FHCLOSED", "FHZUOFEI"}
        Return Array.IndexOf(Reserved, FName) = -1
    End Function

    ''' <summary>
    ''' For a select-bill field: one BsSelBills row per source template listed (comma separated)
    ''' in TextBoxSelbill, with this template as target, unless the pair exists; the designer's
    ''' "生成" list reads these rows. Empty for every other field.
    ''' </summary>
    Private Function CreateSelectTemplateSql() As String
        Dim FSql As String = ""
        If Not RadioSelBill.Checked Then Return ""
        For Each FSour As String In TextBoxSelbill.Text.Split(New Char() {","c, ";"c, " "c}, StringSplitOptions.RemoveEmptyEntries)
            If Val(FSour) = 0 Then Continue For
            FSql &= "if not exists(select * from BsSelBills where FHSourType=" & CLng(Val(FSour)) & " and FHDestType=" & m_FTempID & ")" & vbCrLf
            FSql &= "insert into BsSelBills(FHSourType,FHDestType,FHSelected) values(" & CLng(Val(FSour)) & "," & m_FTempID & ",0)" & vbCrLf
        Next
        Return FSql
    End Function

    ''' <summary>
    ''' The advanced-property grid: one row per "Key^Value" part of the field's FHProperty.
    ''' The "显示高级功能选项" state saved on close (SelfDefAdd.ini) shows or hides it.
    ''' </summary>
    Private Sub InitDDg()
        Try
            Dim HeadCol As New Collection
            HeadCol.Add(PackageHeadText("FHKey", "属性"))
            HeadCol.Add(PackageHeadText("FHValue", "值"))
            DDG.m_HeadCol = HeadCol
            CType(DDG, PelbeNorDataGridView).InitRun()
            Dim Dt As New DataTable
            Dt.Columns.Add("FHKey", GetType(String))
            Dt.Columns.Add("FHValue", GetType(String))
            If m_FHProperty Is Nothing Then m_FHProperty = ""
            For Each FPart As String In m_FHProperty.Split("|"c)
                If FPart.Trim = "" Then Continue For
                Dim n As Integer = FPart.IndexOf("^")
                If n = -1 Then
                    Dt.Rows.Add(FPart, "")
                Else
                    Dt.Rows.Add(FPart.Substring(0, n), FPart.Substring(n + 1))
                End If
            Next
            DDG.m_DataTable = Dt
            DDG.SetColWidth(Me.Name, "ColWidth")
            CheckBox3.Checked = (GetIniFileInfo(GetAppPath() & "\SelfDefAdd.ini", "SelfDefAdd", "CheckBox3") = "True")
            GroupBox5.Visible = CheckBox3.Checked
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    Private Sub CheckBox3_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        GroupBox5.Visible = CheckBox3.Checked
    End Sub

    ''' <summary>Turns the rows of DDG back into m_FHProperty ("Key^Value|Key^Value").</summary>
    Private Sub PackageDataddg()
        Try
            DDG.EndEdit()
            Dim FParts As New List(Of String)
            For i As Integer = 0 To DDG.Rows.Count - 1
                If DDG.Rows(i).IsNewRow Then Continue For
                Dim FKey As String = DDG.GetGridCellValue(i, "FHKey").Trim
                Dim FValue As String = DDG.GetGridCellValue(i, "FHValue").Trim
                If FKey = "" Then Continue For
                If FValue = "" Then
                    FParts.Add(FKey)
                Else
                    FParts.Add(FKey & "^" & FValue)
                End If
            Next
            m_FHProperty = String.Join("|", FParts.ToArray)
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

End Class
