' The filter dialog's missing piece: its controls (no piece creates them), their wiring (no piece
' has a Handles clause) and Run.
Partial Public Class Filter

    Public m_RightDataRow As DataSet

    Public Sub New()
        InitControls()
    End Sub

    Private Sub InitControls()
        DG = New Pelbenor.PingTai.DataGridEdit.GalriFen
        DG1 = New Pelbenor.PingTai.DataGridEdit.GalriFen
        CsFilter = New Pelbenor.PingTai.DataGridEdit.CSGroupBox
        ComboBox1 = New ComboBox : ComboBox2 = New ComboBox : ComboBox3 = New ComboBox
        ComboBox4 = New ComboBox : ComboBox5 = New ComboBox : ComboBox6 = New ComboBox
        ComboBox7 = New ComboBox : ComboBox8 = New ComboBox : ComboBox9 = New ComboBox
        CheckBox1 = New CheckBox
        Label1 = New Label : Label2 = New Label : Label3 = New Label : Label4 = New Label : Label5 = New Label
        Label6 = New Label : Label7 = New Label : Label8 = New Label : Label9 = New Label
        Button1 = New Button : Button3 = New Button : Button4 = New Button : Button5 = New Button
        Timer1 = New Timer
        Text = "过滤"
        ClientSize = New Size(640, 420)
        StartPosition = FormStartPosition.CenterScreen
        Dim Bottom As New FlowLayoutPanel
        Bottom.Dock = DockStyle.Bottom
        Bottom.FlowDirection = FlowDirection.RightToLeft
        Bottom.Height = 34
        Button1.Text = "确定" : Button1.Name = "Button1"
        Button3.Text = "保存方案" : Button3.Name = "Button3"
        Button4.Text = "删除方案" : Button4.Name = "Button4"
        Button5.Text = "应用" : Button5.Name = "Button5"
        CheckBox1.Text = "只显示部分数据"
        Bottom.Controls.AddRange(New Control() {Button1, Button5, Button4, Button3, CheckBox1})
        DG.Name = "DG" : DG.Dock = DockStyle.Fill
        DG1.Name = "DG1" : DG1.Dock = DockStyle.Bottom : DG1.Height = 110
        CsFilter.Name = "CsFilter" : CsFilter.Dock = DockStyle.Fill : CsFilter.Visible = False
        Controls.Add(DG)
        Controls.Add(CsFilter)
        Controls.Add(DG1)
        Controls.Add(Bottom)
        AcceptButton = Button1
        ' The form's binding context made now: under Mono one made while the grid opens its logic
        ' list (the first cell) rebinds the grid and stores "System.Data.DataRowView" there.
        BindingContext = New BindingContext
        AddHandler Load, AddressOf Filter_Load
        AddHandler FormClosing, AddressOf Filter_FormClosing
        AddHandler Button1.Click, AddressOf Button1_Click
        AddHandler Button3.Click, AddressOf Button3_Click
        AddHandler Button4.Click, AddressOf Button4_Click
        AddHandler Button5.Click, AddressOf Button5_Click
        AddHandler Timer1.Tick, AddressOf Timer1_Tick
        AddHandler CheckBox1.CheckedChanged, AddressOf CheckBox1_CheckedChanged
        AddHandler DG.AEvDGCellValidatedEnd, AddressOf DG_AEvDGCellValidatedEnd
        AddHandler DG.AEvDGTextBoxKeyDown, AddressOf DG_AEvDGTextBoxKeyDown
        AddHandler DG1.AEvDGTextBoxKeyDown, AddressOf DG1_AEvDGTextBoxKeyDown
        AddHandler DG.AEvDGTextDoubleClick, AddressOf DG_AEvDGTextDoubleClick
        AddHandler DG1.AEvDGTextDoubleClick, AddressOf DG1_AEvDGTextDoubleClick
    End Sub

    ''' <summary>Fills the filter and order grids from the templates and the saved settings.</summary>
    Public Sub Run()
        Try
            ' The user's filter choices are kept in FilterSetting.ini of the program folder, as the modules keep theirs.
            If m_Path = "" Then m_Path = GetAppPath() & "\FilterSetting.ini"
            If m_BsTemplateDs Is Nothing Then m_BsTemplateDs = GetBsTemplate(m_TempID)
            If m_BsTransactionDs Is Nothing Then m_BsTransactionDs = GetBsTransaction(m_TempID)
            If m_BsFilterDs Is Nothing Then m_BsFilterDs = GetDataSet("select a.*,a.HeadText FHeadText from bstemplate a where a.ftype=" & m_TempID & " and a.FIsFilter<>0 order by a.fpage,a.FIndex,a.FID", "DefaultTable")
            m_FType = m_BsTransactionDs.Tables(0).Rows(0)("FType")
            ' The condition grid and the order grid take their columns from the system templates -104 and -107.
            DG.m_TempID = -104 : DG.m_FPage = 0 : DG.InitRun()
            DG1.m_TempID = -107 : DG1.m_FPage = 0 : DG1.InitRun()
            PackageFilter(0)
            PackageOrder(0)
            SetInitSetting()
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

End Class
