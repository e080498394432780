Imports System.Collections.ObjectModel
Imports Pelbenor.PingTai.PelbeNorEnum
Imports Pelbenor.PingTai.BaseFunction

''' <summary>
''' Builds and runs SQL for template-driven bill forms: a permission check with logging, saving a
''' head row with its entry rows, and deleting a bill. CeateSaveSQL reads the head and entry table
''' names from bstransaction and the saved fields from bstemplate for a template id. It then returns
''' one batch of delete-then-insert statements, which CeateSaveSQLAndExec runs. FHtValue is changed
''' in place, so callers see the FID, FNo and entry indexes it assigns. Text values pass through
''' SqlText, which doubles single quotes.
''' </summary>
Public Class WebFunction
    '权限认证
    Public Shared Function CheckRight(ByVal RightListID As String, ByVal FUserID As String, ByVal UserName As String) As Boolean
        Dim strSql As String
        Dim ds As DataSet
        Dim strRightName As String
        Dim Errinfo As Exception
        Try
            ' The log row is written only on SQL Server, and before the Admin check, so Admin
            ' calls are logged too.
            If g_DbType = PelbeNorEnum.DbType.SqlServer Then
                '首先添加日志
                strRightName = BaseFunction.ExecReturnName("select * from bsrightlist where fid= '" & SqlText(RightListID) & "'", "FName")
                strSql = "insert into BsLog(FRithtID,FUserName,FText) values('" & SqlText(RightListID) & "','" & SqlText(UserName) & "','" & SqlText(strRightName) & "')"
                BaseFunction.ExecNoReturn(strSql)
            End If
            ' The user id "Admin" skips the grant lookup and is always allowed once logging has
            ' run.
            If FUserID = "Admin" Then
                Return True
            End If
            ' Unions direct user grants with grants to the user's role, which is found through
            ' bsuser.fhjiaoseid and then bsjiaose.fno. Any returned row means the right is
            ' granted.
            strSql = "select * from bsrightgrant where fuserid='" & SqlText(FUserID) & "' and frightid='" & SqlText(RightListID) & "'"
            strSql = strSql & "union " & vbCrLf
            strSql = strSql & "select * from bsrightgrantjiaose where fuserid=(" & vbCrLf
            strSql = strSql & "select fno from bsjiaose " & _
            " where fid=(select fhjiaoseid from bsuser where fno='" & SqlText(FUserID) & "'))" & _
            "  and frightid = '" & SqlText(RightListID) & "'" & vbCrLf
            ds = BaseFunction.GetDataSet(strSql, "Ds")
            If ds.Tables(0).Rows.Count > 0 Then
                Return True
            End If
            Return False
        Catch Errinfo
            ' Any exception, including a failed log insert or a failed lookup, is treated as no
            ' permission.
            Return False
        End Try
    End Function
    '得到保存时的 insert 语句
    Public Shared Function CeateSaveSQL(ByVal FtempID As Integer, _
            ByRef FHtValue As Hashtable) As String
        Dim dtTran As DataTable
        Dim dtMap As DataTable
        ' Row 0 of dtTran supplies FHeadTable and FEntryTable. dtMap lists only fields with
        ' needsave=1, where FPage 0 marks head fields and FPage 1 marks entry fields.
        dtTran = BaseFunction.GetDataTable("select * from bstransaction where fid=" & _
            FtempID, "DefaultTable")
        dtMap = BaseFunction.GetDataTable("select * from bstemplate where ftype=" & _
            FtempID & " and needsave=1 order by fpage", "DefaultTable")
        Dim pHasValue As Boolean '插入时只要一个字符加都行
        Dim ColumnName As String '字段名
        Dim ValueControlName As String '值控件名
        Dim i As Integer '通用循环
        Dim j As Integer '通用循环
        Dim SQLAfter As String '后续语句，在前面加上
        Dim SQLTemp As String 'SQL临时值
        Dim SQLMove As String
        Dim SQLInsertHead As String
        Dim SQLInsertBody As String
        Dim SQLFull As String
        Dim strDataType As String
        Dim strInsertBody As String = ""
        Dim strInsertHead As String = ""
        Dim strDefault As String = ""
        Dim bZero As Integer = 0
        Dim htHead As Hashtable
        Dim htBody As Collection(Of Hashtable)
        SQLFull = ""
        '插入表头
        '循环获取数据
        htHead = FHtValue("HeadData")
        ' FID 0 marks a new record: it gets the next id from GetMaxID, and FEID is set to the same
        ' value.
        If htHead("FID") = 0 Then
            htHead("FID") = GetMaxID(dtTran.Rows(0)("FHeadTable"), 1)
            htHead("FEID") = htHead("FID")
        End If
        ' A present but blank FNo gets a generated number. A missing FNo key is left alone.
        If htHead.Contains("FNo") Then
            If htHead("FNo") = "" Then
                htHead("FNo") = GetID(dtTran.Rows(0)("FHeadTable"))
            End If
        End If
        '删除SQL语句
        SQLMove = "delete from " & dtTran.Rows(0)("FHeadTable") & " where FID=" & _
                    htHead("FID") & vbCrLf
        ' The head row is always deleted by FID and reinserted, so the same batch serves both new
        ' and existing records.
        SQLInsertHead = "insert into " & dtTran.Rows(0)("FHeadTable") & "("

        SQLInsertBody = " Values("
        ' A field's value is read from htHead by MapName. When SelFieldName is non-empty, the
        ' column name comes from GetTextName on MapName. pHasValue only decides whether a comma
        ' goes before the column.
        For i = 0 To dtMap.Rows.Count - 1
            If dtMap.Rows(i)("FPage") = 0 Then
                ValueControlName = dtMap.Rows(i)("MapName")
                If dtMap.Rows(i)("SelFieldName") <> "" Then
                    ColumnName = BaseFunction.GetTextName(dtMap.Rows(i)("MapName"), "_")
                Else
                    ColumnName = dtMap.Rows(i)("MapName")
                End If
                strDataType = BaseFunction.GetDataTyepStr(dtMap, i)
                If pHasValue = False Then
                    SQLInsertHead = SQLInsertHead + ColumnName
                    ' strDataType wraps the value. With "'", the value O'Brien becomes 'O''Brien'.
                    ' Otherwise Val is used, so "12abc" gives 12 and a missing key gives 0.
                    SQLInsertBody = SQLInsertBody + strDataType & IIf(strDataType = "'", SqlText(htHead(ValueControlName)), Val(htHead(ValueControlName))) & strDataType
                    pHasValue = True
                Else
                    SQLInsertHead = SQLInsertHead + "," + ColumnName
                    SQLInsertBody = SQLInsertBody + "," + strDataType & IIf(strDataType = "'", SqlText(htHead(ValueControlName)), Val(htHead(ValueControlName))) & strDataType
                End If
            End If
        Next
        strInsertHead = SQLInsertHead + ")" + vbCrLf + SQLInsertBody + ")"
        '判断是否有子表写数据
        If FHtValue.Contains("BodyData") Then
            ' The entry delete is placed before the head delete, so entry rows go before their
            ' head row.
            SQLMove = "delete from " & dtTran.Rows(0)("FEntryTable") & " where FEID=" & _
             htHead("FID") & vbCrLf & SQLMove & vbCrLf
            htBody = FHtValue("BodyData")
            ' The first pass finds the largest FEIndex already set and stamps every entry with the
            ' head FID.
            For i = 0 To htBody.Count - 1
                If htBody(i)("FEIndex") > bZero Then
                    bZero = htBody(i)("FEIndex")
                End If
                htBody(i)("FEID") = htHead("FID")
            Next
            For i = 0 To htBody.Count - 1
                If htBody(i)("FEIndex") = 0 Then
                    ' New rows are numbered after the largest FEIndex. With indexes 3 and 5
                    ' already present, a new row at position 2 gets 5+2+1=8. When no row has an
                    ' index, rows get their positions 0, 1, 2.
                    htBody(i)("FEIndex") = bZero + i + IIf(bZero > 0, 1, 0)
                End If
            Next
            ' Each entry row gets its own insert from the FPage 1 fields. pHasValue is reset so
            ' each column list starts without a comma.
            For j = 0 To htBody.Count - 1
                SQLInsertHead = "insert into " & dtTran.Rows(0)("FEntryTable") & "("
                SQLInsertBody = " Values("
                pHasValue = False
                For i = 0 To dtMap.Rows.Count - 1
                    If dtMap.Rows(i)("FPage") = 1 Then
                        ValueControlName = dtMap.Rows(i)("MapName")
                        If dtMap.Rows(i)("SelFieldName") <> "" Then
                            ColumnName = BaseFunction.GetTextName(dtMap.Rows(i)("MapName"), "_")
                        Else
                            ColumnName = dtMap.Rows(i)("MapName")
                        End If
                        strDataType = BaseFunction.GetDataTyepStr(dtMap, i)
                        If pHasValue = False Then
                            SQLInsertHead = SQLInsertHead + ColumnName
                            SQLInsertBody = SQLInsertBody + _
                                strDataType & IIf(strDataType = "'", SqlText(htBody(j)(ValueControlName)), Val(htBody(j)(ValueControlName))) & strDataType
                            pHasValue = True
                        Else
                            SQLInsertHead = SQLInsertHead + "," + ColumnName
                            SQLInsertBody = SQLInsertBody + "," + strDataType & IIf(strDataType = "'", SqlText(htBody(j)(ValueControlName)), Val(htBody(j)(ValueControlName))) & strDataType
                        End If
                    End If
                Next
                strInsertBody = strInsertBody + vbCrLf + SQLInsertHead + ")" + vbCrLf + SQLInsertBody + ")"
            Next
        End If
        ' The batch order is deletes, head insert, entry inserts, then SQLAfter. In both SQLAfter
        ' and SQLBefore, #FID# is replaced by the head FID.
        SQLFull = SQLMove + strInsertHead + strInsertBody
        SQLTemp = ""
        If FHtValue.ContainsKey("SQLAfter") Then
            SQLTemp = FHtValue("SQLAfter")
            SQLFull = SQLFull & vbCrLf & _
                SQLTemp.Replace("#FID#", htHead("FID"))
        End If
        SQLTemp = ""
        If FHtValue.ContainsKey("SQLBefore") Then
            SQLTemp = FHtValue("SQLBefore")
            ' SQLBefore is prepended, so it runs ahead of the deletes.
            SQLFull = SQLTemp.Replace("#FID#", htHead("FID")) & vbCrLf & SQLFull
        End If

        Return SQLFull
    End Function
    '生成保存的SQL并执行
    Public Shared Function CeateSaveSQLAndExec(ByVal FtempID As Integer, _
                        ByRef FHtValue As Hashtable) As String
        Dim strSql As String
        ' The whole batch goes to ExecNoReturn in one call, after FHtValue has been filled with
        ' the assigned ids.
        strSql = CeateSaveSQL(FtempID, FHtValue)
        If strSql <> "" Then
            BaseFunction.ExecNoReturn(strSql)
        End If
        Return strSql
    End Function
    '填充控件的值
    Public Shared Sub FillDataToControl(ByVal FTempID As Integer, _
                              ByVal Controls As Object, _
                              ByVal Dt As DataTable)

    End Sub
    '删除数据
    Public Shared Function DeleteData(ByVal FID As Integer, ByVal FTempID As Integer) As Boolean
        Dim strSQL As String
        Dim dt As DataTable
        ' When the pre-delete check fails, nothing is deleted and the function returns its default
        ' False.
        If BaseFunction.CheckBeforeDelete(FID, FTempID) = False Then
            Exit Function
        End If
        dt = BaseFunction.GetDataTable("select * from bstransaction where fid=" & _
                                        FTempID, "DefaultTable")
        Dim pType As PelbeNorEnum.BillType
        pType = dt.Rows(0)("FType")
        ' Sale and buy bills delete their entry rows by feid before the head row. Other bill types
        ' delete only the head row.
        If pType = BillType.SaleBill Or pType = BillType.BuyBill Then
            strSQL = "delete from " & dt.Rows(0)("FEntryTable") & " where feid=" & FID
            strSQL = strSQL & vbCrLf & "delete from " & dt.Rows(0)("FHeadTable") & " where fid=" & FID
        Else
            strSQL = "delete from " & dt.Rows(0)("FHeadTable") & " where fid=" & FID
        End If
        BaseFunction.ExecNoReturn(strSQL)
        Return True
    End Function
    '转义SQL字符串中的单引号
    Private Shared Function SqlText(ByVal value As Object) As String
        ' Nothing and DBNull both become an empty string. Otherwise each quote is doubled, so It's
        ' becomes It''s.
        If value Is Nothing OrElse IsDBNull(value) Then
            Return ""
        End If
        Return CStr(value).Replace("'", "''")
    End Function
End Class
