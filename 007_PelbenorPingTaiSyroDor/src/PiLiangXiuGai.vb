Namespace Global.CalsaVan.PingTai.SoftTools

    ''' <summary>
    ''' Batch edit of a tree form (TreeDgCtl "BatchEdit"): one field of every record in the selected
    ''' group (FParentID = m_GroupID) gets the value typed. Fields offered: the head fields of the
    ''' template that are saved, shown, editable and plain (not picked from a list).
    ''' </summary>
    Public Class PiLiangXiuGai
        Inherits Form

        ''' <summary>
        ''' Must be set before the form loads, because Load and Apply read them: Fields reads the
        ''' first table of m_Bstemplate, and Apply reads FHeadTable from the first row of
        ''' m_Bstransaction's first table.
        ''' </summary>
        Public m_Bstemplate As DataSet
        Public m_Bstransaction As DataSet
        Public m_TempID As Integer
        ''' <summary>
        ''' The FParentID value the update matches; m_GroupNo and m_GroupName only fill the label.
        ''' </summary>
        Public m_GroupID As Integer
        Public m_GroupNo As String
        Public m_GroupName As String
        ''' <summary>
        ''' Becomes True only after Apply returns without an exception, so the caller can tell a
        ''' completed edit from a cancel.
        ''' </summary>
        Public m_OK As Boolean

        Private WithEvents CmbField As New ComboBox
        Private WithEvents TxtValue As New TextBox
        Private WithEvents BtnOK As New Button
        Private WithEvents BtnCancel As New Button
        Private LblGroup As New Label

        Public Sub New()
            Text = "批量修改"
            FormBorderStyle = FormBorderStyle.FixedDialog
            StartPosition = FormStartPosition.CenterParent
            MaximizeBox = False
            MinimizeBox = False
            ClientSize = New Size(340, 130)
            LblGroup.SetBounds(10, 10, 320, 20)
            Dim L1 As New Label : L1.Text = "字段" : L1.SetBounds(10, 40, 60, 20)
            Dim L2 As New Label : L2.Text = "新值" : L2.SetBounds(10, 70, 60, 20)
            CmbField.DropDownStyle = ComboBoxStyle.DropDownList
            CmbField.SetBounds(75, 37, 255, 22)
            CmbField.Name = "CmbField"
            TxtValue.SetBounds(75, 67, 255, 22)
            TxtValue.Name = "TxtValue"
            BtnOK.Text = "确定" : BtnOK.Name = "BtnOK" : BtnOK.SetBounds(170, 98, 75, 25)
            BtnCancel.Text = "取消" : BtnCancel.Name = "BtnCancel" : BtnCancel.SetBounds(255, 98, 75, 25)
            Controls.AddRange(New Control() {LblGroup, L1, L2, CmbField, TxtValue, BtnOK, BtnCancel})
            ' Enter clicks BtnOK and Esc clicks BtnCancel.
            AcceptButton = BtnOK
            CancelButton = BtnCancel
        End Sub

        Private Sub PiLiangXiuGai_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
            LblGroup.Text = m_GroupNo & " " & m_GroupName
            CmbField.DisplayMember = "HeadText"
            CmbField.ValueMember = "MapName"
            ' DisplayMember and ValueMember are set first, so SelectedValue is the MapName while
            ' the list shows HeadText.
            CmbField.DataSource = Fields()
        End Sub

        ''' <summary>The fields that can be batch-edited (see the class comment).</summary>
        Public Function Fields() As DataTable
            Dim Dt As New DataTable
            Dt.Columns.Add("HeadText")
            Dt.Columns.Add("MapName")
            ' With no template, the list is empty and nothing can be applied.
            If m_Bstemplate Is Nothing Then Return Dt
            Dim Row As DataRow
            For Each Row In m_Bstemplate.Tables(0).Rows
                ' Val("") is 0, so an empty flag counts as hidden, not editable or not saved.
                ' Example: a FPage 0 row with Visible 1, FReadOnly 0, NeedSave 1, empty
                ' SelFieldName and MapName "FNote" is offered, but the same row with a
                ' SelFieldName is not. FID and FParentID are never offered, since the update
                ' matches on FParentID.
                If Val(Row("FPage").ToString) = 0 AndAlso Val(Row("Visible").ToString) = 1 AndAlso Val(Row("FReadOnly").ToString) = 0 _
                   AndAlso Val(Row("NeedSave").ToString) = 1 AndAlso Row("SelFieldName").ToString = "" _
                   AndAlso String.Compare(Row("MapName").ToString, "FID", True) <> 0 AndAlso String.Compare(Row("MapName").ToString, "FParentID", True) <> 0 Then
                    Dt.Rows.Add(Row("HeadText").ToString, Row("MapName").ToString)
                End If
            Next
            Return Dt
        End Function

        ''' <summary>Sets Field to Value in every record of the group; returns the rows changed.</summary>
        Public Function Apply(ByVal Field As String, ByVal Value As String) As Integer
            ' Field is written into the SQL text itself, so only a name that Fields offers is
            ' accepted; any other name updates nothing and returns 0. Value and the group id go in
            ' as parameters.
            If Fields.Select("MapName='" & Field.Replace("'", "''") & "'").Length = 0 Then Return 0
            ' Throws if the transaction table has no row; BtnOK_Click catches it and shows it.
            Dim Table As String = m_Bstransaction.Tables(0).Rows(0)("FHeadTable").ToString
            Return Pelbenor.PingTai.BaseFunction.ExecParam("update " & Table & " set " & Field & "=@Value where FParentID=@GroupID", "@Value", Value, "@GroupID", m_GroupID)
        End Function

        Private Sub BtnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnOK.Click
            Try
                ' When no field is offered, the click does nothing and the dialog stays open.
                If CmbField.SelectedValue Is Nothing Then Exit Sub
                Dim n As Integer = Apply(CmbField.SelectedValue.ToString, TxtValue.Text.Trim)
                Pelbenor.PingTai.BaseFunction.ShowMsgBox("已修改" & n & "条记录", MsgBoxStyle.OkOnly)
                m_OK = True
                Close()
            Catch ex As Exception
                Pelbenor.PingTai.BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
            End Try
        End Sub

        Private Sub BtnCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnCancel.Click
            ' Closes without setting m_OK.
            Close()
        End Sub
    End Class

End Namespace
