Imports Pelbenor.PingTai.FormConfig

''' <summary>
''' 042 FrmSetUp, the grid settings dialog, against the SQL Server stand-in: column order,
''' visibility and frozen column saved on OK and shown again on the next opening; the bill's
''' shared options copied from SysItemBase into SysItem once.
''' </summary>
<Collection("Database")>
Public Class Part042_SetUpTests
    Public Sub New(db As DatabaseFixture)
    End Sub

    ' Opens the dialog as the list's "Setup" button does, runs work on it once it is shown.
    Private Shared Sub InSetUp(tempID As Integer, saveKey As String, headCol As Collection, work As Action(Of FrmSetUp))
        Dim bt As New DataTable
        bt.Columns.Add("FID", GetType(Integer)) : bt.Columns.Add("FType", GetType(Integer)) : bt.Columns.Add("FHBillTypeID", GetType(Integer))
        bt.Rows.Add(tempID, PelbeNorEnum.BillType.Dg, 0)
        Dim btDs As New DataSet
        btDs.Tables.Add(bt)
        ModalDriver.RunModal(Of FrmSetUp)(
            work,
            Sub()
                Using f As New FrmSetUp With {.m_FSaveKey = saveKey, .m_FType = 1, .m_FTempID = tempID, .m_BstransactionDs = btDs, .m_HeadCol = headCol}
                    f.ShowDialog()
                End Using
            End Sub)
    End Sub

    <Fact>
    Public Sub Column_settings_saved_on_OK_are_shown_again_and_options_are_copied_once()
        Dim dir As String = IO.Path.Combine(IO.Path.GetTempPath(), "Part042" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(dir)
        PelbeNorEnum.g_AppPath = dir
        ' As the login loads it: the relations list of the quick-find combo.
        LoadFilterNames(-1000105)
        BaseFunction.ExecNoReturn("insert into SysItemBase(FID,FNo,FHeadText,FHValue,FHRealValue,FHKey,FHName,FHQTKJ) values(900,'900','打印后关闭','0','0','CloseAfterPrint','打印后关闭',1)")
        Dim headCol As New Collection
        For Each c In {"A,甲", "B,乙", "C,丙"}
            Dim h = BaseFunction.PackageHeadText(c.Split(","c)(0), c.Split(","c)(1))
            h("FEditType") = 0
            headCol.Add(h)
        Next
        Try
            InSetUp(4201, "BaseDGView4201", headCol,
                Sub(f)
                    Dim lv = Ctl(Of ListView)(f, "lvHead")
                    Assert.Equal({"甲", "乙", "丙"}, lv.Items.Cast(Of ListViewItem)().Select(Function(i) i.Text).ToArray())
                    Dim options = Ctl(Of DataGridView)(Ctl(Of Control)(f, "CSLG"), "DG")
                    Assert.Contains("打印后关闭", options.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells("FHeadText").Value)))
                    lv.Items(1).Checked = False
                    lv.FocusedItem = lv.Items(2)
                    Ctl(Of Button)(f, "Button1").PerformClick()   ' up
                    Ctl(Of TextBox)(f, "TextBox1").Text = "1"
                    Ctl(Of Button)(f, "Button3").PerformClick()   ' OK
                End Sub)
            InSetUp(4201, "BaseDGView4201", headCol,
                Sub(f)
                    Dim lv = Ctl(Of ListView)(f, "lvHead")
                    Assert.Equal({"甲", "丙", "乙"}, lv.Items.Cast(Of ListViewItem)().Select(Function(i) i.Text).ToArray())
                    Assert.Equal({True, True, False}, lv.Items.Cast(Of ListViewItem)().Select(Function(i) i.Checked).ToArray())
                    Assert.Equal("1", Ctl(Of TextBox)(f, "TextBox1").Text)
                End Sub)
            Assert.Equal("1", BaseFunction.ExecReturnName("select count(*) N from SysItem where FBillID=4201 and FHKey='CloseAfterPrint'", "N").ToString)
        Finally
            IO.Directory.Delete(dir, True)
        End Try
    End Sub
End Class
