' Part of a GroupBox subclass that declares the handler signatures for its header-control events
' and works out a keyboard tab order for the editable header fields. SetTabCol reads the layout
' entries in m_Headcol and keeps the visible, editable, writable fields of the listed control
' types. It groups those fields into 28-pixel rows by their top position and numbers them row by
' row, left to right. The result goes into m_TabIndexCol. GetTabIndex then looks a field up there
' by MapName, so SetTabCol must run first.
Imports Pelbenor.PingTai.BaseFunction
Imports Pelbenor.PingTai.PelbeNorEnum
Imports System.Windows.Forms
Imports Pelbenor.PingTai.DormeZo
Imports Pelbenor.PingTai.PelbeNorDataView

Partial Public Class CSGroupBox
    Inherits System.Windows.Forms.GroupBox
#Region "属性"
#End Region

#Region "事件"
    ''' <summary>
    ''' Every handler type below takes a ByRef Boolean bCancel, so a value a handler assigns is
    ''' visible to the code that invoked it once the call returns.
    ''' </summary>
    Public Delegate Sub AEvCMenuItemClickedEventHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean)
    Public Delegate Sub AEvHeadButtonClickEventHandler(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)
    Public Delegate Sub AEvHeadCheckBoxClickEventHandler(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)
    Public Delegate Sub AEvHeadCheckedChangeEventHandler(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)
    Public Delegate Sub AEvHeadComboboxClickEventHandler(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)
    Public Delegate Sub AEvHeadComboboxKeyDownEventHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs, ByRef bCancel As Boolean)
    Public Delegate Sub AEvHeadComboboxLeaveEventHandler(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)
    Public Delegate Sub AEvHeadComboboxSelectedIndexChangedEventHandler(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)
    Public Delegate Sub AEvHeadDateTimePickGotFocusEventHandler(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)
    Public Delegate Sub AEvHeadDateTimePickKeyDownEventHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs, ByRef bCancel As Boolean)
    Public Delegate Sub AEvHeadDateTimePickLeaveEventHandler(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)
    Public Delegate Sub AEvHeadDateTimePickValueChangedEventHandler(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)
    Public Delegate Sub AEvHeadLabelClickEventHandler(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)
    Public Delegate Sub AEvHeadPictureBoxClickEventHandler(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)
    Public Delegate Sub AEvHeadPictureBoxDbClickEventHandler(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)
    Public Delegate Sub AEvHeadTeaxtboxkeypressEventHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs, ByRef bCancel As Boolean)
    Public Delegate Sub AEvHeadTextChangedEventHandler(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)
    Public Delegate Sub AEvHeadTextEnterEventHandler(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)
    ''' <summary>
    ''' Unlike the others, this handler gets a Hashtable ByRef rather than event args, so a handler
    ''' may change its entries or replace it entirely.
    ''' </summary>
    Public Delegate Sub AEvHeadTextSelectItemBeforeEventHandler(ByVal Sender As Object, ByRef Ht As Hashtable, ByRef bCancel As Boolean)
    Public Delegate Sub AEvHeadTextboxKeyDownEventHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs, ByRef bCancel As Boolean)
    Public Delegate Sub AEvHeadTextboxLeaveEndEventHandler(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)
    Public Delegate Sub AEvHeadTextboxLeaveEventHandler(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)
    Public Delegate Sub AEvheadTextboxClickEventHandler(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)
    Public Delegate Sub AEvheadTextboxDoubleClickEventHandler(ByVal sender As Object, ByVal e As System.EventArgs, ByRef bCancel As Boolean)
#End Region

#Region "方法(私有方法)"

    '确定字段的Tabindex注意：没有加上单据分类的TabIndex，只是为了在选名时计算提供方便
    Private Sub SetTabCol()
        Try
            Dim ArrSortCol As Collection
            Dim ht As Hashtable
            Dim i As Integer, j As Integer, k As Integer
            Dim t As Integer = 0
            Dim tempT As Integer
            Dim HeadRows As Integer = 0
            Dim IndexRowTop As Integer, IndexRowBottom As Integer
            Dim TabIndex As Integer
            ' The field is reset at the start, so if an exception occurs before the final
            ' assignment it is left as an empty collection.
            m_TabIndexCol = New Collection
            ArrSortCol = New Collection
            Dim TemptabIndexCol As New Collection

            '获取数据头所有可见，并可编辑的控件，放入集合
            For i = 1 To m_Headcol.Count
                ' A field qualifies only when FVisibleEdit is 1, both CtlLeft and CtlTop are
                ' positive, ColType is one of the seven listed types, and FReadOnly is 0.
                If m_Headcol(i)("FVisibleEdit") = 1 Then
                    If CType(m_Headcol(i)("CtlLeft") > 0 And m_Headcol(i)("CtlTop") > 0, Boolean) Then
                        If m_Headcol(i)("ColType") = PelbeNorEnum.ColumnType.FTextBox OrElse m_Headcol(i)("ColType") = PelbeNorEnum.ColumnType.FCombobox OrElse _
         m_Headcol(i)("ColType") = PelbeNorEnum.ColumnType.FTextAppData OrElse m_Headcol(i)("ColType") = PelbeNorEnum.ColumnType.FDateTimePick OrElse _
         m_Headcol(i)("ColType") = PelbeNorEnum.ColumnType.FCheckBox OrElse m_Headcol(i)("ColType") = PelbeNorEnum.ColumnType.FLabelText OrElse _
         m_Headcol(i)("ColType") = PelbeNorEnum.ColumnType.FPictureBox Then
                            If m_Headcol(i)("FReadOnly") = 0 Then
                                ht = New Hashtable
                                ' Name holds the MapName, which is the key GetTabIndex searches
                                ' on.
                                ht.Item("Name") = m_Headcol(i)("MapName")
                                ht.Item("Top") = m_Headcol(i)("CtlTop")
                                ht.Item("Left") = m_Headcol(i)("CtlLeft")
                                ht.Item("TabIndex") = 0
                                ht.Item("Rows") = 0
                                ArrSortCol.Add(ht)
                            End If
                        End If
                    End If
                End If
            Next


            ' Each pass covers one 28-pixel band, where Top is at least i*28 and below (i+1)*28.
            ' Passes run upward from 0, so the temporary list ends up grouped by ascending row and
            ' keeps the m_Headcol order within a row. A control whose Top is beyond the last band
            ' is never added.
            For i = 0 To CInt((Me.Height / 28)) + 1 '防止行数不对
                '同一行中的Tabindex值
                t = 0
                IndexRowTop = i * 28
                IndexRowBottom = (i + 1) * 28
                '循环操作一行
                For j = 1 To ArrSortCol.Count
                    ht = ArrSortCol(j)
                    If ht.Item("Top") >= IndexRowTop And ht.Item("Top") < IndexRowBottom Then
                        If HeadRows < i Then
                            HeadRows = i
                        End If
                        ' Rows is written into the shared ArrSortCol entry before the Hashtable is
                        ' cloned, so the copy carries the row number.
                        ht.Item("Rows") = i
                        TemptabIndexCol.Add(ht.Clone)
                    End If

                Next


            Next

            ' k is the 1-based position of the first entry of the current row. This relies on the
            ' grouping built above, where every entry of row i comes before the entries of later
            ' rows.
            k = 1
            For i = 0 To HeadRows '从第 0行开始
                '同一行中的Tabindex值
                t = 0
                For j = k To TemptabIndexCol.Count
                    ht = TemptabIndexCol(j)
                    If ht.Item("Rows") = i Then
                        ' The counter is not reset per row, so numbering continues across rows.
                        ' For example, two fields in row 0 get 1 and 2, and the first field in row
                        ' 1 gets 3.
                        TabIndex = TabIndex + 1
                        ht("TabIndex") = TabIndex
                        t = t + 1
                        If t = 1 Then '本行中为 第 1个
                            ht("TabIndex") = TabIndex

                        Else '不是第一个控件
                            ht("TabIndex") = TabIndex
                            ' This is an insertion step. Each earlier entry in the row that lies
                            ' further right moves up by one, and the new entry moves down by one.
                            ' With Lefts 300, 100, 200 in list order, the first gets 1, then 100
                            ' gets 2 and drops to 1 while 300 rises to 2. Then 200 gets 3 and
                            ' drops to 2 while 300 rises to 3. Equal Lefts keep their list order.
                            For tempT = k To j - 1
                                If TemptabIndexCol(tempT)("Left") > ht("Left") Then
                                    TemptabIndexCol(tempT)("TabIndex") = TemptabIndexCol(tempT)("TabIndex") + 1
                                    ht("TabIndex") = ht("TabIndex") - 1
                                End If
                            Next
                        End If
                    Else
                        ' The first entry of a later row ends this row and becomes the start for
                        ' the next one. An empty band exits here immediately without moving k.
                        k = j
                        Exit For
                    End If
                Next
            Next
            m_TabIndexCol = TemptabIndexCol
        Catch ex As Exception
            ' Any error is only reported in a message box. Callers receive no indication that the
            ' tab order was not built.
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    Private Function GetTabIndex(ByVal MapName As String, ByVal Index As Integer) As Integer
        Try
            Dim i As Integer
            ' This is a linear search by name. If no entry matches, the function ends without a
            ' Return and gives the Integer default of 0. The Index argument is returned only when
            ' the search throws.
            For i = 1 To m_TabIndexCol.Count
                If m_TabIndexCol(i)("Name") = MapName Then
                    Return m_TabIndexCol(i)("TabIndex")
                End If
            Next

        Catch ex As Exception
            Return Index
        End Try
    End Function
#End Region

End Class
