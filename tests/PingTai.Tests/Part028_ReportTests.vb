Imports Pelbenor.PingTai.SyroDor

''' <summary>
''' 028 on the SQL Server stand-in: a list whose template names SaTran.QueryTrans in
''' FTransPos/FTransName, its Filter button clicked and the month dialog confirmed as a user does.
''' </summary>
<Collection("Database")>
Public Class Part028_ReportTests
    Inherits SignedInTests

    Public Sub New(db As DatabaseFixture)
    End Sub

    <Fact>
    Public Sub MonthlyDepositFilterRunsTheCursorPivotOverTheCategories()
        ' Two deposit categories (Tgroup FType 21) and the monthly amounts the report pivots.
        BaseFunction.ExecNoReturn("if object_id('yajinyueEx') is null create table yajinyueEx(FID int identity(1,1) primary key, FYear int, FMonth int, FTypeID int, FLAmount decimal(18,2), FChaiQiang decimal(18,2))" & vbCrLf &
            "delete from yajinyueEx delete from tgroup where FID in (2801,2802)" & vbCrLf &
            "insert into tgroup(FID,FNo,FName,FType) values(2801,'2801','押金',21) insert into tgroup(FID,FNo,FName,FType) values(2802,'2802','保证金',21)" & vbCrLf &
            "insert into yajinyueEx(FYear,FMonth,FTypeID,FLAmount,FChaiQiang) values(2026,1,2801,100,10) insert into yajinyueEx(FYear,FMonth,FTypeID,FLAmount,FChaiQiang) values(2026,1,2802,50,10)" & vbCrLf &
            "insert into yajinyueEx(FYear,FMonth,FTypeID,FLAmount,FChaiQiang) values(2026,2,2801,200,5)" & vbCrLf &
            "delete from BsTransaction where FID=1000003 delete from BsTemplate where FType=1000003 delete from bsbutton where FHType=1000003" & vbCrLf &
            "insert into BsTransaction(FID,FNo,FType,FParentID,FFormName,FHeadTable,FEntryTable,FTransPos,FTransName) values(1000003,'1000003',-6,1,'F1000003','yajinyueEx','','SaTran.dll','SaTran.QueryTrans')" & vbCrLf &
            "insert into BsTemplate(FType,FPage,FIndex,MapName,HeadText,ColType,CtlTop,CtlLeft,CtlWidth,CtlHeight) values(1000003,0,0,'FID','内码',1,5,80,120,21)" & vbCrLf &
            "insert into bsbutton(FID,FHType,FHIndex,FHKey,FHName,FHInQuery) values(100000310,1000003,0,'Filter','Filter',1)")
        Dim f As BaseDGView = Nothing
        Try
            f = OpenForm(Of BaseDGView)(1000003)
            ' In the month dialog the user picks January to March 2026 and presses OK.
            ModalDriver.RunModal(Of SaTran.frmYuefilter)(
                Sub(dlg)
                    CType(dlg.Controls("dtpDate1"), DateTimePicker).Value = New Date(2026, 1, 15)
                    CType(dlg.Controls("dtpDate2"), DateTimePicker).Value = New Date(2026, 3, 15)
                    CType(dlg.Controls("btnOK"), Button).PerformClick()
                End Sub, Sub() ModalDriver.Press(f.DgView.TS, "Filter"))
            ' One row a month; a month without a category row leaves its column and the total NULL.
            Dim rows = f.DgView.m_Ds.Tables(0).Rows.Cast(Of DataRow)().Select(Function(r) String.Join("|", r("FHYear"), r("FHMonth"), r("FHType1"), r("FHType2"), r("FHHeJi"), r("FHChaiQiang"))).ToArray()
            Assert.Equal({"2026|1|100|50|150|10", "2026|2|200|||5", "2026|3||||"}, rows.Select(Function(s) System.Text.RegularExpressions.Regex.Replace(s, "\.0+(?=\||$)", "")).ToArray())
        Finally
            If f IsNot Nothing Then f.Close()
            BaseFunction.ExecNoReturn("delete from tgroup where FID in (2801,2802) delete from yajinyueEx")
        End Try
    End Sub
End Class
