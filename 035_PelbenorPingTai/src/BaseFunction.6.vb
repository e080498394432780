' Applies per-user and per-role field permissions to field-definition lists, builds DataGrid
' column styles from such lists, and saves and restores grid column widths in an INI file in the
' startup folder. SetDataRight writes the Visible, FVisibleEdit and FReadOnly keys that
' SetGridHead reads when it creates each column, so permissions must be applied before the grid
' head is built. The connection helpers pick an entry from the shared g_Connectionstring array by
' index, and two of them store it in the shared g_ConnString. SaveColWidth and SetColWidth share
' one file, section and comma-led width format, so a change to one must match the other.
Imports Pelbenor.PingTai.DatabaseAccess
Imports Pelbenor.PingTai.PelbeNorEnum
Imports System.Data.SqlClient

Partial Public Class BaseFunction
    ''' <summary>
    ''' Looks up permission rows for the form type in the first item's FType, first for the current
    ''' user, then for the current role, and marks matching fields in place by FHMapName. A view
    ''' right of 0 hides the field in both the list and edit views. A nonzero view right with an
    ''' edit right of 0 makes the field read-only. The role pass runs second, so its writes land
    ''' last. Nothing here sets Visible back to 1, so a field hidden by either pass stays hidden.
    ''' </summary>
    Public Shared Function SetDataRight(ByVal Col As Microsoft.VisualBasic.Collection) As Microsoft.VisualBasic.Collection
        Try
            Dim FSQL As String
            ' An absent or empty list, or a negative FType on the first item, returns the list
            ' untouched without any query.
            If Col Is Nothing Then Return Col
            If Col.Count = 0 Then Return Col
            If Col.Item(1)("FType") < 0 Then Return Col

            Dim DsTemp As DataSet
            FSQL = "select * from BsDataRight where FHTempID=" & Col.Item(1)("FType") & " and FHUserID=" & g_UserFID
            DsTemp = GetDataSet(FSQL)
            Dim I As Integer
            For I = 0 To DsTemp.Tables(0).Rows.Count - 1
                If Val(GetDsValue(DsTemp, I, "FHViewRight")) = 0 Then
                    Dim J As Integer
                    ' GetCtlIndex gives a negative value when no item carries that map name, and
                    ' such permission rows change nothing.
                    J = GetCtlIndex(Col, DsTemp.Tables(0).Rows(I).Item("FHMapName"))
                    If J >= 0 Then
                        Col.Item(J)("Visible") = 0
                        Col.Item(J)("FVisibleEdit") = 0
                    End If
                    If Val(GetDsValue(DsTemp, I, "FHEditRight")) = 0 Then
                        If J >= 0 Then Col.Item(J)("FReadOnly") = 0
                    End If
                Else
                    If Val(GetDsValue(DsTemp, I, "FHEditRight")) = 0 Then
                        Dim J As Integer
                        J = GetCtlIndex(Col, DsTemp.Tables(0).Rows(I).Item("FHMapName"))
                        If J >= 0 Then Col.Item(J)("FReadOnly") = 1
                    End If
                End If
            Next

            ' Role rows are matched by g_JiaoSeID against the same FHUserID column name, in a
            ' separate table.
            FSQL = "select * from BsDataRightJiaoSe where FHTempID=" & Col.Item(1)("FType") & " and FHUserID=" & g_JiaoSeID
            DsTemp = GetDataSet(FSQL)
            For I = 0 To DsTemp.Tables(0).Rows.Count - 1
                If Val(GetDsValue(DsTemp, I, "FHViewRight")) = 0 Then
                    Dim J As Integer
                    J = GetCtlIndex(Col, DsTemp.Tables(0).Rows(I).Item("FHMapName"))
                    If J >= 0 Then
                        Col.Item(J)("Visible") = 0
                        Col.Item(J)("FVisibleEdit") = 0
                    End If
                    If Val(GetDsValue(DsTemp, I, "FHEditRight")) = 0 Then
                        If J >= 0 Then Col.Item(J)("FReadOnly") = 0
                    End If
                Else
                    If Val(GetDsValue(DsTemp, I, "FHEditRight")) = 0 Then
                        Dim J As Integer
                        J = GetCtlIndex(Col, DsTemp.Tables(0).Rows(I).Item("FHMapName"))
                        If J >= 0 Then Col.Item(J)("FReadOnly") = 1
                    End If
                End If
            Next
            Return Col
        Catch ex As Exception
            ' Errors are shown to the user, and the list is returned as it stands, possibly with
            ' only the user pass applied.
            ShowMsgBox(ex.ToString)
            Return Col
        End Try
    End Function

    ''' <summary>
    ''' Runs the same two passes as the collection overload, but over a DataSet whose first table
    ''' holds one row per field. FType is taken from row 0, and hidden fields get only Visible
    ''' cleared, not FVisibleEdit.
    ''' </summary>
    Public Shared Function SetDataRight(ByVal DsTemp As DataSet) As DataSet
        Try
            Dim FSQL As String
            If DsTemp Is Nothing Then Return DsTemp
            If DsTemp.Tables(0).Rows.Count = 0 Then Return DsTemp
            If DsTemp.Tables(0).Rows(0).Item("FType") < 0 Then Return DsTemp

            Dim DsTempToDo As DataSet
            FSQL = "select * from BsDataRight where FHTempID=" & DsTemp.Tables(0).Rows(0).Item("FType") & " and FHUserID=" & g_UserFID
            DsTempToDo = GetDataSet(FSQL)
            Dim I As Integer
            For I = 0 To DsTempToDo.Tables(0).Rows.Count - 1
                If Val(GetDsValue(DsTempToDo, I, "FHViewRight")) = 0 Then
                    Dim J As Integer
                    ' J here is a row index in the first table of DsTemp.
                    J = GetCtlIndex(DsTemp, DsTempToDo.Tables(0).Rows(I).Item("FHMapName"))
                    If J >= 0 Then DsTemp.Tables(0).Rows(J).Item("Visible") = 0
                    If Val(GetDsValue(DsTempToDo, I, "FHEditRight")) = 0 Then
                        If J >= 0 Then DsTemp.Tables(0).Rows(J).Item("FReadOnly") = 0
                    End If
                Else
                    If Val(GetDsValue(DsTempToDo, I, "FHEditRight")) = 0 Then
                        Dim J As Integer
                        J = GetCtlIndex(DsTemp, DsTempToDo.Tables(0).Rows(I).Item("FHMapName"))
                        If J >= 0 Then DsTemp.Tables(0).Rows(J).Item("FReadOnly") = 1
                    End If
                End If
            Next

            FSQL = "select * from BsDataRightJiaoSe where FHTempID=" & DsTemp.Tables(0).Rows(0).Item("FType") & " and FHUserID=" & g_JiaoSeID
            DsTempToDo = GetDataSet(FSQL)
            For I = 0 To DsTempToDo.Tables(0).Rows.Count - 1
                If Val(GetDsValue(DsTempToDo, I, "FHViewRight")) = 0 Then
                    Dim J As Integer
                    J = GetCtlIndex(DsTemp, DsTempToDo.Tables(0).Rows(I).Item("FHMapName"))
                    If J >= 0 Then DsTemp.Tables(0).Rows(J).Item("Visible") = 0
                    If Val(GetDsValue(DsTempToDo, I, "FHEditRight")) = 0 Then
                        If J >= 0 Then DsTemp.Tables(0).Rows(J).Item("FReadOnly") = 0
                    End If
                Else
                    If Val(GetDsValue(DsTempToDo, I, "FHEditRight")) = 0 Then
                        Dim J As Integer
                        J = GetCtlIndex(DsTemp, DsTempToDo.Tables(0).Rows(I).Item("FHMapName"))
                        If J >= 0 Then DsTemp.Tables(0).Rows(J).Item("FReadOnly") = 1
                    End If
                End If
            Next
            Return DsTemp
        Catch ex As Exception
            ShowMsgBox(ex.ToString)
            Return DsTemp
        End Try

    End Function
    ''' <summary>
    ''' Fetches a collection through DBAcess with the "GetMacAddress" command and returns the Mac
    ''' value of its first item. Any failure, including an empty collection, yields an empty string.
    ''' </summary>
    Public Shared Function GetMacAdd() As String
        Try
            Dim FCustName As String
            Dim FFile As String
            Dim DbObj As DBAcess
            DbObj = New DBAcess
            FFile = GetSystemProfile("FN")
            FCustName = GetSystemProfile("CustName")
            Dim ColTemp As Microsoft.VisualBasic.Collection
            ColTemp = DbObj.GetCollection("", "GetMacAddress", "")
            Return ColTemp.Item(1)("Mac")
        Catch ex As Exception
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' Sends one fixed plain-text message with UTF-8 subject and body and high priority over
    ''' authenticated SMTP, and reports the outcome in a message box. Unlike the other members it is
    ''' an instance method, so it needs a BaseFunction object.
    ''' </summary>
    Public Sub SendMail()
        Dim mm As System.Net.Mail.MailMessage
        Dim sc As System.Net.Mail.SmtpClient
        Try
            mm = New System.Net.Mail.MailMessage()
            '收件人 
            mm.[To].Add("sender@mail.example")
            mm.[To].Add("support@mail.example")
            '发件人   
            mm.From = New System.Net.Mail.MailAddress("sender@mail.example", "显示名称", System.Text.Encoding.UTF8)
            '邮件主题   
            mm.Subject = "这是测试邮件"
            '主题编码   
            mm.SubjectEncoding = System.Text.Encoding.UTF8
            '邮件内容   
            mm.Body = "邮件内容"
            '邮件内容编码   
            mm.BodyEncoding = System.Text.Encoding.UTF8
            '是否是HTML邮件   
            mm.IsBodyHtml = False
            '邮件优先级   
            mm.Priority = System.Net.Mail.MailPriority.High

            sc = New System.Net.Mail.SmtpClient()
            '如果你的邮件服务器不需要身份验证，此处可省略 
            '邮件服务器帐号、密码   
            sc.Credentials = New System.Net.NetworkCredential("sender@mail.example", "<password>")
            '邮件服务器地址   
            sc.Host = "smtp.126.com"
            ' SMTP failures get their own titled message box, and the Finally disposes the message
            ' and the client whether or not the send worked.
            Try
                '发送邮件   
                sc.Send(mm)
                MsgBox("发送成功")
            Catch ex As System.Net.Mail.SmtpException
                MsgBox(ex.Message, MsgBoxStyle.OkOnly, "发送邮件出错")
            Finally
                mm.Dispose()
                sc.Dispose()
            End Try
        Catch ex As Exception
            ' Any other failure, such as a malformed address while building the message, shows the
            ' full exception text.
            MsgBox(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' An index past the end of g_Connectionstring leaves g_ConnString unchanged. With three
    ''' strings, 2 selects the last one and 3 does nothing.
    ''' </summary>
    Public Shared Sub SetCurrentConnection(ByVal FIndex As Integer)
        If FIndex <= g_Connectionstring.Length - 1 Then
            g_ConnString = g_Connectionstring(FIndex)
        End If
    End Sub
    ''' <summary>
    ''' Reads the index from FHConnIndex in the first row of the transaction's first table, so that
    ''' row must exist.
    ''' </summary>
    Public Shared Sub SetCurrentConnection(ByVal BsTransaction As DataSet)
        Dim ConnIndex As Integer
        ConnIndex = BsTransaction.Tables(0).Rows(0).Item("FHConnIndex")
        If ConnIndex <= g_Connectionstring.Length - 1 Then
            g_ConnString = g_Connectionstring(ConnIndex)
        End If
    End Sub
    ''' <summary>
    ''' Changes no shared state, unlike SetCurrentConnection. It returns the indexed string, or the
    ''' current g_ConnString when the index is past the end.
    ''' </summary>
    Public Shared Function GetConnection(ByVal BsTransaction As DataSet) As String
        Dim ConnIndex As Integer
        ConnIndex = BsTransaction.Tables(0).Rows(0).Item("FHConnIndex")
        If ConnIndex <= g_Connectionstring.Length - 1 Then
            Return g_Connectionstring(ConnIndex)
        Else
            Return g_ConnString
        End If
    End Function
    ''' <summary>
    ''' Builds one DataGridTableStyle with one column per HeadCol item, in collection order, and
    ''' adds it to the grid. MappingName must match a column of the bound table for that column to
    ''' show data. myObject is typed Object, so Format and TextBox are reached by late binding.
    ''' </summary>
    Public Shared Function SetGridHead(ByVal DG As DataGrid, _
                                ByVal HeadCol As Microsoft.VisualBasic.Collection, _
                                Optional ByVal FCleare As Boolean = True) As Integer
        Dim myObject As Object
        Try
            If HeadCol Is Nothing Then Exit Function
            Dim I As Integer
            Dim ts As DataGridTableStyle
            ts = New DataGridTableStyle
            For I = 1 To HeadCol.Count
                If HeadCol.Item(I)("ColType") = ColumnType.Text Then
                    myObject = New DataGridTextBoxColumn
                    ' Text columns allow at least 25 characters: FDec 10 gives 25, and FDec 40
                    ' gives 40.
                    myObject.TextBox.MaxLength = IIf(Val(HeadCol.Item(I)("FDec")) < 25, 25, Val(HeadCol.Item(I)("FDec")))
                ElseIf HeadCol.Item(I)("ColType") = ColumnType.Num Then
                    myObject = New DataGridTextBoxColumn
                    ' A negative FDec keeps the default format. FDec 2 yields "F2", two decimals,
                    ' so 3.14159 shows as 3.14.
                    If HeadCol.Item(I)("FDec") >= 0 Then
                        myObject.Format = "F" & HeadCol.Item(I)("FDec")
                    End If
                ElseIf HeadCol.Item(I)("ColType") = ColumnType.Date Then
                    myObject = New DataGridTextBoxColumn
                    myObject.Format = "yyyy-MM-dd"
                ElseIf HeadCol.Item(I)("ColType") = ColumnType.Bool Then
                    myObject = New DataGridBoolColumn
                ElseIf HeadCol.Item(I)("ColType") = ColumnType.Popup Then
                    myObject = New DataGridTextBoxColumn
                Else
                    myObject = New DataGridTextBoxColumn
                End If
                myObject.MappingName = HeadCol.Item(I)("MapName")
                myObject.ReadOnly = HeadCol.Item(I)("FReadOnly")
                myObject.NullText = ""
                myObject.Alignment = HorizontalAlignment.Center
                ' Hidden columns stay in the style at zero width with no header, so column
                ' positions still line up with the widths SetColWidth restores.
                If HeadCol.Item(I)("Visible") = 0 Then
                    myObject.Width = 0
                Else
                    myObject.HeaderText = HeadCol.Item(I)("HeadText")
                End If
                ts.GridColumnStyles.Add(myObject)
            Next
            ts.AllowSorting = False
            ' With FCleare False, the new style is appended after the existing ones instead of
            ' replacing them.
            If FCleare Then DG.TableStyles.Clear()
            DG.TableStyles.Add(ts)
            DG.RowHeadersVisible = True
            DG.AlternatingBackColor = Color.LightGray
        Catch ex As Exception
            MsgBox(ex.ToString, , GetCustName)
        End Try
    End Function
    ''' <summary>
    ''' Compares checkstr with the code before the first space of each item. For "001 Apple" the
    ''' space is at 4, Left gives "001 ", and the trimmed "001" is compared. An item without a space
    ''' yields an empty code and matches no nonblank key. A blank key returns -1.
    ''' </summary>
    Public Shared Function FindInCombo(ByRef ComGrid As ComboBox, ByVal checkstr As String) As Integer
        Dim I, FStartPos As Integer
        checkstr = Trim(checkstr)
        If checkstr = "" Then
            FindInCombo = -1
            Exit Function
        End If
        Dim FRecordCount As Integer
        FRecordCount = ComGrid.Items.Count
        If FRecordCount = 0 Then
            FindInCombo = 0
            Exit Function
        End If
        For I = 0 To FRecordCount - 1
            FStartPos = InStr(Trim(ComGrid.Items(I)), " ")
            If Trim(Left(Trim(ComGrid.Items(I)), FStartPos)) = Trim(checkstr) Then
                FindInCombo = I
                Exit For
            End If
        Next
    End Function

    ''' <summary>
    ''' Writes the widths of the first table style's columns as one list under key FKey. The loop
    ''' puts a comma before every width, so widths 80, 0 and 120 are stored as ",80,0,120".
    ''' </summary>
    Public Shared Sub SaveColWidth(ByVal DG As DataGrid, ByVal FKey As String)
        Dim DcTemp As DataGridColumnStyle
        Dim FFile As String
        Dim FInfo As String
        For Each DcTemp In DG.TableStyles(0).GridColumnStyles
            FInfo = FInfo & "," & DcTemp.Width.ToString
        Next
        FFile = Application.StartupPath & "\DataGridColWidth.ini"
        SaveSettingIniFile(FFile, "Colwidth", FKey, FInfo)
    End Sub
    ''' <summary>
    ''' Reads the list written by SaveColWidth. Splitting ",80,0,120" leaves an empty element 0, so
    ''' the counter starts at 1 and reads elements 1 through UBound. Columns beyond the saved count
    ''' keep their current widths.
    ''' </summary>
    Public Shared Sub SetColWidth(ByVal DG As DataGrid, ByVal FKey As String, Optional ByVal FSection As String = "ColWidth")
        Dim Arr
        Dim DcTemp As DataGridColumnStyle
        Dim FCount As Integer
        Try
            Dim FFile As String
            Dim FInfo As String
            FFile = Application.StartupPath & "\DataGridColWidth.ini"
            FInfo = GetIniFileInfo(FFile, "Colwidth", FKey)
            If Trim(FInfo) = "" Then Exit Sub
            Arr = Split(FInfo, ",")
            For Each DcTemp In DG.TableStyles(0).GridColumnStyles
                FCount = FCount + 1
                If FCount <= UBound(Arr) Then
                    ' Zero-width hidden columns and saved zeros are both skipped, so restoring
                    ' never reveals a hidden column or hides a visible one.
                    If DcTemp.Width > 0 And Val(Arr(FCount)) > 0 Then
                        DcTemp.Width = Val(Arr(FCount))
                    End If
                End If
            Next
        Catch ex As Exception

        End Try

    End Sub
End Class
