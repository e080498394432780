''' <summary>
''' Shows a TreeDg control inside a split container and remembers the split orientation and splitter
''' distance in an INI file next to the executable, in a section per template ID. Load, Shown and
''' FormClosing all read m_Path and m_Section, which only Run sets, so Run must be called before the
''' form is shown. Load restores the orientation, Shown restores the distance, and FormClosing saves
''' both, ignoring any errors.
''' </summary>
Public Class BaseTreeDgText

    Private Sub BaseTreeDgText_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            If SplitContainer1.Orientation = Orientation.Vertical Then
                SaveSettingIniFile(m_Path, m_Section, "Orientation", "Vertical")
            Else
                SaveSettingIniFile(m_Path, m_Section, "Orientation", "Horizontal")
            End If
            ' The key is prefixed with the form name, so each form keeps its own distance within
            ' the section.
            SaveSettingIniFile(m_Path, m_Section, Me.Name + "SplitterDistance", SplitContainer1.SplitterDistance.ToString())
        Catch ex As Exception
        End Try
    End Sub

    Private Sub BaseTreeDgText_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            Dim temstrq As String
            temstrq = GetIniFileInfo(m_Path, m_Section, "Orientation")
            ' Any other stored value leaves the designer's orientation in place.
            If temstrq = "Vertical" Then
                SplitContainer1.Orientation = Orientation.Vertical
            End If
            If temstrq = "Horizontal" Then
                SplitContainer1.Orientation = Orientation.Horizontal
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub SplitMenu_ItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles SplitMenu.ItemClicked
        ' Only the item named ToolStripMenuItem1 picks vertical; any other item picks horizontal.
        ' The choice is written to the file only when the form closes.
        If e.ClickedItem.Name = "ToolStripMenuItem1" Then
            SplitContainer1.Orientation = Orientation.Vertical
        Else
            SplitContainer1.Orientation = Orientation.Horizontal
        End If
    End Sub

    Private Sub BaseTreeDgText_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        Try
            Dim temstrq As String
            temstrq = GetIniFileInfo(m_Path, m_Section, Me.Name + "SplitterDistance")
            ' Val turns text that isn't a number into 0, so bad values and distances of 10 or less
            ' are ignored. For example, "250" applies 250.
            If Val(temstrq) > 10 Then
                SplitContainer1.SplitterDistance = CInt(Val(temstrq))
            End If
        Catch ex As Exception

        End Try
    End Sub

    Public Sub Run()
        Try
            m_BillLoading = True
            m_Path = Application.StartupPath & "\FormSeting.ini"
            ' For example, m_TempID 12 gives the section "BaseTreeDgText12".
            m_Section = "BaseTreeDgText" + CStr(m_TempID)

            If m_BsTransactionDs Is Nothing Then
                m_BsTransactionDs = GetBsTransaction(m_TempID)
            End If
            ' An empty first table throws here; the Catch below shows the error.
            Me.Text = CStr(m_BsTransactionDs.Tables(0).Rows(0).Item("FDescription"))
            If m_BsTemplateDs Is Nothing Then
                m_BsTemplateDs = GetDataSet("select * from bstemplate where ftype=" + CStr(m_TempID) + " and Visible=1 order by fpage,fid", "DefaultTable")
            End If
            ' Val turns a non-numeric SelItemCls value into 0.
            TreeDg.m_TempID = CInt(Val(GetDsRowIndexValue(m_BsTemplateDs.Tables(0), "FPage", "0", "SelItemCls")))

            TreeDg.m_ParCol = m_ParCol
            TreeDg.TS = TS
            TreeDg.run()

        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub


End Class
