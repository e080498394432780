' Dispatches toolbar, grid double-click and form-load events from a grid host to actions chosen by
' the host's m_TempID, so one handler class serves templates 10020, 10021 and 10022. Init must
' receive the BaseDGViewEvent before any event fires, because every handler reads m_Trans.m_Bill.
' Each handler uses separate If blocks, but only one can match a given m_TempID. When 10020 loads,
' the handler adds a button and rebuilds SQL views: one per flagged BsJiSuanZiLiao row, then
' view10025 and view100014. Buttons the class handles fully set bCancel to True.
Imports Pelbenor.PingTai.SyroDor
Imports Pelbenor.PingTai.BaseFunction
Imports Pelbenor.PingTai.GalriFen
Imports Pelbenor.PingTai.PelbeNorPublicEnum
Imports Pelbenor.PingTai.SelvaBex
Public Class BaseQueryTrans
    Private WithEvents m_Trans As BaseDGViewEvent

    Public Sub Init(ByVal obj As Object)
        ' Assigning through WithEvents attaches the Handles clauses below to this object.
        m_Trans = obj
    End Sub

    Private Sub m_Trans_AEvButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean) Handles m_Trans.AEvButtonClick
        If m_Trans.m_Bill.m_TempID = 10020 Then

            Select Case e.ClickedItem.Name
                Case "Edit"
                    bCancel = True
                    ' FType is 1 only when the current row's FHNo is "0000"; any other number
                    ' gives 0. IIf evaluates both branches, so the cell is read twice.
                    Call Edit(m_Trans.m_Bill.DG.GetGridCurrentRowCellValue("FHNo"), IIf(m_Trans.m_Bill.DG.GetGridCurrentRowCellValue("FHNo") = "0000", 1, 0), False)
                Case "Add"
                    bCancel = True
                    ' An empty number with type 0 opens the editor for a new record.
                    Call Edit("", 0, False)
                Case "Delete"
                    bCancel = True
                    Call Delete()
                Case "ViewCopy"
                    ' Uses the same arguments as Edit but with FisCopy True. bCancel is left
                    ' unchanged here.
                    Call Edit(m_Trans.m_Bill.DG.GetGridCurrentRowCellValue("FHNo"), IIf(m_Trans.m_Bill.DG.GetGridCurrentRowCellValue("FHNo") = "0000", 1, 0), True)
            End Select
        End If
        If m_Trans.m_Bill.m_TempID = 10021 Then
            Select Case e.ClickedItem.Name
                Case "JiSuan"
                    Call JiSuan()
            End Select
        End If
        If m_Trans.m_Bill.m_TempID = 10022 Then
            Select Case e.ClickedItem.Name
                Case "PrintGZ"
                    Call PrintGZ()
            End Select
        End If
    End Sub
    ''' <summary>
    ''' Sets the fields on the dialog before ShowDialog, so the form has them when it opens modally.
    ''' </summary>
    Private Sub Edit(ByVal FNo As String, ByVal FType As Integer, Optional ByVal FisCopy As Boolean = False)
        Try
            Dim dg As New frmFormulaEdit
            dg.m_FNo = FNo
            dg.m_FType = FType
            dg.m_IsCopy = FisCopy
            ' Exceptions from the dialog are shown in a message.
            dg.ShowDialog()
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    Private Sub InitView()
        Dim i As Integer
        Dim str As String
        Dim ds As DataSet
        Dim col As New Collection
        Try


            ' FHFNo 10024 is left out here because CreatView100014 builds its own view from the
            ' 10024 template columns.
            str = "select * from BsJiSuanZiLiao where FHFNo<>'10024' and FHNeedUpDate=1 order by fid"
            ds = GetDataSet(str, "DefaultTable")
            If ds Is Nothing Then Exit Sub
            ' With no rows, the sub exits before view10025 and view100014 are rebuilt as well.
            If ds.Tables(0).Rows.Count = 0 Then Exit Sub
            For i = 0 To ds.Tables(0).Rows.Count - 1
                ' Val turns the text fields into numbers. FHSum = 1 selects the grouped form of
                ' the view.
                Call Me.CreateView(Val(ds.Tables(0).Rows(i).Item("FHFNo")), Val(ds.Tables(0).Rows(i).Item("FHSum")))
            Next
            Me.CreateView(10025, 0)
            Call Me.CreatView100014()

        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    ''' <summary>
    ''' Builds and replaces the SQL view named "view" &amp; FID. For example, FID 10025 gives
    ''' view10025.
    ''' </summary>
    Private Sub CreateView(ByVal FID As Integer, ByVal FIsSum As Integer)
        Dim i As Integer
        Dim fstr, str, dstr As String
        Dim ds As DataSet
        Try

            ' The old view is dropped just before create view so that create view does not fail when the view
            ' already exists.
            dstr = "if exists(select * from dbo.sysobjects where id = object_id(N'[dbo].[view" & FID.ToString & "]') and OBJECTPROPERTY(id, N'IsView') = 1)" & vbCrLf & _
          "drop view view" & FID.ToString

            fstr = GetSelectSQLByTemplateIDEx(FID, 0, Nothing)
            If FIsSum = 1 Then
                ' Only visible, saved columns with coltype 2, 7 or 4 of this template are summed.
                str = "select * from bstemplate where visible=1 and coltype in(2,7,4) and needsave=1  and  ftype=" & FID
                ds = GetDataSet(str, "DefaultTable")
                ' At this point the view has not been dropped yet, so an empty column list leaves
                ' the old view in place.
                If ds Is Nothing Then Exit Sub
                If ds.Tables(0).Rows.Count = 0 Then Exit Sub
                str = ""
                For i = 0 To ds.Tables(0).Rows.Count - 1
                    ' For a MapName of FAmt, this appends ",sum(isnull(FAmt,0)) FAmt". Nulls count
                    ' as zero, and the column keeps its name.
                    str = str & ",sum(isnull(" & ds.Tables(0).Rows(i).Item("MapName") & ",0)) " & ds.Tables(0).Rows(i).Item("MapName")
                Next
                ' The template select becomes a derived table with a required alias. Totals are
                ' grouped per employee and per calendar year and month of FHDate.
                str = "select FHEmpNo_FHEmpNoID,year(FHDate) FYear,month(FHDate) FMonth" & str & _
                " from (" & fstr & ") tsssase group by FHEmpNo_FHEmpNoID,year(FHDate) ,month(FHDate)  "
                fstr = "create view  view" & FID.ToString & " as " & vbCrLf & str
            Else
                If FID = 10025 Then
                    ' The count argument of 1 changes only the first match. It adds FIDOrg again
                    ' under the employee key name FHEmpNo_FHEmpNoID. If the text is not found,
                    ' fstr stays unchanged.
                    fstr = Replace(fstr, "a.FIDOrg FIDOrg", "a.FIDOrg FIDOrg,a.FIDOrg FHEmpNo_FHEmpNoID", 1)
                End If

                fstr = "create view  view" & FID.ToString & " as " & vbCrLf & fstr
            End If

            ' The drop runs only after all the SQL text is built, so an exception during building
            ' leaves the existing view in place.
            Call ExecNoReturn(dstr)
            Call ExecNoReturn(fstr)

        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub
    Private Sub CreatView100014()
        Dim ds As DataSet
        Dim i As Integer
        Dim str, [cstr] As String
        Try


            str = "if exists(select * from dbo.sysobjects where id = object_id(N'[dbo].[view100014]') and OBJECTPROPERTY(id, N'IsView') = 1)" & vbCrLf & _
             "drop view view100014"
            Call ExecNoReturn(str)
            ' The view adds each attendance column from bskaoqin to the matching column from
            ' bskaoqinDiao for the same employee and month. The left join keeps bskaoqin rows that
            ' have no match, with the missing part counted as zero.
            str = "create view  view100014 as select a.FHEmpNoID FHEmpNo_FHEmpNoID,a.FHDate"
            ds = GetDataSet("select * from bstemplate where ftype=10024 and (coltype=2 or coltype=7)", "DefaultTable")
            For i = 0 To ds.Tables(0).Rows.Count - 1
                ' Each coltype 2 or 7 column of template 10024 becomes one summed column, named by
                ' its MapName.
                [cstr] = GetDsValue(ds, i, "MapName")
                str = str & ",isnull(a." & [cstr] & ",0)+isnull(b." & [cstr] & ",0) " & [cstr]
            Next
            str = str & vbCrLf & " from bskaoqin a left join bskaoqinDiao b on a.FHEmpNoID=b.FHEmpNoID and year(a.fhdate)=year(b.fhdate) and month(a.fhdate)=month(b.fhdate) "
            Call ExecNoReturn(str)

        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    Private Sub m_Trans_AEvDGDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean) Handles m_Trans.AEvDGDoubleClick
        If m_Trans.m_Bill.m_TempID = 10020 Then
            bCancel = True
            ' Double-clicking opens the same editor as the Edit button.
            Call Edit(m_Trans.m_Bill.DG.GetGridCurrentRowCellValue("FHNo"), IIf(m_Trans.m_Bill.DG.GetGridCurrentRowCellValue("FHNo") = "0000", 1, 0), False)
        End If

        If m_Trans.m_Bill.m_TempID = 10022 Then
            ' For 10022, the double-click is only cancelled and starts no action.
            bCancel = True
        End If
    End Sub

    Private Sub m_Trans_AEvFormLoadEnd() Handles m_Trans.AEvFormLoadEnd
        If m_Trans.m_Bill.m_TempID = 10020 Then
            ' The views are rebuilt on every load of template 10020, after the copy button is
            ' added.
            m_Trans.m_Bill.AddButton("复制", "ViewCopy", "", "", True)
            Call InitView()
        End If
        If m_Trans.m_Bill.m_TempID = 10021 Then
            m_Trans.m_Bill.AddButton("计算工资", "JiSuan", "", "", True)
        End If
        If m_Trans.m_Bill.m_TempID = 10022 Then
            ' The salary list hides Add and Edit and offers only the print button added next.
            m_Trans.m_Bill.SetButtonVisible("Add", False)
            m_Trans.m_Bill.SetButtonVisible("Edit", False)
            m_Trans.m_Bill.AddButton("打印工资条", "PrintGZ", "", "", True)
        End If
    End Sub

    Private Sub Delete()
        Try
            If ShowMsgBox("是否删除?", MsgBoxStyle.YesNo) = MsgBoxResult.No Then Exit Sub
            Dim str As String
            ' Doubling single quotes keeps the FHNo inside the SQL literal. Appending "" turns a
            ' Nothing cell into an empty string.
            str = "delete from BsFormu where fhno='" & Replace(m_Trans.m_Bill.DG.GetGridCurrentRowCellValue("FHNo") & "", "'", "''") & "'"
            ' Both deletes go to the server in one batch. BsFormu rows are matched on fhno,
            ' BsFormuText rows on fno.
            str = str & vbCrLf & "delete from BsFormuText where fno='" & Replace(m_Trans.m_Bill.DG.GetGridCurrentRowCellValue("FHNo") & "", "'", "''") & "'"
            Call ExecNoReturn(str)
            ' The grid is refreshed so the deleted row disappears.
            m_Trans.m_Bill.Reflash()
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    Private Sub JiSuan()
        Try
            ' Salary calculation happens entirely inside this modal form.
            Dim frm As New GongZiJiSuan
            frm.ShowDialog()
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    Private Sub PrintGZ()
        Try
            Dim tda As New TaoDaExcelEx

            ' Sends the loaded table and the grid's header columns to the Excel template in the
            ' application folder.
            tda.PrintByExcel(Nothing, m_Trans.m_Bill.m_Ds.Tables(0), Nothing, m_Trans.m_Bill.DG.m_HeadCol, GetAppPath() & "\工资表打印模板.xls", True)

        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub
End Class
