' Reads and writes the header controls of the group box, driven by the column definitions in
' m_Headcol, which are read late-bound with "!" (hence Option Strict Off). CheckMustInput
' validates required visible fields before saving. SetFNo assigns the record ID and document
' number. SetHeadCtlText writes one field by control type and, for select-type columns, looks up
' the item and passes the result row to SetHeadSelectMapping to fill dependent fields.
' SetReturnDRow pushes a whole DataRow through SetHeadCtlText.
Option Strict Off
Imports System.Windows.Forms
Imports System.Data
Imports Pelbenor.PingTai.BaseFunction
Imports Pelbenor.PingTai.DormeZo
Imports Pelbenor.PingTai.ElsaNix
Imports Pelbenor.PingTai.PelbeNorDataView
Imports Pelbenor.PingTai.PelbeNorPublicEnum
Imports Pelbenor.PingTai.DataGridViewDateTime


Partial Public Class CSGroupBox
    Inherits System.Windows.Forms.GroupBox
    '新增、编辑，查看函数


#Region " 判断必须录入项 CheckMustInput()"
    ''' <summary>
    ''' Only columns that are both required and visible in edit mode are checked, in m_Headcol order
    ''' (1-based). It stops at the first failure, so only one message appears. Passing ShowMsg False
    ''' gives a silent check.
    ''' </summary>
    Private Function CheckMustInput(Optional ByVal ShowMsg As Boolean = True) As Boolean
        Try
            Dim i As Integer
            Dim CtlType As Integer
            Dim Ctl As Control
            For i = 1 To m_Headcol.Count
                If m_Headcol(i)!FMustInput = 1 And m_Headcol(i)!FVisibleEdit = 1 Then
                    CtlType = m_Headcol(i)!ColType
                    Select Case CtlType
                        Case PelbeNorEnum.ColumnType.String_Type, PelbeNorEnum.ColumnType.Bool_Type
                            Ctl = GetHeadControl(m_Headcol(i)!MapName)
                            ' Text and bool columns fail only when the trimmed text is blank.
                            If Ctl.Text.Trim = "" Then
                                If ShowMsg Then
                                    ShowMsgBox("必须录入:" & m_Headcol(i)!HeadText, MsgBoxStyle.OkOnly)
                                End If
                                Return False
                            End If
                        Case PelbeNorEnum.ColumnType.Number_Type, PelbeNorEnum.ColumnType.SelCtl_Type, PelbeNorEnum.ColumnType.Dec_Type
                            Ctl = GetHeadControl(m_Headcol(i)!MapName)
                            ' Numeric, decimal and select columns fail when Val gives 0. Both
                            ' "0.00" and non-numeric text such as "abc" evaluate to 0 and are
                            ' rejected.
                            If Val(Ctl.Text.Trim) = 0.0 Then
                                If ShowMsg Then
                                    ShowMsgBox("必须录入:" & m_Headcol(i)!HeadText & ",不允许为0", MsgBoxStyle.OkOnly)
                                End If
                                Return False
                            End If
                    End Select
                End If
            Next
            Return True
        Catch ex As Exception
            ' Any exception is shown even when ShowMsg is False, and it counts as a failed check.
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
            Return False
        End Try
    End Function
#End Region


#Region "设置FNo"
    Public Sub SetFNo()
        ' The ID is fetched only once, while it is still zero, so repeated calls keep the same ID.
        ' A first-row FType of -9 takes the ID from "tgroup" instead of the main table.
        If m_FID = 0 Then
            If m_BsTransactionDs.Tables(0).Rows(0)("FType") = -9 Then
                m_FID = GetMaxID("tgroup", 1)
            Else
                m_FID = GetMaxID(m_TableName, 1)
            End If

        End If
        Dim HeadCtl As Control = GetHeadControl("FNo")
        If HeadCtl IsNot Nothing Then '单据编号
            ' A blank number box gets a generated number written back into it. Otherwise the typed
            ' number is kept as m_FNo.
            If HeadCtl.Text.Trim = "" Then
                m_FNo = GetID(m_TableName)
                HeadCtl.Text = m_FNo
            Else
                m_FNo = HeadCtl.Text
            End If
        End If
        HeadCtl = GetHeadControl("FID")
        If HeadCtl IsNot Nothing Then '自动序号
            HeadCtl.Text = m_FID
        End If

    End Sub
#End Region

#Region "设置表头某个字段的值SetHeadCtlText()"
    Public Sub SetHeadCtlText(ByVal Fkey As String, ByVal FText As String)
        Dim FTabIndex As Integer
        ' This index selects the column definition used for rounding and the select lookup below.
        FTabIndex = GetCtlIndex(m_Headcol, Fkey)


        Dim HeadCtl As Control = GetHeadControl(Fkey)
        If HeadCtl IsNot Nothing Then
            ' Matching is on the exact runtime type name, so subclasses of these controls fall
            ' through and get no value.
            If HeadCtl.GetType.ToString = "System.Windows.Forms.TextBox" Then
                If m_Headcol(FTabIndex)!ColType = PelbeNorEnum.ColumnType.Dec_Type Then
                    ' Decimal columns are rounded to FDec places. For example, "3.14159" with FDec
                    ' 2 becomes 3.14.
                    HeadCtl.Text = RoundDec(Val(FText), m_Headcol(FTabIndex)!FDec)
                Else
                    HeadCtl.Text = FText
                End If
            ElseIf HeadCtl.GetType.ToString = "System.Windows.Forms.ComboBox" Then '下拉框
                HeadCtl.Text = FText
            ElseIf HeadCtl.GetType.ToString = "System.Windows.Forms.CheckBox" Then
                ' Only the exact string "1" checks the box. Any other text unchecks it.
                CType(HeadCtl, System.Windows.Forms.CheckBox).Checked = IIf(FText = "1", 1, 0)
            ElseIf HeadCtl.GetType.ToString = "System.Windows.Forms.DateTimePicker" Then
                Dim dp As DateTimePicker = HeadCtl
                ' An empty string sets the picker to g_SystemTime. Any other text must convert
                ' with CDate.
                If FText = "" Then
                    dp.Value = g_SystemTime
                Else
                    dp.Value = CDate(FText)
                End If
            End If
            ' Select columns, except "querybill", look up the item by the control's current text.
            ' The returned row, possibly Nothing, fills the related header fields.
            If (Trim(m_Headcol(FTabIndex)!SelItemCls) <> "querybill") And (Trim(m_Headcol(FTabIndex)!SelItemCls) <> "") Then
                Dim SelCls As String = m_Headcol(FTabIndex)!SelItemCls
                Dim ItemNo As String = Trim(HeadCtl.Text)
                Dim ItemName As String = ""
                Dim retrow As DataRow = ClsSelectItem.SelectItemNoForm(SelCls, ItemNo, ItemName, m_Headcol(FTabIndex)!SelParentID)
                SetHeadSelectMapping(FTabIndex, retrow)
            End If

        End If
    End Sub
#End Region

#Region "设置表头标签值"
    Public Sub SetLableText(ByVal MapName As String, ByVal FText As String)
        ' Label controls are found under the key "Label$" plus the field name. A missing label is
        ' silently ignored.
        Dim Ctl As Control = GetHeadControl("Label$" & MapName)
        If Ctl IsNot Nothing Then
            Ctl.Text = FText
        End If
    End Sub
#End Region

#Region "设置表头映射字段的值 SetHeadSelectMapping()"
    Private Sub SetHeadSelectMapping(ByVal FTabIndex As Integer, ByVal Drow As DataRow)
        Dim MapName As String = m_Headcol(FTabIndex)!MapName
        Dim Index As Integer
        Dim Fkey As String
        Dim HeadCtl As Control
        ' Every column whose GetTextNo(name, "_") result equals the source MapName receives a
        ' value from the returned row, using its own SelFieldName.
        For Index = 1 To m_Headcol.Count
            Fkey = m_Headcol(Index)!MapName
            If MapName = GetTextNo(Fkey, "_") Then
                HeadCtl = GetHeadControl(Fkey)
                If HeadCtl.GetType.ToString = "System.Windows.Forms.TextBox" Then
                    ' With no row, text boxes are cleared and combo boxes reset to index 0. Check
                    ' boxes and date pickers keep their current values.
                    If Drow Is Nothing Then
                        HeadCtl.Text = ""
                        HeadCtl.Tag = ""
                    Else


                        ' Only the source column itself stores "selected value'display value" in
                        ' Tag, and only when FDispName is set.
                        If MapName = Fkey Then
                            If m_Headcol(Index)!FDispName <> "" Then
                                HeadCtl.Tag = Trim(Drow.Item(m_Headcol(Index)!SelFieldName)) & "'" & Trim(Drow.Item(m_Headcol(Index)!FDispName))
                            End If

                        End If
                        If m_Headcol(Index)!ColType = PelbeNorEnum.ColumnType.Number_Type Or m_Headcol(Index)!ColType = PelbeNorEnum.ColumnType.Dec_Type Then
                            HeadCtl.Text = RoundDec(Val(Drow.Item(m_Headcol(Index)!SelFieldName)), m_Headcol(Index)!FDec)
                        Else
                            ' DBNull becomes an empty string so the text box never receives a
                            ' null.
                            HeadCtl.Text = IIf(IsDBNull(Drow.Item(m_Headcol(Index)!SelFieldName)), "", Drow.Item(m_Headcol(Index)!SelFieldName))
                        End If
                    End If
                End If
                If HeadCtl.GetType.ToString = "System.Windows.Forms.CheckBox" Then
                    If Drow IsNot Nothing Then
                        CType(HeadCtl, System.Windows.Forms.CheckBox).Checked = Drow.Item(m_Headcol(Index)!SelFieldName)
                    End If
                End If
                If HeadCtl.GetType.ToString = "System.Windows.Forms.DateTimePicker" Then
                    If Drow IsNot Nothing Then
                        Dim dp As DateTimePicker = HeadCtl
                        dp.Value = Drow.Item(m_Headcol(Index)!SelFieldName)
                    End If

                End If
                If HeadCtl.GetType.ToString = "System.Windows.Forms.ComboBox" Then
                    If Drow Is Nothing Then
                        CType(HeadCtl, System.Windows.Forms.ComboBox).SelectedIndex = 0
                    Else
                        CType(HeadCtl, System.Windows.Forms.ComboBox).Text = Drow.Item(m_Headcol(Index)!SelFieldName)
                    End If
                End If
            End If
        Next

    End Sub
#End Region
#Region "设置返回的一行"
    Private Sub SetReturnDRow(ByVal Drow As DataRow)
        Try
            If Drow Is Nothing Then
                Return
            End If
            Dim Index As Integer
            Dim FieldName As String
            ' Every column of the row whose name matches a header column is applied through
            ' SetHeadCtlText, so the same rounding, checkbox and lookup rules apply.
            ' DBNull.ToString gives "", which sets a date picker to the system time.
            For Index = 0 To Drow.Table.Columns.Count - 1

                FieldName = Drow.Table.Columns(Index).ColumnName
                If GetCtlIndex(m_Headcol, FieldName) <> -1 Then
                    SetHeadCtlText(FieldName, Drow(Index).ToString)

                End If
            Next
        Catch ex As Exception
            ' The first exception stops the loop, so fields after the failing column are not set.
            MsgBox(ex.ToString)
        End Try

    End Sub
#End Region

End Class
