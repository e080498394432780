' Hosts the TreeDg control in a form and passes state and input through to it: the three
' properties read and write TreeDg's own fields, key presses and TS clicks are forwarded, and
' TreeDg events set the form's title or close it.
Imports CalsaVan.PingTai.SoftTools
Imports System.Data.SqlClient
Imports Pelbenor.PingTai.DormeZo
imports Pelbenor.PingTai.ElsaNix
Imports Pelbenor.PingTai.FormConfig

Public Class BaseTreeDG

    Public Property m_TempID() As Integer
        Get
            Return Me.TreeDg.m_TempID
        End Get
        Set(ByVal Value As Integer)
            Me.TreeDg.m_TempID = Value
        End Set
    End Property

    Public Property m_ParCol() As Hashtable
        Get
            Return Me.TreeDg.m_ParCol
        End Get
        Set(ByVal Value As Hashtable)
            Me.TreeDg.m_ParCol = Value
        End Set
    End Property

    Public Property m_BsTransactionDs() As DataSet
        Get
            Return Me.TreeDg.m_BsTransactionDs
        End Get
        Set(ByVal Value As DataSet)
            Me.TreeDg.m_BsTransactionDs = Value
        End Set
    End Property

    Public Sub Run()
        ' KeyPreview lets the form see key presses before the focused child control does, so
        ' BaseForm_KeyDown can forward them to TreeDg.
        Me.KeyPreview = True
        ' TS is assigned before run, so TreeDg already has the toolstrip when it starts.
        Me.TreeDg.TS = Me.TS
        Me.TreeDg.run()
    End Sub

    Private Sub TreeDg_AEvChangTile() Handles TreeDg.AEvChangTile
        Me.Text = Me.TreeDg.Text
    End Sub

    Private Sub TreeDg_AEVTsItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean) Handles TreeDg.AEVTsItemClicked
        If e.ClickedItem.Name = "Exits" Then
            ' bCancel is ByRef, so setting it reports back to the code that raised the event.
            bCancel = True
            Me.Close()
        End If
    End Sub

    Private Sub BaseForm_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Me.TreeDg.FormKeyDown(sender, e)
    End Sub

    Private Sub TS_ItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles TS.ItemClicked
        Me.TreeDg.TsItemClicked(sender, e)
    End Sub
End Class
