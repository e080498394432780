'文件功能描述:主要用于定义单据或基础档案基本表和明细表的格式、添加 删除列、更改格式、修改尺寸、修改颜色、显示隐藏字段等功能
Imports System.Windows.Forms

Public Class ClsPub
    ''' <summary>
    ''' Opens the format editor for template FTempID under the window name FrmName and returns 0 on
    ''' success or -1 on error; ParCol is not read.
    ''' </summary>
    Public Function ShowBillFormatEdit(ByVal Parent As Object, ByVal ShowDialog As Boolean, ByVal FrmName As String, ByVal FTempID As Integer, Optional ByVal ParCol As Hashtable = Nothing) As Integer
        Try
            Dim BillFormFormat1 As BillFormFormat
            BillFormFormat1 = New BillFormFormat
            BillFormFormat1.m_TempID = FTempID
            BillFormFormat1.Name = FrmName
            If ShowDialog = False Then
                ' Parent must be a Form; otherwise CType throws and the catch returns -1.
                BillFormFormat1.MdiParent = CType(Parent, Form)
                BillFormFormat1.Run()
                BillFormFormat1.Show()
            Else
                BillFormFormat1.Run()
                ' Blocks until closed, so Dispose runs afterwards.
                BillFormFormat1.ShowDialog()
                BillFormFormat1.Dispose()
            End If
        Catch ex As System.Exception
            MsgBox(ex.ToString)
            Return -1
        End Try
        ' Nothing converts to 0 for Integer.
        Return Nothing
    End Function
End Class
