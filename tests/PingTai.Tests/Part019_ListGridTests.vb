Imports PelbeNor.PingTai.ListGrid

''' <summary>
''' 019 PelbeNorListGrid: name/value rows (as SysItem rows reach 042 and 014) edited through their
''' typed editors and read back with their stored values.
''' </summary>
Public Class Part019_ListGridTests

    ' Shows a list grid on host, filled with the rows {FHeadText, FHValue, FNo, FHListValue,
    ' FHRealValue, FHColTypeID}.
    Private Shared Function Shown(host As Form, ParamArray rows()() As Object) As PelbeNorListGrid
        Dim dt As New DataTable
        For Each n As String In {"FHeadText", "FHValue", "FNo", "FHListValue", "FHRealValue"}
            dt.Columns.Add(n)
        Next
        dt.Columns.Add("FHColTypeID", GetType(Integer))
        For Each r In rows
            dt.Rows.Add(r)
        Next
        Dim ds As New DataSet
        ds.Tables.Add(dt)
        Dim lg As New PelbeNorListGrid With {.Dock = DockStyle.Fill}
        host.Controls.Add(lg)
        host.Show()
        lg.InitRun()
        lg.FillData(ds)
        Return lg
    End Function

    <Fact>
    Public Sub Typed_rows_are_edited_through_their_editors_and_read_back_with_stored_values()
        Using host As New Form
            Dim lg = Shown(host, {"名称", "张三", "1", "", "", -100},
                                 {"颜色", "红", "2", "红,蓝|R,B", "R", -101},
                                 {"启用", "否", "3", "", "0", -102},
                                 {"日期", "2024-01-02", "4", "", "", -103})
            Dim dg = CType(lg.Controls.Find("DG", True)(0), DataGridView)
            Dim cb = CType(lg.Controls.Find("CB", True)(0), ComboBox)
            Dim cbc = CType(lg.Controls.Find("CBC", True)(0), ComboBox)
            Dim dtp = CType(lg.Controls.Find("DT", True)(0), DateTimePicker)

            Assert.False(dg.Rows(0).Cells("FHValue").ReadOnly)
            Assert.True(dg.Rows(1).Cells("FHValue").ReadOnly)   ' typed rows change only through their editor

            dg.CurrentCell = dg.Rows(1).Cells("FHValue")
            Assert.True(cb.Visible)
            Assert.Equal({"红", "蓝"}, cb.Items.Cast(Of Object).Select(Function(o) o.ToString()).ToArray())
            cb.SelectedIndex = 1
            dg.CurrentCell = dg.Rows(2).Cells("FHValue")
            Assert.False(cb.Visible)
            Assert.True(cbc.Visible)
            cbc.SelectedIndex = 0
            dg.CurrentCell = dg.Rows(3).Cells("FHValue")
            Assert.True(dtp.Visible)
            dtp.Value = New Date(2025, 6, 7)
            lg.EndDGEdit()

            Dim data = lg.GetAllGridData()
            Assert.Equal("张三", data(1)("FHRealValue"))
            Assert.Equal("蓝", data(2)("FHValue"))
            Assert.Equal("B", data(2)("FHRealValue"))
            Assert.Equal("是", data(3)("FHValue"))
            Assert.Equal(1, data(3)("FHRealValue"))
            Assert.Equal("2025-06-07", data(4)("FHValue"))
        End Using
    End Sub

    <Fact>
    Public Sub List_row_with_no_choice_made_reads_back_empty_and_other_rows_still_come_back()
        ' A list row whose shown text is none of its choices (here empty) reads back with an
        ' empty stored value; the call still returns every row and reports no error.
        Using host As New Form
            Dim lg = Shown(host, {"名称", "张三", "1", "", "", -100},
                                 {"颜色", "", "2", "红,蓝|R,B", "", -101})

            Dim data As Collection = Nothing
            Assert.Empty(ModalDriver.Boxes(Sub() data = lg.GetAllGridData()))
            Assert.NotNull(data)
            Assert.Equal(2, data.Count)
            Assert.Equal("张三", data(1)("FHRealValue"))
            Assert.Equal("", data(2)("FHRealValue"))
        End Using
    End Sub
End Class
