''' <summary>
''' Dialog that prefills a sample customer query naming the four required columns; m_OK is reset on
''' load and ends True only when Button1 closes the form.
''' </summary>
Public Class frmSQL
    Public m_OK As Boolean
    Private Sub frmSQL_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            TextBox2.Text = "请参考此SQL语句写，必须包含此FNo,FHName,FHPh,FHSelected 4个字段" + vbCrLf + vbCrLf + "select FNo,FHName,FHPh,1 FHSelected from bscust"

            m_OK = False
        Catch ex As Exception

        End Try
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        m_OK = True
        Me.Close()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub
End Class
