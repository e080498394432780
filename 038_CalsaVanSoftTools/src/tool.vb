' Turns database rows into SQL script text in the form's output box. Exec reads either the
' transaction and template rows for the ID in TextBox1 or a free query for the table named in
' TextBox3. Each non-empty result goes through GetDs to CreateSql, which appends delete and insert
' statements ending with "go". CreateSql and CreateInsertSql look up the identity column in
' syscolumns and leave it out. Other buttons build a MapName select list, a bare insert header or
' copy the output, and m_TempID preloads the ID when the form opens.
Imports Pelbenor.PingTai.BaseFunction

Public Class tool
    ''' <summary>
    ''' When nonzero at load, this value is written into TextBox1 as the ID to script.
    ''' </summary>
    Public m_TempID As Integer

    Private Function Exec() As Boolean

        Try

            ' At least an ID or a table name is needed; if both are blank, nothing runs.
            If TextBox1.Text.Trim = "" And TextBox3.Text.Trim = "" Then
                MsgBox("请输入表名")
                Return False
            End If

            ' The output is cleared here because CreateSql only ever appends to it.
            RichTextBox1.Text = ""

            ' A filled ID box takes precedence and TextBox2/TextBox3 are ignored. Transaction rows
            ' are scripted before template rows, so that block comes first in the output.
            If TextBox1.Text <> "" Then

                Dim SQL As String = "select * from bstransaction where fid=" & TextBox1.Text
                GetDs(SQL, "BsTransaction")
                SQL = "select * from bstemplate where ftype=" & TextBox1.Text & "  order by fid"
                GetDs(SQL, "BsTemplate")
            Else
                ' In this mode TextBox2 holds the query and TextBox3 the target table. An empty
                ' query produces no output yet still returns True.
                If TextBox2.Text.Trim <> "" Then

                    GetDs(TextBox2.Text, TextBox3.Text.Trim)

                End If
            End If

            Return True

        Catch ex As Exception
            MsgBox(ex.ToString)
            Return False
        Finally

        End Try


    End Function

    ''' <summary>
    ''' Empty or missing results are skipped, so no empty block or stray "go" is added.
    ''' </summary>
    Private Sub GetDs(ByVal SQL As String, ByVal FTable As String)
        Dim Ds As DataSet = GetDataSet(SQL, "DefaultTable")
        If Not Ds Is Nothing Then
            If Ds.Tables(0).Rows.Count > 0 Then
                CreateSql(Ds, FTable)
            End If
        End If
    End Sub

    Public Function CreateSql(ByVal Ds As DataSet, ByVal FTable As String) As String

        Try

            Dim I As Integer
            Dim Htmp As String
            Dim ColCount As Integer
            Dim IncrField As String
            Dim Tmp As Integer
            Dim Str As String
            Dim Str1 As String
            Dim TypeStr As String
            Dim Field As DataColumn

            Htmp = ""

            ColCount = Ds.Tables(0).Columns.Count

            ' Only these two tables get a leading delete keyed on the ID, so running the script
            ' again replaces their rows instead of adding them twice.
            If FTable.ToLower = "bstransaction" Then
                Htmp = "delete from BsTransaction where fid=" & TextBox1.Text
            ElseIf FTable.ToLower = "bstemplate" Then
                Htmp = "delete from bstemplate where ftype=" & TextBox1.Text
            End If

            ' In SQL Server's syscolumns, colstat bit 1 marks the identity column, whose name is
            ' read from the "name" field.
            IncrField = ExecReturnName("select  name from syscolumns where id =object_id('" & FTable & "')  and colstat & 1 = 1  ", "name")

            ' ColCount becomes the number of columns actually written, so the last written one
            ' closes the brackets. Example: five columns including identity fid gives 4, and the
            ' fourth non-identity column gets ")".
            If IncrField <> "" AndAlso Ds.Tables(0).Columns.Contains(IncrField.Trim) Then
                ColCount = Ds.Tables(0).Columns.Count - 1
            End If

            For I = 0 To Ds.Tables(0).Rows.Count - 1
                Str = "insert into " & FTable & "("
                Str1 = " values("
                Tmp = 0
                For Each Field In Ds.Tables(0).Columns
                    ' The identity column is matched ignoring case and surrounding spaces.
                    If Field.ColumnName.ToLower.Trim <> IncrField.ToLower.Trim Then
                        TypeStr = GetTypeString(Field)
                        Tmp = Tmp + 1

                        If Tmp = ColCount Then
                            Str = Str & Trim(Field.ColumnName) & ")"
                            ' Doubling single quotes keeps text literals valid. For example,
                            ' O'Brien in a string column becomes 'O''Brien'.
                            Str1 = Str1 & TypeStr & Trim(GetDsValue(Ds, I, Field.ColumnName)).Replace("'", "''") & TypeStr & ")"
                        Else
                            Str = Str & Trim(Field.ColumnName) & ","
                            Str1 = Str1 & TypeStr & Trim(GetDsValue(Ds, I, Field.ColumnName)).Replace("'", "''") & TypeStr & ","
                        End If
                    End If
                Next
                ' Each row becomes a column-list line followed by a values line.
                Str = Str & vbCrLf & Str1 & vbCrLf

                Htmp = Htmp & vbCrLf & Str
            Next

            ' Appending lets the two Exec passes build up one script, and "go" ends the batch.
            RichTextBox1.Text = RichTextBox1.Text & vbCrLf & Htmp & "go"

        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally

        End Try

    End Function

    ''' <summary>
    ''' Text, date and char columns are wrapped in single quotes; any other type is written bare.
    ''' Example: an Int32 5 stays 5, and a String abc becomes 'abc'.
    ''' </summary>
    Private Function GetTypeString(ByVal Field As DataColumn) As String
        If Field.DataType.FullName = "System.String" Then
            Return "'"
        End If
        If Field.DataType.FullName = "System.DateTime" Then
            Return "'"
        End If
        If Field.DataType.FullName = "System.Char" Then
            Return "'"
        End If
        Return ""
    End Function

    Private Sub Button1_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Exec()
    End Sub

    Private Sub tool_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Try
            Dim Ds As DataSet
            RichTextBox1.Text = ""
            Dim SQL As String = "select * from bstemplate where ftype=" & TextBox1.Text & "  order by fid"
            Ds = GetDataSet(SQL, "BsTemplate")
            If Ds.Tables(0).Rows.Count > 0 Then
                ' MapName values become an "a."-prefixed select list, so rows X and Y give "select
                ' a.X,a.Y". With no rows, the bstemplate query itself is shown instead.
                SQL = "select a." & Ds.Tables(0).Rows(0)("MapName")
                Dim I As Integer
                For I = 1 To Ds.Tables(0).Rows.Count - 1
                    SQL = SQL & ",a." & Ds.Tables(0).Rows(I)("MapName")
                Next
            End If
            RichTextBox1.Text = SQL
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        My.Computer.Clipboard.SetText(RichTextBox1.Text)
    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        Try

            If TextBox3.Text.Trim = "" Then
                MsgBox("请输入表名")
                Exit Sub
            End If
            Dim Ds As DataSet
            ' One row is enough here because only the column names are used.
            Dim SQL As String = "select top 1 * from " & TextBox3.Text
            Ds = GetDataSet(SQL, "BsTemplate")


            RichTextBox1.Text = CreateInsertSql(Ds, TextBox3.Text)

        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    Public Function CreateInsertSql(ByVal Ds As DataSet, ByVal FTable As String) As String
        Try

            Dim I As Integer
            Dim Htmp As String
            Dim ColCount As Integer
            Dim IncrField As String
            Dim Tmp As Integer
            Dim Str As String
            Dim Str1 As String
            Dim TypeStr As String
            Dim Field As DataColumn

            Htmp = ""

            ColCount = Ds.Tables(0).Columns.Count

            IncrField = ExecReturnName("select  name from syscolumns where id =object_id('" & FTable & "')  and colstat & 1 = 1  ", "name")

            If IncrField <> "" Then
                ColCount = Ds.Tables(0).Columns.Count - 1
            End If

            ' Only the "insert into table(col,...)" header is returned; identity handling follows
            ' the same rule as CreateSql.
            Str = "insert into " & FTable & "("

            For Each Field In Ds.Tables(0).Columns
                If Field.ColumnName.ToLower.Trim <> IncrField.ToLower.Trim Then
                    TypeStr = GetTypeString(Field)
                    Tmp = Tmp + 1
                    If Tmp = ColCount Then
                        Str = Str & Trim(Field.ColumnName) & ")"
                        Str1 = Str1 & TypeStr & Trim(GetDsValue(Ds, I, Field.ColumnName)) & TypeStr & ")"
                    Else
                        Str = Str & Trim(Field.ColumnName) & ","
                        Str1 = Str1 & TypeStr & Trim(GetDsValue(Ds, I, Field.ColumnName)) & TypeStr & ","
                    End If
                End If
            Next

            CreateInsertSql = Str

        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Function

    Private Sub tool_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Zero means no preset ID, so the box is left as it is.
        If Me.m_TempID <> 0 Then
            TextBox1.Text = m_TempID.ToString
        End If
    End Sub
End Class
