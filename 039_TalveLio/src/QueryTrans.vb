' Handles key-down in the quick-find box of a grid-bound bill and fills that bill's grid with a
' project cost summary. When template 1001107 asks for map "FHXMBH", one T-SQL batch stages the
' project whose number was typed in a temp table. It then fills in its expense and wage totals and
' returns it. Init must attach the event source before any key-down is handled.
Imports Pelbenor.PingTai.SyroDor
Imports Pelbenor.PingTai.BaseFunction
Imports Pelbenor.PingTai.PelbeNorEnum
Imports Pelbenor.PingTai.PelbeNorPublicEnum
Public Class QueryTrans
    ''' <summary>
    ''' WithEvents lets the handler below run for whatever object Init assigns here.
    ''' </summary>
    Private WithEvents m_trans As BaseDGViewEvent
    Public Sub Init(ByVal o As Object)
        m_trans = o
    End Sub

    Private Sub m_trans_AEvQuickFindTextBoxKeyDown(ByVal sender As Object, ByVal e As QuitFindKeyEventArgs, ByRef bCancel As Boolean) Handles m_trans.AEvQuickFindTextBoxKeyDown
        Try
            If m_trans.m_Bill.m_TempID = 1001107 Then
                If e.QuitFindMapName = "FHXMBH" Then
                    Dim sql As String
                    ' Zero decimal(18,10) placeholders give the temp table typed columns for the
                    ' later updates to fill.
                    sql = "select  a.fno FHXMBH,a.fhname FHXMMC,fhkssj FHKSSJ, FHJSSJ,b.fhname FHKHMC," + _
                    "convert(decimal(18,10),0.0) FHCBF,convert(decimal(18,10),0.0) FHCLF,convert(decimal(18,10),0.0) FHZGZSJ," + _
                    "convert(decimal(18,10),0.0) FHXMZFY,convert(decimal(18,10),0.0) FHSRZE,convert(decimal(18,10),0.0) FHXMSYKS," + _
                    "convert(decimal(18,10),0.0) FHGZ,a.fid"
                    ' Doubling single quotes keeps the trimmed typed text inside the SQL literal.
                    sql = sql + vbCrLf + "into #Temp from SSXMGL a,bscust b where a.FHKHBHID=b.fid and a.fno='" & Replace(CStr(sender.text.trim), "'", "''") & "'"
                    sql = sql + vbCrLf + "update a1 set a1.FHXMZFY=round(a2.FHXMZFY,2) , a1.FHSRZE=round(a2.FHSRZE,2),a1.FHCBF=round(a2.FHCBF,2),a1.FHCLF=round(a2.FHCLF,2)"
                    sql = sql + vbCrLf + "from #Temp a1,"
                    ' Outflows with FHFYLXID 1000003 go to FHCLF and the others to FHCBF, and both
                    ' count in FHXMZFY; outflows of 100 (1000003) and 40 give FHCLF 100, FHCBF 40
                    ' and FHXMZFY 140.
                    sql = sql + vbCrLf + "(select b.fid, sum(FHInQty) FHSRZE,sum(FHOutQty) FHXMZFY ,sum(case when FHFYLXID=1000003 then 0 else FHOutQty end) FHCBF,sum(case when FHFYLXID=1000003 then FHOutQty else 0 end)  FHCLF"
                    sql = sql + vbCrLf + "from SSJYLSXMFYD a,#Temp b where a.FHXMBHID=b.fid group by b.fid) a2 where a1.fid=a2.fid"
                    ' The join leaves projects that have no wage entries unchanged.
                    sql = sql + vbCrLf + "update a1 set a1.FHZGZSJ=a2.FHZGZSJ,a1.FHGZ=isnull(a2.FEAmount,0),a1.FHXMZFY=a1.FHXMZFY+isnull(a2.FEAmount,0)"
                    sql = sql + vbCrLf + "from #Temp a1,"
                    sql = sql + vbCrLf + "(select b.fid, sum(FEGZYS+FEJBSJ) FHZGZSJ,sum(FEAmount) FEAmount " + _
                                                " from SSGZRZEntry a,#Temp b where a.FEXMBHID=b.fid group by b.fid) a2"
                    sql = sql + vbCrLf + "where(a1.fid = a2.fid)"
                    ' FHXMZFY already holds the wages.
                    sql = sql + vbCrLf + "update #Temp set FHXMSYKS=FHSRZE-FHXMZFY"
                    sql = sql + vbCrLf + "select * from #Temp order by FHXMBH"
                    sql = sql + vbCrLf + "drop table #Temp"
                    m_trans.m_Bill.FillDataToGrid(GetDataSet(sql, "DefaultTable"))
                End If

            End If
            If m_trans.m_Bill.m_TempID = 1001105 Then
                If e.QuitFindMapName = "FHXMBH" Then
                    Dim sql As String
                    m_trans.m_Bill.FillDataToGrid(GetDataSet(sql, "DefaultTable"))
                End If

            End If
        Catch ex As Exception
            ' Any failure shows the full exception text instead of propagating.
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try

    End Sub

End Class
