' Builds pieces of SQL text from template metadata kept in a Hashtable and in the bstemplate and
' bstransaction tables. GetOrderStr keeps per-field order-by fragments inside the Hashtable's
' "Order" collection and writes each new fragment back into it, so a later call with an empty
' field name can join them all into one order by clause. GetSubCondiction and GetSubSelFieldName
' follow a selected field from one template type into another. GetSubCondiction appends a numbered
' left join to the SQL text carried in the Hashtable, then repoints the alias and field name so it
' can be called again for the next level.
Option Explicit On
Imports System.Data.OleDb
Imports System.Collections
Imports System.Windows.Forms
Partial Public Class BaseFunction

   ''' <summary>
   ''' Returns "" when Ht is Nothing, has no "Order" entry, or no item's MapName equals FieldName;
   ''' on an exception the message box is shown and the function's default value is returned.
   ''' </summary>
   Public Shared Function GetOrderStr(ByVal Fstr As String, ByVal FieldName As String, ByVal Ht As Hashtable, Optional ByVal FSelField As String = "") As String
      Try
         Dim FOrder As Collection
         If Ht Is Nothing Then GetOrderStr = "" : Exit Function Else If Ht.Contains("Order") Then FOrder = Ht.Item("Order") Else GetOrderStr = "" : Exit Function
         Dim i As Integer, str As String = ""
         ' An empty FieldName rebuilds the whole clause from the OrderStr values already stored,
         ' e.g. items holding "a" and "b desc " give "  order by a,b desc ".
         If FieldName = "" Then
            For i = 1 To FOrder.Count
               If i = 1 Then
                  str = str + "  order by " & FOrder.Item(i)("OrderStr")
               Else
                  str = str + "," & FOrder.Item(i)("OrderStr")
               End If
            Next
            GetOrderStr = str
            Exit Function
         Else
            If FOrder.Count = 0 Then GetOrderStr = "" : Exit Function
            For i = 1 To FOrder.Count
               If FieldName = FOrder.Item(i)("MapName") Then
                  Dim DataType As String = GetDataTyepStr(FOrder, i)
                  ' The column comes from SelFieldName only when it is non-blank and NeedSave is
                  ' 0, and a non-empty FSelField replaces it; otherwise the column is derived from
                  ' FieldName by GetTextName.
                  If FOrder.Item(i)("SelFieldName").ToString.Trim <> "" And FOrder.Item(i)("NeedSave") = 0 Then
                     If FSelField = "" Then
                        ' OrderDesc of 1 appends " desc "; a missing key or any other value gives
                        ' ascending order. Each branch stores the fragment as OrderStr so that the
                        ' empty-FieldName call can reuse it.
                        If FOrder.Item(i).Contains("OrderDesc") Then
                           If FOrder.Item(i)("OrderDesc") = 1 Then
                              FOrder.Item(i)("OrderStr") = Fstr + FOrder.Item(i)("SelFieldName").ToString.Trim + " desc "
                              GetOrderStr = Fstr + FOrder.Item(i)("SelFieldName").ToString.Trim + " desc "
                           Else
                              FOrder.Item(i)("OrderStr") = Fstr + FOrder.Item(i)("SelFieldName").ToString.Trim
                              GetOrderStr = Fstr + FOrder.Item(i)("SelFieldName").ToString.Trim
                           End If
                        Else
                           FOrder.Item(i)("OrderStr") = Fstr + FOrder.Item(i)("SelFieldName").ToString.Trim
                           GetOrderStr = Fstr + FOrder.Item(i)("SelFieldName").ToString.Trim
                        End If
                     Else
                        If FOrder.Item(i).Contains("OrderDesc") Then
                           If FOrder.Item(i)("OrderDesc") = 1 Then
                              FOrder.Item(i)("OrderStr") = Fstr + CStr(FSelField) + " desc "
                              GetOrderStr = Fstr + CStr(FSelField) + " desc "
                           Else
                              FOrder.Item(i)("OrderStr") = Fstr + CStr(FSelField)
                              GetOrderStr = Fstr + CStr(FSelField)
                           End If
                        Else
                           FOrder.Item(i)("OrderStr") = Fstr + CStr(FSelField)
                           GetOrderStr = Fstr + CStr(FSelField)
                        End If
                     End If
                  Else
                     If FOrder.Item(i).Contains("OrderDesc") Then
                        If FOrder.Item(i)("OrderDesc") = 1 Then
                           FOrder.Item(i)("OrderStr") = Fstr + GetTextName(FieldName, "_") + " desc "
                           GetOrderStr = Fstr + GetTextName(FieldName, "_") + " desc "
                        Else
                           FOrder.Item(i)("OrderStr") = Fstr + GetTextName(FieldName, "_")
                           GetOrderStr = Fstr + GetTextName(FieldName, "_")
                        End If
                     Else
                        FOrder.Item(i)("OrderStr") = Fstr + GetTextName(FieldName, "_")
                        GetOrderStr = Fstr + GetTextName(FieldName, "_")
                     End If
                  End If
                  ' Only the first item whose MapName matches is updated.
                  Exit Function
               End If
            Next
            GetOrderStr = ""
         End If
      Catch ex As Exception
         ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
      End Try
   End Function
   Public Shared Sub GetSubCondiction(ByRef Ht As Hashtable)
      ' Single quotes in the map name are doubled before it is placed in the SQL literal.
      ' SelItemCls of this template row is read as the template type to search next.
      Dim FileName As String = "select * from bstemplate where ftype=" & Ht("FType") & " and mapname='" & Replace(GetTextNo(CStr(Ht("MapName")), "_"), "'", "''") & "'"
      Dim Cls As Integer = Val(ExecReturnName(FileName, "SelItemCls"))
      Dim FItem As String, FName As String
      FileName = "select * from bstemplate where ftype=" + CStr(Cls) + " and mapname='" + Replace(GetTextNo(CStr(Ht("SelFieldName")), "_"), "'", "''") + "'"
      FItem = ExecReturnName(FileName, "SelItemCls")
      ' The previous lookup uses the GetTextNo part of SelFieldName to find the target transaction
      ' id; this one uses the full name to find the field name carried to the next level.
      FileName = "select * from bstemplate where ftype=" + CStr(Cls) + " and mapname='" & Replace(Ht("SelFieldName") & "", "'", "''") & "'"
      FName = ExecReturnName(FileName, "SelFieldName")
      Dim TableName As String
      ' An id of -105 maps to the bssubmessage table; any other id is resolved to its header table
      ' through bstransaction.
      If Val(FItem) = -105 Then
         TableName = "bssubmessage"
      Else
         TableName = ExecReturnName("select * from bstransaction where fid=" + FItem, "FHeadTable")
      End If
      ' FIndex is raised before the check, so the 21st call returns without adding a join but
      ' still leaves FIndex incremented.
      Ht("FIndex") = Ht("FIndex") + 1
      If Ht("FIndex") > 20 Then Exit Sub
      Dim FTName As String = "t" & Ht("FIndex") & "."
      ' With FIndex now 3 and SelItemCls "t2.", the text reads "left join <table> t3 on
      ' t2.<GetTextNo part>ID= t3.FID".
      Ht("SQLF1") = Ht("SQLF1") & vbNewLine & "left join " & TableName & " t" & Ht("FIndex") & " on " & Ht("SelItemCls") & GetTextNo(CStr(Ht("SelFieldName")), "_") & "ID" & "=" & " t" & Ht("FIndex") & ".FID"
      ' Repointing the alias and field name lets the next call join onward from t3.
      Ht("SelItemCls") = FTName
      Ht("SelFieldName") = FName
   End Sub
   Public Shared Function GetSubSelFieldName(ByVal FType As Integer, ByVal FSelFieldName As String) As String
      Dim FileName As String, FItem As Integer, FName As String
      FileName = "select * from bstemplate where ftype=" + CStr(FType) + " and mapname='" + Replace(GetTextNo(FSelFieldName, "_"), "'", "''") + "'"
      ' Val turns an empty or non-numeric SelItemCls into 0.
      FItem = Val(ExecReturnName(FileName, "SelItemCls"))
      FileName = "select * from bstemplate where ftype=" + CStr(FType) + " and mapname='" + Replace(FSelFieldName, "'", "''") + "'"
      FName = ExecReturnName(FileName, "SelFieldName")
      ' The field name found under FType is looked up again under type FItem, giving the field
      ' name one level deeper.
      FileName = "select * from bstemplate where ftype=" + CStr(FItem) + " and mapname='" + Replace(FName, "'", "''") + "'"
      FName = ExecReturnName(FileName, "SelFieldName")
      Return FName
   End Function
End Class
