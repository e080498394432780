Imports Pelbenor.PingTai.PelbeNorEnum
Imports Pelbenor.PingTai.DatabaseAccess
Imports Pelbenor.PingTai.PelbeNorPubForm
Imports Pelbenor.PingTai.PelbeNorPubClass
Imports Pelbenor.PingTai.CalsaVanPublicFormItem
Imports Pelbenor.PingTai.PelbeNorPulicSql
Partial Public Class BaseFunction

    ''' <summary>
    ''' Builds one text batch that saves every row of the first table: a row whose FInDb value is
    ''' zero becomes an insert, any other row becomes an update keyed on its FID. Only HeadCol
    ''' entries with NeedSave = 1 are written, and statements are joined by line breaks with no
    ''' separator. Returns Nothing when the dataset is Nothing or its first table has no rows.
    ''' </summary>
    Public Shared Function GetSharedUpdateSql(ByVal Ds As DataSet, ByVal HeadCol As Collection, ByVal TableName As String) As String
        If Ds Is Nothing Then
            Return Nothing
        End If
        If Ds.Tables(0).Rows.Count = 0 Then
            Return Nothing
        End If
        ' An instance is needed here because GetTextName is called through it in the branches
        ' below.
        Dim dt As New BaseFunction
        Dim i, j As Integer
        Dim ColName, MapName As String
        Dim UpdateSql, FieldSql As String
        Dim IsF As Boolean
        UpdateSql = ""
        ' Each row is handled on its own, so inserts and updates can be mixed in one returned
        ' string.
        For j = 0 To Ds.Tables(0).Rows.Count - 1
            ' Val turns a missing or non-numeric FInDb into 0, so such rows take the insert path.
            If Val(GetDsValue(Ds, j, "FInDb")) = 0 Then
                FieldSql = "insert into " & TableName & "("
                Dim ValueSql As String
                ValueSql = " Values("
                ' IsF marks whether a column has been written yet, which decides whether the next
                ' one needs a leading comma.
                IsF = False
                For i = 1 To HeadCol.Count Step 1
                    If HeadCol(i)("NeedSave") = 1 Then
                        ' When SelFieldName is set, the database column name is taken from MapName
                        ' through GetTextName with "_"; otherwise MapName is used as it stands.
                        If HeadCol(i)("SelFieldName") <> "" Then
                            ColName = dt.GetTextName(HeadCol(i)("MapName"), "_")
                        Else
                            ColName = HeadCol(i)("MapName")
                        End If
                        MapName = HeadCol(i)("MapName")
                        ' On the insert path, null cells are left out of both the column list and
                        ' the value list, so the database supplies their values.
                        If Not IsDBNull(Ds.Tables(0).Rows(j)(MapName)) Then
                            Dim MyChar As String
                            ' GetDataTyepStr supplies the characters wrapped around the value;
                            ' later code treats a single quote as the mark of a text column.
                            MyChar = GetDataTyepStr(HeadCol, i)
                            ' Non-date columns are trimmed and have their quotes doubled; date
                            ' columns are formatted as yyyy-MM-dd.
                            If HeadCol(i)("ColType") <> ColumnType.ColorValue Then
                                If IsF = False Then
                                    FieldSql &= GetTextName(ColName, "_")
                                    ValueSql &= MyChar & SqlText(Trim(Ds.Tables(0).Rows(j)(MapName))) & MyChar
                                    IsF = True
                                Else
                                    FieldSql &= "," & ColName
                                    ValueSql &= "," & MyChar & SqlText(Trim(Ds.Tables(0).Rows(j)(MapName))) & MyChar
                                End If
                            Else
                                If IsF = False Then
                                    FieldSql &= ColName
                                    ValueSql &= MyChar & IIf(IsDBNull(Ds.Tables(0).Rows(j)(MapName)), Ds.Tables(0).Rows(j)(MapName), Format(Ds.Tables(0).Rows(j)(MapName), "yyyy-MM-dd")) & MyChar
                                    IsF = True
                                Else
                                    FieldSql &= "," & ColName
                                    ValueSql &= "," & MyChar & IIf(IsDBNull(Ds.Tables(0).Rows(j)(MapName)), Ds.Tables(0).Rows(j)(MapName), Format(Ds.Tables(0).Rows(j)(MapName), "yyyy-MM-dd")) & MyChar
                                End If
                            End If
                        End If
                    End If
                Next
                ' Each insert uses two lines, the column list and then the values.
                UpdateSql &= "" & vbCrLf & FieldSql & ")" & vbCrLf & ValueSql & ")"
            Else
                ' The update path rebuilds FieldSql from scratch when its first field is written,
                ' so nothing is left over from an earlier row.
                IsF = False
                For i = 1 To HeadCol.Count Step 1
                    If HeadCol(i)("NeedSave") = 1 Then
                        If HeadCol(i)("SelFieldName") <> "" Then
                            ColName = dt.GetTextName(HeadCol(i)("MapName"), "_")
                        Else
                            ColName = HeadCol(i)("MapName")
                        End If
                        MapName = HeadCol(i)("MapName")
                        If Not IsDBNull(Ds.Tables(0).Rows(j)(MapName)) Then
                            Dim MyChar As String
                            MyChar = GetDataTyepStr(HeadCol, i)
                            ' Update values are formatted by column type: dates as yyyy-MM-dd,
                            ' numeric types through Val, and the rest as escaped text.
                            If HeadCol(i)("ColType") = ColumnType.ColorValue Then
                                If IsF = False Then
                                    FieldSql = "update " & TableName & " set " & _
                                    dt.GetTextName(ColName, "_") & "=" & MyChar & Format(Ds.Tables(0).Rows(j)(MapName), "yyyy-MM-dd").ToString & MyChar
                                    IsF = True
                                Else
                                    FieldSql &= "," & dt.GetTextName(ColName, "_") & "=" & MyChar & Format(Ds.Tables(0).Rows(j)(MapName), "yyyy-MM-dd").ToString & MyChar
                                End If
                            ElseIf HeadCol(i)("ColType") = ColumnType.CheckBox Or HeadCol(i)("ColType") = ColumnType.Combo Then
                                If IsF = False Then
                                    FieldSql = "update " & TableName & " set " & _
                                    dt.GetTextName(ColName, "_") & "=" & MyChar & SqlText(Trim(GetDsValue(Ds, j, MapName))) & MyChar
                                    IsF = True
                                Else
                                    FieldSql &= "," & dt.GetTextName(ColName, "_") & "=" & MyChar & SqlText(GetDsValue(Ds, j, MapName)) & MyChar
                                End If
                            ElseIf HeadCol(i)("ColType") = ColumnType.Num Or HeadCol(i)("ColType") = ColumnType.Dou Or HeadCol(i)("ColType") = ColumnType.Joinin Then
                                ' Val reads the leading number and stops at the first character it
                                ' cannot use, so "12abc" is written as 12 and "" as 0.
                                If IsF = False Then
                                    FieldSql = "update " & TableName & " set " & _
                                  dt.GetTextName(ColName, "_") & "=" & MyChar & Val(Trim(GetDsValue(Ds, j, MapName))) & MyChar
                                    IsF = True
                                Else
                                    FieldSql &= "," & dt.GetTextName(ColName, "_") & "=" & Val(MyChar & GetDsValue(Ds, j, MapName)) & MyChar
                                End If
                            Else
                                If IsF = False Then
                                    FieldSql = "update " & TableName & " set " & _
                                    dt.GetTextName(ColName, "_") & "=" & MyChar & SqlText(Trim(GetDsValue(Ds, j, MapName))) & MyChar
                                    IsF = True
                                Else
                                    FieldSql &= "," & dt.GetTextName(ColName, "_") & "=" & MyChar & SqlText(GetDsValue(Ds, j, MapName)) & MyChar
                                End If
                            End If
                        Else
                            ' A null cell still updates its column: dates become null, quoted
                            ' types become an empty string, and all other types become 0.
                            Dim MyChar As String
                            MyChar = GetDataTyepStr(HeadCol, i)
                            If HeadCol(i)("ColType") = ColumnType.ColorValue Then
                                If IsF = False Then
                                    FieldSql = "update " & TableName & " set " & _
                                  dt.GetTextName(ColName, "_") & "=null"
                                    IsF = True
                                Else
                                    FieldSql &= "," & dt.GetTextName(ColName, "_") & "=null"
                                End If
                            Else
                                If IsF = False Then
                                    If MyChar = "'" Then
                                        FieldSql = "update " & TableName & " set " & _
                                      dt.GetTextName(ColName, "_") & "=''"
                                    Else
                                        FieldSql = "update " & TableName & " set " & _
                                      dt.GetTextName(ColName, "_") & "=0"
                                    End If
                                    IsF = True
                                Else
                                    If MyChar = "'" Then
                                        FieldSql &= "," & dt.GetTextName(ColName, "_") & "=''"
                                    Else
                                        FieldSql &= "," & dt.GetTextName(ColName, "_") & "=0"
                                    End If
                                End If

                            End If
                        End If
                    End If
                Next
                ' A row with no saved columns produces no update statement. For example, FID 7
                ' with one text column holding O'Neil gives "update T set <col>='O''Neil' where
                ' fid= 7".
                If IsF Then
                    UpdateSql &= "" & vbCrLf & FieldSql & " where fid= " & Ds.Tables(0).Rows(j).Item("FID")
                End If
            End If
        Next
        Return UpdateSql
    End Function

    ''' <summary>
    ''' Doubles each single quote so the value can sit inside a quoted SQL literal. Convert.ToString
    ''' turns Nothing into an empty string.
    ''' </summary>
    Private Shared Function SqlText(ByVal Value As Object) As String
        Return Convert.ToString(Value).Replace("'", "''")
    End Function

    ''' <summary>
    ''' Builds a select that returns one aliased column per HeadCol entry, named by its MapName and
    ''' filled with a typed placeholder, so the caller gets the right column layout with no real
    ''' data. Returns Nothing when HeadCol is Nothing or empty, or when any step throws.
    ''' </summary>
    Public Shared Function GetEmpSelectSQL(ByVal HeadCol As Collection, Optional ByVal sField As String = "") As String
        Try
            If HeadCol Is Nothing Then Exit Function
            If HeadCol.Count = 0 Then Exit Function
            Dim dt As New BaseFunction
            Dim i As Integer
            Dim dataStr As String
            dataStr = GetDataTyepStr(HeadCol, 1)
            Dim sql As String
            ' For the first entry only, a date column gets today's date if its type is quoted and
            ' 0 if not. Other first columns get '' or 0.0.
            If HeadCol(1)("ColType") = ColumnType.ColorValue Then
                sql = "select " & _
                  IIf(dataStr = "'", "'" & Format(Now, "yyyy-MM-dd") & "' ", "0 ") & HeadCol(1)("MapName")
            Else
                sql = "select " & _
                    IIf(dataStr = "'", "'' ", "0.0 ") & HeadCol(1)("MapName")
            End If
            For i = 2 To HeadCol.Count Step 1
                dataStr = GetDataTyepStr(HeadCol, i)
                ' From the second entry on, dates are typed as a null datetime, Joinin columns get
                ' the integer 0, and other columns get '' or 0.0 depending on their quote
                ' character.
                If HeadCol(i)("ColType") = ColumnType.ColorValue Then
                    sql &= "," & "convert(datetime,null) " & HeadCol(i)("MapName")
                ElseIf HeadCol(i)("ColType") = ColumnType.Joinin Then
                    sql &= "," & "0 " & HeadCol(i)("MapName")
                Else
                    sql &= "," & _
                    IIf(dataStr = "'", "'' ", "0.0 ") & HeadCol(i)("MapName")
                End If
            Next
            ' sField is placed straight after the column list, so any extra columns it holds must
            ' start with a comma. The filter on an empty FNo keeps the user table as the source
            ' for the placeholders.
            sql &= vbCrLf & sField & " from BsUser where FNo=''"
            Return sql
        Catch ex As Exception
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' Runs the placeholder select with an extra condition added to its filter and returns the
    ''' resulting dataset. On an exception the error is ignored and Nothing is returned.
    ''' </summary>
    Public Shared Function GetEmptyDataset(ByVal HeadCol As Collection, Optional ByVal sField As String = "") As DataSet
        Try
            Dim sql As String
            sql = GetEmpSelectSQL(HeadCol, sField)
            GetEmptyDataset = GetDataSet(sql & "Or FNo='Admin'", "DefaultTable")
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Turns every row of the first table into an insert for FTable. The result is a block of
    ''' deletes, then the inserts, then a "go" batch separator. Errors are shown in a message box
    ''' and Nothing is returned.
    ''' </summary>
    Public Shared Function CreateInsertSqlbyDs(ByVal Ds As DataSet, _
ByVal FTable As String) As String
        Try
            Dim str As String = "" & ""
            Dim Value As String
            Dim CellValue As String
            Dim col, newValue As String
            Dim i, m, k As Integer
            newValue = ""
            k = Ds.Tables(0).Columns.Count
            Dim DeleteSql As String = ""
            ' This query finds FTable's column whose colstat bit 1 is set, which SQL Server uses
            ' for the identity column. That column is left out of the inserts.
            Dim TableIdstr As String = ExecReturnName("select  name from syscolumns where id =object_id('" & FTable & "')  and colstat & 1 = 1  ", "name")
            ' k counts the columns that will be written. It drops by one when the identity column
            ' is in the dataset, so the m = k check below still closes the lists on the last
            ' column written.
            If TableIdstr <> "" AndAlso Ds.Tables(0).Columns.Contains(TableIdstr.Trim) Then
                k = Ds.Tables(0).Columns.Count - 1
            End If


            For i = 0 To Ds.Tables(0).Rows.Count - 1
                col = "insert into " & FTable & "("
                Value = " values("
                m = 0
                For Each ddr As System.Data.DataColumn In Ds.Tables(0).Columns
                    ' Any column named fid or feid, compared without case, adds a delete of the
                    ' existing record with that key. All deletes gather ahead of the inserts.
                    If ddr.ColumnName.ToLower = "fid" Or ddr.ColumnName.ToLower = "feid" Then
                        DeleteSql = DeleteSql & " " & "delete from " & FTable & " where " & ddr.ColumnName & "=" & Ds.Tables(0).Rows(i)(ddr.ColumnName) & vbCrLf
                    End If
                    If ddr.ColumnName.ToLower.Trim() <> TableIdstr.ToLower.Trim() Then

                        ' GetTypeString supplies the characters wrapped around each value for this
                        ' column's data type.
                        newValue = GetTypeString(ddr)
                        m = m + 1
                        ' Binary columns are written as empty values rather than converted to
                        ' text.
                        If ddr.DataType.Name = "Byte[]" Then
                            CellValue = ""
                        Else
                            CellValue = GetDsValue(Ds, i, ddr.ColumnName).ToString.Trim
                        End If
                        CellValue = CellValue.Replace("'", "''")
                        ' If the identity column is the last one in the table, m never reaches k,
                        ' and the lists end with the preceding comma.
                        If m = k Then
                            col &= Trim(ddr.ColumnName) & ")"
                            Value &= newValue & CellValue & newValue & ")"
                        Else
                            col &= Trim(ddr.ColumnName) & ","
                            Value &= newValue & CellValue & newValue & ","
                        End If
                    End If
                Next
                col &= vbCrLf & Value & vbCrLf
                str &= col & vbCrLf
            Next
            CreateInsertSqlbyDs = DeleteSql & vbCrLf & str & "go"

        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Fills a combo box with "FNo FName" entries, optionally preceded by a blank item, for the
    ''' given parent type.
    ''' </summary>
    Public Shared Sub AddSubmessageComboItem(ByVal FType As Integer, ByVal Cb As ComboBox, Optional ByVal NeedEmptRow As Boolean = True)
        Try
            Dim dt As DataTable

            ' Types 505 to 509 are read from tables named by the type number in the
            ' g_FilterDS_LuoJi dataset instead of being queried.
            If FType = 505 Or FType = 506 Or FType = 507 Or FType = 508 Or FType = 509 Then
                dt = g_FilterDS_LuoJi.Tables(FType.ToString)
            Else
                Dim sql As String
                ' Other types list bssubmessage children whose fparentid matches, ordered by fno.
                sql = "select * from bssubmessage where fparentid=" & FType & " order by fno"
                dt = GetDataTable(sql, "DefaultTable")
            End If

            Dim x As Integer
            ' If no table is found, the combo box keeps its current items. Any exception is
            ' ignored, which can leave the list partly filled.
            If dt IsNot Nothing Then
                Cb.Items.Clear()
                If NeedEmptRow = True Then
                    Cb.Items.Add("")
                End If
                For x = 0 To dt.Rows.Count - 1 Step 1
                    Cb.Items.Add(Trim(dt.Rows(x)("FNo")) & " " & Trim(dt.Rows(x)("FName")))
                Next
            End If
        Catch ex As Exception
        End Try
    End Sub

End Class
