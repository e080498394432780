' Wraps a native payment library through Declare calls and exposes three entry points:
' initialization, release, and one payment method. Callers run init_webpay first, then
' OnewayPayment_char for each payment, then Release_webpay_Ex last. The payment method flattens
' fixed order, goods and feedback records into pipe-delimited strings and passes them to the
' library. The shared m_TotalAmount field decides whether a card-in step and a combined payment
' run, or a direct PayCash_char call. Exceptions raised in managed code are shown in a message box
' and become -1 or an empty string.
Imports Microsoft.VisualBasic
Imports System.Runtime.InteropServices

Public Class GuangDongHuiKa

    Public m_Ds As DataSet
    ''' <summary>
    ''' Read by OnewayPayment_char to pick the payment branch, and passed ByRef as the Amount of
    ''' CardInOut, so the native call can rewrite it.
    ''' </summary>
    <VBFixedString(12)> Public m_TotalAmount As String

#Region "DLL方式调用银联的动态库"
    '联机部分
    '初始化数据
    '        //作用：初始化相关的全局数据（必须首先调用的函数）
    '        //输入参数：TRANS_ENV（类型）：外部全局数据设置
    '        //输出参数：返回调用成功与失败，目前没有具体错误码
    '        //      0：成功
    '        //      <0： 失败
    Private Declare Function init_webpay Lib "PaymentDll.dll" (ByVal TRANS_ENV_Par As TRANS_ENV) As Integer
    '释放资源
    '        //作用：释放初始化相关的全局数据（在没有调用init_webpad函数，或该函数调用中出错退出时，
    '        //              不能调用此函数）
    '        //返回：0：成功
    '        //      <0： 失败
    Private Declare Function Release_webpay Lib "PaymentDll.dll" () As Integer
    ''' <summary>
    ''' Overloads the private Declare of the same name; the call below binds to the native function
    ''' because it passes a TRANS_ENV argument. It returns the native code (0 success, negative
    ''' failure), or -1 when the call throws, for example when the DLL cannot be loaded. A native -1
    ''' and a caught exception therefore return the same value, and only the message box tells them
    ''' apart.
    ''' </summary>
    Public Function init_webpay() As Integer
        Try
            Dim TRANS_ENV_Par As TRANS_ENV
            ' Only the two version strings are filled; the three Object handle fields stay Nothing
            ' when the structure goes to the library.
            With TRANS_ENV_Par
                .soft_version = "2.0"
                .hard_version = "2.5"
            End With
            Dim hr As Integer = init_webpay(TRANS_ENV_Par)
            Return hr
        Catch ex As Exception
            MsgBox(ex.ToString)
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Keeps no record of whether init_webpay succeeded, so the caller must make sure the release
    ''' precondition holds before calling it.
    ''' </summary>
    Public Function Release_webpay_Ex() As Integer
        Try
            ' A native result goes back unchanged; -1 is also returned when the call throws.
            Dim rl_webpay As Integer = Release_webpay()
            Return rl_webpay
        Catch ex As Exception
            MsgBox(ex.ToString)
            Return -1
        End Try
    End Function


    Private Declare Function GetPayError Lib "PaymentDll.dll" (<MarshalAs(UnmanagedType.AnsiBStr)> ByRef unionpay_code As String, <MarshalAs(UnmanagedType.AnsiBStr)> ByRef server_code As String, <MarshalAs(UnmanagedType.AnsiBStr)> ByRef errmsg As String) As Integer
    Private Declare Function TerminalVerify Lib "PaymentDll.dll" (ByRef HKInstNo As String, ByRef HKMerchNo As String, ByRef HKTermNo As String, ByRef HKCleintAuthCode As String, ByRef UserName As String, ByRef Password As String) As Integer
    Private Declare Function CardInOut Lib "PaymentDll.dll" (ByRef HKInstNo As String, ByRef HKMerchNo As String, ByRef HKTermNo As String, ByRef CardInOutType As String, ByRef Amount As String, ByRef CardBin As String) As Integer
    '发起支付
    'String PayCash_char(..),发起银联支付(用于通过划卡方式获取信息后支付)
    '        //作用：在收银结束后，发起银联支付，获取支付交易结果
    '        //输入参数：
    '        //          HKInstNo：银行的行号
    '        //          HKMerchNo：商户编号     
    '        //          HKTermNo：终端编号
    '        //          OrderPrice：订单金额   
    '        //          Currency：货币单位     
    '        //          orderinfo：定单信息   
    '        //          GOODS：商品信息     
    '        //输出参数：
    '        //          bck_info_char 返回支付反馈的信息(返回char *字符串)，（可以为空，表示不处理）
    '        //          说明：
    '        //                      此函数与PayCash，bck_info_str_char与bck_info_str的关系是：
    '        //                      PayCash是该函数在C中使用，bck_info_str_char是该函数bck_info_str类型参数，
    '        //                      bck_info_str是该函数返回值，bck_info_str_char的类型是String*64
    Private Declare Function PayCash_char Lib "PaymentDll.dll" (ByRef HKInstNo As String, ByRef HKMerchNo As String, ByRef HKTermNo As String, ByRef OrderPrice As String, ByRef Currency As String, ByRef orderinfo As String, ByRef GOODS As String, <MarshalAs(UnmanagedType.AnsiBStr)> ByRef bck_info_char As String) As String

    'String OnewayPayment_char(....),一次发起多种支付(用于通过划卡或扫码条方式获取信息后一起支付的情况)
    '        //作用：在收银结束后，发起银联支付与和其他支付组合的支付，获取支付交易结果
    '        //注意：不能单独用于金额为0的银联支付，
    '        //输入参数：
    '        //          HKInstNo：银行的行号
    '        //          HKMerchNo：商户编号     
    '        //          HKTermNo：终端编号
    '        //          OrderPrice：订单金额   
    '        //          Currency：货币单位     
    '        //          orderinfo：定单信息   
    '        //          GOODS：商品信息     
    '        //输出参数：
    '        //          bck_info_char 返回支付反馈的信息(返回char *字符串)，（为空，表示不处理）
    '        //          说明：
    '        //                      此函数与OnewayPayment，bck_info_str_char与bck_info_str的关系是：
    '        //                      OnewayPayment是该函数在C中使用，bck_info_str_char是该函数bck_info_str类型参数，
    '        //                      bck_info_str是该函数返回值，bck_info_str_char的类型是String*64
    Private Declare Function OnewayPayment_char Lib "PaymentDll.dll" (ByRef HKInstNo As String, ByRef HKMerchNo As String, ByRef HKTermNo As String, ByRef OrderPrice As String, ByRef Currency As String, ByRef orderinfo As String, ByRef GOODS As String, <MarshalAs(UnmanagedType.AnsiBStr)> ByRef bck_info_char As String) As String

    '支付确认
    'int PaymentConfirm(....)，用于支付完成后的信息打印
    Private Declare Function PaymentConfirm Lib "PaymentDll.dll" (ByRef HKInstNo As String, ByRef HKMerchNo As String, ByRef HKTermNo As String, ByRef HKOrderNo As String, ByRef OrderPrice As String, ByVal PrintRep As Integer) As Integer

#Region "Structure Info"
    ''' <summary>
    ''' Passed by value to the native init_webpay; the declared string lengths are 32 each.
    ''' </summary>
    Private Structure TRANS_ENV

        <VBFixedString(32)> Public soft_version As String
        <VBFixedString(32)> Public hard_version As String
        Public HWND As Object
        Public hMsg_Lable As Object
        Public hM_Windown As Object

        Public Sub Initialize()
            soft_version = ""
            hard_version = ""
        End Sub

    End Structure
    ''' <summary>
    ''' Its fields are joined in declaration order into the goods string built in
    ''' OnewayPayment_char.
    ''' </summary>
    Private Structure GOODS_INFO

        <VBFixedString(32)> Public OutGoodsID As String
        <VBFixedString(128)> Public GoodsName As String
        <VBFixedString(14)> Public Price As String
        <VBFixedString(8)> Public Num As String
        <VBFixedString(14)> Public GoodsPrice As String
        <VBFixedString(14)> Public DisCountPrice As String
        <VBFixedString(14)> Public MemberPrice As String
        <VBFixedString(128)> Public Remark As String
        Public Sub Initialize()
            OutGoodsID = "825206035"
            GoodsName = ""
            Price = ""
            Num = ""
            GoodsPrice = ""
            DisCountPrice = ""
            MemberPrice = ""
            Remark = ""
        End Sub
    End Structure

    ''' <summary>
    ''' Initialize clears every field except TotalPrice, which OnewayPayment_char sets itself before
    ''' building orderinfo.
    ''' </summary>
    Private Structure ORDER_INFO
        <VBFixedString(32)> Public OrderCreator As String
        <VBFixedString(128)> Public OutOrderNo As String
        <VBFixedString(5)> Public OrderType As String
        <VBFixedString(5)> Public OrderSrc As String
        <VBFixedString(10)> Public GoodsKinds As String
        <VBFixedString(14)> Public TotalPrice As String
        <VBFixedString(14)> Public MarketPrice As String
        <VBFixedString(10)> Public TotalNum As String
        Public Sub Initialize()
            OrderCreator = ""
            OutOrderNo = ""
            OrderType = ""
            OrderSrc = ""
            GoodsKinds = ""
            MarketPrice = ""
            TotalNum = ""
        End Sub
    End Structure

    ''' <summary>
    ''' The first six fields of the feedback string come from this record, in declaration order.
    ''' </summary>
    Private Structure ORDER_BCK_INFO
        <VBFixedString(30)> Public HKOrderNo As String
        <VBFixedString(10)> Public OrderDate As String
        <VBFixedString(10)> Public OrderTime As String
        <VBFixedString(32)> Public OrderExpStatus As String
        <VBFixedString(32)> Public OrderFlowStatus As String
        <VBFixedString(32)> Public OdderTransStatus As String
        Public Sub Initialize()
            HKOrderNo = "134567890134567890134567890"
            OrderDate = "134567890"
            OrderTime = "134567890"
            OrderExpStatus = "13456789013456789013456789012"
            OrderFlowStatus = "13456789013456789013456789012"
            OdderTransStatus = "13456789013456789013456789012"
        End Sub
    End Structure

    ''' <summary>
    ''' Supplies the last eleven fields of the feedback string, after the ORDER_BCK_INFO fields.
    ''' </summary>
    Private Structure UNIONPAY_INFO
        <VBFixedString(5)> Public CUPRetCode As String
        <VBFixedString(16)> Public CUPRefNo As String
        <VBFixedString(4)> Public CUPSettleDate As String
        <VBFixedString(30)> Public CUPMerchNo As String
        <VBFixedString(10)> Public CUPTermNo As String
        <VBFixedString(32)> Public CUPIssueInst As String
        <VBFixedString(32)> Public CUPRecvInst As String
        <VBFixedString(10)> Public CUPCardExpDate As String
        <VBFixedString(10)> Public CUPBatchNo As String
        <VBFixedString(10)> Public CUPTermSerial As String
        <VBFixedString(14)> Public CUPAmount As String
        Public Sub Initialize()
            CUPRetCode = "12346"
            CUPRefNo = "134567890123456"
            CUPSettleDate = "1234"
            CUPMerchNo = "134567890134567890134567890"
            CUPTermNo = "134567890"
            CUPIssueInst = "13456789013456789013456789012"
            CUPRecvInst = "13456789013456789013456789012"
            CUPCardExpDate = "134567890"
            CUPBatchNo = "134567890"
            CUPTermSerial = "134567890"
            CUPAmount = "1345678901234"
        End Sub
    End Structure

    ''' <summary>
    ''' Initialize fills both nested records with fixed digit strings, so the feedback string is
    ''' never built from unset fields.
    ''' </summary>
    Private Structure PAY_BCK_INFO
        Public order_bck As ORDER_BCK_INFO
        Public unionpay As UNIONPAY_INFO
        Public Sub Initialize()
            order_bck.Initialize()
            unionpay.Initialize()
        End Sub
    End Structure
#End Region

    ''' <summary>
    ''' Builds order, goods and feedback strings from fixed values and calls the library. It returns
    ''' the native payment result, the CardInOut code when that step fails, or "" after an
    ''' exception. bck_info_str is ByRef, so whatever the native call writes into it reaches the
    ''' caller.
    ''' </summary>
    Public Function OnewayPayment_char(ByRef bck_info_str As String) As String
        Try
            ' These identifiers are passed ByRef to the native payment calls, which may overwrite
            ' them; they are rebuilt on every call.
            Dim HKInstNo As String : HKInstNo = "00000000"
            Dim GHKMerchNo As String : GHKMerchNo = "000000000000001"
            Dim HKTermNo As String : HKTermNo = "00000022"
            Dim OrderPrice As String : OrderPrice = "000000000005"
            Dim Currency As String : Currency = "156"
            Dim Order_InfoRec As ORDER_INFO
            Order_InfoRec.Initialize()
            Dim Goods_InfoRec As GOODS_INFO
            ' Goods_InfoRec is filled directly without Initialize, so any field not assigned below
            ' stays Nothing.
            Dim Goods_List As GOODS_INFO() = New GOODS_INFO(0) {}
            Dim bck_info_Ppay As PAY_BCK_INFO
            bck_info_Ppay.Initialize()
            With Order_InfoRec
                .OrderCreator = "sea"
                .OutOrderNo = "1205030511136002"
                .OrderType = "S"
                .OrderSrc = "0"
                .GoodsKinds = "1"
                .TotalPrice = "000000000005"
                .MarketPrice = "000000000005"
                .TotalNum = "1"
            End With
            With Goods_InfoRec
                .OutGoodsID = "1234565"
                .GoodsName = "商品名称"
                .Price = "000000000001"
                .Num = "1"
                .DisCountPrice = "000000000001"
                .MemberPrice = "000000000001"
                .Remark = "备注"
            End With
            Dim GOODS As String : GOODS = "11111111111111111111111111111"
            Dim orderinfo As String
            ' With the values above this gives
            ' "|sea|1205030511136002|S|0|1|000000000005|000000000005|1|", which is eight fields
            ' with a leading and a trailing pipe.
            orderinfo = "|" & Order_InfoRec.OrderCreator & "|" & Order_InfoRec.OutOrderNo & _
                      "|" & Order_InfoRec.OrderType & "|" & Order_InfoRec.OrderSrc & _
                      "|" & Order_InfoRec.GoodsKinds & "|" & Order_InfoRec.TotalPrice & _
                      "|" & Order_InfoRec.MarketPrice & "|" & Order_InfoRec.TotalNum & "|"

            Dim Goods_Info_str As String
            ' GoodsPrice is never assigned, so it concatenates as empty and the fifth field
            ' appears as "||".
            Goods_Info_str = "|" & Goods_InfoRec.OutGoodsID & "|" & Goods_InfoRec.GoodsName & _
                                     "|" & Goods_InfoRec.Price & "|" & Goods_InfoRec.Num & _
                                     "|" & Goods_InfoRec.GoodsPrice & "|" & Goods_InfoRec.DisCountPrice & _
                                     "|" & Goods_InfoRec.MemberPrice & "|" & Goods_InfoRec.Remark & _
                                     "|"

            ' This seeds the output string with 17 fields, 6 from order_bck and 11 from unionpay,
            ' in that order. The string is then handed ByRef to the native payment call.
            bck_info_str = "|" & bck_info_Ppay.order_bck.HKOrderNo & _
                      "|" & bck_info_Ppay.order_bck.OrderDate & _
                      "|" & bck_info_Ppay.order_bck.OrderTime & _
                      "|" & bck_info_Ppay.order_bck.OrderExpStatus & _
                      "|" & bck_info_Ppay.order_bck.OrderFlowStatus & _
                      "|" & bck_info_Ppay.order_bck.OdderTransStatus & _
                      "|" & bck_info_Ppay.unionpay.CUPRetCode & _
                      "|" & bck_info_Ppay.unionpay.CUPRefNo & _
                      "|" & bck_info_Ppay.unionpay.CUPSettleDate & _
                      "|" & bck_info_Ppay.unionpay.CUPMerchNo & _
                      "|" & bck_info_Ppay.unionpay.CUPTermNo & _
                      "|" & bck_info_Ppay.unionpay.CUPIssueInst & _
                      "|" & bck_info_Ppay.unionpay.CUPRecvInst & _
                      "|" & bck_info_Ppay.unionpay.CUPCardExpDate & _
                      "|" & bck_info_Ppay.unionpay.CUPBatchNo & _
                      "|" & bck_info_Ppay.unionpay.CUPTermSerial & _
                      "|" & bck_info_Ppay.unionpay.CUPAmount & _
                      "|"

            ' Val reads the leading number of the string. "12.50" gives 12.5, which is nonzero, so
            ' the card branch runs; "0.00", an empty string or non-numeric text gives 0, so
            ' PayCash_char runs instead.
            If Val(m_TotalAmount) Then
                ' The card step uses its own identifiers, and its terminal number differs from the
                ' HKTermNo used in the payment call.
                Dim g_instno6 As String, g_merchno15 As String, g_termno78 As String
                Dim g_attachtype_04 As String
                g_instno6 = "00000000"
                g_merchno15 = "000000000000001"
                g_termno78 = "00000001"
                g_attachtype_04 = ""

                Dim strCardDatainreturn As String
                ' CardInOut returns an Integer, and the assignment turns it into text. A return of
                ' 0 becomes "0", which is the only value that lets the payment go ahead.
                strCardDatainreturn = CardInOut(g_instno6, g_merchno15, g_termno78, g_attachtype_04, m_TotalAmount, GOODS)
                ' A nonzero code such as -3 is returned as "-3", the combined payment is skipped,
                ' and bck_info_str keeps its seeded value.
                If strCardDatainreturn <> "0" Then
                    Return strCardDatainreturn
                End If
                ' Assigning to the function name sets the return value. The eight arguments bind
                ' this call to the native Declare overload rather than to this method, so there is
                ' no recursion.
                OnewayPayment_char = OnewayPayment_char(HKInstNo, GHKMerchNo, HKTermNo, OrderPrice, Currency, orderinfo, Goods_Info_str, bck_info_str)
            Else
                ' Same binding as above: the eight-argument call goes to the native PayCash_char
                ' and its string result becomes the return value.
                OnewayPayment_char = PayCash_char(HKInstNo, GHKMerchNo, HKTermNo, OrderPrice, Currency, orderinfo, Goods_Info_str, bck_info_str)
            End If


        Catch ex As Exception
            ' An empty string is the exception signal, which callers must tell apart from native
            ' result strings and CardInOut codes.
            MsgBox(ex.ToString)
            Return ""
        End Try
    End Function
#End Region
End Class
