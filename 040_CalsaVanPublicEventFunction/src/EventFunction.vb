' Routes configurable form events to handlers that build SQL from a template and move data between
' the database and the form's controls. MainFunction picks a handler by Canshu.FunctionName. Most
' handlers then dispatch again on the exact runtime type name of Canshu.ObjForm, so a form kind is
' handled only if its type name has a branch. The handlers share one pattern: CanShu3 holds the
' SQL template, ReplaceglobalPar resolves it against the form's m_TempID, and each name listed in
' CanShu replaces a #Name# placeholder with the quote-escaped value read from the form. The result
' is then written back to the header controls or grid cells named in CanShu2, executed once per
' selected row, or offered through ClsSelectItem.SelectItem for the user to pick from.
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports Pelbenor.PingTai.BaseFunction

''' <summary>
''' Holds no fields, so every call works only through its arguments and the form object carried in
''' Canshu, and one instance can serve any number of events.
''' </summary>
Public Class EventFunction
    ''' <summary>
    ''' Entry point for every event; an unknown FunctionName falls through the Select and does
    ''' nothing. bCancel is passed by reference to each handler, and of the handlers in this class
    ''' only SetFNo sets it, to True.
    ''' </summary>
    Public Sub MainFunction(ByVal Sender As Object, ByVal e As Object, ByVal Canshu As Pelbenor.PingTai.PelbeNorEnum.EventFunctionEventArgs, ByVal Ht As Hashtable, ByRef bCancel As Boolean)
        Select Case Canshu.FunctionName
            Case "SetFNo"
                SetFNo(Sender, e, Canshu, Ht, bCancel)
            Case "FillRowDataBySQL"
                FillRowDataBySQL(Sender, e, Canshu, Ht, bCancel)
            Case "ShowDataForSelect"
                ShowDataForSelect(Sender, e, Canshu, Ht, bCancel)
            Case "ButtionClick_View" '单据列表点击查看
                ButtionClick_View(Sender, e, Canshu, Ht, bCancel)
            Case "SelectItem"
                SelectItem(Sender, e, Canshu, Ht, bCancel)
            Case "ImportsFromTextFile" '从文本文件导入数据到明细
                ' Text-file import and template selection go to a new Functions instance on each
                ' call, which gets the same arguments unchanged.
                Dim Func As New Functions
                Func.ImportsFromTextFile(Sender, e, Canshu, Ht, bCancel)

            Case "ItemMutiSelectReturnString" '单列多选
                ItemMutiSelectReturnString(Sender, e, Canshu, Ht, bCancel)
            Case "ItemMutiSelectReturnDataset"
            Case "ShowTemplateForSelect"
                Dim Func As New Functions
                Func.ShowTemplateForSelect(Sender, e, Canshu, Ht, bCancel)
        End Select
    End Sub

    ''' <summary>
    ''' Writes a fixed text into the header control FNo and sets bCancel to True for the caller. The
    ''' cast throws for any form that is not a BaseText, and the catch then shows the exception
    ''' text.
    ''' </summary>
    Private Sub SetFNo(ByVal Sender As Object, ByVal e As Object, ByVal Canshu As Pelbenor.PingTai.PelbeNorEnum.EventFunctionEventArgs, ByVal Ht As Hashtable, ByRef bCancel As Boolean)
        Try
            Dim ObjForm As Pelbenor.PingTai.SyroDor.BaseText = CType(Canshu.ObjForm, Pelbenor.PingTai.SyroDor.BaseText)
            ObjForm.GB.SetHeadCtlText("FNo", "abc")
            bCancel = True
        Catch ex As Exception
            ShowMsgBox(ex.ToString)
        End Try
    End Sub
    Private Sub FillRowDataBySQL(ByVal Sender As Object, ByVal e As Object, ByVal Canshu As Pelbenor.PingTai.PelbeNorEnum.EventFunctionEventArgs, ByVal Ht As Hashtable, ByRef bCancel As Boolean)
        ' Types are compared by exact full type name, so a class derived from one of these form
        ' types matches no branch and the event is ignored. DgViewCtl has no branch here.
        If Canshu.ObjForm.GetType.ToString = "Pelbenor.PingTai.SyroDor.BaseText" Then
            FillRowDataBySQL_BaseText(Sender, e, Canshu, Ht, bCancel)
        ElseIf Canshu.ObjForm.GetType.ToString = "Pelbenor.PingTai.SyroDor.BaseDG" Then
            FillRowDataBySQL_BaseDg(Sender, e, Canshu, Ht, bCancel)
        ElseIf Canshu.ObjForm.GetType.ToString = "Pelbenor.PingTai.SyroDor.BaseTextDG" Then
            FillRowDataBySQL_TextDg(Sender, e, Canshu, Ht, bCancel)
        End If
    End Sub

    ''' <summary>
    ''' Only a DgViewCtl form leads to any work; a BaseText returns at once and the other listed
    ''' types fall through with no action.
    ''' </summary>
    Private Sub ButtionClick_View(ByVal Sender As Object, ByVal e As Object, ByVal Canshu As Pelbenor.PingTai.PelbeNorEnum.EventFunctionEventArgs, ByVal Ht As Hashtable, ByRef bCancel As Boolean)
        If Canshu.ObjForm.GetType.ToString = "Pelbenor.PingTai.SyroDor.BaseText" Then
            Return
        ElseIf Canshu.ObjForm.GetType.ToString = "Pelbenor.PingTai.SyroDor.BaseDG" Then
        ElseIf Canshu.ObjForm.GetType.ToString = "Pelbenor.PingTai.SyroDor.BaseTextDG" Then
        ElseIf Canshu.ObjForm.GetType.ToString = "Pelbenor.PingTai.SyroDor.DgViewCtl" Then
            ButtionClick_BaseDGView(Sender, e, Canshu, Ht, bCancel)
        End If

    End Sub
    '供单据列表使用的RunSQL方法
    Private Sub ButtionClick_BaseDGView(ByVal Sender As Object, ByVal e As Object, ByVal Canshu As Pelbenor.PingTai.PelbeNorEnum.EventFunctionEventArgs, ByVal Ht As Hashtable, ByRef bCancel As Boolean)
        ' Runs one non-query statement for each selected grid row. CanShu is a three-part prompt
        ' spec, CanShu2 a comma list of grid column names, and CanShu3 the SQL template.
        Try
            Dim ObjForm As Pelbenor.PingTai.SyroDor.DgViewCtl = CType(Canshu.ObjForm, Pelbenor.PingTai.SyroDor.DgViewCtl)
            Dim i, k As Integer '循环变量
            Dim ArrTemp() As String
            Dim ArrPackageFrom() As String

            ' Checks run in the order CanShu, CanShu2, CanShu3 and stop at the first blank one, so
            ' all three are required.
            If Canshu.CanShu.Trim = "" Then
                ShowMsgBox("参数未设置", MsgBoxStyle.Critical)
                Return
            End If
            If Canshu.CanShu2.Trim = "" Then
                ShowMsgBox("参数1未设置", MsgBoxStyle.Critical)
                Return
            End If

            If Canshu.CanShu3.Trim = "" Then
                ShowMsgBox("参数2未设置", MsgBoxStyle.Critical)
                Return
            End If

            ' CanShu must split on semicolons into exactly three parts: a confirmation question, a
            ' completion message and a refresh flag. For example "Delete rows?;Done;true" asks
            ' first, reports Done afterwards and reloads the list, while ";;false" runs with no
            ' prompt, no message and no reload.
            ArrPackageFrom = Canshu.CanShu.Split(";")
            If ArrPackageFrom.Length <> 3 Then
                ShowMsgBox("参数1设置有误", MsgBoxStyle.Critical)
                Return
            End If
            If ArrPackageFrom(0).Trim <> "" Then
                ' A non-blank first part becomes a Yes/No prompt, and answering No leaves before
                ' any statement runs.
                If ShowMsgBox(ArrPackageFrom(0).Trim, MsgBoxStyle.YesNo) = MsgBoxResult.No Then
                    Return
                End If
            End If
            Dim SQL, ResultStr As String

            SQL = Canshu.CanShu3
            ' The template is resolved before the blank check, so a template that comes back blank
            ' from ReplaceglobalPar is rejected here even though CanShu3 passed the earlier check.
            SQL = ReplaceglobalPar(SQL, Canshu.ObjForm.m_TempID)
            If SQL.Trim = "" Then
                ShowMsgBox("参数设置有误,SQL沒有设置", MsgBoxStyle.Critical)
                Return
            End If
            ResultStr = ""
            ' With no selected rows nothing is executed, yet the completion message and the
            ' refresh below still happen.
            For k = 0 To ObjForm.DG.SelectedRows.Count - 1
                If Canshu.CanShu2.Trim <> "" Then
                    ArrTemp = Canshu.CanShu2.Split(",")
                    ' ResultStr restarts from the untouched template on every row, so placeholders
                    ' filled for one row never carry into the next. With CanShu2 "FNo,FQty" and
                    ' two selected rows, the template is filled twice and two statements run.
                    ResultStr = SQL
                    For i = 0 To ArrTemp.Length - 1
                        Dim ColInfo As String
                        ColInfo = ObjForm.DG.SelectedRows(k).Cells(ArrTemp(i)).Value '从数据库FNo
                        ResultStr = ResultStr.Replace("#" & ArrTemp(i) & "#", EscapeSqlText(ColInfo))
                    Next
                End If
                ' Each statement is executed on its own. If one throws, the loop stops and the
                ' catch shows the error, and the completion message is not shown. This code does
                ' not undo statements already run for earlier rows.
                ExecNoReturn(ResultStr)
            Next
            If ArrPackageFrom(1).Trim <> "" Then
                ShowMsgBox(ArrPackageFrom(1).Trim, MsgBoxStyle.OkOnly)
            End If
            ' Only the text true, in any letter case and with surrounding spaces ignored, triggers
            ' Reflash.
            If ArrPackageFrom(2).Trim.ToLower = "true" Then
                ObjForm.Reflash()
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString)
        End Try
    End Sub

    '从数据库获取数据填充到Dg
    Private Sub FillRowDataBySQL_BaseDg(ByVal Sender As Object, ByVal e As Object, ByVal Canshu As Pelbenor.PingTai.PelbeNorEnum.EventFunctionEventArgs, ByVal Ht As Hashtable, ByRef bCancel As Boolean)
        Try

            ' Fills the current grid row. CanShu names the current-row cells whose values fill the
            ' #Name# placeholders, and CanShu2 names the cells to overwrite with the same-named
            ' columns of the first result row.
            Dim ObjForm As Pelbenor.PingTai.SyroDor.BaseDG = CType(Canshu.ObjForm, Pelbenor.PingTai.SyroDor.BaseDG)

            Dim i As Integer '循环变量
            Dim ArrTemp() As String

            If Canshu.CanShu2.Trim = "" Then
                ShowMsgBox("参数1未设置", MsgBoxStyle.Critical)
                Return
            End If
            If Canshu.CanShu3.Trim = "" Then
                ShowMsgBox("参数2未设置", MsgBoxStyle.Critical)
                Return
            End If
            Dim SQL As String
            SQL = Canshu.CanShu3
            SQL = ReplaceglobalPar(SQL, Canshu.ObjForm.m_TempID)
            If SQL.Trim = "" Then
                ShowMsgBox("参数设置有误,SQL沒有设置", MsgBoxStyle.Critical)
                Return
            End If

            Dim ResultStr As String
            ' A blank CanShu means no placeholders are filled and the template runs as resolved.
            If Canshu.CanShu.Trim <> "" Then
                ArrTemp = Canshu.CanShu.Split(",")
                For i = 0 To ArrTemp.Length - 1
                    ' GetGridCurrentRowCellValue reads the row that has focus, so the lookup
                    ' always follows the current row.
                    ResultStr = ObjForm.DG.GetGridCurrentRowCellValue(ArrTemp(i))
                    SQL = SQL.Replace("#" & ArrTemp(i) & "#", EscapeSqlText(ResultStr))
                Next
            End If
            ' Only the first result row is used and any others are ignored. A name in CanShu2 that
            ' is missing from the result columns makes Item throw and the catch shows it, so
            ' fields listed before that name may already be set.
            Dim dt As DataTable = GetDataTable(SQL)
            ArrTemp = Canshu.CanShu2.Split(",")
            For i = 0 To ArrTemp.Length - 1
                If dt.Rows.Count > 0 Then
                    ObjForm.DG.SetGridCurrentRowCellText(ArrTemp(i), dt.Rows(0).Item(ArrTemp(i)))
                Else
                    ' An empty result blanks every listed cell instead of leaving values from an
                    ' earlier lookup.
                    ObjForm.DG.SetGridCurrentRowCellText(ArrTemp(i), "")
                End If

            Next

        Catch ex As Exception
            ShowMsgBox(ex.ToString)
        End Try
    End Sub

    '从数据库获取数据填充到Text
    Private Sub FillRowDataBySQL_BaseText(ByVal Sender As Object, ByVal e As Object, ByVal Canshu As Pelbenor.PingTai.PelbeNorEnum.EventFunctionEventArgs, ByVal Ht As Hashtable, ByRef bCancel As Boolean)
        Try
            ' Same lookup as the grid version, but placeholder values come from header controls
            ' through GetHeadText, and results go back to header controls by name.
            Dim ObjForm As Pelbenor.PingTai.SyroDor.BaseText = CType(Canshu.ObjForm, Pelbenor.PingTai.SyroDor.BaseText)

            Dim i As Integer '循环变量
            Dim ArrTemp() As String

            If Canshu.CanShu2.Trim = "" Then
                ShowMsgBox("参数1未设置", MsgBoxStyle.Critical)
                Return
            End If
            If Canshu.CanShu3.Trim = "" Then
                ShowMsgBox("参数2未设置", MsgBoxStyle.Critical)
                Return
            End If
            Dim SQL As String
            SQL = Canshu.CanShu3
            SQL = ReplaceglobalPar(SQL, Canshu.ObjForm.m_TempID)
            If SQL.Trim = "" Then
                ShowMsgBox("参数设置有误,SQL沒有设置", MsgBoxStyle.Critical)
                Return
            End If

            Dim ResultStr As String
            If Canshu.CanShu.Trim <> "" Then
                ArrTemp = Canshu.CanShu.Split(",")
                For i = 0 To ArrTemp.Length - 1
                    ResultStr = ObjForm.GetHeadText(ArrTemp(i))
                    SQL = SQL.Replace("#" & ArrTemp(i) & "#", EscapeSqlText(ResultStr))
                Next
            End If
            Dim dt As DataTable = GetDataTable(SQL)
            ArrTemp = Canshu.CanShu2.Split(",")
            For i = 0 To ArrTemp.Length - 1
                If dt.Rows.Count > 0 Then
                    ObjForm.SetHeadCtlText(ArrTemp(i), dt.Rows(0).Item(ArrTemp(i)))
                Else
                    ObjForm.SetHeadCtlText(ArrTemp(i), "")
                End If

            Next

        Catch ex As Exception
            ShowMsgBox(ex.ToString)
        End Try
    End Sub
    '从数据库获取数据填充到Text/Dg
    Private Sub FillRowDataBySQL_TextDg(ByVal Sender As Object, ByVal e As Object, ByVal Canshu As Pelbenor.PingTai.PelbeNorEnum.EventFunctionEventArgs, ByVal Ht As Hashtable, ByRef bCancel As Boolean)
        ' The field that raised the event decides the scope. When FHMapName is not a grid column
        ' (GetCtlIndex gives -1), every grid row is refilled with one query per row, so a header
        ' change on a form with 5 rows runs 5 queries. Otherwise only the row that holds the
        ' current cell is refilled.
        Dim ObjForm As Pelbenor.PingTai.SyroDor.BaseTextDG = CType(Canshu.ObjForm, Pelbenor.PingTai.SyroDor.BaseTextDG)
        Dim Index As Integer
        Index = GetCtlIndex(ObjForm.DG.m_HeadCol, Canshu.EventDataRow("FHMapName"))
        If Index = -1 Then
            For i As Integer = 0 To ObjForm.DG.RowCount - 1
                FillRowDataBySQL_TextDgRow(Sender, e, Canshu, Ht, i, bCancel)
            Next
        Else
            FillRowDataBySQL_TextDgRow(Sender, e, Canshu, Ht, ObjForm.DG.CurrentCell.RowIndex, bCancel)
        End If
    End Sub
    '从数据库获取数据填充到Text/Dg,现在的机制是按行检索数据库找到值,sqlCanshu2要么在头上,要么在明细行上
    Private Sub FillRowDataBySQL_TextDgRow(ByVal Sender As Object, ByVal e As Object, ByVal Canshu As Pelbenor.PingTai.PelbeNorEnum.EventFunctionEventArgs, ByVal Ht As Hashtable, ByVal FRow As Integer, ByRef bCancel As Boolean)
        Try

            ' Each call handles the single row FRow and checks and resolves the template again.
            ' When it is called for every row, the checks and any missing-parameter message repeat
            ' once per row.
            Dim ObjForm As Pelbenor.PingTai.SyroDor.BaseTextDG = CType(Canshu.ObjForm, Pelbenor.PingTai.SyroDor.BaseTextDG)

            Dim i, Index As Integer '循环变量
            Dim ArrTemp() As String

            If Canshu.CanShu2.Trim = "" Then
                ShowMsgBox("参数1未设置", MsgBoxStyle.Critical)
                Return
            End If
            If Canshu.CanShu3.Trim = "" Then
                ShowMsgBox("参数2未设置", MsgBoxStyle.Critical)
                Return
            End If
            Dim SQL As String
            SQL = Canshu.CanShu3
            SQL = ReplaceglobalPar(SQL, Canshu.ObjForm.m_TempID)
            If SQL.Trim = "" Then
                ShowMsgBox("参数设置有误,SQL沒有设置", MsgBoxStyle.Critical)
                Return
            End If

            Dim ResultStr As String
            If Canshu.CanShu.Trim <> "" Then
                ArrTemp = Canshu.CanShu.Split(",")
                For i = 0 To ArrTemp.Length - 1
                    ' Each name is looked up first among grid columns and then among header
                    ' controls, so a name found in both always reads the cell in row FRow.
                    Index = GetCtlIndex(ObjForm.DG.m_HeadCol, ArrTemp(i))
                    If Index <> -1 Then
                        ' An empty type string from GetColtypeStr sends the value through Val, so
                        ' "12.5kg" becomes 12.5 and a blank cell becomes 0; any other type keeps
                        ' the raw text.
                        If GetColtypeStr(ObjForm.DG.m_HeadCol, Index) = "" Then
                            ResultStr = Val(ObjForm.DG.GetGridCellValue(FRow, ArrTemp(i)))
                        Else
                            ResultStr = ObjForm.DG.GetGridCellValue(FRow, ArrTemp(i))
                        End If

                        SQL = SQL.Replace("#" & ArrTemp(i) & "#", EscapeSqlText(ResultStr))
                    Else
                        If GetColtypeStr(ObjForm.GB.m_Headcol, ArrTemp(i)) = "" Then
                            ResultStr = Val(ObjForm.GetHeadText(ArrTemp(i)))
                        Else
                            ResultStr = ObjForm.GetHeadText(ArrTemp(i))
                        End If

                        SQL = SQL.Replace("#" & ArrTemp(i) & "#", EscapeSqlText(ResultStr))
                    End If


                Next
            Else
                ArrTemp = Canshu.CanShu.Split(",")
            End If

            Dim dt As DataTable = GetDataTable(SQL)
            ' Result fields follow the same rule: a CanShu2 name that is a grid column is written
            ' to row FRow and any other name to the header control, so one query can fill row
            ' cells and header fields together.
            ArrTemp = Canshu.CanShu2.Split(",")
            For i = 0 To ArrTemp.Length - 1
                If dt.Rows.Count > 0 Then
                    Index = GetCtlIndex(ObjForm.DG.m_HeadCol, ArrTemp(i))
                    If Index <> -1 Then
                        ObjForm.DG.SetGridCellText(FRow, ArrTemp(i), dt.Rows(0).Item(ArrTemp(i)))
                    Else
                        '从数据库获得的信息赋到表头
                        ObjForm.SetHeadCtlText(ArrTemp(i), dt.Rows(0).Item(ArrTemp(i)))
                    End If

                Else
                    ' With no result row the same split is used to blank each target.
                    Index = GetCtlIndex(ObjForm.DG.m_HeadCol, ArrTemp(i))
                    If Index <> -1 Then
                        ObjForm.DG.SetGridCellText(FRow, ArrTemp(i), "")
                    Else
                        ObjForm.SetHeadCtlText(ArrTemp(i), "")
                    End If
                End If

            Next

        Catch ex As Exception
            ShowMsgBox(ex.ToString)
        End Try
    End Sub

    Private Sub ShowDataForSelect(ByVal Sender As Object, ByVal e As Object, ByVal Canshu As Pelbenor.PingTai.PelbeNorEnum.EventFunctionEventArgs, ByVal Ht As Hashtable, ByRef bCancel As Boolean)
        Try
            If Canshu.ObjForm.GetType.ToString = "Pelbenor.PingTai.SyroDor.BaseText" Then
                Return
            ElseIf Canshu.ObjForm.GetType.ToString = "Pelbenor.PingTai.SyroDor.BaseDG" Then
                ShowDataForSelect_BaseDG(Sender, e, Canshu, Ht, bCancel)
            ElseIf Canshu.ObjForm.GetType.ToString = "Pelbenor.PingTai.SyroDor.BaseTextDG" Then
                Return
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString)
        End Try
    End Sub

    Private Sub ShowDataForSelect_BaseDG(ByVal Sender As Object, ByVal e As Object, ByVal Canshu As Pelbenor.PingTai.PelbeNorEnum.EventFunctionEventArgs, ByVal Ht As Hashtable, ByRef bCancel As Boolean)
        Try

            ' Lets the user pick a row through ClsSelectItem.SelectItem and copies it into the
            ' current grid row. CanShu2 here is a semicolon list of two-part entries, each packed
            ' by PackageHeadText into the column collection passed to SelectItem, not a list of
            ' targets.
            Dim ObjForm As Pelbenor.PingTai.SyroDor.BaseDG = CType(Canshu.ObjForm, Pelbenor.PingTai.SyroDor.BaseDG)

            Dim i As Integer '循环变量
            Dim ArrTemp() As String
            Dim ArrFrom() As String


            If Canshu.CanShu2.Trim = "" Then
                ShowMsgBox("参数1未设置", MsgBoxStyle.Critical)
                Return
            End If
            If Canshu.CanShu3.Trim = "" Then
                ShowMsgBox("参数2未设置", MsgBoxStyle.Critical)
                Return
            End If

            Dim Col As New Collection

            Dim SQL As String
            SQL = Canshu.CanShu3
            SQL = ReplaceglobalPar(SQL, Canshu.ObjForm.m_TempID)
            If SQL.Trim = "" Then
                ShowMsgBox("参数设置有误,SQL沒有设置", MsgBoxStyle.Critical)
                Return
            End If

            Dim ResultStr As String
            If Canshu.CanShu.Trim <> "" Then
                ArrTemp = Canshu.CanShu.Split(",")
                For i = 0 To ArrTemp.Length - 1
                    ResultStr = ObjForm.DG.GetGridCurrentRowCellValue(ArrTemp(i))
                    SQL = SQL.Replace("#" & ArrTemp(i) & "#", EscapeSqlText(ResultStr))
                Next
            End If

            ' Each entry must hold exactly two comma parts. For example "FNo,No;FName,Name" gives
            ' two entries, while an entry such as "FNo" or "A,B,C" stops with an error before
            ' SelectItem runs.
            ArrFrom = Canshu.CanShu2.Split(";")
            For i = 0 To ArrFrom.Length - 1
                ArrTemp = ArrFrom(i).Split(",")
                If ArrTemp.Length <> 2 Then
                    ShowMsgBox("参数2设置有误", MsgBoxStyle.Critical)
                    Return
                End If
                Col.Add(PackageHeadText(ArrTemp(0), ArrTemp(1)))
            Next

            Dim SelButton As Integer
            Dim Ret As DataRow
            ' The third argument is a key built from the event name, the function name and the
            ' event row's FID, so each configured event gets its own key. Values are applied only
            ' when SelButton comes back as 1.
            Ret = ClsSelectItem.SelectItem(Col, SQL, Canshu.EventName & Canshu.FunctionName & Canshu.EventDataRow("FID").ToString, SelButton)
            If SelButton = 1 Then
                If Ret Is Nothing Then Return
                '从选择行的每一列遍历到界面上
                Dim CtlName As String

                Col = ObjForm.DG.m_HeadCol
                ' Targets do not come from CanShu2: every result column whose name matches a grid
                ' column is copied into the current row, and other columns are ignored.
                For i = 0 To Ret.Table.Columns.Count - 1
                    CtlName = Ret.Table.Columns(i).ColumnName
                    If GetCtlIndex(Col, CtlName) <> -1 Then

                        ObjForm.DG.SetGridCurrentRowCellText(CtlName, Ret(i).ToString)
                        '若返回的数据绑定到编辑单元格的临时选择控件上
                        If Canshu.EventDataRow("FHMapName") = CtlName Then
                            ObjForm.DG.EditingControl.Text = Ret(i).ToString
                        End If
                    End If

                Next

            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString)
        End Try
    End Sub

    Private Sub SelectItem(ByVal Sender As Object, ByVal e As Object, ByVal Canshu As Pelbenor.PingTai.PelbeNorEnum.EventFunctionEventArgs, ByVal Ht As Hashtable, ByRef bCancel As Boolean)
        If Canshu.ObjForm.GetType.ToString = "Pelbenor.PingTai.SyroDor.BaseText" Then
            SelectItem_Text(Sender, e, Canshu, Ht, bCancel)
        ElseIf Canshu.ObjForm.GetType.ToString = "Pelbenor.PingTai.SyroDor.BaseDG" Then
        ElseIf Canshu.ObjForm.GetType.ToString = "Pelbenor.PingTai.SyroDor.BaseTextDG" Then
        ElseIf Canshu.ObjForm.GetType.ToString = "Pelbenor.PingTai.SyroDor.DgViewCtl" Then
        End If
    End Sub

    '从数据库获取数据填充到Text
    Public Sub SelectItem_Text(ByVal Sender As Object, ByVal e As Object, ByVal Canshu As Pelbenor.PingTai.PelbeNorEnum.EventFunctionEventArgs, ByVal Ht As Hashtable, ByRef bCancel As Boolean)
        Try

            ' Header-form version of the selection lookup, also reached from
            ' ItemMutiSelectReturnString. CanShu2 entries are split with no length check, so an
            ' entry with no comma makes ArrTemp(1) throw and the catch shows the exception.
            Dim ObjForm As Pelbenor.PingTai.SyroDor.BaseText = CType(Canshu.ObjForm, Pelbenor.PingTai.SyroDor.BaseText)
            Dim i As Integer '循环变量
            Dim ArrTemp() As String
            Dim ArrFrom() As String

            If Canshu.CanShu2.Trim = "" Then
                ShowMsgBox("参数1未设置", MsgBoxStyle.Critical)
                Return
            End If
            If Canshu.CanShu3.Trim = "" Then
                ShowMsgBox("参数2未设置", MsgBoxStyle.Critical)
                Return
            End If
            Dim SQL As String
            SQL = Canshu.CanShu3
            SQL = ReplaceglobalPar(SQL, Canshu.ObjForm.m_TempID)
            If SQL.Trim = "" Then
                ShowMsgBox("参数设置有误,SQL沒有设置", MsgBoxStyle.Critical)
                Return
            End If

            Dim ResultStr As String
            If Canshu.CanShu.Trim <> "" Then
                ArrTemp = Canshu.CanShu.Split(",")
                For i = 0 To ArrTemp.Length - 1
                    ResultStr = ObjForm.GetHeadText(ArrTemp(i))
                    SQL = SQL.Replace("#" & ArrTemp(i) & "#", EscapeSqlText(ResultStr))
                Next
            End If

            ArrFrom = Canshu.CanShu2.Split(";")
            Dim Col As New Collection
            For i = 0 To ArrFrom.Length - 1
                ArrTemp = ArrFrom(i).Split(",")
                Col.Add(PackageHeadText(ArrTemp(0), ArrTemp(1)))
            Next
            Dim SelButton As Integer
            Dim Ret As DataRow
            ' This key is built from a fixed text plus m_TempID, so all SelectItem_Text events on
            ' one form template share a key, whichever field raised them.
            Ret = ClsSelectItem.SelectItem(Col, SQL, "SelectItem_Text" & ObjForm.m_TempID.ToString, SelButton)
            If SelButton = 1 Then
                ' A confirmed choice with no row clears each header control named by the first
                ' part of a CanShu2 entry. Names that are not header controls are skipped.
                If Ret Is Nothing Then
                    For i = 0 To ArrFrom.Length - 1
                        ArrTemp = ArrFrom(i).Split(",")
                        If GetCtlIndex(ObjForm.m_HeadCol, ArrTemp(0)) <> -1 Then
                            ObjForm.SetHeadCtlText(ArrTemp(0), "")
                        End If
                    Next
                    Return
                End If
                '从选择行的每一列遍历到界面上
                For i = 0 To Ret.Table.Columns.Count - 1
                    If GetCtlIndex(ObjForm.m_HeadCol, Ret.Table.Columns(i).ColumnName) <> -1 Then
                        If Ret IsNot Nothing Then
                            ObjForm.SetHeadCtlText(Ret.Table.Columns(i).ColumnName, Ret(Ret.Table.Columns(i).ColumnName))
                        Else

                            ObjForm.SetHeadCtlText(Ret.Table.Columns(i).ColumnName, "")
                        End If

                    End If
                Next
            End If

        Catch ex As Exception
            ShowMsgBox(ex.ToString)
        End Try
    End Sub

    '单列多选
    Private Sub ItemMutiSelectReturnString(ByVal Sender As Object, ByVal e As Object, ByVal Canshu As Pelbenor.PingTai.PelbeNorEnum.EventFunctionEventArgs, ByVal Ht As Hashtable, ByRef bCancel As Boolean)
        If Canshu.ObjForm.GetType.ToString = "Pelbenor.PingTai.SyroDor.BaseText" Then
            SelectItem_Text(Sender, e, Canshu, Ht, bCancel)
        ElseIf Canshu.ObjForm.GetType.ToString = "Pelbenor.PingTai.SyroDor.BaseDG" Then
        ElseIf Canshu.ObjForm.GetType.ToString = "Pelbenor.PingTai.SyroDor.BaseTextDG" Then
        ElseIf Canshu.ObjForm.GetType.ToString = "Pelbenor.PingTai.SyroDor.DgViewCtl" Then
        End If

    End Sub

    Public Sub SelectItem_TextDg(ByVal Sender As Object, ByVal e As Object, ByVal Canshu As Pelbenor.PingTai.PelbeNorEnum.EventFunctionEventArgs, ByVal Ht As Hashtable, ByRef bCancel As Boolean)
        Try

            Dim ObjForm As Pelbenor.PingTai.SyroDor.BaseTextDG = CType(Canshu.ObjForm, Pelbenor.PingTai.SyroDor.BaseTextDG)

        Catch ex As Exception
            ShowMsgBox(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Doubles each single quote so a value can sit inside a quoted SQL literal: it's becomes
    ''' it''s. Nothing is returned as it is, and String.Replace with a Nothing replacement removes
    ''' the matching #Name# placeholder from the SQL.
    ''' </summary>
    Private Function EscapeSqlText(ByVal Value As String) As String
        If Value Is Nothing Then Return Value
        Return Value.Replace("'", "''")
    End Function
End Class
