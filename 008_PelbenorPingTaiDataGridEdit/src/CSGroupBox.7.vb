' Extends a WinForms GroupBox that hosts a bill's header controls. It writes field values and
' pictures to SQL Server, reloads stored pictures, prefills and collects header values, runs field
' formulas, and lets fields be dragged between nested group boxes while editing. SaveFileToDb and
' LoadImageFromDb share m_DeleteImageSQL: loading a picture records its stored name under the
' control's name, so the next save deletes that attachment row before inserting the new one.
' Header fields are keyed by the MapName entries in m_Headcol, which also feed the list-item and
' tooltip parsers. When m_EditControl is set, the paint handlers draw a dot grid, and each drop
' reported by m_EditObj re-parents the dragged field onto an 8-pixel grid.
Imports System.Data
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Drawing.SystemIcons
Imports System.Drawing.Drawing2D
Imports System.IO
Imports Pelbenor.PingTai.DataGridEdit.Operator
Imports Pelbenor.PingTai.PelbeNorPublicEnum

Partial Public Class CSGroupBox
    Inherits GroupBox

#Region "  窗体全局变量，一般属性变量 "

    '模板参数的Hashtable集合

    '模板编号

    ' 表头

    '是否可编辑

    '当前的单据编号

    '当前的单据ID

    '保存的表

    '需要保存的图片列表

    '需要Update的sql语句

    '公式表

    '自定义的列表项

    '自定义的提示框

    '自定义的超级列表框的父控件

    '可调整大小的边框类

#End Region

#Region "  存储数据到数据库 "

    ''' <summary>
    ''' 存储数据到数据库(返回0表存储成功,-1表失败)
    ''' </summary>
    ''' <param name="FHName"></param>
    ''' <param name="FHBillID"></param>
    ''' <param name="CtlName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function SaveFileToDb(ByVal FHName As String, ByVal FHBillID As Int32, ByVal CtlName As String) As Int32
        ' There are two paths. Without m_NeedSaveImage, only FHName is written into column CtlName
        ' of row m_FID. Otherwise a multi-statement batch is built for the picture. Any exception
        ' shows a message box and yields -1.
        Try
            Dim SqlText As String = ""
            If m_NeedSaveImage = False Then
                ' Single quotes in FHName are doubled so the literal stays intact. m_TableName and
                ' CtlName are concatenated as given, so they must be valid table and column names.
                SqlText = "update " & m_TableName & " set " & CtlName & "='" & Replace(FHName, "'", "''") & "' " & _
               "where fid=" & m_FID

                '执行保存数据
                BaseFunction.ExecNoReturn(SqlText)
                Return 0 '成功
            Else
                Dim MyTakeConn As SqlClient.SqlConnection
                Dim MyTakeCom As SqlClient.SqlCommand
                Dim MyImage As Control

                '如果ImageName为空，则默认生成一个编号
                If FHName = "" Then
                    ' The default name is the label text, then the bill number, then ".bmp". For
                    ' example, label "Photo" and m_FNo "A01" give "PhotoA01.bmp".
                    FHName = GetLabelText(CtlName) & m_FNo & ".bmp"
                End If
                '要求清除掉以前的图片数据
                If m_DeleteImageSQL.Contains(CtlName) = True Then
                    ' The name that LoadImageFromDb recorded for this control identifies the
                    ' previous attachment row. The delete is limited to this template and bill
                    ' m_FID, so callers should pass FHBillID equal to m_FID for the insert below
                    ' to replace that row.
                    SqlText = "delete from BsFuJianGuanLi where FHName='" & Replace(CStr(m_DeleteImageSQL.Item(CtlName)), "'", "''") & _
                              "' and FHTempID=" & m_TempID & " and FHBillID=" & m_FID
                End If
                ' The result is cast to PictureBox below, so CtlName must name a PictureBox among
                ' the header controls.
                MyImage = GetHeadControl(CtlName)
                '如果这个图片控件为空时，则没有数据存储
                If (CType(MyImage, PictureBox).Image Is Nothing) Then
                    ' Statements are joined with ";" so the delete and the column update go to the
                    ' server as one batch.
                    If SqlText <> "" Then
                        SqlText = SqlText & ";update " & m_TableName & " set " & CtlName & "='' " & _
                                      "where fid=" & m_FID
                    Else
                        SqlText = "update " & m_TableName & " set " & CtlName & "='' " & _
                             "where fid=" & m_FID
                    End If

                Else
                    If SqlText <> "" Then
                        SqlText = SqlText & ";update " & m_TableName & " set " & CtlName & "='" & Replace(FHName, "'", "''") & "' " & _
                                      "where fid=" & m_FID
                    Else
                        SqlText = "update " & m_TableName & " set " & CtlName & "='" & Replace(FHName, "'", "''") & "' " & _
                             "where fid=" & m_FID
                    End If
                End If
                '如果此时没有图片，则直接执行
                If (CType(MyImage, PictureBox).Image Is Nothing) Then
                    ' With no picture, the batch only removes the old row and blanks the column,
                    ' and no attachment row is inserted.
                    BaseFunction.ExecNoReturn(SqlText)
                    Return 0
                End If
                Dim MyStream As System.IO.MemoryStream
                MyStream = New MemoryStream

                ' The picture is saved in its own RawFormat, so the stored bytes keep their
                ' original encoding even when the default name ends in ".bmp".
                CType(MyImage, PictureBox).Image.Save(MyStream, CType(MyImage, PictureBox).Image.RawFormat)


                ' The insert joins the same batch, so the delete, update and insert run in one
                ' command on one connection. Only the insert takes parameters.
                SqlText = SqlText & ";insert into BsFuJianGuanLi " & _
                         "(FHName, FHDescription,FHTempID,FHBillID,FHSize,FHDate,FHFile) " & _
                         "Values(@FHName, @FHDescription, @FHTempID, @FHBillID, @FHSize, @FHDate, @FHFile)"
                MyTakeConn = New SqlClient.SqlConnection
                Try
                MyTakeConn.ConnectionString = BaseFunction.GetConnString()
                MyTakeConn.Open()
                MyTakeCom = MyTakeConn.CreateCommand
                MyTakeCom.CommandText = SqlText

                MyTakeCom.Parameters.Add("@FHName", SqlDbType.VarChar, 300).Value = FHName
                MyTakeCom.Parameters.Add("@FHDescription", SqlDbType.VarChar, 100).Value = ""
                MyTakeCom.Parameters.Add("@FHTempID", SqlDbType.Int).Value = m_TempID
                MyTakeCom.Parameters.Add("@FHBillID", SqlDbType.Int).Value = FHBillID
                ' The size label uses bytes below 1024, kilobytes up to 1048576, and megabytes
                ' above that, each rounded by CInt. For example, 500 gives "500byte", 1536 gives
                ' 1.5 which rounds to even as "2kb", and 3000000 gives about 2.86, shown as "3M".
                If MyStream.Length < 1024 Then
                    MyTakeCom.Parameters.Add("@FHSize", SqlDbType.VarChar, 20).Value = MyStream.Length.ToString & "byte"
                ElseIf MyStream.Length >= 1024 And MyStream.Length <= 1048576 Then
                    MyTakeCom.Parameters.Add("@FHSize", SqlDbType.VarChar, 20).Value = CInt(MyStream.Length / 1024) & "kb"
                Else
                    MyTakeCom.Parameters.Add("@FHSize", SqlDbType.VarChar, 20).Value = CInt(MyStream.Length / 1048576) & "M"
                End If

                ' Formatting to "yyyy-MM-dd" and converting back drops the time of day, so only
                ' the date of g_SystemTime is stored.
                MyTakeCom.Parameters.Add("@FHDate", SqlDbType.DateTime).Value = CDate(Format(PelbeNorEnum.g_SystemTime, "yyyy-MM-dd"))
                MyTakeCom.Parameters.Add("@FHFile", SqlDbType.Image).Value = MyStream.ToArray

                MyTakeCom.ExecuteNonQuery()
                Return 0
                Finally
                    ' The connection is disposed even when ExecuteNonQuery throws. The outer Catch
                    ' then reports the error and returns -1.
                    MyTakeConn.Dispose()
                End Try
            End If

        Catch ex As Exception
            MsgBox(ex.ToString)
            Return -1
        End Try
    End Function

#End Region

#Region " 自定义代码区 "

    ''' <summary>
    ''' 从数据库中加载图片
    ''' </summary>
    ''' <param name="FHName"></param>
    ''' <param name="obj"></param>
    ''' <param name="CtlName"></param>
    ''' <remarks></remarks>
    Private Sub LoadImageFromDb(ByVal FHName As String, ByVal obj As Object, ByVal CtlName As String)
        ' An empty name or no matching row leaves the control and m_DeleteImageSQL untouched. The
        ' name is recorded only when a stored picture exists, so a later save knows which row to
        ' replace.
        Try
            If FHName = "" Then
                Return
            End If
            Dim RsSet As DataSet
            RsSet = BaseFunction.GetDataSet("Select FHFile From BsFuJianGuanLi where FHName='" & Replace(FHName, "'", "''") & _
                     "' and FHTempID=" & m_TempID & " and FHBillID=" & m_FID, "DefaultTable")
            If RsSet.Tables(0).Rows.Count = 0 Then
                Exit Sub
            End If
            m_DeleteImageSQL.Item(CtlName) = FHName

            '将载入的二进制图象赋给指定的图片控件
            Dim ar() As Byte
            Dim fs As Stream
            ' Only the first matching row is used.
            ar = RsSet.Tables(0).Rows(0).Item("FHFile")
            ' The stream is left open because an image created by Image.FromStream needs its
            ' stream for the image's lifetime.
            fs = New MemoryStream
            fs.Write(ar, 0, ar.Length)
            ' Rewinding is required: after Write the position is at the end, and FromStream would
            ' read nothing.
            fs.Position = 0

            ' obj is late-bound, so Image and Tag are resolved at run time. The Tag keeps the
            ' stored file name.
            obj.Image = Image.FromStream(fs)
            obj.tag = FHName
        Catch ex As Exception
            BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try

    End Sub

    ''' <summary>
    ''' 预先填充表头数据
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub FillDataPre()
        ' Two kinds of prefill may be present in m_ParCol. The first is a collection whose items
        ' give a field name ("FiledName") and a value ("FValue"). The second is a DataSet handed
        ' to FillData. The DataSet is applied second, so its values land after the collection's
        ' for any field both set.
        Try
            Dim PreCol As Microsoft.VisualBasic.Collection
            Dim I1 As Int32

            If Not m_ParCol Is Nothing Then
                If m_ParCol.Contains("PelbeNorPreFillData") Then
                    PreCol = CType(m_ParCol.Item("PelbeNorPreFillData"), Microsoft.VisualBasic.Collection)
                    ' A VisualBasic Collection is 1-based, so indexing runs from 1 to Count.
                    For I1 = 1 To PreCol.Count
                        Me.SetHeadCtlText(PreCol(I1)("FiledName"), PreCol(I1)("FValue").ToString)
                    Next
                End If
                If m_ParCol.Contains("PelbeNorPreFillDataset") Then
                    FillData(CType(m_ParCol.Item("PelbeNorPreFillDataset"), DataSet), 0)
                End If
            End If
        Catch ex As Exception
            BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

#Region "自定义代码重载函数"

    ''' <summary>
    ''' 包装所有表头的数据为一个Hashtable
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function PackageAllHeadData() As Hashtable
        ' Keys are MapName values, so a duplicate MapName keeps the last field's text. Any
        ' exception returns Nothing instead of a partial table, so callers must check for Nothing.
        Try
            Dim RSHt, HeadData As Hashtable
            Dim I4 As Int32

            RSHt = New Hashtable

            For I4 = 1 To m_Headcol.Count
                RSHt.Item(m_Headcol.Item(I4).Item("MapName")) = GetHeadText(m_Headcol.Item(I4).Item("MapName"))
            Next

            Return RSHt
        Catch ex As Exception
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' 用自定义公式更新当前控件的值
    ''' </summary>
    ''' <param name="MapName"></param>
    ''' <remarks></remarks>
    Private Sub DoActionExecFormula(ByVal MapName As String)
        ' Every formula row whose FHName equals the changed field is evaluated, in table order.
        ' FHValueField lists input fields separated by commas. For example, "Qty,Price," becomes a
        ' table holding the current text of Qty and Price, and the empty entry from the trailing
        ' comma is skipped. The result is rounded to FDec places and written into the field named
        ' by FHMapName.
        Try
            Dim Itm As Int32
            Dim MyStrArr() As String
            Dim MyHt, Mhm, MyFormulaHt As Hashtable
            Dim Di2 As Int32
            Dim MyStrValue As String
            Dim MTemp As Double

            For Itm = 0 To m_FormulaDt.Rows.Count - 1
                If m_FormulaDt.Rows(Itm).Item("FHName") = MapName Then
                    MyStrValue = m_FormulaDt.Rows(Itm).Item("FHValueField").ToString
                    MyStrArr = MyStrValue.Split(",")
                    MyHt = New Hashtable

                    For Di2 = 0 To MyStrArr.Length - 1
                        If MyStrArr(Di2) <> "" Then
                            MyHt.Item(MyStrArr(Di2)) = GetHeadText(MyStrArr(Di2))
                        End If
                    Next

                    MyFormulaHt = New Hashtable
                    ' The row's FHXSZXGC value is handed to the formula engine under the key
                    ' "FHShowFormula".
                    MyFormulaHt.Item("FHShowFormula") = m_FormulaDt.Rows(Itm).Item("FHXSZXGC")
                    MTemp = BaseFunction.CreateAndExecFormula(m_FormulaDt.Rows(Itm).Item("FHFormu"), _
                         m_FormulaDt.Rows(Itm).Item("FHMapName"), MyHt, MyFormulaHt)

                    SetHeadCtlText(m_FormulaDt.Rows(Itm).Item("FHMapName"), _
                                    BaseFunction.RoundDec(MTemp, _
                                                          CType(m_FormulaDt.Rows(Itm).Item("FDec"), Int32)).ToString)

                End If
            Next
        Catch ex As Exception
            BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

#End Region

#Region "  改变容器 "

    ''' <summary>
    ''' 调整组合框的父
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ChangeParentofGroupBox()
        ' Runs after a drag ends. It does nothing if there is no edit object, editing is off, or
        ' the dragged control is itself a GroupBox. The type test compares the exact type name, so
        ' subclasses of GroupBox do not match.
        Try
            Dim HasFound As Boolean
            Dim MyCtrl As Control
            Dim ObjCtrl As Point
            Dim MyPoint As Point

            If m_EditObj Is Nothing Then
                Exit Sub
            End If
            '不允许重新设置容器
            If m_EditControl = False Then
                Exit Sub
            End If
            If m_EditObj.m_ctrl.GetType.ToString = "System.Windows.Forms.GroupBox" Then
                Exit Sub
            End If
            '先根据当前控件的位置，确定拖动控件的最左上方是否在组合框内，如果在，则确定所在的组合框，否则，则把控件的父设置为本控件
            MyPoint = CType(m_EditObj.m_ctrl.Parent.PointToScreen(m_EditObj.m_ctrl.Location), Point)
            ' Only direct child group boxes of this box are searched, so nesting is one level
            ' deep.
            For Each MyCtrl In Me.Controls
                If MyCtrl.GetType.ToString = "System.Windows.Forms.GroupBox" Then
                    If MyCtrl.Name <> m_EditObj.m_ctrl.Name Then
                        ObjCtrl = MyCtrl.Parent.PointToScreen(MyCtrl.Location)
                        ' The comparisons are strict, so a top-left corner lying exactly on a box
                        ' edge counts as outside. The first matching box in Controls order wins.
                        If (ObjCtrl.Y + MyCtrl.Height > MyPoint.Y And ObjCtrl.Y < MyPoint.Y And ObjCtrl.X + MyCtrl.Width > MyPoint.X And ObjCtrl.X < MyPoint.X) Then
                            '如果新的GroupBox与旧的GroupBox相同
                            If MyCtrl.Name = m_EditObj.m_ctrl.Parent.Name Then
                                ' Dropped inside its own current box, the field keeps its position
                                ' and is not snapped.
                                HasFound = True
                                Exit For
                            Else
                                '调整新父容器相对位置
                                m_EditObj.m_ctrl.Parent = MyCtrl
                                ' Snaps to an 8-pixel grid relative to the new group. For example,
                                ' a field 173 from this box's left and group Left 40 give 133/8 = 16.625,
                                ' which rounds to 17, so Left becomes 136.
                                m_EditObj.m_ctrl.Left = CInt(MyCtrl.PointToClient(MyPoint).X / 8) * 8
                                m_EditObj.m_ctrl.Top = CInt(MyCtrl.PointToClient(MyPoint).Y / 8) * 8
                                HasFound = True
                                Exit For
                            End If

                        End If
                    End If

                End If
            Next
            '如果没有找到，则设置新的位置为控件的父
            If HasFound = False Then
                ' The field was not dropped in any child box. If it sits in a nested box, its
                ' position is converted to this box's coordinates and snapped, and this must
                ' happen before Parent changes because Parent.Left still refers to the old box.
                ' For example, Left 21 in a box at Left 100 gives 121 / 8 = 15.125, which becomes
                ' 15 and a Left of 120.
                If m_EditObj.m_ctrl.Parent.Name <> Me.Name Then
                    m_EditObj.m_ctrl.Left = CInt((m_EditObj.m_ctrl.Left + m_EditObj.m_ctrl.Parent.Left) / 8) * 8
                    m_EditObj.m_ctrl.Top = CInt((m_EditObj.m_ctrl.Top + m_EditObj.m_ctrl.Parent.Top) / 8) * 8
                    m_EditObj.m_ctrl.Parent = Me
                Else
                    ' A field that is already a direct child stays where it was dropped, without
                    ' snapping.
                    Return
                End If
            End If

        Catch ex As Exception
            BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try

    End Sub

    ''' <summary>
    ''' Re-parenting is run once for each completed drop reported by the edit object.
    ''' </summary>
    Private Sub m_EditObj_MouseUpEnd() Handles m_EditObj.MouseUpEnd
        ChangeParentofGroupBox()
    End Sub

#End Region

#Region "  系统默认控件定义的属性 "

    ''' <summary>
    ''' 根据某个字段名获取字段控件,如果控件在控件数组中，则返回第一个，主要用于赋值时
    ''' </summary>
    ''' <param name="FName"></param>
    ''' <returns></returns>
    ''' <remarks>用于设置某个控件的值</remarks>
    Public Function GetHeadControl(ByVal FName As String) As Control
        ' Names are matched case-insensitively, first among this box's direct children and then
        ' one level into child GroupBoxes. The first match in Controls order wins, and a child
        ' box's own name is checked before its contents. Nothing is returned when no control
        ' matches.
        Dim MyCtrl As Control
        Dim HeadCtrl As Control
        For Each MyCtrl In Me.Controls
            If MyCtrl.Name.ToLower = FName.ToLower Then
                Return MyCtrl
            ElseIf MyCtrl.GetType.ToString = "System.Windows.Forms.GroupBox" Then
                For Each HeadCtrl In MyCtrl.Controls
                    If HeadCtrl.Name.ToLower = FName.ToLower Then
                        Return HeadCtrl
                    End If
                Next
            End If
        Next
        Return Nothing
    End Function

#End Region

#Region " 自定义列表框的相关事件 "

    ''' <summary>
    ''' FHProperty holds "|"-separated segments. The first segment containing "FHListTextItem^"
    ''' supplies the list text, so "A|FHListTextItem^Red,Green" yields "Red,Green", stored with the
    ''' field's MapName. Empty text adds nothing. Entries are appended without clearing, so a second
    ''' call duplicates them.
    ''' </summary>
    Private Sub Initm_CalsaVan_ListItem()
        Try
            Dim Hv2 As Int32
            Dim MyArrStr() As String = Nothing
            Dim MyItmStr As String
            Dim MyHt As Hashtable
            For Hv2 = 1 To m_Headcol.Count
                If m_Headcol.Item(Hv2).Item("FHProperty") <> "" Then
                    If m_Headcol.Item(Hv2).Item("FHProperty").ToString.IndexOf("FHListTextItem^") <> -1 Then
                        MyItmStr = ""
                        MyArrStr = m_Headcol.Item(Hv2).Item("FHProperty").ToString.Split("|")
                        For Hv3 As Int32 = 0 To MyArrStr.Length - 1
                            If MyArrStr(Hv3).IndexOf("FHListTextItem^") <> -1 Then
                                ' Replace removes every occurrence of the marker in the segment,
                                ' not only a leading one.
                                MyItmStr = MyArrStr(Hv3).Replace("FHListTextItem^", "")
                                Exit For
                            End If
                        Next
                        If MyItmStr <> "" Then
                            MyHt = New Hashtable
                            MyHt.Item("MapName") = m_Headcol.Item(Hv2).Item("MapName")
                            MyHt.Item("ListItem") = MyItmStr
                            m_CalsaVan_ListItem.Add(MyHt)
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

#End Region

#Region " 自定义的提示项 "

    ''' <summary>
    ''' Parses "FHToolTipText^" segments the same way as the list items, except an entry is added
    ''' even when the text after the marker is empty.
    ''' </summary>
    Private Sub Initm_CalsaVan_ToolTipControls()
        Try
            Dim Hv2 As Int32
            Dim MyArrStr() As String = Nothing
            Dim MyItmStr As String
            Dim MyHt As Hashtable
            For Hv2 = 1 To m_Headcol.Count
                If m_Headcol.Item(Hv2).Item("FHProperty") <> "" Then
                    If m_Headcol.Item(Hv2).Item("FHProperty").ToString.IndexOf("FHToolTipText^") <> -1 Then
                        MyItmStr = ""
                        MyArrStr = m_Headcol.Item(Hv2).Item("FHProperty").ToString.Split("|")
                        For Hv3 As Int32 = 0 To MyArrStr.Length - 1
                            If MyArrStr(Hv3).IndexOf("FHToolTipText^") <> -1 Then
                                MyItmStr = MyArrStr(Hv3).Replace("FHToolTipText^", "")
                                MyHt = New Hashtable
                                MyHt.Item("MapName") = m_Headcol.Item(Hv2).Item("MapName")
                                MyHt.Item("ToolTipText") = MyItmStr
                                m_CalsaVan_ToolTipControls.Add(MyHt)
                                Exit For
                            End If
                        Next


                    End If
                End If
            Next
        Catch ex As Exception
            BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

#End Region

    Private Sub m_SelftSoft_ListBox_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_SelftSoft_ListBox.Click
        Try
            ' A list click with no selection (index -1) leaves the list open and the target
            ' control unchanged.
            If (Not m_CalsaVan_ListBox_ParentControl Is Nothing) And (m_SelftSoft_ListBox.SelectedIndex <> -1) Then
                m_CalsaVan_ListBox_ParentControl.Text = m_SelftSoft_ListBox.SelectedItem.ToString
                m_SelftSoft_ListBox.Visible = False
            End If
        Catch ex As Exception
            BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    ''' <summary>
    ''' No Handles clause is attached, so this runs only for controls subscribed with AddHandler. It
    ''' draws a dot every 8 pixels in both directions on the sender, with each dot a 0.1-pixel line.
    ''' The loop bounds are Double quotients rounded to Integer.
    ''' </summary>
    Private Sub GroupBox_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs)
        If m_EditControl = True Then
            Dim R As New Random()
            Dim Pen As New Pen(Color.Black)
            Dim Img As Graphics = sender.CreateGraphics
            Dim i2, i1 As Int32
            Dim MY, MX As Single
            For i1 = 1 To sender.ClientSize.Height / 8
                MY += 8
                MX = 0
                For i2 = 1 To sender.ClientSize.Width / 8
                    MX += 8
                    Img.DrawLine(Pen, MX, MY, MX + 0.1F, MY)
                Next
            Next
            Pen.Dispose()
            Img.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Draws this box's edit grid with rows 7 pixels apart and columns 8 apart, on a fresh Graphics
    ''' from CreateGraphics rather than e.Graphics. For example, a client height of 100 gives 100 /
    ''' 7 ≈ 14.3, rounded to 14 rows at y = 7 to 98.
    ''' </summary>
    Private Sub [CSGroupBox_Paint](ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        If m_EditControl = True Then
            Dim R As New Random()
            Dim Pen As New Pen(Color.Black)
            Dim Img As Graphics = CreateGraphics()
            Dim i2, i1 As Int32
            Dim MY, MX As Single
            For i1 = 1 To Me.ClientSize.Height / 7
                MY += 7
                MX = 0
                For i2 = 1 To Me.ClientSize.Width / 8
                    MX += 8
                    Img.DrawLine(Pen, MX, MY, MX + 0.1F, MY)
                Next
            Next
            Pen.Dispose()
            Img.Dispose()
        End If
    End Sub

    '改变父的组合框
    Private Sub [CSGroupBox_Click](ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Click
        ' Clicking the box's background closes an open list and forgets its target control, so a
        ' later list click cannot write into the old field. Exceptions here are ignored.
        Try
            If m_SelftSoft_ListBox.Visible = True Then
                m_SelftSoft_ListBox.Visible = False
                m_CalsaVan_ListBox_ParentControl = Nothing
            End If
        Catch ex As Exception

        End Try
    End Sub
#End Region

End Class
