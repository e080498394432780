' Lets the user reorder the visible column headings held in HeadCol and writes that order to the
' bstemplate table. Loading fills lvHead with one item per visible heading, tagged with its
' MapName. The up and down buttons swap neighbouring items. Saving turns each item's list position
' into a findex update and finds the heading's FPage through its tag. HeadCol must be set before
' the form loads.
Imports Pelbenor.PingTai.BaseFunction

Public Class frmPrintSetup
    Public m_FType As Integer
    ''' <summary>
    ''' Entries are read by the keys Visible, HeadText, MapName, FPage and FType, and are indexed
    ''' from 1 as in a Collection.
    ''' </summary>
    Public HeadCol As Collection

    Private Sub frmPrintSetup_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            FillMsGrid()
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    Private Sub FillMsGrid()
        lvHead.Columns(0).Width = lvHead.Width
        With lvHead
            .Items.Clear()
            For i As Integer = 1 To Me.HeadCol.Count
                ' Headings with Visible 0 get no list item, so list positions count visible
                ' headings only.
                If HeadCol(i).Item("Visible") = 0 Then Continue For
                Dim m_Item As ListViewItem
                m_Item = .Items.Add(HeadCol(i).Item("HeadText"))
                ' GetHeadFPage later matches this MapName to find the heading's page.
                m_Item.Tag = HeadCol(i).Item("MapName")
            Next
        End With

    End Sub

    ''' <summary>
    ''' Scans the visible entries in collection order and returns the FPage of the first whose
    ''' MapName equals the given value, or Nothing when none matches.
    ''' </summary>
    Private Function GetHeadFPage(ByVal MapName As Object) As Object
        For j As Integer = 1 To HeadCol.Count
            If HeadCol(j).Item("Visible") <> 0 AndAlso Object.Equals(HeadCol(j).Item("MapName"), MapName) Then Return HeadCol(j).Item("FPage")
        Next
        Return Nothing
    End Function

    Private Sub SaveSetToInitFile()
        Dim i As Integer
        Dim mSQL As String
        Try
            For i = 0 To lvHead.Items.Count - 1
                ' Keeps the list position within the size of the collection.
                If i >= HeadCol.Count Then
                Else
                    ' The list index becomes findex, so the top item gets 0. Single quotes in the
                    ' heading are doubled so it stays inside the SQL literal. FType is taken from
                    ' the first entry for every row.
                    mSQL = mSQL + "update bstemplate set findex=" & i & " where HeadText='" & Replace(lvHead.Items(i).Text, "'", "''") & "' and Ftype=" & HeadCol.Item(1).Item("FType") & " and fpage=" & GetHeadFPage(lvHead.Items(i).Tag) & vbCrLf
                End If
            Next
            ' Hidden headings get findex 10000, which places them after every visible one.
            mSQL = mSQL + "update bstemplate set findex=10000 where Visible=0 and Ftype=" & HeadCol.Item(1).Item("FType") & vbCrLf
            ' The batch runs only when GetUserID returns "Admin". For any other user nothing is
            ' saved, though the form still closes.
            If GetUserID() = "Admin" Then
                ExecNoReturn(mSQL)
            End If
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Swaps the focused item's text, tag and check state with the item above it, then moves focus
    ''' and selection there, so repeated clicks keep moving the same heading. For example, index 2
    ''' trades contents with index 1, and index 1 becomes focused. At index 0 only the selection is
    ''' cleared.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Try
            '上   
            If (Me.lvHead.FocusedItem Is Nothing) Then
                Exit Sub
            End If
            Dim HeadTxt As String
            Dim MapName As String, Findex As Integer, m_Checked As Boolean

            HeadTxt = Me.lvHead.FocusedItem.Text
            MapName = Me.lvHead.FocusedItem.Tag
            Findex = Me.lvHead.FocusedItem.Index
            m_Checked = Me.lvHead.FocusedItem.Checked

            Me.lvHead.FocusedItem.Selected = False
            If Findex - 1 >= 0 Then
                Me.lvHead.FocusedItem.Text = Me.lvHead.Items(Findex - 1).Text
                Me.lvHead.FocusedItem.Tag = Me.lvHead.Items(Findex - 1).Tag
                Me.lvHead.FocusedItem.Checked = Me.lvHead.Items(Findex - 1).Checked


                Me.lvHead.Items(Findex - 1).Text = HeadTxt
                Me.lvHead.Items(Findex - 1).Tag = MapName
                Me.lvHead.Items(Findex - 1).Checked = m_Checked

                Me.lvHead.Items(Findex - 1).Focused = True
                Me.lvHead.Items(Findex - 1).Selected = True
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Mirrors Button1_Click but swaps with the item below, so the last item stays where it is.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Try
            '下
            If (Me.lvHead.FocusedItem Is Nothing) Then
                Exit Sub
            End If
            Dim HeadTxt As String
            Dim MapName As String, Findex As Integer, m_Checked As Boolean

            HeadTxt = Me.lvHead.FocusedItem.Text
            MapName = Me.lvHead.FocusedItem.Tag
            Findex = Me.lvHead.FocusedItem.Index
            m_Checked = Me.lvHead.FocusedItem.Checked

            Me.lvHead.FocusedItem.Selected = False
            If Findex + 1 <= Me.lvHead.Items.Count - 1 Then
                Me.lvHead.FocusedItem.Text = Me.lvHead.Items(Findex + 1).Text
                Me.lvHead.FocusedItem.Tag = Me.lvHead.Items(Findex + 1).Tag
                Me.lvHead.FocusedItem.Checked = Me.lvHead.Items(Findex + 1).Checked


                Me.lvHead.Items(Findex + 1).Checked = m_Checked
                Me.lvHead.Items(Findex + 1).Text = HeadTxt
                Me.lvHead.Items(Findex + 1).Tag = MapName
                Me.lvHead.Items(Findex + 1).Focused = True
                Me.lvHead.Items(Findex + 1).Selected = True
            End If
        Catch ex As Exception

        End Try

    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click

        Me.Close()
    End Sub

    ''' <summary>
    ''' Saves the order and then closes, whereas Button4 closes without saving.
    ''' </summary>
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click

        SaveSetToInitFile()
        Me.Close()
    End Sub

End Class
