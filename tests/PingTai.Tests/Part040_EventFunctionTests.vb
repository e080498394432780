Imports Pelbenor.PingTai.SyroDor

''' <summary>
''' 040's event functions other than SetFNo, each from a PTBaseFunctionExec row of a form (the
''' function and the event named by their rows in the PTBaseFunction catalogue of the seed), as
''' 007's ModPub.ExecEventFunction reaches them when the user works in the form, over the SQL
''' Server stand-in.
''' </summary>
<Collection("Database")>
Public Class Part040_EventFunctionTests
    Implements IDisposable
    Private ReadOnly m_Saved As Object()

    Public Sub New(db As DatabaseFixture)
        m_Saved = Part006_DesignerTests.SignIn()
        BaseFunction.ExecNoReturn("if object_id('T40Item') is null create table T40Item(FID int primary key, FNo varchar(50), FName varchar(50), FPrice decimal(18,2))" & vbCrLf &
            "delete from T40Item insert into T40Item values(1,'A1','苹果',3) insert into T40Item values(2,'B2','梨',4)")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Part006_DesignerTests.SignOut(m_Saved)
    End Sub

    ' The row of form tempID that runs function func on event evt of field mapName (ids from the catalogue).
    Private Shared Sub EventRow(tempID As Integer, func As String, evt As String, mapName As String, canShu As String, canShu2 As String, canShu3 As String)
        BaseFunction.ExecParam("delete from PTBaseFunctionExec where FHTempID=@T insert into PTBaseFunctionExec(FID,FHTempID,FHFuncNoID,FHEventNoID,FHMapName,FHCanShu,FHCanShu2,FHCanShu3,FHIndex) " &
            "select @T*10,@T,f.FID,v.FID,@M,@C1,@C2,@C3,1 from PTBaseFunction f,PTBaseFunction v where f.FHFuncName=@F and v.FNo=@E",
            "@T", tempID, "@F", func, "@E", evt, "@M", mapName, "@C1", canShu, "@C2", canShu2, "@C3", canShu3)
    End Sub

    Private Shared Function Edit(Of T As Form)(tempID As Integer) As T
        Dim f As Object = Nothing
        ModalDriver.Watch(Sub() f = New ClsPub().ShowEdit(tempID, 0, New Hashtable From {{"ShowDialog", False}, {"Parent", Nothing}}))
        If f Is Nothing Then f = Application.OpenForms.OfType(Of T)().Single(Function(x) x.Name = "BaseEdit" & tempID)
        Return CType(f, T)
    End Function

    ' A value typed into a grid cell, then the user moves to the next column (the cell is validated).
    Private Shared Sub TypeIntoCell(dg As DataGridView, row As Integer, col As String, text As String)
        ModalDriver.Watch(Sub()
                              dg.CurrentCell = dg.Rows(row).Cells(col)
                              dg.BeginEdit(True)
                              dg.EditingControl.Text = text
                              dg.CurrentCell = dg.Rows(row).Cells(dg.Columns(col).Index + 1)
                          End Sub)
    End Sub

    Private Const FillSql As String = "select FName {0}Name,FPrice {0}Price from T40Item where FNo='#{0}#'"

    <Fact>
    Public Sub FillRowDataBySQL_FillsTheFieldsOfACardAGridEditorAndABillLine()
        ' A card: the item number typed into its head field, then the user moves on.
        BaseFunction.ExecNoReturn("if object_id('T40Card') is null create table T40Card(FID int primary key, FNo varchar(50), FHItem varchar(50), FHItemName varchar(50), FHItemPrice decimal(18,2))")
        Part007_FormTests.Template(9401, -6, "T40Card", "", {"0|FID|内码|1", "0|FNo|编号|1", "0|FHItem|货品|1", "0|FHItemName|品名|1", "0|FHItemPrice|单价|2"})
        EventRow(9401, "FillRowDataBySQL", "AEvHeadTextboxLeave", "FHItem", "FHItem", "FHItemName,FHItemPrice", String.Format(FillSql, "FHItem"))
        Dim card = Edit(Of BaseText)(9401)
        Try
            Dim item = card.GB.Controls("FHItem")
            ModalDriver.Watch(Sub()
                                  item.Focus()
                                  item.Text = "A1"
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
End Class
