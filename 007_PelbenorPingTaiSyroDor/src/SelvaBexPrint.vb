' The card editor's Excel printer, which 012 (SelvaBex) does not have; the framework names it in
' 012's namespace (TaoDaExcel, beside 012's CReport). It prints through 012's TaoDaExcelEx.
Namespace Global.Pelbenor.PingTai.SelvaBex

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
            Dim Path As String = TemplatePath(m_TempFileName)
            If Path = "" Then Path = m_TempFileName
            Dim Body As DataTable = If(m_BodyDs Is Nothing, New DataTable, m_BodyDs.Tables(0))
            Dim Printer As New TaoDaExcelEx
            Printer.PrintByExcel(m_HeadDs.Tables(0), Body, m_HeadCol, IIf(m_BodyCol Is Nothing, New Collection, m_BodyCol), Path, Preview)
        End Sub

        Public Sub DisposeExcel()
            m_HeadDs = Nothing
            m_BodyDs = Nothing
        End Sub

        ''' <summary>A template named relative to the application folder or its PrintFileTemplate folder.</summary>
        Private Shared Function TemplatePath(ByVal Name As String) As String
            If Name Is Nothing OrElse Name.Trim = "" Then Return ""
            Dim Candidates() As String = {Name, BaseFunction.GetAppPath() & "\" & Name, BaseFunction.GetAppPath() & "\PrintFileTemplate\" & Name}
            Dim P As String
            For Each P In Candidates
                If System.IO.File.Exists(P) Then Return P
            Next
            Return ""
        End Function
    End Class

End Namespace
