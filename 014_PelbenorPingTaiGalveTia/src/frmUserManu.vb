' Lets the current user reorder and remove entries in their personal menu list. InitData fills
' lvHead from PelbeNorUseMenu joined to tgroup for g_UserFID, in FHIndex order, and keeps each
' menu FID in the item's Tag. The up and down buttons swap entries on screen only. Button3 writes
' every item's current position back as FHIndex, while Button5 deletes the focused entry from the
' database at once.
Imports Pelbenor.PingTai.BaseFunction
Imports Pelbenor.PingTai.PelbeNorEnum
Public Class frmUserManu

    Private Sub frmUserManu_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Widens the single column to the list's width so the names fill the control.
        Me.lvHead.Columns(0).Width = Me.lvHead.Width
        InitData()
    End Sub

    Private Sub InitData()
        Try
            ' FHMenuID links to tgroup.FID, and sorting by FHIndex shows the order that Save last
            ' wrote.
            Dim mqIDHead = "select b.* from PelbeNorUseMenu a,tgroup b where " & _
                "a.FHUserID=" & g_UserFID & " and a.fhmenuid=b.fid order by a.FHIndex"
            Dim tbHead As DataTable = GetDataTable(mqIDHead, "DefaultTable")
            Dim lvi As Object
            Me.lvHead.Items.Clear()
            For i As Integer = 0 To tbHead.Rows.Count - 1
                lvi = Me.lvHead.Items.Add(tbHead.Rows(i)("FName"))
                ' The FID kept in Tag is the key that Save and Button5 use as FHMenuID.
                lvi.Tag = tbHead.Rows(i)("FID")
            Next
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    ''' <summary>
    ''' Moves the focused entry down by swapping its text, tag and checked state with the next item,
    ''' not by moving the item objects. For example, with focus at index 2 of 5, items 2 and 3 swap
    ''' contents and focus moves to 3.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Try
            If Me.lvHead.FocusedItem Is Nothing Then Exit Sub
            Dim str As String
            Dim s1 As String
            Dim ind As Integer
            Dim b1 As Boolean
            s1 = lvHead.FocusedItem.Text
            str = lvHead.FocusedItem.Tag
            ind = lvHead.FocusedItem.Index
            b1 = lvHead.FocusedItem.Checked
            ' Deselects the old position first so the selection follows the moved entry; on the
            ' last item only this deselect happens.
            lvHead.FocusedItem.Selected = False
            If (ind + 1) <= lvHead.Items.Count - 1 Then
                lvHead.FocusedItem.Text = lvHead.Items.Item(ind + 1).Text
                lvHead.FocusedItem.Tag = lvHead.Items.Item(ind + 1).Tag
                lvHead.FocusedItem.Checked = lvHead.Items.Item(ind + 1).Checked
                lvHead.Items.Item(ind + 1).Checked = b1
                lvHead.Items.Item(ind + 1).Text = s1
                lvHead.Items.Item(ind + 1).Tag = str
                lvHead.Items.Item(ind + 1).Focused = True
                lvHead.Items.Item(ind + 1).Selected = True
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Mirror of Button2 that swaps with the previous item; at index 0 nothing moves.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Try
            If Me.lvHead.FocusedItem Is Nothing Then Exit Sub
            Dim str As String
            Dim s1 As String
            Dim ind As Integer
            Dim b1 As Boolean
            s1 = lvHead.FocusedItem.Text
            str = lvHead.FocusedItem.Tag
            ind = lvHead.FocusedItem.Index
            b1 = lvHead.FocusedItem.Checked
            lvHead.FocusedItem.Selected = False
            If (ind - 1) >= 0 Then
                lvHead.FocusedItem.Text = lvHead.Items.Item(ind - 1).Text
                lvHead.FocusedItem.Tag = lvHead.Items.Item(ind - 1).Tag
                lvHead.FocusedItem.Checked = lvHead.Items.Item(ind - 1).Checked
                lvHead.Items.Item(ind - 1).Text = s1
                lvHead.Items.Item(ind - 1).Tag = str
                lvHead.Items.Item(ind - 1).Checked = b1
                lvHead.Items.Item(ind - 1).Focused = True
                lvHead.Items.Item(ind - 1).Selected = True
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        ' Closes without saving, so any reordering since the last save is lost.
        Me.Close()
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Try
            ' Save shows its own error and rethrows, and the empty catch here keeps the form open
            ' when saving fails.
            Save()
            Me.Close()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub Save()
        Dim ind As Integer
        Dim str As String = ""
        Try
            If lvHead.Items.Count = 0 Then Exit Sub
            ' Each item's list position becomes its FHIndex. For example, three items give three
            ' updates with FHIndex 0, 1 and 2, joined by line breaks and sent in a single
            ' ExecNoReturn call.
            For ind = 0 To lvHead.Items.Count - 1
                str = str & vbCrLf & _
                    "update PelbeNorUseMenu set FHIndex=" & ind & " where FHUserID=" & _
                    g_UserFID & " and FHMenuID=" & lvHead.Items(ind).Tag
            Next
            ExecNoReturn(str)
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
            Throw
        End Try
    End Sub

    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        Try
            Dim str As String = ""
            If lvHead.FocusedItem Is Nothing Then Exit Sub
            str = "delete from PelbeNorUseMenu where FHMenuID=" & lvHead.FocusedItem.Tag & _
                    " and FHUserID=" & g_UserFID
            ' The database delete runs before the list item is removed, so if it throws, the entry
            ' stays visible.
            ExecNoReturn(str)
            lvHead.FocusedItem.Remove()
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub
End Class
