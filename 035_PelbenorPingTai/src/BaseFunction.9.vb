' Builds one text string from the "Filter" collection of a hashtable by joining the
' "#StrFilter2323dd34323" value of each item.
Imports Pelbenor.PingTai.PelbeNorPublicEnum
Imports Pelbenor.PingTai.CalsaVanPublicFormItem
Imports Pelbenor.PingTai.DatabaseAccess

Partial Public Class BaseFunction

    ''' <summary>
    ''' 创建保存为Filter.txt的过滤文件存储条件字串
    ''' </summary>
    ''' <param name="Ht">存储过滤条件的数数组,第一个成员为Filter,其余的成员为条件字符串</param>
    ''' <returns>保存为Filter.txt的过滤文件存储条件字串</returns>
    ''' <remarks>
    ''' 创建时间:2007/9/26
    ''' </remarks>
    Private Shared Function CreateFilterStr(ByVal Ht As Hashtable) As String
        Try
            If Ht Is Nothing Then
                Return ""
            End If

            Dim TmeCol As Collection
            Dim Tme1 As String = ""
            ' A null table, a missing "Filter" key or an empty collection all return an empty
            ' string.
            If Ht.Contains("Filter") Then
                TmeCol = Ht("Filter")
            Else
                Return ""
            End If
            If TmeCol.Count = 0 Then
                Return ""
            End If
            For ii As Integer = 1 To TmeCol.Count
                ' The collection starts at index 1. Every eighth item goes on a new line and every
                ' other item gets a leading space, so the result starts with a space. For example,
                ' items a1 to a9 give " a1 … a7", then CRLF, then "a8 a9".
                If ii Mod 8 = 0 Then
                    Tme1 = Tme1 & vbCrLf & TmeCol(ii)("#StrFilter2323dd34323")
                Else
                    Tme1 = Tme1 & " " & TmeCol(ii)("#StrFilter2323dd34323")
                End If
            Next
            Return Tme1
        Catch ex As Exception
            ' After the message box, the function returns Nothing rather than "".
            ShowMsgBox(ex.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Function

End Class
