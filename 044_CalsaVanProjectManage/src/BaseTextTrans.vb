' Attaches to a bill form's event source and adds handling for two bill templates, 10129 and
' 10125. For 10129, when a new bill is created or loaded, it copies source-bill keys from the
' form's parameter Hashtable into header fields. For 10125, a header button lets the user pick a
' file, whose path, name and size are shown in the header. Before save, SaveFileToDb reads that
' file and stores it as a row in SSWenDangBody. init must be called first, since every handler
' reads the bill through m_Trans.
Imports System.IO
Imports System.Data.SqlClient
Imports System.Data
Imports Pelbenor.PingTai
Imports Pelbenor.PingTai.PelbeNorForeignFun
Imports Pelbenor.PingTai.SyroDor
Imports System.Windows.Forms
Imports Pelbenor.PingTai.PelbeNorPublicEnum

Public Class BaseTextTrans
    
    ''' <summary>
    ''' Declared WithEvents so the Handles clauses below bind to whatever object init assigns.
    ''' </summary>
    WithEvents m_Trans As BaseTextEvent

    ''' <summary>
    ''' o is converted to BaseTextEvent on assignment, so an object of another type throws here.
    ''' </summary>
    Public Sub init(ByVal o As Object)
        m_Trans = o
    End Sub

    Private Sub m_Trans_AEvFormLoadEnd() Handles m_Trans.AEvFormLoadEnd
        Dim hash As Hashtable
        Try
            ' Runs only for template 10129 and only when the record is new, so reopening a saved
            ' bill keeps its stored source fields.
            If m_Trans.m_Bill.m_TempID = 10129 And m_Trans.m_Bill.m_IsNewRecord Then
                If Not m_Trans.m_Bill.m_ParCol Is Nothing Then
                    ' ParentTempID marks the parameters as coming from a source bill, which also
                    ' supplies BillID, FEntryIndex and BillNo.
                    If m_Trans.m_Bill.m_ParCol.Contains("ParentTempID") = True Then
                        hash = m_Trans.m_Bill.m_ParCol
                        m_Trans.m_Bill.SetHeadCtlText("FHSourID", hash.Item("BillID"))
                        m_Trans.m_Bill.SetHeadCtlText("FHSourEntryIndex", hash.Item("FEntryIndex"))
                        m_Trans.m_Bill.SetHeadCtlText("FHSourTypeName_FHSourTypeID", hash.Item("ParentTempID"))
                        m_Trans.m_Bill.SetHeadCtlText("FHSourNo", hash.Item("BillNo"))
                    End If
                End If
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    Private Sub m_Trans_AEvHeadButtonClick(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean) Handles m_Trans.AEvHeadButtonClick
        Dim ofe As OpenFileDialog
        Dim ffl As FileInfo
        Dim strPath As String

        Try
            If m_Trans.m_Bill.m_TempID = 10125 Then
                ' sender.name is resolved at run time, so only the button named FHXZWJ opens the
                ' picker.
                If sender.name = "FHXZWJ" Then
                    ofe = New OpenFileDialog
                    ofe.Multiselect = False
                    ' The dialog result is not checked; on cancel FileName is empty, and the Else
                    ' branch clears the name and size.
                    ofe.ShowDialog()
                    strPath = ofe.FileName
                    ' The path is written even when empty, so SaveFileToDb later sees an empty
                    ' FHWJLJ and skips the upload.
                    m_Trans.m_Bill.SetHeadCtlText("FHWJLJ", strPath)
                    If strPath <> "" Then
                        ffl = New FileInfo(ofe.FileName)
                        ' Keeps the text after the last backslash, e.g. C:\docs\a.txt gives a.txt.
                        m_Trans.m_Bill.SetHeadCtlText("FHName", strPath.Substring(strPath.Trim.LastIndexOf("\") + 1))
                        ' Marks the bill as changed so the new attachment counts as an edit to
                        ' save.
                        m_Trans.m_Bill.m_ValueChanged = True
                        If ffl.Length < 1024 Then
                            m_Trans.m_Bill.SetHeadCtlText("FHWJDX", ffl.Length.ToString & "byte")
                        ElseIf ffl.Length >= 1024 And ffl.Length <= 1048576 Then
                            ' The length string is converted back to a number and divided; 5000
                            ' bytes gives 4.88, which CInt rounds to 5kb, and exactly 1048576
                            ' bytes gives 1024kb.
                            m_Trans.m_Bill.SetHeadCtlText("FHWJDX", CInt(ffl.Length.ToString / 1024) & "kb")
                        Else
                            m_Trans.m_Bill.SetHeadCtlText("FHWJDX", CInt(ffl.Length.ToString / (1024 * 1024)) & "M")
                        End If
                    Else
                        m_Trans.m_Bill.SetHeadCtlText("FHName", "")
                        m_Trans.m_Bill.SetHeadCtlText("FHWJDX", "")
                    End If
                End If
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub


    Private Sub m_Trans_AEvNewBillEnd() Handles m_Trans.AEvNewBillEnd
        Dim hash As Hashtable
        Try
            ' Unlike the load handler, this has no new-record check, so it fills the source fields
            ' every time a new bill is created.
            If m_Trans.m_Bill.m_TempID = 10129 Then
                If Not m_Trans.m_Bill.m_ParCol Is Nothing Then
                    If m_Trans.m_Bill.m_ParCol.Contains("ParentTempID") = True Then
                        hash = m_Trans.m_Bill.m_ParCol
                        m_Trans.m_Bill.SetHeadCtlText("FHSourID", hash.Item("BillID"))
                        m_Trans.m_Bill.SetHeadCtlText("FHSourEntryIndex", hash.Item("FEntryIndex"))
                        m_Trans.m_Bill.SetHeadCtlText("FHSourTypeName_FHSourTypeID", hash.Item("ParentTempID"))
                        m_Trans.m_Bill.SetHeadCtlText("FHSourNo", hash.Item("BillNo"))
                    End If
                End If
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    Private Sub m_Trans_AEvSaveBefor(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean) Handles m_Trans.AEvSaveBefor
        Try
            If m_Trans.m_Bill.m_TempID = 10125 Then
                ' A failure inside SaveFileToDb sets bCancel through the ByRef chain, flagging
                ' this save as cancelled.
                SaveFileToDb(m_Trans.m_Bill.GetHeadText("FHWJLJ"), m_Trans.m_Bill.GetHeadText("FHName"), bCancel, m_Trans.m_Bill.m_FID)
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    Function SaveFileToDb(ByVal FPath As String, ByVal FHName As String, ByRef bCancel As Boolean, ByVal FID As Integer) As Integer
        '将文件写入数据库
        Dim dbConn As SqlConnection
        Dim MyAdapter As SqlDataAdapter
        Dim ds As DataSet
        Dim fs As FileStream
        Dim fsb As SqlCommandBuilder
        Dim Mybyte() As Byte
        Dim dr As DataRow
        Dim sql As String
        Dim tran As SqlTransaction
        Dim delCmd As SqlCommand


        Try
            ' With no path nothing is written, bCancel is left unchanged, and the function returns
            ' 0.
            If FPath = "" Then Exit Function

            ' Removes earlier rows for this document in the same transaction as the insert, so
            ' each FID keeps a single stored file.
            sql = "delete from SSWenDangBody where fid=" & FID

            If FPath = "" Then Exit Function

            dbConn = New SqlConnection(GetConnString)
            ' The query supplies the table's columns and, with AddWithKey, the key that
            ' SqlCommandBuilder needs to build the insert.
            MyAdapter = New SqlDataAdapter("Select top 1 * From SSWenDangBody where fid=0", dbConn)
            fsb = New SqlCommandBuilder(MyAdapter)
            ds = New DataSet("SSWenDangBody")
            MyAdapter.MissingSchemaAction = MissingSchemaAction.AddWithKey

            fs = New FileStream(FPath, FileMode.OpenOrCreate, FileAccess.Read)
            ' Sizes the buffer to the file length, so an empty file gives an empty array.
            ReDim Mybyte(fs.Length - 1)
            fs.Read(Mybyte, 0, Convert.ToInt32(fs.Length))

            ' Existing rows stay unchanged, so Update only inserts the new row added below.
            MyAdapter.Fill(ds, "SSWenDangBody")
            dr = ds.Tables("SSWenDangBody").NewRow

            dr("FHName") = FHName
            dr("FID") = FID

            If fs.Length < 1024 Then
                dr("FHSize") = fs.Length.ToString & "byte"
            ElseIf fs.Length >= 1024 And fs.Length <= 1048576 Then
                dr("FHSize") = CInt(fs.Length.ToString / 1024) & "kb"
            Else
                dr("FHSize") = CInt(fs.Length.ToString / (1024 * 1024)) & "M"
            End If

            ' The date is stored as yyyy-MM-dd text.
            dr("FHDate") = Format(g_SystemTime, "yyyy-MM-dd")
            dr("FHFile") = Mybyte
            ds.Tables("SSWenDangBody").Rows.Add(dr)
            MyAdapter.InsertCommand = fsb.GetInsertCommand
            dbConn.Open()
            tran = dbConn.BeginTransaction()
            ' Both commands must be enlisted in the open transaction; SqlClient rejects commands
            ' on a connection with a pending transaction that are not enlisted.
            delCmd = New SqlCommand(sql, dbConn, tran)
            delCmd.ExecuteNonQuery()
            MyAdapter.SelectCommand.Transaction = tran
            MyAdapter.InsertCommand.Transaction = tran
            MyAdapter.Update(ds, "SSWenDangBody")
            tran.Commit()

            dbConn.Close()
            fs.Close()

            '关闭数据库连接
        Catch ex As Exception
            MsgBox(ex.ToString)
            ' Reports the error and cancels the save; the uncommitted transaction is discarded
            ' when the connection closes.
            bCancel = True

        Finally
            ' Close runs again even after success, which is harmless, and also on failure paths
            ' where the stream or connection was opened.
            If Not fs Is Nothing Then fs.Close()
            If Not dbConn Is Nothing Then dbConn.Close()
        End Try
    End Function
End Class
