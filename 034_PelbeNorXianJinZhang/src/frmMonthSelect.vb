''' <summary>
''' The month chooser of the receivable/payable lists' "自动生成" button: the chosen date goes into
''' the generating SQL as #FHDate#; m_OK tells the caller that 确定 was pressed.
''' </summary>
Public Class frmMonthSelect
    Public m_OK As Boolean

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        m_OK = True
        Me.Close()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        m_OK = False
        Me.Close()
    End Sub
End Class
