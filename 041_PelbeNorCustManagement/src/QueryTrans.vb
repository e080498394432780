' Reacts to grid-view events of the form passed to Init, branching on its template ID. On template
' 10148 the Create button opens editor template 10150 and reads the EmpData collection back from
' the Hashtable it was given. It then rewrites SSCustFenPei so that each chosen customer is linked
' to every returned entry. On template 10149 a double-click opens template 10151 for the current
' row, and on 10003 the FHCont column is set to wrap after load. SendMail stands alone: it mails a
' fixed message with attachments and reports the outcome in a message box.
Imports System.Windows.Forms
Imports System.Data.SqlClient
Imports System.Collections
Imports System.Text
Imports Pelbenor.PingTai.BaseFunction
Imports Pelbenor.PingTai.PelbeNorDataView
Imports Pelbenor.PingTai.ElsaNix
Imports Pelbenor.PingTai.SyroDor
Imports Pelbenor.PingTai.GalriFen

#Region " QueryView Operation Base Class"
Public Class QueryTrans

    '.数据
    Private WithEvents m_trans As BaseDGViewEvent
    Private m_TimerEditing As Boolean
    Sub Init(ByVal o As Object)
        m_trans = CType(o, BaseDGViewEvent)
    End Sub

    ''' <summary>
    ''' Converts the value to Decimal and prints it with the invariant culture, so the text spliced
    ''' into SQL is always a decimal literal. For example, 42 gives "42", while non-numeric text
    ''' throws a FormatException that the calling handler reports.
    ''' </summary>
    Private Shared Function SqlNumber(ByVal value As Object) As String
        Return Convert.ToDecimal(value, System.Globalization.CultureInfo.InvariantCulture).ToString(System.Globalization.CultureInfo.InvariantCulture)
    End Function


    Private Sub m_trans_AEvButtonClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean) Handles m_trans.AEvButtonClick
        Try
            If m_trans.m_Bill.m_TempID = 10148 Then
                If e.ClickedItem.Name = "Create" Then
                    ' bCancel is set before any check, so every early return below still leaves
                    ' the default action cancelled.
                    bCancel = True
                    ' A missing dataset and an empty first table both show the same prompt and
                    ' stop before the editor opens.
                    If m_trans.m_Bill.m_Ds Is Nothing Then
                        ShowMsgBox("必须先过滤客户")
                        Return
                    End If
                    If m_trans.m_Bill.m_Ds.Tables.Item(0).Rows.Count = 0 Then
                        ShowMsgBox("必须先过滤客户")
                        Return
                    End If
                    Dim cls As New ClsPub

                    Dim ht As New Hashtable
                    ' The Hashtable starts empty; afterwards it is searched for EmpData, the same
                    ' key the template 10150 save handler stores.
                    cls.ShowEdit(10150, 0, ht)

                    If Not ht Is Nothing Then
                        If ht.Contains("EmpData") Then
                            Dim datacol As Collection = CType(ht.Item("EmpData"), Collection)
                            Dim sql As String
                            Dim Guids As String
                            Dim i As Integer = 0
                            ' With no grid selection, IDs come from every row of the dataset's
                            ' first table; otherwise they come only from the selected grid rows.
                            ' Either way they form a parenthesised list, so FIDs 5, 7 and 9 give
                            ' (5,7,9).
                            If CType(m_trans.m_Bill.DG, DataGridView).SelectedRows Is Nothing Then
                                For i = 0 To m_trans.m_Bill.m_Ds.Tables.Item(0).Rows.Count - 1
                                    If i = 0 Then
                                        Guids = "(" & SqlNumber(m_trans.m_Bill.m_Ds.Tables.Item(0).Rows(i).Item("FID"))

                                    Else
                                        Guids = Guids & "," & SqlNumber(m_trans.m_Bill.m_Ds.Tables.Item(0).Rows(i).Item("FID"))
                                    End If
                                Next
                                If Not Guids = "" Then
                                    Guids = Guids & ")"
                                End If
                            Else
                                If CType(m_trans.m_Bill.DG, DataGridView).SelectedRows.Count > 0 Then
                                    For i = 0 To CType(m_trans.m_Bill.DG, DataGridView).SelectedRows.Count - 1
                                        If i = 0 Then
                                            Guids = "(" & SqlNumber(CType(m_trans.m_Bill.DG, DataGridView).SelectedRows(i).Cells.Item("FID").Value)

                                        Else
                                            Guids = Guids & "," & SqlNumber(CType(m_trans.m_Bill.DG, DataGridView).SelectedRows(i).Cells.Item("FID").Value)

                                        End If
                                    Next
                                    If Not Guids = "" Then
                                        Guids = Guids & ")"
                                    End If
                                Else
                                    For i = 0 To m_trans.m_Bill.m_Ds.Tables.Item(0).Rows.Count - 1
                                        If i = 0 Then
                                            Guids = "(" & SqlNumber(m_trans.m_Bill.m_Ds.Tables.Item(0).Rows(i).Item("FID"))

                                        Else
                                            Guids = Guids & "," & SqlNumber(m_trans.m_Bill.m_Ds.Tables.Item(0).Rows(i).Item("FID"))
                                        End If
                                    Next
                                    If Not Guids = "" Then
                                        Guids = Guids & ")"
                                    End If
                                End If
                            End If
                            ' If no ID was collected, no statement is built or run.
                            If Guids = "" Then
                                Exit Sub
                            End If
                            ' The batch first removes these customers' existing links, then adds
                            ' one INSERT per EmpData item. With 2 items and 3 IDs that is one
                            ' DELETE and two INSERTs, each copying the bscust rows whose fid is
                            ' listed, so up to 6 rows.
                            sql = "delete from SSCustFenPei where FHKHID in " & Guids
                            For i = 1 To datacol.Count
                                ' Collection items are indexed from 1. The user name has its
                                ' single quotes doubled so it stays one SQL string literal.
                                sql = sql & vbCrLf & "insert into SSCustFenPei(FHKHID,FHYWYBHID,FBiller) select fid," & SqlNumber(datacol.Item(i)("FHYWYBH_FHYWYBHID")) & ",'" & Replace(GetUserName(), "'", "''") & "' from bscust where fid in " & Guids
                            Next
                            ' The DELETE and all INSERTs are sent together as a single text.
                            ExecNoReturn(sql)
                        End If
                    End If
                End If
            End If


        Catch ex As Exception
            ' Any failure, including a non-numeric ID from SqlNumber, cancels the default action
            ' and shows the full exception text.
            bCancel = True
            ShowMsgBox(ex.ToString)
        End Try
    End Sub


    Private Sub m_trans_AEvDGDoubleClick(ByVal sender As Object, ByVal e As EventArgs, ByRef bCancel As Boolean) Handles m_trans.AEvDGDoubleClick
        Try

            If m_trans.m_Bill.m_TempID = 10149 Then
                If Not m_trans.m_Bill.m_Ds Is Nothing Then
                    If m_trans.m_Bill.m_Ds.Tables.Item(0).Rows.Count > 0 Then
                        Dim cls As New ClsPub

                        Dim ht As New Hashtable
                        ht.Item("ParentTempid") = m_trans.m_Bill.m_TempID
                        ' The current cell's row index is used directly as the row of the
                        ' dataset's first table, and that row's FID becomes FCustID for the opened
                        ' form.
                        ht.Item("FCustID") = m_trans.m_Bill.m_Ds.Tables.Item(0).Rows(CType(m_trans.m_Bill.DG, DataGridView).CurrentCell.RowIndex).Item("FID")
                        cls.ShowFrom(Nothing, True, "MyCustInfo", 10151, ht)
                    End If
                End If
            End If

        Catch ex As Exception
            ShowMsgBox(ex.ToString)
        End Try
    End Sub

    Private Sub m_trans_AEvDisposed(ByVal sender As Object, ByVal e As EventArgs) Handles m_trans.AEvDisposed
        If m_trans.m_Bill.m_TempID = 10149 Then
            
        End If
    End Sub

    Private Sub m_trans_AEvFormLoadEnd() Handles m_trans.AEvFormLoadEnd
        Try
            If m_trans.m_Bill.m_TempID = 10149 Then
            
            End If
            If m_trans.m_Bill.m_TempID = 10003 Then
                ' GetCtlIndex maps the template field FHCont to its grid column index. Wrapping
                ' plus row auto-sizing lets long text show in full on the displayed rows.
                Dim datind As Integer = GetCtlIndex(m_trans.m_Bill.m_BsTemplateDs, "FHCont")
                CType(m_trans.m_Bill.DG, DataGridView).Columns(datind).DefaultCellStyle.WrapMode = DataGridViewTriState.True
                CType(m_trans.m_Bill.DG, DataGridView).AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.DisplayedCellsExceptHeaders
            End If
        Catch ex As Exception
        End Try
    End Sub

    Public Sub SendMail()
        Try
            ' Using disposes the message, and with it its attachments, whether sending succeeds or
            ' throws.
            Using message As System.Net.Mail.MailMessage = New System.Net.Mail.MailMessage()
            message.[To].Add("recipient1@mail.example")
            message.[To].Add("recipient2@mail.example")
            message.[To].Add("sender@mail.example")

            ' Sender name, subject and body are all encoded as UTF-8, and the body is sent as
            ' plain text with high priority.
            message.From = New System.Net.Mail.MailAddress("sender@mail.example", "显示名称", System.Text.Encoding.UTF8)
            message.Subject = "这是测试邮件"

            message.SubjectEncoding = System.Text.Encoding.UTF8
            message.Body = "邮件内容"
            message.BodyEncoding = System.Text.Encoding.UTF8
            message.IsBodyHtml = False
            message.Priority = System.Net.Mail.MailPriority.High
            Dim client As System.Net.Mail.SmtpClient = New System.Net.Mail.SmtpClient()
            client.Credentials = New System.Net.NetworkCredential("sender@mail.example", "YOUR_SMTP_PASSWORD")
            client.Host = "smtp.126.com"
            ' If an attachment file is missing, the constructor throws before sending, and the
            ' outer handler reports it instead of the SMTP handler.
            message.Attachments.Add(New System.Net.Mail.Attachment("D:\文档\所有权变更协议.doc"))
            message.Attachments.Add(New System.Net.Mail.Attachment("D:\客户账套备份\201101\D_SampleCustomer_20110105.rar"))
            ' Only SmtpException is caught here, and Finally disposes the client on both paths.
            Try
                client.Send(message)
                MsgBox("发送成功")
            Catch exception As System.Net.Mail.SmtpException
                MsgBox(exception.Message, MsgBoxStyle.Critical)
            Finally
                client.Dispose()
            End Try
            End Using
        Catch ex As Exception
            ' Any other exception, such as a failed attachment load, is shown with its full text.
            MsgBox(ex.ToString())
        End Try
    End Sub


End Class
#End Region
