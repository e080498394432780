' Opens a management form for a numeric template ID after a rights check, and routes menu keys to
' that form, to system help or to a database-clearing dialog. ShowBaseManage configures an
' FrmSysItem and shows it either modally or as an MDI child. ManuClick either calls it directly
' or, for three login types, goes through the SyroDor ClsPub with a transaction dataset.
Option Explicit On
Imports Pelbenor.PingTai.SyroDor
Imports System.Windows.Forms
Imports Pelbenor.PingTai.PelbeNorPublicEnum
Imports Pelbenor.PingTai.GalriFen
Public Class Pubcls
    ''' <summary>
    ''' Returns -1 for any form type other than -100, or when an exception is caught and shown in a
    ''' message box.
    ''' </summary>
    Function ShowFrom(ByVal FType As Integer, ByVal Parent As Object, ByVal ShowDialog As Boolean, ByVal FrmName As String, ByVal FTempID As Integer, Optional ByVal ParCol As Hashtable = Nothing) As Integer
        Try
            Select Case FType

                Case -100
                    ShowBaseManage(Parent, ShowDialog, FrmName, FTempID, ParCol)
                Case Else
                    Return -1
            End Select
        Catch E As Exception
            MsgBox(E.ToString)
            Return -1
        End Try
    End Function
    Private Function ShowBaseManage(ByVal Parent As Object, ByVal ShowDialog As Boolean, ByVal FrmName As String, ByVal FTempID As Integer, Optional ByVal ParCol As Hashtable = Nothing) As Integer
        Try
            ' The right key is the template ID followed by "_001", so ID -116 checks "-116_001". A
            ' denied right returns -1 before any form is created.
            If Pelbenor.PingTai.BaseFunction.CheckRight(CStr(FTempID) & "_001", True) = False Then
                Return -1
            End If
            Dim FrmTemp As New FrmSysItem
            FrmTemp.m_TempID = FTempID
            FrmTemp.Name = FrmName
            FrmTemp.m_ParCol = ParCol
            If Not ParCol Is Nothing Then
                If ParCol.Contains("BsTransactionDs") Then
                    FrmTemp.m_BsTransactionDs = ParCol.Item("BsTransactionDs")
                End If
            End If
            ' Fields are assigned before Run is called. The non-modal branch needs Parent to be an
            ' MDI container, while the modal branch ignores Parent.
            If Not ShowDialog Then
                FrmTemp.MdiParent = Parent
                FrmTemp.Run()
                FrmTemp.Show()
            Else
                FrmTemp.Run()
                FrmTemp.ShowDialog()
            End If

        Catch E As Exception
            MsgBox(E.ToString)
            Return -1
        End Try
    End Function
    Public Sub ManuClick(ByVal FID As Integer, ByVal Ht As Hashtable)
        If Ht.Item("FHKey") = "SysItem" Then
            If Not g_LoginType = "PingTai" And Not g_LoginType = "WorkLogin" And Not g_LoginType = "PelbeNorSys" Then
                ShowBaseManage(Nothing, True, "GalveTia", -116)
            Else
                Dim BsTransactionDs As DataSet = Pelbenor.PingTai.BaseFunction.GetBsTransaction(-116)
                ' With no transaction rows nothing opens. Otherwise the first row's FID names the
                ' form (FID 7 gives "ShowSelf7"), and the dataset is passed along in the parameter
                ' table.
                If BsTransactionDs.Tables(0).Rows.Count > 0 Then
                    Dim Fpub As Pelbenor.PingTai.SyroDor.ClsPub = New Pelbenor.PingTai.SyroDor.ClsPub
                    Dim FrmName As String = "ShowSelf" & BsTransactionDs.Tables(0).Rows(0).Item("FID")
                    Dim Ftitle As String = BsTransactionDs.Tables(0).Rows(0).Item("FDescription")
                    Dim ParCol As New Hashtable
                    ParCol("BsTransactionDs") = BsTransactionDs
                    Fpub.ShowFrom(Nothing, False, FrmName, CInt(BsTransactionDs.Tables(0).Rows(0).Item("FID")), ParCol)
                End If
            End If
        End If
        If Ht.Item("FHKey") = "PelbeNorHelp" Then
            ShowSystemHelp(0, 0, "", Nothing)
        End If
        If Ht.Item("FHKey") = "ClearDatabase" Then
            ' The comparison is case-insensitive, so "Admin" or "ADMIN" also pass.
            If g_UserID.ToLower <> "admin" Then
                Pelbenor.PingTai.BaseFunction.ShowMsgBox("只有用户Admin才有权执行此操作", MsgBoxStyle.OkOnly)
                Exit Sub
            End If
            Dim frm As New frmClearDatabase
            frm.ShowDialog()
        End If
    End Sub
End Class
