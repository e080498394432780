' Opens template-driven windows. ShowFrom and ShowFromNoRightCheck read FType from the first row
' of the transaction DataSet kept in ParCol under "BsTransactionDs", and fetch that set through
' BaseFunction.GetBsTransaction when it is absent. They then hand off to the helper for the
' matching form class. ShowEdit does the same for a single record and picks both the form name and
' the form class from FType and FHBillTypeID. Each helper creates the form, sets m_TempID and
' Name, copies selected ParCol entries onto it, and calls Run before Show or ShowDialog. ParCol is
' the shared hashtable that carries data sets and options through these calls and into the forms.
Imports System.Windows.Forms
Imports System.Data

''' <summary>
''' Opens template windows. Every helper reports exceptions in a message box and returns Nothing.
''' Modeless windows are returned to the caller.
''' </summary>
Public Class ClsPub

    ''' <summary>
    ''' Opens the window for template FTempID after a right check. The right key is FTempID followed
    ''' by "_001", so FTempID 25 checks "25_001". A False from CheckRight returns Nothing without
    ''' creating a form. A caller-supplied ParCol is changed in place: BsTransactionDs is added to
    ''' it when missing, and for FType -10 CalsaVanRightListNo is added as well.
    ''' </summary>
    Public Function ShowFrom(ByVal Parent As Object, ByVal ShowDialog As Boolean, ByVal FrmName As String, ByVal FTempID As Integer, Optional ByVal ParCol As Hashtable = Nothing) As Object
        Try
            ' A BsTransactionDs already present is reused, so a caller can pass a preloaded set
            ' and skip the lookup. Only a missing key triggers a fetch.
            If Not ParCol Is Nothing Then
                If ParCol.Contains("BsTransactionDs") = False Then
                    ParCol("BsTransactionDs") = BaseFunction.GetBsTransaction(FTempID)
                End If
            Else
                ParCol = New Hashtable()
                ParCol("BsTransactionDs") = BaseFunction.GetBsTransaction(FTempID)
            End If
            ' Only row 0 of table 0 is read. An empty table throws, which ends in the Catch below
            ' with a message box. Any FType not listed falls to Case Else and returns Nothing
            ' without a message.
            Select Case CInt(ParCol("BsTransactionDs").Tables(0).Rows(0).Item("FType"))
                Case -1
                    If BaseFunction.CheckRight(FTempID & "_001", True) = False Then Return Nothing
                    Return ShowBaseTreeDG(Parent, ShowDialog, FrmName, FTempID, ParCol)
                Case -2
                    ' Inside FType -2, FHBillTypeID -143 goes to the filter grid with no right
                    ' check. Every other value goes to the grid view. The comparison is late-bound
                    ' on the Object returned by the Hashtable.
                    If ParCol("BsTransactionDs").Tables(0).Rows(0).Item("FHBillTypeID") = -143 Then
                        Return ShowBaseDGFilter(Parent, ShowDialog, FrmName, FTempID, ParCol)
                    Else
                        ' FTempID -117 skips the right check here and in the -5/-6 and -10
                        ' branches. The -1, -3, -4 and -11 branches check it even for -117.
                        If FTempID <> -117 Then
                            If BaseFunction.CheckRight(FTempID & "_001", True) = False Then Return Nothing
                        End If
                        Return ShowBaseDGView(Parent, ShowDialog, FrmName, FTempID, ParCol)
                    End If

                Case -5, -6
                    If FTempID <> -117 Then
                        If BaseFunction.CheckRight(FTempID & "_001", True) = False Then Return Nothing
                    End If
                    Return ShowBaseDGView(Parent, ShowDialog, FrmName, FTempID, ParCol)
                Case -3
                    If BaseFunction.CheckRight(FTempID & "_001", True) = False Then Return Nothing
                    Return ShowBaseTreeBill(Parent, ShowDialog, FrmName, FTempID, ParCol)
                Case -4
                    If BaseFunction.CheckRight(FTempID & "_001", True) = False Then Return Nothing
                    Return ShowBaseDGView(Parent, ShowDialog, FrmName, FTempID, ParCol)
                Case -10
                    If FTempID <> -117 Then
                        If BaseFunction.CheckRight(FTempID & "_001", True) = False Then Return Nothing
                    End If
                    ' Stored before ShowBaseTextTabView replaces the template ID with the
                    ' template's SelItemCls. This keeps the original FTempID reachable from
                    ' ParCol.
                    ParCol("CalsaVanRightListNo") = FTempID
                    Return ShowBaseTextTabView(Parent, ShowDialog, FrmName, FTempID, ParCol)
                Case -11
                    If BaseFunction.CheckRight(FTempID & "_001", True) = False Then Return Nothing
                    Return ShowBaseTreeDGTab(Parent, ShowDialog, FrmName, FTempID, ParCol)
                Case -12
                    ' FType -12 opens the tab window with no right check in either dispatcher.
                    Return ShowBaseTab(Parent, ShowDialog, FrmName, FTempID, ParCol)
                Case Else
                    Return Nothing
            End Select
        Catch ex As Exception
            ' ex.ToString includes the exception type and stack trace, so the user sees the full
            ' detail text.
            BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' This uses the same dispatch as ShowFrom with every right check left out. For FType -10 it
    ''' opens BaseTextTab for FTempID directly instead of going through ShowBaseTextTabView. So no
    ''' template swap happens and CalsaVanRightListNo is not set.
    ''' </summary>
    Public Function ShowFromNoRightCheck(ByVal Parent As Object, ByVal ShowDialog As Boolean, ByVal FrmName As String, ByVal FTempID As Integer, Optional ByVal ParCol As Hashtable = Nothing) As Object
        Try
            ' Same preparation as ShowFrom. A caller's ParCol gains BsTransactionDs when it lacks
            ' one.
            If Not ParCol Is Nothing Then
                If ParCol.Contains("BsTransactionDs") = False Then
                    ParCol("BsTransactionDs") = BaseFunction.GetBsTransaction(FTempID)
                End If
            Else
                ParCol = New Hashtable()
                ParCol("BsTransactionDs") = BaseFunction.GetBsTransaction(FTempID)
            End If
            ' Same first-row FType read as ShowFrom. An empty transaction table throws into the
            ' Catch.
            Select Case CInt(ParCol("BsTransactionDs").Tables(0).Rows(0).Item("FType"))
                Case -1
                    Return ShowBaseTreeDG(Parent, ShowDialog, FrmName, FTempID, ParCol)
                Case -2
                    If ParCol("BsTransactionDs").Tables(0).Rows(0).Item("FHBillTypeID") = -143 Then
                        Return ShowBaseDGFilter(Parent, ShowDialog, FrmName, FTempID, ParCol)
                    Else
                        Return ShowBaseDGView(Parent, ShowDialog, FrmName, FTempID, ParCol)
                    End If

                Case -5, -6
                    Return ShowBaseDGView(Parent, ShowDialog, FrmName, FTempID, ParCol)
                Case -3
                    Return ShowBaseTreeBill(Parent, ShowDialog, FrmName, FTempID, ParCol)
                Case -4
                    Return ShowBaseDGView(Parent, ShowDialog, FrmName, FTempID, ParCol)
                Case -10
                    Return ShowBaseTextTab(Parent, ShowDialog, FrmName, FTempID, ParCol)
                Case -11
                    Return ShowBaseTreeDGTab(Parent, ShowDialog, FrmName, FTempID, ParCol)
                Case -12
                    Return ShowBaseTab(Parent, ShowDialog, FrmName, FTempID, ParCol)
                Case Else
                    Return Nothing
            End Select
        Catch ex As Exception
            BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Copies FID, ParentID, BsTemplateDs and BsTransactionDs from ParCol only when present. Unlike
    ''' ShowBaseTabToolStrip, it loads no missing set. On the modal path no Return is reached, so
    ''' the function yields Nothing after the dialog closes.
    ''' </summary>
    Public Function ShowBaseTextDG(ByVal Parent As Object, ByVal ShowDialog As Boolean, ByVal FrmName As String, ByVal FTempID As Integer, Optional ByVal ParCol As Hashtable = Nothing) As Object
        Try

            Dim myform As New BaseTextDG
            myform.m_TempID = FTempID
            myform.Name = FrmName
            If Not ParCol Is Nothing Then
                If ParCol.Contains("FID") Then myform.m_FID = ParCol("FID")
                If ParCol.Contains("ParentID") Then myform.m_ParentID = ParCol("ParentID")
                If ParCol.Contains("BsTemplateDs") Then myform.m_BsTemplateDs = ParCol("BsTemplateDs")
                If ParCol.Contains("BsTransactionDs") Then myform.m_BsTransactionDs = ParCol("BsTransactionDs")
            End If
            ' Assigned even when ParCol is Nothing, so the form may receive Nothing here.
            myform.m_ParCol = ParCol
            ' Run is called before Show or ShowDialog on both paths, so the form is prepared
            ' before it first appears. The modeless path sets MdiParent before Run.
            If ShowDialog = False Then
                myform.MdiParent = Parent
                myform.Run()
                myform.Show()
                Return myform
            Else
                myform.Run()
                myform.ShowDialog()
            End If
        Catch ex As Exception
            BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
            Return Nothing
        End Try

    End Function
    ''' <summary>
    ''' Fills a missing template or transaction set through BaseFunction, but only when ParCol is
    ''' given. With ParCol Nothing, neither set is loaded and the form keeps its own defaults.
    ''' </summary>
    Public Function ShowBaseTabToolStrip(ByVal Parent As Object, ByVal ShowDialog As Boolean, ByVal FrmName As String, ByVal FTempID As Integer, Optional ByVal ParCol As Hashtable = Nothing) As Object
        Try

            Dim myform As New BaseTabToolStrip
            myform.m_TempID = FTempID
            myform.Name = FrmName
            If Not ParCol Is Nothing Then
                If ParCol.Contains("FID") Then myform.m_FID = ParCol("FID")
                If ParCol.Contains("ParentID") Then myform.m_ParentID = ParCol("ParentID")
                ' Caller-supplied sets take precedence, which saves a lookup when ShowEdit has
                ' already cached them in ParCol.
                If ParCol.Contains("BsTemplateDs") Then
                    myform.m_BsTemplateDs = ParCol("BsTemplateDs")
                Else
                    myform.m_BsTemplateDs = BaseFunction.GetBsTemplate(FTempID)
                End If
                If ParCol.Contains("BsTransactionDs") Then
                    myform.m_BsTransactionDs = ParCol("BsTransactionDs")
                Else
                    myform.m_BsTransactionDs = BaseFunction.GetBsTransaction(FTempID)
                End If
            End If
            myform.m_ParCol = ParCol
            If ShowDialog = False Then
                myform.MdiParent = Parent
                myform.Run()
                myform.Show()
                Return myform
            Else
                myform.Run()
                myform.ShowDialog()
            End If
        Catch ex As Exception
            BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Only BsTransactionDs is copied from ParCol. FID and template sets stay in ParCol and are not
    ''' set on the form directly.
    ''' </summary>
    Private Function ShowBaseDGView(ByVal Parent As Object, ByVal ShowDialog As Boolean, ByVal FrmName As String, ByVal FTempID As Integer, Optional ByVal ParCol As Hashtable = Nothing) As Object
        Try
            Dim myForm As New BaseDGView
            myForm.m_TempID = FTempID
            myForm.Name = FrmName
            myForm.m_ParCol = ParCol
            If Not ParCol Is Nothing Then
                If ParCol.Contains("BsTransactionDs") Then
                    myForm.m_BsTransactionDs = ParCol("BsTransactionDs")
                End If
            End If
            If ShowDialog = False Then
                myForm.MdiParent = Parent
                myForm.Run()
                myForm.Show()
                Return myForm
            Else
                myForm.Run()
                myForm.ShowDialog()
            End If
        Catch ex As Exception
            BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Opens a grid view for the template named in SelItemCls of the first template row, not for
    ''' FTempID itself. For example, if template 50 has SelItemCls 51, the grid opens with m_TempID
    ''' 51. ParCol's BsTransactionDs then becomes 51's set, and 50's set moves to
    ''' BsTransactionDsParent.
    ''' </summary>
    Public Function ShowBaseTextTabView(ByVal Parent As Object, ByVal ShowDialog As Boolean, ByVal FrmName As String, ByVal FTempID As Integer, Optional ByVal ParCol As Hashtable = Nothing) As Object
        Try
            Dim TempDs = BaseFunction.GetBsTemplate(FTempID)
            Dim dt As DataTable = TempDs.Tables(0)
            If Not ParCol Is Nothing Then
                If ParCol.Contains("BsTransactionDs") Then
                    ' The original set is moved to BsTransactionDsParent before it is overwritten.
                    ' ShowBaseTextTab later prefers that key, so it gets the outer template's set
                    ' back.
                    ParCol("BsTransactionDsParent") = ParCol("BsTransactionDs")
                    ' When ParCol is Nothing or lacks BsTransactionDs, no swap happens. The grid
                    ' view then receives no transaction set from here.
                    ParCol("BsTransactionDs") = BaseFunction.GetBsTransaction(dt.Rows(0)("SelItemCls"))

                End If
            End If
            ' SelItemCls is converted implicitly to the Integer parameter. An empty template table
            ' throws into the Catch.
            Return ShowBaseDGView(Parent, ShowDialog, FrmName, dt.Rows(0)("SelItemCls"), ParCol)
        Catch ex As Exception
            BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Unlike most helpers, both display paths return the form. FillData runs only when ParCol
    ''' holds FID.
    ''' </summary>
    Public Function ShowBaseTextTab(ByVal Parent As Object, ByVal ShowDialog As Boolean, ByVal FrmName As String, ByVal FTempID As Integer, Optional ByVal ParCol As Hashtable = Nothing) As Object
        Try
            Dim myForm As New BaseTextTab
            myForm.m_TempID = FTempID
            myForm.Name = FrmName

            myForm.m_ParCol = ParCol
            If Not ParCol Is Nothing Then
                If ParCol.Contains("BsTransactionDsParent") Then
                    ' Opened from the list of ShowBaseTextTabView, which keeps this form's own set
                    ' under BsTransactionDsParent and the list's under BsTransactionDs.
                    myForm.m_BsTransactionDs = ParCol("BsTransactionDsParent")
                ElseIf ParCol.Contains("BsTransactionDs") Then
                    myForm.m_BsTransactionDs = ParCol("BsTransactionDs")
                End If
            End If
            If ShowDialog = False Then
                myForm.MdiParent = Parent
                myForm.Run()
                ' FillData runs after Run and before Show, so the record is loaded before the
                ' window first appears. Without FID, the form opens unfilled.
                If Not ParCol Is Nothing Then
                    If ParCol.Contains("FID") Then
                        myForm.FillData(ParCol("FID"))
                    End If
                End If
                myForm.Show()

                Return myForm
            Else
                myForm.Run()

                If Not ParCol Is Nothing Then
                    If ParCol.Contains("FID") Then
                        myForm.FillData(ParCol("FID"))
                    End If
                End If
                myForm.ShowDialog()
                ' The list that opened it reads m_HadUpdateData afterwards (DgViewCtl.Edit).
                Return myForm
            End If
        Catch ex As Exception
            BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Same create, copy, Run, show pattern as the other helpers, for BaseTreeDG. Only
    ''' BsTransactionDs is copied, and the modal path yields Nothing.
    ''' </summary>
    Private Function ShowBaseTreeDG(ByVal Parent As Object, ByVal ShowDialog As Boolean, ByVal FrmName As String, ByVal FTempID As Integer, Optional ByVal ParCol As Hashtable = Nothing) As Object
        Try
            Dim myForm As New BaseTreeDG
            myForm.m_TempID = FTempID
            myForm.Name = FrmName
            myForm.m_ParCol = ParCol
            If Not ParCol Is Nothing Then
                If ParCol.Contains("BsTransactionDs") Then
                    myForm.m_BsTransactionDs = ParCol("BsTransactionDs")
                End If
            End If
            If ShowDialog = False Then
                myForm.MdiParent = Parent
                myForm.Run()
                myForm.Show()
                Return myForm
            Else
                myForm.Run()
                myForm.ShowDialog()
            End If
        Catch ex As Exception
            BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same pattern for BaseTreeDgTab, reached from FType -11 in both dispatchers. The modal path
    ''' yields Nothing.
    ''' </summary>
    Private Function ShowBaseTreeDGTab(ByVal Parent As Object, ByVal ShowDialog As Boolean, ByVal FrmName As String, ByVal FTempID As Integer, Optional ByVal ParCol As Hashtable = Nothing) As Object
        Try
            Dim myForm As New BaseTreeDgTab
            myForm.m_TempID = FTempID
            myForm.Name = FrmName
            myForm.m_ParCol = ParCol
            If Not ParCol Is Nothing Then
                If ParCol.Contains("BsTransactionDs") Then
                    myForm.m_BsTransactionDs = ParCol("BsTransactionDs")
                End If
            End If
            If ShowDialog = False Then
                myForm.MdiParent = Parent
                myForm.Run()
                myForm.Show()
                Return myForm
            Else
                myForm.Run()
                myForm.ShowDialog()
            End If
        Catch ex As Exception
            BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Same pattern for BaseTab, reached from FType -12. The modal path yields Nothing.
    ''' </summary>
    Private Function ShowBaseTab(ByVal Parent As Object, ByVal ShowDialog As Boolean, ByVal FrmName As String, ByVal FTempID As Integer, Optional ByVal ParCol As Hashtable = Nothing) As Object
        Try
            Dim myForm As New BaseTab
            myForm.m_TempID = FTempID
            myForm.Name = FrmName
            myForm.m_ParCol = ParCol
            If Not ParCol Is Nothing Then
                If ParCol.Contains("BsTransactionDs") Then
                    myForm.m_BsTransactionDs = ParCol("BsTransactionDs")
                End If
            End If
            If ShowDialog = False Then
                myForm.MdiParent = Parent
                myForm.Run()
                myForm.Show()
                Return myForm
            Else
                myForm.Run()
                myForm.ShowDialog()
            End If
        Catch ex As Exception
            BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Same pattern for BaseTreeBill, reached from FType -3. The modal path yields Nothing.
    ''' </summary>
    Private Function ShowBaseTreeBill(ByVal Parent As Object, ByVal ShowDialog As Boolean, ByVal FrmName As String, ByVal FTempID As Integer, Optional ByVal ParCol As Hashtable = Nothing) As Object
        Try
            Dim myForm As New BaseTreeBill
            myForm.m_TempID = FTempID
            myForm.Name = FrmName
            myForm.m_ParCol = ParCol
            If Not ParCol Is Nothing Then
                If ParCol.Contains("BsTransactionDs") Then
                    myForm.m_BsTransactionDs = ParCol("BsTransactionDs")
                End If
            End If
            If ShowDialog = False Then
                myForm.MdiParent = Parent
                myForm.Run()
                myForm.Show()
                Return myForm
            Else
                myForm.Run()
                myForm.ShowDialog()
            End If
        Catch ex As Exception
            BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Reached only from the -2 branches with FHBillTypeID -143. By then both dispatchers have put
    ''' BsTransactionDs into ParCol, so ParCol is a table here.
    ''' </summary>
    Private Function ShowBaseDGFilter(ByVal Parent As Object _
                                    , ByVal ShowDialog As Boolean _
                                    , ByVal FrmName As String _
                                    , ByVal FTempID As Integer _
                                    , Optional ByVal ParCol As Hashtable = Nothing) As Object
        Dim MyForm As BaseDG
        Try
            MyForm = New BaseDG
            MyForm.Name = FrmName
            MyForm.m_TempID = FTempID
            MyForm.m_ParCol = ParCol
            ' On the dispatch paths this value is always -143, since the branch condition selected
            ' it.
            MyForm.m_FHBillTypeID = ParCol("BsTransactionDs").tables(0).rows(0).item("FHBillTypeID")
            If Not ParCol Is Nothing Then
                If ParCol.Contains("BsTemplateDs") Then
                    MyForm.m_BsTemplateDs = ParCol("BsTemplateDs")
                End If
                If ParCol.Contains("BsTransactionDs") Then
                    MyForm.m_BsTransactionDs = ParCol("BsTransactionDs")
                End If
            End If
            ' Run is called once, before either display. In the modeless case, MdiParent is set
            ' after Run rather than before it.
            MyForm.Run()
            If ShowDialog = False Then
                MyForm.MdiParent = Parent
                MyForm.Show()
                Return MyForm
            Else
                MyForm.ShowDialog()
            End If
        Catch ex As Exception
            BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' The display mode comes from ParCol("ShowDialog") rather than a parameter. When ParCol is
    ''' Nothing or lacks the key, the form opens modally. No Return is reached, so the result is
    ''' Nothing in every path, the modeless one included.
    ''' </summary>
    Public Function ShowBaseDG(ByVal FrmName As String, ByVal FTempID As Integer, ByVal FID As Integer, Optional ByVal Ds As DataSet = Nothing, Optional ByVal ParCol As Hashtable = Nothing) As Object
        Try
            Dim myform As New BaseDG
            myform.Name = FrmName
            myform.m_TempID = FTempID
            myform.m_FID = FID
            myform.m_ParCol = ParCol
            If Not ParCol Is Nothing Then
                If ParCol.Contains("BsTemplateDs") Then
                    myform.m_BsTemplateDs = ParCol("BsTemplateDs")
                End If
                If ParCol.Contains("BsTransactionDs") Then
                    myform.m_BsTransactionDs = ParCol("BsTransactionDs")
                End If
                If ParCol.Contains("ParentID") Then
                    myform.m_ParentID = ParCol("ParentID")
                End If
                If ParCol.Contains("ParentFNo") Then
                    myform.m_ParentFNo = ParCol("ParentFNo")
                End If
            End If

            ' Ds is assigned after Run, so the setup in Run happens before m_Ds is set. A Nothing
            ' Ds leaves m_Ds as the form set it.
            myform.Run()

            If Not Ds Is Nothing Then
                myform.m_Ds = Ds
            End If
            If Not ParCol Is Nothing AndAlso ParCol.Contains("ShowDialog") Then
                If ParCol("ShowDialog") = True Then
                    myform.ShowDialog()
                Else
                    ' Without a "Parent" key, the modeless form opens as a top-level window
                    ' instead of an MDI child.
                    If ParCol.Contains("Parent") Then
                        myform.MdiParent = ParCol("Parent")
                    End If
                    myform.Show()
                End If
            Else
                myform.ShowDialog()
            End If

        Catch ex As Exception
            BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Function

    ''' <summary>
    ''' Reads the parent ID from the key FParentID, whereas ShowBaseTextDG and ShowBaseDG read
    ''' ParentID. Both display paths return the form.
    ''' </summary>
    Public Function ShowBaseText(ByVal Parent As Object, ByVal ShowDialog As Boolean, ByVal FrmName As String, ByVal FTempID As Integer, Optional ByVal ParCol As Hashtable = Nothing) As Object
        Try
            Dim myform As New BaseText
            myform.m_TempID = FTempID
            myform.Name = FrmName
            myform.m_ParCol = ParCol
            If Not ParCol Is Nothing Then
                If ParCol.Contains("FID") Then myform.m_FID = ParCol("FID")
            End If
            If Not ParCol Is Nothing Then
                If ParCol.Contains("FParentID") Then myform.m_ParentID = ParCol("FParentID")
            End If
            myform.m_ParCol = ParCol
            If ShowDialog = False Then
                myform.MdiParent = Parent
                myform.Run()
                myform.Show()
                Return myform
            Else
                myform.Run()
                myform.ShowDialog()
                Return myform
            End If
        Catch ex As Exception
            BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
            Return Nothing

        End Try
    End Function

    Public Function ShowFilter(ByVal Parent As Object, ByVal ShowDialog As Boolean, ByVal FrmName As String, ByVal FTempID As Integer, Optional ByVal ParCol As Hashtable = Nothing) As Object
        Try
            Dim myform As New Filter
            ' Parent, ShowDialog and FrmName are not read. The filter window is always modal.
            myform.m_TempID = FTempID
            myform.Run()
            myform.ShowDialog()
            ' A Hashtable created here is local, so the filter results reach the caller only when
            ' it passes its own ParCol. Results are written after the modal dialog closes. The
            ' function always returns Nothing, and errors are shown in a message box.
            If ParCol Is Nothing Then ParCol = New Hashtable
            ' The four keys FilterOK, ShowPartData, Filter and Order are overwritten on every
            ' call. Stale values from an earlier filter do not survive.
            ParCol.Item("FilterOK") = myform.m_OK
            ParCol.Item("ShowPartData") = myform.m_ShowpartData
            ParCol.Item("Filter") = myform.m_FilterCol
            ParCol.Item("Order") = myform.m_OrderCol

        Catch ex As Exception
            BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Function

    ''' <summary>
    ''' Opens the edit window for record FID. No right is checked. Errors are shown in a message
    ''' box and Nothing is returned.
    ''' </summary>
    Public Function ShowEdit(ByVal FrmName As String, ByVal FTempID As Integer, ByVal FID As Integer, Optional ByVal ParCol As Hashtable = Nothing) As Object
        Try
            ' A new table gets an explicit Parent of Nothing. Later ParCol("Parent") reads pass
            ' Nothing, and modeless forms open without an MDI parent.
            If ParCol Is Nothing Then
                ParCol = New Hashtable
                ParCol.Item("Parent") = Nothing
            End If
            Dim TempDs As DataSet
            ' Loaded sets are cached into ParCol, so the helpers called below reuse them instead
            ' of fetching again.
            If ParCol.Contains("BsTemplateDs") = False Then
                TempDs = BaseFunction.GetBsTemplate(FTempID)
                ParCol("BsTemplateDs") = TempDs
            Else
                TempDs = ParCol("BsTemplateDs")
            End If
            Dim TranDs As DataSet
            If ParCol.Contains("BsTransactionDs") = False Then
                TranDs = BaseFunction.GetBsTransaction(FTempID)
                ParCol("BsTransactionDs") = TranDs
            Else
                TranDs = ParCol("BsTransactionDs")
            End If
            ' Converted implicitly from the first transaction row. An empty table throws into the
            ' Catch.
            Dim FType As Integer = TranDs.Tables(0).Rows(0).Item("FType")
            ' A name is generated only when FrmName is empty. For example, FType -4 with FTempID
            ' 30 yields "BaseTextDg30". FType -3 gets no generated name and keeps the empty
            ' string.
            If FrmName = "" Then
                'when FType=-2,-6,-4 will return a dataset contain one Rows,i.e the formname have been checked when select item .so select formname directly
                If FType = -2 Then
                    FrmName = "BaseEdit" & FTempID
                ElseIf FType = -4 Then
                    FrmName = "BaseTextDg" & FTempID
                ElseIf FType = -6 Then
                    FrmName = "BaseTextDg" & FTempID
                ElseIf FType = -1 Then
                    ' Or evaluates both comparisons. FHBillTypeID -140 or 0 gives a BaseEdit name,
                    ' -141 a BaseTextDg name, and any other value a BaseEdit name.
                    If TranDs.Tables(0).Rows(0).Item("FHBillTypeID") = -140 _
                    Or TranDs.Tables(0).Rows(0).Item("FHBillTypeID") = 0 Then
                        FrmName = "BaseEdit" & FTempID
                    ElseIf TranDs.Tables(0).Rows(0).Item("FHBillTypeID") = -141 Then
                        FrmName = "BaseTextDg" & FTempID
                    Else
                        FrmName = "BaseEdit" & FTempID
                    End If
                End If
            End If

            If ParCol Is Nothing Then ParCol = New Hashtable
            Dim ShowDialog As Boolean
            ' Modal is the default. ShowBaseDG ignores this local value and reads the same ParCol
            ' key itself.
            If ParCol.Contains("ShowDialog") Then
                ShowDialog = ParCol("ShowDialog")
            Else
                ShowDialog = True
            End If
            ' FType -2 opens BaseDG for record FID. FType -4 and -3 open BaseTextDG. FType -6
            ' opens BaseText. FType -1 splits further on FHBillTypeID.
            If FType = -2 Then
                'dg form
                Return ShowBaseDG(FrmName, FTempID, FID, Nothing, ParCol)

            ElseIf FType = -4 Or FType = -3 Then
                'bill form
                If ParCol Is Nothing Then ParCol = New Hashtable
                ' Keys already in ParCol win over the arguments, so a caller-supplied FID
                ' overrides the FID parameter for the opened form.
                If ParCol.Contains("FID") = False Then ParCol("FID") = FID
                If ParCol.Contains("BsTemplateDs") = False Then ParCol("BsTemplateDs") = TempDs
                If ParCol.Contains("BsTransactionDs") = False Then ParCol("BsTransactionDs") = TranDs
                ' The parent comes from ParCol. When ShowEdit created the table, it is Nothing.
                Return ShowBaseTextDG(ParCol("Parent"), ShowDialog, FrmName, FTempID, ParCol)
            ElseIf FType = -6 Then
                'from base text
                If ParCol Is Nothing Then ParCol = New Hashtable
                If ParCol.Contains("FID") = False Then ParCol("FID") = FID
                If ParCol.Contains("BsTemplateDs") = False Then ParCol("BsTemplateDs") = TempDs
                If ParCol.Contains("BsTransactionDs") = False Then ParCol("BsTransactionDs") = TranDs
                Return ShowBaseText(ParCol("Parent"), ShowDialog, FrmName, FTempID, ParCol)
            ElseIf FType = -1 Then

                If ParCol Is Nothing Then ParCol = New Hashtable
                If ParCol.Contains("FID") = False Then ParCol("FID") = FID
                If ParCol.Contains("BsTemplateDs") = False Then ParCol("BsTemplateDs") = TempDs
                If ParCol.Contains("BsTransactionDs") = False Then ParCol("BsTransactionDs") = TranDs
                ' FHBillTypeID -140 or 0 opens BaseDG, -141 opens BaseText, and any other value
                ' opens the tab toolstrip window. These are the same three cases used for the name
                ' above.
                If TranDs.Tables(0).Rows(0).Item("FHBillTypeID") = -140 _
                  Or TranDs.Tables(0).Rows(0).Item("FHBillTypeID") = 0 Then
                    ' With an empty incoming FrmName, this form is named "BaseEdit" followed by
                    ' FTempID. Display mode again comes from ParCol("ShowDialog").
                    Return ShowBaseDG(FrmName, FTempID, FID, Nothing, ParCol)
                ElseIf TranDs.Tables(0).Rows(0).Item("FHBillTypeID") = -141 Then
                    Return ShowBaseText(ParCol("Parent"), ShowDialog, FrmName, FTempID, ParCol)
                Else
                    ' The toolstrip helper would load missing sets, but both are already in ParCol
                    ' by this point.
                    Return ShowBaseTabToolStrip(ParCol("Parent"), ShowDialog, FrmName, FTempID, ParCol)
                End If
            Else
                ' Any other FType, such as -5 or -10, returns Nothing without a message.
                Return Nothing
            End If
        Catch ex As Exception
            BaseFunction.ShowMsgBox(ex.ToString, MsgBoxStyle.Critical)
            Return Nothing
        End Try
    End Function

    Public Function ShowEdit(ByVal FTempID As Integer, ByVal FID As Integer, Optional ByVal ParCol As Hashtable = Nothing) As Object
        ' Passes an empty name so the longer overload derives the form name from FType.
        Return ShowEdit("", FTempID, FID, ParCol)
    End Function
End Class
