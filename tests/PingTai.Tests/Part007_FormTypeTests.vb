Imports Pelbenor.PingTai.SyroDor

''' <summary>
''' The other 007 form types opened as the program opens them (ClsPub.ShowFrom / ShowEdit) on seeded
''' rows, against the SQL Server stand-in: each opens and shows what the tables hold.
''' </summary>
<Collection("Database")>
Public Class Part007_FormTypeTests
    Inherits SignedInTests

    Public Sub New(db As DatabaseFixture)
    End Sub

    ' Table T<id> (FID, FNo, FName, FParentID) with rows A1 甲, A2 乙 under tree group <id>1 (tgroup type <id>), its
    ' BsTransaction row and one BsTemplate row per "page|MapName|HeadText|ColType|SelItemCls|SelFieldName".
    Private Shared Sub Seed(id As Integer, fType As Integer, fields As String(), Optional entry As String = "")
        Dim t = "T" & id, g = id * 10 + 1
        Dim sql As String = "if object_id('" & t & "') is null create table " & t & "(FID int primary key, FNo varchar(50), FName varchar(50), FParentID int)" & vbCrLf &
            "delete from " & t & " insert into " & t & " values(1,'A1','甲'," & g & ") insert into " & t & " values(2,'A2','乙'," & g & ")" & vbCrLf &
            "delete from tgroup where FType=" & id & " insert into tgroup(FID,FNo,FName,FType,FParentID,FVisible) values(" & g & ",'G1','一组'," & id & ",0,1)" & vbCrLf &
            "delete from BsTransaction where FID=" & id & " delete from BsTemplate where FType=" & id & vbCrLf &
            "insert into BsTransaction(FID,FNo,FType,FParentID,FFormName,FDescription,FHeadTable,FEntryTable,FTreeText,FGroupType) values(" &
            id & ",'" & id & "'," & fType & ",1,'F" & id & "','F" & id & "','" & t & "','" & entry & "','全部'," & id & ")"
        For i As Integer = 0 To fields.Length - 1
            Dim p = (fields(i) & "||").Split("|"c)
            sql &= vbCrLf & "insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,SelItemCls,SelFieldName,Visible,CtlTop,CtlLeft,CtlWidth,CtlHeight) values(" &
                id & "," & p(0) & "," & i & ",'" & p(1) & "','" & p(2) & "'," & p(3) & ",'" & p(4) & "','" & p(5) & "',1," & (i * 30 + 5) & ",80,120,21)"
        Next
        BaseFunction.ExecNoReturn(sql)
    End Sub

    Private Shared Function Head(page As Integer) As String()
        Return {page & "|FID|内码|1", page & "|FNo|编号|1", page & "|FName|名称|1", page & "|FParentID|组|1"}
    End Function

    Private Shared Function Find(Of T As Control)(c As Control, name As String) As T
        Return Descendants(c).OfType(Of T)().First(Function(x) x.Name = name)
    End Function

    ' The FNo values a grid holds, in order.
    Private Shared Function FNos(dg As DataGridView) As String()
        Return dg.Rows.Cast(Of DataGridViewRow)().Where(Function(r) Not r.IsNewRow).Select(Function(r) CStr(r.Cells("FNo").Value)).ToArray()
    End Function

    ' The user clicks the group under the root of the tree: the grid shows that group's rows.
    Private Shared Sub PickGroup(f As Form)
        Dim tv = Descendants(f).OfType(Of TreeView)().First(Function(x) x.Nodes.Count > 0)
        Assert.Equal("全部", tv.Nodes(0).Text)
        tv.Nodes(0).Expand()
        Assert.Equal("G1(一组)", tv.Nodes(0).Nodes(0).Text)
        ModalDriver.Watch(Sub() tv.SelectedNode = tv.Nodes(0).Nodes(0))
    End Sub

    <Fact>
    Public Sub TreeGrid_GroupPickedShowsItsRows()
        Seed(9841, -1, Head(0))
        Dim f = OpenForm(Of Form)(9841)
        Try
            Assert.IsType(Of BaseTreeDG)(f)
            PickGroup(f)
            Assert.Equal({"A1", "A2"}, FNos(Find(Of DataGridView)(f, "DG")))
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub TreeBill_GroupPickedShowsItsBillsAndTheFirstBillsLines()
        BaseFunction.ExecNoReturn("if object_id('T9843E') is null create table T9843E(FEID int, FEIndex int, FENo varchar(50))" & vbCrLf &
            "delete from T9843E insert into T9843E values(1,1,'E1') insert into T9843E values(2,1,'E2')")
        Seed(9843, -3, Head(0).Concat({"1|FEID|单据|1", "1|FEIndex|行|1", "1|FENo|行号|1"}).ToArray(), "T9843E")
        Dim f = OpenForm(Of Form)(9843)
        Try
            Assert.IsType(Of BaseTreeBill)(f)
            PickGroup(f)
            Assert.Equal({"A1", "A2"}, FNos(Find(Of DataGridView)(f, "DG")))
            Dim dgb = Find(Of Pelbenor.PingTai.PelbeNorDataView.PelbeNorDataGridView)(f, "DGB")
            Assert.Equal("E1", dgb.Rows(0).Cells("FENo").Value)
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub TreeGridTab_TreeTemplateOnTopAndTheLinkedListInATab()
        Seed(9841, -1, Head(0))
        Seed(9854, -6, Head(0))
        Seed(9851, -11, {"0|FID|树|1|9841|FID", "1|FID|明细|1|9854|FParentID"})
        ' The detail's link field names the tree grid's column it takes its value from.
        BaseFunction.ExecNoReturn("update T9854 set FParentID=FID update BsTemplate set SelFieldName='FID' where FType=9854 and MapName='FParentID'")
        ' The relation and logic names of the filter grid, as frmMain loads them at start (the tab's filter is built on them).
        Dim saved = LoadFilterNames()
        Dim f = OpenForm(Of Form)(9851)
        Try
            Dim t = Assert.IsType(Of BaseTreeDgTab)(f)
            PickGroup(f)
            Assert.Equal({"A1", "A2"}, FNos(t.TreeDg.DG))
            ' The tab lists the detail rows of the tree grid's current row (FParentID = its FID).
            Assert.Equal({"A1"}, FNos(t.CsTab.GetControlCSGridView(0).DG))
        Finally
            f.Close()
            PelbeNorEnum.g_FilterDS_LuoJi = saved
        End Try
    End Sub

    <Fact>
    Public Sub Tab_OnePagePerTemplateRow()
        Seed(9854, -6, Head(0))
        Seed(9855, -6, Head(0))
        Seed(9852, -12, {"1|FID|甲表|1|9854", "2|FID|乙表|1|9855"})
        Dim f = OpenForm(Of Form)(9852)
        Try
            Assert.IsType(Of BaseTab)(f)
            Dim tabs = Descendants(f).OfType(Of CSTabCtl)().Single().TabPages.Cast(Of TabPage)()
            Assert.Equal({"F9854", "F9855"}, tabs.Select(Function(p) p.Text).ToArray())
            ' Each page is the list of its template.
            Dim list = tabs.First().Controls.OfType(Of DgViewCtl)().Single()
            Assert.Equal(9854, list.m_TempID)
            ModalDriver.Watch(Sub() list.Reflash())
            Assert.Equal({"A1", "A2"}, FNos(list.DG))
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub TextTab_OpensTheListOfTheTemplateNamedInSelItemCls()
        Seed(9854, -6, Head(0))
        Seed(9856, -10, {"0|FID|内码|1|9854"})
        Dim f = OpenForm(Of Form)(9856)
        Try
            Dim v = Assert.IsType(Of BaseDGView)(f)
            Assert.Equal(9854, v.DgView.m_TempID)
            ModalDriver.Watch(Sub() v.DgView.Reflash())
            ' One row a record and no blank new row in the read-only list.
            Assert.Equal({"A1", "A2"}, FNos(v.DgView.DG))
            Assert.Equal(2, v.DgView.DG.Rows.Count)
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub GridEditor_ShowEditOpensBaseDGOnTheRecord()
        Seed(9857, -2, Head(0))
        ModalDriver.Watch(Sub() Call New ClsPub().ShowEdit(9857, 2, New Hashtable From {{"ShowDialog", False}, {"Parent", Nothing}}))
        Dim f = Application.OpenForms.OfType(Of BaseDG)().Single(Function(x) x.Name = "BaseEdit9857")
        Try
            Assert.Equal({"A2"}, FNos(f.DG))
        Finally
            f.Close()
        End Try
    End Sub
End Class
