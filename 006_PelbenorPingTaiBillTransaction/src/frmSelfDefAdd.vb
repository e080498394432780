' Dialog code for adding a user-defined column to a bill template. InitCombo fills the choice
' lists, and for a header page (m_FPage 0) on some m_FType codes it adds extra data types. Addnew
' resets every input to its default for a new column, then calls AddControl to lock or unlock
' fields from m_FID and m_FType. m_Loading is True for the whole reset. InitCombo reads
' m_BsTransaction, so that dataset must be loaded before it runs.
Imports Pelbenor.PingTai.BaseFunction
Imports Pelbenor.PingTai.RalteZa
Imports Pelbenor.PingTai.PelbeNorPublicEnum
Imports CalsaVan.PingTai.SoftTools
Imports Pelbenor.PingTai.ElsaNix

Partial Public Class frmSelfDefAdd
    Inherits System.Windows.Forms.Form
    Public m_FTempID As Long
    ''' <summary>
    ''' Zero means the header page: the FH name prefix and the reviewer and close/void field types.
    ''' Any other value gives the FE prefix and the batch field type.
    ''' </summary>
    Public m_FPage As Long
    ''' <summary>
    ''' When above zero, AddControl locks the column name, data type and TextBox4.
    ''' </summary>
    Public m_FID As Integer
    ''' <summary>
    ''' Negative codes compared in Addnew, AddControl and InitCombo decide which controls stay
    ''' enabled and which data types are offered.
    ''' </summary>
    Private m_FType As Integer
    ''' <summary>
    ''' Holds the template rows whose HeadText fills ComboBox4, 5 and 7 in the same order, so a
    ''' combo index matches a row index here.
    ''' </summary>
    Private m_Ds As DataSet

    Private m_BsTransaction As DataSet

    Private m_SelItemCol As Collection
    Public m_Loading As Boolean

    Friend WithEvents CheckBox10 As System.Windows.Forms.CheckBox
    Friend WithEvents ComboFieldType As System.Windows.Forms.ComboBox
    Friend WithEvents CheckVisibleEdit As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents TxtSelFieldName As System.Windows.Forms.TextBox
    Friend WithEvents TxtSelItemCls As System.Windows.Forms.TextBox
    Friend WithEvents ButtonSelbill As System.Windows.Forms.Button
    Friend WithEvents RadioSelBill As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton1 As System.Windows.Forms.RadioButton
    Friend WithEvents CheckBoxSave As System.Windows.Forms.CheckBox
    Friend WithEvents CheckVisible As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox2 As System.Windows.Forms.CheckBox
    Friend WithEvents TxtColName As System.Windows.Forms.TextBox
    Friend WithEvents TextBox4 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox3 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox2 As System.Windows.Forms.TextBox
    Friend WithEvents TxtHeadText As System.Windows.Forms.TextBox
    Friend WithEvents ComboColDataType As System.Windows.Forms.ComboBox
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents ComboBox7 As System.Windows.Forms.ComboBox
    Friend WithEvents ComboBox6 As System.Windows.Forms.ComboBox
    Friend WithEvents ComboBox5 As System.Windows.Forms.ComboBox
    Friend WithEvents ComboBox4 As System.Windows.Forms.ComboBox
    Friend WithEvents GroupBox6 As System.Windows.Forms.GroupBox


#Region "添加"
    Private Sub Addnew()
        ' m_Loading stays True until the last step, marking the span in which control values are
        ' set by code.
        m_Loading = True

        Me.TxtHeadText.Text = ""
        Me.TextBox2.Text = ""
        Me.TextBox3.Text = "4"

        If Me.m_FPage = 0 Then
            Me.TxtColName.Text = "FH"
        Else
            Me.TxtColName.Text = "FE"
        End If

        Me.GroupBox3.Enabled = True
        Me.GroupBox5.Enabled = True
        Me.GroupBox6.Enabled = True

        Me.ComboColDataType.Text = ""
        Me.RadioButton1.Checked = True
        Me.RadioButton1.Enabled = True
        Me.RadioSelBill.Enabled = True

        Me.CheckVisible.Checked = True
        Me.CheckVisibleEdit.Checked = True
        Me.ComboFieldType.Enabled = True

        ' A combo with nothing selected (-1) stays that way. Any other choice goes back to index
        ' 0, the blank entry InitCombo adds first.
        If Me.ComboFieldType.SelectedIndex <> 0 And Me.ComboFieldType.SelectedIndex <> -1 Then
            Me.ComboFieldType.SelectedIndex = 0
        End If

        Me.CheckBox10.Enabled = False
        Me.CheckBox10.Checked = False

        Me.GroupBox2.Enabled = True
        If Me.TxtSelItemCls.Text.Trim <> "" Then
            Me.TxtSelItemCls.Text = ""
        End If
        Me.TxtSelFieldName.Text = ""
        ' AddControl runs before the CheckBoxSave branch. For -5 it has already disabled that box,
        ' and the branch leaves it so.
        Me.AddControl()
        Me.ButtonSelbill.Enabled = False
        ' Codes -5, -8, -14 and -11 leave CheckBoxSave as it is. Code -7 forces it checked and
        ' disabled. Every other code enables and checks it.
        If Me.m_FType = -5 Or Me.m_FType = -8 Or Me.m_FType = -14 Then
        ElseIf Me.m_FType = -11 Then
        ElseIf Me.m_FType = -7 Then
            Me.CheckBoxSave.Enabled = False
            Me.CheckBoxSave.Checked = True
        Else
            Me.CheckBoxSave.Enabled = True
            Me.CheckBoxSave.Checked = True
        End If
        Me.m_SelItemCol = Nothing
        Me.m_Loading = False

    End Sub

    Private Sub AddControl()

        ' A positive m_FID locks the name and data type of an existing column. Zero or less leaves
        ' them editable.
        If Me.m_FID > 0 Then
            Me.TxtColName.ReadOnly = True
            Me.ComboColDataType.Enabled = False
            Me.TextBox4.Enabled = False
        Else
            Me.TxtColName.ReadOnly = False
            Me.ComboColDataType.Enabled = True
            Me.TextBox4.Enabled = True
        End If

        ' Codes -5 and -7 override the m_FID choice: the name and data type stay editable even for
        ' an existing column, while GroupBox3, CheckBoxSave and CheckBox2 are turned off.
        If Me.m_FType = -5 Or Me.m_FType = -7 Then
            Me.TxtColName.ReadOnly = False
            Me.GroupBox3.Enabled = False
            Me.ComboColDataType.Enabled = True
            Me.CheckBoxSave.Enabled = False
            Me.CheckBox2.Enabled = False
        End If
    End Sub

#End Region

    Private Sub InitCombo()
        Me.ComboColDataType.Items.Add("字符")
        Me.ComboColDataType.Items.Add("数字")
        Me.ComboColDataType.Items.Add("日期")
        Me.ComboColDataType.Items.Add("整数")
        ' And and Or do not short-circuit here, so Rows(0) of m_BsTransaction is read on every
        ' call, outside the Try. Its first table must hold at least one row.
        If Me.m_FPage = 0 _
        And ((Me.m_FType = -1 And Me.m_BsTransaction.Tables(0).Rows(0)("FHBillTypeID") = -141) _
        Or Me.m_FType = -3 Or Me.m_FType = -4 _
        Or Me.m_FType = -6 Or Me.m_FType = -9) Then
            '"权重生成销售,售后返修,执行时,定制设置单据模板增加导入图片按钮
            Me.ComboColDataType.Items.Add("图片")
            Me.ComboColDataType.Items.Add("按钮")
            Me.ComboColDataType.Items.Add("组合框")
        End If

        ' Index 0 is this blank entry, which Addnew reselects on reset.
        Me.ComboFieldType.Items.Add(" ")

        If Me.m_FPage = 0 Then
            Me.ComboFieldType.Items.Add("审核人一")
            Me.ComboFieldType.Items.Add("审核人二")
            Me.ComboFieldType.Items.Add("审核人三")
            Me.ComboFieldType.Items.Add("审核人四")
            Me.ComboFieldType.Items.Add("关闭/反关闭")
            Me.ComboFieldType.Items.Add("作废/反作废")
        Else
            Me.ComboFieldType.Items.Add("批号")
        End If
        Dim m_Dst As DataSet
        Dim i As Integer
        Dim m_Sql As String
        Try
            Me.ComboBox6.Items.Add("+")
            Me.ComboBox6.Items.Add("-")
            Me.ComboBox6.Items.Add("*")
            Me.ComboBox6.Items.Add("/")

            ' Only columns with coltype 2 or 5 and FEditType 0 are listed, ordered by fid, so the
            ' three operand combos share one ordering.
            m_Sql = "select * from bstemplate where ftype= " & Me.m_FTempID & " and (coltype=2 or coltype=5) and " & _
                    " FEditType=0 order by fid"
            m_Dst = BaseFunction.GetDataSet(m_Sql, "DefaultTable")
            Me.m_Ds = m_Dst
            If Not m_Dst Is Nothing Then
                For i = 0 To m_Dst.Tables(0).Rows.Count - 1
                    Me.ComboBox4.Items.Add(m_Dst.Tables(0).Rows(i)("HeadText"))
                    Me.ComboBox5.Items.Add(m_Dst.Tables(0).Rows(i)("HeadText"))
                    Me.ComboBox7.Items.Add(m_Dst.Tables(0).Rows(i)("HeadText"))
                Next
            End If
        Catch ex As Exception
            ' An error here leaves the combos filled only up to the failing row.
            BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

End Class
