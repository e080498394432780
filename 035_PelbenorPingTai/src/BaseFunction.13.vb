Imports Microsoft.Win32
Imports System.Data
Imports System.Data.SqlClient
Imports System.Runtime.InteropServices
Partial Public Class BaseFunction
    Public Shared Function CheckBeforeDelete(ByVal FID As Integer, ByVal FTempID As Integer) As Boolean

        Dim Sql As String
        Dim i As Integer
        Dim FFieldName As String
        Dim DsTemp As System.Data.DataSet

        Try


            ' Deletion is refused outright only when FTempID is -105 and FID is below 1000000. Any
            ' other template, or an FID of 1000000 or more, goes on to the reference check. For
            ' example, (-105, 12) throws at once, while (-105, 1000005) is checked.
            If FTempID <> -105 Or FID >= 1000000 Then
                Sql = "select  a.*,c.*   from bstemplate a ," & vbCrLf
                Sql = Sql & "(select ftype, mapname from bstemplate where selitemcls='" & FTempID & "') b" & vbCrLf
                Sql = Sql & ",bstransaction c" & vbCrLf
                ' Finds saved template fields that select by 'fid', belong to the same ftype as
                ' template FTempID, and whose MapName up to and including the first underscore
                ' equals that template's MapName plus '_'. For example, "Item_Unit" has the prefix
                ' "Item_".
                Sql = Sql & "where a.ftype=b.ftype and substring(a.mapname,1,CHARINDEX('_',a.mapname))=b.mapname+'_' and a.needsave=1 and a.selfieldname='fid'" & vbCrLf
                Sql = Sql & "and a.ftype=c.fid" & vbCrLf

                DsTemp = GetDataSet(Sql, "DefaultTable")
                ' If no template field can refer to the item, nothing can block the delete, so
                ' True is returned.
                If DsTemp Is Nothing Then
                    CheckBeforeDelete = True
                    Exit Function
                ElseIf DsTemp.Tables(0).Rows.Count = 0 Then
                    CheckBeforeDelete = True
                    Exit Function
                Else

                    Sql = ""
                    For i = 0 To DsTemp.Tables(0).Rows.Count - 1
                        ' The column compared with FID in the query below is taken from MapName
                        ' through GetTextName with "_".
                        FFieldName = GetTextName(DsTemp.Tables(0).Rows(i)("MapName"), "_")
                        ' A field on page 0 with a head table is searched in FHeadTable; otherwise
                        ' it is searched in FEntryTable if one is named. A field with neither
                        ' table adds nothing to the query.
                        If DsTemp.Tables(0).Rows(i)("FPage") = 0 And DsTemp.Tables(0).Rows(i)("FHeadTable").trim <> "" Then
                            If Sql = "" Then
                                ' Each part selects the field's FDescription as FName. The parts
                                ' are joined with UNION, so a match reports which kind of record
                                ' refers to FID, and repeated descriptions collapse into one row.
                                Sql = "select '" & DsTemp.Tables(0).Rows(i)("FDescription") & "' FName from " & DsTemp.Tables(0).Rows(i)("FHeadTable") & " where " & FFieldName & "=" & FID
                            Else
                                Sql = Sql & vbCrLf & " union " & vbCrLf & "select '" & DsTemp.Tables(0).Rows(i)("FDescription") & "' FName from " & DsTemp.Tables(0).Rows(i)("FHeadTable") & " where " & FFieldName & "=" & FID
                            End If
                        ElseIf DsTemp.Tables(0).Rows(i)("FEntryTable").trim <> "" Then
                            If Sql = "" Then
                                Sql = "select '" & DsTemp.Tables(0).Rows(i)("FDescription") & "' FName from " & DsTemp.Tables(0).Rows(i)("FEntryTable") & " where " & FFieldName & "=" & FID
                            Else
                                Sql = Sql & vbCrLf & " union " & vbCrLf & "select '" & DsTemp.Tables(0).Rows(i)("FDescription") & "' FName from " & DsTemp.Tables(0).Rows(i)("FEntryTable") & " where " & FFieldName & "=" & FID
                            End If
                        End If

                    Next

                    DsTemp = GetDataSet(Sql, "DefaultTable")
                    If DsTemp Is Nothing Then
                        CheckBeforeDelete = True
                        Exit Function
                    ElseIf DsTemp.Tables(0).Rows.Count = 0 Then
                        CheckBeforeDelete = True
                        Exit Function
                    Else
                        ' Only the first referencing description is named in the message.
                        Throw New System.Exception("已经关联" & DsTemp.Tables(0).Rows(0)("FName") & ",不允许删除")
                    End If
                End If


            Else
                Throw New System.Exception("不允许删除此辅助资料")
            End If
        Catch ex As System.Exception
            ' This catch also receives the two exceptions thrown above. Callers therefore get
            ' either True or an exception with this prefix plus the inner exception's full
            ' ToString, never False.
            Throw New System.Exception("检查是否删除发生错误" & ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' These getters return whatever was last stored in the PelbeNorEnum shared fields; no value is
    ''' computed or cached here.
    ''' </summary>
    Public Overloads Shared Function GetDataBaseName() As String
        GetDataBaseName = PelbeNorEnum.g_DataBaseName
    End Function

    Public Shared Function GetConnString() As String
        GetConnString = PelbeNorEnum.g_ConnString
    End Function

    Public Overloads Shared Function GetUserID() As String
        GetUserID = PelbeNorEnum.g_UserID
    End Function

    Public Overloads Shared Function GetUserFID() As Integer
        GetUserFID = PelbeNorEnum.g_UserFID
    End Function

    Public Overloads Shared Function GetUserName() As String
        GetUserName = PelbeNorEnum.g_UserName
    End Function
    Public Shared Function GetAppPath() As String
        GetAppPath = PelbeNorEnum.g_AppPath
    End Function
    Public Shared Function GetServerName() As String
        GetServerName = PelbeNorEnum.g_ServerName
    End Function
    Public Shared Function GetCustName() As String
        GetCustName = PelbeNorEnum.g_CustName
    End Function

End Class
