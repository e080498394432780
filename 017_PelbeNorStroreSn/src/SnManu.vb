''' <summary>
''' Opens the serial-number scan station frmSN from its menu (sysmanu FHTransName/FHTransType,
''' 025 frmMain.CreateManuObj) as a child of the main window.
''' </summary>
Public Class SnManu
    Public Sub ManuClick(ByVal FID As Integer, ByVal Ht As Hashtable)
        Dim f As New frmSN
        f.Name = Ht("FrmName")
        f.MdiParent = Ht("Parent")
        f.Show()
        Ht("ShowMidiForm") = 1
    End Sub
End Class
