' Turns quick-filter combo boxes on the Filter form into filter conditions. Each function takes a
' combo box, its caption label and a mode flag. It returns a Hashtable holding a comma-separated
' setting string, an optional saved-setting SQL string and a query fragment. The condition itself
' is built as a Hashtable item with the same keys in every function. With mode 1 that item is
' rendered to SQL through SaveFilterSQL; otherwise it is appended to the shared m_FilterCol
' collection and the returned SQL stays empty.
Imports Pelbenor.PingTai.BaseFunction
Imports Pelbenor.PingTai.DormeZo.Msg
Imports Pelbenor.PingTai.GalriFen
Imports Pelbenor.PingTai.PelbeNorDataView
Imports Pelbenor.PingTai.FormConfig
Imports Pelbenor.PingTai.PelbeNorPublicEnum
Imports Pelbenor.PingTai.SelvaBex
Imports Pelbenor.PingTai.ElsaNix
Imports PelbeNor.PingTai.ListGrid
Imports System.Drawing.Printing
Imports System.Windows.Forms.Control
Imports CalsaVan.PingTai.SoftTools

Partial Public Class Filter
    Inherits System.Windows.Forms.Form

    '筛选器专用 单选下拉框
    Private Function PackageCheckboxFilter(ByVal cb As ComboBox, ByVal Lb As Label, ByVal FType As Integer) As Hashtable
        ' Maps a two-state combo box. SelectedIndex 1 gives the value "1", and any other index,
        ' including 0 or -1 for no selection, gives "0". The column key comes from cb.Tag and the
        ' column type is 2. On any exception the message is shown and the function returns
        ' Nothing.
        Try
            Dim FItem As Hashtable
            Dim Hs As New Hashtable
            Dim FSQL As String = ""
            Hs("FilterSeting") = "," & "," & Lb.Text & _
            ",-306 ,,," & cb.Tag & ",2,,,"
            Hs("SaveFilterSeting") = ""
            ' The saved-setting SQL is produced only when quick settings are being saved and an
            ' entry past the first is chosen; otherwise the key keeps its empty string.
            If m_SetQuickFilterSetting = True Then
                If cb.SelectedIndex > 0 Then
                    Hs("SaveFilterSeting") = SaveFilterSettingSQL(Lb.Text, "-306", "", CStr(cb.Tag), 2, "", 0, "", " And ", "", "")
                End If
            End If
            FItem = New Hashtable
            FItem("HeadText") = Lb.Text
            FItem("FRe") = -306
            If cb.SelectedIndex = 1 Then
                FItem("FValue") = "1"
            Else
                FItem("FValue") = "0"
            End If
            FItem("MapName") = cb.Tag
            FItem("ColType") = 2
            FItem("SelItemCls") = ""
            FItem("SelParentID") = 0
            FItem("SelFieldName") = ""
            FItem("FLuoJi") = " And "
            FItem("FKuoHao") = ""
            FItem("FFanKuoHao") = ""
            ' FType 1 renders the condition straight into SQL, prefixed by a line break; any other
            ' value queues the item in m_FilterCol instead, so Hs("SQL") is returned empty.
            If FType = 1 Then
                FSQL = FSQL & vbCrLf & SaveFilterSQL(CStr(FItem("HeadText")), CStr(FItem("FRe")), CStr(FItem("FValue")), CStr(FItem("MapName")), CInt(FItem("ColType")), CStr(FItem("SelItemCls")), CInt(FItem("SelParentID")), CStr(FItem("SelFieldName")), " And ", "", "")
            Else
                m_FilterCol.Add(FItem) '筛选控件用于向后传递的集合
            End If
            Hs("SQL") = FSQL '查询语句
            Return Hs
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Function


    '筛选器专用 作废状态下拉框
    Private Function PackageComboboxZuoFeiFilter(ByVal cb As ComboBox, ByVal Lb As Label, ByVal FType As Integer) As Hashtable
        ' Follows the same flow as the function above, but the column key, item class "-105" and
        ' parent ID 387 are fixed rather than read from the combo box. The saved setting also
        ' names the field FHStatusZuoFei. Exceptions are reported and Nothing is returned.
        Try
            Dim FItem As Hashtable
            Dim Hs As New Hashtable
            Dim FSQL As String = ""
            Hs("FilterSeting") = "," & "," & Lb.Text & _
            ",-306 ,,,FHZuoFei_FHZuoFeiID,2,,,"
            Hs("SaveFilterSeting") = ""
            If m_SetQuickFilterSetting = True Then
                If cb.SelectedIndex > 0 Then
                    Hs("SaveFilterSeting") = SaveFilterSettingSQL(Lb.Text, "-306", "", "FHZuoFei_FHZuoFeiID", 2, "", 0, "FHStatusZuoFei", " And ", "", "")
                End If
            End If
            FItem = New Hashtable
            FItem("HeadText") = Lb.Text
            FItem("FRe") = -306
            ' Index 1 yields "57", and every other index, including no selection, yields "56".
            If cb.SelectedIndex = 1 Then
                FItem("FValue") = "57"
            Else
                FItem("FValue") = "56"
            End If
            FItem("MapName") = "FHZuoFei_FHZuoFeiID"
            FItem("ColType") = 2
            FItem("SelItemCls") = "-105"
            FItem("SelParentID") = 387
            FItem("SelFieldName") = ""
            FItem("FLuoJi") = " And "
            FItem("FKuoHao") = ""
            FItem("FFanKuoHao") = ""
            If FType = 1 Then
                FSQL = FSQL & vbCrLf & SaveFilterSQL(CStr(FItem("HeadText")), CStr(FItem("FRe")), CStr(FItem("FValue")), CStr(FItem("MapName")), CInt(FItem("ColType")), CStr(FItem("SelItemCls")), CInt(FItem("SelParentID")), CStr(FItem("SelFieldName")), " And ", "", "")
            Else
                m_FilterCol.Add(FItem) '筛选控件用于向后传递的集合
            End If
            Hs("SQL") = FSQL '查询语句
            Return Hs
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Function

    '筛选器专用   精准查询
    Private Function PackageComboboxAllFilter(ByVal cb As ComboBox, ByVal Lb As Label, ByVal FType As Integer) As Hashtable
        ' Exact-match variant with column type 1. The value is the combo box's displayed text
        ' rather than its index, and the field name comes from the label's Tag.
        Try
            Dim index As Integer
            Dim FItem As Hashtable
            Dim Hs As New Hashtable
            Dim FSQL As String = ""
            Hs("FilterSeting") = "," & "," & Lb.Text & _
            ",-306 ,,," & cb.Tag & ",1,,,"
            '精准
            Hs("SaveFilterSeting") = ""
            If m_SetQuickFilterSetting = True Then
                If cb.SelectedIndex > 0 Then
                    Hs("SaveFilterSeting") = SaveFilterSettingSQL(Lb.Text, "-306", "", CStr(cb.Tag), 1, "", 0, CStr(Lb.Tag), " And ", "", "")
                End If
            End If
            ' The row that supplies SelItemCls and SelParentID is found in the filter dataset when
            ' m_FilterInDb is set, and otherwise in the template dataset. It is located by
            ' GetTextNo applied to the tag with "_". Both later lookups branch on the same flag,
            ' so they read the same row.
            If m_FilterInDb Then
                index = GetCtlIndex(m_BsFilterDs, GetTextNo(CStr(cb.Tag), "_"))
            Else
                index = GetCtlIndex(m_BsTemplateDs, GetTextNo(CStr(cb.Tag), "_"))
            End If
            FItem = New Hashtable
            FItem("HeadText") = Lb.Text
            FItem("FRe") = -306
            FItem("FValue") = cb.Text
            FItem("MapName") = cb.Tag
            FItem("ColType") = 1
            If m_FilterInDb Then
                FItem("SelItemCls") = m_BsFilterDs.Tables(0).Rows(index).Item("SelItemCls")
            Else
                FItem("SelItemCls") = m_BsTemplateDs.Tables(0).Rows(index).Item("SelItemCls")
            End If
            If m_FilterInDb Then
                FItem("SelParentID") = m_BsFilterDs.Tables(0).Rows(index).Item("SelParentID")
            Else
                FItem("SelParentID") = m_BsTemplateDs.Tables(0).Rows(index).Item("SelParentID")
            End If
            FItem("SelFieldName") = Lb.Tag
            FItem("FLuoJi") = " And "
            FItem("FKuoHao") = ""
            FItem("FFanKuoHao") = ""
            If FType = 1 Then
                FSQL = FSQL & vbCrLf & SaveFilterSQL(CStr(FItem("HeadText")), CStr(FItem("FRe")), CStr(FItem("FValue")), CStr(FItem("MapName")), CInt(FItem("ColType")), CStr(FItem("SelItemCls")), CInt(FItem("SelParentID")), CStr(FItem("SelFieldName")), " And ", "", "")
            Else
                m_FilterCol.Add(FItem) '筛选控件用于向后传递的集合
            End If
            Hs("SQL") = FSQL '查询语句
            Return Hs
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Function

    ''' <summary>
    ''' Delegate signature for handlers that receive an integer parent ID and a string number.
    ''' </summary>
    Public Delegate Sub AEvFindItemEventHandler(ByVal FParentID As Integer, ByVal FNo As String)

End Class
