Imports System.Data
Imports System.Windows.Forms
Imports Pelbenor.PingTai.PelbeNorEnum

Partial Public Class BaseFunction
#Region " 二 、通用类:包括窗体, 数据  "
#Region "树形控件 "
    ''' <summary>
    ''' Returns the part of the trimmed text after the first occurrence of SepStr, located with the
    ''' 1-based InStr. When SepStr is absent, the original untrimmed text comes back. For example,
    ''' "001_Name" with "_" gives iPos 4 and Mid from 5, which yields "Name".
    ''' </summary>
    Public Shared Function GetTextName(ByVal sText As String, ByVal SepStr As String) As String
        Dim iPos As Int32
        iPos = InStr(Trim(sText), SepStr)
        If iPos = 0 Then
            Return sText
        End If
        ' Mid starts one character past iPos, so only the first character of a multi-character
        ' separator is skipped.
        Return Mid(Trim(sText), iPos + 1)
    End Function
    ''' <summary>
    ''' Cuts a "No(Name)" node caption as built by AddTreeNode at the first "(" only. The closing
    ''' bracket stays, so "A01(Widget)" gives "Widget)".
    ''' </summary>
    Public Shared Function GetTextName(ByVal sText As String) As String
        Dim iPos As Int32
        iPos = InStr(Trim(sText), "(")
        If iPos = 0 Then
            Return sText
        End If
        Return Mid(Trim(sText), iPos + 1)
    End Function
    ''' <summary>
    ''' Walks the whole tree recursively. With Isclear 0 every node, parent or leaf, is unchecked.
    ''' With Isclear 1 only leaves are checked. With any other value the leaf whose Tag (the FID set
    ''' by AddTreeNode) equals FKey is checked. The String result is never assigned, so callers
    ''' receive Nothing.
    ''' </summary>
    Public Shared Function GetAllNodeText(ByRef Nodes As TreeNodeCollection, ByVal FKey As String, ByVal Isclear As Integer) As String
        Dim Node As TreeNode
        For Each Node In Nodes
            If Node.Nodes.Count <> 0 Then
                GetAllNodeText(Node.Nodes, FKey, Isclear)
                ' Parents are only ever unchecked here; modes 1 and the Tag search leave a
                ' parent's check state as it was.
                If Isclear = 0 Then
                    Node.Checked = False
                End If
            Else
                If Isclear = 0 Then
                    Node.Checked = False
                Else
                    If Isclear = 1 Then
                        Node.Checked = True
                    Else
                        If Node.Tag = FKey Then
                            Node.Checked = True
                            ' Exit Function leaves only the current recursion level, so the
                            ' caller's loop goes on with the next siblings and can still check
                            ' another leaf with the same Tag.
                            Exit Function
                        End If
                    End If
                End If
            End If
        Next
    End Function

    ''' <summary>
    ''' Adds one child under RNode per row. The caption is "FNo(FName)" and the Tag is FID. The
    ''' result is never set, so it is False even on success.
    ''' </summary>
    Public Shared Function AddTreeNode(ByVal Dt As DataTable, ByVal RNode As TreeNode) As Boolean
        Dim i As Int32
        Dim NodeTemp As TreeNode
        Dim Text As String
        Try
            If Dt.Rows.Count > 0 Then
                For i = 0 To Dt.Rows.Count - 1
                    ' Both parts are trimmed, so a row with FNo "A01 " and FName "Widget" becomes
                    ' "A01(Widget)".
                    Text = Trim(Dt.Rows(i).Item("FNo")) & "(" & Trim(Dt.Rows(i).Item("FName")) & ")"
                    NodeTemp = RNode.Nodes.Add(Text)
                    NodeTemp.Tag = Dt.Rows(i).Item("FID")
                Next
                RNode.ExpandAll()
            End If
        Catch ex As Exception
            ' Any failure, such as a missing column, is shown to the user rather than rethrown.
            ' Nodes added before the failing row stay in the tree.
            MsgBox(ex.ToString, , GetCustName())
        End Try
    End Function
    ''' <summary>
    ''' Gives the 1-based Collection position of the first header item whose "MapName" matches FKey
    ''' ignoring case, or -1 when none matches.
    ''' </summary>
    Public Shared Function GetCtlIndex(ByVal HeadCol As Collection, ByVal FKey As String) As Integer
        Dim i As Integer = 0
        For i = 1 To HeadCol.Count
            If HeadCol.Item(i).Item("MapName").ToString.ToLower = FKey.ToLower Then
                Return i
            End If
        Next
        Return -1
    End Function
    ''' <summary>
    ''' Same search over any named field, but the comparison is late-bound and case-sensitive for
    ''' strings.
    ''' </summary>
    Public Shared Function GetCtlIndex(ByVal HeadCol As Collection, ByVal FKey As String, ByVal FieldName As String) As Integer
        Dim i As Integer = 0
        For i = 1 To HeadCol.Count
            If HeadCol.Item(i).Item(FieldName) = FKey Then
                Return i
            End If
        Next
        Return -1
    End Function
    ''' <summary>
    ''' Unlike the Collection overloads, this index is 0-based because it is a row number in table
    ''' 0.
    ''' </summary>
    Public Shared Function GetCtlIndex(ByVal Ds As DataSet, ByVal FKey As String) As Integer
        Dim i As Integer
        For i = 0 To Ds.Tables(0).Rows.Count - 1
            If Ds.Tables(0).Rows(i).Item("MapName") = FKey Then
                Return i
            End If
        Next
        Return -1
    End Function
    ''' <summary>
    ''' Filters keystrokes so the box holds at most intNum integer digits and dec decimals. Setting
    ''' e.Handled for a rejected key keeps the character out of the box. m is the 1-based position
    ''' of the dot, so m-1 is the current count of integer digits.
    ''' </summary>
    Public Shared Sub TextKeyPress(ByVal intNum As Int32, ByVal dec As Int32, ByVal txtTextBox As System.Windows.Forms.TextBox, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Dim KeyAscii As Integer = Asc(e.KeyChar)
        Dim m As Integer
        Select Case KeyAscii
            Case 48 To 57
                m = InStr(txtTextBox.Text, ".")
                If m > 0 Then
                    ' Decimals are full, for example intNum 3, dec 2 and "12.34" with m 3. A digit
                    ' after the dot is refused, while one before it passes as long as m-1 is below
                    ' intNum.
                    If Len(txtTextBox.Text) - m >= dec Then
                        If txtTextBox.SelectionStart <= m Then
                            If m >= intNum + 1 Then KeyAscii = 0
                        Else
                            KeyAscii = 0
                        End If
                    Else
                        ' Decimals still have room, so only typing into a full integer part, caret
                        ' left of the dot, is refused.
                        If m >= intNum + 1 Then
                            If txtTextBox.SelectionStart < m Then
                                KeyAscii = 0
                            End If

                        End If
                    End If
                Else
                    ' Without a dot the whole text is the integer part, so its length alone caps
                    ' new digits.
                    If Len(txtTextBox.Text) >= intNum Then KeyAscii = 0
                End If
            ' The minus sign falls through with its code unchanged and is therefore accepted at
            ' any position.
            Case 45
            Case System.Windows.Forms.Keys.Back
                Exit Sub
            ' A second dot is refused, and so is a dot typed into an empty box.
            Case 46
                m = InStr(txtTextBox.Text, ".")
                If m > 0 Then
                    KeyAscii = 0
                Else
                    If txtTextBox.Text = "" Then KeyAscii = 0
                End If
            Case Else
                KeyAscii = 0
        End Select
        If KeyAscii = 0 Then
            e.Handled = True
        End If
    End Sub
    ''' <summary>
    ''' Returns the 0-based index of the first row in table 0 whose FKey value, as text, equals
    ''' FValue exactly. It returns -1 for Nothing, a missing column, no rows, no match or any
    ''' exception. Because GetDsValue maps DBNull to "", an FValue of "" matches the first null.
    ''' </summary>
    Public Shared Function GetDsRowIndex(ByVal Ds As DataSet, ByVal FKey As String, ByVal FValue As String) As Int32
        Dim i As Integer
        Try
            If Ds Is Nothing Then Return -1
            If Not Ds.Tables(0).Columns.Contains(FKey) Then Return -1
            If Ds.Tables(0).Rows.Count = 0 Then Return -1
            For i = 0 To Ds.Tables(0).Rows.Count - 1
                If GetDsValue(Ds, i, FKey).ToString = FValue Then
                    Return i
                End If
            Next
            Return -1
        Catch ex As Exception
            Return -1
        End Try
    End Function
    ''' <summary>
    ''' DataTable twin of the search above, with the same -1 cases.
    ''' </summary>
    Public Shared Function GetDsRowIndex(ByVal Dt As DataTable, ByVal FKey As String, ByVal FValue As String) As Int32
        Dim i As Integer
        Try
            If Dt Is Nothing Then Return -1
            If Not Dt.Columns.Contains(FKey) Then Return -1
            If Dt.Rows.Count = 0 Then Return -1
            For i = 0 To Dt.Rows.Count - 1
                If GetDsValue(Dt, i, FKey).ToString = FValue Then
                    Return i
                End If
            Next
            Return -1
        Catch ex As Exception
            Return -1
        End Try
    End Function
    ''' <summary>
    ''' Returns the FieldName value of the first row matching FKey = FValue, or -1 when nothing
    ''' matches. A stored -1 is indistinguishable from not found, and a missing FieldName column
    ''' yields "".
    ''' </summary>
    Public Shared Function GetDsRowIndexValue(ByVal DT As DataTable, ByVal FKey As String, ByVal FValue As String, ByVal FieldName As String) As Object
        Dim i As Integer
        Try
            If DT Is Nothing Then Return -1
            If Not DT.Columns.Contains(FKey) Then Return -1
            If DT.Rows.Count = 0 Then Return -1
            For i = 0 To DT.Rows.Count - 1
                If GetDsValue(DT, i, FKey).ToString = FValue Then
                    Return GetDsValue(DT, i, FieldName)
                End If
            Next
            Return -1
        Catch ex As Exception
            Return -1
        End Try
    End Function
    ''' <summary>
    ''' Reads one cell from table 0, turning DBNull into "". A missing table or column, or a Row
    ''' outside 0..Count-1, also gives "", because a negative Row throws and the Catch handles it.
    ''' </summary>
    Public Shared Function GetDsValue(ByVal Ds As DataSet, ByVal Row As Int32, ByVal FKey As String) As Object
        Try
            If Ds Is Nothing Then Return ""
            If Not Ds.Tables(0).Columns.Contains(FKey) Then Return ""
            If Ds.Tables(0).Rows.Count > 0 And Ds.Tables(0).Rows.Count > Row Then
                Return IIf(IsDBNull(Ds.Tables(0).Rows(Row).Item(FKey)), "", Ds.Tables(0).Rows(Row).Item(FKey))
            End If
            Return ""
        Catch ex As Exception
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Trim turns any value into a String, so a numeric 5 returns "5", and null or a missing column
    ''' gives "".
    ''' </summary>
    Public Shared Function GetDataRowViewValue(ByVal Dr As DataRowView, ByVal FKey As String) As Object
        Try
            If Dr Is Nothing Then Return ""
            If Not Dr.Row.Table.Columns.Contains(FKey) Then Return ""
            Return Trim(IIf(IsDBNull(Dr.Item(FKey)), "", Dr.Item(FKey)))
        Catch ex As Exception
            Return ""
        End Try
    End Function
    Public Shared Function GetDsValue(ByVal Ds As DataTable, ByVal Row As Int32, ByVal FKey As String) As Object
        Try
            If Ds Is Nothing Then Return ""
            If Not Ds.Columns.Contains(FKey) Then Return ""
            ' Row equal to Count passes this check, but the indexer then throws and the Catch
            ' returns "", so the outcome matches the DataSet overload.
            If Ds.Rows.Count > 0 And Ds.Rows.Count >= Row Then
                Return IIf(IsDBNull(Ds.Rows(Row).Item(FKey)), "", Ds.Rows(Row).Item(FKey))
            End If
            Return ""
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Doubles single quotes only when the type delimiter contains one, so "O'Neil" with "'"
    ''' becomes "O''Neil". With any other delimiter the value passes through unchanged.
    ''' </summary>
    Private Shared Function QuoteSqlValue(ByVal Value As String, ByVal DataTyeStr As String) As String
        If DataTyeStr IsNot Nothing AndAlso DataTyeStr.Contains("'") Then
            Return Replace(Value, "'", "''")
        End If
        Return Value
    End Function

    ''' <summary>
    ''' Builds one INSERT statement per row of table 0 and joins them, each starting with a line
    ''' break and putting the column list and Values part on separate lines. A row with FNo "A1" and
    ''' FQty 5, delimiters "'" and "", yields "insert into T(FNo,FQty)" then " Values('A1',5)". With
    ''' Nothing or no rows the result stays Nothing.
    ''' </summary>
    Public Shared Function GetSharedEntrySql(ByVal m_DsB As DataSet, ByVal m_HeadColB As Collection, ByVal m_TableNameEntry As String) As String
        Dim IsFirst As Boolean
        Dim i As Integer
        Dim j As Integer
        Dim Key As String
        Dim FieldName As String
        Dim DataTyeStr As String
        Dim FBSql As String
        Dim ValueSql As String
        If m_DsB Is Nothing Then
            Exit Function
        Else
            If m_DsB.Tables(0).Rows.Count = 0 Then

            Else
                Dim objBaseFunCom As Object = New BaseFunction
                For j = 0 To m_DsB.Tables(0).Rows.Count - 1 '按行循环
                    FBSql = "insert into " & m_TableNameEntry & "("
                    ValueSql = " Values("
                    IsFirst = False
                    For i = 1 To m_HeadColB.Count '按列循环
                        ' Only header items flagged NeedSave = 1 take part, in Collection order.
                        If m_HeadColB.Item(i)("NeedSave") = 1 Then
                            ' For columns with a SelFieldName the name after the first "_" of
                            ' MapName is used both as the DataSet column read and as the SQL
                            ' column written.
                            If m_HeadColB.Item(i)("SelFieldName") <> "" Then
                                Key = GetTextName(CStr(m_HeadColB.Item(i)("MapName")), "_")
                            Else
                                Key = CStr(m_HeadColB.Item(i)("MapName"))
                            End If
                            FieldName = CStr(m_HeadColB.Item(i)("MapName"))
                            ' Null cells are left out entirely, so the column simply does not
                            ' appear in that row's statement and IsFirst still governs where
                            ' commas go.
                            If Not IsDBNull(m_DsB.Tables(0).Rows(j).Item(Key)) Then
                                DataTyeStr = objBaseFunCom.GetDataTyepStr(m_HeadColB, i)
                                ' Non-date values are trimmed, whereas date values are written as
                                ' yyyy-MM-dd without trimming. Both are wrapped in the delimiter
                                ' from GetDataTyepStr.
                                If m_HeadColB.Item(i)("ColType") <> ColumnType.Date_ Then
                                    If Not IsFirst Then
                                        FBSql = FBSql & Key
                                        ValueSql = ValueSql & DataTyeStr & QuoteSqlValue(Trim(CStr(m_DsB.Tables(0).Rows(j).Item(Key))), DataTyeStr) & DataTyeStr
                                        IsFirst = True
                                    Else
                                        FBSql = FBSql & "," & Key
                                        ValueSql = ValueSql & "," & DataTyeStr & QuoteSqlValue(Trim(CStr(m_DsB.Tables(0).Rows(j).Item(Key))), DataTyeStr) & DataTyeStr
                                    End If
                                Else
                                    If Not IsFirst Then
                                        FBSql = FBSql & Key
                                        ValueSql = ValueSql & DataTyeStr & QuoteSqlValue(CStr(IIf(IsDBNull(m_DsB.Tables(0).Rows(j).Item(Key)), m_DsB.Tables(0).Rows(j).Item(Key), Format(m_DsB.Tables(0).Rows(j).Item(Key), "yyyy-MM-dd"))), DataTyeStr) & DataTyeStr
                                        IsFirst = True
                                    Else
                                        FBSql = FBSql & "," & Key
                                        ValueSql = ValueSql + "," + DataTyeStr & QuoteSqlValue(CStr(IIf(IsDBNull(m_DsB.Tables(0).Rows(j).Item(Key)), m_DsB.Tables(0).Rows(j).Item(Key), Format(m_DsB.Tables(0).Rows(j).Item(Key), "yyyy-MM-dd"))), DataTyeStr) & DataTyeStr
                                    End If
                                End If
                            End If
                        End If
                    Next
                    ' Each row appends "CrLf insert ... (cols) CrLf Values(...)" to the running
                    ' result, so the text begins with a line break.
                    GetSharedEntrySql = GetSharedEntrySql & vbCrLf & FBSql & ")" & vbCrLf & ValueSql & ")"
                Next
            End If
        End If
    End Function

#End Region
#End Region
End Class
