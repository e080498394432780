' Sets up a form that reads the transaction definition for a template ID, builds the tab-page list
' and hands it to CsTab before starting it. Toolbar clicks then go to CsTab for save, add and
' copy, to a Word template object for print and preview, or to an attachment form. A five-second
' timer quits Word after each print. The window size and the grid column widths are written to an
' INI file under the form name plus the template ID when the form closes, and read back when it
' loads.
Imports CalsaVan.PingTai.SoftTools
Imports System.Windows.Forms
Imports Pelbenor.PingTai.PelbeNorEnum
Partial Public Class BaseTabToolStrip
    ''' <summary>
    ''' Built by PackageHeadTextEx on the first print and reused for every later print from this
    ''' form.
    ''' </summary>
    Public m_headcol As Collection
    ''' <summary>
    ''' Set to True only while Run is working; the Finally block clears it even when Run fails.
    ''' </summary>
    Dim m_Loading As Boolean '是否正在装载窗口
    ''' <summary>
    ''' Save adds tgroup statements here for FType -9, each after a vbNewLine; nothing in this class
    ''' clears it.
    ''' </summary>
    Public m_SaveSqlBefore As String   '保存时在前面插入的语句
    Public m_SaveSqlAfter As String   '保存时在后面插入的语句

    ''' <summary>
    ''' Copied from CsTab on each Save click, then used as FNo in tgroup and as FHBillNo for the
    ''' attachment form.
    ''' </summary>
    Public m_FNo As String  '单号
    Public m_ParentID As Integer            '父节点ID
    Public m_ParentFNo As String           '父节点代码

    ''' <summary>
    ''' Needed only for FType -9 saves, where the FID of its first row is written into the FType
    ''' column of tgroup.
    ''' </summary>
    Public m_ParentBsTransactionDs As DataSet                '父窗口事物组件dataset

    ''' <summary>
    ''' Late-bound Word template object, kept between calls so the timer or the next print can quit
    ''' it.
    ''' </summary>
    Private m_PrintObj As Object
    Private m_FTaoDaFileNameValue As String      '定义一个套打文件
    Public Property m_FTaoDaFileName() As String
        Get
            Return m_FTaoDaFileNameValue
        End Get
        Set(ByVal Value As String)
            m_FTaoDaFileNameValue = Value
        End Set
    End Property


    ''' <summary>
    ''' The caller must set m_TempID and any ready-made datasets or m_ParCol first; every CsTab
    ''' field is assigned before CsTab.Run is called at the end.
    ''' </summary>
    Public Sub Run()
        Try

            InitRun()
            AddButton(g_ButtonDs_112)
            m_Loading = True

            CsTab.m_FTabCtlType = TabCtlType.Seven
            CsTab.m_ParentID = m_ParentID
            CsTab.m_ParentFNo = m_ParentFNo
            ' The first row must exist; CStr on a DBNull FDescription or FTaoDa throws, and the
            ' Catch below shows that as a message.
            If m_BsTransactionDs Is Nothing Then
                m_BsTransactionDs = BaseFunction.GetBsTransaction(m_TempID)
            End If
            Me.Text = CStr(m_BsTransactionDs.Tables(0).Rows(0).Item("FDescription"))
            m_FTaoDaFileName = CStr(m_BsTransactionDs.Tables(0).Rows(0).Item("FTaoDa"))
            If m_ParCol Is Nothing Then
                m_ParCol = New Hashtable
            End If
            ' A caller-supplied TabCol skips both template queries, so CsTab's template and
            ' transaction datasets are not assigned here.
            If m_ParCol.Contains("TabCol") Then
                CsTab.m_TabCol = DirectCast(m_ParCol("TabCol"), Collection)
            Else

                If m_BsTemplateDs Is Nothing Then
                    m_BsTemplateDs = BaseFunction.GetDataSet("select * from bstemplate where ftype=" & m_TempID & " order by fpage,fid", "DefaultTable")
                End If

                CsTab.m_BsTemplateDs = m_BsTemplateDs
                CsTab.m_BsTransactionDs = m_BsTransactionDs
                ' Group rows are ftype -12 rows whose SelItemCls equals this template ID, and each
                ' one becomes one tab entry.
                Dim dsTempGroup As DataSet = BaseFunction.GetDataSet("select * from bstemplate where SelItemCls='" & m_TempID & "' and ftype=-12 order by fpage,fid", "DefaultTable")

                Dim intCol As Integer
                Dim col As New Collection
                ' For example, group rows with FPage 1 and 2 give two hashtables that share the
                ' same datasets; with no group rows there is a single entry with FPage 0.
                If dsTempGroup.Tables(0).Rows.Count > 0 Then
                    For intCol = 0 To dsTempGroup.Tables(0).Rows.Count - 1
                        Dim ht As New Hashtable
                        ht("FPage") = dsTempGroup.Tables(0).Rows(intCol).Item("FPage")
                        ht("TempID") = m_TempID
                        ht("BsTransactionDs") = m_BsTransactionDs
                        ht("BsTemplateDs") = m_BsTemplateDs
                        col.Add(ht)
                    Next
                Else
                    Dim ht As New Hashtable
                    ht("FPage") = 0
                    ht("TempID") = m_TempID
                    ht("BsTransactionDs") = m_BsTransactionDs
                    ht("BsTemplateDs") = m_BsTemplateDs
                    col.Add(ht)
                End If

                CsTab.m_TabCol = col
            End If

            CsTab.m_TempID = m_TempID
            CsTab.m_ParCol = m_ParCol
            CsTab.m_FID = m_FID
            CsTab.Run()
        Catch ex As Exception
            BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        Finally
            m_Loading = False
        End Try

    End Sub


    Private Sub BaseTabToolStrip_AEVTsItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean) Handles MyBase.AEVTsItemClicked
        Try
            ' Exits closes the form, but execution still falls into both Select blocks, and
            ' neither of them matches it.
            If e.ClickedItem.Name = "Exits" Then
                Me.Close()
            End If
            Select Case e.ClickedItem.Name
                Case "Save"   '保存单据到数据库
                    If CsTab.m_LockBill Then
                        BaseFunction.ShowMsgBox("不能进行操作", MsgBoxStyle.OkOnly)
                        Exit Sub
                    End If

                    ' With no right code set, the default is the template ID plus "_003" (template
                    ' 25 gives "25_003"), and the field keeps it; template 0 skips the check.
                    If m_QueryRightNo = "" And Not m_TempID = 0 Then
                        m_QueryRightNo = m_TempID.ToString + "_003"
                    End If
                    If m_QueryRightNo <> "" Then
                        If Not BaseFunction.CheckRightEx(m_QueryRightNo, m_RightListDs, m_RightGrandDs) Then Exit Sub
                    End If
                    m_FID = CsTab.m_FID
                    m_FNo = CsTab.m_FNo

                    ' The delete followed by the insert replaces the tgroup row for this FID;
                    ' single quotes in FNo and in the FHName cell text are doubled.
                    If m_BsTransactionDs.Tables(0).Rows(0).Item("FType") = -9 Then
                        m_SaveSqlBefore = m_SaveSqlBefore & vbNewLine & "delete from tgroup where fid=" & m_FID
                        m_SaveSqlBefore = m_SaveSqlBefore & vbNewLine & "insert into tgroup(FID,FNo,FName,FType,FParentID,FVisible) values(" & m_FID & ",'" & Replace(m_FNo, "'", "''") & "','" & Replace(CsTab.GetGridListCellText("FHName").Trim, "'", "''") & "'," &
                                        m_ParentBsTransactionDs.Tables(0).Rows(0).Item("FID") & "," & m_ParentID & ",1)"
                    End If

                    ' bCancel comes ByRef from the raising event, and this handler never sets it.
                    If Not bCancel Then
                        CsTab.Save()
                    End If
                Case "Add"   '添加单据
                    CsTab.AddNew()
                ' Delete and Setup have no action here.
                Case "Delete"   '删除单据

                Case "Setup"      '设置

                Case "PrintPreView"    '打印预览
                    PrintFile(1)
                Case "Print"     '打印
                    PrintFile(0)
                    ' Only a real print starts the timer; a preview leaves Word open until the
                    ' next print request.
                    Timer1.Interval = 5000
                    Timer1.Start()

            End Select
            ' A separate Select, so these two items are handled whatever the first block did.
            Select Case e.ClickedItem.Name
                Case "FuJian"    '附件管理
                    ShowFuJian()
                Case "Copy"
                    CsTab.CopyBill()
            End Select

        Catch ex As Exception
            BaseFunction.ShowMsgBox(ex.ToString, vbCritical)
        End Try
    End Sub
    ''' <summary>
    ''' FType 1 previews and any other value prints; the print right, the template name and CsTab
    ''' data are checked in that order.
    ''' </summary>
    Private Sub PrintFile(ByVal FType As Integer)

        If Not BaseFunction.CheckRightEx(m_PrintRight, m_RightListDs, m_RightGrandDs) Then Exit Sub

        If Me.m_FTaoDaFileName = "" Then
            BaseFunction.ShowMsgBox("还没有指定套打模板，请先指定模板", MsgBoxStyle.OkOnly)
            Exit Sub
        End If


        If CsTab.m_DT Is Nothing Then
            BaseFunction.ShowMsgBox("请保存数据后再打印", MsgBoxStyle.OkOnly)
            Exit Sub
        End If


        ' While a print waits for Timer1 to quit Word, further print and preview requests are
        ' ignored. The object a preview leaves (preview does not start the timer) is quit here.
        If Not (m_PrintObj Is Nothing) AndAlso Timer1.Enabled Then
            Exit Sub
        End If
        If Not (m_PrintObj Is Nothing) Then m_PrintObj.QuitWord()

        ' m_PrintObj is typed Object, so these member calls are resolved at run time.
        m_PrintObj = New Pelbenor.PingTai.SelvaBex.TaoDaWord
        Try

        m_PrintObj.m_TemLateName = m_FTaoDaFileName
        m_PrintObj.OpenWord()
        If FType = 1 Then
            m_PrintObj.OpenDoc(True)
        Else
            m_PrintObj.OpenDoc(False)
        End If
        ' The fields the template's #HeadText# markers take, from every page of the template.
        If m_headcol Is Nothing Then m_headcol = BaseFunction.PackageHeadTextEx(m_TempID)
        m_PrintObj.FillDate(CsTab.m_DT, m_headcol)
        If FType = 1 Then
            m_PrintObj.PrintPreview()
        Else
            m_PrintObj.PrintDoc()
        End If
        Catch
            Try
                m_PrintObj.QuitWord()
            Catch
            End Try
            m_PrintObj = Nothing
            Throw
        End Try

    End Sub

    Private Sub ShowFuJian()
        Try
            ' m_FID is zero until a Save click copies the ID from CsTab.
            If m_FID = 0 Then
                BaseFunction.ShowMsgBox("必须先保存单据", MsgBoxStyle.OkOnly)
                Exit Sub
            End If
            Dim Util As New Pelbenor.PingTai.SyroDor.ClsPub
            Dim ht As New Hashtable
            ht("FHTempID") = m_TempID
            ht("FHBillID") = m_FID
            ht("m_ModifyRight") = m_ModifyRight
            ' The delete right follows the same pattern as the save right, with "_004" in place of
            ' "_003".
            ht("m_DeleteRight") = m_TempID.ToString + "_004"
            ht("m_RightListDs") = m_RightListDs
            ht("m_RightGrandDs") = m_RightGrandDs
            ht("FHBillNo") = m_FNo
            Util.ShowFrom(CType(Nothing, Windows.Forms.Form), True, "FuJianGuanLi" & m_TempID.ToString, -117, ht)
        Catch ex As Exception
            BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Stop is reached only when a print object is present, and it clears that object so each print
    ''' is quit once.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Try
            If Not (m_PrintObj Is Nothing) Then
                m_PrintObj.QuitWord()
                m_PrintObj = Nothing
                Timer1.Stop()
            End If
        Catch ex As Exception
            BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    Private Sub BaseTabToolStrip_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        Try
            Dim m_FormInfo As String
            ' A minimized form stores its RestoreBounds, so the normal size is kept, for example
            ' "800,600".
            m_FormInfo = IIf(Me.WindowState = FormWindowState.Minimized, Me.RestoreBounds.Width & "," & Me.RestoreBounds.Height, Me.Width & "," & Me.Height)
            ' Keyed by form name plus template ID, so each template keeps its own size and column
            ' widths.
            BaseFunction.SaveSettingIniFile(m_Path, m_Section, Me.Name & m_TempID.ToString, m_FormInfo)
            CsTab.SaveDGColWidth(Me.Name & m_TempID.ToString, m_Section)
        Catch ex As Exception

        End Try
    End Sub
    Private Sub BaseTabToolStrip_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Dim m_FormInfo As String
            m_FormInfo = BaseFunction.GetIniFileInfo(m_Path, m_Section, Me.Name & m_TempID.ToString)
            If Not m_FormInfo = "" Then
                Dim d As Double
                d = Val(BaseFunction.GetTextNo(m_FormInfo, ","))
                ' Stored widths of 50 or less and heights of 30 or less are ignored, and so is
                ' text that Val reads as 0, so the designer size stays in those cases.
                If d > 50 Then
                    Me.Width = d
                End If
                d = Val(BaseFunction.GetTextName(m_FormInfo, ","))
                If d > 30 Then
                    Me.Height = d
                End If
            End If
            CsTab.SetDGColWidth(Me.Name & m_TempID.ToString, m_Section)
        Catch ex As Exception

        End Try
    End Sub

End Class
