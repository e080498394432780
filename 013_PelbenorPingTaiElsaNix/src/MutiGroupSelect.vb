' Shows a checkbox tree of tgroup rows whose ftype equals m_TempID so the caller can pick several
' groups. On load a root node tagged 0 is built, and ExpandNode walks down by querying the
' children whose fparentid equals each node's Tag. Checking or unchecking a node pushes the same
' state to its descendants. OK collects every checked node, root included, into m_DataCol and sets
' m_Selected to 1, while Button2 sets it to 0. The caller sets m_TempID before the form loads and
' reads m_Selected and m_DataCol after it closes.
Imports Pelbenor.PingTai.BaseFunction
Imports Pelbenor.PingTai.PelbeNorPublicEnum
Public Class MutiGroupSelect
    ''' <summary>
    ''' Group type key, used both for GetBsTransaction and as the ftype filter in every tgroup
    ''' query, so it must be set before Load.
    ''' </summary>
    Public m_TempID As Integer
    ''' <summary>
    ''' 1 after OK, 0 after Button2; it also stays 0 if the form is closed any other way.
    ''' </summary>
    Public m_Selected As Integer
    Public m_Ht As New Hashtable  '返回信息
    Private m_Bstransaction As DataSet
    ''' <summary>
    ''' Filled only by PackageData, with one Hashtable per checked node in depth-first order.
    ''' </summary>
    Public m_DataCol As New Collection

    Private Sub MutiGroupSelect_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.TV.CheckBoxes = True
            m_Bstransaction = BaseFunction.GetBsTransaction(m_TempID)

            Dim DS As DataSet = GetDataSet("select * from tgroup where fparentid=0 and ftype=" & m_TempID & " order by fno", "DefaultTable")

            ' The root caption comes from the first row of the first table; an empty result
            ' throws, and the Catch below shows the error.
            Dim TempNode As TreeNode = Me.TV.Nodes.Add(m_Bstransaction.Tables(0).Rows(0)("FDescription"))
            TempNode.ImageIndex = 0
            TempNode.SelectedImageIndex = 0
            ' Tag 0 makes ExpandNode query fparentid=0, which gives the top-level groups.
            TempNode.Tag = 0
            ' ExpandNode adds the top-level groups (fparentid 0) itself; adding DS here as well listed them twice.
            ExpandNode(TempNode)
            Me.TV.Nodes(0).Expand()
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    Private Sub ExpandNode(ByVal Node As TreeNode)
        Try
            Dim ChildNode As TreeNode
            ' Val turns the Tag into a number for the SQL, so a tag of 5 gives fparentid=5. Errors
            ' are swallowed here, so a failed query just leaves that branch empty.
            Dim DS As DataSet = BaseFunction.GetDataSet("select * from tgroup where fparentid=" & Val(Node.Tag) _
                                      & " and ftype=" & m_TempID & " order by fno", "DefaultTable")
            AddTreeNode(DS.Tables(0), Node, 0)
            If Not Node.Nodes Is Nothing Then
                For Each ChildNode In Node.Nodes
                    ExpandNode(ChildNode)
                Next
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub TV_AfterCheck(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TV.AfterCheck
        Try
            ' Setting Checked on each child raises AfterCheck again for that child, so the state
            ' also reaches the deeper levels.
            If e.Node.Checked Then
                GetAllNodeTextex(e.Node.Nodes, "", 1)
            Else
                GetAllNodeTextex(e.Node.Nodes, "", 0)
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
            Exit Sub
        End Try

    End Sub
    ' isclear 0:清空,1:选中
    Public Function GetAllNodeTextex(ByRef Nodes As System.Windows.Forms.TreeNodeCollection, ByVal FKey As String, ByVal Isclear As Integer) As String
        For Each OneNode As TreeNode In Nodes
            If OneNode.Nodes.Count <> 0 Then
                GetAllNodeText(OneNode.Nodes, FKey, Isclear)
                If Isclear = 0 Then 'isclear 0:清空,1:选中
                    OneNode.Checked = False
                Else
                    OneNode.Checked = True
                End If
            Else
                If Isclear = 0 Then 'isclear 0:清空,1:全选
                    OneNode.Checked = False
                ElseIf Isclear = 1 Then
                    OneNode.Checked = True
                Else
                    ' Any Isclear other than 0 or 1 searches the leaves for a Tag equal to FKey,
                    ' checks the first match and leaves the whole loop.
                    If OneNode.Tag = FKey Then
                        OneNode.Checked = True
                        GoTo labEnd
                    End If
                End If
            End If
        Next
labEnd:
    End Function

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Try
            PackageData(Me.TV.Nodes(0))
            m_Selected = 1
            Me.Close()

        Catch ex As Exception

        End Try
    End Sub

    Private Sub PackageData(ByVal Node As TreeNode)
        Try
            Dim Ht As New Hashtable
            Dim ChildNode As TreeNode

            ' The root, tagged 0, is packaged too when it is checked, giving an FID of 0.
            If Node.Checked Then '是否选中
                Ht.Item("FID") = Node.Tag
                Ht.Item("FText") = Node.Text
                m_DataCol.Add(Ht)
            End If
            If Not Node.Nodes Is Nothing Then
                For Each ChildNode In Node.Nodes
                    PackageData(ChildNode)
                Next
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub


    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        m_Selected = 0
        Me.Close()
    End Sub

End Class
