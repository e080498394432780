''' <summary>
''' Rebuilds the permission rows in bsrightlist for one transaction type, and opens the SoftTools
''' export dialog in one of three modes. SetRightList first clears the twelve numbered rights of the
''' type found under the parent menu. It then reads the transaction's FType and description to
''' choose which rights to insert, and checks bstemplate for audit, close and void fields. After
''' running that batch, it sets FVisible on every right of the type. The three ExportOneRow
''' overloads share no state, and each catches its own errors and shows them in a message box.
''' </summary>
Module PubMod
    ''' <summary>
    ''' FGroupID and FTempID drive separate halves: a zero skips that half. bCancel is only ever set
    ''' to True, on an exception, so callers should start it at False. Statements are joined with
    ''' line breaks and sent in a single ExecNoReturn call.
    ''' </summary>
    Public Function SetRightList(ByVal FGroupID As Integer, _
                                 ByVal FTempID As String, _
                                 ByVal ParentID As Integer, _
                                 ByVal FVisible As Integer, _
                                 ByRef bCancel As Boolean) As String
        Dim SQLText As String
        Dim ds As DataSet
        Dim tempid As String
        Dim tempname As String
        Try
            SQLText = ""
            '清除原有权限
            If FGroupID <> 0 Then
                '有GroupID表明是单据类别，需要进行选择
                SQLText = "select * from sysmanu where FParentID=" & ParentID
                ' The FTypeID of the sysmanu row under ParentID names the rights deleted below; it
                ' is looked up separately from FTempID.
                tempid = BaseFunction.ExecReturnName(SQLText, "FTypeID")

                ' Val gives zero for empty or non-numeric text, and any nonzero value counts as
                ' True, so a missing type id skips the delete.
                If Val(tempid) Then
                    ' Suffixes _001 to _012 cover every right the insert block can create, so
                    ' rights left over from an earlier template layout are removed too.
                    SQLText = "delete from bsrightlist where FID ='" & tempid & "_001'" & vbCrLf
                    SQLText = SQLText & "delete from bsrightlist where FID ='" & tempid & "_002'" & vbCrLf
                    SQLText = SQLText & "delete from bsrightlist where FID ='" & tempid & "_003'" & vbCrLf
                    SQLText = SQLText & "delete from bsrightlist where FID ='" & tempid & "_004'" & vbCrLf
                    SQLText = SQLText & "delete from bsrightlist where FID ='" & tempid & "_005'" & vbCrLf
                    SQLText = SQLText & "delete from bsrightlist where FID ='" & tempid & "_006'" & vbCrLf
                    SQLText = SQLText & "delete from bsrightlist where FID ='" & tempid & "_007'" & vbCrLf
                    SQLText = SQLText & "delete from bsrightlist where FID ='" & tempid & "_008'" & vbCrLf
                    SQLText = SQLText & "delete from bsrightlist where FID ='" & tempid & "_009'" & vbCrLf
                    SQLText = SQLText & "delete from bsrightlist where FID ='" & tempid & "_010'" & vbCrLf
                    SQLText = SQLText & "delete from bsrightlist where FID ='" & tempid & "_011'" & vbCrLf
                    SQLText = SQLText & "delete from bsrightlist where FID ='" & tempid & "_012'" & vbCrLf
                    BaseFunction.ExecNoReturn(SQLText)
                End If
                ' Resetting here stops the deletes from being sent a second time in the batch run
                ' at the end.
                SQLText = ""
            End If

            If Val(FTempID) <> 0 Then
                '其它权限
                FTempID = CLng(Fix(Val(FTempID))).ToString(System.Globalization.CultureInfo.InvariantCulture)
                ' Rows(0) expects a bstransaction row for this id. With none, indexing throws, and
                ' the catch below sets bCancel.
                ds = BaseFunction.GetDataSet("select * from bstransaction where fid=" & FTempID, "DefaultTable")
                ' tempid holds FType as text, and the numeric comparisons below convert it, so a
                ' stored "-5" matches -5.
                tempid = ds.Tables(0).Rows(0)("FType")
                tempname = Replace(CStr(ds.Tables(0).Rows(0)("FDescription")), "'", "''")
                ' Types -5 and -7 get only view, export and print (_001, _011, _012).
                If tempid = -5 Or tempid = -7 Then
                    SQLText = SQLText & "insert into bsrightlist(FID,FName,FGroupID,FParentID)" & vbCrLf
                    SQLText = SQLText & "values('" & FTempID.ToString & "_001','" & tempname & "查看',0," & ParentID & ")" & vbCrLf
                    SQLText = SQLText & "insert into bsrightlist(FID,FName,FGroupID,FParentID)" & vbCrLf
                    SQLText = SQLText & "values('" & FTempID.ToString & "_011','" & tempname & "导出',0," & ParentID & ")" & vbCrLf
                    SQLText = SQLText & "insert into bsrightlist(FID,FName,FGroupID,FParentID)" & vbCrLf
                    SQLText = SQLText & "values('" & FTempID.ToString & "_012','" & tempname & "打印',0," & ParentID & ")" & vbCrLf
                ElseIf tempid = -11 Or tempid = -12 Then
                    SQLText = SQLText & "insert into bsrightlist(FID,FName,FGroupID,FParentID)" & vbCrLf
                    SQLText = SQLText & "values('" & FTempID.ToString & "_001','" & tempname & "查看',0," & ParentID & ")" & vbCrLf
                Else
                    SQLText = SQLText & "insert into bsrightlist(FID,FName,FGroupID,FParentID)" & vbCrLf
                    SQLText = SQLText & "values('" & FTempID.ToString & "_001','" & tempname & "查看',0," & ParentID & ")" & vbCrLf
                    ' This insert header is shared. For types -3, -4 and -6, the add values (_002)
                    ' follow it, and a fresh header is opened for _003. Otherwise the modify
                    ' values on the next branch attach straight to this header.
                    SQLText = SQLText & "insert into bsrightlist(FID,FName,FGroupID,FParentID)" & vbCrLf
                    If tempid = -3 Or tempid = -4 Or tempid = -6 Then
                        SQLText = SQLText & "values('" & FTempID.ToString & "_002','" & tempname & "新增',0," & ParentID & ")" & vbCrLf
                        SQLText = SQLText & "insert into bsrightlist(FID,FName,FGroupID,FParentID)" & vbCrLf
                    End If
                    SQLText = SQLText & "values('" & FTempID.ToString & "_003','" & tempname & "修改',0," & ParentID & ")" & vbCrLf
                    SQLText = SQLText & "insert into bsrightlist(FID,FName,FGroupID,FParentID)" & vbCrLf
                    SQLText = SQLText & "values('" & FTempID.ToString & "_004','" & tempname & "删除',0," & ParentID & ")" & vbCrLf
                    SQLText = SQLText & "insert into bsrightlist(FID,FName,FGroupID,FParentID)" & vbCrLf
                    SQLText = SQLText & "values('" & FTempID.ToString & "_011','" & tempname & "导出',0," & ParentID & ")" & vbCrLf
                    SQLText = SQLText & "insert into bsrightlist(FID,FName,FGroupID,FParentID)" & vbCrLf
                    SQLText = SQLText & "values('" & FTempID.ToString & "_012','" & tempname & "打印',0," & ParentID & ")" & vbCrLf

                    ' Audit and unaudit (_005/_006) are added only when a bstemplate field for
                    ' this type maps to FHChecker1. The next two checks do the same for close
                    ' (_007/_008) with FHClosed and void (_009/_010) with FHZuoFei.
                    If BaseFunction.ExecReturnRowCount("select * from bstemplate where mapname='FHChecker1' and ftype=" & FTempID) > 0 Then
                        SQLText = SQLText & "insert into bsrightlist(FID,FName,FGroupID,FParentID)" & vbCrLf
                        SQLText = SQLText & "values('" & FTempID.ToString & "_005','" & tempname & "审核',0," & ParentID & ")" & vbCrLf
                        SQLText = SQLText & "insert into bsrightlist(FID,FName,FGroupID,FParentID)" & vbCrLf
                        SQLText = SQLText & "values('" & FTempID.ToString & "_006','" & tempname & "反审核',0," & ParentID & ")" & vbCrLf
                    End If
                    If BaseFunction.ExecReturnRowCount("select * from bstemplate where mapname='FHClosed' and ftype=" & FTempID) > 0 Then
                        SQLText = SQLText & "insert into bsrightlist(FID,FName,FGroupID,FParentID)" & vbCrLf
                        SQLText = SQLText & "values('" & FTempID.ToString & "_007','" & tempname & "关闭',0," & ParentID & ")" & vbCrLf
                        SQLText = SQLText & "insert into bsrightlist(FID,FName,FGroupID,FParentID)" & vbCrLf
                        SQLText = SQLText & "values('" & FTempID.ToString & "_008','" & tempname & "反关闭',0," & ParentID & ")" & vbCrLf
                    End If
                    If BaseFunction.ExecReturnRowCount("select * from bstemplate where mapname='FHZuoFei' and ftype=" & FTempID) > 0 Then
                        SQLText = SQLText & "insert into bsrightlist(FID,FName,FGroupID,FParentID)" & vbCrLf
                        SQLText = SQLText & "values('" & FTempID.ToString & "_009','" & tempname & "作废',0," & ParentID & ")" & vbCrLf
                        SQLText = SQLText & "insert into bsrightlist(FID,FName,FGroupID,FParentID)" & vbCrLf
                        SQLText = SQLText & "values('" & FTempID.ToString & "_010','" & tempname & "反作废',0," & ParentID & ")" & vbCrLf
                    End If
                End If
                If tempid = -10 Or tempid = -11 Or tempid = -12 Then
                    SQLText = SQLText & ""
                End If
            End If
            ' SQLText is empty when FTempID is zero, so both the batch and the visibility update
            ' are skipped.
            If SQLText <> "" Then
                '执行语句的书写
                BaseFunction.ExecNoReturn(SQLText)

                If FVisible = 1 Then
                    If Val(FTempID) = 0 Then
                        SQLText = "update bsrightlist set FVisible=0 where fid like '" & FTempID.ToString & "\_%' escape '\'"
                        SQLText = SQLText & vbCrLf & "update bsrightlist set FVisible=1 where fid = '" & FTempID.ToString & "_001'"
                    Else
                        ' The escaped underscore makes the pattern literal, so "12\_%" matches
                        ' "12_001" but not "123_001". An unescaped "_" would match any single
                        ' character.
                        SQLText = "update bsrightlist set FVisible=1 where fid like '" & FTempID.ToString & "\_%' escape '\'"
                    End If
                Else
                    ' Any FVisible value other than 1 hides every right of this type.
                    SQLText = "update bsrightlist set FVisible=0 where fid like '" & FTempID.ToString & "\_%' escape '\'"
                End If
                ' The update runs as its own call after the inserts. If it fails, the inserted
                ' rows stay and bCancel is set.
                BaseFunction.ExecNoReturn(SQLText)
            End If

        Catch ex As Exception
            ' The error text is shown directly, and the function returns without rethrowing.
            bCancel = True
            MsgBox(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Opens the tool in single-row export mode for the given map name and template id. Each
    ''' overload sets its mode flag and parameters on a new instance before ShowDialog.
    ''' </summary>
    Public Function ExportOneRow(ByVal MapName As String, ByVal FTypeID As Integer) As String
        Try
            Dim tool As New CalsaVan.PingTai.SoftTools.tool
            tool.m_ExportOneRow = True
            tool.m_MapName = MapName
            tool.m_TempID = FTypeID
            tool.ShowDialog()
        Catch ex As Exception
            BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try

    End Function

    ''' <summary>
    ''' Opens the tool in menu export mode for the menu id given.
    ''' </summary>
    Public Function ExportOneRow(ByVal FManuID As Integer) As String
        Try
            Dim tool As New CalsaVan.PingTai.SoftTools.tool
            tool.m_ExportManu = True
            tool.m_ManuID = FManuID
            tool.ShowDialog()
        Catch ex As Exception
            BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Function

    ''' <summary>
    ''' Opens the tool in data-table export mode with the given DataSet, the target table name, and
    ''' optional SQL passed through as m_SQLBefore; an omitted SQLBefore is sent as an empty string.
    ''' </summary>
    Public Function ExportOneRow(ByVal Ds As DataSet, ByVal FTableName As String, Optional ByVal SQLBefore As String = "") As String
        Try
            Dim tool As New CalsaVan.PingTai.SoftTools.tool
            tool.m_ExportDatatable = True
            tool.m_Ds = Ds
            tool.m_FTable = FTableName
            tool.m_SQLBefore = SQLBefore
            tool.ShowDialog()
        Catch ex As Exception
            BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Function

End Module
