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
