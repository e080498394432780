' Imports delimited text files into the grid of a platform form and opens a field-selection
' dialog, both as event functions called with the form in Canshu.ObjForm. ImportsFromTextFile and
' ShowTemplateForSelect pick a path by the exact runtime type name of that form: BaseText forms
' are left alone, while BaseDG and BaseTextDG forms get bCancel set to True and go to a private
' helper. The import helpers put the DataTable from ImportsTextFile into the form's
' DG.m_DataTable. ImportsTextFile turns the file into one SQL batch: a #Temp table typed from the
' grid header columns named in CanShu2, one insert per record, then the text of CanShu3.
Imports Pelbenor.PingTai.BaseFunction
Imports Pelbenor.PingTai.PelbeNorEnum
Public Class Functions
    Public Sub ImportsFromTextFile(ByVal Sender As Object, ByVal e As Object, ByVal Canshu As Pelbenor.PingTai.PelbeNorEnum.EventFunctionEventArgs, ByVal Ht As Hashtable, ByRef bCancel As Boolean)
        Try
            ' The type is compared by its full name as a string, so only these exact classes match
            ' and a derived form class falls through every branch.
            If CType(Canshu.ObjForm, Object).GetType().ToString() = "Pelbenor.PingTai.SyroDor.BaseText" Then
                Exit Sub
            End If
            If CType(Canshu.ObjForm, Object).GetType().ToString() = "Pelbenor.PingTai.SyroDor.BaseDG" Then
                ' bCancel is set before the helper runs and is passed on ByRef, so the caller sees
                ' True whether or not the import succeeds.
                bCancel = True
                ImportsFromTextFile_BaseDg(Sender, e, Canshu, Ht, bCancel)
                Exit Sub
            End If
            If CType(Canshu.ObjForm, Object).GetType().ToString() = "Pelbenor.PingTai.SyroDor.BaseTextDG" Then
                bCancel = True
                ImportsFromTextFile_TextDg(Sender, e, Canshu, Ht, bCancel)
                Exit Sub
            End If

        Catch ex As Exception
        End Try
    End Sub
    Public Function ImportsTextFile(ByVal Sender As Object, ByVal e As Object, ByVal Canshu As Pelbenor.PingTai.PelbeNorEnum.EventFunctionEventArgs, ByVal Ht As Hashtable, ByRef bCancel As Boolean, Optional ByVal FileName As String = "") As DataTable
        Try
            ' With no file name given, the user picks one; cancelling the dialog leaves FileName
            ' empty and the import returns Nothing.
            If FileName = "" Then
                Dim dlg = New OpenFileDialog
                dlg.Reset()
                dlg.ShowDialog()
                If dlg.FileName = "" Then Return Nothing
                FileName = dlg.FileName
            End If
            Dim Contents = IO.File.ReadAllText(FileName)
            ' Records are separated by ";" and, further down, fields within a record by ",", with
            ' no quoting, so a value cannot itself contain either character.
            Dim RecordString = Contents.Split(";")
            If RecordString.Length = 0 Then Return Nothing
            Dim Sql As String
            Dim CreatSql As String
            Dim InsertSql As String = "insert into #Temp values("
            Dim RecordText As String = ""
            Dim TempColNames As String = "select  "
            Dim ColNames As String = ""
            ' CanShu2 is a comma list of mapping names; its order fixes both the column order of
            ' #Temp and which value of a record goes to which column.
            Dim FiledNames() = Canshu.CanShu2.Split(",")
            Dim FiledIndex As Integer
            Dim ColIndex As Integer
            Dim Col As Collection
            Dim NumericFields As New System.Collections.Generic.List(Of String)
            If CType(Canshu.ObjForm, Object).GetType().ToString() = "Pelbenor.PingTai.SyroDor.BaseText" Then
               
            ElseIf CType(Canshu.ObjForm, Object).GetType().ToString() = "Pelbenor.PingTai.SyroDor.BaseDG" Then
                Col = CType(Canshu.ObjForm, Object).DG.m_HeadCol
            ElseIf CType(Canshu.ObjForm, Object).GetType().ToString() = "Pelbenor.PingTai.SyroDor.BaseTextDG" Then
                Col = CType(Canshu.ObjForm, Object).DG.m_HeadCol
            End If
            Sql = "create table #Temp("
            For FiledIndex = 0 To FiledNames.Length - 1
                ' The header column found for each name supplies the ColType that decides the SQL
                ' type and whether the value is quoted.
                ColIndex = GetCtlIndex(Col, FiledNames(FiledIndex))
                Dim dblColtype As Integer
                dblColtype = Col.Item(ColIndex)("ColType")
                ' A comma goes in only after the first column and only for the handled types, so
                ' unhandled fields add no empty slot. For CanShu2 "Code,Qty" with Code as Text and
                ' Qty as Numeric this builds "create table #Temp(Code varchar(300),Qty int)" and
                ' "insert into #Temp values('#Code#',#Qty#)".
                If Not Sql.EndsWith("(") AndAlso Array.IndexOf(New Integer() {ColumnType.Numeric, ColumnType.SumUpText, ColumnType.Decimal, ColumnType.DecimalSumText, ColumnType.Text, ColumnType.PopedomText}, CInt(dblColtype)) >= 0 Then
                    Sql = Sql + ","
                    InsertSql = InsertSql + ","
                    TempColNames = TempColNames + ","
                End If
                Select Case dblColtype
                    Case ColumnType.Numeric, ColumnType.SumUpText
                        NumericFields.Add(FiledNames(FiledIndex))
                        Sql = Sql + FiledNames(FiledIndex) + " int"
                        ' Each value slot is a #name# placeholder that is replaced per record
                        ' below.
                        InsertSql = InsertSql + "#" + FiledNames(FiledIndex) + "#"
                        TempColNames = TempColNames + "sum(" + FiledNames(FiledIndex) + ") " + FiledNames(FiledIndex)
                    Case ColumnType.Decimal, ColumnType.DecimalSumText
                        NumericFields.Add(FiledNames(FiledIndex))
                        Sql = Sql + FiledNames(FiledIndex) + " decimal(18,10)"
                        InsertSql = InsertSql + "#" + FiledNames(FiledIndex) + "#"
                        TempColNames = TempColNames + "sum(" + FiledNames(FiledIndex) + ") " + FiledNames(FiledIndex)
                    Case ColumnType.Text, ColumnType.PopedomText
                        Sql = Sql + FiledNames(FiledIndex) + " varchar(300)"
                        InsertSql = InsertSql + "'" + "#" + FiledNames(FiledIndex) + "#" + "'"
                        TempColNames = TempColNames + FiledNames(FiledIndex)
                        If ColNames = "" Then
                            ColNames = FiledNames(FiledIndex)
                        Else
                            ColNames = ColNames + "," + FiledNames(FiledIndex)
                        End If
                    Case Else
                        'don't import another type data.
                End Select
            Next
            Sql = Sql + ")"
            InsertSql = InsertSql + ")"
            TempColNames = TempColNames + " from #Temp group by " + ColNames
            ' Each non-blank record becomes its own copy of the insert template, one per line of
            ' the batch.
            For i As Integer = 0 To RecordString.Length - 1
                If RecordString(i).Trim() = "" Then Continue For
                Dim RecordArray = RecordString(i).Split(",")
                Dim Instr = InsertSql
                ' Value n goes to field n of CanShu2; values beyond the fields are ignored and
                ' missing values are left empty.
                For FiledIndex = 0 To FiledNames.Length - 1
                    Dim FieldValue As String = ""
                    If FiledIndex < RecordArray.Length Then FieldValue = RecordArray(FiledIndex)
                    ' Numeric fields are written unquoted: a blank value becomes SQL NULL and any
                    ' other is parsed and written back in invariant culture, so " 12 " becomes 12.
                    ' Text that is not a number makes Decimal.Parse throw, which ends the whole
                    ' import in the message box.
                    If NumericFields.Contains(FiledNames(FiledIndex)) Then
                        If FieldValue.Trim() = "" Then
                            FieldValue = "NULL"
                        Else
                            FieldValue = Decimal.Parse(FieldValue, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture).ToString(Globalization.CultureInfo.InvariantCulture)
                        End If
                    Else
                        ' Doubling single quotes keeps a value such as O'Neil inside its quoted
                        ' literal as 'O''Neil'.
                        FieldValue = FieldValue.Replace("'", "''")
                    End If
                    Instr = Instr.Replace("#" + FiledNames(FiledIndex) + "#", FieldValue)
                Next
                RecordText = RecordText + Instr + vbCrLf
            Next
            ' CanShu3 runs after the inserts in the same batch, so it can read #Temp; the table
            ' GetDataTable returns for the batch becomes the result.
            CreatSql = Sql + vbCrLf + RecordText + vbCrLf + Canshu.CanShu3
            Return GetDataTable(CreatSql, "DefaultTable")
        Catch ex As Exception
            ' Any failure, including a bad number, shows the exception text and falls through to
            ' return Nothing.
            ShowMsgBox(ex.ToString)
        End Try
        Return Nothing
    End Function
    Private Sub ImportsFromTextFile_TextDg(ByVal Sender As Object, ByVal e As Object, ByVal Canshu As Pelbenor.PingTai.PelbeNorEnum.EventFunctionEventArgs, ByVal Ht As Hashtable, ByRef bCancel As Boolean)
        Try
            Dim LForm As Pelbenor.PingTai.SyroDor.BaseTextDG = CType(Canshu.Objform, Pelbenor.PingTai.SyroDor.BaseTextDG)
            ' A "FileName" entry in Ht supplies the path and skips the dialog; without Ht or that
            ' key the user is asked for a file.
            If Ht IsNot Nothing Then
                If Ht.Contains("FileName") Then
                    LForm.DG.m_DataTable = ImportsTextFile(Sender, e, Canshu, Ht, bCancel, Ht.Item("FileName"))
                Else
                    LForm.DG.m_DataTable = ImportsTextFile(Sender, e, Canshu, Ht, bCancel)
                End If
                Exit Sub
            Else
                LForm.DG.m_DataTable = ImportsTextFile(Sender, e, Canshu, Ht, bCancel)
            End If
        Catch ex As Exception
            ShowMsgBox(ex.ToString)
        End Try
    End Sub
    Private Sub ImportsFromTextFile_BaseDg(ByVal Sender As Object, ByVal e As Object, ByVal Canshu As Pelbenor.PingTai.PelbeNorEnum.EventFunctionEventArgs, ByVal Ht As Hashtable, ByRef bCancel As Boolean)
        Try
            Dim LForm As Pelbenor.PingTai.SyroDor.BaseDG = CType(Canshu.Objform, Pelbenor.PingTai.SyroDor.BaseDG)
            ' The BaseDG path never passes a file name, so it always opens the file dialog.
            LForm.DG.m_DataTable = ImportsTextFile(Sender, e, Canshu, Ht, bCancel)
        Catch ex As Exception
            ShowMsgBox(ex.ToString)
        End Try
    End Sub


    Public Sub ShowTemplateForSelect(ByVal Sender As Object, ByVal e As Object, ByVal Canshu As Pelbenor.PingTai.PelbeNorEnum.EventFunctionEventArgs, ByVal Ht As Hashtable, ByRef bCancel As Boolean)
        Try
            If CType(Canshu.ObjForm, Object).GetType().ToString() = "Pelbenor.PingTai.SyroDor.BaseText" Then
                Exit Sub
            End If
            If CType(Canshu.ObjForm, Object).GetType().ToString() = "Pelbenor.PingTai.SyroDor.BaseDG" Then
                bCancel = True
                ' Both grid form types use the same dialog helper.
                ShowTemplateForSelect_TextDg(Sender, e, Canshu, Ht, bCancel)
                Exit Sub
            End If
            If CType(Canshu.ObjForm, Object).GetType().ToString() = "Pelbenor.PingTai.SyroDor.BaseTextDG" Then
                bCancel = True
                ShowTemplateForSelect_TextDg(Sender, e, Canshu, Ht, bCancel)
                Exit Sub
            End If

        Catch ex As Exception
            ShowMsgBox(ex.ToString)
        End Try
    End Sub
    Private Sub ShowTemplateForSelect_TextDg(ByVal Sender As Object, ByVal e As Object, ByVal Canshu As Pelbenor.PingTai.PelbeNorEnum.EventFunctionEventArgs, ByVal Ht As Hashtable, ByRef bCancel As Boolean)


        Try
            Using Form As New frmShowHeadText()
            ' m_TempID is read late-bound from the form and must be set, together with CanShu,
            ' before ShowDialog, because the dialog's Load handler queries with it; Using disposes
            ' the dialog once it closes.
            Form.m_TempID = CType(Canshu.ObjForm, Object).m_TempID
            Form.CanShu = Canshu
            Form.ShowDialog()
            End Using
        Catch ex As Exception
            ShowMsgBox(ex.ToString)
        End Try
    End Sub
End Class
