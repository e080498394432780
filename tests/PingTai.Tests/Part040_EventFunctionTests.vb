Imports Pelbenor.PingTai.SyroDor

''' <summary>
''' 040's event functions other than SetFNo, each from a PTBaseFunctionExec row of a form (the
''' function and the event named by their rows in the PTBaseFunction catalogue of the seed), as
''' 007's ModPub.ExecEventFunction reaches them when the user works in the form, over the SQL
''' Server stand-in.
''' </summary>
<Collection("Database")>
Public Class Part040_EventFunctionTests
    Inherits SignedInTests

    Public Sub New(db As DatabaseFixture)
        MyBase.New("管理员", "")
        ' T40Item is created only when it is missing, then emptied and refilled. Each test
        ' therefore starts with exactly A1 (苹果, 3) and B2 (梨, 4).
        BaseFunction.ExecNoReturn("if object_id('T40Item') is null create table T40Item(FID int primary key, FNo varchar(50), FName varchar(50), FPrice decimal(18,2))" & vbCrLf &
            "delete from T40Item insert into T40Item values(1,'A1','苹果',3) insert into T40Item values(2,'B2','梨',4)")
    End Sub

    ' The row of form tempID that runs function func on event evt of field mapName (ids from the catalogue).
    Friend Shared Sub EventRow(tempID As Integer, func As String, evt As String, mapName As String, canShu As String, canShu2 As String, canShu3 As String)
        ' Any earlier row for the form is deleted first, so the form ends up with exactly one,
        ' with FID tempID*10 (94010 for 9401) and FHIndex 1. PTBaseFunction is joined with itself:
        ' min(f.FID) takes the id whose FHFuncName is func, and min(v.FID) takes the id whose FNo
        ' is evt. All values go in as parameters.
        BaseFunction.ExecParam("delete from PTBaseFunctionExec where FHTempID=@T insert into PTBaseFunctionExec(FID,FHTempID,FHFuncNoID,FHEventNoID,FHMapName,FHCanShu,FHCanShu2,FHCanShu3,FHIndex) " &
            "select @T*10,@T,min(f.FID),min(v.FID),@M,@C1,@C2,@C3,1 from PTBaseFunction f,PTBaseFunction v where f.FHFuncName=@F and v.FNo=@E",
            "@T", tempID, "@F", func, "@E", evt, "@M", mapName, "@C1", canShu, "@C2", canShu2, "@C3", canShu3)
    End Sub

    Private Shared Function Edit(Of T As Form)(tempID As Integer) As T
        Dim f As Object = Nothing
        ' ShowDialog False makes ShowEdit open the form without waiting on it. f is set only when
        ' ShowEdit returns the form.
        ModalDriver.Watch(Sub() f = New ClsPub().ShowEdit(tempID, 0, New Hashtable From {{"ShowDialog", False}, {"Parent", Nothing}}))
        ' Otherwise the form is found among the open forms by the name BaseEdit plus tempID.
        ' Single throws when there is no such form or more than one.
        If f Is Nothing Then f = Application.OpenForms.OfType(Of T)().Single(Function(x) x.Name = "BaseEdit" & tempID)
        Return CType(f, T)
    End Function

    ' A value typed into a grid cell and entered (the cell is validated).
    Friend Shared Sub TypeIntoCell(dg As DataGridView, row As Integer, col As String, text As String)
        ' The cell is made current and put in edit mode, the text goes into its editing control,
        ' and EndEdit commits it. That fires the grid's validation events as typing and Enter
        ' would.
        ModalDriver.Watch(Sub()
                              dg.CurrentCell = dg.Rows(row).Cells(col)
                              dg.BeginEdit(True)
                              dg.EditingControl.Text = text
                              dg.EndEdit()
                          End Sub)
    End Sub

    ''' <summary>
    ''' {0} becomes the field name. For FHItem the SQL is "select FName FHItemName,FPrice
    ''' FHItemPrice from T40Item where FNo='#FHItem#'". The aliases match the target fields passed
    ''' with it, and #FHItem# stands for the typed value, so A1 gives 苹果 and 3.
    ''' </summary>
    Private Const FillSql As String = "select FName {0}Name,FPrice {0}Price from T40Item where FNo='#{0}#'"

    <Fact>
    Public Sub FillRowDataBySQL_FillsTheFieldsOfACardAGridEditorAndABillLine()
        ' A card: the item number typed into its head field, then the user moves on.
        BaseFunction.ExecNoReturn("if object_id('T40Card') is null create table T40Card(FID int primary key, FNo varchar(50), FHItem varchar(50), FHItemName varchar(50), FHItemPrice decimal(18,2))")
        Part007_FormTests.Template(9401, -6, "T40Card", "", {"0|FID|内码|1", "0|FNo|编号|1", "0|FHItem|货品|1", "0|FHItemName|品名|1", "0|FHItemPrice|单价|2"})
        ' FHItem is both the field whose Leave event runs the function and the source of the
        ' value. The second list names the fields to fill, and the SQL is the last argument.
        EventRow(9401, "FillRowDataBySQL", "AEvHeadTextboxLeave", "FHItem", "FHItem", "FHItemName,FHItemPrice", String.Format(FillSql, "FHItem"))
        Dim card = Edit(Of BaseText)(9401)
        Try
            Dim item = card.GB.Controls("FHItem")
            ModalDriver.Watch(Sub()
                                  item.Focus()
                                  item.Text = "A1"
                                  ' Moving the focus to FNo makes FHItem lose focus, which raises
                                  ' the head textbox leave event the row is bound to.
                                  card.GB.Controls("FNo").Focus()
                              End Sub)
            Assert.Equal("苹果", card.GetHeadText("FHItemName"))
            Assert.Equal(3D, CDec(card.GetHeadText("FHItemPrice")))
        Finally
            card.Close()
        End Try
        ' A grid editor: the item number typed into the row's cell.
        BaseFunction.ExecNoReturn("if object_id('T40Grid') is null create table T40Grid(FID int primary key, FNo varchar(50), FEItem varchar(50), FEItemName varchar(50), FEItemPrice decimal(18,2))")
        Part007_FormTests.Template(9402, -2, "T40Grid", "", {"0|FID|内码|1", "0|FNo|编号|1", "0|FEItem|货品|1", "0|FEItemName|品名|1", "0|FEItemPrice|单价|2"})
        EventRow(9402, "FillRowDataBySQL", "AEvDGCellValidatedEnd", "FEItem", "FEItem", "FEItemName,FEItemPrice", String.Format(FillSql, "FEItem"))
        Dim grid = Edit(Of BaseDG)(9402)
        Try
            ' Row 0's FEItem cell gets B2, and ending the edit raises the cell validated event
            ' that runs the function.
            TypeIntoCell(grid.DG, 0, "FEItem", "B2")
            Assert.Equal("梨", grid.DG.GetGridCellValue(0, "FEItemName"))
            Assert.Equal(4D, CDec(grid.DG.GetGridCellValue(0, "FEItemPrice")))
        Finally
            grid.Close()
        End Try
        ' A bill: the item number typed into a line.
        BaseFunction.ExecNoReturn("if object_id('T40Bill') is null create table T40Bill(FID int primary key, FNo varchar(50))" & vbCrLf &
            "if object_id('T40BillE') is null create table T40BillE(FEID int, FEIndex int, FEItem varchar(50), FEItemName varchar(50), FEItemPrice decimal(18,2))")
        Part007_FormTests.Template(9403, -4, "T40Bill", "T40BillE", {"0|FID|内码|1", "0|FNo|单号|1", "1|FEID|单据|1", "1|FEIndex|行|1", "1|FEItem|货品|1", "1|FEItemName|品名|1", "1|FEItemPrice|单价|2"})
        EventRow(9403, "FillRowDataBySQL", "AEvDGCellValidatedEnd", "FEItem", "FEItem", "FEItemName,FEItemPrice", String.Format(FillSql, "FEItem"))
        Dim bill = Edit(Of BaseTextDG)(9403)
        Try
            TypeIntoCell(bill.DG, 0, "FEItem", "A1")
            Assert.Equal("苹果", bill.DG.GetGridCellValue(0, "FEItemName"))
            Assert.Equal(3D, CDec(bill.DG.GetGridCellValue(0, "FEItemPrice")))
        Finally
            bill.Close()
        End Try
    End Sub

    ' The user picks row row of the pick list (031's frmSelectItem) that open() shows.
    Private Shared Sub PickRow(row As Integer, open As Action)
        ModalDriver.RunModal(Of Pelbenor.PingTai.SelectItem.frmSelectItem)(
            Sub(f)
                ' The pick list uses the older DataGrid, so a row is chosen by setting CurrentCell
                ' to that row in column 0.
                CType(f.Controls.Find("DG", True)(0), DataGrid).CurrentCell = New DataGridCell(row, 0)
                Part013_PickListTests.PressSelect(f)
            End Sub,
            open)
    End Sub

    <Fact>
    Public Sub ShowDataForSelect_DoubleClickInACellPicksARowIntoTheGridEditor()
        BaseFunction.ExecNoReturn("if object_id('T40Grid') is null create table T40Grid(FID int primary key, FNo varchar(50), FEItem varchar(50), FEItemName varchar(50), FEItemPrice decimal(18,2))")
        Part007_FormTests.Template(9404, -2, "T40Grid", "", {"0|FID|内码|1", "0|FNo|编号|1", "0|FEItem|货品|1", "0|FEItemName|品名|1", "0|FEItemPrice|单价|2"})
        ' The list pairs each field with a caption ("FEItem,编号;FEItemName,品名"). The SQL aliases
        ' equal the grid's field names, so the picked row fills FEItem, FEItemName and
        ' FEItemPrice.
        EventRow(9404, "ShowDataForSelect", "AEvDGTextDoubleClick", "FEItem", "", "FEItem,编号;FEItemName,品名",
                 "select FNo FEItem,FName FEItemName,FPrice FEItemPrice from T40Item order by FNo")
        Dim grid = Edit(Of BaseDG)(9404)
        Try
            ModalDriver.Watch(Sub()
                                  grid.DG.CurrentCell = grid.DG.Rows(0).Cells("FEItem")
                                  ' BeginEdit creates the editing control that receives the double
                                  ' click below.
                                  grid.DG.BeginEdit(True)
                              End Sub)
            Dim editor = grid.DG.EditingControl
            ' OnDoubleClick is protected, so it is invoked by reflection to raise DoubleClick on
            ' the editor. Row 1 of the list, ordered by FNo, is B2.
            PickRow(1, Sub() GetType(Control).GetMethod("OnDoubleClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(editor, {EventArgs.Empty}))
            Assert.Equal("B2", editor.Text)
            Assert.Equal("梨", grid.DG.GetGridCellValue(0, "FEItemName"))
            Assert.Equal(4D, CDec(grid.DG.GetGridCellValue(0, "FEItemPrice")))
        Finally
            grid.Close()
        End Try
    End Sub

    <Fact>
    Public Sub SelectItem_DoubleClickOnAHeadFieldPicksARowIntoTheCard()
        BaseFunction.ExecNoReturn("if object_id('T40Card') is null create table T40Card(FID int primary key, FNo varchar(50), FHItem varchar(50), FHItemName varchar(50), FHItemPrice decimal(18,2))")
        Part007_FormTests.Template(9405, -6, "T40Card", "", {"0|FID|内码|1", "0|FNo|编号|1", "0|FHItem|货品|1", "0|FHItemName|品名|1", "0|FHItemPrice|单价|2"})
        EventRow(9405, "SelectItem", "AEvheadTextboxDoubleClick", "FHItem", "", "FHItem,编号;FHItemName,品名",
                 "select FNo FHItem,FName FHItemName,FPrice FHItemPrice from T40Item order by FNo")
        Dim card = Edit(Of BaseText)(9405)
        Try
            Dim item = card.GB.Controls("FHItem")
            ' The double click is raised on the head field itself, and row 1 of the list ordered
            ' by FNo is B2, so all three head fields are filled from that row.
            PickRow(1, Sub() GetType(Control).GetMethod("OnDoubleClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(item, {EventArgs.Empty}))
            Assert.Equal("B2", card.GetHeadText("FHItem"))
            Assert.Equal("梨", card.GetHeadText("FHItemName"))
            Assert.Equal(4D, CDec(card.GetHeadText("FHItemPrice")))
        Finally
            card.Close()
        End Try
    End Sub

    <Fact>
    Public Sub ButtionClick_View_ListButtonRunsTheSqlForEachSelectedRow()
        BaseFunction.ExecNoReturn("if object_id('T40List') is null create table T40List(FID int primary key, FNo varchar(50), FName varchar(50))" & vbCrLf &
            "delete from T40List insert into T40List values(1,'L1','新') insert into T40List values(2,'L2','新') insert into T40List values(3,'L3','新')")
        Part007_FormTests.Template(9406, -6, "T40List", "", {"0|FID|内码|1", "0|FNo|编号|1", "0|FName|状态|1"})
        Part007_FormTests.Buttons(9406, 1, "Reflesh,ChaKan,Exits")
        ' The first two parts of the parameter are the two message texts checked below. #FNo# in
        ' the update is replaced by the FNo of each selected row in turn.
        EventRow(9406, "ButtionClick_View", "AEvButtonClick", "ChaKan", "标记选中的记录?;已标记;true", "FNo", "update T40List set FName='已看' where FNo='#FNo#'")
        Dim list = OpenForm(Of BaseDGView)(9406)
        Try
            ' Click returns the message texts shown; a refresh shows none.
            Assert.Empty(Click(list.DgView.TS, "Reflesh"))
            Dim dg = list.DgView.DG
            dg.ClearSelection()
            For Each r As DataGridViewRow In dg.Rows
                ' Every row except L2 is selected.
                r.Selected = CStr(r.Cells("FNo").Value) <> "L2"
            Next
            ' The confirmation is answered Yes, and then the done message follows.
            Assert.Equal({"标记选中的记录?", "已标记"}, Click(list.DgView.TS, "ChaKan", DialogResult.Yes))
            ' L2 stays 新, which shows that only the selected rows were updated. The rows are
            ' sorted so that the grid's order does not matter.
            Assert.Equal({"L1|已看", "L2|新", "L3|已看"}, list.DgView.m_Ds.Tables(0).Rows.Cast(Of DataRow).Select(Function(r) r("FNo") & "|" & r("FName")).OrderBy(Function(x) x).ToArray())
        Finally
            list.Close()
        End Try
    End Sub

    <Fact>
    Public Sub ImportsFromTextFile_BillButtonFillsTheLinesFromAFile()
        BaseFunction.ExecNoReturn("if object_id('T40Imp') is null create table T40Imp(FID int primary key, FNo varchar(50))" & vbCrLf &
            "if object_id('T40ImpE') is null create table T40ImpE(FEID int, FEIndex int, FEItem varchar(50), FEItemName varchar(50), FEQty decimal(18,2))")
        Part007_FormTests.Template(9407, -4, "T40Imp", "T40ImpE", {"0|FID|内码|1", "0|FNo|单号|1", "1|FEID|单据|1", "1|FEIndex|行|1", "1|FEItem|货品|1", "1|FEItemName|品名|1", "1|FEQty|数量|2"})
        Part007_FormTests.Buttons(9407, 2, "Save,DaoRuText,Exits")
        ' FEItem,FEQty names the fields of each record in the file. The SQL reads them from #Temp,
        ' adds the name from T40Item and orders by FEItem, so A1 comes before B2 though the file
        ' lists B2 first.
        EventRow(9407, "ImportsFromTextFile", "AEvButtonClick", "DaoRuText", "", "FEItem,FEQty",
                 "select a.FEItem,b.FName FEItemName,a.FEQty from #Temp a join T40Item b on a.FEItem=b.FNo order by a.FEItem")
        Dim file As String = IO.Path.Combine(IO.Path.GetTempPath(), "pt040-" & Guid.NewGuid().ToString("N") & ".txt")
        ' Records are split by ";" and fields by ",", in the order FEItem, FEQty: B2 with 5 and A1
        ' with 2.
        IO.File.WriteAllText(file, "B2,5;A1,2")
        Dim bill = Edit(Of BaseTextDG)(9407)
        Try
            ' PickFile answers the file dialog that the button opens with this path.
            ModalDriver.PickFile(file, Sub() Click(bill.TS, "DaoRuText"))
            ' The grid's new row is left out, so only the imported lines are compared.
            Dim lines = bill.DG.Rows.Cast(Of DataGridViewRow).Where(Function(r) Not r.IsNewRow).Select(Function(r) r.Cells("FEItem").Value & "|" & r.Cells("FEItemName").Value & "|" & CDec(r.Cells("FEQty").Value)).ToArray()
            Assert.Equal({"A1|苹果|2", "B2|梨|5"}, lines)
        Finally
            bill.Close()
            ' The temp file is deleted even when an assertion fails.
            IO.File.Delete(file)
        End Try
    End Sub

    ' 040's field picker (frmShowHeadText) as the bill's button opens it; work runs in it.
    Private Shared Sub InFieldPicker(bill As BaseTextDG, work As Action(Of CalsaVan.PublicEventFunction.frmShowHeadText))
        ' work runs inside the picker that the XuanZiDuan button opens, and the list RunModal
        ' returns must be empty.
        Assert.Empty(ModalDriver.RunModal(Of CalsaVan.PublicEventFunction.frmShowHeadText, List(Of String))(work, Function() Click(bill.TS, "XuanZiDuan")))
    End Sub

    <Fact>
    Public Sub ShowTemplateForSelect_FieldsPickedForTheBillAreSavedAndShownAgain()
        BaseFunction.ExecNoReturn("if object_id('T40Pick') is null create table T40Pick(FID int primary key, FNo varchar(50))" & vbCrLf &
            "if object_id('T40PickE') is null create table T40PickE(FEID int, FEIndex int, FEItem varchar(50), FEQty decimal(18,2))")
        Part007_FormTests.Template(9408, -4, "T40Pick", "T40PickE", {"0|FID|内码|1", "0|FNo|单号|1", "1|FEID|单据|1", "1|FEIndex|行|1", "1|FEItem|货品|1", "1|FEQty|数量|2"})
        Part007_FormTests.Buttons(9408, 2, "Save,XuanZiDuan,Exits")
        ' The row of function 11 on event 85 that frmShowHeadText reads back; its SQL keeps the picked fields in it.
        EventRow(9408, "ShowTemplateForSelect", "AEvButtonClick", "XuanZiDuan", "select HeadText,MapName from bstemplate where ftype=9408 and fpage=1 order by findex", "",
                 "update PTBaseFunctionExec set FHCanShu2='#FValue#' where FHTempID=9408 and FHFuncNoID=11 and FHEventNoID=85")
        Dim bill = Edit(Of BaseTextDG)(9408)
        Try
            InFieldPicker(bill, Sub(f)
                                    ModalDriver.RunModal(Of Pelbenor.PingTai.SelectItem.frmSelectItem)(
                                        Sub(p)
                                            Dim dg = CType(p.Controls.Find("DG", True)(0), DataGrid)
                                            ' Rows 2 and 3 of the pick list are selected; the
                                            ' asserted text shows they are the 货品 and 数量 fields.
                                            dg.Select(2)
                                            dg.Select(3)
                                            Part013_PickListTests.PressSelect(p)
                                        End Sub,
                                        Sub() CType(f.Controls.Find("Button1", True)(0), Button).PerformClick())
                                    ' The picker shows the captions of the fields picked.
                                    Assert.Equal("货品,数量", f.Controls.Find("TextBox1", True)(0).Text)
                                    Assert.Equal({"保存成功"}, ModalDriver.Boxes(Sub() CType(f.Controls.Find("Button3", True)(0), Button).PerformClick()))
                                End Sub)
            ' The row keeps the map names, not the captions that the picker showed.
            Assert.Equal("FEItem,FEQty", BaseFunction.ExecReturnName("select FHCanShu2 from PTBaseFunctionExec where FHTempID=9408", "FHCanShu2"))
            ' Opened again, the picker shows the captions of the fields saved in the row.
            InFieldPicker(bill, Sub(f) Assert.Equal("货品,数量", f.Controls.Find("TextBox1", True)(0).Text))
        Finally
            bill.Close()
        End Try
    End Sub
End Class
