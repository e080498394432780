Option Strict Off
Option Explicit On

Imports Pelbenor.PingTai.DormeZo
Imports Pelbenor.PingTai.ElsaNix
Imports Pelbenor.PingTai.PelbeNorDataView

Partial Public Class CSGroupBox
    Inherits System.Windows.Forms.GroupBox

    '保存前SQL，如果来自BsWorkflow，则需要增加递归调用流程方案中

    Private Sub CheckBox_CheckedChange(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Each head handler returns at once while m_BillLoading is set, so filling the controls
        ' from a loaded bill raises no events. Cancel starts as False on every call and is not
        ' read after this event.
        If m_BillLoading Then Exit Sub
        Dim Cancel As Boolean
        RaiseEvent AEvHeadCheckedChange(sender, e, Cancel)
    End Sub

    ''' <summary>
    ''' If no subscriber sets Cancel and m_EditControl is on, the clicked check box and its parent
    ''' are wrapped in a new ResizeControls, which replaces the object m_EditObj held before.
    ''' </summary>
    Private Sub CheckBoxHead_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If m_BillLoading Then Exit Sub
        Dim Cancel As Boolean
        RaiseEvent AEvHeadCheckBoxClick(sender, e, Cancel)
        If Not Cancel And m_EditControl Then m_EditObj = New ResizeControls(sender, sender.Parent)

    End Sub

    ''' <summary>
    ''' Only passes the change on to subscribers. Whatever they put in Cancel has no effect here.
    ''' </summary>
    Private Sub DtHead_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If m_BillLoading Then Exit Sub
        Dim Cancel As Boolean
        RaiseEvent AEvHeadDateTimePickValueChanged(sender, e, Cancel)
    End Sub

    ''' <summary>
    ''' Subscribers see the key before Enter is turned into TAB. SendWait blocks until the TAB has
    ''' been processed, so focus moves to the next control. Any exception from SendKeys is
    ''' swallowed.
    ''' </summary>
    Private Sub HeadDateTimePickKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        '将回车键变成TAB
        If m_BillLoading Then Exit Sub
        Dim Cancel As Boolean
        RaiseEvent AEvHeadDateTimePickKeyDown(sender, e, Cancel)
        Try
            If e.KeyCode = Keys.Enter Then
                SendKeys.SendWait("{TAB}")
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Works like CheckBoxHead_Click. When the picker gets focus in edit-control mode and no
    ''' subscriber cancels, m_EditObj becomes a ResizeControls for the picker.
    ''' </summary>
    Private Sub DtHead_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        '增加编辑窗体控件的ResizeControls
        If m_BillLoading Then Exit Sub
        Dim Cancel As Boolean
        RaiseEvent AEvHeadDateTimePickGotFocus(sender, e, Cancel)
        If Not Cancel And m_EditControl Then m_EditObj = New ResizeControls(sender, sender.Parent)

    End Sub

    ''' <summary>
    ''' Fills Cb from the table in m_CmbDataSet whose name is FTableName, as named by
    ''' InitComboDataset. The method does nothing in edit-control mode. If m_CmbDataSet is Nothing,
    ''' the existing items stay. If the dataset exists, the list is cleared first even when the
    ''' table is missing, which leaves the box empty. The blank first item lets the user pick no
    ''' value, and each FName is trimmed.
    ''' </summary>
    Private Sub AddComboItem(ByVal FTableName As String, ByVal Cb As ComboBox)
        Try
            If m_EditControl Then Exit Sub
            Dim cmbTable As DataTable
            If m_CmbDataSet IsNot Nothing Then
                '如果DATATABLE已经存在
                Cb.Items.Clear()
                cmbTable = m_CmbDataSet.Tables(FTableName)
                If cmbTable IsNot Nothing Then
                    Cb.Items.Add("")
                    Dim i As Integer
                    For i = 0 To cmbTable.Rows.Count - 1
                        Cb.Items.Add(Trim(cmbTable.Rows(i)("FName").ToString))
                    Next i
                End If
            End If

        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    '初始化FSourTypeName中的子类型数据集
    Public Sub InitComboDataset()
        ' m_Headcol is indexed from 1 here. Every item must carry ColType and MapName, and the
        ' item it points to must carry SelParentID.
        Try
            If m_Headcol Is Nothing Then Exit Sub
            If m_Headcol.Count = 0 Then Exit Sub

            Dim FSql As String = ""
            Dim i, FIndex As Integer
            ' Each ColType 3 column adds one SELECT that takes its parent id from the column
            ' located by GetCtlIndex with GetTextNo of MapName. The MapName is echoed as a literal
            ' column. The statements are joined with line breaks into one batch, so the dataset
            ' holds one table per statement.
            For i = 1 To m_Headcol.Count
                If m_Headcol.Item(i)("ColType") = 3 Then
                    FIndex = GetCtlIndex(m_Headcol, GetTextNo(m_Headcol.Item(i)("MapName"), "_"))
                    FSql = FSql & "select *,'" & m_Headcol.Item(i)("MapName") & "' MapName from bssubmessage where fparentid=" & m_Headcol.Item(FIndex)("SelParentID") & " order by fno" & vbCrLf
                End If
            Next i
            If FSql = "" Then Exit Sub

            m_CmbDataSet = GetDataSet(FSql, "DefaultTable")
            ' Each table is renamed to the MapName in its first row, so AddComboItem can find it
            ' by name. For example, two ColType 3 columns give Tables(0) and Tables(1), and both
            ' are renamed. A query that returns no rows keeps its default name, so its combo ends
            ' up empty.
            For i = 0 To m_CmbDataSet.Tables.Count - 1
                If m_CmbDataSet.Tables(i).Rows.Count > 0 Then
                    m_CmbDataSet.Tables(i).TableName = m_CmbDataSet.Tables(i).Rows(0).Item("MapName")
                End If
            Next
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try

    End Sub

    Public Function CreateDeleteSQL() As String
        ' The trailing line break lets the statement be joined with others into one batch.
        CreateDeleteSQL = "delete from " & m_TableName & " where FID=" & m_FID & vbCrLf
    End Function

    ''' <summary>
    ''' Builds one batch that deletes the row for m_FID and inserts it again. The result is "" when
    ''' a check fails or an exception is caught. The editors are committed and the number, defaults
    ''' and biller are set before the checks, so the checks see the final values.
    ''' </summary>
    Public Function CreateSaveSQL() As String
        CreateSaveSQL = ""
        Try

            '先设置所有编辑框不可见
            setComboBoxLeave()

            '然后保存，否则会出现文本框颜色错乱
            SetFNo()

            SetDefaultValueForUpdate()

            SetHeadCtlText("FBiller", GetUserName)

            ' CheckFNoUsed depends on SetFNo having run just above, which gives a new bill its
            ' m_FID.
            If Not CheckFNoUsed() Then
                CreateSaveSQL = ""
                Exit Function
            End If

            If Not CheckMustInput(True) Then
                CreateSaveSQL = ""
                Exit Function
            End If

            ' A FParentID supplied in m_ParCol overrides the head value, so it is saved with the
            ' row.
            If Not m_ParCol Is Nothing Then
                If m_ParCol.Contains("FParentID") Then
                    Call SetHeadCtlText("FParentID", m_ParCol("FParentID"))
                End If
            End If

            Dim FTempSql, FDelete, FValues As String
            Dim i As Integer
            Dim CtlName As String
            Dim m_Control As Control
            Dim m_CheckBoxHeader As CheckBox
            Dim m_datetimepick As DateTimePicker
            Dim FFirst As Boolean
            Dim TempSql As String
            Dim FDataType As String

            ' A save replaces the whole row. Any column not marked NeedSave is lost when the row
            ' is deleted and inserted again.
            FDelete = "delete from " & m_TableName & " where FID=" & m_FID & vbCrLf

            FTempSql = "insert into " & m_TableName & "("
            FValues = " Values("
            FFirst = False
            ' Only NeedSave = 1 columns are written. When SelFieldName is set, the column name
            ' comes from GetTextName on MapName, otherwise MapName is used as is. FFirst decides
            ' whether a comma comes before the next name and value.
            For i = 1 To m_Headcol.Count
                If m_Headcol.Item(i)("NeedSave") = 1 Then
                    TempSql = m_Headcol.Item(i)("MapName")
                    m_Control = GetHeadControl(TempSql)

                    If m_Headcol.Item(i)("SelFieldName") <> "" Then
                        CtlName = GetTextName(m_Headcol.Item(i)("MapName"), "_")
                    Else
                        CtlName = m_Headcol.Item(i)("MapName")
                    End If

                    ' FDataType is the delimiter put around the value. When it is a quote, the
                    ' text is trimmed and single quotes are doubled, so "O'Neil " becomes
                    ' 'O''Neil'. With any other delimiter, text that is not numeric is written as
                    ' 0, so "abc" becomes 0.
                    FDataType = GetDataTyepStr(m_Headcol, i)

                    ' The control type is matched by its full type name. A control that derives
                    ' from one of these types does not match, and its column is left out of both
                    ' lists.
                    If m_Control.GetType.ToString = "System.Windows.Forms.TextBox" Or m_Control.GetType.ToString = "System.Windows.Forms.ComboBox" Then
                        If Not FFirst Then
                            FTempSql = FTempSql & CtlName
                            If m_Control.GetType.ToString = "System.Windows.Forms.TextBox" And FDataType = "'" Then
                                If CType(m_Control, System.Windows.Forms.TextBox).Multiline Then
                                    FValues = FValues & FDataType _
                                         & Trim(m_Control.Text).Replace("'", "''") _
                                         & FDataType
                                Else
                                    FValues = FValues & FDataType & IIf(FDataType = "'", Trim(m_Control.Text).Replace("'", "''"), IIf(IsNumeric(m_Control.Text), m_Control.Text, 0)) & FDataType
                                End If
                            Else
                                FValues = FValues _
                                     & FDataType _
                                     & IIf(FDataType = "'", Trim(m_Control.Text).Replace("'", "''"), _
                                           IIf(IsNumeric(m_Control.Text), m_Control.Text, 0)) _
                                     & FDataType
                            End If

                            FFirst = True
                        Else
                            FTempSql = FTempSql & "," & CtlName
                            If m_Control.GetType.ToString = "System.Windows.Forms.TextBox" And FDataType = "'" Then
                                If CType(m_Control, System.Windows.Forms.TextBox).Multiline Then
                                    FValues = FValues & "," & FDataType _
                 & Trim(m_Control.Text).Replace("'", "''") _
                 & FDataType
                                Else
                                    FValues = FValues _
                     & "," & FDataType _
                     & IIf(FDataType = "'", Trim(m_Control.Text).Replace("'", "''"), _
                           IIf(IsNumeric(m_Control.Text), m_Control.Text, 0)) _
                     & FDataType
                                End If
                            Else
                                FValues = FValues _
                                     & "," & FDataType _
                                     & IIf(FDataType = "'", Trim(m_Control.Text).Replace("'", "''"), _
                                           IIf(IsNumeric(m_Control.Text), m_Control.Text, 0)) _
                                     & FDataType
                            End If
                        End If
                    ElseIf m_Control.GetType.ToString = "System.Windows.Forms.DateTimePicker" Then
                        ' Only the date part is written, as yyyy-MM-dd, so any time of day is
                        ' dropped.
                        m_datetimepick = m_Control
                        If Not FFirst Then
                            FTempSql = FTempSql & CtlName
                            FValues = FValues & FDataType & Format(m_datetimepick.Value, "yyyy-MM-dd") & FDataType
                            FFirst = True
                        Else
                            FTempSql = FTempSql & "," & CtlName
                            FValues = FValues & "," & FDataType & Format(m_datetimepick.Value, "yyyy-MM-dd") & FDataType
                        End If

                    ElseIf m_Control.GetType.ToString = "System.Windows.Forms.CheckBox" Then
                        ' A check box is written as 1 or 0 inside the column's delimiter.
                        m_CheckBoxHeader = m_Control
                        If Not FFirst Then
                            FTempSql = FTempSql & CtlName
                            FValues = FValues & FDataType & IIf(m_CheckBoxHeader.Checked, 1, 0) & FDataType
                            FFirst = True
                        Else
                            FTempSql = FTempSql & "," & CtlName
                            FValues = FValues & "," & FDataType & IIf(m_CheckBoxHeader.Checked, 1, 0) & FDataType
                        End If
                    End If

                End If
            Next i

            ' For example, with columns FNo and FName the batch becomes the delete, then insert
            ' into T(FNo,FName) Values('A1','x').
            FTempSql = FTempSql & ")" & vbCrLf & FValues & ")"
            FTempSql = FDelete & FTempSql


            If m_BsTransactionDs.Tables(0).Rows(0).Item("FType") = -6 Then
                '从单据
                Dim FPSqlAfter, FSql As String

                FPSqlAfter = "FHSQLAfter"
                ' Source-type SQL is used only when the head has FHSourTypeName_FHSourTypeID with
                ' a value other than zero. FSql receives the FHSQLBefore field of the matching
                ' bsselbills row. FPSqlAfter goes in holding the name FHSQLAfter, and whatever it
                ' holds afterwards is appended after the save.
                If GetCtlIndex(m_Headcol, "FHSourTypeName_FHSourTypeID") <> -1 Then
                    If Val(GetHeadText("FHSourTypeName_FHSourTypeID")) <> 0 Then
                        FSql = "select * from bsselbills where FHSelected=1 and fhsourtype=" & Val(GetHeadText("FHSourTypeName_FHSourTypeID")) & " and FHDestType=" & m_TempID
                        FSql = ExecReturnNoName(FSql, "FHSQLBefore", FPSqlAfter)
                        If FSql <> "" Then
                            ' In both pieces, #FID# is replaced with m_FID before ReplaceglobalPar
                            ' runs with m_TempID.
                            FTempSql = ReplaceglobalPar(Replace(FSql, "#FID#", m_FID), m_TempID) & vbCrLf & FTempSql
                        End If
                        If FPSqlAfter <> "" Then
                            FTempSql = FTempSql & vbCrLf & ReplaceglobalPar(Replace(FPSqlAfter, "#FID#", m_FID), m_TempID)
                        End If
                    End If
                End If

                ' Cache for the save button's SQL: "" means not yet looked up, and "-1" means
                ' looked up and nothing found. So bsbutton is read only until the lookup has
                ' filled both fields. A first save that finds nothing stores "-1", and later saves
                ' skip the query.
                If m_SaveSqlBefore1 <> "-1" Then
                    If m_SaveSqlBefore1 = "" Then
                        m_SaveSqlAfter1 = "FHAfterSql"
                        m_SaveSqlBefore1 = ExecReturnNoName("select * from bsbutton where fhtype=" & m_TempID & " and FHKey='save'", "FHBeforeSQL", m_SaveSqlAfter1)
                        If m_SaveSqlBefore1 = "" Then m_SaveSqlBefore1 = "-1"
                        If m_SaveSqlAfter1 = "" Then m_SaveSqlAfter1 = "-1"
                    End If
                End If
            Else
                ' For other bill types both fields are set to "-1", so the two blocks below add
                ' nothing.
                m_SaveSqlAfter1 = "-1"
                m_SaveSqlBefore1 = "-1"
            End If
            ' Each block wraps around the batch built so far. The final order is m_SaveSqlBefore,
            ' then m_SaveSqlBefore1, then the source before SQL, the delete and the insert, then
            ' the source after SQL, then m_SaveSqlAfter1, then m_SaveSqlAfter.
            If m_SaveSqlBefore1 <> "-1" And m_SaveSqlBefore1 <> "" Then
                TempSql = Replace(m_SaveSqlBefore1, "#FID#", m_FID)
                TempSql = ReplaceglobalPar(TempSql, m_TempID)
                FTempSql = TempSql & vbCrLf & FTempSql
            End If
            If m_SaveSqlAfter1 <> "-1" And m_SaveSqlAfter1 <> "" Then
                TempSql = Replace(m_SaveSqlAfter1, "#FID#", m_FID)
                TempSql = ReplaceglobalPar(TempSql, m_TempID)
                FTempSql = FTempSql & vbCrLf & TempSql
            End If

            If m_SaveSqlBefore <> "" Then
                TempSql = Replace(m_SaveSqlBefore, "#FID#", m_FID)
                TempSql = ReplaceglobalPar(TempSql, m_TempID)
                FTempSql = TempSql & vbCrLf & FTempSql
            End If
            If m_SaveSqlAfter <> "" Then
                TempSql = Replace(m_SaveSqlAfter, "#FID#", m_FID)
                TempSql = ReplaceglobalPar(TempSql, m_TempID)
                FTempSql = FTempSql & vbCrLf & TempSql
            End If

            CreateSaveSQL = FTempSql
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Function

    ''' <summary>
    ''' m_SaveMsgHt holds the caller's table only while SaveNoSuccessMsg runs. m_PicSaveFailed is
    ''' set by SavePicToDb and read by SavePrivate.
    ''' </summary>
    Private m_SaveMsgHt As Hashtable
    Private m_PicSaveFailed As Boolean

    ''' <summary>
    ''' Saves without the success box and hands Ht on to Msg.SaveMsg. The Finally block clears the
    ''' field whatever the outcome.
    ''' </summary>
    Public Function SaveNoSuccessMsg(ByVal Ht As Hashtable) As Boolean
        m_SaveMsgHt = Ht
        Try
            Return SavePrivate(False)
        Finally
            m_SaveMsgHt = Nothing
        End Try
    End Function

    Public Function Save() As Boolean
        Return SavePrivate(True)

    End Function

    Public Function SavePrivate(ByVal ShowSaveMsg As Boolean) As Boolean

        Try
            ' IIf evaluates both arguments, so a new Hashtable is created even when a caller's
            ' table is used.
            Dim Ht As Hashtable = IIf(m_SaveMsgHt Is Nothing, New Hashtable, m_SaveMsgHt)

            '先把文本框的值赋到DataGridView的Cell值中

            SetTextControlLeave()


            SetFNo()

            Dim FSaveSql As String = CreateSaveSQL()

            If FSaveSql <> "" Then
                ' For FType -1, the same batch also refreshes FHNamePingYin from FHName through
                ' dbo.f_GetPy, after the insert.
                If m_BsTransactionDs.Tables(0).Rows(0).Item("FType") = -1 Then
                    '单头
                    FSaveSql = FSaveSql & vbCrLf & "update " & m_TableName & " set FHNamePingYin=dbo.f_GetPy(FHName) where fid=" & m_FID
                End If
                ExecNoReturn(FSaveSql)

                Dim m_Msg As Pelbenor.PingTai.DormeZo.Msg = New Pelbenor.PingTai.DormeZo.Msg

                ' m_IsNewRecord decides whether -26 or -24 goes to SaveMsg. It is cleared
                ' afterwards, so later saves of the same record pass -24.
                If m_IsNewRecord Then
                    m_Msg.SaveMsg(m_FID, m_TempID, -26, m_FNo, m_FDescription, Ht)
                Else
                    m_Msg.SaveMsg(m_FID, m_TempID, -24, m_FNo, m_FDescription, Ht)
                End If
                m_IsNewRecord = False

                ' Pictures are saved after the batch has run. If a picture fails, the record stays
                ' written, no success box appears and the method returns False.
                SavePicToDb()

                If ShowSaveMsg And Not m_PicSaveFailed Then ShowMsgBox("保存成功", MsgBoxStyle.OkOnly)

                ' Reloads only this record. The text appended to m_SQL assumes it already has a
                ' WHERE clause and the alias a.
                m_Ds = GetDataSet(m_SQL & " and a.fid=" & m_FID, m_TableName)

                SavePrivate = Not m_PicSaveFailed
            Else
                SavePrivate = False

            End If


        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
            SavePrivate = False
        End Try

    End Function

    Public Sub SavePicToDb()
        ' Resets the flag first so SavePrivate sees only this run's result.
        m_PicSaveFailed = False
        Try
            Dim i As Integer


            For i = 1 To m_Headcol.Count
                If m_Headcol.Item(i)("ColType") = PelbeNorEnum.ColumnType.Picture Then
                    ' Each Picture column passes its control's Tag with m_FID and MapName to
                    ' SaveFileToDb. The first result of -1 stops the loop, so the later pictures
                    ' are not saved.
                    If SaveFileToDb(GetHeadControl(m_Headcol.Item(i)("MapName")).Tag, m_FID, m_Headcol.Item(i)("MapName")) = -1 Then
                        ShowMsgBox("保存图片失败", MsgBoxStyle.OkOnly)
                        m_PicSaveFailed = True
                        Exit Sub
                    End If
                End If
            Next
        Catch ex As Exception
            m_PicSaveFailed = True
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    Private Function CheckFNoUsed() As Boolean
        Dim FNoIndex As Integer = GetCtlIndex(m_Headcol, "FNo")
        ' Without an FNo column there is nothing to check, and the save goes ahead.
        If FNoIndex < 0 Then
            Return True
        Else
            Dim FNo As String = GetHeadText("FNo").Trim
            ' SetFNo runs before this (here and in the editors): it gives a new bill its m_FID and
            ' sets m_FNo to the typed number, so the record stored under m_FID tells new from
            ' reopened, and its number is the one to compare with.
            Dim Stored As DataTable = GetDataTableParam("select FNo from " & m_TableName & " where FID=@FID", "@FID", m_FID)
            Dim IsNew As Boolean = Stored.Rows.Count = 0
            ' A new bill with a number fails if CheckFNo finds it. A new bill with a blank number
            ' passes. A reopened bill must have a number. A changed number must be unused: stored
            ' "A01" and typed "A02" calls CheckFNo, while typed "A01 " is trimmed and passes.
            If IsNew And FNo <> "" Then
                '如果是新建，只检查编号是否存在
                If CheckFNo(m_TableName, FNo) <> 0 Then
                    ShowMsgBox("数据库已存在与此相同编号的记录，请重新录入", MsgBoxStyle.OkOnly)
                    Return False
                End If
            ElseIf Not IsNew And FNo = "" Then
                ShowMsgBox("必须录入编号", MsgBoxStyle.OkOnly)
                Return False
            ElseIf Not IsNew AndAlso FNo <> CStr(Stored.Rows(0)("FNo")).Trim Then
                If CheckFNo(m_TableName, FNo) <> 0 Then
                    ShowMsgBox("数据库已存在与此相同编号的记录，请重新录入", MsgBoxStyle.OkOnly)
                    Return False
                End If
            End If
        End If
        Return True
    End Function


End Class
