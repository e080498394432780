''' <summary>
''' Plays a call recording of the list 1086 (QueryTrans, button BoFangLuYin): the file m_Filename (FHFileName)
''' kept by the voice server m_Host (FHHost). A full path or an address is played as it stands, any other name
''' from the server's share.
''' </summary>
Public Class PlayVoi
    Inherits Form

    Public m_Filename As String = ""
    Public m_Host As String = ""
    Private ReadOnly lblFile As New Label With {.Left = 12, .Top = 12, .Width = 360, .Height = 36}
    Private ReadOnly lblState As New Label With {.Left = 12, .Top = 52, .Width = 360, .Height = 36}
    Private WithEvents btnPlay As New Button With {.Text = "播放", .Left = 12, .Top = 96, .Width = 80}
    Private WithEvents btnStop As New Button With {.Text = "停止", .Left = 100, .Top = 96, .Width = 80}
    Private m_Player As Media.SoundPlayer

    Public Sub New()
        Text = "播放录音"
        ClientSize = New Size(384, 132)
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        Controls.AddRange(New Control() {lblFile, lblState, btnPlay, btnStop})
    End Sub

    Private Function FileLocation() As String
        If m_Host.Trim = "" OrElse m_Filename.Contains(":") OrElse m_Filename.StartsWith("\") OrElse m_Filename.StartsWith("/") Then Return m_Filename
        Return "\\" & m_Host.Trim & "\" & m_Filename.TrimStart("\"c)
    End Function

    Private Sub PlayVoi_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shown, btnPlay.Click
        lblFile.Text = FileLocation()
        If m_Player IsNot Nothing Then m_Player.Stop()
        Dim player As New Media.SoundPlayer(FileLocation())
        m_Player = player
        lblState.Text = "正在播放"
        ' Played off the window's thread: a file or sound device that cannot be had is shown here
        ' instead of ending the program.
        Threading.ThreadPool.QueueUserWorkItem(Sub()
                                                   Dim state As String = "播放结束"
                                                   Try
                                                       player.PlaySync()
                                                   Catch ex As Exception
                                                       state = ex.Message
                                                   End Try
                                                   Try
                                                       BeginInvoke(Sub() lblState.Text = state)
                                                   Catch ex As Exception
                                                   End Try
                                               End Sub)
    End Sub

    Private Sub btnStop_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnStop.Click, Me.FormClosed
        If m_Player IsNot Nothing Then m_Player.Stop()
        lblState.Text = "已停止"
    End Sub
End Class
