Imports System.Drawing.Drawing2D
Imports System.Data.SqlClient
Imports DBAccess
Imports System.Drawing.Printing
Imports Pelbenor.PingTai.PelbeNorEnum
Imports Pelbenor.PingTai.PelbeNorPublicEnum
Imports Pelbenor.PingTai.CalsaVanPublicFormItem
Imports Pelbenor.PingTai.DatabaseAccess.DBAccess
Imports Pelbenor.PingTai.DatabaseAccess.DBEnum

Partial Public Class BaseFunction
#Region "获取报表查询字符串参数名和参数值"
    ''' <summary>
    ''' 获取报表查询字符串参数名和参数值
    ''' </summary>
    Public Shared Function GetFilterStrForRpt(ByVal Fstr As String, ByVal FieldName As String, ByVal Ht As Hashtable) As String
        ' Scans the 1-based Collection stored under Ht("Filter"), whose items are Hashtables like
        ' those from PackageFilter, and turns only the first item whose MapName equals FieldName
        ' into one SQL condition fragment, with Fstr as the column expression. A missing Ht, a
        ' missing "Filter" key, an empty collection or no matching MapName all give "".
        Try
            Dim FTmp As String
            Dim TmpFilter As Collection
            If Ht Is Nothing Then
                Return ""

            Else
                If Ht.Contains("Filter") = True Then
                    TmpFilter = Ht("Filter")
                Else
                    Return ""
                End If
                If TmpFilter.Count = 0 Then
                    Return ""
                End If
            End If


            Dim i As Integer
            For i = 1 To TmpFilter.Count
                If FieldName = TmpFilter(i)("MapName") Then
                    ' FTmp is written on both sides of the value, so it acts as the delimiter that
                    ' GetDataTyepStr picks for this entry, for example a quote for text or nothing
                    ' at all.
                    FTmp = GetDataTyepStr(TmpFilter, i)
                    ' FRe holds the codes that PackageFilter stores. For example, FLuoJi "  And
                    ' ", FKuoHao "(", Fstr "a.FQty", FTmp "", FValue "5", FRe "-307" and
                    ' FFanKuoHao ")" give "  And  (a.FQty>=5)".
                    Select Case TmpFilter(i)("FRe").ToString

                        Case "-306"
                            Return (TmpFilter(i)("FLuoJi") & TmpFilter(i)("FKuoHao")) & Fstr & "=" & FTmp & QuoteFilterValue(TmpFilter(i)("FValue")) & FTmp & TmpFilter(i)("FFanKuoHao")
                        Case "-307"
                            Return (TmpFilter(i)("FLuoJi") & TmpFilter(i)("FKuoHao")) & Fstr & ">=" & FTmp & QuoteFilterValue(TmpFilter(i)("FValue")) & FTmp & TmpFilter(i)("FFanKuoHao")
                        Case "-308"
                            Return (TmpFilter(i)("FLuoJi") & TmpFilter(i)("FKuoHao")) & Fstr & "<=" & FTmp & QuoteFilterValue(TmpFilter(i)("FValue")) & FTmp & TmpFilter(i)("FFanKuoHao")
                        Case "-309"
                            Return (TmpFilter(i)("FLuoJi") & TmpFilter(i)("FKuoHao")) & Fstr & ">" & FTmp & QuoteFilterValue(TmpFilter(i)("FValue")) & FTmp & TmpFilter(i)("FFanKuoHao")
                        Case "-310"
                            Return (TmpFilter(i)("FLuoJi") & TmpFilter(i)("FKuoHao")) & Fstr & "<" & FTmp & QuoteFilterValue(TmpFilter(i)("FValue")) & FTmp & TmpFilter(i)("FFanKuoHao")
                        Case "-311"
                            Return (TmpFilter(i)("FLuoJi") & TmpFilter(i)("FKuoHao")) & Fstr & "<>" & FTmp & QuoteFilterValue(TmpFilter(i)("FValue")) & FTmp & TmpFilter(i)("FFanKuoHao")
                        Case "-312"
                            ' The "-312" and "-313" codes come from "in"/"notin" or "包含"/"不包含" but
                            ' render as LIKE and NOT LIKE with % on both sides, inside the FTmp
                            ' delimiters. With FTmp "'" and FValue "ab", the result is like
                            ' '%ab%'.
                            Return (TmpFilter(i)("FLuoJi") & TmpFilter(i)("FKuoHao")) & Fstr & " like " & FTmp & "%" & QuoteFilterValue(TmpFilter(i)("FValue")) & "%" & FTmp & TmpFilter(i)("FFanKuoHao")
                        Case "-313"
                            Return (TmpFilter(i)("FLuoJi") & TmpFilter(i)("FKuoHao")) & Fstr & " not like " & FTmp & "%" & QuoteFilterValue(TmpFilter(i)("FValue")) & "%" & FTmp & TmpFilter(i)("FFanKuoHao")
                        Case "-314"
                            ' The null tests ignore FValue and FTmp, so only the logic word, the
                            ' brackets and Fstr appear.
                            Return (TmpFilter(i)("FLuoJi") & TmpFilter(i)("FKuoHao")) & Fstr & " is null " & TmpFilter(i)("FFanKuoHao")
                        Case "-315"
                            Return (TmpFilter(i)("FLuoJi") & TmpFilter(i)("FKuoHao")) & Fstr & " is not null " & TmpFilter(i)("FFanKuoHao")
                        ' Any other code, including a raw operator that PackageFilter kept
                        ' unchanged, is rendered as equality.
                        Case Else
                            Return (TmpFilter(i)("FLuoJi") & TmpFilter(i)("FKuoHao")) & Fstr & "=" & FTmp & QuoteFilterValue(TmpFilter(i)("FValue")) & FTmp & TmpFilter(i)("FFanKuoHao")

                    End Select
                End If
            Next

            Return ""
        Catch ex As Exception
            ' Errors are shown to the user and not rethrown, and the caller receives "".
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Doubles each single quote so the value stays inside a SQL string literal, for example O'Neil
    ''' becomes O''Neil. Nothing and DBNull both become "".
    ''' </summary>
    Private Shared Function QuoteFilterValue(ByVal Value As Object) As String
        If Value Is Nothing OrElse IsDBNull(Value) Then
            Return ""
        End If
        Return Value.ToString().Replace("'", "''")
    End Function
#End Region

#Region "获取报表排序字符串参数表达式"
    ''' <summary>
    ''' 获取报表排序字符串参数表达式
    ''' </summary>
    Public Shared Function GetOrderStrForRpt(ByVal Fstr As String, ByVal FieldName As String, ByVal Ht As Hashtable) As String
        ' Returns Fstr unchanged when the 1-based Ht("Order") collection holds an entry whose
        ' MapName equals FieldName, and otherwise returns "". OrderDesc is not read here, so this
        ' method adds no sort direction.
        Try
            Dim TmpOrder As Collection


            If Ht Is Nothing Then
                Return ""
            Else
                Dim TmpBaseFun As New BaseFunction
                If Ht.Contains("Order") = True Then
                    TmpOrder = Ht("Order")
                Else
                    Return ""
                End If
                If TmpOrder.Count = 0 Then
                    Return ""
                End If
            End If


            Dim i As Integer
            For i = 1 To TmpOrder.Count
                If FieldName = TmpOrder(i)("MapName") Then
                    Return Fstr
                End If
            Next
            Return ""
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Function
#End Region

#Region "打包筛选条件"
    Public Shared Function PackageFilter(ByVal HeadText As String, ByVal FRe As String, ByVal FValue As String, ByVal MapName As String, ByVal ColType As Integer, ByVal SelItemCls As String, ByVal SelParentID As Integer, ByVal SelFieldName As String, Optional ByVal FLuoJi As String = " And ", Optional ByVal FKuoHao As String = "", Optional ByVal FFanKuoHao As String = "") As Hashtable
        ' Builds one filter entry for the "Filter" collection that GetFilterStrForRpt reads. FRe
        ' is lowercased first, so symbols, lowercase words and the Chinese labels all map to the
        ' codes -306 to -315. For example, "IsNotNull" becomes "isnotnull" and then "-315".
        Try
            Dim TmpHt As New Hashtable
            TmpHt("HeadText") = HeadText
            Select Case FRe.ToLower
                Case "="
                    TmpHt("FRe") = "-306"
                Case ">="
                    TmpHt("FRe") = "-307"
                Case "<="
                    TmpHt("FRe") = "-308"
                Case ">"
                    TmpHt("FRe") = "-309"
                Case "<"
                    TmpHt("FRe") = "-310"
                Case "<>"
                    TmpHt("FRe") = "-311"
                Case "in"
                    TmpHt("FRe") = "-312"
                Case "notin"
                    TmpHt("FRe") = "-313"
                Case "null"
                    TmpHt("FRe") = "-314"
                Case "isnotnull"
                    TmpHt("FRe") = "-315"
                Case "等于"
                    TmpHt("FRe") = "-306"
                Case "大于等于"
                    TmpHt("FRe") = "-307"
                Case "小于等于"
                    TmpHt("FRe") = "-308"
                Case "大于"
                    TmpHt("FRe") = "-309"
                Case "小于"
                    TmpHt("FRe") = "-310"
                Case "不等于"
                    TmpHt("FRe") = "-311"
                Case "包含"
                    TmpHt("FRe") = "-312"
                Case "不包含"
                    TmpHt("FRe") = "-313"
                Case "空值"
                    TmpHt("FRe") = "-314"
                Case "非空值"
                    TmpHt("FRe") = "-315"
                ' Unrecognised operators are stored as given, and GetFilterStrForRpt then treats
                ' them as "=".
                Case Else
                    TmpHt("FRe") = FRe
            End Select
            ' SelItemCls, SelParentID, SelFieldName, HeadText and ColType are stored but not read
            ' by the methods here.
            TmpHt("FValue") = FValue
            TmpHt("MapName") = MapName
            TmpHt("ColType") = ColType
            TmpHt("SelItemCls") = SelItemCls
            TmpHt("SelParentID") = SelParentID
            TmpHt("SelFieldName") = SelFieldName

            ' Padding keeps the logic word separated when fragments are joined; the default " And
            ' " is stored as "  And  ". GetFilterStrForRpt emits it even for the first condition,
            ' so the caller has to allow for a leading logic word.
            TmpHt("FLuoJi") = " " & FLuoJi & " "
            TmpHt("FKuoHao") = FKuoHao
            TmpHt("FFanKuoHao") = FFanKuoHao
            Return TmpHt
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try

    End Function
#End Region

#Region "打包排序"
    Public Shared Function PackageOrder(ByVal HeadText As String, ByVal MapName As String, ByVal ColType As Integer, Optional ByVal SelFieldName As String = "", Optional ByVal OrderDesc As Integer = 0) As Hashtable
        ' Builds one entry for the "Order" collection. GetOrderStrForRpt matches entries on
        ' MapName only, and OrderDesc defaults to 0.
        Try
            Dim TmpHt As New Hashtable
            TmpHt("HeadText") = HeadText
            TmpHt("MapName") = MapName
            TmpHt("ColType") = ColType
            TmpHt("SelFieldName") = SelFieldName
            TmpHt("OrderDesc") = OrderDesc
            Return TmpHt
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try

    End Function
#End Region

#Region "通过模板标识，获取业务实例数据表的表名"
    ''' <summary>
    ''' 通过模板标识，获取业务实例数据表的表名
    ''' </summary>
    Public Shared Function GetSelectItemTableName(ByVal FTempID As Integer) As String
        ' Looks first in the first table of g_SelectedItemTableNameDs for the row with FID equal
        ' to FTempID and takes its FHeadTable. A result of "-1" or blank counts as a miss and
        ' falls back to querying bstransaction.
        Try
            Dim FTableName As String = CStr(GetDsRowIndexValue(g_SelectedItemTableNameDs.Tables(0), "FID", FTempID.ToString(), "FHeadTable"))

            If FTableName.Trim = "-1" Or FTableName.Trim = "" Then
                ' FTempID is an Integer, so the concatenated SQL contains only digits at this
                ' position.
                FTableName = ExecReturnName("select * from bstransaction where fid=" & FTempID, "FHeadTable")
            End If
            Return FTableName
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
            ' On any error the user sees the message and the caller gets "".
            Return ""
        End Try
    End Function

#End Region

End Class
