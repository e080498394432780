Imports System.IO
Imports Pelbenor.PingTai.GalveTia

''' <summary>
''' 014 built-in dialogs on the SQL Server stand-in (seeded from 025_WinAppMain/db): system options
''' and backup/restore. (The change-password dialog is covered in Part025_LoginTests.)
''' </summary>
<Collection("Database")>
Public Class Part014_DialogDbTests
    Private ReadOnly Db As DatabaseFixture

    Public Sub New(db As DatabaseFixture)
        Me.Db = db
    End Sub

    <Fact>
    Public Sub OptionSavedInTheDialogIsReadBackByGetSystemProfile()
        ' The setting is read before anything changes and written back in Finally, so the shared
        ' database keeps its FastOpenManu value even when an assertion fails.
        Dim before As String = BaseFunction.GetSystemProfile("FastOpenManu")
        Try
            Using f As New frmBsOption
                ' Show runs inside Watch, so a message box raised while the options load closes
                ' and fails the test with its text instead of blocking.
                ModalDriver.Watch(Sub() f.Show())
                Dim dg = CType(f.Controls.Find("DG", True)(0), DataGridView)
                Dim row = dg.Rows.Cast(Of DataGridViewRow)().First(Function(r) CStr(r.Cells("FKey").Value) = "FastOpenManu")
                row.Cells("FValue").Value = "9903"
                Assert.Equal(1, f.SaveOptions())
            End Using
            ' This is read after the form is disposed, so the check goes through the stored system
            ' profile and not through the grid.
            Assert.Equal("9903", BaseFunction.GetSystemProfile("FastOpenManu"))
        Finally
            BaseFunction.SetSystemProfile("FastOpenManu", before)
        End Try
    End Sub

    <Fact>
    Public Sub RestoreBringsBackTheBackedUpData()
        Dim file As String = Path.Combine(Path.GetTempPath(), "p014-" & Guid.NewGuid().ToString("N") & ".bak")
        ' Row 14001 holds 'before' when backed up and 'after' when restored, so reading 'before'
        ' shows that the restore replaced the live row.
        BaseFunction.ExecNoReturn("insert into bsuser(FID,FNo,FName,FPWD) values(14001,'u14001','before','')")
        Try
            Using f As New frmDataBackUp
                f.BackUp(file)
                BaseFunction.ExecNoReturn("update bsuser set FName='after' where FID=14001")
                f.Restore(file)
            End Using
            Assert.Equal("before", BaseFunction.ExecReturnName("select FName from bsuser where FID=14001", "FName"))
        Finally
            ' Cleanup runs even on failure; the temporary backup file is removed only if it was
            ' written.
            BaseFunction.ExecNoReturn("delete from bsuser where FID=14001")
            If System.IO.File.Exists(file) Then System.IO.File.Delete(file)
        End Try
    End Sub
End Class
