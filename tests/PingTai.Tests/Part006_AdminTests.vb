Imports System.Reflection
Imports Pelbenor.PingTai.BillTransaction

''' <summary>
''' 006 platform administration dialogs, the parts that run without the database: the IF example
''' of the formula editor (evaluated by the formula stand-in) and the field editor's advanced
''' properties (BsTemplate.FHProperty "Key^Value|Key") as its grid loads and saves them.
''' </summary>
Public Class Part006_AdminTests

    ''' <summary>
    ''' These flags reach the forms' private instance handlers and fields, which the tests call
    ''' directly without showing the forms.
    ''' </summary>
    Private Const Flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance

    <Fact>
    Public Sub FormulaIFHelp_Test_ReturnsQuantityOfTenOrMore()
        Using f As New FormulaIFHelp
            Dim qty As TextBox = CType(f.Controls.Find("TextBox1", True)(0), TextBox)
            qty.Text = "12"
            ' The private click handler is invoked directly with no sender. The formula result is
            ' written back into the quantity box.
            GetType(FormulaIFHelp).GetMethod("Button1_Click", Flags).Invoke(f, New Object() {Nothing, EventArgs.Empty})
            ' For a quantity of 12 the evaluated IF gives the quantity itself back.
            Assert.Equal("12", qty.Text)
        End Using
    End Sub

    <Fact>
    Public Sub frmSelfDefAdd_AdvancedProperties_SurviveGridRoundTrip()
        Using f As New frmSelfDefAdd
            Dim t As Type = GetType(frmSelfDefAdd)
            Dim prop As FieldInfo = t.GetField("m_FHProperty", Flags)
            ' Entries are split on "|", and a key is split from its value on "^". SumQty has no
            ' value, and a value may itself hold "@" or ",".
            prop.SetValue(f, "SetRowColor^A@LightGreen|SumQty|FHListTextItem^a,b")
            t.GetMethod("InitDDg", Flags).Invoke(f, Nothing)
            ' The field is cleared after loading, so the value asserted next can only come from
            ' the grid.
            prop.SetValue(f, "")
            t.GetMethod("PackageDataddg", Flags).Invoke(f, Nothing)
            ' The rebuilt string matches exactly: entry order, separators and the value-less key
            ' all survive the round trip.
            Assert.Equal("SetRowColor^A@LightGreen|SumQty|FHListTextItem^a,b", prop.GetValue(f))
        End Using
    End Sub
End Class

''' <summary>
''' 006 over the SQL Server stand-in: a new number field on a form's head table adds the column
''' (ALTER TABLE) and its BsTemplate row; the rights rows a menu item gets for its form.
''' </summary>
<Collection("Database")>
Public Class Part006_DatabaseTests
    ''' <summary>
    ''' This class is not a SignedInTests, so it points the shared static connection string at the
    ''' fixture's database itself.
    ''' </summary>
    Public Sub New(ByVal db As DatabaseFixture)
        PelbeNorEnum.g_ConnString = db.ConnString
    End Sub

    <Fact>
    Public Sub frmSelfDefAdd_Save_AddsColumnAndTemplateRow()
        BaseFunction.ExecNoReturn("create table PT006Demo (FID int not null primary key, FNo varchar(100) not null default(''), FHName varchar(100) not null default(''))")
        ' Transaction 990601 registers PT006Demo as its head table, so a head-page field added to
        ' 990601 becomes a column of that table.
        BaseFunction.ExecNoReturn("insert into BsTransaction(FID,FNo,FType,FDescription,FFormName,FHeadTable,FHBillTypeID) values(990601,'990601',-1,'演示','演示','PT006Demo',0)")
        ' The field editor on the head page: a number field with two decimals, saved ("保存成功" only).
        Part006_DesignerTests.AddField(990601, 0, "数量", "FHQty", 1, Sub(f) f.Controls.Find("TextBox3", True)(0).Text = "2")
        ' The system catalogs syscolumns and sysobjects are queried to prove the ALTER TABLE
        ' really ran.
        Assert.Equal(1, BaseFunction.ExecReturnRowCount("select c.name from syscolumns c,sysobjects o where c.id=o.id and o.name='PT006Demo' and c.name='FHQty'"))
        Dim row As DataRow = BaseFunction.GetDataSet("select * from bstemplate where ftype=990601 and mapname='FHQty'").Tables(0).Rows(0)
        Assert.Equal("数量", row("HeadText").ToString)
        Assert.Equal(2, CInt(row("ColType")))
        ' FDec comes from the two decimals typed into TextBox3.
        Assert.Equal(2, CInt(row("FDec")))
    End Sub
    <Fact>
    Public Sub PubMod_SetRightList_GivesTreeFormItsRightsWithoutAdd()
        BaseFunction.ExecNoReturn("insert into BsTransaction(FID,FNo,FType,FDescription,FFormName,FHeadTable) values(990602,'990602',-1,'物料','物料','PT006Item')")
        ' PubMod is reached by name through the assembly of frmSelfDefAdd and invoked by
        ' reflection.
        Dim setRightList As System.Reflection.MethodInfo = GetType(frmSelfDefAdd).Assembly.GetType("Pelbenor.PingTai.BillTransaction.PubMod").GetMethod("SetRightList")
        Dim args() As Object = {0, "990602", -12, 1, False}
        setRightList.Invoke(Nothing, args)
        Assert.False(CBool(args(4)))
        Dim ds As DataSet = BaseFunction.GetDataSet("select FID,FName,FParentID,FVisible from bsrightlist where FID like '990602%' order by FID")
        ' The rights rows are named after the transaction number plus a suffix. Suffix 002 does
        ' not appear.
        Assert.Equal({"990602_001", "990602_003", "990602_004", "990602_011", "990602_012"},
                     ds.Tables(0).Rows.Cast(Of DataRow).Select(Function(r) r("FID").ToString).ToArray())
        ' The first right's name is the transaction description followed by 查看.
        Assert.Equal("物料查看", ds.Tables(0).Rows(0)("FName").ToString)
        Assert.All(ds.Tables(0).Rows.Cast(Of DataRow), Sub(r) Assert.Equal(1, CInt(r("FVisible"))))
    End Sub
    <Fact>
    Public Sub Tool_ExportOneRow_ScriptRestoresTheField()
        BaseFunction.ExecNoReturn("insert into BsTemplate(FType,FPage,MapName,HeadText,ColType,FDec) values(990603,0,'FHPrice','单价',2,4)")
        ' With m_ExportOneRow set, the script covers the single field FHPrice of template 990603.
        Using tool As New CalsaVan.PingTai.SoftTools.tool With {.m_ExportOneRow = True, .m_MapName = "FHPrice", .m_TempID = 990603}
            Dim script As String = tool.CreateExportScript()
            ' The row is deleted first, so only running the script can bring it back.
            BaseFunction.ExecNoReturn("delete from BsTemplate where FType=990603")
            ' "go" is a batch separator for client tools, not a T-SQL statement. It is stripped so
            ' the script can run as one batch.
            BaseFunction.ExecNoReturn(script.Replace(vbCrLf & "go", ""))
        End Using
        Dim ds As DataSet = BaseFunction.GetDataSet("select HeadText,ColType,FDec from BsTemplate where FType=990603 and MapName='FHPrice'")
        Assert.Equal(1, ds.Tables(0).Rows.Count)
        Assert.Equal("单价", ds.Tables(0).Rows(0)("HeadText").ToString)
        ' The restored row keeps the four decimals it was seeded with.
        Assert.Equal(4, CInt(ds.Tables(0).Rows(0)("FDec")))
    End Sub
End Class
