' Builds the header editing controls of this group box from the column definitions in m_Headcol.
' It then wires each control to its event handlers. The build runs in two passes over the 1-based
' collection: the first creates the nested group boxes, and the second creates a text box, combo
' box, date picker, check box, radio button, picture box or button per column, plus a caption
' label where needed. Group boxes must exist before the second pass, because a column with
' FGroupBoxName is added into the control found under that name. Positions come either from saved
' coordinates (custom format) or from a computed grid whose X/CTop state runs through both passes.
Option Strict Off
Option Explicit On
Imports System
Imports System.ComponentModel.ComponentResourceManager
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Runtime.CompilerServices
Imports Pelbenor.PingTai.BaseFunction
Imports Pelbenor.PingTai.DataGridViewDateTime
Imports System.Drawing.Imaging
Imports System.Drawing.Printing
Imports System.Security.Cryptography

Partial Public Class CSGroupBox
    Inherits System.Windows.Forms.GroupBox

    ''' <summary>
    ''' Sets m_BillLoading to True for the whole build, and the Finally block resets it whether the
    ''' build ends normally or through the Catch. Any exception stops the loops, so the columns
    ''' after the failing one get no controls, while those already added stay in Me.Controls.
    ''' </summary>
    Public Sub AddNewCtl()

        Try
            ' X is the left edge of the current grid cell; the label starts at X and the input
            ' control at X + LW.
            Dim X As Integer

            '-----添加表头各控件====================================

            m_BillLoading = True

            SetTabCol()

            ' The list box is added to the container before any header control and starts hidden
            ' with a single border.
            Me.Controls.Add(m_SelftSoft_ListBox)

            m_SelftSoft_ListBox.Visible = False
            m_SelftSoft_ListBox.BorderStyle = BorderStyle.FixedSingle

            ' CTop starts at -14 so that the first row step of +28 puts the first row at top 14;
            ' each later row adds another 28.
            LbHeight = 24
            CTop = -14
            Dim LW, CW As Integer 'LW标签宽度，CW控件宽度
            Dim Row As Integer = 4 '一行放几个
            LW = 64
            CW = 128
            ' Starting X at -192 is overwritten on the first placed control, because a new row
            ' always resets X to 8.
            X = 0 - (LW + CW) '移动一个控件

            If LW + CW + 10 <> 0 Then
                ' Columns per row = truncate((Width - 20) / 202). For example, a width of 830
                ' gives 810 / 202 = 4.01, so 4 per row. A width of 200 gives 0, and the Row > 0
                ' checks below then put every control on its own row.
                Row = Convert.ToInt32(Decimal.Truncate((Me.Width - 20) / (LW + CW + 10)))
            Else
                Row = 4
            End If

            '读取自定义窗体设置格式
            If Not m_BsTransactionDs Is Nothing Then
                ' Custom format is switched on when the first row of the first table has
                ' FFormHeight > 0. This method only ever sets m_bFormat to True, never back to
                ' False. If that table has no rows, the exception goes to the Catch and nothing is
                ' built.
                If m_BsTransactionDs.Tables(0).Rows(0)("FFormHeight") > 0 Then
                    m_bFormat = True
                End If
            End If

            Dim j As Integer
            ' First pass: only group box columns create controls here, so that the second pass can
            ' add children into them by name.
            For j = 1 To m_Headcol.Count
                '分组框
                If m_Headcol(j)("ColType") = PelbeNorEnum.ColumnType.FgoupBox Then
                    Dim frmgroupBox As New GroupBox
                    frmgroupBox.Text = m_Headcol(j)("HeadText")
                    frmgroupBox.Name = m_Headcol(j)("MapName")
                    frmgroupBox.Visible = IIf(m_Headcol(j)("FVisibleEdit") = 1, True, False)
                    '控件坐标在数据设置格式有值
                    If m_Headcol(j)("FVisibleEdit") = 1 Then
                        '自定义格式
                        If m_bFormat Then
                            ' Group boxes need CtlLeft > 0 to use their saved position and size;
                            ' otherwise they sit at (0,0) with the default size. The other control
                            ' types test CtlLeft <> 0 instead.
                            If m_Headcol(j)("CtlLeft") > 0 Then
                                frmgroupBox.Location = New System.Drawing.Point(m_Headcol(j)("CtlLeft"), m_Headcol(j)("CtlTop"))
                                frmgroupBox.Size = New System.Drawing.Size(m_Headcol(j)("CtlWidth"), m_Headcol(j)("CtlHeight"))
                            Else
                                frmgroupBox.Location = New System.Drawing.Point(0, 0)
                            End If
                        Else '原始格式
                            If Row > 0 Then
                                ' In the grid layout, j counts every column, not just group boxes,
                                ' so a row break depends on the column's index. The CTop < 0 test
                                ' forces the first placed group box to open row one. With Row = 4,
                                ' a group box at j = 1 gets X = 8 and CTop = 14, and one at j = 2
                                ' gets X = 208.
                                If (j - 1) Mod Row = 0 Or CTop < 0 Then
                                    X = 8
                                    CTop = CTop + 28
                                Else
                                    X = X + LW + CW + 8
                                End If
                            Else
                                X = 8
                                CTop = CTop + 28
                            End If
                            ' A group box takes only the control part of a cell (X + LW, width
                            ' CW); its height stays at the GroupBox default.
                            frmgroupBox.Left = X + LW
                            frmgroupBox.Width = CW '下一个控件开始
                            frmgroupBox.Top = CTop 'Top是标签开始
                        End If
                    End If
                    Me.Controls.Add(frmgroupBox)
                    ' The click handler is attached to every group box, but the paint handler only
                    ' when m_EditControl is True.
                    AddHandler frmgroupBox.Click, AddressOf GBHead_Click
                    If m_EditControl = True Then
                        AddHandler frmgroupBox.Paint, AddressOf GroupBox_Paint
                    End If
                End If
            Next


            ' Second pass: n counts only the visible columns (FVisibleEdit = 1), so hidden columns
            ' reuse the last cell's X/CTop. CTop carries on from the first pass, so the grid rows
            ' continue below any group box rows. With Row = 4, the first four visible columns get
            ' X = 8, 208, 408, 608 on one row, and the fifth opens a new row at X = 8 with CTop +
            ' 28. Visible group box columns also take a cell here, although no control is created
            ' for them in this pass.
            Dim i, n As Integer
            For i = 1 To m_Headcol.Count
                If m_Headcol(i)("FVisibleEdit") = 1 Then '判断可编辑
                    If Row > 0 Then
                        If n Mod Row = 0 Then
                            X = 8
                            CTop = CTop + 28
                        Else
                            X = X + LW + CW + 8
                        End If
                    Else
                        X = 8
                        CTop = CTop + 28
                    End If
                    n = n + 1
                End If

                '建控件
                Select Case m_Headcol(i)("ColType")
                    ' One TextBox serves the plain input, editable text, numeric and hidden text
                    ' types.
                    Case PelbeNorEnum.ColumnType.PInputTxt, PelbeNorEnum.ColumnType.EditTxt, PelbeNorEnum.ColumnType.EditNum, PelbeNorEnum.ColumnType.HideTxt '1,2,7,8
                        Dim txtHead As New TextBox
                        '用自定义格式
                        If m_bFormat Then
                            '控件坐标在数据设置格式有值
                            If m_Headcol(i)("CtlLeft") <> 0 Then
                                txtHead.Location = New System.Drawing.Point(m_Headcol(i)("CtlLeft"), m_Headcol(i)("CtlTop"))
                                txtHead.Size = New System.Drawing.Size(m_Headcol(i)("CtlWidth"), m_Headcol(i)("CtlHeight"))
                            Else
                                txtHead.Location = New Point(LW, 0)
                            End If
                        Else '打开原始格式
                            txtHead.Left = X + LW
                            txtHead.Width = CW
                            txtHead.Top = CTop
                        End If

                        txtHead.Name = m_Headcol(i)("MapName")
                        txtHead.Multiline = IIf(m_Headcol(i)("FMutiLine") = 1, True, False)
                        ' FMutiLine = 1 makes the box multiline and adds a vertical scroll bar.
                        If m_Headcol(i)("FMutiLine") = 1 Then
                            txtHead.ScrollBars = ScrollBars.Vertical
                        End If

                        txtHead.Text = ""
                        txtHead.TextAlign = HorizontalAlignment.Left

                        txtHead.Visible = IIf(m_Headcol(i)("FVisibleEdit") = 1, True, False)
                        '隐藏Txt控件
                        If m_Headcol(i)("ColType") = PelbeNorEnum.ColumnType.HideTxt Then
                            txtHead.Visible = False
                        End If

                        ' Non-empty FGroupBoxName puts the control inside the group box of that
                        ' name made in the first pass. The string indexer of ControlCollection
                        ' yields Nothing for an unknown name, so the Add then throws, and the
                        ' Catch ends the build.
                        If m_Headcol(i)("FGroupBoxName") <> "" Then
                            Me.Controls(m_Headcol(i)("FGroupBoxName")).Controls.Add(txtHead)
                        Else
                            Me.Controls.Add(txtHead)
                        End If
                        '自动生成不允许修改的控件
                        If m_Headcol(i)("SelItemCls") <> "" Then
                            txtHead.BackColor = Color.PowderBlue
                        Else
                            If m_Headcol(i)("FHProperty").ToString.IndexOf("FHSelbillFromRpt^") <> -1 Then
                                txtHead.BackColor = Color.PowderBlue
                            End If
                        End If
                        '生成控件显示状态：只读
                        If m_Headcol(i)("FReadOnly") = 1 And m_EditControl = False Then
                            txtHead.ReadOnly = True
                            txtHead.TabStop = False
                            If m_Headcol(i)("SelItemCls") <> "" Then
                                txtHead.BackColor = Color.LightGray
                            End If
                        Else
                            ' Only editable boxes get a tab order, computed by GetTabIndex from
                            ' the column's MapName and its position i.
                            txtHead.TabIndex = Me.GetTabIndex(m_Headcol(i)("MapName"), i)
                        End If
                        ' Handlers are attached after the box is in its parent, for every text box
                        ' type including HideTxt.
                        AddHandler txtHead.KeyPress, New KeyPressEventHandler(AddressOf txtHead_keypress)
                        AddHandler txtHead.Leave, New EventHandler(AddressOf txtHead_Leave)
                        AddHandler txtHead.KeyDown, New KeyEventHandler(AddressOf txtHead_KeyDown)
                        AddHandler txtHead.TextChanged, New EventHandler(AddressOf txtHead_TextChanged)
                        AddHandler txtHead.DoubleClick, New EventHandler(AddressOf txtHead_DoubleClick)
                        AddHandler txtHead.Enter, New EventHandler(AddressOf txtHead_Enter)
                        AddHandler txtHead.Click, New EventHandler(AddressOf txtHead_Click)
                        AddHandler txtHead.GotFocus, New EventHandler(AddressOf txtHead_GotFocus)
                    Case PelbeNorEnum.ColumnType.CommonCbx ' 3下拉列表
                        Dim cbHead As New ComboBox

                        ' Combo boxes follow the same placement rules as text boxes: saved bounds
                        ' when CtlLeft <> 0, (64, 0) when it is 0, or the grid cell.
                        If m_bFormat Then
                            If m_Headcol(i)("CtlLeft") <> 0 Then
                                cbHead.Location = New System.Drawing.Point(m_Headcol(i)("CtlLeft"), m_Headcol(i)("CtlTop"))
                                cbHead.Size = New System.Drawing.Size(m_Headcol(i)("CtlWidth"), m_Headcol(i)("CtlHeight"))
                            Else
                                cbHead.Location = New Point(LW, 0)
                            End If

                        Else
                            cbHead.Left = X + LW
                            cbHead.Width = CW
                            cbHead.Top = CTop
                        End If

                        cbHead.Name = m_Headcol(i)("MapName")
                        cbHead.Visible = IIf(m_Headcol(i)("FVisibleEdit") = 1, True, False)
                        ' A read-only combo box is disabled rather than made read-only, and it is
                        ' taken out of the tab order.
                        If m_Headcol(i)("FReadOnly") = 1 And m_EditControl = False Then
                            cbHead.Enabled = False
                            cbHead.TabStop = False
                        Else
                            cbHead.TabIndex = Me.GetTabIndex(m_Headcol(i)("MapName"), i)
                        End If
                        ' DropDownList limits the user to the listed items. Those items are filled
                        ' by AddComboItem only after the box has been added to its parent.
                        cbHead.DropDownStyle = ComboBoxStyle.DropDownList ' 必填下拉列表
                        If m_Headcol(i)("FGroupBoxName") <> "" Then
                            Me.Controls(m_Headcol(i)("FGroupBoxName")).Controls.Add(cbHead)
                        Else
                            Me.Controls.Add(cbHead)
                        End If

                        ' Items are looked up by the column's MapName; the Leave,
                        ' SelectedIndexChanged, Click and KeyDown handlers are attached after the
                        ' list is filled.
                        Me.AddComboItem(m_Headcol(i)("MapName"), cbHead)
                        AddHandler cbHead.Leave, New EventHandler(AddressOf cbHead_Leave)
                        AddHandler cbHead.SelectedIndexChanged, New EventHandler(AddressOf cbHead_SelectedIndexChanged)
                        AddHandler cbHead.Click, New EventHandler(AddressOf cbHead_Click)
                        AddHandler cbHead.KeyDown, New KeyEventHandler(AddressOf HeadComboboxKeyDown)

                    Case PelbeNorEnum.ColumnType.DateTime '6日期控件 
                        Dim DtHead As New DateTimePicker

                        If m_bFormat Then
                            If m_Headcol(i)("CtlLeft") <> 0 Then
                                DtHead.Location = New System.Drawing.Point(m_Headcol(i)("CtlLeft"), m_Headcol(i)("CtlTop"))
                                DtHead.Size = New System.Drawing.Size(m_Headcol(i)("CtlWidth"), m_Headcol(i)("CtlHeight"))
                            Else
                                DtHead.Location = New Point(LW, 0)
                            End If
                        Else
                            DtHead.Left = X + LW
                            DtHead.Width = CW
                            DtHead.Top = CTop
                        End If

                        DtHead.Name = m_Headcol(i)("MapName")
                        DtHead.Visible = IIf(m_Headcol(i)("FVisibleEdit") = 1, True, False)

                        DtHead.Format = DateTimePickerFormat.Custom
                        ' An empty FHFormat falls back to the yyyy-MM-dd pattern; any other value
                        ' is used as the picker's custom format.
                        DtHead.CustomFormat = IIf(m_Headcol(i)("FHFormat") = "", "yyyy-MM-dd", m_Headcol(i)("FHFormat"))

                        ' Here FReadOnly is used directly as the condition, where the text and
                        ' combo boxes compare it with 1.
                        If m_Headcol(i)("FReadOnly") And m_EditControl = False Then
                            DtHead.Enabled = False
                            DtHead.TabStop = False
                        Else
                            DtHead.TabIndex = Me.GetTabIndex(m_Headcol(i)("MapName"), i)
                        End If

                        If m_Headcol(i)("FGroupBoxName") <> "" Then
                            Me.Controls(m_Headcol(i)("FGroupBoxName")).Controls.Add(DtHead)
                        Else
                            Me.Controls.Add(DtHead)
                        End If

                        AddHandler DtHead.Leave, New EventHandler(AddressOf DtHead_Leave)
                        AddHandler DtHead.GotFocus, New EventHandler(AddressOf DtHead_GotFocus)
                        AddHandler DtHead.ValueChanged, New EventHandler(AddressOf DtHead_ValueChanged)
                        AddHandler DtHead.KeyDown, AddressOf HeadDateTimePickKeyDown

                    Case PelbeNorEnum.ColumnType.CheckBox 'checkbox 5
                        Dim CkHead As New CheckBox
                        CkHead.Text = m_Headcol(i)("HeadText")
                        CkHead.Name = m_Headcol(i)("MapName")
                        CkHead.Visible = IIf(m_Headcol(i)("FVisibleEdit") = 1, True, False)

                        If m_bFormat Then
                            If m_Headcol(i)("CtlLeft") <> 0 Then
                                CkHead.Location = New System.Drawing.Point(m_Headcol(i)("CtlLeft"), m_Headcol(i)("CtlTop"))
                                CkHead.Size = New System.Drawing.Size(m_Headcol(i)("CtlWidth"), m_Headcol(i)("CtlHeight"))
                            Else
                                CkHead.Location = New Point(LW, 0)
                            End If
                        Else
                            CkHead.Left = X + LW
                            CkHead.Width = CW
                            CkHead.Top = CTop
                        End If

                        ' A check box is never a tab stop; FReadOnly only decides whether it is
                        ' enabled.
                        If m_Headcol(i)("FReadOnly") And m_EditControl = False Then
                            CkHead.Enabled = False
                            CkHead.TabStop = False
                        Else
                            CkHead.TabStop = False
                        End If
                        If m_Headcol(i)("FGroupBoxName") <> "" Then
                            Me.Controls(m_Headcol(i)("FGroupBoxName")).Controls.Add(CkHead)
                        Else
                            Me.Controls.Add(CkHead)
                        End If

                        AddHandler CkHead.CheckedChanged, AddressOf CheckBox_CheckedChange
                        AddHandler CkHead.Click, AddressOf CheckBoxHead_Click

                    ' Radio buttons get no event handlers here, and they never take a tab stop.
                    Case PelbeNorEnum.ColumnType.RadioBox 'RadioBox 11表头RadioBox
                        Dim Rad As New RadioButton

                        Rad.Text = m_Headcol(i)("HeadText")
                        Rad.Name = m_Headcol(i)("MapName")
                        Rad.Visible = IIf(m_Headcol(i)("FVisibleEdit") = 1, True, False)
                        If m_bFormat Then
                            If m_Headcol(i)("CtlLeft") <> 0 Then
                                Rad.Location = New System.Drawing.Point(m_Headcol(i)("CtlLeft"), m_Headcol(i)("CtlTop"))
                                Rad.Size = New System.Drawing.Size(m_Headcol(i)("CtlWidth"), m_Headcol(i)("CtlHeight"))
                            Else
                                Rad.Location = New Point(LW, 0)
                            End If
                        Else
                            Rad.Left = X + LW
                            Rad.Width = CW
                            Rad.Top = CTop
                        End If
                        Rad.TabStop = False
                        If m_Headcol(i)("FReadOnly") And m_EditControl = False Then
                            Rad.Enabled = False
                        End If

                        If m_Headcol(i)("FGroupBoxName") <> "" Then
                            Me.Controls(m_Headcol(i)("FGroupBoxName")).Controls.Add(Rad)
                        Else
                            Me.Controls.Add(Rad)
                        End If

                    ' Image columns use a bordered PictureBox; its Text is set from HeadText, and
                    ' clicks, double clicks and mouse presses go to the PictureBoxHead_* handlers.
                    Case PelbeNorEnum.ColumnType.ImageBox '13ImageBox
                        Dim pbox As New PictureBox
                        pbox.Text = m_Headcol(i)("HeadText")
                        pbox.Name = m_Headcol(i)("MapName")
                        pbox.Visible = IIf(m_Headcol(i)("FVisibleEdit") = 1, True, False)

                        If m_bFormat Then
                            If m_Headcol(i)("CtlLeft") <> 0 Then
                                pbox.Location = New System.Drawing.Point(m_Headcol(i)("CtlLeft"), m_Headcol(i)("CtlTop"))
                                pbox.Size = New System.Drawing.Size(m_Headcol(i)("CtlWidth"), m_Headcol(i)("CtlHeight"))
                            Else
                                pbox.Location = New Point(LW, 0)
                            End If
                        Else
                            pbox.Left = X + LW
                            pbox.Width = CW
                            pbox.Top = CTop
                        End If

                        pbox.BorderStyle = BorderStyle.FixedSingle

                        If m_Headcol(i)("FReadOnly") And m_EditControl = False Then
                            pbox.Enabled = False
                        End If
                        If m_Headcol(i)("FGroupBoxName") <> "" Then
                            Me.Controls(m_Headcol(i)("FGroupBoxName")).Controls.Add(pbox)
                        Else
                            Me.Controls.Add(pbox)
                        End If

                        AddHandler pbox.Click, New EventHandler(AddressOf PictureBoxHead_Click)
                        AddHandler pbox.DoubleClick, AddressOf PictureBoxHead_DbClick
                        AddHandler pbox.MouseDown, AddressOf PictureBoxHead_MouseDown

                        ' The context menu is created once, on the first image column. Every later
                        ' picture box shares the same m_CMenu, with its four entries and its
                        ' single ItemClicked handler.
                        If m_CMenu Is Nothing Then
                            m_CMenu = New ContextMenuStrip
                            Me.AddContextMenu("打开", "Open")
                            Me.AddContextMenu("粘贴", "Past")
                            Me.AddContextMenu("删除", "Delete")
                            Me.AddContextMenu("另存为", "SaveAs")

                            AddHandler m_CMenu.ItemClicked, New ToolStripItemClickedEventHandler(AddressOf CMenu_ItemClicked)
                        End If
                        pbox.TabStop = False
                        pbox.ContextMenuStrip = m_CMenu


                        ' StretchImage scales any loaded picture to the box size, whether the size
                        ' comes from saved bounds or the grid width.
                        pbox.SizeMode = PictureBoxSizeMode.StretchImage

                    ' Buttons get no read-only handling, so they stay enabled; they are never tab
                    ' stops, and all of them share Button_Click.
                    Case PelbeNorEnum.ColumnType.bBtnBtn '12按钮
                        Dim btn As New Button
                        btn.Text = m_Headcol(i)("HeadText")
                        btn.Name = m_Headcol(i)("MapName")
                        btn.Visible = IIf(m_Headcol(i)("FVisibleEdit") = 1, True, False)

                        If m_bFormat Then
                            If m_Headcol(i)("CtlLeft") <> 0 Then
                                btn.Location = New System.Drawing.Point(m_Headcol(i)("CtlLeft"), m_Headcol(i)("CtlTop"))
                                btn.Size = New System.Drawing.Size(m_Headcol(i)("CtlWidth"), m_Headcol(i)("CtlHeight"))
                            Else
                                btn.Location = New Point(LW, 0)
                            End If
                        Else
                            btn.Left = X + LW
                            btn.Width = CW
                            btn.Top = CTop
                        End If
                        btn.TabStop = False


                        If m_Headcol(i)("FGroupBoxName") <> "" Then
                            Me.Controls(m_Headcol(i)("FGroupBoxName")).Controls.Add(btn)
                        Else
                            Me.Controls.Add(btn)
                        End If

                        AddHandler btn.Click, New EventHandler(AddressOf Button_Click)

                End Select

                ' Check box, button, radio button and group box columns get no separate label
                ' because they show their own caption. Every other column type, including ones
                ' matched by no case above, gets a label.
                Select Case CInt(m_Headcol(i)("ColType"))
                    Case PelbeNorEnum.ColumnType.CheckBox, PelbeNorEnum.ColumnType.bBtnBtn, PelbeNorEnum.ColumnType.RadioBox, PelbeNorEnum.ColumnType.FgoupBox '表头只有爱令可标题做为label
                    Case Else
                        'Label部分
                        Dim LaHead As New Label

                        ' A required column (FMustInput = 1) gets an asterisk after its caption.
                        If m_Headcol(i)("FMustInput") = 1 Then
                            LaHead.Text = m_Headcol(i)("HeadText") & "*"
                        Else
                            LaHead.Text = m_Headcol(i)("HeadText")
                        End If
                        '用自定义格式
                        If m_bFormat Then
                            ' Saved label bounds are used when LabelLeft <> 0, with AutoSize off
                            ' so that the saved size holds. Otherwise the label sits at (0,0) with
                            ' width LW.
                            If m_Headcol(i)("LabelLeft") <> 0 Then
                                LaHead.Location = New System.Drawing.Point(m_Headcol(i)("LabelLeft"), m_Headcol(i)("LabelTop"))
                                LaHead.AutoSize = False
                                LaHead.Size = New System.Drawing.Size(m_Headcol(i)("LabelWidth"), m_Headcol(i)("LabelHeight"))
                            Else
                                LaHead.Width = LW
                                LaHead.Location = New Point(0, 0)
                                LaHead.AutoSize = False
                            End If
                        Else
                            LaHead.Width = LW
                            LaHead.Left = X
                            ' In the grid layout, a caption longer than 5 characters gets height
                            ' 28 instead of 21, so it has room for a second line within the
                            ' 64-pixel width.
                            If m_Headcol(i)("HeadText").Length > 5 Then
                                LaHead.Top = CTop
                                LaHead.Height = 28
                            Else
                                LaHead.Top = CTop
                                LaHead.Height = 21
                            End If
                        End If

                        LaHead.Visible = IIf(m_Headcol(i)("FVisibleEdit") = 1, True, False)

                        If m_Headcol(i)("ColType") = PelbeNorEnum.ColumnType.HideTxt Then '隐藏Txt控件
                            LaHead.Visible = False
                        End If

                        ' The label's name is the column's MapName with a Label$ prefix, which
                        ' keeps it apart from the input control named MapName itself.
                        LaHead.Name = "Label$" & m_Headcol(i)("MapName")
                        ' In edit-control mode labels get a single border, matching the group box
                        ' paint handler attached in that mode.
                        If m_EditControl = True Then
                            LaHead.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
                        End If
                        If m_Headcol(i)("FGroupBoxName") <> "" Then
                            Me.Controls(m_Headcol(i)("FGroupBoxName")).Controls.Add(LaHead)
                        Else
                            Me.Controls.Add(LaHead)
                        End If

                        LaHead.Enabled = True
                        AddHandler LaHead.Click, New EventHandler(AddressOf LabelHead_Click)

                End Select
            Next

            '再设置序列号
            m_AutoNo = GetSystemProfile("AutoCreatBillNo")
            Exit Sub
        Catch ex As Exception
            ' The full exception text, stack trace included, is shown to the user. Controls
            ' created before the failure are not removed.
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
            Exit Sub
        Finally
            ' Reached on both the normal and the error exit, so the loading flag never stays set
            ' after the build.
            m_BillLoading = False
        End Try
    End Sub


End Class
