Imports System.Data.SqlClient
Imports System.Reflection
Imports Pelbenor.PingTai.ElsaNix

''' <summary>
''' Shared helpers of the form framework: the event-function dispatcher, button SQL, print
''' template paths, follow-on bills, column settings and the base-item header text group.
''' </summary>
Public Module ModPub

#Region "事件函数 (PTBaseFunctionExec)"
    ''' <summary>
    ''' The event functions live in 040 (CalsaVan.PublicEventFunction), which references this
    ''' assembly, so they are reached by name at run time, the way plug-ins are.
    ''' </summary>
    Public Const EventFunctionDll As String = "CalsaVan.PublicEventFunction.dll"
    Public Const EventFunctionClass As String = "CalsaVan.PublicEventFunction.EventFunction"
    Private m_EventFunctionObj As Object
    Private m_EventFunctionMethod As MethodInfo

    ''' <summary>
    ''' The rows configured for a template: PTBaseFunctionExec joined with the PTBaseFunction
    ''' catalogue, whose FHFuncName (else FNo) names the function (FHFuncNoID) and the event
    ''' (FHEventNoID: events are catalogued in the same table, e.g. AEvFormLoadEnd).
    ''' </summary>
    Public Function GetEventDatable(ByVal TempID As Integer) As DataTable
        Try
            Dim SQL As String = "select a.*,case when isnull(f.FHFuncName,'')='' then isnull(f.FNo,'') else f.FHFuncName end FHFunctionName," & _
                "case when isnull(v.FHFuncName,'')='' then isnull(v.FNo,'') else v.FHFuncName end FHEventName " & _
                "from PTBaseFunctionExec a left join PTBaseFunction f on a.FHFuncNoID=f.FID " & _
                "left join PTBaseFunction v on a.FHEventNoID=v.FID where a.FHTempID=@TempID order by a.FHIndex,a.FID"
            Return GetDataTableParam(SQL, "@TempID", TempID)
        Catch ex As Exception
            ' Without the tables (or the database) a form simply has no event functions.
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Runs, in FHIndex order, every function configured for EventName in EventDt. A function that
    ''' sets bCancel stops the ones after it, and the caller then skips its own action.
    ''' </summary>
    Public Sub ExecEventFunction(ByVal EventName As String, ByVal EventDt As DataTable, ByVal Sender As Object, ByVal e As Object, ByVal Bill As Object, ByVal Ht As Hashtable, ByRef bCancel As Boolean)
        If EventDt Is Nothing Then Exit Sub
        If EventDt.Rows.Count = 0 Then Exit Sub
        Dim Row As DataRow
        For Each Row In EventDt.Rows
            If String.Compare(RowStr(Row, "FHEventName"), EventName, True) <> 0 Then Continue For
            ' A row that names a field (FHMapName) runs only for the field or button raising the event.
            Dim Field As String = EventField(Sender, e)
            If RowStr(Row, "FHMapName") <> "" AndAlso Field IsNot Nothing AndAlso String.Compare(RowStr(Row, "FHMapName"), Field, True) <> 0 Then Continue For
            Dim Canshu As New PelbeNorEnum.EventFunctionEventArgs
            Canshu.FunctionName = RowStr(Row, "FHFunctionName")
            Canshu.CanShu = RowStr(Row, "FHCanShu")
            Canshu.CanShu2 = RowStr(Row, "FHCanShu2")
            Canshu.CanShu3 = RowStr(Row, "FHCanShu3")
            Canshu.EventName = EventName
            Canshu.ObjForm = Bill
            Canshu.EventDataRow = Row
            Try
                If m_EventFunctionMethod Is Nothing Then
                    Dim Obj As Object = Activator.CreateInstanceFrom(GetAppPath() & "\" & EventFunctionDll, EventFunctionClass).Unwrap()
                    m_EventFunctionMethod = Obj.GetType().GetMethod("MainFunction")
                    m_EventFunctionObj = Obj
                End If
                Dim Args() As Object = {Sender, e, Canshu, Ht, bCancel}
                m_EventFunctionMethod.Invoke(m_EventFunctionObj, Args)
                bCancel = CBool(Args(4))
            Catch ex As Exception
                ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
            End Try
            If bCancel Then Exit For
        Next
    End Sub

    ''' <summary>
    ''' The field an event comes from: the clicked button, the grid's (current) column, or the head
    ''' control; Nothing when the event has no such sender (the form itself, a save).
    ''' </summary>
    Private Function EventField(ByVal Sender As Object, ByVal e As Object) As String
        If TypeOf e Is ToolStripItemClickedEventArgs Then Return CType(e, ToolStripItemClickedEventArgs).ClickedItem.Name
        Dim Grid As DataGridView = TryCast(Sender, DataGridView)
        If TypeOf Sender Is IDataGridViewEditingControl Then Grid = CType(Sender, IDataGridViewEditingControl).EditingControlDataGridView
        If Grid IsNot Nothing AndAlso TypeOf e Is DataGridViewCellEventArgs AndAlso CType(e, DataGridViewCellEventArgs).ColumnIndex >= 0 Then Return Grid.Columns(CType(e, DataGridViewCellEventArgs).ColumnIndex).Name
        If Grid IsNot Nothing Then Return If(Grid.CurrentCell Is Nothing, Nothing, Grid.CurrentCell.OwningColumn.Name)
        If TypeOf Sender Is Control AndAlso Not TypeOf Sender Is Form Then Return CType(Sender, Control).Name
        Return Nothing
    End Function

    Private Function RowStr(ByVal Row As DataRow, ByVal Col As String) As String
        If Not Row.Table.Columns.Contains(Col) Then Return ""
        If Row(Col) Is DBNull.Value Then Return ""
        Return Row(Col).ToString
    End Function

#End Region

#Region "按钮SQL、打印模板、按钮集"
    ''' <summary>
    ''' FHBeforeSQL of the bsbutton row whose FHKey is ButtonKey; its FHAfterSql goes to AfterSql.
    ''' "" when the button has no row.
    ''' </summary>
    Public Function GetBeforeAfterSQL(ByVal ButtonDt As DataTable, ByVal TempID As Integer, ByVal ButtonKey As String, ByRef AfterSql As String) As String
        AfterSql = ""
        If ButtonDt Is Nothing Then Return ""
        Dim Row As DataRow
        For Each Row In ButtonDt.Rows
            If String.Compare(RowStr(Row, "FHKey"), ButtonKey, True) = 0 Then
                AfterSql = RowStr(Row, "FHAfterSql")
                Return RowStr(Row, "FHBeforeSQL")
            End If
        Next
        Return ""
    End Function

    ''' <summary>
    ''' The print template name as the printers take it (relative to the application folder or
    ''' its PrintFileTemplate folder); "" with a message when none is named or the file is missing.
    ''' </summary>
    Public Function GetPrintFile(ByVal TaoDaFileName As String) As String
        If TaoDaFileName Is Nothing OrElse TaoDaFileName.Trim = "" Then Return ""
        Dim FileName As String = TaoDaFileName.Trim
        If System.IO.File.Exists(GetAppPath() & "\" & FileName) Or System.IO.File.Exists(GetAppPath() & "\PrintFileTemplate\" & FileName) Then
            Return FileName
        End If
        ShowMsgBox("打印模板文件不存在:" & FileName, MsgBoxStyle.OkOnly)
        Return ""
    End Function

    Public Function GetButtonDs(ByVal TempID As Integer) As DataSet
        Return GetDataSet("select * from bsbutton where fhtype=" & TempID & " order by fid", "DefaultTable")
    End Function

    Public Function Get_Check_Close_ZuoFei_FNo(ByVal FID As Integer) As String
        Return Get_Check_Close_ZuoFei(FID, "FNo")
    End Function

    Public Function Get_Check_Close_ZuoFei_FName(ByVal FID As Integer) As String
        Return Get_Check_Close_ZuoFei(FID, "FName")
    End Function

    Private Function Get_Check_Close_ZuoFei(ByVal FID As Integer, ByVal Field As String) As String
        Try
            Dim Row As DataRow
            For Each Row In g_Check_Close_ZuoFei_Ds.Tables(0).Rows
                If Row("FID") = FID Then Return Row(Field).ToString
            Next
        Catch ex As Exception
        End Try
        Return ""
    End Function
#End Region

#Region "列设置 (042 FrmSetUp)"
    ''' <summary>Column settings (order, visibility) of an editor grid.</summary>
    Public Sub FormSetUp(ByVal Key As String, ByVal HeadCol As Collection, Optional ByVal TempID As Integer = 0)
        ShowFrmSetUp(Key, HeadCol, TempID, 1)
    End Sub

    ''' <summary>Display settings of a list (columns, frozen column, quick find).</summary>
    Public Sub FormSetUp1(ByVal Key As String, ByVal HeadCol As Collection, Optional ByVal TempID As Integer = 0)
        ShowFrmSetUp(Key, HeadCol, TempID, 0)
    End Sub

    Public Sub FormSetUpEx(ByVal Key As String, ByVal HeadCol As Collection, ByVal TempID As Integer, Optional ByVal Ht As Hashtable = Nothing)
        ShowFrmSetUp(Key, HeadCol, TempID, 1)
    End Sub

    Private Sub ShowFrmSetUp(ByVal Key As String, ByVal HeadCol As Collection, ByVal TempID As Integer, ByVal FType As Integer)
        Try
            Dim Frm As New Pelbenor.PingTai.FormConfig.FrmSetUp
            Frm.m_FSaveKey = Key
            Frm.m_FType = FType
            Frm.m_FTempID = TempID
            Frm.m_HeadCol = HeadCol
            Frm.ShowDialog()
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>The HeadCol items whose grid column is visible (what a printout shows).</summary>
    Public Function GetHeadColVisible(ByVal HeadCol As Collection, ByVal DG As DataGridView) As Collection
        Dim Col As New Collection
        Dim i As Integer
        For i = 1 To HeadCol.Count
            Dim MapName As String = HeadCol(i)("MapName").ToString
            If DG.Columns.Contains(MapName) Then
                If DG.Columns(MapName).Visible Then Col.Add(HeadCol(i))
            ElseIf Val(HeadCol(i)("Visible")) <> 0 Then
                Col.Add(HeadCol(i))
            End If
        Next
        Return Col
    End Function
#End Region

#Region "单号、删除关联数据"
    Public Function GetBillNo(ByVal Ds As DataSet, ByVal FID As Integer) As String
        Dim Row As DataRow
        For Each Row In Ds.Tables(0).Rows
            If Val(Row("FID").ToString) = FID Then
                If Ds.Tables(0).Columns.Contains("FNo") Then Return Row("FNo").ToString
                Return FID.ToString
            End If
        Next
        Return ""
    End Function

    ''' <summary>
    ''' A record of a FType -10 template (head + tabs) owns the rows of its tab lists: the
    ''' templates named in SelItemCls of its template rows, linked by FParentID.
    ''' </summary>
    Public Sub DeleteRelationData(ByVal FID As Integer, Optional ByVal TempID As Integer = 0)
        If TempID = 0 Then Exit Sub
        Dim Ds As DataSet = GetDataSet("select distinct b.FHeadTable from bstemplate a,bstransaction b where a.ftype=" & TempID & " and a.fpage>0 and isnumeric(a.SelItemCls)=1 and b.fid=convert(int,a.SelItemCls)", "DefaultTable")
        Dim SQL As String = ""
        Dim Row As DataRow
        For Each Row In Ds.Tables(0).Rows
            If Row("FHeadTable").ToString.Trim <> "" Then SQL = SQL & "delete from " & Row("FHeadTable") & " where FParentID=" & FID & vbCrLf
        Next
        If SQL <> "" Then ExecNoReturn(SQL)
    End Sub
#End Region

#Region "表头文本取自基础资料 (FHHeadTextFromBaseItem)"
    ''' <summary>
    ''' A template row with ColType SelBills (8) whose SelItemCls is a template id makes the grid
    ''' columns come from that template's rows (one column per base item). Returns that template
    ''' id and the row's MapName, or 0.
    ''' </summary>
    Public Function FHHeadTextFromBaseItem(ByVal BsTemplateDt As DataTable, ByRef MapName As String) As Integer
        MapName = ""
        If BsTemplateDt Is Nothing Then Return 0
        If Not BsTemplateDt.Columns.Contains("FHHeadTextFromBaseItem") Then Return 0
        Dim Row As DataRow
        For Each Row In BsTemplateDt.Rows
            If Val(RowStr(Row, "FHHeadTextFromBaseItem")) <> 0 Then
                MapName = RowStr(Row, "MapName")
                Return CInt(Val(RowStr(Row, "FHHeadTextFromBaseItem")))
            End If
        Next
        Return 0
    End Function

    ''' <summary>
    ''' The template rows of TempID for the grid, where the MapName field is spread into one
    ''' quantity column per record of the base-item template SubTempID, named MapName_FID and
    ''' titled with the record's name (the shape GalriFen.GetEntrySqlForHeadTextFromBaseItem saves).
    ''' </summary>
    Public Function GetFHHeadTextFromBaseItem(ByVal TempID As Integer, ByVal SubTempID As Integer, ByVal MapName As String, ByVal n As Integer) As DataSet
        Dim Ds As DataSet = GetBsTemplate(TempID)
        Dim Dt As DataTable = Ds.Tables(0)
        Dim Pattern As DataRow = Nothing
        Dim Row As DataRow
        For Each Row In Dt.Rows
            If String.Compare(Row("MapName").ToString, "FEQty", True) = 0 Then Pattern = Row
        Next
        Dim Spread() As DataRow = Dt.Select("MapName='" & MapName.Replace("'", "''") & "'")
        If Pattern Is Nothing AndAlso Spread.Length > 0 Then Pattern = Spread(0)
        Dim Trans As DataTable = GetBsTransaction(SubTempID).Tables(0)
        If Pattern Is Nothing Or Trans.Rows.Count = 0 Then Return Ds
        Dim Values() As Object = Pattern.ItemArray
        Dim Items As DataTable = GetDataSet("select * from " & Trans.Rows(0)("FHeadTable").ToString & " order by fid", "DefaultTable").Tables(0)
        Dim NameField As String = IIf(Items.Columns.Contains("FHName"), "FHName", IIf(Items.Columns.Contains("FName"), "FName", "FID"))
        For Each Row In Items.Rows
            Dim NewRow As DataRow = Dt.NewRow
            NewRow.ItemArray = Values
            NewRow("MapName") = MapName & "_" & Row("FID").ToString
            NewRow("HeadText") = Row(NameField).ToString
            If Dt.Columns.Contains("NeedSave") Then NewRow("NeedSave") = 0
            If Dt.Columns.Contains("Visible") Then NewRow("Visible") = 1
            If Dt.Columns.Contains("FVisibleEdit") Then NewRow("FVisibleEdit") = 1
            Dt.Rows.Add(NewRow)
        Next
        For Each Row In Spread
            Dt.Rows.Remove(Row)
        Next
        Dt.AcceptChanges()
        Return Ds
    End Function

    ''' <summary>
    ''' Loaded entry rows hold one base item each (MapName = item id, FEQty); the grid shows one
    ''' row per FERow (or FEIndex) with the quantities in the MapName_FID columns.
    ''' </summary>
    Public Function FillDataSQLFHHeadTextFromBaseItem(ByVal Ds As DataSet, ByVal MapName As String) As DataSet
        If Ds Is Nothing OrElse Ds.Tables.Count = 0 Then Return Ds
        Dim Src As DataTable = Ds.Tables(0)
        If Not Src.Columns.Contains(MapName) Or Not Src.Columns.Contains("FEQty") Then Return Ds
        Dim KeyCol As String = IIf(Src.Columns.Contains("FERow"), "FERow", "FEIndex")
        Dim Dt As DataTable = Src.Clone
        Dim Rows As New Dictionary(Of String, DataRow)
        Dim Row As DataRow
        For Each Row In Src.Rows
            Dim Key As String = Row("FEID").ToString & "|" & Row(KeyCol).ToString
            Dim Col As String = MapName & "_" & Row(MapName).ToString
            If Not Dt.Columns.Contains(Col) Then Dt.Columns.Add(Col, GetType(Decimal))
            If Not Rows.ContainsKey(Key) Then
                Dt.ImportRow(Row)
                Rows(Key) = Dt.Rows(Dt.Rows.Count - 1)
            End If
            Rows(Key)(Col) = CDec(Val(Row("FEQty").ToString))
        Next
        Dim Result As New DataSet
        Result.Tables.Add(Dt)
        Return Result
    End Function
#End Region

#Region "生成下游单据 (BsSelBills / BsSelBillData)"
    ''' <summary>
    ''' Creates a follow-on bill from one record (FID, entry 0 and all its lines). With several
    ''' target types the user picks one.
    ''' </summary>
    Public Sub CreateBillByOneRow(ByVal FID As Integer, ByVal n As Integer, ByVal TempID As Integer, ByVal BsSelBillsDs As DataSet, Optional ByVal Ht As Hashtable = Nothing)
        Try
            If BsSelBillsDs Is Nothing OrElse BsSelBillsDs.Tables(0).Rows.Count = 0 Then
                ShowMsgBox("没有可以生成的单据", MsgBoxStyle.OkOnly)
                Exit Sub
            End If
            Dim RowsCol As New Collection
            Dim RowHt As New Hashtable
            RowHt("FID") = FID
            RowHt("FEID") = FID
            RowHt("FEIndex") = n
            RowsCol.Add(RowHt)
            If BsSelBillsDs.Tables(0).Rows.Count = 1 Then
                CreateBillGetData(RowsCol, BsSelBillsDs.Tables(0).Rows(0))
                Exit Sub
            End If
            Dim Col As New Collection
            Col.Add(PackageHeadText("FDestBillType", "类型", False, 1, False, Nothing))
            Col.Add(PackageHeadText("FDescription", "单据类型"))
            Dim Selected As Integer
            Dim ResultRow As DataRow = ClsSelectItem.SelectItem(Col, BsSelBillsDs, "SelBill", Selected)
            If Selected = 1 Then CreateBillGetData(RowsCol, ResultRow)
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' RowsCol holds Hashtables (FID, FEID, FEIndex) of source lines. The target bill opens with
    ''' its head filled from the first source head and its lines from the source lines, through
    ''' the field pairs of BsSelBillData (FHPage 0 head, otherwise lines).
    ''' </summary>
    Public Sub CreateBillGetData(ByVal RowsCol As Collection, ByVal BsSelBillsRow As DataRow)
        Try
            Dim SourType As Integer = BsSelBillsRow("FHSourType")
            Dim SourTrans As DataTable = GetBsTransaction(SourType).Tables(0)
            Dim HeadTable As String = SourTrans.Rows(0)("FHeadTable").ToString
            Dim EntryTable As String = SourTrans.Rows(0)("FEntryTable").ToString
            Dim FIDs As String = "0"
            Dim i As Integer
            For i = 1 To RowsCol.Count
                FIDs = FIDs & "," & CInt(Val(RowsCol(i)("FID").ToString))
            Next
            Dim HeadDs As DataSet = GetDataSet("select * from " & HeadTable & " where fid in (" & FIDs & ")", "DefaultTable")
            Dim EntryDs As DataSet = Nothing
            If EntryTable.Trim <> "" Then
                EntryDs = GetDataSet("select * from " & EntryTable & " where feid in (" & FIDs & ") order by feid,feindex", "DefaultTable")
                ' Only the lines named in RowsCol (FEIndex 0 stands for all lines of the bill).
                Dim Keep As New List(Of DataRow)
                Dim Row As DataRow
                For Each Row In EntryDs.Tables(0).Rows
                    For i = 1 To RowsCol.Count
                        If Val(Row("FEID").ToString) = Val(RowsCol(i)("FID").ToString) AndAlso _
                           (Val(RowsCol(i)("FEIndex").ToString) = 0 OrElse Val(Row("FEIndex").ToString) = Val(RowsCol(i)("FEIndex").ToString)) Then
                            Keep.Add(Row)
                            Exit For
                        End If
                    Next
                Next
                Dim Dt As DataTable = EntryDs.Tables(0).Clone
                For Each Row In Keep
                    Dt.ImportRow(Row)
                Next
                EntryDs = New DataSet
                EntryDs.Tables.Add(Dt)
            End If
            OpenCreatedBill(BsSelBillsRow, HeadDs, EntryDs)
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>Same as CreateBillGetData, with a report's rows as both head and lines.</summary>
    Public Sub CreateBillForRpt(ByVal DsPrint As DataSet, ByVal BsSelBillsRow As DataRow)
        Try
            OpenCreatedBill(BsSelBillsRow, DsPrint, DsPrint)
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub OpenCreatedBill(ByVal BsSelBillsRow As DataRow, ByVal HeadDs As DataSet, ByVal EntryDs As DataSet)
        Dim SourType As Integer = BsSelBillsRow("FHSourType")
        Dim DestType As Integer = BsSelBillsRow("FHDestType")
        Dim MapDt As DataTable = GetDataTableParam("select * from BsSelBillData where FHSourType=@Sour and FHDestType=@Dest and isnull(FHSourField,'')<>''", "@Sour", SourType, "@Dest", DestType)
        Dim PreCol As New Collection
        Dim HeadRow As DataRow = Nothing
        If HeadDs IsNot Nothing AndAlso HeadDs.Tables(0).Rows.Count > 0 Then HeadRow = HeadDs.Tables(0).Rows(0)
        Dim LineDt As New DataTable("DefaultTable")
        Dim MapRow As DataRow
        For Each MapRow In MapDt.Rows
            Dim Dest As String = MapRow("FHDestField").ToString
            Dim Sour As String = MapRow("FHSourField").ToString
            If Val(RowStr(MapRow, "FHPage")) = 0 Then
                If HeadRow IsNot Nothing AndAlso HeadRow.Table.Columns.Contains(Sour) Then
                    Dim Ht As New Hashtable
                    Ht("FiledName") = Dest
                    Ht("FValue") = HeadRow(Sour).ToString
                    PreCol.Add(Ht)
                End If
            ElseIf Not LineDt.Columns.Contains(Dest) Then
                LineDt.Columns.Add(Dest)
            End If
        Next
        ' The source's id, number and type: its head row's column, or the default beside it.
        For Each Pair As String() In {New String() {"FHSourID", "FID", "0"}, New String() {"FHSourNo", "FNo", ""}, New String() {"FHSourTypeName_FHSourTypeID", "", SourType.ToString}}
            Dim Ht As New Hashtable
            Ht("FiledName") = Pair(0)
            Ht("FValue") = If(HeadRow IsNot Nothing AndAlso HeadRow.Table.Columns.Contains(Pair(1)), HeadRow(Pair(1)).ToString, Pair(2))
            PreCol.Add(Ht)
        Next
        If EntryDs IsNot Nothing Then
            Dim Src As DataRow
            For Each Src In EntryDs.Tables(0).Rows
                Dim NewRow As DataRow = LineDt.NewRow
                For Each MapRow In MapDt.Rows
                    If Val(RowStr(MapRow, "FHPage")) = 0 Then Continue For
                    Dim Sour As String = MapRow("FHSourField").ToString
                    If Src.Table.Columns.Contains(Sour) Then
                        NewRow(MapRow("FHDestField").ToString) = Src(Sour)
                    ElseIf HeadRow IsNot Nothing AndAlso HeadRow.Table.Columns.Contains(Sour) Then
                        NewRow(MapRow("FHDestField").ToString) = HeadRow(Sour)
                    End If
                Next
                LineDt.Rows.Add(NewRow)
            Next
        End If
        Dim ParCol As New Hashtable
        ParCol("PelbeNorPreFillData") = PreCol
        If LineDt.Columns.Count > 0 Then
            Dim LineDs As New DataSet
            LineDs.Tables.Add(LineDt)
            ParCol("PelbeNorPreFillDataset") = LineDs
        End If
        ParCol("SourType") = SourType
        Dim Pub As New ClsPub
        Pub.ShowEdit(DestType, 0, ParCol)
    End Sub
#End Region

End Module
