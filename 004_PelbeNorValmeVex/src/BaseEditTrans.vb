' Customises bill forms by reacting to events from a form wrapper, acting only on specific
' template IDs. Init must run first: assigning m_trans wires up every Handles clause, and each
' handler then works through m_trans.m_Bill. For template 10037, form load adds a ShouKuan button
' and fills or locks fields, and clicking that button opens template 1067 with a prefill
' collection built from the saved record. Template 10007 reads a "Data" row from its parameter
' collection (the same key ShouKuan puts in the table it passes on) to prefill income and balance.
' Template 10179 keeps freight fields (FHYF, FHSSFY) recalculated as the combobox and quantity or
' price texts change.
Imports System.Windows.Forms
Public Class BaseEditTrans
    ''' <summary>
    ''' Declared WithEvents, so the handlers below fire only after Init assigns an event source;
    ''' replacing the object moves all handlers to the new source.
    ''' </summary>
    WithEvents m_trans As PingTai.SyroDor.BaseTextEvent
    Dim m_FID As Int32
    ''' <summary>
    ''' The argument is converted implicitly on assignment, so an object that is not a BaseTextEvent
    ''' throws at runtime.
    ''' </summary>
    Public Sub Init(ByVal obj As Object)
        m_trans = obj
    End Sub
    ''' <summary>
    ''' Acts only for template 10037 when the clicked item is named "ShouKuan"; every other button
    ''' is ignored, and bCancel is never set.
    ''' </summary>
    Private Sub m_trans_AEvButtonClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean) Handles m_trans.AEvButtonClick
        Try
            If m_trans.m_Bill.m_TempID = 10037 Then
                Dim str As String
                str = e.ClickedItem.Name
                If str = "ShouKuan" Then
                    ShouKuan()
                End If
            End If
        Catch ex As Exception
            ' Every handler reports failures as the full exception text in a message box instead
            ' of letting them reach the form.
            PingTai.BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try

    End Sub
    Sub ShouKuan()
        Try
            ' The empty Then branch lets execution continue only for a saved, unchanged record; a
            ' new or edited bill gets a message and the method returns.
            If m_trans.m_Bill.m_ValueChanged = False And m_trans.m_Bill.m_IsNewRecord = False Then


            Else
                PingTai.BaseFunction.ShowMsgBox("请先保存再收款", MsgBoxStyle.OkOnly)
                Exit Sub
            End If

            Dim col As Collection
            Dim ht, LstHT As Hashtable
            Dim dr As DataRow
            Dim clsPub As New PingTai.SyroDor.ClsPub
            ' The bill header is taken as the first row of the first table; an empty table throws
            ' and ends in the Catch.
            dr = m_trans.m_Bill.m_Ds.Tables(0).Rows(0)
            ht = New Hashtable
            ht("Data") = dr
            col = New Collection
            ' Each prefill entry is its own Hashtable with the keys "FiledName" and "FValue",
            ' spelled exactly as the receiving form reads them, and all entries go into one
            ' Collection.
            LstHT = New Hashtable
            LstHT("FiledName") = "FHCustName"
            LstHT("FValue") = dr("FHTuoYunRen")
            col.Add(LstHT)

            LstHT = New Hashtable
            LstHT("FiledName") = "FHShouRu"
            LstHT("FValue") = dr("FHHeJi")
            col.Add(LstHT)

            LstHT = New Hashtable
            LstHT("FiledName") = "FHSourID"
            LstHT("FValue") = dr("FID")
            col.Add(LstHT)

            LstHT = New Hashtable
            LstHT("FiledName") = "FHSourNo"
            LstHT("FValue") = dr("FNo")
            col.Add(LstHT)

            LstHT = New Hashtable
            LstHT("FiledName") = "FHSourTypeName"
            LstHT("FValue") = "托运单"
            col.Add(LstHT)

            LstHT = New Hashtable
            ' The underscore name follows the pattern of paired display and ID fields, so the type
            ' name above and the ID 10037 are set together.
            LstHT("FiledName") = "FHSourTypeName_FHSourTypeID"
            LstHT("FValue") = 10037
            col.Add(LstHT)
            LstHT = New Hashtable
            LstHT("FiledName") = "FHTuoYunDanHao"
            ' FNo is sent twice, as the source number and as FHTuoYunDanHao.
            LstHT("FValue") = dr("FNo")
            col.Add(LstHT)

            ht("PelbeNorPreFillData") = col
            ' Opens template 1067 with the table carrying both the raw row under "Data" and the
            ' prefill collection under "PelbeNorPreFillData".
            clsPub.ShowBaseText(Nothing, True, "TextEdit1067", 1067, ht)


        Catch ex As Exception
            PingTai.BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try

    End Sub

    Private Sub m_trans_AEvFormLoadEnd() Handles m_trans.AEvFormLoadEnd
        Try

            If m_trans.m_Bill.m_TempID = 10037 Then


                ' The button name "ShouKuan" must match the name checked in the click handler, or
                ' clicks do nothing.
                CType(m_trans.m_Bill, PelbeNor.PingTai.SyroDor.BaseForm).AddButton("收款", "ShouKuan", "", "", True)
                FillDVData()
            End If
            If m_trans.m_Bill.m_TempID = 10007 Then
                Dim Str As String
                Dim ds As DataSet
                Dim dr As DataRow
                ' Prefill from a passed row runs only for a new record opened with a parameter
                ' collection that holds "Data".
                If m_trans.m_Bill.m_IsNewRecord = True And m_trans.m_Bill.m_ParCol IsNot Nothing Then


                    If m_trans.m_Bill.m_ParCol.Contains("Data") = True Then
                        dr = CType(m_trans.m_Bill.m_ParCol("Data"), DataRow)

                        ' Fetches the most recent receipt (highest FID) at the current user's
                        ' station, joined to that station's record; FHYuE there is the last
                        ' balance.
                        Str = "select top 1 a.FHYuE,b.* from BsShouKuanDan a,BsShouHuoZhanDian b where a.FHZhanDianNoID=(select FHZDNoID from bsuser where fid=" & PingTai.PelbeNorEnum.g_UserFID & ") and a.fhzhandiannoid=b.fid order by a.FID desc"
                        ds = PingTai.BaseFunction.GetDataSet(Str, "DefaultTable")

                        m_trans.m_Bill.SetHeadCtlText("FHCustName", dr("FHTuoYunRen"))
                        m_trans.m_Bill.SetHeadCtlText("FHTuoYunDanHao", dr("FHTYDH"))
                        m_trans.m_Bill.SetHeadCtlText("FHZhanDianNo", PingTai.BaseFunction.GetDsValue(ds, 0, "FNo"))
                        m_trans.m_Bill.SetHeadCtlText("FHZhanDianNo_FHZhanDianName", PingTai.BaseFunction.GetDsValue(ds, 0, "FHSHZD"))
                        m_trans.m_Bill.SetHeadCtlText("FHZhanDianNo_FHZhanDianNoID", PingTai.BaseFunction.GetDsValue(ds, 0, "FID"))

                        ' FType 0, or no FType at all, sets income and adds it to the balance; any
                        ' other FType leaves income unset and copies the last balance unchanged.
                        If m_trans.m_Bill.m_ParCol.Contains("FType") Then
                            If m_trans.m_Bill.m_ParCol("FType") = 0 Then
                                m_trans.m_Bill.SetHeadCtlText("FHShouRu", PingTai.BaseFunction.RoundDec(dr("FHHeJi"), 2))
                                ' With a last balance of 500 and FHHeJi of 120.456, income shows
                                ' 120.46 and the balance becomes 620.46, because the same rounded
                                ' total is added.
                                m_trans.m_Bill.SetHeadCtlText("FHYuE", Val(PingTai.BaseFunction.GetDsValue(ds, 0, "FHYuE")) + Val(PingTai.BaseFunction.RoundDec(dr("FHHeJi"), 2)))
                            Else
                                ' With a last balance of 500 and FType 1, FHYuE shows 500 and
                                ' FHShouRu keeps whatever it held.
                                m_trans.m_Bill.SetHeadCtlText("FHYuE", Val(PingTai.BaseFunction.GetDsValue(ds, 0, "FHYuE")))
                            End If
                        Else
                            m_trans.m_Bill.SetHeadCtlText("FHShouRu", PingTai.BaseFunction.RoundDec(dr("FHHeJi"), 2))
                            m_trans.m_Bill.SetHeadCtlText("FHYuE", Val(PingTai.BaseFunction.GetDsValue(ds, 0, "FHYuE")) + Val(PingTai.BaseFunction.RoundDec(dr("FHHeJi"), 2)))
                        End If

                        ' FHYuE1 keeps the balance before this receipt, so it can be compared with
                        ' the new FHYuE.
                        m_trans.m_Bill.SetHeadCtlText("FHYuE1", PingTai.BaseFunction.GetDsValue(ds, 0, "FHYuE"))
                    End If

                End If
                ' Without a "Data" row, FHYuE1 is rebuilt from the saved fields: a balance of 620,
                ' income of 120 and expense of 30 give 620 − 120 + 30 = 530.
                If m_trans.m_Bill.m_ParCol IsNot Nothing Then
                    If m_trans.m_Bill.m_ParCol.Contains("Data") = False Then
                        m_trans.m_Bill.SetHeadCtlText("FHYuE1", Val(m_trans.m_Bill.GetHeadText("FHYuE")) - Val(m_trans.m_Bill.GetHeadText("FHShouRu")) + Val(m_trans.m_Bill.GetHeadText("FHZhiChu")))
                    End If
                Else
                    m_trans.m_Bill.SetHeadCtlText("FHYuE1", Val(m_trans.m_Bill.GetHeadText("FHYuE")) - Val(m_trans.m_Bill.GetHeadText("FHShouRu")) + Val(m_trans.m_Bill.GetHeadText("FHZhiChu")))
                End If


                ' Every new record gets the user's station; for a new record opened with "Data"
                ' this repeats the station values set above.
                If m_trans.m_Bill.m_IsNewRecord Then
                    Str = "select b.* from bsuser a,BsShouHuoZhanDian b where a.FHZDNoID=b.fid and a.fid=" & PingTai.PelbeNorEnum.g_UserFID
                    ds = PingTai.BaseFunction.GetDataSet(Str, "DefaultTable")
                    m_trans.m_Bill.SetHeadCtlText("FHZhanDianNo", PingTai.BaseFunction.GetDsValue(ds, 0, "FNo"))
                    m_trans.m_Bill.SetHeadCtlText("FHZhanDianNo_FHZhanDianName", PingTai.BaseFunction.GetDsValue(ds, 0, "FHSHZD"))
                    m_trans.m_Bill.SetHeadCtlText("FHZhanDianNo_FHZhanDianNoID", PingTai.BaseFunction.GetDsValue(ds, 0, "FID"))
                End If
            End If
            If m_trans.m_Bill.m_TempID = 10179 Then
                ' GetCtlIndex returns -1 when the field is not on the header, so the colour is
                ' applied only if it exists.
                If PingTai.BaseFunction.GetCtlIndex(m_trans.m_Bill.m_HeadCol, "FHKHBH_FHZYSX") <> -1 Then
                    Dim ctl As Object = m_trans.m_Bill.GB.GetHeadControl("FHKHBH_FHZYSX")
                    ' The cast assumes a TextBox; another control type throws into the Catch.
                    CType(ctl, TextBox).BackColor = Drawing.Color.MistyRose
                End If
            End If

        Catch ex As Exception
            PingTai.BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    Private Sub m_trans_AEvHeadCheckedChange(ByVal sender As System.Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean) Handles m_trans.AEvHeadCheckedChange
        Try

        Catch ex As Exception
            PingTai.BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub


    ''' <summary>
    ''' Has no Try block, so a failure here propagates to the code that raised the event.
    ''' </summary>
    Private Sub m_trans_AEvHeadComboboxSelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean) Handles m_trans.AEvHeadComboboxSelectedIndexChanged

        If m_trans.m_Bill.m_TempID = 10037 Then
            ' Text is read late-bound from the sender; two payment choices enable FHYiShouKuan,
            ' two others disable and clear it, and any other text leaves it unchanged.
            If sender.text = "现金" Or sender.text = "支票" Then
                m_trans.m_Bill.SetHeadCtlEnable("FHYiShouKuan", True)
            ElseIf sender.text = "到付" Or sender.text = "月结" Then
                m_trans.m_Bill.SetHeadCtlEnable("FHYiShouKuan", False)
                m_trans.m_Bill.SetHeadCtlText("FHYiShouKuan", "")
            End If
        End If

        If m_trans.m_Bill.m_TempID = 10179 Then
            ' Passes FVType 0, so choosing a pricing mode that has no formula clears FHYF.
            CalYunFei(m_trans.m_Bill.GetHeadText("FHJJFS"), 0)
        End If


    End Sub
    ''' <summary>
    ''' FType is the FHJJFS code. "01" multiplies FHJFSL by price and "02" multiplies FHSTSL by
    ''' price, while "" and "03" clear FHYF only when FVType is 0, so typing quantities keeps a
    ''' hand-entered freight. Val treats blank text as 0; FHJFSL 10 at price 2.5 gives FHYF 25.
    ''' </summary>
    Private Sub CalYunFei(ByVal FType As String, ByVal FVType As Int16)
        Try
            If FType = "" Then
                If FVType = 0 Then
                    m_trans.m_Bill.SetHeadCtlText("FHYF", "")
                End If
            ElseIf FType = "01" Then
                m_trans.m_Bill.SetHeadCtlText("FHYF", Val(m_trans.m_Bill.GetHeadText("FHJFSL")) * Val(m_trans.m_Bill.GetHeadText("FHPrice")))
            ElseIf FType = "02" Then
                m_trans.m_Bill.SetHeadCtlText("FHYF", Val(m_trans.m_Bill.GetHeadText("FHSTSL")) * Val(m_trans.m_Bill.GetHeadText("FHPrice")))
            ElseIf FType = "03" Then
                If FVType = 0 Then
                    m_trans.m_Bill.SetHeadCtlText("FHYF", "")
                End If
            End If
            ' Runs for every code, including unknown ones. With FHYF 25 and FHBF 3, FHSSFY becomes
            ' 28.
            m_trans.m_Bill.SetHeadCtlText("FHSSFY", Val(m_trans.m_Bill.GetHeadText("FHYF")) + Val(m_trans.m_Bill.GetHeadText("FHBF")))
        Catch ex As Exception
            PingTai.BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try

    End Sub

    Private Sub m_trans_AEvHeadTextboxLeaveEnd(ByVal sender As System.Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean) Handles m_trans.AEvHeadTextboxLeaveEnd
        Try

        Catch ex As Exception

        End Try
    End Sub


    Private Sub m_trans_AEvHeadTextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean) Handles m_trans.AEvHeadTextChanged
        Try
            If m_trans.m_Bill.m_TempID = 10179 Then
                ' Quantity and price edits recalculate freight with FVType 1, so they never clear
                ' FHYF.
                If sender.name = "FHSTSL" Or sender.name = "FHJFSL" Or sender.name = "FHPrice" Then
                    CalYunFei(m_trans.m_Bill.GetHeadText("FHJJFS"), 1)
                End If

                If sender.name = "FHYF" Then
                    ' Editing FHYF or FHBF directly only refreshes the FHSSFY total.
                    m_trans.m_Bill.SetHeadCtlText("FHSSFY", Val(m_trans.m_Bill.GetHeadText("FHYF")) + Val(m_trans.m_Bill.GetHeadText("FHBF")))
                End If


                If sender.name = "FHBF" Then
                    m_trans.m_Bill.SetHeadCtlText("FHSSFY", Val(m_trans.m_Bill.GetHeadText("FHYF")) + Val(m_trans.m_Bill.GetHeadText("FHBF")))
                End If

            End If
        Catch ex As Exception
            PingTai.BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    Private Sub m_trans_AEvNewBillEnd() Handles m_trans.AEvNewBillEnd
        ' A new bill re-runs FillDVData; the new bill's FID should be 0, so only station defaults
        ' are filled.
        If m_trans.m_Bill.m_TempID = 10037 Then
            FillDVData()
        End If
    End Sub

    Private Sub m_trans_AEvSaveEnd(ByVal Ht As System.Collections.Hashtable) Handles m_trans.AEvSaveEnd


        Try


        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Counts bstuoyundan rows with a non-empty FHTYDH and returns 0 when no DataSet comes back,
    ''' since the Int32 result defaults to 0.
    ''' </summary>
    Private Function col() As Int32
        Dim str As String
        str = "select * from bstuoyundan where  FHTYDH<>''"
        Dim ds As DataSet
        ds = PingTai.BaseFunction.GetDataSet(str, "b")
        If ds IsNot Nothing Then
            col = ds.Tables(0).Rows.Count
        End If

    End Function


    Private Sub FillDVData()
        Try
            ' An FID of 0 marks an unsaved bill, which gets the sending station fields from the
            ' user's station; a saved bill is checked for locking instead.
            If m_trans.m_Bill.m_FID = 0 Then
                Dim Str As String
                Dim ds As DataSet
                Str = "select b.* from bsuser a,BsShouHuoZhanDian b where a.FHZDNoID=b.fid and  a.fid=" & PingTai.PelbeNorEnum.g_UserFID
                ds = PingTai.BaseFunction.GetDataSet(Str, "DefaultTable")
                ' A user with no linked station gets no defaults, and the fields stay as they
                ' were.
                If ds.Tables(0).Rows.Count > 0 Then
                    m_trans.m_Bill.SetHeadCtlText("FHFHZDNo", ds.Tables(0).Rows(0).Item("FNo"))
                    m_trans.m_Bill.SetHeadCtlText("FHFHZDNo_FHFHZD", ds.Tables(0).Rows(0).Item("FHName"))
                    m_trans.m_Bill.SetHeadCtlText("FHFHZDNo_FHFHZDNoID", ds.Tables(0).Rows(0).Item("FID"))

                End If
            Else
                ' A saved bill is locked once any payment is recorded or its status is non-empty;
                ' either condition alone is enough.
                If m_trans.m_Bill.m_Ds.Tables(0).Rows(0).Item("FHYiShouKuan") > 0 Then
                    m_trans.m_Bill.lockbill(True)
                ElseIf m_trans.m_Bill.m_Ds.Tables(0).Rows(0).Item("FHZhuangTai") <> "" Then
                    m_trans.m_Bill.lockbill(True)
                End If
            End If
        Catch ex As Exception
            PingTai.BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try

    End Sub
End Class
