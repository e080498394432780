' Prints the RichTextBox text page by page through the PrintText document, either straight to a
' printer after a print dialog or into the PPD preview dialog. The PrintPage handler draws as many
' whole lines as fit from the offset held in m_intCurrentChar, then advances that offset. While
' text remains it asks for another page, and at the end it resets the offset so the next job
' starts from the top.
Imports System.Drawing.Printing
Imports Pelbenor.PingTai.BaseFunction
Imports System.Drawing

Public Class frmPrint

    Private Sub PrintText_PrintPage(ByVal sender As Object, _
        ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles PrintText.PrintPage
        Dim Times12 As Font = RichTextBox.Font

        '定义一些变量
        Dim intNumChars, intNumLines As Integer
        Dim intHeight, intWidth As Integer
        Dim intLeft, intTop As Integer
        Dim strFormat As StringFormat

        '定义矩型
        Dim Margins As System.Drawing.Printing.PageSettings
        ' This refers to the document's own default page settings, so the 10-unit left and top
        ' margins stay set for later pages and jobs.
        Margins = PrintText.DefaultPageSettings
        Margins.Margins.Left = 10  '设置左边距
        Margins.Margins.Top = 10 '设置上边距
        ' For example, a paper height of 1100 with top 10 and bottom 100 leaves 990 for text.
        intHeight = Margins.PaperSize.Height _
            - Margins.Margins.Top - Margins.Margins.Bottom
        intWidth = Margins.PaperSize.Width _
            - Margins.Margins.Left - Margins.Margins.Right
        '如果为横向打印
        intLeft = Margins.Margins.Left
        intTop = Margins.Margins.Top
        Margins = Nothing
        If PrintText.DefaultPageSettings.Landscape Then
            Dim intTemp As Integer
            intTemp = intHeight
            intHeight = intWidth
            intWidth = intTemp
        End If

        '计算页面能够打印的行数
        intNumLines = CInt(intHeight / (Times12.Height))
        Dim rectPrintingArea As New RectangleF(intLeft, intTop, _
            intWidth, intHeight)

        '创建StringFormat对象以控制文本串的打印
        strFormat = New StringFormat(StringFormatFlags.LineLimit)
        ' Mid is 1-based, so offset 0 starts at the first character, and after a 1500-character
        ' page the next page starts at Mid(text, 1501).
        e.Graphics.MeasureString(Mid(RichTextBox.Text, m_intCurrentChar + 1), Times12, _
            New SizeF(intWidth, intHeight), strFormat, intNumChars, intNumLines)
        e.Graphics.DrawString(Mid(RichTextBox.Text, m_intCurrentChar + 1), Times12, Brushes.Black, _
            rectPrintingArea, strFormat)

        '设置第一个打印的字符
        m_intCurrentChar = m_intCurrentChar + intNumChars

        '如果还有数据要计算打印，则设置HasMorePages为true，
        'PrintDocument控件会再次引发PrintPage事件
        If m_intCurrentChar < RichTextBox.Text.Length Then
            e.HasMorePages = True
        Else
            e.HasMorePages = False
            '清除用于控制打印的一些全局变量
            m_intCurrentChar = 0
        End If
    End Sub

    '打印预览
    Private Sub ButtonPrintPreview_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonPrintPreview.Click
        Try
            PPD.Document = PrintText
            PPD.ShowDialog()
        Catch ex As Exception
            ' An error can stop a job partway through, so the offset is cleared to let the next
            ' attempt begin at the start.
            m_intCurrentChar = 0
            MsgBox("有错误发生！不能预览！")
        End Try
    End Sub

    '打印
    Private Sub ButtonPrin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonPrin.Click
        Print()
    End Sub

    Private Sub frmPrint_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try

        Catch ex As Exception

        End Try
    End Sub
    Public Sub Print()
        Try
            Dim pd As New PrintDialog
            pd.Document = PrintText
            ' PrintText.Print raises PrintPage once per page until HasMorePages is false.
            If pd.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                PrintText.Print()
            End If
        Catch ex As Exception
            m_intCurrentChar = 0
            MsgBox("有错误发生！不能打印！")
        End Try
    End Sub
    ''' <summary>
    ''' Zero-based offset into RichTextBox.Text of the first character not yet printed.
    ''' </summary>
    Private m_intCurrentChar As Integer

End Class
