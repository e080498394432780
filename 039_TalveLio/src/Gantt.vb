' Draws task-progress Gantt bars on the GanttChart1 control from database rows and hands the
' result out as an image file or a Bitmap. Each save method fills the chart through one of the
' Init methods, then calls PaintChart, then saves or captures it, and that order must hold so the
' capture reflects the bars just added. InitData and InitDataDetailEx turn progress percentages
' into bars on a fixed January 2007 axis where each 10 percent is one day. InitDataDetail places
' bars on the project's real start and end dates instead. The Dt field is shared by InitData and
' InitDataDetailEx, while InitDataDetail uses its own local table.
Imports System.Windows.Forms
Imports System.Data
Imports System.Data.SqlClient
Imports Pelbenor.PingTai
Imports Pelbenor.PingTai.BaseFunction

Public Class Gantt

    ''' <summary>
    ''' Filled by InitData or InitDataDetailEx and kept after they return; InitDataDetail declares a
    ''' local Dt that hides this field.
    ''' </summary>
    Dim Dt As DataTable
    Private Sub InitData()
        Try
            Dim strSql As String
            Dim ChangDu As Integer
            Dim Hours As Integer
            Randomize()
            ' The constant 0 and 0.0 columns exist only as slots in each result row, so that the
            ' progress and cost values copied in later have columns to land in; without them those
            ' assignments would fail.
            strSql = "select a.*,0 SSXMRWFPID,a.FHSJXDSJ FHJHKSSJ,a.FHSJZSTASJ FHJHJSSJ ,a.FBiller FEZRR_FHname,d.fhname FHCustName,0.0 JiHuaJinDu,0.0 ShiJiJinDu,0.0 FEQty,0.0 ShiYongTime,0.0 FJiHuaChengBen,0.0 FShiJiChengBen  from SSXMGL a,bscust d where a.FHKHBHID=d.fid  "
            Dt = GetDataTable(strSql, "DefaultTable")
            If (Dt.Rows.Count > 0) Then
                With GanttChart1
                    ' A fixed ten-day window used as a percentage scale: 1 January is 0 percent
                    ' and 11 January is 100 percent.
                    .FromDate = New DateTime(2007, 1, 1)
                    .ToDate = New DateTime(2007, 1, 11)
                    .HeadderType = 1
                    Dim colors As New List(Of BarInformation)
                    Dim barName, barName2 As String
                    Dim Fdt As DataTable
                    For i As Integer = 0 To Dt.Rows.Count - 1
                        ' The label is the name plus the planned start and end as month.day, for
                        ' example a task from 3 May to 20 June gives "Name(5.3-6.20)".
                        barName = Dt.Rows(i)("FHName") & "(" & CDate(Dt.Rows(i)("FHJHKSSJ")).Month & "." & CDate(Dt.Rows(i)("FHJHKSSJ")).Day & "-" & CDate(Dt.Rows(i)("FHJHJSSJ")).Month & "." & CDate(Dt.Rows(i)("FHJHJSSJ")).Day & ")"
                        Fdt = GetDataTable("Pro_CalsaVanMutiTaskExpand 50," & Dt.Rows(i)("FID") & ",2", "DefaultTable") '如果上级任务的界面加载后新添加了分任务，该情况下不会刷新上级任务界面
                        ' The stored procedure's first row is copied into the project row, so the
                        ' row later attached to each bar carries the same progress and cost
                        ' figures. An empty result makes Rows(0) throw, and the Catch below
                        ' rethrows it.
                        Dt.Rows(i)("JiHuaJinDu") = Fdt.Rows(0)("JiHuaJinDu")
                        Dt.Rows(i)("ShiJiJinDu") = Fdt.Rows(0)("ShiJiJinDu")
                        Dt.Rows(i)("FEQty") = Fdt.Rows(0)("FEQty")
                        Dt.Rows(i)("ShiYongTime") = Fdt.Rows(0)("ShiYongTime")
                        Dt.Rows(i)("FJiHuaChengBen") = Fdt.Rows(0)("FJiHuaChengBen")
                        Dt.Rows(i)("FShiJiChengBen") = Fdt.Rows(0)("FShiJiChengBen")
                        ' When plan is ahead of actual, the longer plan bar (Blue) is added before
                        ' the actual bar (Aqua); the Else branch adds the longer actual bar first.
                        If (Fdt.Rows(0)("JiHuaJinDu") > Fdt.Rows(0)("ShiJiJinDu")) Then
                            ' Each full 10 percent moves the end one day past 1 January. For
                            ' example, 47 gives (47 - 7) / 10 + 1 = 5, so the bar ends on 5
                            ' January, and 100 gives 11, the axis end.
                            ChangDu = (Fdt.Rows(0)("JiHuaJinDu") - (Fdt.Rows(0)("JiHuaJinDu") Mod 10)) / 10 + 1
                            ' Values above 300 percent would give a day past 31 and make the
                            ' January DateTime invalid, so the day is capped. A negative
                            ' percentage gives a negative hour, and the DateTime constructor
                            ' throws.
                            If (ChangDu > 31) Then
                                ChangDu = 31
                            End If
                            ' Int drops the part of an hour. For example, 7 gives 16.8,
                            ' stored as 16.
                            Hours = Int((Fdt.Rows(0)("JiHuaJinDu") Mod 10) * 0.1 * 24)
                            ' The remainder after Mod 10 lies below 10, so Hours stays within 0 to
                            ' 23 and is valid for the constructor.
                            colors.Add(New BarInformation(barName, New DateTime(2007, 1, 1), New DateTime(2007, 1, ChangDu, Hours, 0, 0), System.Drawing.Color.Blue, System.Drawing.Color.Khaki, i, Dt.Rows(i)))
                            ChangDu = (Fdt.Rows(0)("ShiJiJinDu") - (Fdt.Rows(0)("ShiJiJinDu") Mod 10)) / 10 + 1
                            If (ChangDu > 31) Then
                                ChangDu = 31
                            End If
                            Hours = Int((Fdt.Rows(0)("ShiJiJinDu") Mod 10) * 0.1 * 24)
                            colors.Add(New BarInformation(barName, New DateTime(2007, 1, 1), New DateTime(2007, 1, ChangDu, Hours, 0, 0), System.Drawing.Color.Aqua, System.Drawing.Color.Khaki, i, Dt.Rows(i)))
                        ElseIf (Dt.Rows(i)("JiHuaJinDu") = Dt.Rows(i)("ShiJiJinDu") And Dt.Rows(i)("ShiJiJinDu") = 100) Then
                            colors.Add(New BarInformation(barName, New DateTime(2007, 1, 1), New DateTime(2007, 1, 11), System.Drawing.Color.GreenYellow, System.Drawing.Color.Khaki, i, Dt.Rows(i)))
                        Else
                            ' Actual is at least plan here, so the Aqua actual bar is added first
                            ' with the same 10-percent-per-day mapping.
                            ChangDu = (Fdt.Rows(0)("ShiJiJinDu") - (Fdt.Rows(0)("ShiJiJinDu") Mod 10)) / 10 + 1
                            If (ChangDu > 31) Then
                                ChangDu = 31
                            End If
                            Hours = Int((Fdt.Rows(0)("ShiJiJinDu") Mod 10) * 0.1 * 24)
                            colors.Add(New BarInformation(barName, New DateTime(2007, 1, 1), New DateTime(2007, 1, ChangDu, Hours, 0, 0), System.Drawing.Color.Aqua, System.Drawing.Color.Khaki, i, Dt.Rows(i)))

                            ChangDu = (Fdt.Rows(0)("JiHuaJinDu") - (Fdt.Rows(0)("JiHuaJinDu") Mod 10)) / 10 + 1
                            If (ChangDu > 31) Then
                                ChangDu = 31
                            End If
                            Hours = Int((Fdt.Rows(0)("JiHuaJinDu") Mod 10) * 0.1 * 24)
                            colors.Add(New BarInformation(barName, New DateTime(2007, 1, 1), New DateTime(2007, 1, ChangDu, Hours, 0, 0), System.Drawing.Color.Blue, System.Drawing.Color.Khaki, i, Dt.Rows(i)))


                        End If
                    Next
                    ' Bars are first collected in the list and then passed to the chart in the
                    ' same order, each carrying its source row.
                    For Each colorInfo As BarInformation In colors
                        .AddChartBar(colorInfo.RowText, colorInfo, colorInfo.FromTime, colorInfo.ToTime, colorInfo.Color, colorInfo.HoverColor, colorInfo.Index, colorInfo.m_DataRow)
                    Next
                End With
            End If
        Catch ex As Exception
            ' Rethrows with the original stack, although SaveAsImage and SaveAsBitmap catch it and
            ' discard it.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Any failure in loading, painting or saving is swallowed, so the caller gets no file and no
    ''' error.
    ''' </summary>
    Sub SaveAsImage(ByVal FileName As String)
        Try
            InitData()
            GanttChart1.PaintChart()
            GanttChart1.SaveImage(FileName)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' If any step throws, the exception is swallowed and the function returns Nothing, so callers
    ''' must check for Nothing.
    ''' </summary>
    Function SaveAsBitmap() As Bitmap
        Try
            InitData()
            GanttChart1.PaintChart()
            Return (GanttChart1.GetBitmap)
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Charts one project on its real dates: a summary row from the project table for the time
    ''' span, the subtask list from procedure mode 1, and the project's progress totals from mode 2.
    ''' </summary>
    Private Sub InitDataDetail(ByVal FID As Integer)
        Try
            Dim strSql As String
            Dim ChangDu As Integer
            Dim Hours As Integer
            Dim Kdt As DataTable
            Dim Dt As DataTable
            Randomize()
            strSql = "select FHYJGZL+FHYJGZLS FHJHGZL,FHJSSJ FHJHJSSJ,FHKSSJ FHJHKSSJ from SSXMGL where fid=" & FID
            Kdt = GetDataTable(strSql, "DefaultTable")
            '把直线场景表加载到任务列表中
            Dt = GetDataTable("Pro_CalsaVanMutiTaskExpand 50," & FID & ",1", "DefaultTable")
            ' The mode 2 result is assumed to have at least one row; the project's overall
            ' progress and name come from that row.
            Dim Fdr As DataRow = GetDataTable("Pro_CalsaVanMutiTaskExpand 50," & FID & ",2", "DefaultTable").Rows(0)
            If (Dt.Rows.Count > 0) Then
                With GanttChart1
                    ' The axis runs from the project's planned start to its planned end, so bars
                    ' here use real calendar dates.
                    .FromDate = CDate(Kdt.Rows(0)("FHJHKSSJ"))
                    .ToDate = CDate(Kdt.Rows(0)("FHJHJSSJ"))
                    .HeadderType = 0
                    Dim colors As New List(Of BarInformation)
                    Dim barName As String
                    barName = Fdr("FHName")
                    ' A Bisque bar spans the whole planned period and is added under index 0,
                    ' ahead of the progress bars for the same row.
                    colors.Add(New BarInformation(barName, CDate(Kdt.Rows(0)("FHJHKSSJ")), CDate(Kdt.Rows(0)("FHJHJSSJ")), System.Drawing.Color.Bisque, System.Drawing.Color.Khaki, 0, Fdr))
                    ' Only the start is truncated to midnight, so the span counts from the start
                    ' day. For example, start 1 March 10:00 and end 21 March give ts.Days = 20.
                    Dim ts As TimeSpan = CDate(Kdt.Rows(0)("FHJHJSSJ")) - CDate(Kdt.Rows(0)("FHJHKSSJ")).Date
                    If (Fdr("JiHuaJinDu") > Fdr("ShiJiJinDu")) Then
                        ChangDu = ts.Days
                        ' Progress is scaled to whole days of the span. With 20 days and 47
                        ' percent, 20 * 47 / 100 = 9.4 is stored as 9, so the bar ends nine days
                        ' after the start time.
                        Hours = ChangDu * Fdr("JiHuaJinDu") / 100
                        colors.Add(New BarInformation(barName, CDate(Kdt.Rows(0)("FHJHKSSJ")), CDate(Kdt.Rows(0)("FHJHKSSJ")).AddDays(Hours), System.Drawing.Color.Blue, System.Drawing.Color.Khaki, 0, Fdr))
                        Hours = ChangDu * Fdr("ShiJiJinDu") / 100
                        colors.Add(New BarInformation(barName, CDate(Kdt.Rows(0)("FHJHKSSJ")), CDate(Kdt.Rows(0)("FHJHKSSJ")).AddDays(Hours), System.Drawing.Color.Aqua, System.Drawing.Color.Khaki, 0, Fdr))
                    Else
                        ChangDu = ts.Days
                        Hours = ChangDu * Fdr("ShiJiJinDu") / 100
                        colors.Add(New BarInformation(barName, CDate(Kdt.Rows(0)("FHJHKSSJ")), CDate(Kdt.Rows(0)("FHJHKSSJ")).AddDays(Hours), System.Drawing.Color.Aqua, System.Drawing.Color.Khaki, 0, Fdr))

                        Hours = ChangDu * Fdr("JiHuaJinDu") / 100
                        colors.Add(New BarInformation(barName, CDate(Kdt.Rows(0)("FHJHKSSJ")), CDate(Kdt.Rows(0)("FHJHKSSJ")).AddDays(Hours), System.Drawing.Color.Blue, System.Drawing.Color.Khaki, 0, Fdr))

                    End If

                    ' Subtasks take indexes from 1 because index 0 is the overall project row
                    ' above.
                    For i As Integer = 0 To Dt.Rows.Count - 1
                        ts = CDate(Dt.Rows(i)("FEJSSJ")) - CDate(Dt.Rows(i)("FEKSSJ")).Date
                        barName = Dt.Rows(i)("FLevelString") & Dt.Rows(i)("FEFPRWBH_FHName")
                        ' Each subtask first gets a Bisque bar for its full planned span, then
                        ' plan and actual bars scaled by its own percentages. The longer of the
                        ' two is added first.
                        colors.Add(New BarInformation(barName, CDate(Dt.Rows(i)("FEKSSJ")), CDate(Dt.Rows(i)("FEJSSJ")), System.Drawing.Color.Bisque, System.Drawing.Color.Khaki, i + 1, Dt.Rows(i)))
                        If (Dt.Rows(i)("JiHuaJinDu") > Dt.Rows(i)("ShiJiJinDu")) Then
                            ChangDu = ts.Days
                            Hours = ChangDu * Dt.Rows(i)("JiHuaJinDu") / 100
                            colors.Add(New BarInformation(barName, CDate(Dt.Rows(i)("FEKSSJ")), CDate(Dt.Rows(i)("FEKSSJ")).AddDays(Hours), System.Drawing.Color.Blue, System.Drawing.Color.Khaki, i + 1, Dt.Rows(i)))
                            Hours = ChangDu * Dt.Rows(i)("ShiJiJinDu") / 100
                            colors.Add(New BarInformation(barName, CDate(Dt.Rows(i)("FEKSSJ")), CDate(Dt.Rows(i)("FEKSSJ")).AddDays(Hours), System.Drawing.Color.Aqua, System.Drawing.Color.Khaki, i + 1, Dt.Rows(i)))
                        Else
                            ChangDu = ts.Days
                            Hours = ChangDu * Dt.Rows(i)("ShiJiJinDu") / 100
                            colors.Add(New BarInformation(barName, CDate(Dt.Rows(i)("FEKSSJ")), CDate(Dt.Rows(i)("FEKSSJ")).AddDays(Hours), System.Drawing.Color.Aqua, System.Drawing.Color.Khaki, i + 1, Dt.Rows(i)))

                            Hours = ChangDu * Dt.Rows(i)("JiHuaJinDu") / 100
                            colors.Add(New BarInformation(barName, CDate(Dt.Rows(i)("FEKSSJ")), CDate(Dt.Rows(i)("FEKSSJ")).AddDays(Hours), System.Drawing.Color.Blue, System.Drawing.Color.Khaki, i + 1, Dt.Rows(i)))

                        End If
                    Next
                    For Each colorInfo As BarInformation In colors
                        ' Unlike the other Init methods, no data row is attached to these bars.
                        .AddChartBar(colorInfo.RowText, colorInfo, colorInfo.FromTime, colorInfo.ToTime, colorInfo.Color, colorInfo.HoverColor, colorInfo.Index, Nothing)
                    Next
                End With
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Charts a project and its subtasks from procedure mode 1, using the same fixed
    ''' 10-percent-per-day axis as InitData but reading progress directly from each subtask row.
    ''' </summary>
    Private Sub InitDataDetailEx(ByVal FID As Integer)
        Try
            Dim Hours As Integer
            Dim strSql As String
            Dim ChangDu As Integer

            Randomize()
            strSql = "select FHYJGZL+FHYJGZLS FHJHGZL,FHJSSJ FHJHJSSJ,FHKSSJ FHJHKSSJ from SSXMGL where fid=" & FID
            Dt = GetDataTable(strSql, "DefaultTable")
            ' The loop below reads only this subtask list.
            Dt = GetDataTable("Pro_CalsaVanMutiTaskExpand 50," & FID & ",1", "DefaultTable")
            If (Dt.Rows.Count > 0) Then
                With GanttChart1
                    .FromDate = New DateTime(2007, 1, 1)
                    .ToDate = New DateTime(2007, 1, 11)
                    .HeadderType = 1
                    Dim colors As New List(Of BarInformation)
                    Dim barName, barName2 As String
                    Dim BT As String
                    For i As Integer = 0 To Dt.Rows.Count - 1
                        ' Row 0 is labelled with the project name and later rows with the subtask
                        ' name. IIf evaluates both arguments, so every row must contain both
                        ' columns.
                        BT = Dt.Rows(i)("FLevelString") & " " & IIf(i = 0, Dt.Rows(i)("FProjecName"), Dt.Rows(i)("FEFPRWBH_FHName"))
                        barName = BT & "(" & CDate(Dt.Rows(i)("FEKSSJ")).Month & "." & CDate(Dt.Rows(i)("FEKSSJ")).Day & "-" & CDate(Dt.Rows(i)("FEJSSJ")).Month & "." & CDate(Dt.Rows(i)("FEJSSJ")).Day & ")"
                        ' Same mapping as InitData. For example, 47 percent ends the bar on 5
                        ' January at 16:00, and both values at 100 give a single GreenYellow bar.
                        If (Dt.Rows(i)("JiHuaJinDu") > Dt.Rows(i)("ShiJiJinDu")) Then
                            ChangDu = (Dt.Rows(i)("JiHuaJinDu") - (Dt.Rows(i)("JiHuaJinDu") Mod 10)) / 10 + 1
                            If (ChangDu > 31) Then
                                ChangDu = 31
                            End If
                            Hours = Int((Dt.Rows(i)("JiHuaJinDu") Mod 10) * 0.1 * 24)
                            colors.Add(New BarInformation(barName, New DateTime(2007, 1, 1), New DateTime(2007, 1, ChangDu, Hours, 0, 0), System.Drawing.Color.Blue, System.Drawing.Color.Khaki, i, Dt.Rows(i)))
                            ChangDu = (Dt.Rows(i)("ShiJiJinDu") - (Dt.Rows(i)("ShiJiJinDu") Mod 10)) / 10 + 1
                            If (ChangDu > 31) Then
                                ChangDu = 31
                            End If
                            Hours = Int((Dt.Rows(i)("ShiJiJinDu") Mod 10) * 0.1 * 24)
                            colors.Add(New BarInformation(barName, New DateTime(2007, 1, 1), New DateTime(2007, 1, ChangDu, Hours, 0, 0), System.Drawing.Color.Aqua, System.Drawing.Color.Khaki, i, Dt.Rows(i)))
                        ElseIf (Dt.Rows(i)("JiHuaJinDu") = Dt.Rows(i)("ShiJiJinDu") And Dt.Rows(i)("ShiJiJinDu") = 100) Then
                            colors.Add(New BarInformation(barName, New DateTime(2007, 1, 1), New DateTime(2007, 1, 11), System.Drawing.Color.GreenYellow, System.Drawing.Color.Khaki, i, Dt.Rows(i)))
                        Else
                            ChangDu = (Dt.Rows(i)("ShiJiJinDu") - (Dt.Rows(i)("ShiJiJinDu") Mod 10)) / 10 + 1
                            If (ChangDu > 31) Then
                                ChangDu = 31
                            End If
                            Hours = Int((Dt.Rows(i)("ShiJiJinDu") Mod 10) * 0.1 * 24)
                            colors.Add(New BarInformation(barName, New DateTime(2007, 1, 1), New DateTime(2007, 1, ChangDu, Hours, 0, 0), System.Drawing.Color.Aqua, System.Drawing.Color.Khaki, i, Dt.Rows(i)))

                            ChangDu = (Dt.Rows(i)("JiHuaJinDu") - (Dt.Rows(i)("JiHuaJinDu") Mod 10)) / 10 + 1
                            If (ChangDu > 31) Then
                                ChangDu = 31
                            End If
                            Hours = Int((Dt.Rows(i)("JiHuaJinDu") Mod 10) * 0.1 * 24)
                            colors.Add(New BarInformation(barName, New DateTime(2007, 1, 1), New DateTime(2007, 1, ChangDu, Hours, 0, 0), System.Drawing.Color.Blue, System.Drawing.Color.Khaki, i, Dt.Rows(i)))

                        End If
                    Next
                    For Each colorInfo As BarInformation In colors
                        .AddChartBar(colorInfo.RowText, colorInfo, colorInfo.FromTime, colorInfo.ToTime, colorInfo.Color, colorInfo.HoverColor, colorInfo.Index, colorInfo.m_DataRow)
                    Next
                End With
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub


    ''' <summary>
    ''' Uses InitDataDetailEx, so the bitmap shows the fixed percentage axis. It returns Nothing if
    ''' any step throws.
    ''' </summary>
    Function SaveAsBitmap_Detail(ByVal FID As Integer) As Bitmap
        Try
            InitDataDetailEx(FID)
            GanttChart1.PaintChart()
            Return (GanttChart1.GetBitmap)
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' On load the form charts the task with FID 41, and any error is discarded so the form still
    ''' opens.
    ''' </summary>
    Private Sub Gantt_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            InitDataDetailEx(41)
        Catch ex As Exception
        End Try
    End Sub

End Class
