' Excel printers of the framework that 012 (SelvaBex) does not have; the framework names them in
' 012's namespace (SelvaBex.CReport, TaoDaExcel). Printing goes through the Excel stand-in
' (stubs/Excel), like 012's own printers.
Namespace Global.Pelbenor.PingTai.SelvaBex

    ''' <summary>
    ''' List printer: the visible columns of a list (titles, then one row per record) written into
    ''' a template workbook (m_TempFileName, below TitleRows title rows) or a new one, then printed
    ''' or previewed.
    ''' </summary>
    Public Class CReport
        Public m_TempFileName As String = ""
        Private m_App As Microsoft.Office.Interop.Excel.Application

        Public Sub PrintDoc(ByVal Ds As DataSet, ByVal HeadCol As Collection, Optional ByVal TitleRows As Integer = 0, Optional ByVal PrintRows As Integer = 0, Optional ByVal Ht As Hashtable = Nothing)
            Dim Book As Microsoft.Office.Interop.Excel.Workbook = Fill(Ds, HeadCol, TitleRows)
            If Book IsNot Nothing Then Book.PrintOut()
        End Sub

        Public Sub PrintPreviewDoc(ByVal Ds As DataSet, ByVal HeadCol As Collection, Optional ByVal TitleRows As Integer = 0)
            Dim Book As Microsoft.Office.Interop.Excel.Workbook = Fill(Ds, HeadCol, TitleRows)
            If Book IsNot Nothing Then Book.PrintPreview()
        End Sub

        Private Function Fill(ByVal Ds As DataSet, ByVal HeadCol As Collection, ByVal TitleRows As Integer) As Microsoft.Office.Interop.Excel.Workbook
            If Ds Is Nothing OrElse HeadCol Is Nothing Then Return Nothing
            m_App = New Microsoft.Office.Interop.Excel.ApplicationClass
            Dim Book As Microsoft.Office.Interop.Excel.Workbook
            Dim Path As String = TemplatePath(m_TempFileName)
            If Path <> "" Then
                Book = m_App.Workbooks.Open(Path)
            Else
                Book = m_App.Workbooks.Add()
                TitleRows = 0
            End If
            Dim Sheet As Object = Book.ActiveSheet
            Dim c, r As Integer
            For c = 1 To HeadCol.Count
                Sheet.Cells(TitleRows + 1, c).Value = HeadCol(c)("HeadText").ToString
            Next
            For r = 0 To Ds.Tables(0).Rows.Count - 1
                For c = 1 To HeadCol.Count
                    Dim MapName As String = HeadCol(c)("MapName").ToString
                    If Ds.Tables(0).Columns.Contains(MapName) Then
                        Dim Value As Object = Ds.Tables(0).Rows(r)(MapName)
                        If Value IsNot DBNull.Value Then Sheet.Cells(TitleRows + 2 + r, c).Value = Value
                    End If
                Next
            Next
            Return Book
        End Function

        Public Sub DisposeExcel()
            If m_App IsNot Nothing Then m_App.Quit()
            m_App = Nothing
        End Sub

        ''' <summary>A template named relative to the application folder or its PrintFileTemplate folder.</summary>
        Friend Shared Function TemplatePath(ByVal Name As String) As String
            If Name Is Nothing OrElse Name.Trim = "" Then Return ""
            Dim Candidates() As String = {Name, BaseFunction.GetAppPath() & "\" & Name, BaseFunction.GetAppPath() & "\PrintFileTemplate\" & Name}
            Dim P As String
            For Each P In Candidates
                If System.IO.File.Exists(P) Then Return P
            Next
            Return ""
        End Function
    End Class

    ''' <summary>
    ''' Bill printer of the card editor: PrintByExcelEx takes the head and body data and their
    ''' columns, Print / PrintPreview fill the template m_TempFileName through 012's TaoDaExcelEx.
    ''' </summary>
    Public Class TaoDaExcel
        Public m_TempFileName As String = ""
        Private m_HeadDs, m_BodyDs As DataSet
        Private m_HeadCol, m_BodyCol As Collection

        Public Sub PrintByExcelEx(ByVal HeadDs As DataSet, ByVal BodyDs As DataSet, ByVal HeadCol As Collection, ByVal BodyCol As Collection, ByVal Param As Hashtable, ByVal S As String)
            m_HeadDs = HeadDs
            m_BodyDs = BodyDs
            m_HeadCol = HeadCol
            m_BodyCol = BodyCol
        End Sub

        Public Sub Print()
            PrintExcel(False)
        End Sub

        Public Sub PrintPreview()
            PrintExcel(True)
        End Sub

        Private Sub PrintExcel(ByVal Preview As Boolean)
            Dim Path As String = CReport.TemplatePath(m_TempFileName)
            If Path = "" Then Path = m_TempFileName
            Dim Body As DataTable = IIf(m_BodyDs Is Nothing, New DataTable, If(m_BodyDs Is Nothing, Nothing, m_BodyDs.Tables(0)))
            Dim Printer As New TaoDaExcelEx
            Printer.PrintByExcel(m_HeadDs.Tables(0), Body, m_HeadCol, IIf(m_BodyCol Is Nothing, New Collection, m_BodyCol), Path, Preview)
        End Sub

        Public Sub DisposeExcel()
            m_HeadDs = Nothing
            m_BodyDs = Nothing
        End Sub
    End Class

End Namespace
