Imports Pelbenor.PingTai.BaseFunction
Imports System.Data.SqlClient
Imports System.IO


Public Class GongZiJiSuan
    ''' <summary>
    ''' Path of the ini file that SetInitSetting and SaveSetting read and write; it is set in the
    ''' Load handler.
    ''' </summary>
    Dim m_Path As String
    ''' <summary>
    ''' Public so a caller can set it before the form loads; when left empty, Load uses the form's
    ''' Name, so each caller's values stay in their own ini section.
    ''' </summary>
    Public m_Section As String
    ''' <summary>
    ''' Opened at the start of JiSuan and closed in its Finally block.
    ''' </summary>
    Dim objStreamWriter As StreamWriter
    ''' <summary>
    ''' FROM clause returned by CreatestrFrom; it is appended after every formula's select
    ''' expression in JiSuan.
    ''' </summary>
    Dim m_strFrom As String

    ''' <summary>
    ''' The current year and month are filled in first, then SetInitSetting overwrites them with
    ''' saved values; the last two checks put the current year and month back only when the saved
    ''' value was empty.
    ''' </summary>
    Private Sub GongZiJiSuan_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        TextBox2.Text = Now.Month
        TextBox1.Text = Now.Year
        m_Path = GetAppPath() + "\FilterSetting.ini"
        If m_Section = "" Then
            m_Section = Me.Name
        End If
        SetInitSetting()
        If TextBox1.Text = "" Then TextBox1.Text = Now.Year
        If TextBox2.Text = "" Then TextBox2.Text = Now.Month
    End Sub
    ''' <summary>
    ''' Keys are the control names, and SaveSetting writes the same four keys, so a new field must
    ''' be added to both methods.
    ''' </summary>
    Private Sub SetInitSetting()
        TextBox1.Text = GetIniFileInfo(m_Path, m_Section, "TextBox1")
        TextBox2.Text = GetIniFileInfo(m_Path, m_Section, "TextBox2")
        TextBox3.Text = GetIniFileInfo(m_Path, m_Section, "TextBox3")
        TextBox7.Text = GetIniFileInfo(m_Path, m_Section, "TextBox7")
    End Sub
    Private Sub SaveSetting()
        SaveSettingIniFile(m_Path, m_Section, "TextBox1", TextBox1.Text)
        SaveSettingIniFile(m_Path, m_Section, "TextBox2", TextBox2.Text)
        SaveSettingIniFile(m_Path, m_Section, "TextBox3", TextBox3.Text)
        SaveSettingIniFile(m_Path, m_Section, "TextBox7", TextBox7.Text)
    End Sub
    ''' <summary>
    ''' Deletes the period's BsGongZi rows (all employees, or the one in TextBox3), inserts a fresh
    ''' row per employee, then runs each employee's formula lines as one SQL batch to fill the
    ''' columns.
    ''' </summary>
    Private Sub JiSuan()
        Dim strSQL As String = ""
        Dim strDate As String
        Dim strFHNoWhere As String = ""
        Dim strFHEmpNoWhere As String = ""
        Dim strFrom As String = ""
        Dim i As Integer
        Dim YY As Integer
        Dim MM As Integer
        Dim m_dsFormu As DataSet
        Dim m_dt As DataTable
        Dim j As Integer
        Dim FID2 As String
        Try
            ' The early Exit Sub paths below are inside the Try, so Finally still closes this
            ' writer.
            objStreamWriter = New StreamWriter(GetAppPath() + "\计算日志.txt")
            If TextBox1.Text = "" Then
                ShowMsgBox("必须输入年份", MsgBoxStyle.OkOnly)
                Exit Sub
            End If

            If TextBox2.Text = "" Then
                ShowMsgBox("必须输入月份", MsgBoxStyle.OkOnly)
                Exit Sub
            End If
            ' CInt throws on non-numeric text; the Catch then logs strSQL and shows the exception.
            YY = CInt(TextBox1.Text)
            MM = CInt(TextBox2.Text)
            strDate = YY.ToString + "-" + MM.ToString + "-01"
            ' Optional preparation SQL taken from bssql; the year and month placeholders are
            ' replaced before it runs, and an empty result skips it.
            strSQL = ExecReturnName("select * from bssql where fid=10024", "FSQL")
            If strSQL <> "" Then
                strSQL = ReplaceglobalPar(strSQL, 1024)
                strSQL = strSQL.Replace("#FHYear#", YY)
                strSQL = strSQL.Replace("#FHMonth#", MM)
                ExecNoReturn(strSQL)
            End If
            '创建From字符串
            m_strFrom = CreatestrFrom(strFrom)

            ' A non-blank employee number narrows every later query that uses alias a to that
            ' employee.
            If Trim(TextBox3.Text) <> "" Then
                strFHEmpNoWhere = " and a.fno = '" + TextBox3.Text + "'"
            End If
            '写入计算日志开始
            objStreamWriter.WriteLine("开始计算工资,时间:" + Format(Now, "yyyy-MM-dd").ToString + "   计算月份:" & MM)
            '取公式
            strSQL = "select fid,fno,fhname,FHGongShi from BsZhiYuan a where FHGongShi<>'' and FDeleted=-150" + strFHEmpNoWhere

            m_dsFormu = GetDataSet(strSQL, "DefaultTable")
            i = 0
            strSQL = ""
            ' With no employee filter the whole month is cleared; otherwise only the matching
            ' employees' rows go, so other employees' results for the month remain.
            If strFHEmpNoWhere = "" Then
                ExecNoReturn("delete from BsGongZi where FHYear=" + YY.ToString + " and FHMonth=" + MM.ToString)
            Else
                ExecNoReturn("delete from BsGongZi where FHYear=" + YY.ToString + " and FHMonth=" + MM.ToString + " and FHEmpNoID in (select a.fid from BsZhiYuan a where 1=1" + strFHEmpNoWhere + ")")
            End If

            ' New fid is employee fid plus the current maximum, e.g. max 500 and employee fid 7
            ' give 507; an empty table yields "" and is treated as 0.
            FID2 = ExecReturnName("SELECT MAX(FID) A FROM BsGongZi", "A")


            If FID2 = "" Then FID2 = "0"
            strSQL = "insert into BsGongZi(fid,FHYear,FHMonth,FHEmpNoID)"
            ' Every employee matching the filter gets a row, including those without a formula
            ' code.
            strSQL += vbNewLine & "select fid+" & FID2 & "," & YY & "," & MM & ",fid from BsZhiYuan a where FDeleted=-150" & strFHEmpNoWhere
            ExecNoReturn(strSQL)
            If m_dsFormu IsNot Nothing AndAlso m_dsFormu.Tables(0).Rows.Count <> 0 Then
                For i = 0 To m_dsFormu.Tables(0).Rows.Count - 1
                    ' Formula lines for this code, in FHZXSX order, so the columns are updated in
                    ' that sequence; quotes in the code are doubled.
                    m_dt = GetDataTable("select * from BsFormu where fhno='" & m_dsFormu.Tables(0).Rows(i).Item("FHGongShi").ToString.Replace("'", "''") & "' order by FHZXSX", "DefaultTable")
                    strSQL = ""
                    ' Each non-blank line adds three statements: reset @FHValue, select the
                    ' formula over the FROM clause for this employee and year/month, then write
                    ' the value into the column named by FHMapName, with null stored as 0. The
                    ' reset matters because a select assignment over no rows leaves the variable
                    ' unchanged.
                    For j = 0 To m_dt.Rows.Count - 1
                        If Not m_dt.Rows(j).Item("FHFormu").ToString.Trim = "" Then
                            strSQL = strSQL + vbNewLine + "set @FHValue=0"
                            strSQL = strSQL + vbNewLine + "select @FHValue=" & m_dt.Rows(j).Item("FHFormu") & m_strFrom & " and " & strFrom & ".FHEmpNo_FHEmpNoID=" & m_dsFormu.Tables(0).Rows(i).Item("FID") & " and year(" & strFrom & ".FHDate)=" & YY & " and month(" & strFrom & ".FHDate)=" & MM
                            strSQL = strSQL + vbNewLine + "update BsGongZi set " & m_dt.Rows(j).Item("FHMapName") & "=isnull(@FHValue,0) where FHYear=" & YY & " and FHMonth=" & MM & " and FHEmpNoID=" & m_dsFormu.Tables(0).Rows(i).Item("FID")
                        End If
                    Next
                    If strSQL.Length > 0 Then
                        ' One declare heads the batch, so all lines for an employee run in a
                        ' single call; employees with no non-blank lines run nothing.
                        strSQL = "declare @FHValue decimal(18,10)" + vbNewLine + strSQL
                        ExecNoReturn(strSQL)
                    End If
                Next
            End If
            MsgBox("计算成功")
        Catch objException As Exception
            ' strSQL holds the statement being built or run when the failure occurred.
            objStreamWriter.WriteLine(strSQL)
            MsgBox(objException.ToString())
        Finally
            objStreamWriter.Close()
            Try
            Catch ex As Exception

            End Try
        End Try


    End Sub
    ''' <summary>
    ''' Builds an INSERT ... SELECT that copies per-employee, per-month sums from bsgongziex, e.g.
    ''' columns FID, FHEmpNoID, A give "insert into T(FHEmpNoID,FHMonth,FHYear,A)" with
    ''' "round(sum(A),2)" grouped by the three keys. On an exception it shows the message and
    ''' returns Nothing.
    ''' </summary>
    Public Function GetInsertSqlSum(ByVal m_DsB As DataSet, ByVal m_TableNameEntry As String) As String
        '生成Insert语句
        Dim strInsertSql As String
        Dim i As Integer
        Dim ColumnName, FieldsList As String
        Dim strInsertSql2 As String
        Try
            If m_DsB Is Nothing Then
                Return Nothing
            End If

            strInsertSql = "insert into " & m_TableNameEntry & "(FHEmpNoID,FHMonth,FHYear"
            strInsertSql2 = "select FHEmpNoID,FHMonth,FHYear"
            For i = 0 To m_DsB.Tables(0).Columns.Count - 1
                ColumnName = m_DsB.Tables(0).Columns(i).ColumnName
                If ColumnName = "FHEmpNoID" Or ColumnName = "FHMonth" Or ColumnName = "FHYear" Then
                    Continue For
                End If
                If ColumnName = "FID" Or ColumnName = "FBiller" Or ColumnName = "FParentID" Or ColumnName = "FHCDate" Then
                    Continue For
                End If
                strInsertSql += "," + m_DsB.Tables(0).Columns(i).ColumnName
                strInsertSql2 += ",round(sum(" + m_DsB.Tables(0).Columns(i).ColumnName + "),2)"
            Next
            FieldsList = strInsertSql + ")" + vbNewLine + strInsertSql2 + " from bsgongziex group by FHEmpNoID,FHMonth,FHYear"
            Return FieldsList
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Function
    ''' <summary>
    ''' Builds only the column-list part, such as "insert into T(a,b)"; HasColumn prevents a leading
    ''' comma, and each name passes through GetTextName with "_".
    ''' </summary>
    Function GetInsertSql(ByVal m_DsB As DataSet, ByVal m_TableNameEntry As String) As String
        '生成Insert语句
        Dim strInsertSql As String
        Dim HasColumn As Boolean
        Dim i As Integer
        Dim FieldsList As String
        Try
            If m_DsB Is Nothing Then
                Return Nothing
            End If

            strInsertSql = "   insert into " & m_TableNameEntry & "("
            For i = 0 To m_DsB.Tables(0).Columns.Count - 1
                If Not HasColumn Then
                    strInsertSql += GetTextName(m_DsB.Tables(0).Columns(i).ColumnName, "_")
                    HasColumn = True
                Else
                    strInsertSql += "," + GetTextName(m_DsB.Tables(0).Columns(i).ColumnName, "_")
                End If
            Next
            FieldsList = strInsertSql + ")"
            Return FieldsList
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Settings are saved before calculating, so the entered values persist even if the calculation
    ''' fails.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Call SaveSetting()
        Call JiSuan()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub

End Class
