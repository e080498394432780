' Month-range dialog of the deposit and fee reports (QueryTrans.FillYueJieDataEx, FillFenLeiEx):
' frmMingXi's two date pickers and OK/Cancel; m_TemID is the template the caller set before showing it.
Public Class frmYuefilter
    Inherits frmMingXi
    Public m_TemID As Integer
End Class
