Imports Pelbenor.PingTai.PelbeNorDataView

''' <summary>
''' 009 PelbeNorDataGridView: a grid built from template rows (as BsTemplate gives them) and its
''' column widths and order kept in ini files. No database. The group tree (PelbeNorTreeView.Run)
''' reads tgroup and waits for the SQL Server stand-in.
''' </summary>
Public Class Part009_GridTests

    ' BsTemplate-shaped rows: MapName, HeadText, ColType and the flags the grid reads.
    Private Shared Function Template(ParamArray cols()() As Object) As Collection
        Dim dt As New DataTable
        For Each n As String In {"MapName", "HeadText", "SelFieldName", "SelItemCls", "FHFormat", "FHProperty"}
            dt.Columns.Add(n, GetType(String))
        Next
        For Each n As String In {"ColType", "Visible", "FVisibleEdit", "FReadOnly", "FMustInput", "FDec", "FIsSum", "FPage", "SelParentID"}
            dt.Columns.Add(n, GetType(Integer))
        Next
        For Each c In cols
            ' c = {MapName, HeadText, ColType, FReadOnly, FMustInput, FDec}
            dt.Rows.Add(c(0), c(1), c(0), "", "", "", c(2), 1, 1, c(3), c(4), c(5), 0, 0, 0)
        Next
        Return BaseFunction.PackageDatableToCollection(dt)
    End Function

    Private Shared Function NewGrid(headCol As Collection, host As Form) As PelbeNorDataGridView
        Dim dg As New PelbeNorDataGridView With {.Dock = DockStyle.Fill}
        host.Controls.Add(dg)
        host.Show()
        dg.m_HeadCol = headCol
        dg.InitRun()
        Return dg
    End Function

    <Fact>
    Public Sub Template_grid_builds_typed_columns_and_formats_the_rows()
        Dim headCol = Template({"FID", "ID", PelbeNorEnum.ColumnType.identity, 0, 0, 0},
                               {"FName", "名称", PelbeNorEnum.ColumnType.Text, 0, 1, 0},
                               {"FQty", "数量", PelbeNorEnum.ColumnType.Amount, 1, 0, 2},
                               {"FDate", "日期", PelbeNorEnum.ColumnType.Date, 0, 0, 0},
                               {"FOk", "审核", PelbeNorEnum.ColumnType.check, 0, 0, 0})
        Dim data As New DataTable
        data.Columns.Add("FID", GetType(Integer)) : data.Columns.Add("FName") : data.Columns.Add("FQty", GetType(Double))
        data.Columns.Add("FDate", GetType(Date)) : data.Columns.Add("FOk", GetType(Integer))
        data.Rows.Add(1, "螺丝", 3.14159, New Date(2024, 3, 5), 1)
        data.Rows.Add(2, "螺母", 2, New Date(2024, 12, 31), 0)

        Using host As New Form
            Dim dg = NewGrid(headCol, host)
            dg.m_DataTable = data

            Assert.Equal(5, dg.Columns.Count)
            Assert.False(dg.Columns("FID").Visible)
            Assert.Equal("名称*", dg.Columns("FName").HeaderText)
            Assert.Equal(Color.Bisque, dg.Columns("FQty").DefaultCellStyle.BackColor)
            Assert.IsType(Of Pelbenor.PingTai.DataGridViewDateTime.DataGridViewDateTimeColumn)(dg.Columns("FDate"))
            Assert.IsType(Of DataGridViewCheckBoxColumn)(dg.Columns("FOk"))
            Assert.Equal(3, dg.RowCount)   ' an editable grid keeps a blank row for input
            Assert.Equal(3.14, CDbl(dg.Rows(0).Cells("FQty").Value))
            Assert.Equal("2024-03-05", dg.Rows(0).Cells("FDate").Value)
            Assert.Equal("2024-12-31", dg.Rows(1).Cells("FDate").Value)
            Assert.Equal(True, dg.Rows(0).Cells("FOk").Value)
            Assert.Equal(False, dg.Rows(1).Cells("FOk").Value)
            Assert.Equal("螺母", dg.Rows(1).Cells("FName").Value)
        End Using
    End Sub

    <Fact>
    Public Sub Saved_column_widths_and_hidden_columns_are_applied()
        ' The ini files as the settings dialog (042) and SaveColWidth write them, in the program
        ' folder (g_AppPath). SaveColWidth itself writes beside the executable, which here is the
        ' SDK's test host, so the files are written directly.
        Dim dir As String = IO.Path.Combine(IO.Path.GetTempPath(), "Part009" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(dir)
        PelbeNorEnum.g_AppPath = dir
        Dim key As String = "BaseDGView1001"
        BaseFunction.SaveSettingIniFile(dir & "\DataGridColWidth.ini", "ColWidth", key, ",50,60,70")
        BaseFunction.SaveSettingIniFile(dir & "\ColVisibleSetting.ini", "ColVisible", key, "True,A,False,B,True,C")
        Dim headCol = Template({"A", "甲", PelbeNorEnum.ColumnType.Text, 0, 0, 0},
                               {"B", "乙", PelbeNorEnum.ColumnType.Text, 0, 0, 0},
                               {"C", "丙", PelbeNorEnum.ColumnType.Text, 0, 0, 0})
        Try
            Using host As New Form
                Dim dg = NewGrid(headCol, host)
                dg.SetColWidth(key)
                dg.SetDGColVisible(key)
                Assert.Equal({50, 60, 70}, {dg.Columns("A").Width, dg.Columns("B").Width, dg.Columns("C").Width})
                Assert.Equal({True, False, True}, {dg.Columns("A").Visible, dg.Columns("B").Visible, dg.Columns("C").Visible})
            End Using
        Finally
            IO.Directory.Delete(dir, True)
        End Try
    End Sub
End Class
