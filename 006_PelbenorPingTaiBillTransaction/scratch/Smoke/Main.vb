Module Main
    Sub Main()
        Dim f As New Pelbenor.PingTai.BillTransaction.FormulaIFHelp
        Dim tb As TextBox = f.Controls.Find("TextBox1", True)(0)
        tb.Text = "12"
        Dim m = GetType(Pelbenor.PingTai.BillTransaction.FormulaIFHelp).GetMethod("Button1_Click", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        m.Invoke(f, New Object() {Nothing, EventArgs.Empty})
        Console.WriteLine("IF help result: " & tb.Text)
        Dim s As New Pelbenor.PingTai.BillTransaction.frmSelfDefAdd
        Console.WriteLine("frmSelfDefAdd ok: " & s.Controls.Count)
        Dim t = GetType(Pelbenor.PingTai.BillTransaction.frmSelfDefAdd)
        Dim bf = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
        t.GetField("m_FHProperty", bf).SetValue(s, "SetRowColor^A@LightGreen|SumQty|FHListTextItem^a,b")
        t.GetMethod("InitDDg", bf).Invoke(s, Nothing)
        Dim ddg As DataGridView = s.Controls.Find("DDG", True)(0)
        Console.WriteLine("DDG rows: " & ddg.Rows.Count)
        t.GetField("m_FHProperty", bf).SetValue(s, "")
        t.GetMethod("PackageDataddg", bf).Invoke(s, Nothing)
        Console.WriteLine("FHProperty: " & t.GetField("m_FHProperty", bf).GetValue(s))
        Dim p As New Pelbenor.PingTai.BillTransaction.frmPrintSetup
        Console.WriteLine("frmPrintSetup ok")
        Dim e1 As New Pelbenor.PingTai.BillTransaction.EditButton
        Dim e2 As New Pelbenor.PingTai.BillTransaction.Filter1114
        Dim e3 As New Pelbenor.PingTai.BillTransaction.SelBillSql
        Dim e4 As New Pelbenor.PingTai.BillTransaction.Formula
        Dim e5 As New Pelbenor.PingTai.BillTransaction.frmImportTemplate
        Dim e6 As New Pelbenor.PingTai.BillTransaction.frmFlowChar
        Dim e7 As New CalsaVan.PingTai.SoftTools.tool
        Dim e8 As New CalsaVan.PingTai.SoftTools.TransactionCompileTools
        Console.WriteLine("all dialogs constructed")
    End Sub
End Module
