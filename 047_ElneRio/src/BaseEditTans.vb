' Adds an Excel import button to bill forms with template IDs 100011, 20025, 20042 and 20043, and
' runs the import routine for that template when the button is clicked. All work goes through
' m_Trans, so Init must be called before any handler can run. Each import builds an empty DataSet
' from DG's head columns and lets ImportFromExcel fill it. Most routines then fill lookup and
' default columns, list codes already in the database, and put the first table into DG's
' m_Datatable. Before a save on template 100011, every row is stamped with the current user and
' date.
Imports Pelbenor.PingTai.BaseFunction
Imports Pelbenor.PingTai.SyroDor
Imports Pelbenor.PingTai.SelvaBex

Public Class BaseEditTans

#Region "初始化"
    ''' <summary>
    ''' Set only by Init. Because it is declared WithEvents, the Handles clauses below attach to
    ''' whatever object is assigned here, so no event is handled until Init runs.
    ''' </summary>
    Private WithEvents m_Trans As BaseDGEvent
    ''' <summary>
    ''' The CType throws if obj is not a BaseDGEvent. Calling Init again moves all handlers to the
    ''' new object.
    ''' </summary>
    Public Sub Init(ByVal obj As Object)
        m_Trans = CType(obj, BaseDGEvent)
    End Sub
#End Region
#Region "按钮事件"
    ''' <summary>
    ''' Only the item named "DaoRu" is acted on. Other buttons pass through with bCancel untouched.
    ''' </summary>
    Private Sub m_Trans_AEvButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean) Handles m_Trans.AEvButtonClick

        Dim oBtnName As String
        oBtnName = e.ClickedItem.Name

        Select Case oBtnName
            Case "DaoRu"
                ' Set before the template check, so the raiser gets the flag back even for a
                ' template ID with no import routine.
                bCancel = True
                ' These template IDs must match the list in m_Trans_AEvFormLoadEnd, or the button
                ' appears but does nothing.
                If m_Trans.m_Bill.m_TempID = 100011 Then
                    ImportsExcel()
                ElseIf m_Trans.m_Bill.m_TempID = 20025 Then
                    ImportsExcelJuanBan()
                ElseIf m_Trans.m_Bill.m_TempID = 20042 Then
                    ImportsExcelLuoWen()
                ElseIf m_Trans.m_Bill.m_TempID = 20043 Then
                    ImportsExcelFeiGang()
                End If

        End Select


    End Sub
#End Region
#Region "装载完毕"
    Private Sub m_Trans_AEvFormLoadEnd() Handles m_Trans.AEvFormLoadEnd
        ' The "DaoRu" name passed to AddButton is the key the click handler matches on. Or
        ' evaluates every comparison, which costs nothing here.
        If m_Trans.m_Bill.m_TempID = 100011 Or m_Trans.m_Bill.m_TempID = 20042 Or m_Trans.m_Bill.m_TempID = 20043 Or m_Trans.m_Bill.m_TempID = 20025 Then
            m_Trans.m_Bill.AddButton("导入", "DaoRu", "", "", True)
        End If
    End Sub


#End Region
#Region "导入"
    ''' <summary>
    ''' Fills the HuoGui status lookup columns and sets FBiller and FInDb on each row. It then lists
    ''' FHNO codes already in HuoGui, drops rows with a blank FHNO, and loads the rest into DG.
    ''' </summary>
    Private Sub ImportsExcel()

        Try
            Dim oImportFromExcel As New ImportFromExcel
            ' The table is named before the import and named again on the DataSet it returns, so
            ' the name holds on whatever object comes back.
            Dim oDataTable As DataSet = GetEmptyDataset(m_Trans.m_Bill.DG.m_HeadCol)
            oDataTable.Tables(0).TableName = "HuoGui"
            oDataTable = oImportFromExcel.ImportFromExcel(PackageHeadTextEx(-100011), oDataTable)

            If Not (oDataTable Is Nothing) Then
                oDataTable.Tables(0).TableName = "HuoGui"
                Dim irow As Integer
                Dim sssql As String
                Dim oDataset As DataSet
                For irow = 0 To oDataTable.Tables(0).Rows.Count - 1
                    ' The ID column is set to 0 before the lookup, so an unmatched status name
                    ' leaves ID 0 and FHRuStatus as imported. Single quotes are doubled, so a name
                    ' such as a'b is sent as a''b. On a match, FNo and FID come from the first row
                    ' returned.
                    If Trim(GetDsValue(oDataTable, irow, "FHRuStatus_FName")) <> "" Then
                        sssql = "select * from bssubmessage where fname = '" & Replace(Trim(GetDsValue(oDataTable, irow, "FHRuStatus_FName")), "'", "''") & "'"
                        oDataset = GetDataSet(sssql)
                        oDataTable.Tables(0).Rows(irow)("FHRuStatus_FHRuStatusID") = 0
                        If Not (oDataset Is Nothing) Then
                            If oDataset.Tables(0).Rows.Count > 0 Then
                                oDataTable.Tables(0).Rows(irow)("FHRuStatus") = oDataset.Tables(0).Rows(0)("FNo")
                                oDataTable.Tables(0).Rows(irow)("FHRuStatus_FHRuStatusID") = oDataset.Tables(0).Rows(0)("FID")

                            End If
                        End If
                    End If
                    ' Applied to every row, including rows later removed for a blank FHNO.
                    oDataTable.Tables(0).Rows(irow)("FBiller") = GetUserName
                    oDataTable.Tables(0).Rows(irow)("FInDb") = 0

                Next
            End If
            Dim strRet As String = ""
            If Not oDataTable Is Nothing Then
                Dim irow As Integer
                Dim sssql As String
                For irow = 0 To oDataTable.Tables(0).Rows.Count - 1
                    ' Every FHNO found in HuoGui is wrapped in angle brackets and appended. For
                    ' example, if A1 and B2 both exist, strRet becomes "<A1><B2>".
                    sssql = "select * from HuoGui where FHNO = '" & oDataTable.Tables(0).Rows(irow)("FHNO").ToString.Trim.Replace("'", "''") & "'"
                    If ExecReturnRowCount(sssql) > 0 Then
                        strRet = strRet & "<" & oDataTable.Tables(0).Rows(irow)("FHNO").ToString.Trim & ">"
                    End If
                Next
            End If
            If Not oDataTable Is Nothing Then
                Dim irow As Integer
                ' Walks backwards so that removing a row does not shift the indexes still to be
                ' visited. Going forwards would skip the row after each one removed.
                For irow = oDataTable.Tables(0).Rows.Count - 1 To 0 Step -1
                    If GetDsValue(oDataTable, irow, "FHNO").trim = "" Then
                        oDataTable.Tables(0).Rows.Remove(oDataTable.Tables(0).Rows(irow))
                    End If
                Next

            End If

            ' Only a warning: rows with duplicate codes stay in the table and are still loaded
            ' into DG.
            If strRet <> "" Then
                MsgBox("以下识别码重复，请检查。" & strRet)
            End If
            ' DG's ReadOnly is set to True while m_Datatable is replaced, then back to False.
            m_Trans.m_Bill.DG.ReadOnly = True
            ' When ImportFromExcel returns Nothing, DG's m_Datatable is cleared rather than left
            ' holding the earlier table.
            If oDataTable Is Nothing Then
                m_Trans.m_Bill.DG.m_Datatable = Nothing
            Else
                m_Trans.m_Bill.DG.m_Datatable = oDataTable.Tables(0)
            End If
            m_Trans.m_Bill.DG.ReadOnly = False

            oImportFromExcel = Nothing
        Catch ex As Exception
            ' Any exception is shown in full in a message box. If it happens before the
            ' assignment, DG keeps its earlier table.
            ShowMsgBox(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Only template 100011 is stamped, and bCancel is never set here, so the save always goes
    ''' ahead.
    ''' </summary>
    Private Sub m_Trans_AEvSaveBefor(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean) Handles m_Trans.AEvSaveBefor

        If m_Trans.m_Bill.m_TempID = 100011 Then
            Dim irow As Integer

            For irow = 0 To m_Trans.m_Bill.DG.RowCount - 1
                m_Trans.m_Bill.DG.SetGridCellText(irow, "FHXiuRen", GetUserName)
                ' .Date drops the time, and the text is a four-digit year with two-digit month and
                ' day, joined by hyphens.
                m_Trans.m_Bill.DG.SetGridCellText(irow, "FHXiuDate", Now().Date.ToString("yyyy-MM-dd"))
            Next
        End If
    End Sub
#End Region
#Region "导入卷板"
    ''' <summary>
    ''' Fills customer lookups and fixed shipping and trade fields, then lists FJuanHao values
    ''' already in juanban. Unlike ImportsExcel, it removes no blank rows before loading DG.
    ''' </summary>
    Private Sub ImportsExcelJuanBan()
        Try
            Dim oImportFromExcel As New ImportFromExcel
            Dim oDataTable As DataSet = GetEmptyDataset(m_Trans.m_Bill.DG.m_HeadCol)
            oDataTable.Tables(0).TableName = "JuanBan"
            oDataTable = oImportFromExcel.ImportFromExcel(PackageHeadTextEx(-20025), oDataTable)

            If Not (oDataTable Is Nothing) Then
                oDataTable.Tables(0).TableName = "JuanBan"
                Dim irow As Integer
                Dim sssql As String
                Dim oDataset As DataSet
                For irow = 0 To oDataTable.Tables(0).Rows.Count - 1
                    If Trim(GetDsValue(oDataTable, irow, "FCustNo_FCustName")) <> "" Then
                        ' Matches by prefix with LIKE, so a name of ABC matches any fhname that
                        ' begins with ABC, and the first row returned supplies FNo and FID.
                        sssql = "select * from bscust where fhname like '" & Replace(Trim(GetDsValue(oDataTable, irow, "FCustNo_FCustName")), "'", "''") & "%'"
                        oDataset = GetDataSet(sssql)
                        oDataTable.Tables(0).Rows(irow)("FCustNo_FCustID") = 0
                        If Not (oDataset Is Nothing) Then
                            If oDataset.Tables(0).Rows.Count > 0 Then
                                oDataTable.Tables(0).Rows(irow)("FCustNo") = oDataset.Tables(0).Rows(0)("FNo")
                                oDataTable.Tables(0).Rows(irow)("FCustNo_FCustID") = oDataset.Tables(0).Rows(0)("FID")
                            End If
                        End If
                    End If
                    ' The same fixed text and numeric IDs are written to every row, overwriting
                    ' anything imported in those columns.
                    oDataTable.Tables(0).Rows(irow)("FYunShun") = "船运"
                    oDataTable.Tables(0).Rows(irow)("FYunShun_FYSName") = "船运"
                    oDataTable.Tables(0).Rows(irow)("FYunShun_FYSID") = 112
                    oDataTable.Tables(0).Rows(irow)("FMaoYi") = "内贸"
                    oDataTable.Tables(0).Rows(irow)("FMaoYi_FYSName") = "内贸"
                    oDataTable.Tables(0).Rows(irow)("FMaoYi_FMYID") = 125
                    oDataTable.Tables(0).Rows(irow)("FBiller") = GetUserName
                Next irow
            End If
            Dim strRet As String = ""
            If Not oDataTable Is Nothing Then
                Dim irow As Integer
                Dim sssql As String
                For irow = 0 To oDataTable.Tables(0).Rows.Count - 1
                    ' A duplicate here is any FJuanHao already in juanban. It is reported in the
                    ' same "<code>" format.
                    sssql = "select * from juanban where FJuanHao = '" & oDataTable.Tables(0).Rows(irow)("FJuanHao").ToString.Trim.Replace("'", "''") & "'"
                    If ExecReturnRowCount(sssql) > 0 Then
                        strRet = strRet & "<" & oDataTable.Tables(0).Rows(irow)("FJuanHao").ToString.Trim & ">"
                    End If
                Next
            End If
            If strRet <> "" Then
                MsgBox("以下卷号重复，请检查。" & strRet)
            End If
            m_Trans.m_Bill.DG.ReadOnly = True
            If oDataTable Is Nothing Then
                m_Trans.m_Bill.DG.m_Datatable = Nothing
            Else
                m_Trans.m_Bill.DG.m_Datatable = oDataTable.Tables(0)
            End If
            m_Trans.m_Bill.DG.ReadOnly = False
            oImportFromExcel = Nothing
        Catch ex As Exception
            ShowMsgBox(ex.ToString)
        End Try
    End Sub
#End Region

#Region "导入扎卷"
    ''' <summary>
    ''' Like ImportsExcelJuanBan, but it also fills receiver columns, uses a different trade text
    ''' and ID, and checks duplicates against luowen.
    ''' </summary>
    Private Sub ImportsExcelLuoWen()
        Try
            Dim oImportFromExcel As New ImportFromExcel
            Dim oDataTable As DataSet = GetEmptyDataset(m_Trans.m_Bill.DG.m_HeadCol)
            oDataTable.Tables(0).TableName = "LuoWen"
            oDataTable = oImportFromExcel.ImportFromExcel(PackageHeadTextEx(-20042), oDataTable)

            If Not (oDataTable Is Nothing) Then
                oDataTable.Tables(0).TableName = "LuoWen"
                Dim irow As Integer
                Dim sssql As String
                Dim oDataset As DataSet
                For irow = 0 To oDataTable.Tables(0).Rows.Count - 1
                    If Trim(GetDsValue(oDataTable, irow, "FCustNo_FCustName")) <> "" Then
                        sssql = "select * from bscust where fhname like '" & Replace(Trim(GetDsValue(oDataTable, irow, "FCustNo_FCustName")), "'", "''") & "%'"
                        oDataset = GetDataSet(sssql)
                        oDataTable.Tables(0).Rows(irow)("FCustNo_FCustID") = 0
                        If Not (oDataset Is Nothing) Then
                            If oDataset.Tables(0).Rows.Count > 0 Then
                                oDataTable.Tables(0).Rows(irow)("FCustNo") = oDataset.Tables(0).Rows(0)("FNo")
                                oDataTable.Tables(0).Rows(irow)("FCustNo_FCustID") = oDataset.Tables(0).Rows(0)("FID")

                            End If
                        End If
                    End If

                    ' The receiver is looked up by exact name, unlike the customer's prefix match
                    ' above. Its ID is preset to 0 when there is no match.
                    If Trim(GetDsValue(oDataTable, irow, "FShouHuoNo_FShouHuoName")) <> "" Then
                        sssql = "select * from bscust where fhname = '" & Replace(Trim(GetDsValue(oDataTable, irow, "FShouHuoNo_FShouHuoName")), "'", "''") & "'"
                        oDataset = GetDataSet(sssql)
                        oDataTable.Tables(0).Rows(irow)("FShouHuoNo_FShouHuoID") = 0
                        If Not (oDataset Is Nothing) Then
                            If oDataset.Tables(0).Rows.Count > 0 Then
                                oDataTable.Tables(0).Rows(irow)("FShouHuoNo") = oDataset.Tables(0).Rows(0)("FNo")
                                oDataTable.Tables(0).Rows(irow)("FShouHuoNo_FShouHuoID") = oDataset.Tables(0).Rows(0)("FID")
                            End If
                        End If
                    End If
                    oDataTable.Tables(0).Rows(irow)("FYunShun") = "船运"
                    oDataTable.Tables(0).Rows(irow)("FYunShun_FYSName") = "船运"
                    oDataTable.Tables(0).Rows(irow)("FYunShun_FYSID") = 112

                    ' This trade text and ID differ from the values ImportsExcelJuanBan writes.
                    oDataTable.Tables(0).Rows(irow)("FMaoYi") = "外贸"
                    oDataTable.Tables(0).Rows(irow)("FMaoYi_FMYName") = "外贸"
                    oDataTable.Tables(0).Rows(irow)("FMaoYi_FMYID") = 124
                    oDataTable.Tables(0).Rows(irow)("FBiller") = GetUserName
                Next irow
            End If
            Dim strRet As String = ""
            If Not oDataTable Is Nothing Then
                Dim irow As Integer
                Dim sssql As String
                For irow = 0 To oDataTable.Tables(0).Rows.Count - 1
                    ' FJuanHao values are checked against the luowen table, and any hits are
                    ' listed in the message below.
                    sssql = "select * from luowen where FJuanHao = '" & oDataTable.Tables(0).Rows(irow)("FJuanHao").ToString.Trim.Replace("'", "''") & "'"
                    If ExecReturnRowCount(sssql) > 0 Then
                        strRet = strRet & "<" & oDataTable.Tables(0).Rows(irow)("FJuanHao").ToString.Trim & ">"
                    End If
                Next
            End If
            If strRet <> "" Then
                MsgBox("以下扎号重复，请检查。" & strRet)
            End If
            m_Trans.m_Bill.DG.ReadOnly = True
            If oDataTable Is Nothing Then
                m_Trans.m_Bill.DG.m_Datatable = Nothing
            Else
                m_Trans.m_Bill.DG.m_Datatable = oDataTable.Tables(0)
            End If
            m_Trans.m_Bill.DG.ReadOnly = False
            oImportFromExcel = Nothing
        Catch ex As Exception
            ShowMsgBox(ex.ToString)
        End Try
    End Sub
#End Region

#Region "导入废钢"
    ''' <summary>
    ''' Rows are loaded as imported, with no lookups, defaults, blank-row removal or duplicate
    ''' check. An exception here is shown in a message box.
    ''' </summary>
    Private Sub ImportsExcelFeiGang()
        Try
            Dim oImportFromExcel As New ImportFromExcel
            Dim oDataTable As DataSet = GetEmptyDataset(m_Trans.m_Bill.DG.m_HeadCol)
            oDataTable.Tables(0).TableName = "FeiGang"
            ' Each import passes the negated template ID that selected it, here -20043.
            oDataTable = oImportFromExcel.ImportFromExcel(PackageHeadTextEx(-20043), oDataTable)

            m_Trans.m_Bill.DG.ReadOnly = True
            If oDataTable Is Nothing Then
                m_Trans.m_Bill.DG.m_Datatable = Nothing
            Else
                m_Trans.m_Bill.DG.m_Datatable = oDataTable.Tables(0)
            End If
            m_Trans.m_Bill.DG.ReadOnly = False
            oImportFromExcel = Nothing
        Catch ex As Exception
            ShowMsgBox(ex.ToString)
        End Try
    End Sub
#End Region
End Class
