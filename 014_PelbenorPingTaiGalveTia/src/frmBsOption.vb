''' <summary>
''' System options (menu -17, right -17_001_sysOption): the global settings in BsSystemProfile
''' (FKey, FValue, FRemark) that the program reads with GetSystemProfile. Settings kept in SysItem
''' are edited by FrmSysItem (template -116); keys the program writes itself (LoginSystemType,
''' UpdateFile) and plug-in names are not listed here.
''' </summary>
Public Class frmBsOption
    Inherits System.Windows.Forms.Form

    ''' <summary>The keys shown, with the text used when the row has no FRemark.</summary>
    Friend Shared ReadOnly OptionKeys(,) As String = { _
        {"CustName", "公司名称"}, _
        {"AccountType", "帐套类型"}, _
        {"DataAlignment", "数据对齐方式"}, _
        {"FastOpenManu", "启动时打开的菜单编号,逗号分隔"}, _
        {"AutoCreatBillNo", "自动生成单号"}, _
        {"UseMonthBeginDate", "按自定义月初日计算本月(True/False)"}, _
        {"MonthBeginDate", "月初日"}, _
        {"MonthEndDate", "月末日"}}

    Friend WithEvents DG As DataGridView
    Friend WithEvents BtnSave As Button
    Friend WithEvents BtnExit As Button
    Private m_Dt As DataTable

    Public Sub New()
        DG = New DataGridView
        BtnSave = New Button
        BtnExit = New Button
        Me.SuspendLayout()
        DG.SetBounds(10, 10, 520, 300) : DG.Name = "DG"
        DG.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        DG.AllowUserToAddRows = False
        DG.AllowUserToDeleteRows = False
        DG.RowHeadersVisible = False
        DG.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
        BtnSave.SetBounds(360, 320, 80, 25) : BtnSave.Text = "保存" : BtnSave.Name = "BtnSave"
        BtnExit.SetBounds(450, 320, 80, 25) : BtnExit.Text = "退出" : BtnExit.Name = "BtnExit"
        BtnSave.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
        BtnExit.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
        BtnExit.DialogResult = DialogResult.Cancel
        Me.Controls.AddRange(New Control() {DG, BtnSave, BtnExit})
        Me.CancelButton = BtnExit
        Me.ClientSize = New Size(540, 355)
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.Text = "系统选项"
        Me.ResumeLayout(False)
    End Sub

    Private Sub frmBsOption_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            LoadOptions()
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    ''' <summary>One row per option key: the stored value and remark, or empty ones for a key not yet stored.</summary>
    Public Sub LoadOptions()
        m_Dt = New DataTable("Option")
        m_Dt.Columns.Add("FKey", GetType(String))
        m_Dt.Columns.Add("FRemark", GetType(String))
        m_Dt.Columns.Add("FValue", GetType(String))
        Dim Stored As DataTable = GetDataTableParam("select FKey,FValue,FRemark from BsSystemProfile")
        For i As Integer = 0 To OptionKeys.GetLength(0) - 1
            Dim Key As String = OptionKeys(i, 0)
            Dim Remark As String = OptionKeys(i, 1)
            Dim Value As String = ""
            For Each r As DataRow In Stored.Rows
                If String.Equals(r("FKey") & "", Key, StringComparison.OrdinalIgnoreCase) Then
                    Value = r("FValue") & ""
                    If (r("FRemark") & "").Trim <> "" Then Remark = r("FRemark") & ""
                    Exit For
                End If
            Next
            m_Dt.Rows.Add(Key, Remark, Value)
        Next
        m_Dt.AcceptChanges()
        DG.DataSource = m_Dt
        DG.Columns("FKey").HeaderText = "选项"
        DG.Columns("FRemark").HeaderText = "说明"
        DG.Columns("FValue").HeaderText = "值"
        DG.Columns("FKey").ReadOnly = True
        DG.Columns("FRemark").ReadOnly = True
    End Sub

    ''' <summary>
    ''' Writes the changed values as SetSystemProfile does (delete and insert of the key), so a key
    ''' not yet stored is added. Returns the number of keys written.
    ''' </summary>
    Public Function SaveOptions() As Integer
        DG.EndEdit()
        Me.BindingContext(m_Dt).EndCurrentEdit()
        Dim n As Integer = 0
        For Each r As DataRow In m_Dt.Rows
            If r.RowState = DataRowState.Modified Then
                ExecParam("delete from BsSystemProfile where FKey=@FKey" & vbCrLf & _
                        "insert into BsSystemProfile(FKey,FValue,FRemark) values(@FKey,@FValue,@FRemark)", _
                        "@FKey", r("FKey") & "", "@FValue", r("FValue") & "", "@FRemark", r("FRemark") & "")
                n += 1
            End If
        Next
        m_Dt.AcceptChanges()
        Return n
    End Function

    Private Sub BtnSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnSave.Click
        Try
            SaveOptions()
            ShowMsgSaveSuccess()
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    Private Sub BtnExit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnExit.Click
        Me.Close()
    End Sub

End Class
