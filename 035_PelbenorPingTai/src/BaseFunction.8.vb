Option Explicit On
Imports System.Data.SqlClient

Partial Public Class BaseFunction


    ''' <summary>
    ''' Builds a SELECT statement for transaction type FID from its BsTemplate rows. FPage 0 uses
    ''' header rows (page 0, alias a) and entry rows (page 1, alias b); FPage 1 uses only the header
    ''' part; FPage 2 uses only the entry part. Ht is optional. When present, it can supply the
    ''' template and transaction datasets, and it is passed to every filter and order helper. Any
    ''' exception is shown to the user, and an empty string is returned.
    ''' </summary>
    Public Shared Function GetSelectSQLByTemplateIDEx(ByVal FID As Integer, Optional ByVal FPage As Integer = 0, Optional ByVal Ht As Hashtable = Nothing) As String
        Try
            ' In each phase, BsTemplateDs holds the rows that own a lookup join, and BsTemplateDs1
            ' holds the remaining rows, including the ones that point into those joins.
            Dim BsTemplateDs As DataSet, BsTemplateDs1 As DataSet
            ' SQL and SqladdFrom start as Nothing, which the & operator treats as empty. Every
            ' select item is appended with a leading comma, which the fixed "select 1 FInDb"
            ' prefix later absorbs.
            Dim SQL As String, FilterSQL As String, OrderStr As String, SqladdFrom As String
            Dim Subht As Hashtable
            ' ColFieldNO starts at 0 and is never reset. Join aliases t1, t2, … therefore keep
            ' counting across the header phase and the entry phase, so no alias is reused.
            ' GetSubCondiction may also advance it.
            Dim i As Integer, Col As Integer, ColFieldNO As Integer, SameCol As Integer
            Dim TableName As String, WhereStr As String, SqlFromStr As String
            Dim BsTransactionDs As DataSet
            Dim Col1 As DataColumn
            Dim brs As Boolean
            Dim NowField As String, SelectItemFieldName As String

            WhereStr = ""
            OrderStr = ""
            FilterSQL = ""
            ' Subht carries input to and output from GetSubCondiction. It is rebuilt for each
            ' call.
            Subht = New Hashtable
            ' Header phase. It runs for FPage 0 (header plus entry) and FPage 1 (header only).
            If (FPage = 0 Or FPage = 1) Then
                ' A caller-supplied template dataset is copied twice, so the caller's table is
                ' never edited. The two copies are then pruned into the two row sets that the
                ' database queries below would return.
                If Ht IsNot Nothing AndAlso Ht.Contains("BsTemplateDs") Then
                    BsTemplateDs = Ht("BsTemplateDs").Copy
                    BsTemplateDs1 = Ht("BsTemplateDs").Copy
                    ' The loop walks backward so that RemoveAt(i) only shifts rows that have
                    ' already been visited. This keeps index i pointing at the same row in both
                    ' copies while each copy drops a different subset.
                    For i = BsTemplateDs.Tables(0).Rows.Count - 1 To 0 Step -1
                        With BsTemplateDs.Tables(0)
                            ' A page-0 row that has both SelItemCls and SelFieldName set stays in
                            ' BsTemplateDs. Any other page-0 row stays in BsTemplateDs1.
                            If .Rows(i)("FPage") = 0 Then
                                If .Rows(i)("SelItemCls") <> "" And .Rows(i)("SelFieldName") <> "" Then
                                    BsTemplateDs1.Tables(0).Rows.RemoveAt(i)
                                Else
                                    .Rows.RemoveAt(i)
                                End If
                            Else
                                ' Rows from any other page are dropped from both copies.
                                BsTemplateDs1.Tables(0).Rows.RemoveAt(i)
                                .Rows.RemoveAt(i)
                            End If
                        End With
                    Next
                End If
                ' Without a supplied template, the same split is read from BsTemplate. The two
                ' queries use opposite conditions, so each page-0 row lands in exactly one set.
                ' The second query also adds the two empty work columns.
                If BsTemplateDs Is Nothing Then
                    BsTemplateDs = GetDataSet("select * from BsTemplate where ftype=" & FID & " and FPage=0 and SelItemCls<>''  and selfieldname<>'' order by Visible desc, FIndex,FID", "DefaultTable")
                    BsTemplateDs1 = GetDataSet("select * ,'' SelItemCls1,'' SelFieldName1 from BsTemplate where ftype=" & FID & " and FPage=0 and not (SelItemCls<>''  and selfieldname<>'') order by Visible desc, FIndex,FID", "DefaultTable")
                End If

                ' A supplied template lacks SelItemCls1 and SelFieldName1. They are added as
                ' non-null columns defaulting to "", so the group logic below can read them before
                ' anything has been written to them.
                If Not BsTemplateDs1.Tables(0).Columns.Contains("SelItemCls1") Then
                    Col1 = New DataColumn("SelItemCls1")
                    Col1.DefaultValue = ""
                    Col1.AllowDBNull = False
                    Col1.DataType = BsTemplateDs1.Tables(0).Columns("SelItemCls").DataType
                    BsTemplateDs1.Tables(0).Columns.Add(Col1)
                    Col1 = New DataColumn("SelFieldName1")
                    Col1.DefaultValue = ""
                    Col1.AllowDBNull = False
                    Col1.DataType = BsTemplateDs1.Tables(0).Columns("SelFieldName").DataType
                    BsTemplateDs1.Tables(0).Columns.Add(Col1)
                End If



                ' Joins are generated only when both sets are non-empty. A header with no
                ' companion rows gets no lookup joins.
                If BsTemplateDs.Tables(0).Rows.Count > 0 And BsTemplateDs1.Tables(0).Rows.Count > 0 Then
                    For i = 0 To BsTemplateDs.Tables(0).Rows.Count - 1
                        With BsTemplateDs.Tables(0)
                            ' NeedSave = 1 marks a column stored on the header row itself, so it
                            ' is selected directly as a.MapName.
                            If .Rows(i)("NeedSave") = 1 Then
                                SQL = SQL & ",a." & .Rows(i)("MapName")
                            Else
                                ' The counter advances for every row that is not NeedSave, giving
                                ' that row the next alias number.
                                ColFieldNO = ColFieldNO + 1
                                If .Rows(i)("SelItemCls") <> "" Then
                                    SQL = SQL & ",t" & ColFieldNO & "." & .Rows(i)("SelFieldName") & " " & .Rows(i)("MapName")
                                    ' A SelItemCls value of -105 selects table bssubmessage. Any
                                    ' other value is resolved through GetSelectItemTableName.
                                    If Val(.Rows(i)("SelItemCls")) = -105 Then
                                        TableName = "bssubmessage"
                                    Else
                                        TableName = GetSelectItemTableName(.Rows(i)("SelItemCls"))
                                    End If

                                    ' The row's SelItemCls is replaced by its alias prefix, for
                                    ' example "t3." for the third join. Later filter and order
                                    ' calls, and the second loop's lookups, then refer to the
                                    ' joined table rather than to the original class value.
                                    .Rows(i)("SelItemCls") = "t" & ColFieldNO & "."
                                    ' The left join is appended without a condition. An ON clause
                                    ' is added only if a companion row below supplies one.
                                    SqladdFrom = SqladdFrom & vbCrLf & "left join " & TableName & " t" & ColFieldNO
                                    For Col = 0 To BsTemplateDs1.Tables(0).Rows.Count - 1
                                        ' Companion rows are matched by comparing this row's
                                        ' MapName with GetTextNo of the companion's MapName.
                                        If (.Rows(i)("MapName") = GetTextNo(BsTemplateDs1.Tables(0).Rows(Col)("MapName"), "_")) Then
                                            ' Only a companion whose SelFieldName is "FID"
                                            ' contributes the ON clause. For example, if
                                            ' GetTextName of its MapName yields X and the alias is
                                            ' t2, the text becomes "on a.X=t2.FID".
                                            If (BsTemplateDs1.Tables(0).Rows(Col)("SelFieldName") = "FID") Then
                                                SqladdFrom = SqladdFrom & " on a." & GetTextName(BsTemplateDs1.Tables(0).Rows(Col)("MapName"), "_") & "=t" & ColFieldNO & ".FID"
                                            End If
                                            ' Every matching companion, not only the FID one,
                                            ' inherits the alias prefix. The second loop uses it
                                            ' to qualify that companion's SelFieldName.
                                            BsTemplateDs1.Tables(0).Rows(Col)("SelItemCls") = "t" & ColFieldNO & "."
                                        End If
                                    Next
                                End If
                            End If
                            ' Filter text accumulates per row. The first non-empty order fragment
                            ' is prefixed with " order by ", and later fragments are joined with
                            ' commas.
                            WhereStr = WhereStr & GetFilterStr(.Rows(i)("SelItemCls"), .Rows(i)("MapName"), Ht, "", .Rows(i)("NeedSave"))
                            If CStr(OrderStr) = "" Then
                                FilterSQL = GetOrderStr(.Rows(i)("SelItemCls"), .Rows(i)("MapName"), Ht, "")
                                If CStr(FilterSQL) <> "" Then
                                    OrderStr = " order by " & FilterSQL
                                End If
                            Else
                                FilterSQL = GetOrderStr(.Rows(i)("SelItemCls"), .Rows(i)("MapName"), Ht, "")
                                If CStr(FilterSQL) <> "" Then
                                    OrderStr = OrderStr & "," & FilterSQL
                                End If
                            End If
                        End With
                    Next
                End If
                ' A line break separates this group's filter text from the text the companion loop
                ' adds.
                If CStr(WhereStr) <> "" Then
                    WhereStr = WhereStr & vbCrLf
                End If
                ' The companion loop resolves each BsTemplateDs1 row against the aliases assigned
                ' above. It runs even when the join loop was skipped.
                If BsTemplateDs1.Tables(0).Rows.Count > 0 Then
                    For i = 0 To BsTemplateDs1.Tables(0).Rows.Count - 1
                        With BsTemplateDs1.Tables(0)
                            ' A NeedSave companion selects a header column named by GetTextName of
                            ' its MapName, aliased back to its full MapName.
                            If .Rows(i)("NeedSave") = 1 Then
                                NowField = GetTextName(.Rows(i)("MapName"), "_")
                                SQL = SQL & ",a." & NowField & " " & .Rows(i)("MapName")
                                WhereStr = WhereStr & GetFilterStr("a.", .Rows(i)("MapName"), Ht, "", .Rows(i)("NeedSave"))
                                If CStr(OrderStr) = "" Then
                                    FilterSQL = GetOrderStr("a.", .Rows(i)("MapName"), Ht, "")
                                    If CStr(FilterSQL) <> "" Then
                                        OrderStr = " order by " & FilterSQL
                                    End If
                                Else
                                    FilterSQL = GetOrderStr("a.", .Rows(i)("MapName"), Ht, "")
                                    If CStr(FilterSQL) <> "" Then
                                        OrderStr = OrderStr & "," & FilterSQL
                                    End If
                                End If
                            End If
                            ' Only non-saved rows that name a lookup field are resolved through a
                            ' join alias.
                            If .Rows(i)("SelFieldName") <> "" And .Rows(i)("NeedSave") = 0 Then
                                brs = False
                                ' brs marks rows that must be handled as a group: the SelFieldName
                                ' contains "_", or another row shares both the GetTextNo of
                                ' MapName and the GetTextNo of SelFieldName.
                                If InStr(.Rows(i)("SelFieldName"), "_") > 0 Then
                                    brs = True
                                Else
                                    ' The check "Not (i = Col)" keeps a row from matching itself,
                                    ' so a single unmatched row stays on the simple path.
                                    For Col = 0 To BsTemplateDs1.Tables(0).Rows.Count - 1
                                        If GetTextNo(.Rows(i)("MapName"), "_") = GetTextNo(BsTemplateDs1.Tables(0).Rows(Col)("MapName"), "_") And
                                                .Rows(i)("SelFieldName").ToString.Trim = GetTextNo(BsTemplateDs1.Tables(0).Rows(Col)("SelFieldName"), "_") And
                                                Not (i = Col) Then
                                            brs = True
                                            Exit For
                                        End If
                                    Next
                                End If
                                ' Grouped rows share one sub-join built by GetSubCondiction. Row i
                                ' always satisfies its own match test, so SameCol, the first
                                ' match, is at most i. Because rows run in ascending order, the
                                ' group's first member has therefore already stored its alias
                                ' before any later member reads it.
                                If brs Then
                                    SelectItemFieldName = GetTextNo(.Rows(i)("SelFieldName"), "_")
                                    ' The value -1 means that no group member has been found yet
                                    ' in this scan.
                                    SameCol = -1
                                    For Col = 0 To BsTemplateDs1.Tables(0).Rows.Count - 1
                                        If GetTextNo(.Rows(i)("MapName"), "_") = GetTextNo(BsTemplateDs1.Tables(0).Rows(Col)("MapName"), "_") And
                                                        SelectItemFieldName = GetTextNo(BsTemplateDs1.Tables(0).Rows(Col)("SelFieldName"), "_") Then
                                            If SameCol = -1 Then
                                                SameCol = Col
                                            End If
                                            ' Only the group's first member builds the sub-join.
                                            If SameCol = i Then
                                                Subht = New Hashtable
                                                Subht("FType") = .Rows(i)("FType")
                                                Subht("SelFieldName") = .Rows(i)("SelFieldName")
                                                Subht("FIndex") = ColFieldNO
                                                Subht("SQLF1") = SqladdFrom
                                                Subht("MapName") = .Rows(i)("MapName")
                                                Subht("SelItemCls") = .Rows(i)("SelItemCls")
                                                ' GetSubCondiction receives the current join text
                                                ' and alias counter in SQLF1 and FIndex. The values
                                                ' it writes back to those keys, and to SelItemCls
                                                ' and SelFieldName, are taken as the new join text,
                                                ' counter, and select prefix.
                                                Call GetSubCondiction(Subht)
                                                SqladdFrom = Subht("SQLF1")
                                                ColFieldNO = Subht("FIndex")
                                                SQL = SQL & "," & Subht("SelItemCls") & Subht("SelFieldName") & " " & .Rows(i)("MapName")
                                                WhereStr = WhereStr & GetFilterStr(Subht("SelItemCls"), .Rows(i)("MapName"), Ht, Subht("SelFieldName"), .Rows(i)("NeedSave"))
                                                If OrderStr = "" Then
                                                    FilterSQL = GetOrderStr(Subht("SelItemCls"), .Rows(i)("MapName"), Ht, Subht("SelFieldName"))
                                                    If CStr(FilterSQL) <> "" Then
                                                        OrderStr = " order by " & FilterSQL
                                                    End If
                                                Else
                                                    FilterSQL = GetOrderStr(Subht("SelItemCls"), .Rows(i)("MapName"), Ht, Subht("SelFieldName"))
                                                    If CStr(FilterSQL) <> "" Then
                                                        OrderStr = OrderStr & "," & FilterSQL
                                                    End If
                                                End If

                                                ' The sub-join's alias and field are stored on the
                                                ' group's first row, where later members read them.
                                                BsTemplateDs1.Tables(0).Rows(SameCol)("SelItemCls1") = Subht("SelItemCls")
                                                BsTemplateDs1.Tables(0).Rows(SameCol)("SelFieldName1") = Subht("SelFieldName")

                                                Exit For
                                            ElseIf Col > SameCol Then

                                                ' For a later member, the first match after SameCol
                                                ' is given the stored alias, and its SelFieldName is
                                                ' replaced with the name GetSubSelFieldName returns
                                                ' for the group's FType and that row's MapName. One
                                                ' select item is then added, and the scan stops.
                                                BsTemplateDs1.Tables(0).Rows(Col)("SelItemCls") = BsTemplateDs1.Tables(0).Rows(SameCol)("SelItemCls1")
                                                BsTemplateDs1.Tables(0).Rows(Col)("SelFieldName") = GetSubSelFieldName(BsTemplateDs1.Tables(0).Rows(SameCol)("FType"), BsTemplateDs1.Tables(0).Rows(Col)("MapName"))
                                                SQL = SQL & "," & BsTemplateDs1.Tables(0).Rows(Col)("SelItemCls") & .Rows(i)("SelFieldName") & " " & .Rows(i)("MapName")
                                                WhereStr = WhereStr & GetFilterStr(.Rows(i)("SelItemCls"), .Rows(i)("MapName"), Ht, "", .Rows(i)("NeedSave"))
                                                If OrderStr = "" Then
                                                    FilterSQL = GetOrderStr(.Rows(i)("SelItemCls"), .Rows(i)("MapName"), Ht, "")
                                                    If CStr(FilterSQL) <> "" Then
                                                        OrderStr = " order by " & FilterSQL
                                                    End If
                                                Else
                                                    FilterSQL = GetOrderStr(.Rows(i)("SelItemCls"), .Rows(i)("MapName"), Ht, "")
                                                    If CStr(FilterSQL) <> "" Then
                                                        OrderStr = OrderStr & "," & FilterSQL
                                                    End If
                                                End If
                                                Exit For
                                            End If
                                        End If
                                    Next

                                Else
                                    ' Simple lookup. The row is tied to the header row whose
                                    ' MapName equals GetTextNo of this row's MapName, and it
                                    ' selects that header's alias plus this row's SelFieldName.
                                    ' For example, alias "t2." and SelFieldName FName give
                                    ' ",t2.FName" followed by MapName. Only the first match is
                                    ' used.
                                    SelectItemFieldName = GetTextNo(.Rows(i)("MapName"), "_")
                                    For Col = 0 To BsTemplateDs.Tables(0).Rows.Count - 1
                                        If (SelectItemFieldName = BsTemplateDs.Tables(0).Rows(Col)("MapName")) Then
                                            SQL = SQL & "," & BsTemplateDs.Tables(0).Rows(Col)("SelItemCls") & .Rows(i)("SelFieldName") & " " & .Rows(i)("MapName")
                                            WhereStr = WhereStr & GetFilterStr(.Rows(i)("SelItemCls"), .Rows(i)("MapName"), Ht, "", .Rows(i)("NeedSave"))
                                            If OrderStr = "" Then
                                                FilterSQL = GetOrderStr(.Rows(i)("SelItemCls"), .Rows(i)("MapName"), Ht, "")
                                                If CStr(FilterSQL) <> "" Then
                                                    OrderStr = " order by " & FilterSQL
                                                End If
                                                Exit For
                                            Else
                                                FilterSQL = GetOrderStr(.Rows(i)("SelItemCls"), .Rows(i)("MapName"), Ht, "")
                                                If CStr(FilterSQL) <> "" Then
                                                    OrderStr = OrderStr & "," & FilterSQL
                                                End If
                                            End If
                                            Exit For
                                        End If
                                    Next
                                End If
                            End If
                        End With
                    Next
                End If
            End If
            ' A line break closes the header phase's filter text before the entry phase adds more.
            If WhereStr <> "" Then
                WhereStr = WhereStr & vbCrLf
            End If
            BsTemplateDs = Nothing
            BsTemplateDs1 = Nothing
            ' Entry phase. It runs for FPage 0 and FPage 2, and mirrors the header phase with
            ' alias b and template page 1.
            If FPage = 0 Or FPage = 2 Then
                ' The supplied template is copied and pruned in the same way as above. For page 1,
                ' however, only SelItemCls decides the split; SelFieldName is not checked.
                If Ht IsNot Nothing AndAlso Ht.Contains("BsTemplateDs") Then
                    BsTemplateDs = Ht("BsTemplateDs").Copy
                    BsTemplateDs1 = Ht("BsTemplateDs").Copy
                    ' As in the header phase, walking backward keeps both copies index-aligned
                    ' during removal.
                    For i = BsTemplateDs.Tables(0).Rows.Count - 1 To 0 Step -1
                        With BsTemplateDs.Tables(0)
                            ' Page-1 rows with a SelItemCls go to the join set. Other page-1 rows
                            ' go to the companion set, and rows from any other page are dropped.
                            If .Rows(i)("FPage") = 1 Then
                                If .Rows(i)("SelItemCls") <> "" Then
                                    BsTemplateDs1.Tables(0).Rows.RemoveAt(i)
                                Else
                                    .Rows.RemoveAt(i)
                                End If
                            Else
                                BsTemplateDs1.Tables(0).Rows.RemoveAt(i)
                                .Rows.RemoveAt(i)
                            End If
                        End With
                    Next
                End If
                ' These database queries mirror the page-1 split above. They filter on SelItemCls
                ' alone.
                If BsTemplateDs Is Nothing Then
                    BsTemplateDs = GetDataSet("select * from BsTemplate where ftype=" & FID & " and FPage=1 and SelItemCls<>'' order by Visible desc, FIndex,FID", "DefaultTable")
                    BsTemplateDs1 = GetDataSet("select *,'' SelItemCls1,'' SelFieldName1 from BsTemplate where ftype=" & FID & " and FPage=1 and SelItemCls='' order by Visible desc, FIndex,FID", "DefaultTable")
                End If

                ' These work columns are added without a default or a non-null rule, unlike the
                ' header phase's columns.
                If Not BsTemplateDs1.Tables(0).Columns.Contains("SelItemCls1") Then
                    BsTemplateDs1.Tables(0).Columns.Add("SelItemCls1", BsTemplateDs1.Tables(0).Columns("SelItemCls").DataType)
                    BsTemplateDs1.Tables(0).Columns.Add("SelFieldName1", BsTemplateDs1.Tables(0).Columns("SelFieldName").DataType)
                End If

                ' The entry joins continue the same alias counter, so their aliases follow the
                ' header aliases. For example, two header joins followed by one entry join give
                ' t1, t2, t3.
                If BsTemplateDs.Tables(0).Rows.Count > 0 And BsTemplateDs1.Tables(0).Rows.Count > 0 Then
                    For i = 0 To BsTemplateDs.Tables(0).Rows.Count - 1
                        With BsTemplateDs.Tables(0)
                            If .Rows(i)("NeedSave") = 1 Then
                                SQL = SQL & ",b." & .Rows(i)("MapName")
                            Else
                                ' Each non-saved entry row takes the next alias number.
                                ColFieldNO = ColFieldNO + 1
                                If .Rows(i)("SelItemCls") <> "" Then
                                    SQL = SQL & ",t" & ColFieldNO & "." & .Rows(i)("SelFieldName") & " " & .Rows(i)("MapName")
                                    If Val(.Rows(i)("SelItemCls")) = -105 Then
                                        TableName = "bssubmessage"
                                    Else
                                        TableName = GetSelectItemTableName(.Rows(i)("SelItemCls"))
                                    End If

                                    ' The alias prefix replaces the class value, exactly as in the
                                    ' header phase.
                                    .Rows(i)("SelItemCls") = "t" & ColFieldNO & "."
                                    SqladdFrom = SqladdFrom & vbCrLf & "left join " & TableName & " t" & ColFieldNO
                                    For Col = 0 To BsTemplateDs1.Tables(0).Rows.Count - 1
                                        If (.Rows(i)("MapName") = GetTextNo(BsTemplateDs1.Tables(0).Rows(Col)("MapName"), "_")) Then
                                            If (BsTemplateDs1.Tables(0).Rows(Col)("SelFieldName") = "FID") Then
                                                ' Entry joins attach to the entry table: "on
                                                ' b.X=tN.FID".
                                                SqladdFrom = SqladdFrom & " on b." & GetTextName(BsTemplateDs1.Tables(0).Rows(Col)("MapName"), "_") & "=t" & ColFieldNO & ".FID"
                                            End If
                                            BsTemplateDs1.Tables(0).Rows(Col)("SelItemCls") = "t" & ColFieldNO & "."
                                        End If
                                    Next
                                End If
                            End If
                            WhereStr = WhereStr & GetFilterStr(.Rows(i)("SelItemCls"), .Rows(i)("MapName"), Ht, "", .Rows(i)("NeedSave"))
                            If CStr(OrderStr) = "" Then
                                FilterSQL = GetOrderStr(.Rows(i)("SelItemCls"), .Rows(i)("MapName"), Ht, "")
                                If CStr(FilterSQL) <> "" Then
                                    OrderStr = " order by " & FilterSQL
                                End If
                            Else
                                FilterSQL = GetOrderStr(.Rows(i)("SelItemCls"), .Rows(i)("MapName"), Ht, "")
                                If CStr(FilterSQL) <> "" Then
                                    OrderStr = OrderStr & "," & FilterSQL
                                End If
                            End If
                        End With
                    Next
                End If
                If CStr(WhereStr) <> "" Then
                    WhereStr = WhereStr & vbCrLf
                End If
                ' The companion loop for entry rows follows the same three paths as the header
                ' loop: NeedSave, grouped, and simple.
                If BsTemplateDs1.Tables(0).Rows.Count > 0 Then
                    For i = 0 To BsTemplateDs1.Tables(0).Rows.Count - 1
                        With BsTemplateDs1.Tables(0)
                            If .Rows(i)("NeedSave") = 1 Then
                                NowField = GetTextName(.Rows(i)("MapName"), "_")
                                SQL = SQL & ",b." & NowField & " " & .Rows(i)("MapName")
                                WhereStr = WhereStr & GetFilterStr("b.", .Rows(i)("MapName"), Ht, "", .Rows(i)("NeedSave"))
                                If CStr(OrderStr) = "" Then
                                    ' For entry NeedSave rows, the order fragment is requested
                                    ' with NowField rather than with the full MapName.
                                    FilterSQL = GetOrderStr("b.", NowField, Ht, "")
                                    If CStr(FilterSQL) <> "" Then
                                        OrderStr = " order by " & FilterSQL
                                    End If
                                Else
                                    FilterSQL = GetOrderStr("b.", NowField, Ht, "")
                                    If CStr(FilterSQL) <> "" Then
                                        OrderStr = OrderStr & "," & FilterSQL
                                    End If
                                End If
                            End If
                            ' This is the same test as in the header phase: a named lookup field
                            ' on a non-saved row.
                            If .Rows(i)("SelFieldName") <> "" And .Rows(i)("NeedSave") = 0 Then
                                brs = False
                                If InStr(.Rows(i)("SelFieldName"), "_") > 0 Then
                                    brs = True
                                Else
                                    For Col = 0 To BsTemplateDs1.Tables(0).Rows.Count - 1
                                        If GetTextNo(.Rows(i)("MapName"), "_") = GetTextNo(BsTemplateDs1.Tables(0).Rows(Col)("MapName"), "_") And
                                                .Rows(i)("SelFieldName").ToString.Trim = GetTextNo(BsTemplateDs1.Tables(0).Rows(Col)("SelFieldName"), "_") And
                                                Not (i = Col) Then
                                            brs = True
                                            Exit For
                                        End If
                                    Next
                                End If
                                ' Grouped entry rows share one GetSubCondiction sub-join. The
                                ' first member builds it, and later members reuse the values
                                ' stored in SelItemCls1 and SelFieldName1.
                                If brs Then
                                    SelectItemFieldName = GetTextNo(.Rows(i)("SelFieldName"), "_")
                                    SameCol = -1
                                    For Col = 0 To BsTemplateDs1.Tables(0).Rows.Count - 1
                                        If (GetTextNo(.Rows(i)("MapName"), "_") = GetTextNo(BsTemplateDs1.Tables(0).Rows(Col)("MapName"), "_") And
                                                        SelectItemFieldName = GetTextNo(BsTemplateDs1.Tables(0).Rows(Col)("SelFieldName"), "_")) Then
                                            If SameCol = -1 Then
                                                SameCol = Col
                                            End If
                                            ' The first group member passes the current join text
                                            ' and alias counter to GetSubCondiction, then adopts
                                            ' what it returns.
                                            If SameCol = i Then
                                                Subht = New Hashtable
                                                Subht("FType") = .Rows(i)("FType")
                                                Subht("SelFieldName") = .Rows(i)("SelFieldName")
                                                Subht("FIndex") = ColFieldNO
                                                Subht("SQLF1") = SqladdFrom
                                                Subht("MapName") = .Rows(i)("MapName")
                                                Subht("SelItemCls") = .Rows(i)("SelItemCls")
                                                Call GetSubCondiction(Subht)
                                                SqladdFrom = Subht("SQLF1")
                                                ColFieldNO = Subht("FIndex")
                                                SQL = SQL & "," & Subht("SelItemCls") & Subht("SelFieldName") & " " & .Rows(i)("MapName")
                                                WhereStr = WhereStr & GetFilterStr(Subht("SelItemCls"), .Rows(i)("MapName"), Ht, Subht("SelFieldName"), .Rows(i)("NeedSave"))
                                                If OrderStr = "" Then
                                                    FilterSQL = GetOrderStr(Subht("SelItemCls"), .Rows(i)("MapName"), Ht, Subht("SelFieldName"))
                                                    If CStr(FilterSQL) <> "" Then
                                                        OrderStr = " order by " & FilterSQL
                                                    End If
                                                Else
                                                    FilterSQL = GetOrderStr(Subht("SelItemCls"), .Rows(i)("MapName"), Ht, Subht("SelFieldName"))
                                                    If CStr(FilterSQL) <> "" Then
                                                        OrderStr = OrderStr & "," & FilterSQL
                                                    End If
                                                End If

                                                BsTemplateDs1.Tables(0).Rows(SameCol)("SelItemCls1") = Subht("SelItemCls")
                                                BsTemplateDs1.Tables(0).Rows(SameCol)("SelFieldName1") = Subht("SelFieldName")

                                                Exit For
                                            ElseIf Col > SameCol Then

                                                ' A later entry member reuses the first member's
                                                ' alias, and its field name is replaced through
                                                ' GetSubSelFieldName.
                                                BsTemplateDs1.Tables(0).Rows(Col)("SelItemCls") = BsTemplateDs1.Tables(0).Rows(SameCol)("SelItemCls1")
                                                BsTemplateDs1.Tables(0).Rows(Col)("SelFieldName") = GetSubSelFieldName(BsTemplateDs1.Tables(0).Rows(SameCol)("FType"), BsTemplateDs1.Tables(0).Rows(Col)("MapName"))
                                                SQL = SQL & "," & BsTemplateDs1.Tables(0).Rows(Col)("SelItemCls") & .Rows(i)("SelFieldName") & " " & .Rows(i)("MapName")
                                                WhereStr = WhereStr & GetFilterStr(.Rows(i)("SelItemCls"), .Rows(i)("MapName"), Ht, "", .Rows(i)("NeedSave"))
                                                If OrderStr = "" Then
                                                    FilterSQL = GetOrderStr(.Rows(i)("SelItemCls"), .Rows(i)("MapName"), Ht, "")
                                                    If CStr(FilterSQL) <> "" Then
                                                        OrderStr = " order by " & FilterSQL
                                                    End If
                                                Else
                                                    FilterSQL = GetOrderStr(.Rows(i)("SelItemCls"), .Rows(i)("MapName"), Ht, "")
                                                    If CStr(FilterSQL) <> "" Then
                                                        OrderStr = OrderStr & "," & FilterSQL
                                                    End If
                                                End If
                                                Exit For

                                            End If
                                        End If
                                    Next

                                Else
                                    ' Simple entry lookup. It uses the alias of the join row whose
                                    ' MapName equals GetTextNo of this row's MapName.
                                    SelectItemFieldName = GetTextNo(.Rows(i)("MapName"), "_")
                                    For Col = 0 To BsTemplateDs.Tables(0).Rows.Count - 1
                                        If (SelectItemFieldName = BsTemplateDs.Tables(0).Rows(Col)("MapName")) Then
                                            SQL = SQL & "," & BsTemplateDs.Tables(0).Rows(Col)("SelItemCls") & .Rows(i)("SelFieldName") & " " & .Rows(i)("MapName")
                                            WhereStr = WhereStr & GetFilterStr(.Rows(i)("SelItemCls"), .Rows(i)("MapName"), Ht, "", .Rows(i)("NeedSave"))
                                            If OrderStr = "" Then
                                                FilterSQL = GetOrderStr(.Rows(i)("SelItemCls"), .Rows(i)("MapName"), Ht, "")
                                                ' Every route through this branch ends the scan
                                                ' after the first match, whether or not an order
                                                ' fragment was found.
                                                If CStr(FilterSQL) = "" Then
                                                    Exit For
                                                Else
                                                    OrderStr = " order by " & FilterSQL
                                                    Exit For
                                                End If
                                            Else
                                                FilterSQL = GetOrderStr(.Rows(i)("SelItemCls"), .Rows(i)("MapName"), Ht, "")
                                                If CStr(FilterSQL) <> "" Then
                                                    OrderStr = OrderStr & "," & FilterSQL
                                                End If
                                            End If
                                            Exit For
                                        End If
                                    Next
                                End If
                            End If
                        End With
                    Next
                End If
            End If
            ' The working copies are released. From here on, only SQL and SqladdFrom carry results
            ' forward.
            BsTemplateDs = Nothing
            BsTemplateDs1 = Nothing
            ' The transaction row comes from Ht when it is supplied, otherwise from
            ' GetBsTransaction. Row 0 must exist; if it does not, the exception handler returns
            ' "".
            If Ht IsNot Nothing AndAlso Ht.Contains("BsTransactionDs") Then
                BsTransactionDs = Ht("BsTransactionDs")
            End If
            If BsTransactionDs Is Nothing Then
                BsTransactionDs = GetBsTransaction(FID)
            End If
            ' FPage 1 selects from the header table alone, as alias a.
            If FPage = 1 Then
                SqlFromStr = "select  1 FInDb" & SQL & vbCrLf & " from " & BsTransactionDs.Tables(0).Rows(0)("FHeadTable") & " a " & SqladdFrom & " WHERE 1=1 "
            Else
                ' For FPage 0, the transaction types -1, -2, -6, -9 and -7 also select from the
                ' header table alone. Any entry joins built earlier are still present in
                ' SqladdFrom, and they refer to alias b.
                If FPage = 0 Then
                    If BsTransactionDs.Tables(0).Rows(0)("FType") = -1 Or BsTransactionDs.Tables(0).Rows(0)("FType") = -2 Or
                            BsTransactionDs.Tables(0).Rows(0)("FType") = -6 Or BsTransactionDs.Tables(0).Rows(0)("FType") = -9 Or
                            BsTransactionDs.Tables(0).Rows(0)("FType") = -7 Then
                        SqlFromStr = "select  1 FInDb" & SQL & vbCrLf & " from " & BsTransactionDs.Tables(0).Rows(0)("FHeadTable") & " a " & SqladdFrom & " WHERE 1=1 "
                    Else
                        ' Other FPage 0 types inner-join the entry table to the header with
                        ' a.fid=b.feid. Only headers that have at least one entry row are
                        ' returned, one output row per entry.
                        SqlFromStr = "select  1 FInDb" & SQL & vbCrLf & " from " & BsTransactionDs.Tables(0).Rows(0)("FHeadTable") & " a inner join " & BsTransactionDs.Tables(0).Rows(0)("FEntryTable") & " b  on a.fid=b.feid " & SqladdFrom & " WHERE 1=1 "
                    End If
                Else
                    ' Any other FPage value, including 2, selects from the entry table alone, as
                    ' alias b.
                    SqlFromStr = "select  1 FInDb" & SQL & vbCrLf & " from " & BsTransactionDs.Tables(0).Rows(0)("FEntryTable") & " b " & SqladdFrom & " WHERE 1=1 "
                End If
            End If
            ' The WHERE text comes from CreateFilterStr over Ht. A raw FilterSQL entry in Ht is
            ' appended after it on its own line. The fixed "WHERE 1=1" lets this text follow
            ' without first checking whether a WHERE clause exists.
            WhereStr = CreateFilterStr(Ht)
            If Ht IsNot Nothing AndAlso Ht.Contains("FilterSQL") Then
                WhereStr = WhereStr & vbCrLf & Ht("FilterSQL")
            End If
            ' The order clause is produced by GetOrderStr called with empty prefix and field, so
            ' it depends on Ht alone.
            SqlFromStr = SqlFromStr & WhereStr & vbCrLf & GetOrderStr("", "", Ht, "")
            Return SqlFromStr
        Catch ex As Exception
            ' Any failure, such as a missing template table or an empty transaction row set, shows
            ' the full exception text to the user. The empty return value is the only failure
            ' signal callers receive.
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
            Return ""
        End Try
    End Function
End Class
