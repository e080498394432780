' Handles toolbar clicks for the bill form passed to Init, and acts only when that form's template
' ID is 10150. A click on the item named save, in any letter case, takes the place of the default
' save. All grid rows are stored under the key EmpData in the form's parameter table, and the form
' is then closed so that whoever opened it can read them back.
Imports System.Windows.Forms
Imports System.Data.SqlClient
Imports System.Collections
Imports Pelbenor.PingTai
Imports Pelbenor.PingTai.BaseFunction
Imports Pelbenor.PingTai.PelbeNorDataView
Imports Pelbenor.PingTai.ElsaNix
Imports Pelbenor.PingTai.SyroDor
Imports Pelbenor.PingTai.GalriFen

#Region " Bill Operation Base Class"
Public Class BaseDgTrans
#Region "名令空间"
#End Region

    '.数据
    Private WithEvents m_trans As BaseDGEvent
    ''' <summary>
    ''' This must be called before any event fires. The cast throws if the object is not a
    ''' BaseDGEvent, and assigning the WithEvents field attaches the handler below.
    ''' </summary>
    Sub Init(ByVal o As Object)
        m_trans = CType(o, BaseDGEvent)
    End Sub

    Private Sub m_trans_AEvButtonClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean) Handles m_trans.AEvButtonClick
        Try
            If CType(m_trans.m_Bill, BaseForm).m_TempID = 10150 Then
                If e.ClickedItem.Name.ToLower = "save" Then
                    bCancel = True
                    ' The parameter table is created on demand, so storing the collection never
                    ' meets a null table.
                    Dim datacol As Collection = CType(m_trans.m_Bill.DG, PelbeNorDataGridView).GetAllGridData
                    If CType(m_trans.m_Bill, BaseForm).m_ParCol Is Nothing Then
                        CType(m_trans.m_Bill, BaseForm).m_ParCol = New Hashtable
                    End If
                    CType(m_trans.m_Bill, BaseForm).m_ParCol.Item("EmpData") = datacol
                    CType(m_trans.m_Bill, Form).Close()
                End If
            End If
        Catch ex As Exception
            ' A failure is reported and still cancels the default save.
            bCancel = True
            MessageBox.Show(ex.Message)
        End Try
    End Sub
End Class
#End Region
