Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Drawing

Partial Public Class BaseFunction

#Region "  获取一个字符串中，所有指定字符串出现的 位置,ByVal TheString As String, ByVal Searchstring As String  "
 
    ''' <summary>
    ''' 制作条件字符串，字符串同时保存到 输入的Filter字典中
    ''' </summary>

    Public Shared Function GetFilterStr(ByVal Fstr As String, ByVal FieldName As String, ByRef Ht As Hashtable, Optional ByVal SelField As String = "", Optional ByVal NeedSave As Integer = 0) As String
        Try
            'NeedSave : 0 按查询要求生成条件语句  1只生成查询所需的字符串
            If Ht Is Nothing Then Return ""
            Dim StrFilter As String = ""
            Dim Ftb As Collection
            ' The "Filter" value is used as a VB Collection of condition entries, each read by key
            ' (MapName, FValue, SelFieldName, FLuoJi, FRe, FKuoHao, FFanKuoHao). Collection
            ' indexes start at 1, which is why the loop runs from 1 to Count.
            If Ht.Contains("Filter") = True Then
                Ftb = Ht.Item("Filter") '获取以前保存在 deviceBase 中的内容
            Else
                Return ""
            End If
            If Ftb.Count = 0 Then
                Return ""
            End If
            Dim i As Integer
            Dim JiunStr As String
            Dim DataTypeTeStr, OldFieldName As String
            Dim FValueStr As String
            For i = 1 To Ftb.Count
                ' Only entries whose MapName equals FieldName exactly become clauses. Several
                ' entries can share a MapName, and each one gets its own clause.
                If FieldName = Ftb(i).Item("MapName") Then
                    ' The string returned here is placed on both sides of the value.
                    ' QuoteFilterValue doubles any copy of it inside the value, so the value
                    ' cannot close the literal early.
                    DataTypeTeStr = GetDataTyepStr(Ftb, i)
                    FValueStr = QuoteFilterValue(Ftb(i).Item("FValue"), DataTypeTeStr)
                    ' The stored SelFieldName is used only when it is non-blank and NeedSave is 0.
                    ' Otherwise the other branch derives the column name from FieldName.
                    If Ftb(i).Item("SelFieldName").ToString.Trim <> "" And NeedSave = 0 Then
                        '如果由SelField指定时,就不用 自己的字段了
                        If SelField <> "" Then Ftb(i).Item("SelFieldName") = SelField
                        '如果是第一个,则不需要自己的 "and" 语句
                        If Ftb(i).Item("FLuoJi").trim <> "" Then
                            ' The joining word comes from FLuoJi padded with spaces and falls back
                            ' to " and ". It is put in front of every clause, the first one
                            ' included. When SelField is given, it has already overwritten the
                            ' entry's SelFieldName, so that change stays in the caller's Filter
                            ' collection.
                            JiunStr = " " & Ftb(i).Item("FLuoJi") & " "
                        Else
                            JiunStr = " and "
                        End If

                        ' FRe holds an operator code. Example: code "-307", FKuoHao "(", Fstr
                        ' "t.", SelFieldName "Qty", delimiter "'", FValue "5", FFanKuoHao ")" and
                        ' a blank FLuoJi give " and (t.Qty>='5')".
                        Select Case Ftb(i).Item("FRe").ToString
                            Case "-306" '等于
                                StrFilter = StrFilter & JiunStr & Ftb(i).Item("FKuoHao") & Fstr & Ftb(i).Item("SelFieldName").ToString.Trim & "=" & DataTypeTeStr & FValueStr & DataTypeTeStr & Ftb(i).Item("FFanKuoHao")
                            Case "-307" '大于等于
                                StrFilter = StrFilter & JiunStr & Ftb(i).Item("FKuoHao") & Fstr & Ftb(i).Item("SelFieldName").ToString.Trim & ">=" & DataTypeTeStr & FValueStr & DataTypeTeStr & Ftb(i).Item("FFanKuoHao")
                            Case "-308" '小于等于
                                StrFilter = StrFilter & JiunStr & Ftb(i).Item("FKuoHao") & Fstr & Ftb(i).Item("SelFieldName").ToString.Trim & "<=" & DataTypeTeStr & FValueStr & DataTypeTeStr & Ftb(i).Item("FFanKuoHao")
                            Case "-309" '大于
                                StrFilter = StrFilter & JiunStr & Ftb(i).Item("FKuoHao") & Fstr & Ftb(i).Item("SelFieldName").ToString.Trim & ">" & DataTypeTeStr & FValueStr & DataTypeTeStr & Ftb(i).Item("FFanKuoHao")
                            Case "-310" '小于
                                StrFilter = StrFilter & JiunStr & Ftb(i).Item("FKuoHao") & Fstr & Ftb(i).Item("SelFieldName").ToString.Trim & "<" & DataTypeTeStr & FValueStr & DataTypeTeStr & Ftb(i).Item("FFanKuoHao")
                            Case "-311" '不等于
                                StrFilter = StrFilter & JiunStr & Ftb(i).Item("FKuoHao") & Fstr & Ftb(i).Item("SelFieldName").ToString.Trim & "<>" & DataTypeTeStr & FValueStr & DataTypeTeStr & Ftb(i).Item("FFanKuoHao")
                            Case "-312" '为包含
                                ' The percent wildcards sit inside the delimiters, so value "ab"
                                ' with "'" becomes like '%ab%'. A percent sign or underscore in
                                ' the value itself is passed through unchanged.
                                StrFilter = StrFilter & JiunStr & Ftb(i).Item("FKuoHao") & Fstr & Ftb(i).Item("SelFieldName").ToString.Trim & " like " & DataTypeTeStr & "%" & FValueStr & "%" & DataTypeTeStr & Ftb(i).Item("FFanKuoHao")
                            Case "-313" '不包含
                                StrFilter = StrFilter & JiunStr & Ftb(i).Item("FKuoHao") & Fstr & Ftb(i).Item("SelFieldName").ToString.Trim & " not like " & DataTypeTeStr & "%" & FValueStr & "%" & DataTypeTeStr & Ftb(i).Item("FFanKuoHao")
                            Case "-314" '为空
                                ' The null tests ignore the value and the delimiter entirely.
                                StrFilter = StrFilter & JiunStr & Ftb(i).Item("FKuoHao") & Fstr & Ftb(i).Item("SelFieldName").ToString.Trim & " is null " & Ftb(i).Item("FFanKuoHao")
                            Case "-315" '不为空
                                StrFilter = StrFilter & JiunStr & Ftb(i).Item("FKuoHao") & Fstr & Ftb(i).Item("SelFieldName").ToString.Trim & " is not null " & Ftb(i).Item("FFanKuoHao")
                            ' Any code not listed above is treated as equality.
                            Case Else
                                StrFilter = StrFilter & JiunStr & Ftb(i).Item("FKuoHao") & Fstr & Ftb(i).Item("SelFieldName").ToString.Trim & "=" & DataTypeTeStr & FValueStr & DataTypeTeStr & Ftb(i).Item("FFanKuoHao")
                        End Select
                    Else
                        ' FieldName is the match key for the remaining entries, so it is saved
                        ' here and restored after the clause is built. Without the restore, later
                        ' entries would be compared against the derived name.
                        OldFieldName = FieldName
                        ' In this branch the column name comes from GetTextName with "_" instead
                        ' of from SelFieldName.
                        FieldName = GetTextName(FieldName, "_")
                        '如果是第一个,则不需要自己的 "and" 语句
                        If Ftb(i).Item("FLuoJi").trim <> "" Then
                            JiunStr = " " & Ftb(i).Item("FLuoJi") & " "
                        Else
                            JiunStr = " and "
                        End If
                        Select Case Ftb(i).Item("FRe").ToString
                            Case "-306" '等于
                                StrFilter = StrFilter & JiunStr & Ftb(i).Item("FKuoHao") & Fstr & FieldName & "=" & DataTypeTeStr & FValueStr & DataTypeTeStr & Ftb(i).Item("FFanKuoHao")
                            Case "-307" '大于等于
                                StrFilter = StrFilter & JiunStr & Ftb(i).Item("FKuoHao") & Fstr & FieldName & ">=" & DataTypeTeStr & FValueStr & DataTypeTeStr & Ftb(i).Item("FFanKuoHao")
                            Case "-308" '小于等于
                                StrFilter = StrFilter & JiunStr & Ftb(i).Item("FKuoHao") & Fstr & FieldName & "<=" & DataTypeTeStr & FValueStr & DataTypeTeStr & Ftb(i).Item("FFanKuoHao")
                            Case "-309" '大于
                                StrFilter = StrFilter & JiunStr & Ftb(i).Item("FKuoHao") & Fstr & FieldName & ">" & DataTypeTeStr & FValueStr & DataTypeTeStr & Ftb(i).Item("FFanKuoHao")
                            Case "-310" '小于
                                StrFilter = StrFilter & JiunStr & Ftb(i).Item("FKuoHao") & Fstr & FieldName & "<" & DataTypeTeStr & FValueStr & DataTypeTeStr & Ftb(i).Item("FFanKuoHao")
                            Case "-311" '不等于
                                StrFilter = StrFilter & JiunStr & Ftb(i).Item("FKuoHao") & Fstr & FieldName & "<>" & DataTypeTeStr & FValueStr & DataTypeTeStr & Ftb(i).Item("FFanKuoHao")
                            Case "-312" '为包含
                                StrFilter = StrFilter & JiunStr & Ftb(i).Item("FKuoHao") & Fstr & FieldName & " like " & DataTypeTeStr & "%" & FValueStr & "%" & DataTypeTeStr & Ftb(i).Item("FFanKuoHao")
                            Case "-313" '不包含
                                StrFilter = StrFilter & JiunStr & Ftb(i).Item("FKuoHao") & Fstr & FieldName & " not like " & DataTypeTeStr & "%" & FValueStr & "%" & DataTypeTeStr & Ftb(i).Item("FFanKuoHao")
                            Case "-314" '为空
                                ' As in the first branch, the null tests add no value or
                                ' delimiter.
                                StrFilter = StrFilter & JiunStr & Ftb(i).Item("FKuoHao") & Fstr & FieldName & " is null " & Ftb(i).Item("FFanKuoHao")
                            Case "-315" '不为空
                                StrFilter = StrFilter & JiunStr & Ftb(i).Item("FKuoHao") & Fstr & FieldName & " is not null " & Ftb(i).Item("FFanKuoHao")
                            ' Same fallback to equality as in the other branch.
                            Case Else
                                StrFilter = StrFilter & JiunStr & Ftb(i).Item("FKuoHao") & Fstr & FieldName & "=" & DataTypeTeStr & FValueStr & DataTypeTeStr & Ftb(i).Item("FFanKuoHao")
                        End Select

                        FieldName = OldFieldName
                    End If
                    ' Each clause is stored back on its own entry under this key. StrFilter is
                    ' then cleared, so the next matching entry starts from empty instead of adding
                    ' to earlier clauses.
                    Ftb(i).Item("#StrFilter2323dd34323") = StrFilter
                    StrFilter = ""
                End If
            Next
            ' StrFilter is cleared after every match, so the value returned here is an empty
            ' string. The built clauses are read from the entries.
            Return StrFilter
        Catch ex As Exception
            ' Any exception while the clauses are built shows the exception text and returns an
            ' empty string.
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
            Return ""
        End Try
    End Function

    Private Shared Function QuoteFilterValue(ByVal Value As Object, ByVal Delimiter As String) As String
        ' Nothing becomes an empty string; any other value goes through ToString.
        Dim Text As String = If(Value Is Nothing, "", Value.ToString)
        ' With no delimiter, the value is written bare and the text is returned unchanged.
        If String.IsNullOrEmpty(Delimiter) Then Return Text
        ' Example: "O'Neil" with delimiter "'" becomes "O''Neil", which standard SQL literal
        ' syntax reads back as a single quote inside the text.
        Return Text.Replace(Delimiter, Delimiter & Delimiter)
    End Function

#End Region

End Class
