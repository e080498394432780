' Builds SQL text for permission lookups, running balances and template-driven queries, runs it
' through the shared GetDataSet, ExecNoReturn and ExecReturnName helpers, and evaluates user
' formulas with the VBScript script control. The query builders format their integer arguments
' straight into the SQL text and either return rows or run the batch for its side effects.
' CreateAndExecFormula fills bracketed placeholders and then passes the formula to ExecFormula or
' ExecScriptFunction. Both help-window methods open frmHelpText either as a modal dialog, disposed
' on close, or as a modeless window.
Imports System.Windows.Forms
Imports System.Data.SqlClient
Imports MSScriptControl
Imports Microsoft.Win32
Imports System.Data.OleDb

Partial Public Class BaseFunction
    ''' <summary>
    ''' Returns one T-SQL batch that branches on whether the user has any BsDataRightrow rows for
    ''' the template. If it does, the user rows are unioned with those same rows left-joined to the
    ''' role's BsDataRightrowJiaoSe rows. If not, the role rows are unioned with their join to the
    ''' user rows, so FHUserID in that result holds the role ID. Rows are grouped per map name and
    ''' value, and view and edit rights are summed. For example, a user view right of 1 with no
    ''' matching role row adds the isnull default of 3, giving 4.
    ''' </summary>
    Public Shared Function GetRightRowData(ByVal TempID As Integer, ByVal UserID As Integer, ByVal JiaoSeID As Integer) As DataSet
        Dim SqlStr As String
        SqlStr = "if exists(select FHUserID FID,FHMapName, FHUserID,FHTempID,FHValue,FHViewRight,FHEditRight from BsDataRightrow where FHUserID=" & UserID & "  and FHTempID=" & TempID & ")" & vbCrLf
        SqlStr = SqlStr & "select FHMapName,FHUserID,FHTempID,FHValue,sum(FHViewRight) FHViewRight,sum(FHEditRight) FHEditRight from (" & vbCrLf
        SqlStr = SqlStr & "select FHUserID FID,FHMapName, FHUserID,FHTempID,FHValue,FHViewRight,FHEditRight from BsDataRightrow where FHUserID=" & UserID & "  and FHTempID=" & TempID & vbCrLf
        SqlStr = SqlStr & "union" & vbCrLf
        ' The FID column built from both user IDs keeps this row apart from the first select, so
        ' UNION, which drops duplicate rows, does not merge equal rights values before the sum.
        SqlStr = SqlStr & "select b.FHUserID+a.FHUserID FID,a.FHMapName, a.FHUserID,a.FHTempID,a.FHValue,isnull(b.FHViewRight,3) FHViewRight,isnull(b.FHEditRight,3) FHEditRight  " & vbCrLf
        SqlStr = SqlStr & "from BsDataRightrow a left join  BsDataRightrowJiaoSe b on a.fhmapname=b.fhmapname and a.fhtempid=b.fhtempid and a.fhvalue=b.fhvalue and b.FHUserID=" & JiaoSeID & vbCrLf
        SqlStr = SqlStr & "WHERE  a.FHTempID=" & TempID & " and a.FHUserID=" & UserID & ") tt group by FHMapName,FHUserID,FHTempID,FHValue" & vbCrLf
        SqlStr = SqlStr & "else" & vbCrLf
        SqlStr = SqlStr & "select FHMapName,FHUserID,FHTempID,FHValue,sum(FHViewRight) FHViewRight,sum(FHEditRight) FHEditRight from (" & vbCrLf
        SqlStr = SqlStr & "select FHUserID FID,FHMapName, FHUserID,FHTempID,FHValue,FHViewRight,FHEditRight from BsDataRightrowJiaoSe where FHUserID=" & JiaoSeID & "  and FHTempID=" & TempID & vbCrLf
        SqlStr = SqlStr & "union" & vbCrLf
        SqlStr = SqlStr & "select b.FHUserID+a.FHUserID FID,a.FHMapName, a.FHUserID,a.FHTempID,a.FHValue,isnull(b.FHViewRight,3) FHViewRight,isnull(b.FHEditRight,3) FHEditRight  " & vbCrLf
        SqlStr = SqlStr & "from BsDataRightrowJiaoSe a left join  BsDataRightrow b on a.fhmapname=b.fhmapname and a.fhtempid=b.fhtempid and a.fhvalue=b.fhvalue and b.FHUserID=" & UserID & vbCrLf
        SqlStr = SqlStr & "WHERE  a.FHTempID=" & TempID & " and a.FHUserID=" & JiaoSeID & ") tt group by FHMapName,FHUserID,FHTempID,FHValue" & vbCrLf

        Return GetDataSet(SqlStr, "DefaultTable")
    End Function
    ''' <summary>
    ''' 舍小数 double型
    ''' </summary>
    Public Shared Function RoundDec(ByVal d As Double, Optional ByVal i As Integer = 2) As Double
        ' Builds a mask of i "#" digits after the point, e.g. i=2 gives "#.##", so
        ' RoundDec(3.14159) formats to "3.14" and Val returns 3.14. When i is 0 or less, the mask
        ' is "#" and no decimals are kept.
        Dim str As String = ""
        For j As Integer = 1 To i
            str = str + "#"
        Next

        If str.Length > 0 Then
            str = "#." + str
        Else
            str = "#"
        End If
        ' Format rounds to the mask rather than cutting digits off. A value that formats to an
        ' empty string, such as 0.4 with "#", comes back as 0 from Val.
        Return Val(Format(d, str))

    End Function
    ''' <summary>
    ''' Recomputes the running FLastAmount chain in fiaccountdate from the row just before FID
    ''' onward. Each row's FLastAmount becomes the previous row's FLastAmount plus its own FDaiFang
    ''' minus FJieFang. For example, with FID=10 and a previous row 7, the cursor starts at 7 and
    ''' row 10 is rewritten first.
    ''' </summary>
    Public Shared Function RollupLastAmount(ByVal FID As Integer) As Integer
        Dim sqlSTR As String = "declare @FLastAmount decimal(28,10)" & vbCrLf
        sqlSTR = sqlSTR & "declare @FID int" & vbCrLf
        sqlSTR = sqlSTR & "set  @FLastAmount=0.0" & vbCrLf
        sqlSTR = sqlSTR & "set  @FID=0" & vbCrLf
        ' A SELECT that assigns a variable and finds no row leaves it unchanged, so @FID stays 0
        ' when nothing lies below FID.
        sqlSTR = sqlSTR & "select top 1 @FID=isnull(FID,0) from  fiaccountdate where fid<" & FID & " order by fid desc " & vbCrLf
        ' Without an earlier row, the chain starts at the smallest FID, whose balance is seeded
        ' from its own FDaifang minus FJieFang.
        sqlSTR = sqlSTR & "if @FID=0 BEGIN" & vbCrLf
        sqlSTR = sqlSTR & "select  @FID=min(FID) from  fiaccountdate" & vbCrLf
        sqlSTR = sqlSTR & "update fiaccountdate set FLastAmount=FDaifang-FJieFang where fid=@FID" & vbCrLf
        sqlSTR = sqlSTR & "END " & vbCrLf
        sqlSTR = sqlSTR & "DECLARE MyCrsrRef1 CURSOR" & vbCrLf
        sqlSTR = sqlSTR & "for " & vbCrLf
        sqlSTR = sqlSTR & "select FID,FLastAmount from fiaccountdate where fid>=@FID  order by fid" & vbCrLf
        sqlSTR = sqlSTR & "open MyCrsrRef1" & vbCrLf
        sqlSTR = sqlSTR & "FETCH NEXT FROM MyCrsrRef1 into @FID,@FLastAmount" & vbCrLf
        sqlSTR = sqlSTR & "if  @FID<>0" & vbCrLf
        sqlSTR = sqlSTR & "begin" & vbCrLf
        ' Each update writes to the row after the fetched one, found by the smallest FID greater
        ' than @FID, and not to the fetched row itself.
        sqlSTR = sqlSTR & "update fiaccountdate set FLastAmount=@FLastAmount+FDaiFang-FJieFang " & vbCrLf
        sqlSTR = sqlSTR & "where fid=(select top 1 FID FROM fiaccountdate WHERE FID>@FID order by FID)" & vbCrLf
        sqlSTR = sqlSTR & "End" & vbCrLf
        ' After the last row, the failed fetch leaves @FID at its final value, and the subquery
        ' then finds no later FID, so that last update changes no row.
        sqlSTR = sqlSTR & "WHILE @@FETCH_STATUS = 0" & vbCrLf
        sqlSTR = sqlSTR & "begin" & vbCrLf
        sqlSTR = sqlSTR & "FETCH NEXT FROM MyCrsrRef1 into @FID,@FLastAmount" & vbCrLf
        sqlSTR = sqlSTR & "if  @FID<>0" & vbCrLf
        sqlSTR = sqlSTR & "begin" & vbCrLf
        sqlSTR = sqlSTR & "update fiaccountdate set FLastAmount=@FLastAmount+FDaiFang-FJieFang " & vbCrLf
        sqlSTR = sqlSTR & "where fid=(select top 1 FID FROM fiaccountdate WHERE FID>@FID order by FID)" & vbCrLf
        sqlSTR = sqlSTR & "End" & vbCrLf
        sqlSTR = sqlSTR & "End" & vbCrLf
        sqlSTR = sqlSTR & "CLOSE MyCrsrRef1" & vbCrLf
        sqlSTR = sqlSTR & "DEALLOCATE MyCrsrRef1" & vbCrLf
        ExecNoReturn(sqlSTR)
    End Function
    ''' <summary>
    ''' 获取模板信息 For BeforFiling 主
    ''' </summary>
    Public Shared Function GetSelectSQLByTemplateID(ByVal FID As Integer, Optional ByVal FPage As Integer = 0) As String
        Try
            Dim FItemIndexStr As Integer
            Dim dsTemp, dshaveitem As DataSet
            Dim FItemClassType As String
            Dim b, l As Integer
            Dim FNoFrom As String
            Dim m As Integer
            Dim sqlStr, sqlselect, FTableStr As String
            If FPage = 0 Or FPage = 1 Then
                ' dsTemp holds the lookup rows, those with a non-empty SelItemCls; dshaveitem
                ' holds the rest. The first loop only runs when both sets have rows.
                dsTemp = GetDataSet("select * from BsTemplate where ftype=" & FID & " and FPage=0 and SelItemCls<>''  and mapname<>'FInDB' order by Visible desc, FIndex,FID", "DefaultTable")
                dshaveitem = GetDataSet("select * from BsTemplate where ftype=" & FID & " and FPage=0 and SelItemCls=''  and mapname<>'FInDB' order by Visible desc, FIndex,FID", "DefaultTable")
                If dsTemp.Tables(0).Rows.Count > 0 And dshaveitem.Tables(0).Rows.Count > 0 Then
                    For b = 0 To dsTemp.Tables(0).Rows.Count - 1
                        With dsTemp.Tables(0)
                            If .Rows(b)("NeedSave") = 1 Then
                                sqlselect = sqlselect & ",a." & .Rows(b)("MapName")
                            Else
                                ' The alias counter is shared by both pages, so header lookups
                                ' might become t1 and t2 and the first entry lookup then becomes
                                ' t3, keeping join aliases unique.
                                FItemIndexStr = FItemIndexStr + 1
                                If .Rows(b)("SelItemCls") <> "" Then
                                    sqlselect = sqlselect & ",t" & FItemIndexStr & "." & .Rows(b)("SelFieldName") & " " & .Rows(b)("MapName")
                                    ' SelItemCls -105 joins BsSubmessage directly. Any other value
                                    ' is a bstransaction FID whose FHeadTable names the table to
                                    ' join.
                                    If Val(.Rows(b)("SelItemCls")) = -105 Then
                                        FItemClassType = "BsSubmessage"
                                    Else
                                        FItemClassType = ExecReturnName("select * from bstransaction where fid=" & .Rows(b)("SelItemCls"), "FHeadTable")
                                    End If
                                    ' Overwrites SelItemCls in the in-memory row with the alias
                                    ' prefix. The second loop reads it back from here, so this
                                    ' pass must run first.
                                    .Rows(b)("SelItemCls") = "t" & FItemIndexStr & "."
                                    FTableStr = FTableStr & vbCrLf & "left join " & FItemClassType & " t" & FItemIndexStr
                                    For l = 0 To dshaveitem.Tables(0).Rows.Count - 1
                                        ' The ON clause comes from the non-lookup row whose
                                        ' MapName, passed through GetTextNo with "_", equals this
                                        ' lookup's MapName and whose SelFieldName is "FID".
                                        If .Rows(b)("MapName") = GetTextNo(dshaveitem.Tables(0).Rows(l)("MapName"), "_") Then
                                            If dshaveitem.Tables(0).Rows(l)("SelFieldName") = "FID" Then
                                                FTableStr = FTableStr & " on a." & GetTextName(dshaveitem.Tables(0).Rows(l)("MapName"), "_") & "=t" & FItemIndexStr & ".FID"
                                            End If
                                        End If
                                    Next
                                End If
                            End If
                        End With
                    Next
                End If
                If dshaveitem.Tables(0).Rows.Count > 0 Then
                    For b = 0 To dshaveitem.Tables(0).Rows.Count - 1
                        With dshaveitem.Tables(0)
                            If .Rows(b)("SelFieldName") = "" Then
                                sqlselect = sqlselect & ",a." & .Rows(b)("MapName")
                            End If
                            ' A non-lookup row with a SelFieldName selects that field from the
                            ' joined table, prefixed by the alias that the first pass stored in
                            ' the matching lookup row, and is aliased as its own MapName.
                            If .Rows(b)("SelFieldName") <> "" Then
                                FNoFrom = GetTextNo(.Rows(b)("MapName"), "_")
                                For m = 0 To dsTemp.Tables(0).Rows.Count - 1
                                    If FNoFrom = dsTemp.Tables(0).Rows(m)("MapName") Then
                                        sqlselect = sqlselect & "," & dsTemp.Tables(0).Rows(m)("SelItemCls") & .Rows(b)("SelFieldName") & " " & .Rows(b)("MapName")
                                        Exit For
                                    End If
                                Next
                            End If
                        End With
                    Next
                End If
            End If
            If FPage = 0 Or FPage = 2 Then
                dsTemp = GetDataSet("select * from BsTemplate where ftype=" & FID & " and FPage=1 and SelItemCls<>'' and mapname<>'FInDB' order by Visible desc, FIndex,FID", "DefaultTable")
                dshaveitem = GetDataSet("select * from BsTemplate where ftype=" & FID & " and FPage=1 and SelItemCls='' and mapname<>'FInDB' order by Visible desc, FIndex,FID", "DefaultTable")
                If dsTemp.Tables(0).Rows.Count > 0 And dshaveitem.Tables(0).Rows.Count > 0 Then
                    For b = 0 To dsTemp.Tables(0).Rows.Count - 1
                        With dsTemp.Tables(0)
                            If .Rows(b)("NeedSave") = 1 Then
                                ' The same two passes as above, for page 1 rows on the entry alias
                                ' b.
                                sqlselect = sqlselect & ",b." & .Rows(b)("MapName")
                            Else
                                FItemIndexStr = FItemIndexStr + 1
                                If .Rows(b)("SelItemCls") <> "" Then
                                    sqlselect = sqlselect & ",t" & FItemIndexStr & "." & .Rows(b)("SelFieldName") & " " & .Rows(b)("MapName")
                                    If Val(.Rows(b)("SelItemCls")) = -105 Then
                                        FItemClassType = "BsSubmessage"
                                    Else
                                        FItemClassType = ExecReturnName("select * from bstransaction where fid=" & .Rows(b)("SelItemCls"), "FHeadTable")
                                    End If
                                    .Rows(b)("SelItemCls") = "t" & FItemIndexStr & "."
                                    FTableStr = FTableStr & vbCrLf & "left join " & FItemClassType & " t" & FItemIndexStr
                                    For l = 0 To dshaveitem.Tables(0).Rows.Count - 1
                                        If .Rows(b)("MapName") = GetTextNo(dshaveitem.Tables(0).Rows(l)("MapName"), "_") Then
                                            If dshaveitem.Tables(0).Rows(l)("SelFieldName") = "FID" Then
                                                FTableStr = FTableStr & " on b." & GetTextName(dshaveitem.Tables(0).Rows(l)("MapName"), "_") & "=t" & FItemIndexStr & ".FID"
                                            End If
                                        End If
                                    Next
                                End If
                            End If
                        End With
                    Next
                End If
                If dshaveitem.Tables(0).Rows.Count > 0 Then
                    For b = 0 To dshaveitem.Tables(0).Rows.Count - 1
                        With dshaveitem.Tables(0)
                            If .Rows(b)("SelFieldName") = "" Then
                                sqlselect = sqlselect & ",b." & .Rows(b)("MapName")
                            End If
                            If .Rows(b)("SelFieldName") <> "" Then
                                FNoFrom = GetTextNo(.Rows(b)("MapName"), "_")
                                For m = 0 To dsTemp.Tables(0).Rows.Count - 1
                                    If FNoFrom = dsTemp.Tables(0).Rows(m)("MapName") Then
                                        sqlselect = sqlselect & "," & dsTemp.Tables(0).Rows(m)("SelItemCls") & .Rows(b)("SelFieldName") & " " & .Rows(b)("MapName")
                                        Exit For
                                    End If
                                Next
                            End If
                        End With
                    Next
                End If
            End If
            ' GetBsTransaction supplies the header and entry table names. Every statement begins
            ' with the constant column FInDb, so sqlselect's leading comma always follows a
            ' column.
            dsTemp = GetBsTransaction(FID)
            If FPage = 1 Then
                sqlStr = "select top 5000 1 FInDb" & sqlselect & vbCrLf & " from " & dsTemp.Tables(0).Rows(0)("FHeadTable") & " a " & FTableStr & " WHERE 1=1 "
            ElseIf FPage = 0 Then
                ' For FPage 0 with no entry table, only the header table is queried, even though
                ' page 1 columns may already be in sqlselect.
                If dsTemp.Tables(0).Rows(0)("FEntryTable").ToString.Trim = "" Then
                    sqlStr = "select top 5000 1 FInDb" & sqlselect & vbCrLf & " from " & dsTemp.Tables(0).Rows(0)("FHeadTable") & " a " & FTableStr & " WHERE 1=1 "
                Else
                    sqlStr = "select top 5000 1 FInDb" & sqlselect & vbCrLf & " from " & dsTemp.Tables(0).Rows(0)("FHeadTable") & " a inner join " & dsTemp.Tables(0).Rows(0)("FEntryTable") & " b  on a.fid=b.feid " & vbCrLf & FTableStr & " WHERE 1=1 "
                End If
            Else
                ' Any FPage other than 0 or 1 reads from the entry table alone.
                sqlStr = "select top 5000 1 FInDb" & sqlselect & vbCrLf & " from " & dsTemp.Tables(0).Rows(0)("FEntryTable") & " b " & FTableStr & " WHERE 1=1 "
            End If
            GetSelectSQLByTemplateID = sqlStr
        Catch ex As Exception
            GetSelectSQLByTemplateID = ""
        End Try
    End Function
    Public Shared Function ExecFormula(ByVal Formu As String) As Double
        Try
            Dim SC As New MSScriptControl.ScriptControlClass
            SC.Language = "VBScript"
            SC.UseSafeSubset = True
            ' Backticks become double quotes, so a formula can carry VBScript string literals
            ' without VB-side quoting. For example, "1+2*3" evaluates to 7.
            Formu = Replace(Formu, "`", """")
            ' The script result passes through Val. Any script or conversion error returns 0.0.
            ExecFormula = Val(SC.Eval(Formu))
        Catch ex As Exception
            Return 0.0
        End Try
    End Function
    ''' <summary>
    ''' Loads FunctionCode into a new VBScript engine and calls FunctionName with no arguments. Any
    ''' error returns 0.
    ''' </summary>
    Public Shared Function ExecScriptFunction(ByVal FunctionName As String, _
                                              ByVal FunctionCode As String) As Object
        Try
            Dim sc As New MSScriptControl.ScriptControlClass
            sc.Language = "VBScript"
            sc.UseSafeSubset = True
            sc.AddCode(FunctionCode)
            Return sc.Run(FunctionName)
        Catch ex As Exception
            Return 0
        End Try
    End Function
    ''' <summary>
    ''' Replaces each "[key]" with Val of its HtValue entry, so "[Qty]*[Price]" with Qty "3" and
    ''' Price "2.5" becomes "3*2.5" and returns 7.5. A non-numeric value becomes 0.
    ''' </summary>
    Public Shared Function CreateAndExecFormula(ByVal Formula As String, _
                                                ByVal FunctionName As String, _
                                                ByVal HtValue As Hashtable, _
                                                ByVal HtPar As Hashtable) As Double
        Try
            For Each keyName As String In HtValue.Keys
                Formula = Formula.Replace("[" + keyName + "]", Val(HtValue.Item(keyName).ToString))
            Next
            ' Any "if" in the text, in any case and even inside another word, routes the formula
            ' through a wrapped Function, whose body must assign to FunctionName to return a
            ' value. Otherwise it is a plain expression.
            If Formula.ToLower.IndexOf("if") <> -1 Then
                Dim str As String = "Function " + FunctionName + vbCrLf + Formula + vbCrLf + "End Function"
                ' When FHShowFormula is 1, the final script text is shown modally before it runs.
                If HtPar.Item("FHShowFormula") = 1 Then
                    ShowHelpText(str, True, "")
                End If
                Return ExecScriptFunction(FunctionName, str)
            Else
                If HtPar.Item("FHShowFormula") = 1 Then
                    ShowHelpText(Formula, True, "")
                End If
                Return ExecFormula(Formula)
            End If

        Catch ex As Exception
            Return 0
        End Try
    End Function
    ''' <summary>
    ''' A modal window is disposed after it closes and Nothing is returned. A modeless window is
    ''' returned so the caller can manage it. Errors are swallowed, and Nothing is returned.
    ''' </summary>
    Public Shared Function ShowHelpText(ByVal FText As String, _
                                         ByVal ShowDialog As Boolean, Optional ByVal FormText As String = "") As Object
        Try
            Dim frmHelpText As New CalsaVanPublicFormItem.frmHelpText()
            If FormText <> "" Then frmHelpText.Text = FormText
            frmHelpText.m_FText = FText
            If ShowDialog Then
                frmHelpText.ShowDialog()
                frmHelpText.Dispose()
            Else
                frmHelpText.Show()
                Return frmHelpText
            End If

        Catch ex As Exception

        End Try
    End Function
    Public Shared Sub ShowHelpRFT(ByVal FID As Integer, _
                                         ByVal ShowDialog As Boolean, Optional ByVal FormText As String = "")
        Try
            Dim frmHelpText As New CalsaVanPublicFormItem.frmHelpText()
            If FormText <> "" Then frmHelpText.Text = FormText
            ' Loads the FHFile column of the PelbeNorECKFCont row with this FID as the window's RTF
            ' content.
            frmHelpText.m_FRtf = ExecReturnName("select * from PelbeNorECKFCont where fid=" & FID, "FHFile")
            ' The modal path disposes the window on close. The modeless path leaves it open
            ' without returning it to the caller.
            If ShowDialog Then
                frmHelpText.ShowDialog()
                frmHelpText.Dispose()
            Else
                frmHelpText.Show()
            End If
        Catch ex As Exception

        End Try
    End Sub
End Class
