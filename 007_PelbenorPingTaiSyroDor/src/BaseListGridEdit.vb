''' <summary>
''' Edit form around the CSLG grid: setting m_DataTable hands the data set to CSLG.FillData, Run
''' resets CSLG.m_ColorRow to 0 before CSLG.InitRun, and Button3 copies all grid data into
''' m_GridData, sets m_Ok and closes.
''' </summary>
Public Class BaseListGridEdit
    Dim m_Ds As DataSet
    Dim m_Ok As Boolean

    Public m_GridData As Collection

    Public Property m_DataTable() As DataSet
        Get
            Return m_Ds
        End Get
        Set(ByVal value As DataSet)
            m_Ds = value
            CSLG.FillData(m_Ds)

        End Set
    End Property

    Public Sub Run()

        CSLG.m_ColorRow = 0
        CSLG.InitRun()
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        m_GridData = CSLG.GetAllGridData()
        m_Ok = True
        Me.Close()
    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click

    End Sub
End Class
