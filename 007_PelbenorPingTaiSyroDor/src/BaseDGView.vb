' A form that hosts the DgView control, passes its ID, parameter table and dataset properties
' through to it, and relays its title, toolbar clicks, key presses and closing. For sizable tool
' windows it restores the size from FormSeting.ini on load and pins the form to the bottom-right
' of the primary screen. On close it writes the size back under a key built from the form name,
' m_ToolWindowSaveInitSettingKey and m_TempID. Callers set the properties and then call Run.
Imports Pelbenor.PingTai.PelbeNorPublicEnum

Public Class BaseDGView

    ''' <summary>
    ''' This is the middle part of the ini key. For example, name "F", key "K" and ID 3 give "FK3",
    ''' so forms with the same name can store separate sizes.
    ''' </summary>
    Public m_ToolWindowSaveInitSettingKey As String
    Public m_Section As String = "ToolWindow"

    ''' <summary>
    ''' These properties read and write straight through to DgView, so the form keeps no copy of its
    ''' own.
    ''' </summary>
    Public Property m_TempID() As Integer
        Get
            Return Me.DgView.m_TempID
        End Get
        Set(ByVal value As Integer)
            Me.DgView.m_TempID = value
        End Set
    End Property

    Public Property m_ParCol() As System.Collections.Hashtable
        Get
            Return Me.DgView.m_ParCol
        End Get
        Set(ByVal value As System.Collections.Hashtable)
            Me.DgView.m_ParCol = value
        End Set
    End Property

    Public Property m_BsTransactionDs() As DataSet
        Get
            Return Me.DgView.m_BsTransactionDs
        End Get
        Set(ByVal value As DataSet)
            Me.DgView.m_BsTransactionDs = value
        End Set
    End Property

    Public Sub Run()
        ' Turning on KeyPreview lets BaseForm_KeyDown see keys before the focused child control
        ' does, which the Escape handling needs.
        KeyPreview = True
        DgView.Run()
    End Sub

    Private Sub DgView_AEVSetFormText(ByVal FText As String) Handles DgView.AEVSetFormText
        Me.Text = FText
    End Sub

    Private Sub DgView_AEVTsItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs, ByRef bCancel As Boolean) Handles DgView.AEVTsItemClicked
        If e.ClickedItem.Name = "Exits" Then
            ' Setting bCancel to True passes back to DgView, by reference, that the click was
            ' handled here.
            bCancel = True : Me.Close()
        End If
    End Sub

    Private Sub BaseDGView_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Try
            DgView.SaveColWidth()

            If Me.FormBorderStyle = Windows.Forms.FormBorderStyle.SizableToolWindow Then
                ' Writes the size as "Width,Height,Left,Top", for example "400,200,880,568". Load
                ' reads only the first two values.
                Dim WinSizeAndLocation As String = Width & "," & Height & "," & Left & "," & Top

                SaveSettingIniFile(System.Windows.Forms.Application.StartupPath & "\FormSeting.ini", m_Section, Me.Name & m_ToolWindowSaveInitSettingKey & m_TempID.ToString, WinSizeAndLocation)
            End If
            DgView.FormClosed(sender, e)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub BaseForm_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Escape closes the form only while the toolbar is hidden. The key is still forwarded to
        ' DgView either way.
        If Not (DgView.TS.Visible) And e.KeyCode = Keys.Escape Then
            Me.Close()
        End If
        DgView.FormKeyDown(sender, e)
    End Sub

    Private Sub BaseDGView_Load(sender As System.Object, e As System.EventArgs) Handles Me.Load
        Try
            If Me.FormBorderStyle = Windows.Forms.FormBorderStyle.SizableToolWindow Then

                Dim mString As String = GetIniFileInfo(System.Windows.Forms.Application.StartupPath & "\FormSeting.ini", m_Section, Me.Name & m_ToolWindowSaveInitSettingKey & m_TempID.ToString).Trim()
                If mString <> "" Then
                    Dim TmpArray() As String
                    TmpArray = mString.Split(","c)
                    If TmpArray.Length >= 4 Then
                        ' Values at or below the minimums are ignored. For example, "40,300"
                        ' leaves the width unchanged and sets the height to 300.
                        If Val(TmpArray(0)) > 50 Then Me.Width = Val(TmpArray(0))
                        If Val(TmpArray(1)) > 30 Then Me.Height = Val(TmpArray(1))
                    End If
                Else
                    Me.Width = 350
                    Me.Height = 180
                End If
                ' These checks place the form against the bottom-right of the primary screen
                ' whenever it fits.
                If SystemInformation.PrimaryMonitorSize.Width - Me.Width > 0 Then
                    Me.Left = SystemInformation.PrimaryMonitorSize.Width - Me.Width
                End If
                If SystemInformation.PrimaryMonitorSize.Height - Me.Height > 0 Then
                    Me.Top = SystemInformation.PrimaryMonitorSize.Height - Me.Height
                End If
            End If
        Catch ex As Exception
        End Try

    End Sub
End Class
