Imports System.IO
Imports EasyNET

' Each written trade goes through WebServiceTrade, the proxy and the hosted service to
' the center database, and the sent key moves in TradeSend.xml.
Public Class UploadTests
    Private Const CENTER_TRADES As String = "Select Coalesce(string_agg(TradeNumber||':'||SalesPrice, ';' Order by TradeNumber), '') From TradeLog Where BusinessDate=current_date"

    Private Shared Function Status(ByVal frm As frmSales, ByVal text As String) As Boolean
        Return WaitFor(Function() frm.lblStatus2.Text = text)
    End Function

    Private Shared Function SentKey() As String
        If Not File.Exists("TradeSend.xml") Then Return ""
        Dim key = XDocument.Load("TradeSend.xml").Root
        Return key.Element("BusinessDate").Value & " " & key.Element("TradeNumber").Value
    End Function

    Private Shared Sub TypeCenter(ByVal frm As frmSales, ByVal host As String)
        frm.txtURL.Focus()
        frm.txtURL.Text = host
        frm.btnItem1.Focus()
        Pump()
    End Sub

    ' A written sale is sent to the center; the status says so and the key names the trade.
    <Fact>
    Sub WrittenSaleReachesTheCenter()
        SalesTests.WithSales(Sub(frm)
                                 SalesTests.Press(frm, "チョコレート")
                                 SalesTests.Press(frm, "ガム")
                                 frm.btnFixed.PerformClick()
                                 Assert.True(Status(frm, "センターへのデータ転送完了"), frm.lblStatus2.Text)
                                 Assert.Equal("1:238", Sql("demo01", CENTER_TRADES))
                                 Assert.Equal("1 1010001 1;2 1010003 2", Sql("demo01", "Select string_agg(LineItemNo||' '||ItemCode||' '||TaxArea, ';' Order by LineItemNo) From TradeLineItemLog Where BusinessDate=current_date"))
                                 Assert.Equal("1 01 238", Sql("demo01", "Select string_agg(PaymentNo||' '||PaymentArea||' '||PaymentPrice, ';') From TradePaymentLog Where BusinessDate=current_date"))
                                 Assert.Equal(Today.ToString("yyyy/MM/dd") & " 1", SentKey())
                             End Sub)
    End Sub

    ' With an unreachable center typed in the URL box, the upload fails,
    ' the status click shows the error, nothing is stored and the key stays; with the center typed
    ' back, the timer's check sends the backlog (renumbered here to eight digits, all of which the
    ' center and the key keep).
    <Fact>
    Sub UnreachableCenterKeepsTheBacklog()
        SalesTests.WithSales(Sub(frm)
                                 TypeCenter(frm, "localhost:1")
                                 SalesTests.Press(frm, "チョコレート")
                                 frm.btnFixed.PerformClick()
                                 Assert.True(Status(frm, "センターへのデータ転送失敗 (Click!)"), frm.lblStatus2.Text)
                                 Dim shown As String = Nothing
                                 Assert.True(AnswerDialog(Sub() frm.GetType().GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(frm.lblStatus2, {EventArgs.Empty}),
                                                          Sub(box)
                                                              shown = box.Text & ":" & MessageText(box)
                                                              Click(box, "OK")
                                                          End Sub))
                                 Assert.StartsWith("実績送信でのエラー内容:System.Net.WebException", shown)
                                 Assert.Equal("", Sql("demo01", CENTER_TRADES))
                                 Assert.Equal("", SentKey())

                                 For Each table As String In {"TradeLog", "TradeLineItemLog", "TradePaymentLog"}
                                     Sql("easynet", "Update " & table & " Set TradeNumber=20000001")
                                 Next
                                 TypeCenter(frm, "localhost")
                                 ' The check runs on the 180th tick of the screen's one-second timer.
                                 Dim webTrade As Object = Field(frm, "webTrade")
                                 webTrade.GetType().GetField("timeCounter", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(webTrade, 178)
                                 Assert.True(Status(frm, "センターへのデータ転送完了"), frm.lblStatus2.Text)
                                 Assert.Equal("20000001:130", Sql("demo01", CENTER_TRADES))
                                 Assert.Equal(Today.ToString("yyyy/MM/dd") & " 20000001", SentKey())
                             End Sub)
    End Sub
End Class
