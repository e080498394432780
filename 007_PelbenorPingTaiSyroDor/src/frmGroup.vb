''' <summary>
''' Dialog that creates or edits one row of the tgroup table, holding a number and a name for the
''' group kind in m_FType. The caller sets the public m_ fields before showing the form. On load,
''' Init either reads the row for m_FID or proposes a next number through GetNo and NoAutoCreate.
''' Save checks the input and that the number is unique within the kind, then updates or inserts the
''' row and sets m_SaveData so the caller can tell whether anything was written.
''' </summary>
Public Class frmGroup

    Public Sub New()
        MyBase.New()

        '该调用是 Windows 窗体设计器所必需的。
        InitializeComponent()

    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub

    Private Sub Init()
        ' A nonzero m_FID means an existing row is being edited. Zero means a new row, so a number
        ' is generated instead of loaded.
        If m_FID <> 0 Then
            Dim strSql As String = "select * from tgroup where fid=" & Me.m_FID
            Dim ds As DataSet = Nothing
            ds = BaseFunction.GetDataSet(strSql, "DefaultTable")
            If ds.Tables(0).Rows.Count > 0 Then
                TextBox1.Text = Trim(ds.Tables(0).Rows(0)("FNo"))
                TextBox2.Text = Trim(ds.Tables(0).Rows(0)("FName"))
            End If
        Else
            GetNo()
        End If
        ' Measure unit groups are not given a typed number, because Save writes the new id into
        ' this box.
        If m_FType = EunFunc.MEASUREUNITGROUP Then
            TextBox1.ReadOnly = True
        End If
    End Sub
    '主调函数 ---FOR USER
    Public m_FID As Integer
    ''' <summary>
    ''' Group kind. It filters the uniqueness check and the numbering query, and is stored in ftype
    ''' on insert.
    ''' </summary>
    Public m_FType As Integer
    ''' <summary>
    ''' Stored as FParentID on insert and limits numbering to siblings under this parent. Zero means
    ''' top level.
    ''' </summary>
    Public m_FParentID As Integer
    ''' <summary>
    ''' Parent's number, used as the prefix of generated numbers.
    ''' </summary>
    Public m_ParentFNo As String = ""
    '是否保存过记录
    Public m_SaveData As Boolean
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.Save()
    End Sub


    Private Sub Save()
        Try
            '''''''''''''''数据检查
            If Me.TextBox1.Text.Trim.Length = 0 And (m_FType <> EunFunc.MEASUREUNITGROUP) Then
                BaseFunction.ShowMsgBox("必须录入编号", MsgBoxStyle.Critical)
                Exit Sub
            End If
            If Me.TextBox2.Text.Trim.Length = 0 Then
                BaseFunction.ShowMsgBox("必须录入名称", MsgBoxStyle.Critical)
                Exit Sub
            End If
            Dim ds As DataSet
            Dim strSql As String
            ' The fid <> m_FID clause keeps an edited row from matching itself. For a new row
            ' m_FID is 0, so any row of this kind with the same number blocks the save.
            strSql = "select * from tgroup where ftype=" & m_FType.ToString & " and fno='" & SqlText(Trim(Me.TextBox1.Text)) & "' and fid <>" & m_FID
            ds = BaseFunction.GetDataSet(strSql, "DefaultTable")
            If ds.Tables(0).Rows.Count > 0 Then
                BaseFunction.ShowMsgBox("已有此编号，不能保存，请修改后再保存", MsgBoxStyle.Critical)
                Exit Sub
            End If
            '更新数据
            If m_FID <> 0 Then
                strSql = "update tgroup set fno='" & SqlText(Trim(Me.TextBox1.Text)) & "',fname='" & SqlText(Trim(Me.TextBox2.Text)) & "',FHBranchID=" & PelbeNorEnum.g_BranchID & " where fid=" & m_FID
                BaseFunction.ExecNoReturn(strSql)
                m_SaveData = True
                BaseFunction.ShowMsgBox("保存成功", MsgBoxStyle.OkOnly)
            Else
                Dim iResult As Integer
                ' The id from GetMaxID becomes the new fid and, for measure unit groups, also the
                ' number.
                iResult = BaseFunction.GetMaxID("tgroup", 1)
                If m_FType = EunFunc.MEASUREUNITGROUP Then
                    TextBox1.Text = iResult
                End If
                Dim sSql As String
                sSql = "insert into tgroup(fid,fno,fname,ftype,FParentID,FHBranchID)"
                sSql = sSql & vbCrLf
                sSql = sSql & " values(" & iResult & ",'" & SqlText(Trim(Me.TextBox1.Text)) & "','" & SqlText(Trim(Me.TextBox2.Text)) & "'," & m_FType & "," & m_FParentID & ","
                sSql = sSql & PelbeNorEnum.g_BranchID & ")"
                ' For stock groups the procedure call is sent in the same batch, so it runs right
                ' after the insert.
                If m_FType = EunFunc.STOCK Then
                    sSql = sSql & vbCrLf & "exec PelbeNor_BranchExpand"
                End If
                BaseFunction.ExecNoReturn(sSql)
                ' Keeping the new id makes a second Save on this form update the row instead of
                ' inserting it again.
                m_FID = iResult
                m_SaveData = True
                BaseFunction.ShowMsgBox("保存成功", MsgBoxStyle.OkOnly)
            End If
        Catch ex As Exception
            ' Errors are shown with their full exception text and the form stays open.
            BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        ' Resetting to zero turns the next Save into an insert, and the form is cleared for a new
        ' entry.
        m_FID = 0
        TextBox1.Text = ""
        GetNo()
        TextBox2.Text = ""
    End Sub

    Private Sub frmGroup_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Init()
    End Sub


    Private Function GetNo() As String
        '功能:查找本组下最大编号,然后加一
        Try
            ' Exceptions are swallowed here, so the number box keeps its previous text.
            Me.TextBox1.Text = NoAutoCreate("tgroup", m_ParentFNo)
        Catch ex As Exception
        End Try
    End Function
    ''' <summary>
    ''' 编号自动编号 
    ''' </summary>
    ''' <param name="FParentNo">上级编号</param>
    ''' <param name="FTable">表名，用于取下一个编号</param>
    ''' <returns>返回下一个编号</returns>
    Private Function NoAutoCreate(ByVal FTable As String, ByVal FParentNo As String) As String
        Try
            ' Measure unit groups take their number from the new id, so none is proposed.
            If m_FType = EunFunc.MEASUREUNITGROUP Then
                Return String.Empty
            End If
            ' -1 marks the setting as not yet read. It is then read through GetSysItem and kept in
            ' the shared field. A value of 0 turns automatic numbering off.
            If PelbeNorEnum.g_BaseItemNoAutoCreate = -1 Then : PelbeNorEnum.g_BaseItemNoAutoCreate = Val(BaseFunction.GetSysItem("0102", 0)) : End If
            If PelbeNorEnum.g_BaseItemNoAutoCreate = 0 Then
                Return String.Empty
            End If
            Dim strSql As String
            If FParentNo <> "" Then
                ' Takes the numeric suffixes after the parent code of this group's direct children,
                ' leaving out the parent code itself.
                strSql = "select top 1 * from (select convert(int,fno) fno from(" & vbCrLf & _
            "select substring(rtrim(fno)," & (FParentNo.Trim.Length + 1) & ",len(fno)) fno from " & FTable & " where ftype =" & m_FType & "  and fno<>'" & SqlText(FParentNo) & "' and fparentid=" & m_FParentID & " and " & _
                        " fno like '" & SqlText(FParentNo.Trim) & "%') t1 where isnumeric(fno)=1 ) t2 order by fno desc"
            Else
                ' With no parent code, the highest numeric number among top-level groups
                ' (fparentid 0) of this kind is taken.
                strSql = "select top 1 * from (select convert(int,fno) fno from(" & vbCrLf & _
                    "select rtrim(fno) fno from " & FTable & " where ftype =" & m_FType & " and  fparentid=0) t1 where isnumeric(fno)=1 ) t2 order by fno desc"
            End If
            Dim strResult As String
            ' An empty result is treated as no existing numeric number.
            strResult = BaseFunction.ExecReturnName(strSql, "fno")
            '在上一级编号下，获取本组最大编号并加上1
            If strResult = "" Then
                '获取本组第一个编号
                strResult = FParentNo & ConvertToZeroString(1) & "1"
            Else
                ' The whole suffix after the parent code is compared. Under parent "01":
                ' max 7 gives "0108", max 9 gives "0110", and max 99 gives the three-digit
                ' "01100".
                Dim newLen As Integer
                ' The digit count of the next value decides the padding. A single digit is
                ' left-padded with one zero to make two digits.
                newLen = (Val(strResult) + 1).ToString.Length
                If newLen >= 2 Then
                    Return FParentNo & (Val(strResult) + 1).ToString
                Else
                    ' For example, with no parent code and a max of 3, newLen is 1, so one "0" is
                    ' added and the result is "04".
                    strResult = FParentNo & ConvertToZeroString(2 - newLen) & (CDbl(strResult) + 1).ToString
                End If
            End If
            ' When nothing was found, the result is the parent code plus "01", for example "0101"
            ' under "01".
            Return strResult
        Catch ex As Exception
            BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Function
    ''' <summary>
    ''' Returns a string of zeros for FNum 1 to 6, and Nothing for any other value.
    ''' </summary>
    Private Function ConvertToZeroString(ByVal FNum As Integer) As String
        Select Case FNum
            Case 1
                Return "0"
            Case 2
                Return "00"
            Case 3
                Return "000"
            Case 4
                Return "0000"
            Case 5
                Return "000000"
            Case 6
                Return "0000000"
        End Select
    End Function

    ''' <summary>
    ''' Doubles single quotes so that typed text can sit inside the quoted SQL literals built in
    ''' this form.
    ''' </summary>
    Private Function SqlText(ByVal value As String) As String
        Return Replace(value, "'", "''")
    End Function

End Class
