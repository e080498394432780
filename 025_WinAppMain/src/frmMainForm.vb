' Builds a three-level menu from the rows of the first table in m_ManuDs, where each row's
' FParentID holds the FID of its parent and "0" marks a top-level entry. INit fills TS with the
' top-level entries. Clicking one of them fills TS1 with its children, and clicking a TS1 entry
' fills TS2 with that entry's children. A click on any of the three strips raises ManuItemClick so
' the host can act on the chosen item. m_ManuDs must be assigned before INit runs and before any
' strip is clicked.
Imports BaseFunction.BaseFunction

Public Class frmMainForm
    Public Event ManuItemClick(ByVal sender As Object, ByVal e As Object, ByVal FType As Integer)
    ''' <summary>
    ''' Menu source, read by INit and by all three click handlers and never changed by them.
    ''' </summary>
    Public m_ManuDs As DataSet

    Public Sub INit()
        Try
            Me.TS.Items.Clear()
            ' Header item named 0, so the click handlers' Val(...) > 0 test lists nothing for it.
            Dim mCWF As ToolStripItem = TS.Items.Add("一级菜单", Me.Ilst.Images(21))
            mCWF.Name = 0
            mCWF.ForeColor = Color.White
            TS.LayoutStyle = ToolStripLayoutStyle.Flow
            DirectCast(TS.LayoutSettings, FlowLayoutSettings).FlowDirection = FlowDirection.TopDown

            TS1.LayoutStyle = ToolStripLayoutStyle.Flow
            DirectCast(TS1.LayoutSettings, FlowLayoutSettings).FlowDirection = FlowDirection.TopDown

            TS2.LayoutStyle = ToolStripLayoutStyle.Flow
            DirectCast(TS2.LayoutSettings, FlowLayoutSettings).FlowDirection = FlowDirection.TopDown
            ' With no DataSet or no rows, TS keeps only its header.
            If Not m_ManuDs Is Nothing AndAlso m_ManuDs.Tables(0).Rows.Count > 0 Then
                Dim idx As Integer
                For idx = 0 To m_ManuDs.Tables(0).Rows.Count - 1
                    ' Top-level rows are those whose FParentID is exactly "0". Their FID becomes
                    ' the item Name that TS_ItemClicked matches against child rows.
                    If GetDsValue(m_ManuDs, idx, "FParentID") = "0" Then
                        mCWF = TS.Items.Add(m_ManuDs.Tables(0).Rows(idx).Item("FName"), Me.Ilst.Images(20))
                        mCWF.Name = m_ManuDs.Tables(0).Rows(idx).Item("FID")
                        mCWF.ForeColor = Color.White
                        mCWF.BackColor = Color.Red
                    End If
                Next
            End If
            TS.BackColor = System.Drawing.Color.Red


            ' The lower levels start empty and stay empty until a top-level item is clicked.
            TS1.Items.Clear()
            TS2.Items.Clear()


            Label1.Text = GetCustName()
            Label2.Text = "示例软件有限公司(www.vendor.example)"
            ' If the message object cannot be created or read, the exception is swallowed and the
            ' fallback text above stays.
            Try
                Dim newMSG As New OEMMessage.MSG
                Label2.Text = newMSG.CompanyName & "(" & newMSG.WebSite & ")"
            Catch ex As Exception

            End Try

            ' The form is maximized first so that Me.Height is the maximized height. For example,
            ' a height of 900 puts Label2 at 800 and Label1 at 450.
            Me.WindowState = FormWindowState.Maximized
            Label2.Top = Me.Height - 100
            Label1.Top = Me.Height / 2

        Catch ex As Exception
            BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    Private Sub frmMainForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Private Sub TS2_ItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles TS2.ItemClicked
        ' Third-level clicks only forward the click. FType is 2 in all three handlers.
        RaiseEvent ManuItemClick(sender, e, 2)
    End Sub


    Private Sub TS_ItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles TS.ItemClicked


        Try

            ' Both lower strips are cleared so a third level left from an earlier selection does
            ' not stay visible.
            TS1.Items.Clear()
            TS2.Items.Clear()
            If Val(e.ClickedItem.Name) > 0 AndAlso Not m_ManuDs Is Nothing AndAlso m_ManuDs.Tables(0).Rows.Count > 0 Then
                Dim isAdded As Boolean
                Dim idx As Integer
                Dim mCWF As ToolStripItem
                For idx = 0 To m_ManuDs.Tables(0).Rows.Count - 1
                    ' Matching is a string comparison with Name. Clicking an item named "12"
                    ' collects every row whose FParentID is "12", in table order.
                    If GetDsValue(m_ManuDs, idx, "FParentID") = e.ClickedItem.Name Then
                        ' The header is added once, and only when at least one child exists, so a
                        ' leaf item leaves TS1 empty.
                        If isAdded = False Then
                            mCWF = TS1.Items.Add("二级菜单", Me.Ilst.Images(21))
                            mCWF.Name = 0
                            mCWF.ForeColor = Color.White
                            mCWF.Tag = 0
                            isAdded = True
                        End If
                        mCWF = TS1.Items.Add(m_ManuDs.Tables(0).Rows(idx).Item("FName"), Me.Ilst.Images(20))
                        mCWF.Name = m_ManuDs.Tables(0).Rows(idx).Item("FID")
                        mCWF.ForeColor = Color.White
                        ' FTransID is carried in Tag for whoever handles ManuItemClick. Header
                        ' items carry 0.
                        mCWF.Tag = GetDsValue(m_ManuDs, idx, "FTransID")
                    End If
                Next
            End If
            ' Raised after TS1 is filled, including when the header or a leaf item was clicked.
            RaiseEvent ManuItemClick(sender, e, 2)

        Catch ex As Exception
            BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    Private Sub TS1_ItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles TS1.ItemClicked
        Try


            ' Only the third level is cleared, so TS1 keeps the current second-level list.
            TS2.Items.Clear()
            If Val(e.ClickedItem.Name) > 0 AndAlso Not m_ManuDs Is Nothing AndAlso m_ManuDs.Tables(0).Rows.Count > 0 Then
                Dim isAdded As Boolean
                Dim idx As Integer
                Dim mCWF As ToolStripItem
                For idx = 0 To m_ManuDs.Tables(0).Rows.Count - 1
                    If GetDsValue(m_ManuDs, idx, "FParentID") = e.ClickedItem.Name Then
                        If isAdded = False Then
                            mCWF = TS2.Items.Add("三级菜单", Me.Ilst.Images(21))
                            mCWF.Name = 0
                            mCWF.ForeColor = Color.White
                            mCWF.Tag = 0
                            isAdded = True
                        End If
                        mCWF = TS2.Items.Add(m_ManuDs.Tables(0).Rows(idx).Item("FName"), Me.Ilst.Images(20))
                        mCWF.Name = m_ManuDs.Tables(0).Rows(idx).Item("FID")
                        mCWF.ForeColor = Color.White
                        mCWF.Tag = GetDsValue(m_ManuDs, idx, "FTransID")
                    End If
                Next
            End If
            ' Raised after TS2 is filled, including when nothing was listed.
            RaiseEvent ManuItemClick(sender, e, 2)

        Catch ex As Exception
            BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub
End Class
