Imports System.Drawing.Imaging

Namespace Global.Pelbenor.PingTai

    ''' <summary>
    ''' Gantt chart drawn with GDI+: one row per bar index, labelled with the bar's row text on the
    ''' left; under a header of days (or days and hours) from FromDate to ToDate each bar is a
    ''' rectangle between its from and to times. Bars of one row are drawn in the order they were
    ''' added. The bar under the mouse takes its hover colour and its texts show in a tooltip.
    ''' </summary>
    Public Class GanttChart
        Inherits Control

        Public Enum HeadderTypeEnum
            Day = 0
            Hour = 1
        End Enum

        ''' <summary>
        ''' Kept in the order added. Render draws in this order, and OnMouseMove takes the last
        ''' match, so where bars overlap the bar drawn on top is the one hit.
        ''' </summary>
        Private ReadOnly m_Bars As New List(Of BarItem)
        Private ReadOnly m_Tip As New ToolTip
        ''' <summary>
        ''' Compared by reference in Render and OnMouseMove; Nothing when no bar is under the mouse.
        ''' </summary>
        Private m_Hover As BarItem
        ''' <summary>
        ''' Built only by PaintChart and read by GetBitmap and SaveImage; OnPaint draws directly and
        ''' does not update it.
        ''' </summary>
        Private m_Bitmap As Bitmap

        Public Property AllowManualEditBar As Boolean
        ''' <summary>
        ''' When ToDate is not after FromDate, Render takes the range from the bars instead.
        ''' </summary>
        Public Property FromDate As DateTime
        Public Property ToDate As DateTime
        Public Property HeadderType As HeadderTypeEnum = HeadderTypeEnum.Day
        Public Property DateFont As Font = New Font("Verdana", 8.0!)
        Public Property TimeFont As Font = New Font("Verdana", 8.0!)
        Public Property RowFont As Font = New Font("Verdana", 10.5!)
        ''' <summary>The lines of the tooltip of the bar under the mouse.</summary>
        Public Property ToolTipText As New List(Of String)
        Public Property ToolTipTextTitle As String = ""

        Private Class BarItem
            Public RowText As String
            Public Value As Object
            Public FromTime, ToTime As DateTime
            Public Color, HoverColor As Color
            Public RowIndex As Integer
            Public Row As DataRow
            ''' <summary>
            ''' Written by each Render and used for hit tests, so hovering finds nothing until the
            ''' control has been painted.
            ''' </summary>
            Public Rect As Rectangle
        End Class

        Public Sub New()
            SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.UserPaint Or ControlStyles.ResizeRedraw, True)
        End Sub

        Public Sub AddChartBar(ByVal RowText As String, ByVal BarValue As Object, ByVal FromTime As DateTime, ByVal ToTime As DateTime, ByVal BarColor As Color, ByVal HoverColor As Color, ByVal RowIndex As Integer, Optional ByVal Row As DataRow = Nothing)
            ' Only adds; nothing here repaints, so the caller calls PaintChart or waits for the
            ' next paint. Value is stored but not drawn.
            m_Bars.Add(New BarItem With {.RowText = RowText, .Value = BarValue, .FromTime = FromTime, .ToTime = ToTime, .Color = BarColor, .HoverColor = HoverColor, .RowIndex = RowIndex, .Row = Row})
        End Sub

        ''' <summary>Draws the chart anew into its bitmap and onto the screen.</summary>
        Public Sub PaintChart()
            ' Clamped to 1 because a Bitmap cannot have a zero width or height, as with a control
            ' sized to nothing.
            Dim w As Integer = Math.Max(Width, 1), h As Integer = Math.Max(Height, 1)
            If m_Bitmap IsNot Nothing Then m_Bitmap.Dispose()
            m_Bitmap = New Bitmap(w, h)
            Using g As Graphics = Graphics.FromImage(m_Bitmap)
                Render(g, w, h)
            End Using
            Invalidate()
        End Sub

        ''' <summary>A copy of the chart as last painted.</summary>
        Public Function GetBitmap() As Bitmap
            If m_Bitmap Is Nothing Then PaintChart()
            ' Returns a copy, so the caller can dispose it without touching m_Bitmap; SaveImage
            ' disposes its copy.
            Return New Bitmap(m_Bitmap)
        End Function

        ''' <summary>Saves the chart as an image; the file extension picks the format (PNG otherwise).</summary>
        Public Sub SaveImage(ByVal FileName As String)
            Dim Format As ImageFormat = ImageFormat.Png
            ' "chart.JPG" gives ".jpg" and so JPEG; a name without an extension gives "" and keeps
            ' PNG.
            Select Case IO.Path.GetExtension(FileName).ToLower
                Case ".jpg", ".jpeg" : Format = ImageFormat.Jpeg
                Case ".bmp" : Format = ImageFormat.Bmp
                Case ".gif" : Format = ImageFormat.Gif
            End Select
            Using b As Bitmap = GetBitmap()
                b.Save(FileName, Format)
            End Using
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            ' Renders anew rather than copying m_Bitmap, so hover colours show without rebuilding
            ' the bitmap.
            Render(e.Graphics, Width, Height)
        End Sub

        Private Sub Render(ByVal g As Graphics, ByVal w As Integer, ByVal h As Integer)
            g.Clear(BackColor)
            Dim FromD As DateTime = FromDate, ToD As DateTime = ToDate
            ' Example: bars from 3 Mar 14:00 to 5 Mar 09:00 give a range from 3 Mar 00:00 to 6 Mar
            ' 00:00, in whole days.
            If ToD <= FromD AndAlso m_Bars.Count > 0 Then
                FromD = m_Bars.Min(Function(b) b.FromTime).Date
                ToD = m_Bars.Max(Function(b) b.ToTime).Date.AddDays(1)
            End If
            ' Covers an empty chart with no range by using one day from FromDate, so Span is never
            ' zero.
            If ToD <= FromD Then ToD = FromD.AddDays(1)
            Dim RowH As Integer = RowFont.Height + 6
            Dim Left As Integer = 10
            For Each b As BarItem In m_Bars
                Left = Math.Max(Left, CInt(g.MeasureString(b.RowText, RowFont).Width) + 10)
            Next
            ' The label column fits the widest row text plus 10 px but takes at most half the
            ' width.
            Left = Math.Min(Left, w \ 2)
            Dim Top As Integer = DateFont.Height + 6
            If HeadderType = HeadderTypeEnum.Hour Then Top += TimeFont.Height + 4
            Dim Span As Double = (ToD - FromD).TotalSeconds
            ' Pixels per second. Example: w=800 and Left=100 give 699 px over three days (259200
            ' s), about 233 px a day.
            Dim Scale As Double = Math.Max(w - Left - 1, 1) / Span
            ' A time before FromD maps left of the label edge, so callers clamp the result with
            ' Math.Max.
            Dim X = Function(t As DateTime) Left + CInt(Math.Round((t - FromD).TotalSeconds * Scale))
            Using Line As New Pen(Color.LightGray), TextBrush As New SolidBrush(ForeColor)
                ' header: one column a day, hours under it (every third hour that fits)
                Dim d As DateTime = FromD.Date
                Do While d < ToD
                    ' When FromD is not midnight, the first day starts before the range and is
                    ' clamped to the label edge.
                    Dim x0 As Integer = Math.Max(X(d), Left)
                    g.DrawLine(Line, x0, 0, x0, h)
                    g.DrawString(d.ToString("M-d"), DateFont, TextBrush, x0 + 2, 2)
                    If HeadderType = HeadderTypeEnum.Hour Then
                        For hr As Integer = 0 To 23 Step 3
                            Dim xh As Integer = X(d.AddHours(hr))
                            ' Hours 0, 3, … 21; labels outside the plot area are skipped.
                            If xh >= Left AndAlso xh < w Then g.DrawString(hr.ToString, TimeFont, TextBrush, xh + 1, DateFont.Height + 6)
                        Next
                    End If
                    d = d.AddDays(1)
                Loop
                g.DrawLine(Line, 0, Top - 1, w, Top - 1)
                ' rows: label on the left, bars in the order added
                Dim Labelled As New HashSet(Of Integer)
                For Each b As BarItem In m_Bars
                    ' The vertical position comes from RowIndex, not from the order added, so an
                    ' unused index leaves an empty row.
                    Dim y As Integer = Top + b.RowIndex * RowH
                    ' HashSet.Add is True only the first time, so each row is labelled from the
                    ' first bar added with its index.
                    If Labelled.Add(b.RowIndex) Then
                        g.DrawString(b.RowText, RowFont, TextBrush, 2, y + 3)
                        g.DrawLine(Line, 0, y + RowH, w, y + RowH)
                    End If
                    Dim x1 As Integer = Math.Max(X(b.FromTime), Left), x2 As Integer = Math.Min(X(b.ToTime), w - 1)
                    ' Example: a bar wholly before FromD gets x1=Left and x2<Left, which draws a 1
                    ' px sliver at the edge.
                    b.Rect = New Rectangle(x1, y + 3, Math.Max(x2 - x1, 1), RowH - 6)
                    Using Fill As New SolidBrush(If(b Is m_Hover, b.HoverColor, b.Color))
                        g.FillRectangle(Fill, b.Rect)
                    End Using
                Next
            End Using
        End Sub

        Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
            MyBase.OnMouseMove(e)
            Dim Hit As BarItem = m_Bars.LastOrDefault(Function(b) b.Rect.Contains(e.Location))
            ' Moves within the same bar end here, so the tooltip is not shown again and the
            ' control is not repainted.
            If Hit Is m_Hover Then Exit Sub
            m_Hover = Hit
            ToolTipText.Clear()
            If Hit Is Nothing Then
                m_Tip.Hide(Me)
            Else
                ToolTipText.Add(Hit.RowText)
                ToolTipText.Add(Hit.FromTime.ToString("yyyy-MM-dd HH:mm") & " - " & Hit.ToTime.ToString("yyyy-MM-dd HH:mm"))
                m_Tip.ToolTipTitle = ToolTipTextTitle
                m_Tip.Show(String.Join(vbCrLf, ToolTipText), Me, e.X + 12, e.Y + 12)
            End If
            ' Repaints so the old and new hover bars swap colours.
            Invalidate()
        End Sub

        Protected Overrides Sub OnMouseLeave(ByVal e As EventArgs)
            MyBase.OnMouseLeave(e)
            If m_Hover Is Nothing Then Exit Sub
            m_Hover = Nothing
            m_Tip.Hide(Me)
            Invalidate()
        End Sub
    End Class
End Namespace
