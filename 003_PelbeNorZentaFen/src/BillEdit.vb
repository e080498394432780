Imports Pelbenor.PingTai.BaseFunction
Imports Pelbenor.PingTai.PelbeNorEnum
Imports Pelbenor.PingTai.PubFunction
Imports CalsaVan.YinLianJieKou
Public Class BillEdit
    ''' <summary>
    ''' Host bill wrapper whose events drive every handler in this class. It is assigned only in
    ''' Init; because the field is declared WithEvents, that assignment is what hooks up the Handles
    ''' methods below.
    ''' </summary>
    WithEvents m_Trans As Pelbenor.PingTai.SyroDor.BaseTextDGEvent
    Dim WithEvents m_Timer As New Timer
    ''' <summary>
    ''' Both values are read from system items at form load. m_ZheSuan is the factor that turns a
    ''' sale amount into points (points = amount × m_ZheSuan). m_PelbenorXiaoFeiJiFenDuiJinE is the
    ''' divisor that turns the FHJFDH head value back into points. A divisor of 0 is treated
    ''' everywhere as "no conversion".
    ''' </summary>
    Dim m_ZheSuan As Double, m_PelbenorXiaoFeiJiFenDuiJinE As Double
    ''' <summary>
    ''' Stores of the current branch (g_BranchID). Row 0 supplies the price level and the stock
    ''' location written into every new grid row, so the entry paths need at least one row.
    ''' </summary>
    Dim m_DtStore As DataTable
    ''' <summary>
    ''' Command-key table read from SSMLYSB, ordered by FHNo. Each row's FHJianPan is matched
    ''' against what is typed in FHItemNo; the row's FID selects the action and FHGeShi gives the
    ''' input format.
    ''' </summary>
    Dim m_DtJianPan As DataTable
    ''' <summary>
    ''' Result of the last member lookup in FillData1096. It is kept even when no row matched.
    ''' ShouYin reads FHJifenXiaXian from it and ShowJiFenDuiHuan passes its table to the exchange
    ''' dialog.
    ''' </summary>
    Dim m_DsHuiYuan As DataSet
    ''' <summary>
    ''' Value returned by the exchange dialog's TextBox4 when that dialog is confirmed.
    ''' </summary>
    Dim m_JiFenDuiHuan As Integer
    ''' <summary>
    ''' System item FourtoThree. When it is 1, Cal1110 rounds the total to a whole number and moves
    ''' totals ending in 4 one step toward zero.
    ''' </summary>
    Dim m_FourtoThree As Integer
    ''' <summary>
    ''' Connection used for member queries, the member picker, the colour/size picker and the void
    ''' updates. It is chosen in AEvFormLoadEnd by login type and template.
    ''' </summary>
    Dim m_Connstring As String
    ''' <summary>
    ''' Per-row rate threshold from system item DiYuZheKouBuCanyuJiFen. Only rows whose FEDPZK is at
    ''' least this value add their amount to the points earned at save.
    ''' </summary>
    Dim m_JiFenZheKou As Double
    ''' <summary>
    ''' Name of the FZItem price column used when a store has no special price. It is picked from
    ''' the store's FHLevel at form load.
    ''' </summary>
    Dim m_FZ_SalePrice_FieldName As String
    ''' <summary>
    ''' Set by ShouYin from the payment dialog's TextBox8 before it triggers the save. Cal1095
    ''' subtracts it when recomputing FHJIFen for point cards.
    ''' </summary>
    Dim m_usedJiFen As Integer '已经消费使用的积分
    ''' <summary>
    ''' Must be called before the form raises events. Assigning the WithEvents field is what
    ''' attaches the handlers in this class.
    ''' </summary>
    Public Sub Init(ByVal o As Object)
        m_Trans = o
    End Sub
    ''' <summary>
    ''' Runs for every toolbar click. It only acts on the save button of templates 1095 and 1110,
    ''' where Cal1095 recomputes the member totals and may cancel the save through bCancel.
    ''' </summary>
    Private Sub m_Trans_AEvButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean) Handles m_Trans.AEvButtonClick
        If m_Trans.m_Bill.m_TempID = 1095 Or m_Trans.m_Bill.m_TempID = 1110 Then
            ' The name is lower-cased, so both the real toolbar button and the synthetic "Save"
            ' button built in ShouYin reach Cal1095.
            If e.ClickedItem.Name.ToString.ToLower = "save" Then '保存前合计
                Call Cal1095(bCancel)
            End If
        End If


    End Sub
    ''' <summary>
    ''' On template 1110, the grid's lookup for FEItemNo is cancelled. Items are then only added
    ''' through the FHItemNo box and FillDataToGrid1110, which also fill price, store and bundle
    ''' rows.
    ''' </summary>
    Private Sub m_Trans_AEvDGSelectItemBefore(ByVal Sender As Object, ByRef Ht As System.Collections.Hashtable, ByRef bCancel As Boolean) Handles m_Trans.AEvDGSelectItemBefore
        If m_Trans.m_Bill.m_TempID = 1110 Then
            If Ht("MapName") = "FEItemNo" Then
                bCancel = True

            End If

        End If

    End Sub
    Private Sub m_Trans_AEvDGTextDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean) Handles m_Trans.AEvDGTextDoubleClick

    End Sub

    ''' <summary>
    ''' Sets up the form once it has loaded. Templates 1095 and 1110 load rates, the store, price
    ''' level, command keys and the connection, then rebuild the layout as a cashier screen.
    ''' Template 1096 only picks its connection and preloads a member. Template 1110 additionally
    ''' enlarges the key fields and starts the timer.
    ''' </summary>
    Private Sub m_Trans_AEvFormLoadEnd() Handles m_Trans.AEvFormLoadEnd
        Try
            '初始查询数据
            If m_Trans.m_Bill.m_TempID = 1095 Or m_Trans.m_Bill.m_TempID = 1110 Then
                m_Trans.m_Bill.m_ShowSuccessMsg = False
                m_ZheSuan = Val(GetSysItem("PelbenorXiaoFeiJiFen", 0))
                m_PelbenorXiaoFeiJiFenDuiJinE = Val(GetSysItem("PelbenorXiaoFeiJiFenDuiJinE", 0))
                ' A bill that already has an FID keeps its card number fixed; only new bills may
                ' change the member.
                If m_Trans.m_Bill.m_FID > 0 Then
                    m_Trans.m_Bill.SetHeadCtlEnable("FHKaNO", False)
                End If
                m_DtStore = GetDataSet("select * from bsstore where FHBuMenID=" & g_BranchID, "DefaultTable").Tables(0)
                ' With no store for this branch, the item box is disabled and shows a prompt. This
                ' keeps the entry path, which reads m_DtStore.Rows(0), from being reached.
                If m_DtStore.Rows.Count = 0 Then
                    m_Trans.m_Bill.SetHeadCtlText("FHItemNo", "请先设置仓库再使用软件")
                    m_Trans.m_Bill.SetHeadCtlEnable("FHItemNo", False)
                Else
                    ' FHLevel picks the FZItem price column: A→FHSalePrice, B→FHSalePrice1,
                    ' C→FHSalePrice2, D→FHSalePrice3. Any other value falls back to FHSalePrice.
                    If m_DtStore.Rows(0)("FHLevel") = "A" Then
                        m_FZ_SalePrice_FieldName = "FHSalePrice"
                    ElseIf m_DtStore.Rows(0)("FHLevel") = "B" Then
                        m_FZ_SalePrice_FieldName = "FHSalePrice1"

                    ElseIf m_DtStore.Rows(0)("FHLevel") = "C" Then
                        m_FZ_SalePrice_FieldName = "FHSalePrice2"

                    ElseIf m_DtStore.Rows(0)("FHLevel") = "D" Then
                        m_FZ_SalePrice_FieldName = "FHSalePrice3"
                    Else
                        m_FZ_SalePrice_FieldName = "FHSalePrice"

                    End If
                End If
                m_DtJianPan = GetDataTable("select * from SSMLYSB order by FHNo", "DefaultTable")
                m_FourtoThree = GetSysItem("FourtoThree", 0)
                m_JiFenZheKou = GetSysItem("DiYuZheKouBuCanyuJiFen", 0)
                ''收银前台代码只能用第二个连接一，其余代码都用g_ConnString
                If g_LoginType = "ShouYinQianTai" Then
                    If g_Connectionstring.Length < 2 Then '取第二个收银购机连接
                        m_Connstring = g_ConnString
                    Else
                        m_Connstring = g_Connectionstring(1).Replace("35", 5)
                    End If
                Else
                    m_Connstring = g_ConnString

                End If
            End If
            '初始查询数据
            If m_Trans.m_Bill.m_TempID = 1095 Or m_Trans.m_Bill.m_TempID = 1110 Then
                ' A card number passed in through m_ParCol is loaded straight away, so a bill
                ' opened for a known member starts with that member's figures.
                If m_Trans.m_Bill.m_ParCol IsNot Nothing AndAlso m_Trans.m_Bill.m_ParCol.Contains("FHKaNo") Then
                    Call FillDataToBill(m_Trans.m_Bill.m_ParCol("FHKaNo"))
                End If
                m_Trans.m_Bill.TS.BackColor = Color.AliceBlue
                ' The toolbar is emptied and disabled and then holds only a text item listing the
                ' command keys, since commands are typed into FHItemNo rather than clicked.
                m_Trans.m_Bill.TS.Items.Clear()
                m_Trans.m_Bill.TS.Enabled = False
                Dim mstring = "回车执行命令 命令："
                ' At most the first 11 command rows (i = 0..10) fit in the toolbar text; the Count
                ' check keeps a shorter table from raising an error. ShowHelp lists all of them.
                For i = 0 To 10 '考虑占位符
                    If i < m_DtJianPan.Rows.Count Then
                        mstring = mstring & " " & m_DtJianPan.Rows(i)("FHJianPan") & m_DtJianPan.Rows(i)("FHName")

                    End If

                Next
                m_Trans.m_Bill.AddButton(mstring, "Help", PelbeNorStripButton.CommandButton, "", "", True)
                m_Trans.m_Bill.TS.Items("Help").DisplayStyle = ToolStripItemDisplayStyle.Text
                m_Trans.m_Bill.SplitContainer1.Top = 0

                m_Trans.m_Bill.SplitContainer1.Dock = DockStyle.Fill
                m_Trans.m_Bill.DataGridViewSumRow.Visible = False
                m_Trans.m_Bill.DG.Dock = DockStyle.Fill
                m_Trans.m_Bill.GB.BackColor = Color.AliceBlue
                m_Trans.m_Bill.BackColor = Color.AliceBlue
                m_Trans.m_Bill.DG.BackgroundColor = Color.AliceBlue
                m_Trans.m_Bill.ResumeLayout()
                ' Focus goes to the item box so the first scan or command can be typed at once.
                m_Trans.m_Bill.GB.Controls("FHItemNo").Focus()

            End If
            ' Template 1096 always uses the default connection, regardless of login type.
            If m_Trans.m_Bill.m_TempID = 1096 Then
                m_Connstring = g_ConnString
                If m_Trans.m_Bill.m_FID > 0 Then
                    m_Trans.m_Bill.SetHeadCtlEnable("FHKaNO", False)
                End If
                If m_Trans.m_Bill.m_ParCol IsNot Nothing AndAlso m_Trans.m_Bill.m_ParCol.Contains("FHKaNo") Then
                    Call FillData1096(m_Trans.m_Bill.m_ParCol("FHKaNo"))
                End If

            End If
            If m_Trans.m_Bill.m_TempID = 1110 Then
                m_Trans.m_Bill.GB.Controls("FHItemNo").Font = New System.Drawing.Font("宋体", 15, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
                m_Trans.m_Bill.GB.Controls("FHZhaoLing").Font = New System.Drawing.Font("宋体", 15, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
                m_Trans.m_Bill.GB.Controls("FHJiaoLai").Font = New System.Drawing.Font("宋体", 15, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
                m_Trans.m_Bill.GB.Controls("FHHeji").Font = New System.Drawing.Font("宋体", 15, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
                ' Full-row selection matches the Up/Down key handling, which moves the selection
                ' one row at a time.
                m_Trans.m_Bill.DG.SelectionMode = DataGridViewSelectionMode.FullRowSelect
                m_Timer.Interval = 2000
                m_Timer.Start()
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    Private Sub m_Trans_AEvheadTextboxDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean) Handles m_Trans.AEvheadTextboxDoubleClick


        Try

        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try

    End Sub

    ''' <summary>
    ''' Command line of template 1110. Enter on FHItemNo either finishes the sale, runs a command
    ''' from m_DtJianPan, or adds an item. Up and Down move the grid selection. Commands are typed
    ''' as "key" or "key*argument"; after a command the box is cleared for the next input.
    ''' </summary>
    Private Sub m_Trans_AEvHeadTextboxKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs, ByRef bCancel As Boolean) Handles m_Trans.AEvHeadTextboxKeyDown
        Try
            If m_Trans.m_Bill.m_TempID = 1110 Then
                If sender.name = "FHItemNo" Then
                    If e.KeyCode = Keys.Enter Then
                        Dim FText As String
                        bCancel = True
                        FText = sender.text.ToString.Trim
                        ' An empty Enter finishes the sale, but only when row 0 holds an item, so
                        ' an empty bill never opens the payment dialog.
                        If FText.Trim = "" AndAlso m_Trans.m_Bill.DG.GetGridCellValue(0, "FEItemNo") <> "" Then '第一行必须鞋子名称不为空，第二行为空时，则直接弹出收银。
                            Call ShouYin()
                            Exit Sub
                        End If



                        Dim FJianPanNo As String
                        ' Only the text before "*" is the command key. For "K*3" the key is "K"
                        ' and the whole text "K*3" is passed on to handlers that read the part
                        ' after "*". Text without "*" is matched as a whole.
                        If FText.IndexOf("*") <> -1 Then
                            FJianPanNo = FText.Substring(0, FText.IndexOf("*"))
                        Else
                            FJianPanNo = FText
                        End If
                        Dim i As Integer, IsFind As Boolean
                        '输入功能键
                        Dim FHFormat As String, FCommandID As Integer
                        ' The first table row whose FHJianPan equals the key wins. If none
                        ' matches, IsFind stays False and the text is treated as an item code
                        ' further down.
                        For i = 0 To m_DtJianPan.Rows.Count - 1
                            If m_DtJianPan.Rows(i)("FHJianPan") = FJianPanNo Then
                                FCommandID = m_DtJianPan.Rows(i)("FID")
                                FHFormat = m_DtJianPan.Rows(i)("FHGeShi")
                                IsFind = True
                                Exit For
                            End If
                        Next
                        If IsFind Then
                            If FCommandID = 2 Then
                                Call ShowHelp()
                                sender.text = ""
                                Exit Sub
                            ElseIf FCommandID = 3 Then
                                Call EditQty(FText)
                                sender.text = ""
                                Exit Sub
                            ElseIf FCommandID = 4 Then
                                Call EditPrice(FText)
                                sender.text = ""
                                Exit Sub
                            ElseIf FCommandID = 5 Then
                                Call EditZheKou(FText)
                                sender.text = ""
                                Exit Sub
                            ElseIf FCommandID = 6 Then
                                Call DeleteRows()
                                sender.text = ""
                                Exit Sub
                            ElseIf FCommandID = 7 Then
                                ' Clearing all rows and re-totalling sets FHHeji back to 0 less
                                ' any FHQTZK.
                                m_Trans.m_Bill.DG.Rows.Clear()
                                Call Cal1110()

                                sender.text = ""
                                Exit Sub
                            ElseIf FCommandID = 8 Then

                                ' The raw text is passed on: without "*" SelectHuiYuan opens the
                                ' member picker, and with "*" the part after it is used as the
                                ' card number.
                                Call SelectHuiYuan(sender.text)
                                sender.text = ""
                                Exit Sub
                            ElseIf FCommandID = 9 Then
                                Call PrintFile(True)

                                sender.text = ""
                                Exit Sub
                            ElseIf FCommandID = 10 Then
                                Call EditYeWuYuan(sender.text)
                                sender.text = ""
                                Exit Sub
                            ElseIf FCommandID = 20 Then
                                Call Edit_FHQTZK(sender.text)
                                sender.text = ""
                                Exit Sub
                            ElseIf FCommandID = 26 Then
                                Call PrintFile(False)
                                sender.text = ""
                                Exit Sub
                            ElseIf FCommandID = 29 Then
                                Call ShowColorSize()
                                sender.text = ""
                                Exit Sub
                            ElseIf FCommandID = 30 Then

                                Call ShowJiFenDuiHuan()
                                sender.text = ""
                                Exit Sub
                            ElseIf FCommandID = 31 Then '改顾问
                                Call Edit_FHGWJ(sender.text)
                                sender.text = ""
                                Exit Sub
                            ElseIf FCommandID = 32 Then '查询销售
                                Call ShowHistry()
                                sender.text = ""
                                Exit Sub
                            ElseIf FCommandID = 33 Then
                                ' Unlike the other commands, the box is cleared before anything
                                ' else here. The command starts WinAppMain.exe from the startup
                                ' folder with an autologin argument string that ends in the
                                ' matched row's FHGeShi. With Wait set to False, Shell returns
                                ' without waiting for it.
                                sender.text = ""
                                Dim autoPwd = ExecReturnName("select * from bsuser where fid=" & g_UserFID, "FPWD")
                                Dim strCmd As String = "autologin;user=" & GetUserID() & ";pwd=" & autoPwd & ";" & FHFormat

                                Shell(Application.StartupPath & "\WinAppMain.exe " & strCmd, AppWinStyle.NormalFocus, False, -1)
                                Exit Sub
                            ElseIf FCommandID = 34 Then '赠品
                                Call ZengPin(sender.text, "赠品")
                                sender.text = ""
                                Exit Sub
                            ElseIf FCommandID = 35 Then '查看小票
                                ' Loads an existing bill by the number after "*", restricted to
                                ' this branch by appending to the bill's own m_SQL. If nothing
                                ' matches, the current bill stays as it is, though the item box is
                                ' still re-enabled.
                                Dim strs As Integer = FText.IndexOf("*")
                                Dim s As String = FText.Substring(strs + 1)
                                Dim FFHYLSH As String = " and a.fno='" & Replace(s, "'", "''") & "' and a.FHBranchID=" & g_BranchID
                                Dim dds As DataSet = GetDataSet(m_Trans.m_Bill.m_SQL & FFHYLSH, "DefaultTable")

                                If dds.Tables(0).Rows.Count > 0 Then

                                    m_Trans.m_Bill.FillData(dds)
                                    m_Trans.m_Bill.m_IsNewRecord = False
                                    m_Trans.m_Bill.m_FID = dds.Tables(0).Rows(0)("FID")

                                End If
                                m_Trans.m_Bill.SetHeadCtlEnable("FHItemNo", True)
                                sender.text = ""
                                Exit Sub
                            ElseIf FCommandID = 36 Then '作废
                                Call ZuoFei()
                                sender.text = ""
                                Exit Sub
                            ElseIf FCommandID = 37 Then '复制
                                m_Trans.m_Bill.CopyBill()
                                sender.text = ""
                                Exit Sub
                            ElseIf FCommandID = 38 Then '新增
                                m_Trans.m_Bill.AddNew()
                                sender.text = ""
                                Exit Sub
                            ElseIf FCommandID = 39 Then '不参与积分
                                Call BuCanYuJiFen()
                                sender.text = ""
                                Exit Sub
                            ElseIf FCommandID = 40 Then '退单
                                ' Return: the original bill is looked up the same way as for
                                ' command 35. Bills with FHZuoFei_FHZuoFeiID 57 are refused, as
                                ' are numbers that are not found, before anything is loaded.
                                Dim strs As Integer = FText.IndexOf("*")
                                Dim s As String = FText.Substring(strs + 1)
                                Dim FFHYLSH As String = " and a.fno='" & Replace(s, "'", "''") & "' and a.FHBranchID=" & g_BranchID
                                Dim dds As DataSet = GetDataSet(m_Trans.m_Bill.m_SQL & FFHYLSH, "DefaultTable")

                                If dds.Tables(0).Rows.Count > 0 Then
                                    If dds.Tables(0).Rows(0)("FHZuoFei_FHZuoFeiID") = 57 Then
                                        ShowMsgBox("此单已经作废，不能处理", MsgBoxStyle.OkOnly)
                                        Exit Sub
                                    End If
                                    m_Trans.m_Bill.FillData(dds)
                                    m_Trans.m_Bill.m_IsNewRecord = False
                                    m_Trans.m_Bill.m_FID = dds.Tables(0).Rows(0)("FID")
                                Else
                                    ShowMsgBox("查无此单,请重新输入单号", MsgBoxStyle.OkOnly)
                                    Exit Sub
                                End If

                                ' FHYLSH records the original number. CopyBill then turns the
                                ' loaded bill into a new one, and TuiDan negates its quantities,
                                ' amounts and FHQTZK, so saving it writes the return.
                                m_Trans.m_Bill.SetHeadCtlEnable("FHItemNo", True)
                                m_Trans.m_Bill.SetHeadCtlText("FHYLSH", dds.Tables(0).Rows(0)("FNo"))
                                m_Trans.m_Bill.CopyBill()
                                Call TuiDan()
                                ' The card's points and balance now, as leaving the card box fills them: the save adds to them.
                                Call FillDataToBill(m_Trans.m_Bill.GetHeadText("FHKaNO"))
                                sender.text = ""
                                Exit Sub
                            End If
                        End If
                        ' Not a command key, so the whole entered text is looked up as an item
                        ' number or barcode.
                        If IsFind = False Then
                            Call FillDataToGrid1110(sender.text)

                        End If

                    End If
                    '向上移动行
                    If e.KeyCode = Keys.Up Then
                        ' Moves selection and the current cell up one row, doing nothing on row 0.
                        If m_Trans.m_Bill.DG.CurrentCell.RowIndex > 0 Then
                            m_Trans.m_Bill.DG.Rows(m_Trans.m_Bill.DG.CurrentCell.RowIndex).Selected = False
                            m_Trans.m_Bill.DG.Rows(m_Trans.m_Bill.DG.CurrentCell.RowIndex - 1).Selected = True
                            m_Trans.m_Bill.DG.CurrentCell = m_Trans.m_Bill.DG.Rows(m_Trans.m_Bill.DG.CurrentCell.RowIndex - 1).Cells(0)
                        End If
                    End If
                    '向下移动行
                    If e.KeyCode = Keys.Down Then
                        ' RowIndex must be below RowCount − 2 so the cursor never lands on the
                        ' trailing blank row. With 3 filled rows RowCount is 4, so moving down
                        ' works from rows 0 and 1 and stops at row 2.
                        If m_Trans.m_Bill.DG.CurrentCell.RowIndex < m_Trans.m_Bill.DG.RowCount - 2 Then
                            m_Trans.m_Bill.DG.Rows(m_Trans.m_Bill.DG.CurrentCell.RowIndex).Selected = False
                            m_Trans.m_Bill.DG.Rows(m_Trans.m_Bill.DG.CurrentCell.RowIndex + 1).Selected = True
                            m_Trans.m_Bill.DG.CurrentCell = m_Trans.m_Bill.DG.Rows(m_Trans.m_Bill.DG.CurrentCell.RowIndex + 1).Cells(0)
                        End If

                    End If
                End If
            End If

        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub

    ''' <summary>
    ''' When the card field is left, member data is loaded. For 1095/1110 this only happens while
    ''' m_FID is 0, so a saved bill's snapshot fields are not overwritten. For 1096 it happens on
    ''' every leave.
    ''' </summary>
    Private Sub m_Trans_AEvHeadTextboxLeave(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean) Handles m_Trans.AEvHeadTextboxLeave
        If m_Trans.m_Bill.m_TempID = 1095 Or m_Trans.m_Bill.m_TempID = 1110 Then
            If sender.name = "FHKaNO" And m_Trans.m_Bill.m_FID = 0 Then
                FillDataToBill(sender.text.trim)
            End If
        End If

        If m_Trans.m_Bill.m_TempID = 1096 Then
            If sender.name = "FHKaNo" Then
                FillData1096(sender.text.trim)
            End If
        End If

    End Sub
    ''' <summary>
    ''' Before saving, template 1110 recomputes FHJIFen from the grid, and both 1110 and 1096 hand
    ''' extra SQL to the bill through m_SaveSqlAfter. That field is overwritten here each time, not
    ''' appended to.
    ''' </summary>
    Private Sub m_Trans_AEvSaveBefor(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean) Handles m_Trans.AEvSaveBefor
        Try
            If m_Trans.m_Bill.m_TempID = 1110 Then
                '计算消费得到的积分
                Dim FSaveSql As String = ""
                Dim i As Integer
                Dim FheTotalAmount As Double
                ' With m_ZheSuan at 0 no points are earned and FHJIFen is left as it was.
                If m_ZheSuan <> 0 Then
                    For i = 0 To m_Trans.m_Bill.DG.RowCount - 2
                        ' Rows run from 0 to RowCount − 2; the last grid row is the blank entry
                        ' row. A row counts only if its FEDPZK is at least m_JiFenZheKou: with
                        ' threshold 0.8, a row at 0.7 adds nothing.
                        If m_JiFenZheKou <= Val(m_Trans.m_Bill.DG.GetGridCellValue(i, "FEDPZK")) Then
                            FheTotalAmount += Val(m_Trans.m_Bill.DG.GetGridCellValue(i, "FEAmount"))
                        End If

                    Next
                    ' FHJIFen = FHSCJF + round(sum × m_ZheSuan) − round(FHJFDH / divisor).
                    ' Example: FHSCJF 100, counted amounts 250, factor 1 → 350. With FHJFDH 10 and
                    ' divisor 0.1 → 350 − 100 = 250. VB converts the string on the left back to a
                    ' number for the subtraction.
                    m_Trans.m_Bill.SetHeadCtlText("FHJIFen", (Val(m_Trans.m_Bill.GetHeadText("FHSCJF")) + RoundDec(FheTotalAmount * m_ZheSuan, 0)).ToString - If(m_PelbenorXiaoFeiJiFenDuiJinE = 0, 0, RoundDec(Val(m_Trans.m_Bill.GetHeadText("FHJFDH")) / m_PelbenorXiaoFeiJiFenDuiJinE, 0)))

                End If
                FSaveSql = ""
                ' Only for a new bill: other records of the same card whose fhstatus is still
                ' empty are marked checked by 'Admin'. The current FID is excluded.
                If m_Trans.m_Bill.m_IsNewRecord Then 'Administrator账号回传消费
                    FSaveSql &= vbCrLf & "update  PelbeNorXiaoFei set fhchecker1='Admin',fhstatus='已审核' where fhstatus='' and  FHKaNOID=" & Val(m_Trans.m_Bill.GetHeadText("FHKaNO_FHKaNOID")) & " and fid<>" & m_Trans.m_Bill.m_FID
                End If
                m_Trans.m_Bill.m_SaveSqlAfter = FSaveSql
            End If
            If m_Trans.m_Bill.m_TempID = 1096 Then
                '同步更新会员积分

                Dim SQL As String = ""
                ' Template 1096 writes FHHeji straight into the member's FHJIFen. Cal1110 must
                ' have run first so FHHeji holds the current total.
                SQL = "update PelbeNorHuiYuan set FHJIFen=" & Val(m_Trans.m_Bill.GetHeadText("FHHeji")) & " where fid=" & Val(m_Trans.m_Bill.GetHeadText("FHKaNO_FHKaNOID"))
                If m_Trans.m_Bill.m_IsNewRecord Then 'Administrator账号回传兑换( 
                    SQL &= vbCrLf & "update  PelbeNorDuiHuan set fhchecker1='Admin',fhstatus='已审核' where fhstatus='' and  FHKaNOID=" & Val(m_Trans.m_Bill.GetHeadText("FHKaNO_FHKaNOID")) & " and fid<>" & m_Trans.m_Bill.m_FID
                End If
                m_Trans.m_Bill.m_SaveSqlAfter = SQL

            End If

        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try

    End Sub
    ''' <summary>
    ''' Recomputes FHHeji from the grid. It sums FEAmount, applies the member rate FHZheKou (0 means
    ''' no rate), subtracts the extra amount FHQTZK, and applies the FourtoThree rounding when
    ''' enabled. Every edit that changes amounts calls this last.
    ''' </summary>
    Private Sub Cal1110()
        Dim FHeji As Double
        FHeji = Val(m_Trans.m_Bill.DG.SumOneColumnData("FEAmount"))
        ' Example: amounts 200, FHZheKou 0.9, FHQTZK 5 → 200 × 0.9 − 5 = 175. With FHZheKou 0 the
        ' result is 200 − 5 = 195.
        If m_Trans.m_Bill.GetHeadText("FHZheKou") = 0 Then
            FHeji -= Val(m_Trans.m_Bill.GetHeadText("FHQTZK"))
        Else
            FHeji = FHeji * m_Trans.m_Bill.GetHeadText("FHZheKou") - Val(m_Trans.m_Bill.GetHeadText("FHQTZK"))
        End If
        ' Example: 123.6 rounds to 124, which ends in "4", so the total becomes 123 and FHMoLing
        ' is "1". −124 becomes −123. Any other last digit leaves the total and clears FHMoLing.
        ' The test relies on the rounded value's string form having no decimals.
        If m_FourtoThree = 1 Then
            FHeji = RoundDec(FHeji, 0)
            If FHeji.ToString.Substring(FHeji.ToString.Length - 1) = "4" Then '四含三入
                If FHeji < 0 Then
                    FHeji += 1
                Else
                    FHeji -= 1
                End If

                m_Trans.m_Bill.SetHeadCtlText("FHMoLing", "1") '抹零
            Else
                m_Trans.m_Bill.SetHeadCtlText("FHMoLing", "") '抹零
            End If
        End If

        m_Trans.m_Bill.SetHeadCtlText("FHHeji", RoundDec(FHeji, 2).ToString)
    End Sub
    ''' <summary>
    ''' Called from the save click. Starting from the FHSC* snapshots stored at member load, it sets
    ''' the new points (point card), the new balance (stored-value card, cancelling on overdraft),
    ''' the visit count and the accumulated amount. Recomputing from the snapshots means saving
    ''' twice does not add twice.
    ''' </summary>
    Private Sub Cal1095(ByRef bCancel As Boolean)
        Try
            '更新会员消费次数，累计消费，积分
            If m_Trans.m_Bill.GetHeadText("FHKaNO_FHKaType") = "积分卡" Then
                '更新消费次数，累计消费金额，分 （剩余积分-已经用的积分）+消费获得的积分
                m_Trans.m_Bill.SetHeadCtlText("FHJIFen", (Val(m_Trans.m_Bill.GetHeadText("FHSCJF")) - m_usedJiFen + RoundNo45(Val(m_Trans.m_Bill.GetHeadText("FHHeji")) * m_ZheSuan, 0)).ToString)

            End If

            ' Example: FHSCYue 100 and FHHeji 120 give FHYue −20, so bCancel is set and the save
            ' stops. Spending exactly the balance leaves 0 and is allowed.
            If m_Trans.m_Bill.GetHeadText("FHKaNO_FHKaType") = "储值卡" Then
                m_Trans.m_Bill.SetHeadCtlText("FHYue", (Val(m_Trans.m_Bill.GetHeadText("FHSCYue")) - Val(m_Trans.m_Bill.GetHeadText("FHHeji"))).ToString)
                If Val(m_Trans.m_Bill.GetHeadText("FHYue")) < 0 Then
                    bCancel = True
                    ShowMsgBox("余额不足，不能保存", MsgBoxStyle.OkOnly)
                End If
            End If
            ' The count is the snapshot plus 1, and the accumulated amount is the snapshot plus
            ' FHHeji × FHZheKou.
            m_Trans.m_Bill.SetHeadCtlText("FHLeiJICiShu", (Val(m_Trans.m_Bill.GetHeadText("FHSCCS")) + 1).ToString)
            m_Trans.m_Bill.SetHeadCtlText("FHLeiJiAmount", (Val(m_Trans.m_Bill.GetHeadText("FHSCLJXF")) + Val(m_Trans.m_Bill.GetHeadText("FHHeji")) * Val(m_Trans.m_Bill.GetHeadText("FHZheKou"))).ToString)

        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try

    End Sub
    ''' <summary>
    ''' Loads a member by exact card number over m_Connstring and writes both the display fields and
    ''' the FHSC* snapshot fields that Cal1095 and the 1110 points formula start from.
    ''' </summary>
    Private Sub FillDataToBill(ByVal FNO As String)
        Try
            Dim SQL As String
            SQL = "select top 10000 1 FInDb,t1.FNo FHKaJiBie,t2.FNo FHKaType,t3.FNo FHSex,a.FNo FNo,a.FHName FHName,t2.FName FHKaType_FName,t1.FHName FHKaJiBie_FHJieBieName,a.FHJIFen FHJIFen,t3.FName FHSex_FName,a.FHBirDate FHBirDate,a.FHzhiYe FHzhiYe,a.FHMobi FHMobi,a.FHPh FHPh,a.FHEmail FHEmail,a.FHKeyNO FHKeyNO,a.FHLianxi FHLianxi,a.FHDate FHDate,a.FHRemark FHRemark,a.FHYue FHYue,a.FHKaNo FHKaNo,a.FHLeiJiAmount FHLeiJiAmount,a.FHXiaoFeiTimes FHXiaoFeiTimes,a.FID FID,a.FBiller FBiller,a.FParentID FParentID,a.FHKaTypeID FHKaType_FHKaTypeID,a.FHKaJiBieID FHKaJiBie_FHKaJiBieID,a.FHSexID FHSex_FHSexID,t1.FHZheKouLv"
            SQL &= vbCrLf & "from PelbeNorHuiYuan a "
            SQL &= vbCrLf & "left join HuiYuanJiBie t1 on a.FHKaJiBieID=t1.FID"
            SQL &= vbCrLf & "left join BsSubmessage t2 on a.FHKaTypeID=t2.FID"
            SQL &= vbCrLf & "left join BsSubmessage t3 on a.FHSexID=t3.FID WHERE 1=1 "
            SQL &= vbCrLf & "and a.FHKaNo='" & Replace(FNO, "'", "''") & "' order by a.fno"
            Dim Ds As DataSet = GetDataSet(SQL, m_Connstring)

            ' Only row 0 is used; "order by a.fno" makes the choice repeatable when a card number
            ' appears more than once.
            If Ds.Tables(0).Rows.Count <> 0 Then

                m_Trans.m_Bill.SetHeadCtlText("FHLeiJICiShu", GetDsValue(Ds, 0, "FHXiaoFeiTimes"))
                m_Trans.m_Bill.SetHeadCtlText("FHKaHao", GetDsValue(Ds, 0, "FHKaNo"))
                m_Trans.m_Bill.SetHeadCtlText("FHKaJieBie", GetDsValue(Ds, 0, "FHKaJiBie_FHJieBieName"))
                m_Trans.m_Bill.SetHeadCtlText("FHLeiJiAmount", RoundDec(Val(GetDsValue(Ds, 0, "FHLeiJiAmount")), 2))
                m_Trans.m_Bill.SetHeadCtlText("FHJIFen", RoundDec(Val(GetDsValue(Ds, 0, "FHJIFen")), 0))
                m_Trans.m_Bill.SetHeadCtlText("FHSCCS", GetDsValue(Ds, 0, "FHXiaoFeiTimes"))
                m_Trans.m_Bill.SetHeadCtlText("FHSCJF", GetDsValue(Ds, 0, "FHJIFen"))
                m_Trans.m_Bill.SetHeadCtlText("FHSCLJXF", GetDsValue(Ds, 0, "FHLeiJiAmount"))
                m_Trans.m_Bill.SetHeadCtlText("FHSCYue", GetDsValue(Ds, 0, "FHYue"))
                m_Trans.m_Bill.SetHeadCtlText("FHYue", RoundDec(Val(GetDsValue(Ds, 0, "FHYue")), 2))

                m_Trans.m_Bill.SetHeadCtlText("FHKaNO", GetDsValue(Ds, 0, "FNo"))
                m_Trans.m_Bill.SetHeadCtlText("FHKaNO_FHName", GetDsValue(Ds, 0, "FHName"))
                m_Trans.m_Bill.SetHeadCtlText("FHKaNO_FHKaType", GetDsValue(Ds, 0, "FHKaType_FName"))
                m_Trans.m_Bill.SetHeadCtlText("FHKaNO_FHKaNOID", GetDsValue(Ds, 0, "FID"))
                m_Trans.m_Bill.SetHeadCtlText("FHZheKou", RoundDec(Val(GetDsValue(Ds, 0, "FHZheKouLv")), 2))

            Else
                m_Trans.m_Bill.SetHeadCtlText("FHLeiJICiShu", "")
                m_Trans.m_Bill.SetHeadCtlText("FHKaHao", "")
                m_Trans.m_Bill.SetHeadCtlText("FHKaJieBie", "")
                m_Trans.m_Bill.SetHeadCtlText("FHLeiJiAmount", "")
                m_Trans.m_Bill.SetHeadCtlText("FHLeiJICiShu", "")
                m_Trans.m_Bill.SetHeadCtlText("FHSCCS", "")
                m_Trans.m_Bill.SetHeadCtlText("FHSCJF", "")
                m_Trans.m_Bill.SetHeadCtlText("FHSCLJXF", "")
                m_Trans.m_Bill.SetHeadCtlText("FHSCYue", "")
                m_Trans.m_Bill.SetHeadCtlText("FHYue", "")
                ' An unknown card clears the figures and sets the rate to 1, so Cal1110 multiplies
                ' by 1 instead of applying a stale member rate.
                m_Trans.m_Bill.SetHeadCtlText("FHZheKou", "1")

            End If

        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try


    End Sub
    ''' <summary>
    ''' Member lookup for template 1096 and for the cashier's member command. It keeps the result in
    ''' m_DsHuiYuan, fills or clears the head fields, then calls Cal1110 so FHHeji reflects the new
    ''' FHZheKou. FHJifenXiaXian defaults to 0 through isnull, which ShouYin relies on.
    ''' </summary>
    Private Sub FillData1096(ByVal FHKaNo As String)
        Try
            Dim SQL As String
            SQL = "select  1 FInDb,t1.FNo FHKaJiBie,t2.FNo FHKaType,t3.FNo FHSex,a.FNo FNo,a.FHName FHName,t2.FName FHKaType_FName,t1.FHZheKouLv,t1.FHName FHKaJiBie_FHJieBieName,a.FHJIFen FHJIFen,t3.FName FHSex_FName,a.FHBirDate FHBirDate,a.FHzhiYe FHzhiYe,a.FHMobi FHMobi,a.FHPh FHPh,a.FHEmail FHEmail,a.FHKeyNO FHKeyNO,a.FHLianxi FHLianxi,a.FHDate FHDate,a.FHRemark FHRemark,a.FHYue FHYue,a.FHKaNo FHKaNo,a.FHLeiJiAmount FHLeiJiAmount,a.FHXiaoFeiTimes FHXiaoFeiTimes,a.FID FID,a.FBiller FBiller,a.FParentID FParentID,a.FHKaTypeID FHKaType_FHKaTypeID,a.FHKaJiBieID FHKaJiBie_FHKaJiBieID,a.FHSexID FHSex_FHSexID,isnull(t1.FHJifenXiaXian,0) FHJifenXiaXian"
            SQL &= vbCrLf & "from PelbeNorHuiYuan a "
            SQL &= vbCrLf & "left join HuiYuanJiBie t1 on a.FHKaJiBieID=t1.FID"
            SQL &= vbCrLf & "left join BsSubmessage t2 on a.FHKaTypeID=t2.FID"
            SQL &= vbCrLf & "left join BsSubmessage t3 on a.FHSexID=t3.FID WHERE 1=1 "
            SQL &= vbCrLf & "and a.FHKaNo='" & Replace(FHKaNo.Trim, "'", "''") & "' order by a.fno"
            Dim Ds As DataSet = GetDataSet(SQL, m_Connstring, "HuiYuan")
            m_DsHuiYuan = Ds
            ' The dataset is stored even when empty. ShouYin checks the row count before reading
            ' from it.
            If Ds.Tables(0).Rows.Count = 0 Then
                m_Trans.m_Bill.SetHeadCtlText("FHKaHao", "")
                m_Trans.m_Bill.SetHeadCtlText("FHYue", "")
                m_Trans.m_Bill.SetHeadCtlText("FHJIFen", "")
                m_Trans.m_Bill.SetHeadCtlText("FHSCJF", "")
                m_Trans.m_Bill.SetHeadCtlText("FHSCYue", "")
                m_Trans.m_Bill.SetHeadCtlText("FHName", "")
                m_Trans.m_Bill.SetHeadCtlText("FHKaType", "")
                m_Trans.m_Bill.SetHeadCtlText("FHKaJieBie", "")
                m_Trans.m_Bill.SetHeadCtlText("FHZheKou", "")
                m_Trans.m_Bill.SetHeadCtlText("FHKaNO", "")
                m_Trans.m_Bill.SetHeadCtlText("FHKaNO_FHName", "")
                m_Trans.m_Bill.SetHeadCtlText("FHKaNO_FHKaNOID", "")
                m_Trans.m_Bill.SetHeadCtlText("FHKaNO_FHHYSJ", "")
                m_Trans.m_Bill.SetHeadCtlText("FHKaNO_FHHYDZ", "")
            Else
                m_Trans.m_Bill.SetHeadCtlText("FHKaHao", Ds.Tables(0).Rows(0)("FHKaNo"))
                m_Trans.m_Bill.SetHeadCtlText("FHYue", RoundDec(Ds.Tables(0).Rows(0)("FHYue"), 2))
                ' FHJIFen and the FHSCJF snapshot start equal; later calculations change FHJIFen
                ' and leave FHSCJF as the starting value.
                m_Trans.m_Bill.SetHeadCtlText("FHJIFen", RoundDec(Ds.Tables(0).Rows(0)("FHJIFen"), 2).ToString)
                m_Trans.m_Bill.SetHeadCtlText("FHSCJF", RoundDec(Ds.Tables(0).Rows(0)("FHJIFen"), 2).ToString)
                m_Trans.m_Bill.SetHeadCtlText("FHSCYue", RoundDec(Ds.Tables(0).Rows(0)("FHYue"), 2).ToString)
                m_Trans.m_Bill.SetHeadCtlText("FHName", Ds.Tables(0).Rows(0)("FHName"))
                m_Trans.m_Bill.SetHeadCtlText("FHKaType", GetDsValue(Ds, 0, "FHKaType_FName"))
                m_Trans.m_Bill.SetHeadCtlText("FHKaJieBie", GetDsValue(Ds, 0, "FHKaJiBie_FHJieBieName"))
                m_Trans.m_Bill.SetHeadCtlText("FHZheKou", Val(GetDsValue(Ds, 0, "FHZheKouLv")))
                m_Trans.m_Bill.SetHeadCtlText("FHKaNO", GetDsValue(Ds, 0, "FNo"))
                m_Trans.m_Bill.SetHeadCtlText("FHKaNO_FHName", GetDsValue(Ds, 0, "FHName"))
                m_Trans.m_Bill.SetHeadCtlText("FHKaNO_FHKaNOID", GetDsValue(Ds, 0, "FID"))
                m_Trans.m_Bill.SetHeadCtlText("FHKaNO_FHHYSJ", GetDsValue(Ds, 0, "FHMobi"))
                m_Trans.m_Bill.SetHeadCtlText("FHKaNO_FHHYDZ", GetDsValue(Ds, 0, "FHLianxi"))

            End If
            Call Cal1110()
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try

    End Sub
    ''' <summary>
    ''' Adds one scanned or typed code to the grid. It tries three lookups in order: bsitem by
    ''' number (type "1"), the SSAutoNoFZ barcode table giving an FZItem with colour and size (type
    ''' "2"), and FZItem by number (type "2", no colour or size). The first match adds a row,
    ''' expands any active bundle, re-totals and moves the cursor. Unknown codes add nothing.
    ''' </summary>
    Private Sub FillDataToGrid1110(ByVal FText As String)
        Dim i As Integer
        Try
            FText = FText.Trim
            If FText = "" Then
                Exit Sub
            End If
            Dim SQL As String
            Dim FEntryIndex As Integer
            Dim DsGoods As DataSet, FSalePrice As Double
            SQL = "select * from bsitem where fno='" & Replace(FText, "'", "''") & "'"
            DsGoods = GetDataSet(SQL, "DefaultTable")
            If DsGoods.Tables(0).Rows.Count > 0 Then
                m_Trans.m_Bill.SetHeadCtlText("FHItemNo", "")
                m_Trans.m_Bill.DG.AddNewRowAtLast()
                ' After AddNewRowAtLast the filled row is RowCount − 2, because the last row is
                ' the blank entry row.
                FEntryIndex = m_Trans.m_Bill.DG.RowCount - 2
                m_Trans.m_Bill.DG.SetGridCellText(FEntryIndex, "FEItemNo", DsGoods.Tables(0).Rows(0)("FNo"))
                m_Trans.m_Bill.DG.SetGridCellText(FEntryIndex, "FEItemNo_FEItemNoID", DsGoods.Tables(0).Rows(0)("FID"))
                m_Trans.m_Bill.DG.SetGridCellText(FEntryIndex, "FEItemNo_FEItenName", DsGoods.Tables(0).Rows(0)("FHName"))
                m_Trans.m_Bill.DG.SetGridCellText(FEntryIndex, "FEItemNo_FEPrice", DsGoods.Tables(0).Rows(0)("FHDanJia"))
                ' The row amount is price × the item's own FHZheKou, and that rate is kept in
                ' FEDPZK. EditQty, EditPrice and EditZheKou reuse it when they recompute the
                ' amount.
                m_Trans.m_Bill.DG.SetGridCellText(FEntryIndex, "FEAmount", DsGoods.Tables(0).Rows(0)("FHDanJia") * DsGoods.Tables(0).Rows(0)("FHZheKou"))
                m_Trans.m_Bill.DG.SetGridCellText(FEntryIndex, "FEQty", "1")
                m_Trans.m_Bill.DG.SetGridCellText(FEntryIndex, "FEStNo", m_DtStore.Rows(0)("FNo"))
                m_Trans.m_Bill.DG.SetGridCellText(FEntryIndex, "FEStNo_FECKMC", m_DtStore.Rows(0)("FHName"))
                m_Trans.m_Bill.DG.SetGridCellText(FEntryIndex, "FEStNo_FEStNoID", m_DtStore.Rows(0)("FID"))
                m_Trans.m_Bill.DG.SetGridCellText(FEntryIndex, "FEItemType", "1") '货品
                m_Trans.m_Bill.DG.SetGridCellText(FEntryIndex, "FEDPZK", DsGoods.Tables(0).Rows(0)("FHZheKou").ToString)

                '搜索捆包
                Dim sql2 As String = "select  1 FInDb,t1.FNo FHItemNo,t2.FNo FHBranch,t3.FNo FHStatus,a.FNo FNo,t1.FHName FHItemNo_FHName,a.FHPrice FHPrice,a.FHRemark FHRemark,a.FHChecker1 FHChecker1,t3.FName FHStatus_FName,a.FHYXQQ FHYXQQ,a.FHZ FHZ,a.FID FID,a.FBiller FBiller,a.FParentID FParentID,t2.FID FHBranch_FHBranchID,t2.FName FHBranch_FHBranchName,a.FHItemNoID FHItemNo_FHItemNoID,a.FHStatusID FHStatus_FHStatusID,t4.FNo FEItemNo,t4.FHMoudle FEItemNo_FHMoudle,t4.FHName FEItemNo_FHName,t4.FHUnit FEItemNo_FHUnit,b.FECodePrice FECodePrice,b.FEPrice FEPrice,b.FEQty FEQty,b.FEAmount FEAmount,b.FEID FEID,b.FEIndex FEIndex,b.FEItemNoID FEItemNo_FEItemNoID,t1.FHZheKou"
                sql2 &= vbCrLf & " from SSSPKB a inner join SSSPKBEntry b  on a.fid=b.feid "
                sql2 &= vbCrLf & " left join BsItem t1 on a.FHItemNoID=t1.FID"
                sql2 &= vbCrLf & " left join TGroup t2 on a.FHBranchID=t2.FID"
                sql2 &= vbCrLf & " left join bssubmessage t3 on a.FHStatusID=t3.FID"
                ' A bundle applies only with FHStatusID 51 and FHZ ≤ today ≤ FHYXQQ, using
                ' g_SystemTime formatted as yyyy-MM-dd text.
                sql2 = sql2 & vbCrLf & " left join BsItem t4 on b.FEItemNoID=t4.FID WHERE 1=1 and a.FHItemNoID=" & DsGoods.Tables(0).Rows(0)("FID") & " and a.FHStatusID=51 and a.FHYXQQ>='" & Format(g_SystemTime, "yyyy-MM-dd") & "' and a.FHZ<='" & Format(g_SystemTime, "yyyy-MM-dd") & "'"
                Dim DtBom As DataTable = GetDataTable(sql2, "DefaultTable")
                ' With a bundle, the head row takes the bundle price and rate, and its FEKBWLID is
                ' its own item id. Each component follows at price and amount 0 with the component
                ' quantity and FEKBWLID pointing at the head. DeleteRows uses that shared FEKBWLID
                ' to remove the whole group.
                If DtBom.Rows.Count > 0 Then

                    m_Trans.m_Bill.DG.SetGridCellText(FEntryIndex, "FEDPZK", DtBom.Rows(0)("FHZheKou"))
                    m_Trans.m_Bill.DG.SetGridCellText(FEntryIndex, "FEItemNo_FEPrice", DtBom.Rows(0)("FHPrice"))
                    m_Trans.m_Bill.DG.SetGridCellText(FEntryIndex, "FEAmount", DtBom.Rows(0)("FHPrice") * DtBom.Rows(0)("FHZheKou"))
                    m_Trans.m_Bill.DG.SetGridCellText(FEntryIndex, "FEKBWLID", DsGoods.Tables(0).Rows(0)("FID"))

                    For i = 0 To DtBom.Rows.Count - 1
                        m_Trans.m_Bill.DG.AddNewRowAtLast()
                        FEntryIndex = m_Trans.m_Bill.DG.RowCount - 2
                        m_Trans.m_Bill.DG.SetGridCellText(FEntryIndex, "FEItemNo", DtBom.Rows(i)("FEItemNo"))
                        m_Trans.m_Bill.DG.SetGridCellText(FEntryIndex, "FEItemNo_FEItemNoID", DtBom.Rows(i)("FEItemNo_FEItemNoID"))
                        m_Trans.m_Bill.DG.SetGridCellText(FEntryIndex, "FEItemNo_FEItenName", DtBom.Rows(i)("FEItemNo_FHName"))
                        m_Trans.m_Bill.DG.SetGridCellText(FEntryIndex, "FEItemNo_FEPrice", "0")
                        m_Trans.m_Bill.DG.SetGridCellText(FEntryIndex, "FEAmount", "0")
                        m_Trans.m_Bill.DG.SetGridCellText(FEntryIndex, "FEQty", DtBom.Rows(i)("FEQty"))
                        m_Trans.m_Bill.DG.SetGridCellText(FEntryIndex, "FEStNo", m_DtStore.Rows(0)("FNo"))
                        m_Trans.m_Bill.DG.SetGridCellText(FEntryIndex, "FEStNo_FECKMC", m_DtStore.Rows(0)("FHName"))
                        m_Trans.m_Bill.DG.SetGridCellText(FEntryIndex, "FEStNo_FEStNoID", m_DtStore.Rows(0)("FID"))
                        m_Trans.m_Bill.DG.SetGridCellText(FEntryIndex, "FEKBWLID", DsGoods.Tables(0).Rows(0)("FID"))
                        m_Trans.m_Bill.DG.SetGridCellText(FEntryIndex, "FEItemType", "1") '货品

                    Next

                End If

                Call Cal1110()
                ' The cursor ends on the last row added, which is the last component when a bundle
                ' was expanded.
                m_Trans.m_Bill.DG.CurrentCell = m_Trans.m_Bill.DG.Rows(FEntryIndex).Cells(0)

                Exit Sub
            End If
            SQL = "select a.*,c.fid FCID,c.fhname FHCNAME,C.FNO FCNO,D.FID DSID,D.FNO FSNO,D.FHNAME FHSNAME,a.FHZheKou from FZItem a, SSAutoNoFZ b,FZColor c,FZsize d where a.fid=b.FHItemID and b.FHNo='" & Replace(FText, "'", "''") & "' and b.FHColorID=c.fid and b.FHSizeID=d.fid"
            DsGoods = GetDataSet(SQL, "DefaultTable")
            If DsGoods.Tables(0).Rows.Count > 0 Then

                m_Trans.m_Bill.DG.AddNewRowAtLast()
                FEntryIndex = m_Trans.m_Bill.DG.RowCount - 2
                m_Trans.m_Bill.DG.SetGridCellText(FEntryIndex, "FEItemNo", DsGoods.Tables(0).Rows(0)("FNo"))
                m_Trans.m_Bill.DG.SetGridCellText(FEntryIndex, "FEItemNo_FEItemNoID", DsGoods.Tables(0).Rows(0)("FID"))
                m_Trans.m_Bill.DG.SetGridCellText(FEntryIndex, "FEItemNo_FEItenName", DsGoods.Tables(0).Rows(0)("FHName"))
                Dim FSalePrice1 As Double
                ' A store special price wins; GetStoreSalePrice returns 0 when there is none. The
                ' fallback is the level column chosen at load. Example: store level "B" with no
                ' special price uses FHSalePrice1.
                FSalePrice1 = GetStoreSalePrice(DsGoods.Tables(0).Rows(0)("FID"), m_DtStore.Rows(0)("FID"))
                If FSalePrice1 = 0 Then '无特价
                    FSalePrice1 = DsGoods.Tables(0).Rows(0)(m_FZ_SalePrice_FieldName)
                End If

                m_Trans.m_Bill.DG.SetGridCellText(FEntryIndex, "FEItemNo_FEPrice", FSalePrice1.ToString)
                m_Trans.m_Bill.DG.SetGridCellText(FEntryIndex, "FEQty", "1")
                m_Trans.m_Bill.DG.SetGridCellText(FEntryIndex, "FEAmount", FSalePrice1 * DsGoods.Tables(0).Rows(0)("FHZheKou"))
                m_Trans.m_Bill.DG.SetGridCellText(FEntryIndex, "FEStNo", m_DtStore.Rows(0)("FNo"))
                m_Trans.m_Bill.DG.SetGridCellText(FEntryIndex, "FEStNo_FECKMC", m_DtStore.Rows(0)("FHName"))
                m_Trans.m_Bill.DG.SetGridCellText(FEntryIndex, "FEStNo_FEStNoID", m_DtStore.Rows(0)("FID"))
                m_Trans.m_Bill.DG.SetGridCellText(FEntryIndex, "FEItemType", "2") '辅助资料
                m_Trans.m_Bill.DG.SetGridCellText(FEntryIndex, "FEDPZK", DsGoods.Tables(0).Rows(0)("FHZheKou").ToString)

                '货品颜色

                m_Trans.m_Bill.DG.SetGridCellText(FEntryIndex, "FEColorNo", DsGoods.Tables(0).Rows(0)("FCNO"))
                m_Trans.m_Bill.DG.SetGridCellText(FEntryIndex, "FEColorNo_FEColorNoID", DsGoods.Tables(0).Rows(0)("FCID"))
                m_Trans.m_Bill.DG.SetGridCellText(FEntryIndex, "FEColorNo_FHName", DsGoods.Tables(0).Rows(0)("FHCNAME"))
                '货品尺码
                m_Trans.m_Bill.DG.SetGridCellText(FEntryIndex, "FESize", DsGoods.Tables(0).Rows(0)("FSNO"))
                m_Trans.m_Bill.DG.SetGridCellText(FEntryIndex, "FESize_FESizeID", DsGoods.Tables(0).Rows(0)("DSID"))
                m_Trans.m_Bill.DG.SetGridCellText(FEntryIndex, "FESize_FHName", DsGoods.Tables(0).Rows(0)("FHSNAME"))

                ' FillKunBangItem takes FEntryIndex ByRef and moves it to its last added row, so
                ' the cursor set below follows it.
                Call FillKunBangItem(DsGoods.Tables(0).Rows(0)("FID"), FEntryIndex)

                Call Cal1110()

                m_Trans.m_Bill.DG.CurrentCell = m_Trans.m_Bill.DG.Rows(FEntryIndex).Cells(0)
            Else


                SQL = "select * from FZItem where fno='" & Replace(FText, "'", "''") & "'"
                DsGoods = GetDataSet(SQL, "DefaultTable")
                If DsGoods.Tables(0).Rows.Count > 0 Then
                    m_Trans.m_Bill.DG.AddNewRowAtLast()
                    FEntryIndex = m_Trans.m_Bill.DG.RowCount - 2
                    m_Trans.m_Bill.DG.SetGridCellText(FEntryIndex, "FEItemNo", DsGoods.Tables(0).Rows(0)("FNo"))
                    m_Trans.m_Bill.DG.SetGridCellText(FEntryIndex, "FEItemNo_FEItemNoID", DsGoods.Tables(0).Rows(0)("FID"))
                    m_Trans.m_Bill.DG.SetGridCellText(FEntryIndex, "FEItemNo_FEItenName", DsGoods.Tables(0).Rows(0)("FHName"))

                    Dim FSalePrice1 As Double
                    FSalePrice1 = GetStoreSalePrice(DsGoods.Tables(0).Rows(0)("FID"), m_DtStore.Rows(0)("FID"))
                    If FSalePrice1 = 0 Then '无特价
                        FSalePrice1 = DsGoods.Tables(0).Rows(0)(m_FZ_SalePrice_FieldName)
                    End If
                    m_Trans.m_Bill.DG.SetGridCellText(FEntryIndex, "FEItemNo_FEPrice", FSalePrice1.ToString)
                    m_Trans.m_Bill.DG.SetGridCellText(FEntryIndex, "FEQty", "1")
                    m_Trans.m_Bill.DG.SetGridCellText(FEntryIndex, "FEAmount", FSalePrice1 * DsGoods.Tables(0).Rows(0)("FHZheKou"))
                    m_Trans.m_Bill.DG.SetGridCellText(FEntryIndex, "FEStNo", m_DtStore.Rows(0)("FNo"))
                    m_Trans.m_Bill.DG.SetGridCellText(FEntryIndex, "FEStNo_FECKMC", m_DtStore.Rows(0)("FHName"))
                    m_Trans.m_Bill.DG.SetGridCellText(FEntryIndex, "FEStNo_FEStNoID", m_DtStore.Rows(0)("FID"))
                    m_Trans.m_Bill.DG.SetGridCellText(FEntryIndex, "FEItemType", "2") '辅助资料
                    m_Trans.m_Bill.DG.SetGridCellText(FEntryIndex, "FEDPZK", DsGoods.Tables(0).Rows(0)("FHZheKou").ToString)

                    Call FillKunBangItem(DsGoods.Tables(0).Rows(0)("FID"), FEntryIndex)
                    Call Cal1110()

                    m_Trans.m_Bill.DG.CurrentCell = m_Trans.m_Bill.DG.Rows(FEntryIndex).Cells(0)
                End If
            End If
            ' Clears the item box for both FZItem paths and for codes that found nothing.
            m_Trans.m_Bill.SetHeadCtlText("FHItemNo", "")

        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub
    ''' <summary>
    ''' Lists every command row with its format, not only the first 11 shown on the toolbar.
    ''' </summary>
    Private Sub ShowHelp()
        Dim mstring = "命令："
        For i = 0 To m_DtJianPan.Rows.Count - 1
            mstring = mstring & vbCrLf & m_DtJianPan.Rows(i)("FHJianPan") & m_DtJianPan.Rows(i)("FHName")
            If m_DtJianPan.Rows(i)("FHGeShi").ToString.Trim <> "" Then
                mstring = mstring & "   格式: " & m_DtJianPan.Rows(i)("FHGeShi")
            End If
        Next
        ShowHelpText(mstring, True, "")
    End Sub
    ''' <summary>
    ''' "key*3" sets the current row's quantity to 3, rounded to 4 places. Input without "*" is
    ''' ignored and 0 is refused. The amount becomes qty × price × FEDPZK rounded to 2 places: 3 ×
    ''' 50 × 0.8 = 120.
    ''' </summary>
    Private Sub EditQty(ByVal FText As String)
        Try
            Dim strs As Integer = FText.IndexOf("*")
            If strs = -1 Then
                Exit Sub
            End If

            Dim s As String = RoundDec(Val(FText.Substring(strs + 1)), 4)
            If Val(s) = 0 Then
                ShowMsgBox("数量不能等于0", MsgBoxStyle.OkOnly)
                Exit Sub
            End If
            m_Trans.m_Bill.DG.SetGridCurrentRowCellText("FEQty", s)
            m_Trans.m_Bill.DG.SetGridCurrentRowCellText("FEAmount", RoundDec(s * Val(m_Trans.m_Bill.DG.GetGridCurrentRowCellValue("FEItemNo_FEPrice")) * Val(m_Trans.m_Bill.DG.GetGridCurrentRowCellValue("FEDPZK")), 2).ToString)
            Call Cal1110()
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try

    End Sub
    ''' <summary>
    ''' Sets the head amount FHQTZK from the part after "*", rounded to 4 places. Cal1110 subtracts
    ''' it from the total. There is no zero check, so "key*0" removes it.
    ''' </summary>
    Private Sub Edit_FHQTZK(ByVal FText As String)
        Try
            Dim strs As Integer = FText.IndexOf("*")
            If strs = -1 Then
                Exit Sub
            End If
            Dim s As String = FText.Substring(strs + 1)
            s = RoundDec(Val(s), 4)

            m_Trans.m_Bill.SetHeadCtlText("FHQTZK", s)

            Call Cal1110()
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try

    End Sub
    ''' <summary>
    ''' Sets the current row's price, then recomputes the amount. A nonzero FEDPZK is applied (2 ×
    ''' 40 × 0.9 = 72); an FEDPZK of 0 is skipped, giving 2 × 40 = 80.
    ''' </summary>
    Private Sub EditPrice(ByVal FText As String)
        Try
            Dim strs As Integer = FText.IndexOf("*")
            If strs = -1 Then
                Exit Sub
            End If
            Dim s As String = RoundDec(Val(FText.Substring(strs + 1)), 4)
            If m_Trans.m_Bill.DG.CurrentCell Is Nothing Then
                Exit Sub
            End If
            m_Trans.m_Bill.DG.SetGridCurrentRowCellText("FEItemNo_FEPrice", s)
            If Val(m_Trans.m_Bill.DG.GetGridCurrentRowCellValue("FEDPZK")) <> 0 Then
                m_Trans.m_Bill.DG.SetGridCurrentRowCellText("FEAmount", (Val(m_Trans.m_Bill.DG.GetGridCurrentRowCellValue("FEQty")) * s * Val(m_Trans.m_Bill.DG.GetGridCurrentRowCellValue("FEDPZK"))).ToString)
            Else
                m_Trans.m_Bill.DG.SetGridCurrentRowCellText("FEAmount", (Val(m_Trans.m_Bill.DG.GetGridCurrentRowCellValue("FEQty")) * s).ToString)
            End If

            Call Cal1110()
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try

    End Sub
    ''' <summary>
    ''' The argument is a percentage: "key*85" stores FEDPZK 0.85. Example: qty 2, price 100 →
    ''' amount 170. Entering 0 stores rate 0 but charges the full price (200). ZengPin is the path
    ''' that zeroes an amount.
    ''' </summary>
    Private Sub EditZheKou(ByVal FText As String)
        Try
            Dim strs As Integer = FText.IndexOf("*")
            If strs = -1 Then
                Exit Sub
            End If
            Dim s As String = RoundDec(Val(FText.Substring(strs + 1)) / 100, 4)
            If m_Trans.m_Bill.DG.CurrentCell Is Nothing Then
                Exit Sub
            End If
            m_Trans.m_Bill.DG.SetGridCurrentRowCellText("FEDPZK", s)

            If Val(m_Trans.m_Bill.DG.GetGridCurrentRowCellValue("FEDPZK")) <> 0 Then
                m_Trans.m_Bill.DG.SetGridCurrentRowCellText("FEAmount", (Val(m_Trans.m_Bill.DG.GetGridCurrentRowCellValue("FEQty")) * s * Val(m_Trans.m_Bill.DG.GetGridCurrentRowCellValue("FEItemNo_FEPrice"))).ToString)
            Else
                m_Trans.m_Bill.DG.SetGridCurrentRowCellText("FEAmount", (Val(m_Trans.m_Bill.DG.GetGridCurrentRowCellValue("FEQty")) * Val(m_Trans.m_Bill.DG.GetGridCurrentRowCellValue("FEItemNo_FEPrice"))).ToString)
            End If

            Call Cal1110()
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try

    End Sub
    ''' <summary>
    ''' Turns the current row into a zero-amount line, marked in FEZP with FType. With FEDPZK at 0,
    ''' the row is also left out of the points sum at save whenever m_JiFenZheKou is above 0.
    ''' </summary>
    Private Sub ZengPin(ByVal FText As String, ByVal FType As String)
        Try

            If m_Trans.m_Bill.DG.CurrentCell Is Nothing Then
                Exit Sub
            End If
            Dim s As String = "0"
            m_Trans.m_Bill.DG.SetGridCurrentRowCellText("FEDPZK", s)
            m_Trans.m_Bill.DG.SetGridCurrentRowCellText("FEAmount", "0")
            Call Cal1110()
            m_Trans.m_Bill.DG.SetGridCurrentRowCellText("FEZP", FType)

        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try

    End Sub
    ''' <summary>
    ''' Toggles FEZP on the current row. An empty mark becomes "不参与积分", and any non-empty mark,
    ''' including one set by ZengPin, is cleared.
    ''' </summary>
    Private Sub BuCanYuJiFen()
        Try

            If m_Trans.m_Bill.DG.CurrentCell Is Nothing Then
                Exit Sub
            End If
            If m_Trans.m_Bill.DG.GetGridCurrentRowCellValue("FEZP") = "" Then

                m_Trans.m_Bill.DG.SetGridCurrentRowCellText("FEZP", "不参与积分")
            Else
                m_Trans.m_Bill.DG.SetGridCurrentRowCellText("FEZP", "")
            End If

        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try

    End Sub
    ''' <summary>
    ''' Finishes a new sale. It checks colour and size on the rows, stamps store prices, and opens
    ''' the payment dialog. On OK it copies the dialog results into the head, then drives the bill's
    ''' own toolbar with a synthetic Save and, if that saved, an Add for the next sale.
    ''' </summary>
    Private Sub ShouYin()
        Try
            If Not m_Trans.m_Bill.m_IsNewRecord Then
                Exit Sub
            End If
            ' A type "2" row without a colour id passes only when its FEKBWLID equals its own item
            ' id, which is how FillKunBangItem marks a bundle head row. Any other such row stops
            ' the sale with its 1-based row number.
            For i = 0 To m_Trans.m_Bill.DG.RowCount - 2
                If m_Trans.m_Bill.DG.GetGridCellValue(i, "FEItemType") = "2" And Val(m_Trans.m_Bill.DG.GetGridCellValue(i, "FEColorNo_FEColorNoID")) = 0 Then
                    If m_Trans.m_Bill.DG.GetGridCellValue(i, "FEKBWLID") <> m_Trans.m_Bill.DG.GetGridCellValue(i, "FEItemNo_FEItemNoID") Then
                        ShowMsgBox("第" & i + 1 & "行必须输入颜色和尺码", MsgBoxStyle.OkOnly)
                        Exit Sub
                    End If
                End If
            Next
            ' FEStPrice must be filled on every row before payment. A failure there stops the
            ' sale.
            If FillStorePrice() = False Then
                Exit Sub
            End If
            Dim frm As New ShouKuan
            frm.TextBox1.Text = Val(m_Trans.m_Bill.GetHeadText("FHHeji")) '合计
            frm.TextBox11.Text = Val(m_Trans.m_Bill.GetHeadText("FHSCJF"))
            If m_DsHuiYuan Is Nothing = False AndAlso m_DsHuiYuan.Tables(0).Rows.Count > 0 Then
                frm.TextBox12.Text = RoundDec(m_DsHuiYuan.Tables(0).Rows(0)("FHJifenXiaXian"), 0).ToString
            End If

            If m_PelbenorXiaoFeiJiFenDuiJinE = 0 Then
                frm.TextBox9.Text = "0"
            Else
                ' The dialog gets the inverse of the divisor. Divisor 0.01 gives 100, and divisor
                ' 0 gives "0" to avoid dividing by zero.
                frm.TextBox9.Text = (1 / m_PelbenorXiaoFeiJiFenDuiJinE)
            End If
            frm.ShowDialog()
            If frm.m_OK Then
                m_Trans.m_Bill.SetHeadCtlText("FHZhaoLing", frm.TextBox3.Text)
                m_Trans.m_Bill.SetHeadCtlText("FHJiaoLai", Val(frm.TextBox4.Text) - Val(frm.TextBox3.Text))
                m_Trans.m_Bill.SetHeadCtlText("FHJFDH", (frm.TextBox10.Text.Trim))
                m_Trans.m_Bill.SetHeadCtlText("FHGWJ", (frm.TextBox7.Text.Trim))
                m_Trans.m_Bill.SetHeadCtlText("FHSKJE", (frm.TextBox6.Text.Trim))
                m_Trans.m_Bill.SetHeadCtlText("FHXJ", (frm.TextBox4.Text.Trim))

                ' Set before the synthetic Save, because that click runs Cal1095, which subtracts
                ' m_usedJiFen from the points.
                m_usedJiFen = Val(frm.TextBox8.Text)

                m_Trans.m_Bill.SetFNo()
                Dim ty As New ToolStripButton
                ty.Name = "Save"
                Dim t As New ToolStripItemClickedEventArgs(ty)
                Dim bCancel As Boolean
                ' Same path as a user clicking Save. AEvButtonClick runs Cal1095 and AEvSaveBefor
                ' adds the points and extra SQL. Success is judged by the bill no longer being
                ' new, since bCancel is not checked here.
                m_Trans.m_Bill.TsItemClicked(m_Trans.m_Bill.TS, t, bCancel)
                If Not m_Trans.m_Bill.m_IsNewRecord Then

                    If frm.m_Print Then
                        Call PrintFile(False)
                    End If
                    ' The same event object is reused with the name changed to "Add", so the form
                    ' starts a fresh bill after a successful save.
                    t.ClickedItem.Name = "Add"
                    m_Trans.m_Bill.TsItemClicked(m_Trans.m_Bill.TS, t, bCancel)

                End If

            End If

        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub
    ''' <summary>
    ''' Without "*", the member picker opens on m_Connstring. Confirming it with no row selected
    ''' clears the member through FillData1096(""). With "*", the text after it is used directly as
    ''' the card number.
    ''' </summary>
    Private Sub SelectHuiYuan(ByVal FText As String)
        Try

            Dim strs As Integer = FText.IndexOf("*")
            If strs = -1 Then
                Dim frm As New HuiYuan
                frm.m_Connstring = m_Connstring
                frm.ShowDialog()
                If frm.m_ok Then
                    If Not frm.m_Dt Is Nothing AndAlso frm.m_Dt.Rows.Count > 0 Then
                        FillData1096(frm.m_Dt.Rows(0)("FHKaNo"))
                    Else
                        FillData1096("")
                    End If
                End If
            Else
                Dim s As String = FText.Substring(strs + 1)
                FillData1096(s)
            End If

        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try

    End Sub
    ''' <summary>
    ''' Sets the FHYWY staff fields from the number after "*". Without "*", IndexOf gives −1 and
    ''' Substring(0) uses the whole text, key included. Unknown or empty numbers clear all three
    ''' fields.
    ''' </summary>
    Private Sub EditYeWuYuan(ByVal FText As String)
        Try
            Dim strs As Integer = FText.IndexOf("*")
            Dim s As String = FText.Substring(strs + 1)
            If s.Trim <> "" Then
                Dim SQL As String = "select * from bszhiyuan where fno='" & Replace(s, "'", "''") & "'"
                Dim dt As DataTable = GetDataTable(SQL, "DefaultTable")
                If dt.Rows.Count > 0 Then
                    m_Trans.m_Bill.SetHeadCtlText("FHYWY", s)
                    m_Trans.m_Bill.SetHeadCtlText("FHYWY_FHname", dt.Rows(0)("FHName"))
                    m_Trans.m_Bill.SetHeadCtlText("FHYWY_FHYWYID", dt.Rows(0)("FID"))
                Else

                    m_Trans.m_Bill.SetHeadCtlText("FHYWY", "")
                    m_Trans.m_Bill.SetHeadCtlText("FHYWY_FHname", "")
                    m_Trans.m_Bill.SetHeadCtlText("FHYWY_FHYWYID", "")
                End If

            Else
                m_Trans.m_Bill.SetHeadCtlText("FHYWY", "")
                m_Trans.m_Bill.SetHeadCtlText("FHYWY_FHname", "")
                m_Trans.m_Bill.SetHeadCtlText("FHYWY_FHYWYID", "")
            End If

        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try


    End Sub
    ''' <summary>
    ''' Opens the colour/size picker for the current row's item and store. The chosen colour comes
    ''' from the picker's row index into m_DtColor, and the size from its grid column index into
    ''' m_DtSize: colours are rows, sizes are columns. No re-total follows because amounts do not
    ''' change.
    ''' </summary>
    Private Sub ShowColorSize()
        Try
            If m_Trans.m_Bill.DG.CurrentCell Is Nothing Then
                Exit Sub
            End If

            Dim frm As New frmSizeColor
            frm.m_FID = Val(m_Trans.m_Bill.DG.GetGridCurrentRowCellValue("FEItemNo_FEItemNoID"))
            frm.m_FStID = Val(m_Trans.m_Bill.DG.GetGridCurrentRowCellValue("FEStNo_FEStNoID"))
            frm.m_Connstring = m_Connstring
            frm.ShowDialog()
            If frm.m_ok Then
                m_Trans.m_Bill.DG.SetGridCurrentRowCellText("FEColorNo", frm.m_DtColor.Rows(frm.m_CurrentcellRowindex)("FEColor"))
                m_Trans.m_Bill.DG.SetGridCurrentRowCellText("FEColorNo_FEColorNoID", frm.m_DtColor.Rows(frm.m_CurrentcellRowindex)("FID"))
                m_Trans.m_Bill.DG.SetGridCurrentRowCellText("FEColorNo_FHName", frm.m_DtColor.Rows(frm.m_CurrentcellRowindex)("FEColor_FECName"))
                m_Trans.m_Bill.DG.SetGridCurrentRowCellText("FESize", frm.m_DtSize.Rows(frm.DG.CurrentCell.ColumnIndex)("FNo"))
                m_Trans.m_Bill.DG.SetGridCurrentRowCellText("FESize_FESizeID", frm.m_DtSize.Rows(frm.DG.CurrentCell.ColumnIndex)("FID"))
                m_Trans.m_Bill.DG.SetGridCurrentRowCellText("FESize_FHName", frm.m_DtSize.Rows(frm.DG.CurrentCell.ColumnIndex)("FHName"))
            End If


        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try

    End Sub
    ''' <summary>
    ''' Builds a plain-text receipt from the head and every filled row, then either prints it
    ''' directly (FPrint True) or shows it for preview.
    ''' </summary>
    Private Sub PrintPreview(ByVal FPrint As Boolean)
        Dim i As Integer
        Dim frm As New frmPrint
        Dim s = g_CustName & vbCrLf & "收银:" & GetUserName() & " 编号:" & m_Trans.m_Bill.m_FNo
        s &= vbCrLf & "品名       数量   金额"
        For i = 0 To m_Trans.m_Bill.DG.RowCount - 2
            s &= vbCrLf & m_Trans.m_Bill.DG.GetGridCellValue(i, "FEItemNo_FEItenName").Trim & "(" & m_Trans.m_Bill.DG.GetGridCellValue(i, "FEItemNo_FEPrice").Trim & ")"
            s &= vbCrLf & m_Trans.m_Bill.DG.GetGridCellValue(i, "FEItemNo").Trim & "        " & m_Trans.m_Bill.DG.GetGridCellValue(i, "FEQty").Trim & "  " & m_Trans.m_Bill.DG.GetGridCellValue(i, "FEAmount")

        Next

        s &= vbCrLf & "合计金额:" & m_Trans.m_Bill.GetHeadText("FHHeji") & " 会员折扣率:" & m_Trans.m_Bill.GetHeadText("FHZheKou") & " 其他折扣:" & m_Trans.m_Bill.GetHeadText("FHQTZK")
        s &= vbCrLf & "打印时间:" & g_SystemTime
        s &= vbCrLf & "多谢惠顾 请保留小票！"
        s &= vbCrLf & "欢迎下次光临"
        frm.RichTextBox.Text = s
        If FPrint Then
            frm.Print()
        Else
            frm.ShowDialog()
        End If

    End Sub
    ''' <summary>
    ''' Prints the loaded bill through the Excel template named in the transaction's FTaoDa column.
    ''' It does nothing while the bill has no data rows. The flag is passed through unchanged;
    ''' commands 9 and 26 and ShouYin choose its value.
    ''' </summary>
    Private Sub PrintFile(ByVal FPrint As Boolean)
        Try
            Dim TaoDaFileName As String = m_Trans.m_Bill.m_BsTransactionDs.Tables(0).Rows(0)("FTaoDa")
            If m_Trans.m_Bill.m_Ds Is Nothing Then
                Exit Sub
            End If
            If m_Trans.m_Bill.m_Ds.Tables(0).Rows.Count = 0 Then
                Exit Sub
            End If
            Dim temp As New Pelbenor.PingTai.SelvaBex.TaoDaExcelEx
            ' The template is looked for in the application folder first and then in its
            ' PrintFileTemplate subfolder.
            If IO.File.Exists(GetAppPath() & "\" & TaoDaFileName) Then
                temp.PrintByExcel(m_Trans.m_Bill.m_Ds.Tables(0), m_Trans.m_Bill.m_DsB.Tables(0), PackageHeadTextEx(m_Trans.m_Bill.m_BsTemplateDs, 0, 0), PackageHeadTextEx(m_Trans.m_Bill.m_BsTemplateDs, 1, 0), GetAppPath() & "\" & TaoDaFileName, FPrint)
            Else

                temp.PrintByExcel(m_Trans.m_Bill.m_Ds.Tables(0), m_Trans.m_Bill.m_DsB.Tables(0), PackageHeadTextEx(m_Trans.m_Bill.m_BsTemplateDs, 0, 0), PackageHeadTextEx(m_Trans.m_Bill.m_BsTemplateDs, 1, 0), GetAppPath() & "\PrintFileTemplate\" & TaoDaFileName, FPrint)
            End If


        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub
    Private Sub DeleteRows()
        Try
            If m_Trans.m_Bill.DG.CurrentCell Is Nothing Then
                Exit Sub
            End If
            ' A bundle row deletes every row that shares its FEKBWLID, head and components alike.
            ' The loop runs from the bottom so removing a row does not shift the indices still to
            ' be visited.
            If Val(m_Trans.m_Bill.DG.GetGridCurrentRowCellValue("FEKBWLID")) <> 0 Then
                Dim FKBWLID As String = m_Trans.m_Bill.DG.GetGridCurrentRowCellValue("FEKBWLID")
                For i = m_Trans.m_Bill.DG.RowCount - 2 To 0 Step -1
                    If FKBWLID = m_Trans.m_Bill.DG.GetGridCellValue(i, "FEKBWLID") Then
                        m_Trans.m_Bill.DG.DeleteRow(i)
                    End If
                Next
            Else

                m_Trans.m_Bill.delete()
            End If
            ' After deleting, the bill's own refresh and sum steps run before Cal1110, so FHHeji
            ' is computed on the reduced grid.
            m_Trans.m_Bill.ReDoAcction()
            m_Trans.m_Bill.CalculateSumRowS()
            Call Cal1110()
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    ''' <summary>
    ''' Point exchange needs a member loaded by FillData1096. A throwaway query on m_Connstring
    ''' checks that the server can be reached; if it fails, the dialog is not opened.
    ''' </summary>
    Private Sub ShowJiFenDuiHuan()
        If m_DsHuiYuan Is Nothing Then
            ShowMsgBox("请先选择会员", MsgBoxStyle.OkOnly)
            Exit Sub
        End If
        If m_DsHuiYuan.Tables.Count = 0 Then
            ShowMsgBox("请先选择会员", MsgBoxStyle.OkOnly)
            Exit Sub
        End If
        Try
            Dim m_ds As DataSet = GetDataSet("select top 1 * from bsuser ", m_Connstring, "HuiYuan")

        Catch ex As Exception
            ShowMsgBox("无法连接服务器，不能用会员积分兑换", MsgBoxStyle.OkOnly)
            Exit Sub

        End Try

        Dim frm As New frmJiFenDuiHuan
        frm.m_Dt = m_DsHuiYuan.Tables(0)
        frm.ShowDialog()
        If frm.m_OK Then
            ' FHJFDH is the value the save and void formulas divide by the divisor to get the
            ' points spent.
            m_Trans.m_Bill.SetHeadCtlText("FHJFDH", frm.TextBox5.Text)
            m_JiFenDuiHuan = Val(frm.TextBox4.Text)
        End If

    End Sub
    ''' <summary>
    ''' Sets FHGWJ from the number after "*", rounded to 4 places. Without "*" it is set to 0.
    ''' </summary>
    Private Sub Edit_FHGWJ(ByVal FText As String)
        Try
            Dim s As String
            Dim strs As Integer = FText.IndexOf("*")
            If strs = -1 Then
                s = 0
            Else
                s = RoundDec(Val(FText.Substring(strs + 1)), 4)
            End If
            m_Trans.m_Bill.SetHeadCtlText("FHGWJ", s)
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try

    End Sub
    '显示含辅助资料的历史记录
    Private Sub ShowHistry()
        Try
            If m_Trans.m_Bill.GetHeadText("FHKaNO_FHKaNOID") = "" Then
                Exit Sub
            End If
            ' The history query is stored in bssql row 10206. The placeholder "#a.FHKaNOID#" is
            ' replaced with the current member id, and nothing is shown while no member is loaded
            ' or the stored query is empty.
            Dim FSQL As String = ExecReturnName("select * from bssql where fid=10206", "FSQL")
            If FSQL.Trim = "" Then
                Exit Sub
            End If
            FSQL = FSQL.Replace("#a.FHKaNOID#", m_Trans.m_Bill.GetHeadText("FHKaNO_FHKaNOID"))
            Dim frm As New Pelbenor.PingTai.SyroDor.BaseDGView
            frm.m_TempID = 10203
            frm.FormBorderStyle = Windows.Forms.FormBorderStyle.SizableToolWindow
            frm.Run()
            frm.DgView.FillDataToGrid(GetDataSet(FSQL, "DefaultTable"))
            frm.DgView.TS.Visible = False
            frm.StartPosition = FormStartPosition.CenterScreen
            frm.ShowDialog()
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try

    End Sub
    ''' <summary>
    ''' FZItem counterpart of the bundle expansion in FillDataToGrid1110. It applies only to active
    ''' bundles (status 51, FHZ ≤ today ≤ FHYXQQ), reprices the head row at FIndex from the bundle,
    ''' and appends zero-priced component rows typed "2". FIndex is ByRef and ends on the last added
    ''' row for the caller.
    ''' </summary>
    Private Sub FillKunBangItem(ByVal FItemID As Integer, ByRef FIndex As Integer)
        Dim i As Integer
        Dim SQL As String = "select  1 FInDb,t1.FNo FHItemNo,t2.FNo FHBranch,t3.FNo FHStatus,a.FNo FNo,t1.FHName FHItemNo_FHName,a.FHPrice FHPrice,a.FHRemark FHRemark,a.FHChecker1 FHChecker1,t3.FName FHStatus_FName,a.FHYXQQ FHYXQQ,a.FHZ FHZ,a.FID FID,a.FBiller FBiller,a.FParentID FParentID,t2.FID FHBranch_FHBranchID,t2.FName FHBranch_FHBranchName,a.FHItemNoID FHItemNo_FHItemNoID,a.FHStatusID FHStatus_FHStatusID,t4.FNo FEItemNo,t4.FHDanWei FEItemNo_FHMoudle,t4.FHName FEItemNo_FHName,b.FECodePrice FEItemNo_FECodePrice,b.FEPrice FEPrice,b.FEQty FEQty,b.FEAmount FEAmount,b.FEID FEID,b.FEIndex FEIndex,b.FEItemNoID FEItemNo_FEItemNoID,t1.FHZheKou"
        SQL &= vbCrLf & "from FZSSSPKB a inner join FZSSSPKBEntry b  on a.fid=b.feid "
        SQL &= vbCrLf & "left join FZItem t1 on a.FHItemNoID=t1.FID"
        SQL &= vbCrLf & "left join TGroup t2 on a.FHBranchID=t2.FID"
        SQL &= vbCrLf & "left join bssubmessage t3 on a.FHStatusID=t3.FID"
        SQL &= vbCrLf & "left join FZItem t4 on b.FEItemNoID=t4.FID WHERE 1=1 and a.FHItemNoID=" & FItemID & " and a.FHStatusID=51 and a.FHYXQQ>='" & Format(g_SystemTime, "yyyy-MM-dd") & "' and a.FHZ<='" & Format(g_SystemTime, "yyyy-MM-dd") & "'"
        Dim DtBom As DataTable = GetDataTable(SQL, "DefaultTable")
        If DtBom.Rows.Count > 0 Then

            m_Trans.m_Bill.DG.SetGridCellText(FIndex, "FEDPZK", DtBom.Rows(0)("FHZheKou"))
            m_Trans.m_Bill.DG.SetGridCellText(FIndex, "FEItemNo_FEPrice", DtBom.Rows(0)("FHPrice"))
            m_Trans.m_Bill.DG.SetGridCellText(FIndex, "FEAmount", DtBom.Rows(0)("FHPrice") * DtBom.Rows(0)("FHZheKou"))
            m_Trans.m_Bill.DG.SetGridCellText(FIndex, "FEKBWLID", FItemID.ToString)

            For i = 0 To DtBom.Rows.Count - 1
                m_Trans.m_Bill.DG.AddNewRowAtLast()
                FIndex = m_Trans.m_Bill.DG.RowCount - 2
                m_Trans.m_Bill.DG.SetGridCellText(FIndex, "FEItemNo", DtBom.Rows(i)("FEItemNo"))
                m_Trans.m_Bill.DG.SetGridCellText(FIndex, "FEItemNo_FEItemNoID", DtBom.Rows(i)("FEItemNo_FEItemNoID"))
                m_Trans.m_Bill.DG.SetGridCellText(FIndex, "FEItemNo_FEItenName", DtBom.Rows(i)("FEItemNo_FHName"))
                m_Trans.m_Bill.DG.SetGridCellText(FIndex, "FEItemNo_FEPrice", "0")
                m_Trans.m_Bill.DG.SetGridCellText(FIndex, "FEAmount", "0")
                m_Trans.m_Bill.DG.SetGridCellText(FIndex, "FEQty", DtBom.Rows(i)("FEQty"))
                m_Trans.m_Bill.DG.SetGridCellText(FIndex, "FEStNo", m_DtStore.Rows(0)("FNo"))
                m_Trans.m_Bill.DG.SetGridCellText(FIndex, "FEStNo_FECKMC", m_DtStore.Rows(0)("FHName"))
                m_Trans.m_Bill.DG.SetGridCellText(FIndex, "FEStNo_FEStNoID", m_DtStore.Rows(0)("FID"))
                m_Trans.m_Bill.DG.SetGridCellText(FIndex, "FEKBWLID", FItemID.ToString)
                m_Trans.m_Bill.DG.SetGridCellText(FIndex, "FEItemType", "2") '辅助资料

            Next

        End If

    End Sub
    Private Sub m_Trans_AEvSaveEnd(ByVal Ht As System.Collections.Hashtable) Handles m_Trans.AEvSaveEnd
        Try

        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try


    End Sub

    ''' <summary>
    ''' Voids a saved bill after confirmation. It marks FHZuoFeiID 56 as 57, puts sold quantities
    ''' back into fzstoreqty (rows with a size) and ststoreqty (rows without), and refuses bills
    ''' already at 57. New, unsaved bills are left untouched.
    ''' </summary>
    Private Sub ZuoFei()
        Try
            '退单真正作废
            If ShowMsgBox("是否确实要作废本单?", MsgBoxStyle.YesNo) = MsgBoxResult.No Then
                Exit Sub
            End If
            If Not m_Trans.m_Bill.m_IsNewRecord Then
                Dim FStr As String
                Dim dts As DataSet
                ' Front-cashier logins run two passes. The first works on m_Connstring for records
                ' whose FTransSourID is this bill, and also reverses the member. The second works
                ' on the default connection for this FID. Other logins run only the second pass
                ' and leave member totals alone.
                If g_LoginType = "ShouYinQianTai" Then
                    FStr = "and FTransSourID=" & m_Trans.m_Bill.m_FID & " AND FHBranchID=" & g_BranchID
                    dts = GetDataSet("select * from PelbeNorXiaoFei where FHZuoFeiID=57 " & FStr, m_Connstring, "aa")
                    If dts.Tables(0).Rows.Count > 0 Then
                        ShowMsgBox("本单已经作废，不能重复作废", MsgBoxStyle.OkOnly)
                        Exit Sub
                    End If
                    Dim FSql As String = ""
                    FSql = "update  PelbeNorXiaoFei set FHZuoFeiID=57 where FHZuoFeiID=56 " & FStr

                    FSql &= vbCrLf & "update a set a.FQty=a.FQty+b.FEQty, a.FAmount=a.FAmount+b.FAmout from fzstoreqty a,"
                    ' Rows whose FEKBWLID equals their own item id, the bundle head rows, are left
                    ' out, so only the component rows and the non-bundle rows go back into stock.
                    FSql &= vbCrLf & "(select FEStNoID,FEItemNoID,FESizeID,FEColorNoID,sum(FEQty) FEQty,sum(FEQty*FEPrice) FAmout  from PelbeNorXiaoFeiEntry b where  b.FESizeID>0 and b.FEKBWLID<>b.FEItemNoID " & FStr
                    FSql &= vbCrLf & "group by FEStNoID,FEItemNoID,FESizeID,FEColorNoID) b where a.fid=b.FEItemNoID and a.FStID=b.FEStNoID and a.FSizeID=b.FESizeID and a.FColorID=b.FEColorNoID "

                    FSql &= vbCrLf & "update a set a.fqty=a.fqty+b.feqty,a.famount=a.famount+b.feamount from ststoreqty a,"
                    FSql &= vbCrLf & "(select feitemnoid,isnull(FEBatchNo,'') FEBatchNo,FEStNoID,sum(feqty) FEQty,sum(FEAmount) FEAmount from PelbeNorXiaoFeiEntry where FESizeID=0 and FEKBWLID<>FEItemNoID " & FStr & " group by feitemnoid,FEStNoID,isnull(FEBatchNo,'')) b"
                    FSql &= vbCrLf & "where(a.fid = b.feitemnoid And a.FStID = b.FEStNoID And a.FBatchNo = b.FEBatchNo)"
                    ' Member reversal: one visit less, FHHeji taken off the accumulated amount,
                    ' round(FHHeji × m_ZheSuan) points removed and round(FHJFDH / divisor) points
                    ' returned, FHYue added back. Example: FHHeji 200, factor 1, FHJFDH 50,
                    ' divisor 0.1 → −200 + 500 points.
                    FSql &= vbCrLf & "update a set a.FHXiaoFeiTimes=a.FHXiaoFeiTimes-1,a.FHLeiJiAmount=a.FHLeiJiAmount-b.FHHeji,a.FHJIFen=a.FHJIFen-round(b.FHHeji*" & m_ZheSuan & ",0)" & If(m_PelbenorXiaoFeiJiFenDuiJinE = 0, "", "+round(b.FHJFDH/" & m_PelbenorXiaoFeiJiFenDuiJinE & ",0)") & ",a.FHYue=a.FHYue+b.FHYue   "

                    FSql &= vbCrLf & "from PelbeNorHuiYuan a,PelbeNorXiaoFei b where a.fid=b.FHKaNOID  and b.FTransSourID=" & m_Trans.m_Bill.m_FID & " AND b.FHBranchID=" & g_BranchID

                    ExecNoReturn(FSql, m_Connstring)

                    FStr = "and FID=" & m_Trans.m_Bill.m_FID

                    FSql = "update  PelbeNorXiaoFei set FHZuoFeiID=57 where FHZuoFeiID=56 " & FStr
                    FStr = "and FEID=" & m_Trans.m_Bill.m_FID
                    FSql &= vbCrLf & "update a set a.FQty=a.FQty+b.FEQty, a.FAmount=a.FAmount+b.FAmout from fzstoreqty a,"
                    FSql &= vbCrLf & "(select FEStNoID,FEItemNoID,FESizeID,FEColorNoID,sum(FEQty) FEQty,sum(FEQty*FEPrice) FAmout  from PelbeNorXiaoFeiEntry b where  b.FESizeID>0 and b.FEKBWLID<>b.FEItemNoID " & FStr
                    FSql &= vbCrLf & "group by FEStNoID,FEItemNoID,FESizeID,FEColorNoID) b where a.fid=b.FEItemNoID and a.FStID=b.FEStNoID and a.FSizeID=b.FESizeID and a.FColorID=b.FEColorNoID "

                    FSql &= vbCrLf & "update a set a.fqty=a.fqty+b.feqty,a.famount=a.famount+b.feamount from ststoreqty a,"
                    FSql &= vbCrLf & "(select feitemnoid,isnull(FEBatchNo,'') FEBatchNo,FEStNoID,sum(feqty) FEQty,sum(FEAmount) FEAmount from PelbeNorXiaoFeiEntry where FESizeID=0 and FEKBWLID<>FEItemNoID " & FStr & " group by feitemnoid,FEStNoID,isnull(FEBatchNo,'')) b"
                    FSql &= vbCrLf & "where(a.fid = b.feitemnoid And a.FStID = b.FEStNoID And a.FBatchNo = b.FEBatchNo)"
                    ExecNoReturn(FSql)
                    m_Trans.m_Bill.SetHeadCtlText("FHZuoFei_FName", "已作废")
                    ShowMsgBox("作废成功", MsgBoxStyle.OkOnly)
                Else
                    FStr = "and FID=" & m_Trans.m_Bill.m_FID
                    dts = GetDataSet("select * from PelbeNorXiaoFei where FHZuoFeiID=57 " & FStr, g_ConnString, "aa")
                    If dts.Tables(0).Rows.Count > 0 Then
                        ShowMsgBox("本单已经作废，不能重复作废", MsgBoxStyle.OkOnly)
                        Exit Sub
                    End If

                    Dim FSql As String = ""
                    FSql = "update  PelbeNorXiaoFei set FHZuoFeiID=57 where FHZuoFeiID=56 " & FStr
                    FStr = "and FEID=" & m_Trans.m_Bill.m_FID
                    FSql &= vbCrLf & "update a set a.FQty=a.FQty+b.FEQty, a.FAmount=a.FAmount+b.FAmout from fzstoreqty a,"
                    FSql &= vbCrLf & "(select FEStNoID,FEItemNoID,FESizeID,FEColorNoID,sum(FEQty) FEQty,sum(FEQty*FEPrice) FAmout  from PelbeNorXiaoFeiEntry b where  b.FESizeID>0 and b.FEKBWLID<>b.FEItemNoID " & FStr
                    FSql &= vbCrLf & "group by FEStNoID,FEItemNoID,FESizeID,FEColorNoID) b where a.fid=b.FEItemNoID and a.FStID=b.FEStNoID and a.FSizeID=b.FESizeID and a.FColorID=b.FEColorNoID "

                    FSql &= vbCrLf & "update a set a.fqty=a.fqty+b.feqty,a.famount=a.famount+b.feamount from ststoreqty a,"
                    FSql &= vbCrLf & "(select feitemnoid,isnull(FEBatchNo,'') FEBatchNo,FEStNoID,sum(feqty) FEQty,sum(FEAmount) FEAmount from PelbeNorXiaoFeiEntry where FESizeID=0 and FEKBWLID<>FEItemNoID " & FStr & " group by feitemnoid,FEStNoID,isnull(FEBatchNo,'')) b"
                    FSql &= vbCrLf & "where(a.fid = b.feitemnoid And a.FStID = b.FEStNoID And a.FBatchNo = b.FEBatchNo)"
                    ExecNoReturn(FSql)
                    m_Trans.m_Bill.SetHeadCtlText("FHZuoFei_FName", "已作废")
                    ShowMsgBox("作废成功", MsgBoxStyle.OkOnly)

                End If
            End If

        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try


    End Sub
    ''' <summary>
    ''' Looks up a store special price in SSStoreDBPrice for this item and store. 0 means none was
    ''' found. On error it shows the message and also returns 0, so the caller falls back to the
    ''' level price.
    ''' </summary>
    Private Function GetStoreSalePrice(ByVal FItemNoID As Integer, ByVal FStroeID As Integer) As Double
        '返回0未找到此处特价
        '查询是否特卖商品
        Try
            Dim FCheckSql As String
            FCheckSql = "select * from SSStoreDBPrice where FHStNoID=" & FStroeID & " and FHItemNoID=" & FItemNoID
            GetStoreSalePrice = Val(ExecReturnName(FCheckSql, "FHSalePrice"))

        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
            GetStoreSalePrice = 0
        End Try

    End Function
    ''' <summary>
    ''' Negates every row's quantity and amount and the head FHQTZK, then re-totals. Example: qty 2,
    ''' amount 100, FHQTZK 5, rate 1 → −2, −100, −5, and FHHeji = −100 − (−5) = −95.
    ''' </summary>
    Private Sub TuiDan()
        Dim i As Integer
        Try
            For i = 0 To m_Trans.m_Bill.DG.RowCount - 2
                m_Trans.m_Bill.DG.SetGridCellText(i, "FEQty", (-Val(m_Trans.m_Bill.DG.GetGridCellValue(i, "FEQty"))).ToString)
                m_Trans.m_Bill.DG.SetGridCellText(i, "FEAmount", (-Val(m_Trans.m_Bill.DG.GetGridCellValue(i, "FEAmount"))).ToString)
            Next
            m_Trans.m_Bill.SetHeadCtlText("FHQTZK", (-Val(m_Trans.m_Bill.GetHeadText("FHQTZK"))).ToString)
            Call Cal1110()
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try

    End Sub
    ''' <summary>
    ''' Writes each row's FEStPrice, rounded to 4 places. Rows without a size id use the plain store
    ''' price lookup, and rows with one use the lookup that also takes the colour. Any exception
    ''' shows the message and returns False, which stops ShouYin.
    ''' </summary>
    Private Function FillStorePrice() As Boolean
        Dim i As Integer
        Try

            For i = 0 To m_Trans.m_Bill.DG.RowCount - 2
                Dim FPrice As Double
                If Val(m_Trans.m_Bill.DG.GetGridCellValue(i, "FESize_FESizeID")) = 0 Then
                    FPrice = GetItemStorePrice(Val(m_Trans.m_Bill.DG.GetGridCellValue(i, "FEItemNo_FEItemNoID")), Val(m_Trans.m_Bill.DG.GetGridCellValue(i, "FEStNo_FEStNoID")))
                Else
                    FPrice = GetItemStorePriceFuZhuang(Val(m_Trans.m_Bill.DG.GetGridCellValue(i, "FEItemNo_FEItemNoID")), Val(m_Trans.m_Bill.DG.GetGridCellValue(i, "FEStNo_FEStNoID")), Val(m_Trans.m_Bill.DG.GetGridCellValue(i, "FEColorNo_FEColorNoID")))
                End If
                m_Trans.m_Bill.DG.SetGridCellText(i, "FEStPrice", RoundDec(FPrice, 4).ToString)
            Next
            Return True
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
            Return False
        End Try

    End Function
End Class
