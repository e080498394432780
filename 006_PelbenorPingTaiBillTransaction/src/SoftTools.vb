Imports Pelbenor.PingTai.BaseFunction

' The script tools of the form designer under the name 006 gives them
' (CalsaVan.PingTai.SoftTools): 038's script generator "tool" with the export modes the designer
' and the menu manager open it in, and the plug-in code generator "二次开发" (only 006 uses it).
Namespace Global.CalsaVan.PingTai.SoftTools

    ''' <summary>
    ''' 038's tool (template id box, typed query, INSERT script) opened in one of three modes:
    ''' one template field (m_ExportOneRow: the BsTemplate rows of m_MapName in m_TempID), one menu
    ''' item (m_ExportManu: its tgroup and sysmanu rows) or a given table (m_ExportDatatable:
    ''' m_SQLBefore, then INSERTs of m_Ds into m_FTable). The script is shown at load.
    ''' </summary>
    Public Class tool
        Inherits Global.CalsaVan.SoftTools.tool

        Public m_ExportOneRow As Boolean
        Public m_MapName As String = ""
        Public m_ExportManu As Boolean
        Public m_ManuID As Integer
        Public m_ExportDatatable As Boolean
        Public m_Ds As DataSet
        Public m_FTable As String = ""
        Public m_SQLBefore As String = ""

        Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
            MyBase.OnLoad(e)
            Try
                Dim FScript As String = CreateExportScript()
                If FScript Is Nothing Then Exit Sub
                Dim Found() As Control = Me.Controls.Find("RichTextBox1", True)
                If Found.Length > 0 Then Found(0).Text = FScript
            Catch ex As Exception
                ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
            End Try
        End Sub

        ''' <summary>The script of the mode set by the caller; Nothing when no mode is set.</summary>
        Public Function CreateExportScript() As String
            Dim Ds As DataSet
            If m_ExportOneRow Then
                Dim FMap As String = Replace(m_MapName, "'", "''")
                Ds = GetDataSet("select * from bstemplate where ftype=" & m_TempID & " and mapname='" & FMap & "' order by fid", "BsTemplate")
                Return "delete from bstemplate where ftype=" & m_TempID & " and mapname='" & FMap & "'" & vbCrLf & _
                    CreateInsertSqlbyDs(Ds, "BsTemplate") & vbCrLf & "go"
            End If
            If m_ExportManu Then
                Dim FScript As String = "delete from tgroup where fid=" & m_ManuID & vbCrLf & "delete from sysmanu where fparentid=" & m_ManuID & vbCrLf
                Ds = GetDataSet("select * from tgroup where fid=" & m_ManuID, "tgroup")
                FScript &= CreateInsertSqlbyDs(Ds, "tgroup") & vbCrLf
                Ds = GetDataSet("select * from sysmanu where fparentid=" & m_ManuID & " order by fid", "sysmanu")
                Return FScript & CreateInsertSqlbyDs(Ds, "sysmanu") & vbCrLf & "go"
            End If
            If m_ExportDatatable Then
                Dim FScript As String = ""
                If m_SQLBefore <> "" Then FScript = m_SQLBefore & vbCrLf
                Return FScript & CreateInsertSqlbyDs(m_Ds, m_FTable) & vbCrLf & "go"
            End If
            Return Nothing
        End Function
    End Class

    ''' <summary>
    ''' "二次开发": the skeleton of the plug-in classes of template m_TempID, with the event class
    ''' each of its forms raises (by BsTransaction.FType and FHBillTypeID), the Init(obj) entry the
    ''' forms call, and the template's field names; the BsTransaction columns that load them are
    ''' FTransPos/FTransName (list) and FTransPosEdit/FTransNameEdit (editor).
    ''' </summary>
    Public Class TransactionCompileTools
        Inherits System.Windows.Forms.Form

        Public m_TempID As Integer
        Friend WithEvents RT As New RichTextBox
        Friend WithEvents ButtonCopy As New Button

        Public Sub New()
            Me.Text = "二次开发"
            Me.Size = New Size(800, 600)
            Me.StartPosition = FormStartPosition.CenterScreen
            ButtonCopy.Text = "复制"
            ButtonCopy.Dock = DockStyle.Bottom
            RT.Dock = DockStyle.Fill
            RT.WordWrap = False
            RT.Font = New Font(FontFamily.GenericMonospace, 9)
            Me.Controls.Add(RT)
            Me.Controls.Add(ButtonCopy)
        End Sub

        Private Sub TransactionCompileTools_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
            Try
                RT.Text = CreateCode(m_TempID)
            Catch ex As Exception
                ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
            End Try
        End Sub

        Private Sub ButtonCopy_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonCopy.Click
            If RT.Text <> "" Then Clipboard.SetText(RT.Text)
        End Sub

        ''' <summary>Event class of the list form and of the editor of a form kind.</summary>
        Public Shared Sub GetEventClasses(ByVal FType As Integer, ByVal FHBillTypeID As Integer, ByRef ListEvent As String, ByRef EditEvent As String)
            ListEvent = "" : EditEvent = ""
            Select Case FType
                Case -1
                    ListEvent = "BaseTreeDGEvnet"
                    EditEvent = IIf(FHBillTypeID = -140 Or FHBillTypeID = 0, "BaseDGEvent", "BaseTextEvent")
                Case -2
                    ListEvent = "BaseDGViewEvent" : EditEvent = "BaseDGEvent"
                Case -3
                    ListEvent = "BaseTreeBillEvent" : EditEvent = "BaseTextDGEvent"
                Case -4
                    ListEvent = "BaseDGViewEvent" : EditEvent = "BaseTextDGEvent"
                Case -5
                    ListEvent = "BaseDGViewEvent"
                Case -6
                    ListEvent = "BaseDGViewEvent" : EditEvent = "BaseTextEvent"
                Case -10
                    ListEvent = "BaseDGViewEvent" : EditEvent = "BaseTextTabEvent"
                Case -11
                    ListEvent = "BaseTreeDGTabEvnet"
            End Select
        End Sub

        Public Shared Function CreateCode(ByVal TempID As Integer) As String
            Dim DsTrans As DataSet = GetBsTransaction(TempID)
            If DsTrans Is Nothing OrElse DsTrans.Tables(0).Rows.Count = 0 Then Return ""
            Dim FRow As DataRow = DsTrans.Tables(0).Rows(0)
            Dim ListEvent As String = "", EditEvent As String = ""
            GetEventClasses(Val(FRow("FType").ToString), Val(FRow("FHBillTypeID").ToString), ListEvent, EditEvent)
            Dim SB As New System.Text.StringBuilder
            SB.AppendLine("' " & FRow("FDescription").ToString & " (" & TempID & ")")
            SB.AppendLine("' Fields:")
            Dim DsTemp As DataSet = GetBsTemplate(TempID)
            For Each DRow As DataRow In DsTemp.Tables(0).Rows
                SB.AppendLine("'   " & DRow("FPage").ToString & " " & DRow("MapName").ToString & " " & DRow("HeadText").ToString)
            Next
            SB.AppendLine("Imports Pelbenor.PingTai.BaseFunction")
            SB.AppendLine("Imports Pelbenor.PingTai.SyroDor")
            For Each Pair As String() In New String()() {New String() {"QueryTrans" & Math.Abs(TempID), ListEvent, "FTransPos/FTransName"}, _
                                                          New String() {"EditTrans" & Math.Abs(TempID), EditEvent, "FTransPosEdit/FTransNameEdit"}}
                If Pair(1) = "" Then Continue For
                SB.AppendLine()
                SB.AppendLine("' BsTransaction." & Pair(2) & " of template " & TempID)
                SB.AppendLine("Public Class " & Pair(0))
                SB.AppendLine("    Private WithEvents m_Trans As " & Pair(1))
                SB.AppendLine()
                SB.AppendLine("    Public Sub Init(ByVal obj As Object)")
                SB.AppendLine("        m_Trans = obj")
                SB.AppendLine("    End Sub")
                SB.AppendLine()
                SB.AppendLine("    Private Sub m_Trans_AEvFormLoadEnd() Handles m_Trans.AEvFormLoadEnd")
                SB.AppendLine("        If m_Trans.m_Bill.m_TempID <> " & TempID & " Then Exit Sub")
                SB.AppendLine("    End Sub")
                SB.AppendLine("End Class")
            Next
            Return SB.ToString
        End Function
    End Class

End Namespace
