' Drives a Word instance through COM to fill print templates and output them. OpenWord must run
' first to create the Word application, and OpenDoc must then open a template, because only a
' successful OpenDoc sets the shared selection that every find, replace and clipboard method works
' on. FillDate reads the first row of a table and swaps placeholders in the text through
' ReplaceChar. The filled document is then saved, printed or previewed. Finally QuitWord or
' CloseDoc quits Word and releases the COM object.
Imports System.Data.SqlClient
Imports System.IO
Imports Microsoft.Office.Interop
Imports System.Data
Imports Pelbenor.PingTai.BaseFunction
Imports Pelbenor.PingTai.PelbeNorPublicEnum
Imports Pelbenor.PingTai.PubFunction
Imports System.Threading

Public Class TaoDaWord

    ''' <summary>
    ''' Late-bound Word Selection, so member calls on it are resolved at run time; it stays Nothing
    ''' until OpenDoc succeeds.
    ''' </summary>
    Dim mysel As Object
    Dim C_TemplateDoc, C_newDoc As String
    Dim C_PicFile As String
    ''' <summary>
    ''' Error code set by OpenDoc (4) and the parameterless SavetoDoc (2 or 3) instead of showing a
    ''' message.
    ''' </summary>
    Dim C_ErrMsg As Integer
    Dim mywdapp As Word.Application
    ''' <summary>
    ''' Template file name, looked up relative to the application folder.
    ''' </summary>
    Public m_TemLateName As String

    Public Function FindThis(ByVal FindStr As String) As Boolean
        ' 在文档中查找内容 
        If FindStr.Trim.Length = 0 Then
            Exit Function
        End If
        '清空搜索内容和替换内容中的格式
        mysel.Find.ClearFormatting()
        mysel.Find.Replacement.ClearFormatting()

        With mysel.Find
            .Text = FindStr
            .Replacement.Text = ""
            .Forward = True
            ' Wrapping continues from the start of the document, so a match before the cursor is
            ' still found.
            .Wrap = Word.WdFindWrap.wdFindContinue
            .Format = False
            .MatchCase = False
            .MatchWholeWord = False
            .MatchByte = True
            .MatchWildcards = False
            .MatchSoundsLike = False
            .MatchAllWordForms = False
        End With
        ' On a match Word moves the selection onto the found text, so callers can act on it
        ' afterwards.
        FindThis = mysel.Find.Execute()
    End Function


    Public Function ReplaceChar(ByVal FindStr As String, ByVal RepStr As String, Optional ByVal Time As Integer = 0) As Integer
        '替换字符
        If FindStr.Trim.Length = 0 Then
            Exit Function
        End If
        '清空搜索内容和替换内容中的格式
        mysel.Find.ClearFormatting()
        mysel.Find.Replacement.ClearFormatting()

        With mysel.Find
            .Text = FindStr
            .Replacement.Text = RepStr
            .Forward = True
            .Wrap = Word.WdFindWrap.wdFindContinue
            .Format = False
            .MatchCase = False
            ' Unlike FindThis, only whole-word matches are replaced here.
            .MatchWholeWord = True
            .MatchByte = True
            .MatchWildcards = False
            .MatchSoundsLike = False
            .MatchAllWordForms = False
        End With

        ' A positive Time replaces at most that many occurrences, one per pass, each pass
        ' restarting from the top of the document.
        If Time > 0 Then
            Dim m As Integer
            Dim Rep As Boolean
            For m = 1 To Time
                mysel.HomeKey(Unit:=Word.WdUnits.wdStory)
                Rep = mysel.Find.Execute(Replace:=Word.WdReplace.wdReplaceOne)
                If Rep = False Then Exit For
            Next

            ' Trace with Time = 3 and two occurrences: passes 1 and 2 replace, pass 3 finds
            ' nothing and exits with m = 3, so 3 is returned; with no occurrence the result is 0;
            ' if all three passes succeed the loop ends with m = 4.
            If m = 1 And Rep = False Then
                ReplaceChar = 0
            Else
                ReplaceChar = m
            End If
        Else
            ' Time = 0 replaces every occurrence in one call and returns the default 0.
            mysel.Find.Execute(Replace:=Word.WdReplace.wdReplaceAll)
        End If

    End Function
    Public Sub DeleteToEnd()
    End Sub

    Public Sub MoveEnd()
    End Sub
    Public Sub GotoLine(ByVal LineTime As Integer)
    End Sub
    Public Sub OpenDoc(ByVal view As Boolean)
        ' 打开模板文件
        On Error Resume Next
        ' The template is first looked for directly in the application folder, then in its
        ' PrintFileTemplate subfolder.
        If File.Exists(GetAppPath() & "\" & m_TemLateName) Then
            C_TemplateDoc = GetAppPath() & "\" & m_TemLateName
        Else
            C_TemplateDoc = GetAppPath() & "\PrintFileTemplate\" & m_TemLateName
        End If

        If Len(C_TemplateDoc) = 0 Then
            mywdapp.Documents.Add()
        Else
            If Not File.Exists(C_TemplateDoc) Then
                ShowMsgBox("套打模板不存在", MsgBoxStyle.OkOnly)
                Exit Sub
            End If
            mywdapp.Documents.Open(C_TemplateDoc)
        End If
        ' On an open failure the method leaves before mysel is set, so later selection calls would
        ' have no selection object.
        If Err.Number Then
            C_ErrMsg = 4
            Exit Sub
        End If
        mywdapp.Visible = view
        mysel = mywdapp.Application.Selection ' 获取选择对象
    End Sub


    ''' <summary>
    ''' Opens an explicit path and always makes Word visible.
    ''' </summary>
    Public Sub OpenDoc(ByVal FPath As String)
        ' 打开模板文件
        On Error Resume Next
        If Not File.Exists(FPath) Then
            ShowMsgBox("套打模板不存在", MsgBoxStyle.OkOnly)
            Exit Sub
        Else
            mywdapp.Documents.Open(FPath)
        End If
        If Err.Number Then
            C_ErrMsg = 4
            Exit Sub
        End If
        mywdapp.Visible = True
        mysel = mywdapp.Application.Selection ' 获取选择对象
    End Sub
    Public Sub OpenWord()
        ' 打开WORD
        Try
            ' Quitting any existing instance first keeps only one Word application held by this
            ' object.
            If Not mywdapp Is Nothing Then
                QuitWord()
                mywdapp = CreateObject("word.application")
            Else
                mywdapp = CreateObject("word.application")
            End If
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    Public Sub ViewDoc()
        ' 显示
        mywdapp.Visible = True
    End Sub

    Public Sub AddNewPage()
    End Sub
    Public Sub WordCut()
        mysel.WholeStory()
        mysel.Cut()
    End Sub
    Public Sub WordCopy()
        mysel.WholeStory()
        mysel.Copy()
    End Sub
    Public Sub WordDel()
        mysel.WholeStory()
        mysel.Delete()
    End Sub
    Public Sub WordPaste()
        mysel.Paste()
    End Sub
    Public Sub CloseDoc()
        '关闭文档
        Dim objMissing As Object
        Try
            objMissing = System.Reflection.Missing.Value
            ' Passing False as SaveChanges discards unsaved edits; the filled document must be
            ' saved before this.
            mywdapp.Application.Quit(False, objMissing, objMissing)
            If Not mywdapp Is Nothing Then
                System.Runtime.InteropServices.Marshal.ReleaseComObject(mywdapp)
                mywdapp = Nothing
            End If
            If Not mywdapp Is Nothing Then
                System.Runtime.InteropServices.Marshal.ReleaseComObject(mywdapp)
                mywdapp = Nothing
            End If
            ' Forces a collection so the released runtime wrapper is finalized and the Word
            ' process can exit.
            GC.Collect()
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Same teardown as CloseDoc, but skipped when no instance exists, and errors are swallowed
    ''' silently.
    ''' </summary>
    Public Sub QuitWord()
        ' 退出WORD
        Dim objMissing As Object
        Try

            If Not mywdapp Is Nothing Then
                objMissing = System.Reflection.Missing.Value
                mywdapp.Application.Quit(False, objMissing, objMissing)
                If Not mywdapp Is Nothing Then
                    System.Runtime.InteropServices.Marshal.ReleaseComObject(mywdapp)
                    mywdapp = Nothing
                End If
                If Not mywdapp Is Nothing Then
                    System.Runtime.InteropServices.Marshal.ReleaseComObject(mywdapp)
                    mywdapp = Nothing
                End If
                GC.Collect()
            End If

        Catch ex As Exception
        End Try
    End Sub
    Public Sub SavetoDoc()
        '保存到新的DOC
        On Error Resume Next
        ' Reports code 2 when no target name is set and code 3 if SaveAs fails, without any
        ' message.
        If Len(C_newDoc) = 0 Then
            C_ErrMsg = 2
            Exit Sub
        End If
        mywdapp.ActiveDocument.SaveAs(C_newDoc)
        If Err.Number Then
            C_ErrMsg = 3
        Else
        End If
    End Sub

    ''' <summary>
    ''' Reports problems to the user by message box instead of through C_ErrMsg.
    ''' </summary>
    Public Sub SavetoDoc(ByVal FileName As String)
        '保存到新的DOC
        On Error Resume Next
        If Len(FileName) = 0 Then
            ShowMsgBox("必须输入文件名", MsgBoxStyle.OkOnly)
            Exit Sub
        End If
        mywdapp.ActiveDocument.SaveAs(FileName)
        If Err.Number Then
            ShowMsgBox(Err.Description, MsgBoxStyle.OkOnly)
        Else
        End If
    End Sub
    Public Sub FillDate(ByVal Ds As DataSet, ByVal headCol As Collection)
        '填充数据
        Try
            ' Only the first table of the DataSet is used.
            FillDate(Ds.Tables(0), headCol)
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub
    Public Sub FillDate(ByVal DT As DataTable, ByVal headCol As Collection)
        '填充数据
        Try
            Dim TextDate As String
            Dim ii As Integer

            For ii = 1 To headCol.Count
                ' Each headCol item is read by the keys MapName, ColType, FDec and HeadText;
                ' fields missing from the table leave their placeholders untouched.
                If DT.Columns.Contains(headCol(ii)("MapName")) Then
                    TextDate = GetDsValue(DT, 0, headCol(ii)("MapName"))
                    ' ColType 2 values are rounded to FDec decimals, where Val turns non-numeric
                    ' text into 0. The ￥HeadText￥ placeholder gets the ConvertToCapsString form,
                    ' and the #HeadText# placeholder below still gets the rounded number.
                    If headCol(ii)("ColType") = 2 Then
                        TextDate = RoundDec(Val(TextDate), headCol(ii)("FDec")).ToString()
                        ReplaceChar("￥" & headCol(ii)("HeadText") & "￥", ConvertToCapsString(TextDate))
                    Else
                        If headCol(ii)("ColType") = 6 Then
                            ' ColType 6 values that parse as dates are reduced to year-month-day;
                            ' text that does not parse is inserted as is.
                            If IsDate(TextDate) Then
                                TextDate = Format(CDate(TextDate), "yyyy-MM-dd")
                            End If
                        End If
                    End If
                    ReplaceChar("#" & headCol(ii)("HeadText") & "#", TextDate)
                End If
            Next
            ' Print date and time come from PelbeNorEnum.g_SystemTime rather than the local clock.
            ReplaceChar("#PrintDate#", Format(PelbeNorEnum.g_SystemTime, "yyyy-MM-dd"))
            ' "HH" is the 24-hour value, so 14:05 prints as 14:05.
            ReplaceChar("#PrintTime#", Format(PelbeNorEnum.g_SystemTime, "yyyy-MM-dd HH:mm:ss"))
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub
    Public Sub PrintDoc()
        '打印文档
        mywdapp.ActiveDocument.PrintOut()
        ' Blocks the calling thread for 3 seconds after sending the job, before control returns to
        ' a caller that may quit Word next.
        System.Threading.Thread.Sleep(3000)
    End Sub
    Public Sub PrintPreview()
        '打印预览
        mywdapp.ActiveDocument.PrintPreview()
    End Sub
End Class
