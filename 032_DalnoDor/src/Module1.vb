' Returns the FHFenji value of the current employee's bszhiyuan row, found by g_FHEmpNoID.
Imports Pelbenor.PingTai.BaseFunction
Imports Pelbenor.PingTai.PelbeNorEnum
Imports Pelbenor.PingTai.PelbeNorPublicEnum.PingTaiFieldNameConst
Module Module1



    Public Function GetLevelName() As String
        Dim sql As String
        sql = "select * from bszhiyuan where fid=" & g_FHEmpNoID
        Dim ds As DataSet
        ds = GetDataSet(sql, "DefaultTable")
        Dim ss As String
        ' If no row matches, reading Rows(0) throws.
        ss = ds.Tables(0).Rows(0).Item("FHFenji").ToString()
        Return ss
    End Function


End Module
