Imports System.Media
Imports Pelbenor.PingTai.BaseFunction

''' <summary>
''' Shared helpers of the stock and cashier modules (001, 003, 017 call them unqualified through
''' Imports Pelbenor.PingTai.PubFunction): stock prices, the branch check of a store before a
''' transfer is audited, rounding of points and the scan station's alarm sound.
''' </summary>
Public Class PubFunction

    ''' <summary>
    ''' Average stock price of a clothing item in a store (fzstoreqty amount over quantity), of
    ''' one colour when FColorID is given; 0 when the store holds none.
    ''' </summary>
    Public Shared Function GetItemStorePriceFuZhuang(ByVal FItemID As Integer, ByVal FStID As Integer, Optional ByVal FColorID As Integer = 0) As Double
        Dim Dt As DataTable = GetDataTableParam("select isnull(sum(FQty),0) FQty, isnull(sum(FAmount),0) FAmount from fzstoreqty where FID=@FID and FStID=@FStID and (@FColorID=0 or FColorID=@FColorID)",
                                                "@FID", FItemID, "@FStID", FStID, "@FColorID", FColorID)
        Return StorePrice(Dt)
    End Function

    ''' <summary>Average stock price of an item in a store from ststoreqty; 0 when the store holds none.</summary>
    Public Shared Function GetItemStorePrice(ByVal FItemID As Integer, ByVal FStID As Integer) As Double
        Return StorePrice(GetDataTableParam("select isnull(sum(FQty),0) FQty, isnull(sum(FAmount),0) FAmount from ststoreqty where FID=@FID and FStID=@FStID", "@FID", FItemID, "@FStID", FStID))
    End Function

    Private Shared Function StorePrice(ByVal Dt As DataTable) As Double
        Dim Qty As Double = Val(Dt.Rows(0)("FQty").ToString)
        If Qty = 0 Then Return 0
        Return Val(Dt.Rows(0)("FAmount").ToString) / Qty
    End Function

    ''' <summary>
    ''' A transfer's stock is moved by the branch that keeps the store: the sending store's branch
    ''' audits the dispatch, the receiving store's branch the receipt. False (with a message) when
    ''' the store is not one of the user's branch (BsStore.FHBuMenID within PelbeNorBranch of g_BranchID).
    ''' </summary>
    Public Shared Function CheckStoreForCheck(ByVal FStID As Integer) As Boolean
        If GetDataTableParam("select FID from BsStore where FID=@FID and FHBuMenID in (select FHBarnchID from PelbeNorBranch where FHPBranchID=@Branch)",
                             "@FID", FStID, "@Branch", g_BranchID).Rows.Count > 0 Then Return True
        ShowMsgBox("不是本店的仓库，不能审核", MsgBoxStyle.OkOnly)
        Return False
    End Function

    ''' <summary>Rounds down to n decimals (no rounding up of 5 and above): points are only earned whole.</summary>
    Public Shared Function RoundNo45(ByVal d As Double, ByVal n As Integer) As Double
        Dim p As Double = Math.Pow(10, n)
        Return Math.Truncate(d * p) / p
    End Function

    ''' <summary>
    ''' Plays a .wav file to its end. A missing file or a sound device that cannot be opened (as
    ''' under Mono without one) only makes it return False, so a scan goes on.
    ''' </summary>
    Public Shared Function PlaySound(ByVal FileName As String) As Boolean
        Try
            Using Player As New SoundPlayer(FileName)
                Player.PlaySync()
            End Using
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
End Class
