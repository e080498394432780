''' <summary>
''' The menu manager's "流程图": 015's flow-chart designer for the function tiles of one menu
''' group (t_subFunc rows with FGroupID = m_MenuID).
''' </summary>
Public Class frmFlowDesigner
    Public m_MenuID As Integer

    Public Function ShowDialog() As DialogResult
        Using Frm As New Global.FlowCtl.FlowDesinger(m_MenuID, g_ConnString)
            Return Frm.ShowDialog()
        End Using
    End Function
End Class
