''' <summary>
''' Form with no logic of its own beyond designer initialization.
''' </summary>
Public Class frmView

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        MyBase.New()

        '该调用是 Windows 窗体设计器所必需的。
        InitializeComponent()

    End Sub

End Class
