' Members of CSGroupBox that its pieces (CSGroupBox.vb, .2-.8) and its callers (007 BaseText/BaseTextDG/
' BaseTextTab/Filter, 006, 032, 044, 045) use but no piece defines: reading and filling the head fields,
' new record, lock, defaults, the FAction calculation, the picture menu and the small handlers the
' pieces wire up. Written from the calls and from the sibling code in the pieces (SetHeadCtlText,
' CreateSaveSQL, GalriFen.DoAction / SetDValue).
Imports System.IO

Partial Public Class CSGroupBox
    Inherits GroupBox

    ' Index (in m_Headcol) of the field a lookup was last opened from.
    Private m_CurCol As Integer
    Private m_DoActionTimes As Integer

#Region "read and fill the head fields"
    ''' <summary>
    ''' The value of a head field as text: text boxes and drop-downs their text, check boxes and
    ''' option buttons "1"/"0", date pickers yyyy-MM-dd, pictures their file name (Tag). "" when the
    ''' field does not exist.
    ''' </summary>
    Public Function GetHeadText(ByVal FName As String) As String
        Dim Ctl As Control = GetHeadControl(FName)
        If Ctl Is Nothing Then Return ""
        If TypeOf Ctl Is CheckBox Then
            Return IIf(CType(Ctl, CheckBox).Checked, "1", "0")
        ElseIf TypeOf Ctl Is RadioButton Then
            Return IIf(CType(Ctl, RadioButton).Checked, "1", "0")
        ElseIf TypeOf Ctl Is DateTimePicker Then
            Return Format(CType(Ctl, DateTimePicker).Value, "yyyy-MM-dd")
        ElseIf TypeOf Ctl Is PictureBox Then
            Return If(Ctl.Tag Is Nothing, "", Ctl.Tag.ToString)
        Else
            Return Ctl.Text
        End If
    End Function

    ''' <summary>
    ''' The caption of a head field (its "Label$" label, without the required-field star).
    ''' </summary>
    Public Function GetLabelText(ByVal FName As String) As String
        Dim Ctl As Control = GetHeadControl("Label$" & FName)
        If Ctl Is Nothing Then Return ""
        Return Ctl.Text.TrimEnd("*"c)
    End Function

    ''' <summary>
    ''' Shows row FRow of Ds.Tables(0) in the head fields of the same name; other fields keep their
    ''' values. Loading raises no field events and runs no lookups (the row already holds the
    ''' looked-up columns). Also takes FID/FNo of the record.
    ''' </summary>
    Public Sub FillData(ByVal Ds As DataSet, Optional ByVal FRow As Integer = 0)
        Dim Dt As DataTable
        Dim MapName, FText As String
        Dim Ctl As Control
        Try
            If Ds Is Nothing OrElse Ds.Tables.Count = 0 Then Exit Sub
            Dt = Ds.Tables(0)
            If Dt.Rows.Count <= FRow Then Exit Sub
            ' The record shown is the head's data (BaseTextTab links its tabs and prints from m_Ds).
            m_Ds = Ds
            m_BillLoading = True
            For i As Integer = 1 To m_Headcol.Count
                MapName = m_Headcol(i)("MapName").ToString
                If Not Dt.Columns.Contains(MapName) Then Continue For
                Ctl = GetHeadControl(MapName)
                If Ctl Is Nothing Then Continue For
                FText = If(IsDBNull(Dt.Rows(FRow)(MapName)), "", Dt.Rows(FRow)(MapName).ToString)
                If TypeOf Ctl Is CheckBox Then
                    CType(Ctl, CheckBox).Checked = (Val(FText) <> 0 OrElse FText.ToLower = "true")
                ElseIf TypeOf Ctl Is RadioButton Then
                    CType(Ctl, RadioButton).Checked = (Val(FText) <> 0 OrElse FText.ToLower = "true")
                ElseIf TypeOf Ctl Is DateTimePicker Then
                    If IsDate(FText) Then CType(Ctl, DateTimePicker).Value = CDate(FText)
                ElseIf TypeOf Ctl Is PictureBox Then
                    CType(Ctl, PictureBox).Image = Nothing
                    Ctl.Tag = FText
                    LoadImageFromDb(FText, Ctl, MapName)
                ElseIf TypeOf Ctl Is TextBox AndAlso m_Headcol(i)("ColType") = PelbeNorEnum.ColumnType.Dec_Type AndAlso FText <> "" Then
                    Ctl.Text = RoundDec(Val(FText), m_Headcol(i)("FDec")).ToString
                Else
                    Ctl.Text = FText
                End If
            Next
            If Dt.Columns.Contains("FID") Then m_FID = CInt(Val(Dt.Rows(FRow)("FID").ToString))
            If Dt.Columns.Contains("FNo") Then m_FNo = Dt.Rows(FRow)("FNo").ToString
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        Finally
            m_BillLoading = False
        End Try
    End Sub

    ''' <summary>Locks or frees a head field the way AddNewCtl locks it: a text box goes read-only, others disabled.</summary>
    Public Sub SetHeadCtlEnable(ByVal Fkey As String, ByVal FEnable As Boolean)
        Dim Ctl As Control = GetHeadControl(Fkey)
        If TypeOf Ctl Is TextBox Then
            CType(Ctl, TextBox).ReadOnly = Not FEnable
        ElseIf Ctl IsNot Nothing Then
            Ctl.Enabled = FEnable
        End If
    End Sub
#End Region

#Region "new record, lock, defaults"
    ''' <summary>
    ''' Starts a new record: the fields are blanked, then the defaults, the pre-fill values and the
    ''' parent id are applied, and the head is unlocked.
    ''' </summary>
    Public Sub AddNew()
        Dim Ctl As Control
        Try
            m_BillLoading = True
            For i As Integer = 1 To m_Headcol.Count
                Ctl = GetHeadControl(m_Headcol(i)("MapName").ToString)
                If Ctl Is Nothing Then Continue For
                If TypeOf Ctl Is CheckBox Then
                    CType(Ctl, CheckBox).Checked = False
                ElseIf TypeOf Ctl Is RadioButton Then
                    CType(Ctl, RadioButton).Checked = False
                ElseIf TypeOf Ctl Is DateTimePicker Then
                    CType(Ctl, DateTimePicker).Value = g_SystemTime
                ElseIf TypeOf Ctl Is PictureBox Then
                    CType(Ctl, PictureBox).Image = Nothing
                    Ctl.Tag = ""
                ElseIf TypeOf Ctl Is ComboBox Then
                    If CType(Ctl, ComboBox).Items.Count > 0 Then CType(Ctl, ComboBox).SelectedIndex = 0
                ElseIf TypeOf Ctl Is TextBox Then
                    Ctl.Text = ""
                    Ctl.Tag = ""
                End If
            Next
            m_DeleteImageSQL = New Hashtable
            m_FID = 0
            m_FNo = ""
            m_BillLoading = False

            SetDefaultValueHead()
            FillDataPre()
            If m_ParentID > 0 And GetCtlIndex(m_Headcol, "FParentID") >= 0 Then
                SetHeadCtlText("FParentID", m_ParentID.ToString)
            End If
            m_IsNewRecord = True
            lockbill(False)
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        Finally
            m_BillLoading = False
        End Try
    End Sub

    ''' <summary>
    ''' Locks (or unlocks) the head: every field the template leaves editable becomes read-only;
    ''' fields the template makes read-only stay so on unlock.
    ''' </summary>
    Public Sub lockbill(ByVal bLock As Boolean)
        Dim Ctl As Control
        Dim bReadOnly As Boolean
        m_LockBill = bLock
        If m_Headcol Is Nothing Then Exit Sub
        For i As Integer = 1 To m_Headcol.Count
            Select Case CInt(m_Headcol(i)("ColType"))
                Case PelbeNorEnum.ColumnType.bBtnBtn, PelbeNorEnum.ColumnType.FgoupBox
                    Continue For
            End Select
            Ctl = GetHeadControl(m_Headcol(i)("MapName").ToString)
            If Ctl Is Nothing Then Continue For
            bReadOnly = bLock OrElse (Val(m_Headcol(i)("FReadOnly").ToString) <> 0 And m_EditControl = False)
            If TypeOf Ctl Is TextBox Then
                CType(Ctl, TextBox).ReadOnly = bReadOnly
            Else
                Ctl.Enabled = Not bReadOnly
            End If
        Next
    End Sub

    ''' <summary>
    ''' The DValue of each head field: the same keywords as the grid's SetDValue (getdate, biller,
    ''' billerupdate, g_userfid, g_fhzdnoid, g_fhzdno, g_fhzdname, g_fhempno, g_fhempnoname),
    ''' otherwise the text itself. The branch field takes g_BranchID.
    ''' </summary>
    Public Sub SetDefaultValueHead()
        Dim MapName, DValue As String
        Try
            For i As Integer = 1 To m_Headcol.Count
                MapName = m_Headcol(i)("MapName").ToString
                If MapName = "FHBranch_FHBranchID" Then
                    SetHeadCtlText(MapName, g_BranchID.ToString)
                End If
                DValue = m_Headcol(i)("DValue").ToString
                If DValue = "" Then Continue For
                Select Case DValue.ToLower
                    Case "getdate"
                        If m_Headcol(i)("FHFormat").ToString = "" Then
                            SetHeadCtlText(MapName, Format(g_SystemTime, "yyyy-MM-dd"))
                        Else
                            SetHeadCtlText(MapName, Format(g_SystemTime, m_Headcol(i)("FHFormat").ToString))
                        End If
                    Case "biller", "billerupdate"
                        SetHeadCtlText(MapName, GetUserName)
                    Case "g_userfid"
                        SetHeadCtlText(MapName, g_UserFID.ToString)
                    Case "g_fhzdnoid"
                        SetHeadCtlText(MapName, g_FHZDNoID.ToString)
                    Case "g_fhzdno"
                        SetHeadCtlText(MapName, g_FHZDNo)
                    Case "g_fhzdname"
                        SetHeadCtlText(MapName, g_FHZDName)
                    Case "g_fhempno"
                        SetHeadCtlText(MapName, g_FHEmpNo)
                    Case "g_fhempnoname"
                        SetHeadCtlText(MapName, g_FHEmpNoName)
                    Case Else
                        SetHeadCtlText(MapName, DValue)
                End Select
            Next
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    ''' <summary>
    ''' Fields whose default is "billerupdate" take the user who saves, on every save.
    ''' </summary>
    Public Sub SetDefaultValueForUpdate()
        For i As Integer = 1 To m_Headcol.Count
            If m_Headcol(i)("DValue").ToString.ToLower = "billerupdate" Then
                SetHeadCtlText(m_Headcol(i)("MapName").ToString, GetUserName)
            End If
        Next
    End Sub
#End Region

#Region "leaving the field being edited"
    ''' <summary>
    ''' Runs the leave handling (lookup, mapping, events) of the head text box that has the focus, so
    ''' a value typed but not yet left counts before a save or a button.
    ''' </summary>
    Public Sub SetTextControlLeave()
        For i As Integer = 1 To m_Headcol.Count
            Dim Ctl As Control = GetHeadControl(m_Headcol(i)("MapName").ToString)
            If TypeOf Ctl Is TextBox AndAlso Ctl.Focused Then
                txtHead_Leave(Ctl, EventArgs.Empty)
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Closes the own drop-down list and runs the leave handling of the drop-down being edited.
    ''' </summary>
    Public Sub setComboBoxLeave()
        If m_SelftSoft_ListBox.Visible Then m_SelftSoft_ListBox.Visible = False
        If TypeOf ActiveControl Is ComboBox Then cbHead_Leave(ActiveControl, EventArgs.Empty)
    End Sub

    Private Sub HeadKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        ' F7 opens the lookup of the field, as a double click does (g_BaseItemHelpText).
        If e.KeyCode <> Keys.F7 Then Exit Sub
        e.Handled = True
        Dim index As Integer = GetCtlIndex(m_Headcol, sender.name)
        If index = -1 Then Exit Sub
        If Trim(m_Headcol(index)("SelItemCls")) <> "querybill" And Trim(m_Headcol(index)("SelItemCls")) <> "" Or m_Headcol(index)("FHProperty").ToString.IndexOf("FHSelbillFromRpt^") <> -1 Then
            SelectItem(sender, index)
        End If
    End Sub

    ''' <summary>
    ''' A lookup from another field closes the own drop-down list of the previous one.
    ''' </summary>
    Private Sub RowChanged(ByVal FRow As Integer, ByRef FCurCol As Integer)
        If FRow <> FCurCol AndAlso m_SelftSoft_ListBox.Visible Then m_SelftSoft_ListBox.Visible = False
        FCurCol = FRow
    End Sub
#End Region

#Region "FAction: target,field1,operator,field2|..."
    ''' <summary>
    ''' The FAction of the changed field computes other head fields, as GalriFen.DoAction does for
    ''' a grid row; a chain longer than 15 steps is stopped as a loop.
    ''' </summary>
    Public Sub DoAction(ByVal sender As Object, ByVal e As EventArgs)
        Dim Index As Integer
        Dim FAction As String
        Dim Part() As String
        Dim A, B, ItemCnt As Double
        If m_BillLoading Then Exit Sub
        Index = GetCtlIndex(m_Headcol, CType(sender, Control).Name)
        If Index = -1 Then Exit Sub
        FAction = m_Headcol(Index)("FAction").ToString
        If FAction = "" Then Exit Sub
        m_DoActionTimes += 1
        Try
            If m_DoActionTimes >= 15 Then
                ShowMsgBox("计算出现循环，请检查本单据的计算公式" & FAction, MsgBoxStyle.OkOnly)
                Exit Sub
            End If
            For Each Item As String In FAction.Split("|"c)
                Part = Item.Split(","c)
                If Part.Length < 4 Then Continue For
                A = Val(GetHeadText(Part(1).Trim))
                B = Val(GetHeadText(Part(3).Trim))
                Select Case Part(2).Trim
                    Case "*" : ItemCnt = A * B
                    Case "+" : ItemCnt = A + B
                    Case "-" : ItemCnt = A - B
                    Case "/" : ItemCnt = IIf(B = 0, 0, A / IIf(B = 0, 1, B))
                    Case Else : Continue For
                End Select
                Dim TIndex As Integer = GetCtlIndex(m_Headcol, Part(0).Trim)
                If TIndex = -1 Then Continue For
                SetHeadCtlText(Part(0).Trim, RoundDec(ItemCnt, m_Headcol(TIndex)("FDec")).ToString)
            Next
        Catch ex As Exception
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        Finally
            m_DoActionTimes -= 1
        End Try
    End Sub
#End Region

#Region "pictures"
    Private Sub AddContextMenu(ByVal FText As String, ByVal FTag As String)
        Dim Item As ToolStripItem = m_CMenu.Items.Add(FText)
        Item.Name = FTag
        Item.Tag = FTag
    End Sub

    Private Sub CMenu_ItemClicked(ByVal sender As Object, ByVal e As ToolStripItemClickedEventArgs)
        Dim bCancel As Boolean
        RaiseEvent AEvCMenuItemClicked(sender, e, bCancel)
        If bCancel Then Exit Sub
        If Not TypeOf ActiveControl Is PictureBox Then Exit Sub
        Dim Pic As PictureBox = CType(ActiveControl, PictureBox)
        If Not Pic.Enabled Then Exit Sub
        Select Case CStr(e.ClickedItem.Tag)
            Case "Open"
                OpenImageFile()
            Case "Past"
                If Clipboard.ContainsImage Then
                    Pic.Image = Clipboard.GetImage
                    If CStr(Pic.Tag) = "" Then Pic.Tag = GetLabelText(Pic.Name) & m_FNo & ".bmp"
                    m_NeedSaveImage = True
                End If
            Case "Delete"
                Pic.Image = Nothing
                m_NeedSaveImage = True
            Case "SaveAs"
                If Pic.Image Is Nothing Then Exit Sub
                Using Dlg As New SaveFileDialog
                    Dlg.FileName = CStr(Pic.Tag)
                    If Dlg.ShowDialog = DialogResult.OK Then Pic.Image.Save(Dlg.FileName)
                End Using
        End Select
    End Sub

    ''' <summary>
    ''' Puts a picture file into the picture field last clicked; its file name becomes the name the
    ''' picture is saved under.
    ''' </summary>
    Private Sub OpenImageFile()
        If Not TypeOf ActiveControl Is PictureBox Then Exit Sub
        Using Dlg As New OpenFileDialog
            Dlg.Filter = "Image|*.bmp;*.jpg;*.jpeg;*.gif;*.png;*.ico|*.*|*.*"
            If Dlg.ShowDialog <> DialogResult.OK Then Exit Sub
            Using Fs As New FileStream(Dlg.FileName, FileMode.Open, FileAccess.Read)
                CType(ActiveControl, PictureBox).Image = Image.FromStream(New MemoryStream(New BinaryReader(Fs).ReadBytes(CInt(Fs.Length))))
            End Using
            ActiveControl.Tag = Path.GetFileName(Dlg.FileName)
            m_NeedSaveImage = True
        End Using
    End Sub
#End Region

End Class
