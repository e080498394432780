' Extends a grid bill through its events, so Init must bind the event source before the events
' fire. Init also creates a hidden voice control and looks up a group ID. On form load the voice
' control is attached and connected to the configured server. Toolbar clicks either open a
' playback dialog for the current row (template 1086) or an import editor (template 1001).
Imports Pelbenor.PingTai.PelbeNorPublicEnum
Imports Pelbenor.PingTai.SyroDor
Imports Pelbenor.PingTai.BaseFunction
Imports AxTALRETRA
Public Class QueryTrans

    Private WithEvents m_Trans As BaseDGViewEvent

    Friend WithEvents VoiceClient As AxTALRETRA.AxTALRETRAX
    Dim m_Parentid As Integer

    Public Sub Init(ByVal o As Object)
        m_Trans = o
        VoiceClient = New AxTALRETRAX
        ' Takes the FID of the lowest-FNO group with FTYPE 1001; Val turns an empty or non-numeric
        ' result into 0.
        m_Parentid = Val(ExecReturnName("SELECT TOP 1 * FROM TGROUP WHERE FTYPE=1001 ORDER BY FNO", "FID"))
    End Sub
    Private Sub m_Trans_AEvButtonClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean) Handles m_Trans.AEvButtonClick
        Try
            If m_Trans.m_Bill.m_TempID = 1086 Then
                If e.ClickedItem.Name = "BoFangLuYin" Then
                    If Me.m_Trans.m_Bill.DG.CurrentCell IsNot Nothing Then

                        Dim frm As New PlayVoi()
                        ' The file name and host both come from the selected row, so playback
                        ' needs a current cell.
                        frm.m_Filename = Me.m_Trans.m_Bill.DG.GetGridCurrentRowCellValue("FHFileName")
                        frm.m_Host = Me.m_Trans.m_Bill.DG.GetGridCurrentRowCellValue("FHHost")
                        frm.ShowDialog()

                    End If
                End If
            End If

            If m_Trans.m_Bill.m_TempID = 1001 Then
                If e.ClickedItem.Name = "daoru" Then
                    Dim c As New BillEditor
                    Dim htIn As New Hashtable
                    Dim dsPara As DataSet
                    dsPara = GetBsTransaction(1001)
                    ' The template 1001 transaction settings are overridden in memory only, then
                    ' passed to the editor, which opens with ID 0.
                    dsPara.Tables(0).Rows(0).Item("FType") = -1
                    dsPara.Tables(0).Rows(0).Item("FHBillTypeID") = -140
                    dsPara.Tables(0).Rows(0).Item("FTransPos") = ""
                    dsPara.Tables(0).Rows(0).Item("FTransName") = ""
                    dsPara.Tables(0).Rows(0).Item("FTransPosEdit") = ""
                    dsPara.Tables(0).Rows(0).Item("FTransNameEdit") = ""
                    htIn("BsTemplateDs") = GetBsTemplate(1001)
                    htIn("BsTransactionDs") = dsPara
                    c.ShowEdit(1001, 0, htIn)
                End If
            End If

        Catch ex As Exception
            MsgBox(ex.ToString())
        End Try
    End Sub

    Private Sub m_Trans_AEvDisposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_Trans.AEvDisposed
    End Sub


    Private Sub m_Trans_AEvFormLoadEnd() Handles m_Trans.AEvFormLoadEnd
        Try

            If m_Trans.m_Bill.m_TempID = 1001 Then

                m_Trans.m_Bill.AddButton("导入", "daoru", "", "", True)

                m_Trans.m_Bill.Controls.Add(VoiceClient)

            End If
            m_Trans.m_Bill.Controls.Add(VoiceClient)
            VoiceClient.Visible = False
            Dim ss As String
            ' A connection is attempted only when the yyserveripaddress item is non-blank;
            ' otherwise the control stays unconnected.
            ss = GetSysItem("yyserveripaddress", 0)
            If ss.Trim <> "" Then
                VoiceClient.EC_Connect(ss)
            End If
        Catch ex As Exception
            MsgBox(ex.ToString())

        End Try
    End Sub
End Class
