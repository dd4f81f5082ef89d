Imports EasyNET

' The sales screen as the main menu opens it, on the store database.
Public Class SalesTests
    ''' <summary>
    ''' Empties the trade tables of both databases, then opens the sales screen from the main menu
    ''' (in a fresh working folder) and runs body on it; closes it after, once its upload is over.
    ''' </summary>
    Friend Shared Sub WithSales(ByVal body As Action(Of frmSales))
        For Each table As String In {"TradeLog", "TradeLineItemLog", "TradePaymentLog"}
            Sql("easynet", "Delete From " & table)
            Sql("demo01", "Delete From " & table)
        Next
        NewWorkFolder()
        Using menu As New frmMain()
            menu.Show()
            Pump()
            Assert.True(AnswerDialog(AddressOf menu.btnMenu1.PerformClick,
                Sub(f)
                    Dim sales = CType(f, frmSales)
                    Try
                        body(sales)
                    Finally
                        WaitFor(Function() Not sales.lblStatus2.Text.EndsWith("処理中..."))
                        sales.Close()
                    End Try
                End Sub))
        End Using
    End Sub

    Private Shared Function Captions(ByVal frm As frmSales) As String()
        Return {frm.btnItem1.Text, frm.btnItem2.Text, frm.btnItem3.Text, frm.btnItem4.Text, frm.btnItem5.Text, frm.btnItem6.Text, frm.btnItem7.Text, frm.btnItem8.Text, frm.btnItem9.Text}
    End Function

    ' It opens on the first large group and its first middle group, with that group's items.
    <Fact>
    Sub OpensOnTheFirstGroupsItems()
        WithSales(Sub(frm)
                      Assert.Equal({"食品", "菓子"}, {frm.btnLGroup.Text, frm.btnMGroup.Text})
                      Assert.Equal({"チョコレート", "ポテトチップス", "ガム", "クッキー", "せんべい", "キャンディ", "ビスケット", "ようかん", "グミ"}, Captions(frm))
                      Assert.False(frm.btnFixed.Enabled)
                  End Sub)
    End Sub

    ''' <summary>Presses the item button that shows caption.</summary>
    Friend Shared Sub Press(ByVal frm As frmSales, ByVal caption As String)
        For Each btn As Button In {frm.btnItem1, frm.btnItem2, frm.btnItem3, frm.btnItem4, frm.btnItem5, frm.btnItem6, frm.btnItem7, frm.btnItem8, frm.btnItem9}
            If btn.Text = caption Then btn.PerformClick() : Return
        Next
        Throw New InvalidOperationException("no item button " & caption)
    End Sub

    Friend Shared Sub Browse(ByVal frm As frmSales, ByVal large As String, ByVal middle As String)
        frm.btnTop.PerformClick()
        Press(frm, large)
        Press(frm, middle)
    End Sub

    ''' <summary>
    ''' Chooses a payment menu item and answers its dialog with amount (Nothing: Cancel); returns
    ''' the kind and the amount the dialog showed.
    ''' </summary>
    Friend Shared Function Pay(ByVal item As MenuItem, ByVal amount As String) As String()
        Dim shown As String() = Nothing
        Assert.True(AnswerDialog(AddressOf item.PerformClick,
            Sub(d)
                Dim dialog = CType(d, frmPayment)
                shown = {dialog.lblArea.Text, dialog.txtPayment.Text}
                If amount Is Nothing Then Click(d, "キャンセル") : Return
                dialog.txtPayment.Text = amount
                Click(d, "OK")
            End Sub))
        Return shown
    End Function

    ''' <summary>Count, subtotal, added tax, included tax, total and paid.</summary>
    Private Shared Function Totals(ByVal frm As frmSales) As Long()
        Dim trade As Object = Field(frm, "dataTrade")
        Return {CLng(Field(trade, "quantity")), CLng(Field(trade, "subPrice")), CLng(Field(trade, "taxPrice")), CLng(Field(trade, "inTaxPrice")), CLng(Field(trade, "price")), CLng(Field(frm, "paymentTotal"))}
    End Function

    Private Shared Function Rows(ByVal query As String) As String
        Return Sql("easynet", query).ToString()
    End Function

    Friend Const TRADE_ROWS As String = "Select string_agg(TradeNumber||':'||SalesPrice||','||SalesQuantity||','||OutTaxPrice||','||InTaxPrice||','||SubPrice, ';' Order by TradeNumber) From TradeLog"
    Friend Const PAYMENT_ROWS As String = "Select string_agg(PaymentNo||' '||PaymentArea||' '||PaymentName||' '||PaymentPrice, ';' Order by TradeNumber, PaymentNo) From TradePaymentLog"

    ' ■ lists the large groups, a large group its middle groups, a middle group its items; the
    ' scroll bar pages by rows of three.
    <Fact>
    Sub BrowsesGroupsAndPagesByRows()
        WithSales(Sub(frm)
                      Assert.Equal(3, frm.scrItem.Maximum)
                      frm.scrItem.Value = 1
                      Assert.Equal({"クッキー", "せんべい", "キャンディ", "ビスケット", "ようかん", "グミ", "ラムネ", "まんじゅう", ""}, Captions(frm))
                      frm.btnTop.PerformClick()
                      Assert.Equal({"食品", "飲料", "日用品", "", "", "", "", "", ""}, Captions(frm))
                      Assert.False(frm.btnLGroup.Visible)
                      Press(frm, "飲料")
                      Assert.Equal({"飲料", "お茶", "コーヒー", ""}, {frm.btnLGroup.Text, frm.btnItem1.Text, frm.btnItem2.Text, frm.btnItem3.Text})
                      Press(frm, "お茶")
                      Assert.Equal({"お茶", "緑茶", "麦茶", ""}, {frm.btnMGroup.Text, frm.btnItem1.Text, frm.btnItem2.Text, frm.btnItem3.Text})
                      Assert.Equal(0, frm.scrItem.Maximum)
                  End Sub)
    End Sub

    ' Each item press adds a line with its group codes and names; count and subtotal follow.
    <Fact>
    Sub ItemPressesAddLines()
        WithSales(Sub(frm)
                      For Each item As String In {"チョコレート", "ガム", "グミ", "グミ", "ようかん"}
                          Press(frm, item)
                      Next
                      Dim lines = CType(Field(frm, "dataLine"), Array)
                      Assert.Equal(6, lines.Length)
                      Assert.Equal({"1010009", "1010", "10", "グミ", "菓子", "食品"}, {Field(lines(3), "itemCode"), Field(lines(3), "middleCode"), Field(lines(3), "largeCode"), Field(lines(3), "itemName"), Field(lines(3), "middleName"), Field(lines(3), "largeName")})
                      Assert.Equal({5L, 1128L}, Totals(frm).Take(2).ToArray())
                      Assert.True(frm.btnFixed.Enabled)
                      frm.Refresh()
                  End Sub)
    End Sub

    ' 現計 computes the tax by area and rate, pays the balance in cash and writes the trade.
    <Fact>
    Sub FixedWritesTheTradeWithTax()
        WithSales(Sub(frm)
                      Press(frm, "チョコレート")
                      Press(frm, "ガム")
                      Browse(frm, "日用品", "文房具")
                      Press(frm, "ボールペン")
                      Press(frm, "ノート")
                      frm.btnFixed.PerformClick()
                      ' Added: 8% of 120 is 9.6, so 10, and 10% of 100 is 10. Included: 8 in 108 and 30 in 330.
                      Assert.Equal({4L, 658L, 20L, 38L, 678L, 678L}, Totals(frm))
                      Assert.Equal("データベース内、取引データの書き込み完了", frm.lblStatus1.Text)
                      Assert.Equal("1:678,4,20,38,658", Rows(TRADE_ROWS))
                      Assert.Equal("1 1010001 1010 10 120 1 8.00 チョコレート 菓子 食品;2 1010003 1010 10 108 2 8.00 ガム 菓子 食品;3 3010001 3010 30 100 1 10.00 ボールペン 文房具 日用品;4 3010002 3010 30 330 2 10.00 ノート 文房具 日用品",
                                   Rows("Select string_agg(LineItemNo||' '||ItemCode||' '||MiddleGroupCode||' '||LargeGroupCode||' '||SalesPrice||' '||TaxArea||' '||TaxRate||' '||ItemName||' '||MiddleGroupName||' '||LargeGroupName, ';' Order by LineItemNo) From TradeLineItemLog Where BusinessDate=current_date And TradeNumber=1"))
                      Assert.Equal("1 01 現金 678", Rows(PAYMENT_ROWS))
                  End Sub)
    End Sub

    ' Tax is rounded once per area and rate: two 180 yen items at 8% give 28.8, so 29 (not 14 + 14).
    ' A new sale after a written one starts from empty lines, totals and payments.
    <Fact>
    Sub TaxPerGroupAndANewSaleStartsEmpty()
        WithSales(Sub(frm)
                      Press(frm, "グミ")
                      Press(frm, "グミ")
                      Press(frm, "ようかん")
                      frm.btnFixed.PerformClick()
                      Assert.Equal({3L, 900L, 29L, 40L, 929L, 929L}, Totals(frm))
                      Press(frm, "チョコレート")
                      Assert.Equal(2, CType(Field(frm, "dataLine"), Array).Length)
                      frm.btnFixed.PerformClick()
                      Assert.Equal({1L, 120L, 10L, 0L, 130L, 130L}, Totals(frm))
                      Assert.Equal("1:929,3,29,40,900;2:130,1,10,0,120", Rows(TRADE_ROWS))
                      Assert.Equal("1 01 現金 929;1 01 現金 130", Rows(PAYMENT_ROWS))
                  End Sub)
    End Sub

    ' Each of the eight kinds opens the dialog with its name and the balance; Cancel records nothing.
    <Fact>
    Sub PaymentKindsAndCancel()
        WithSales(Sub(frm)
                      Press(frm, "チョコレート")
                      Dim shown As New List(Of String)
                      For Each item As MenuItem In frm.menuPayment.MenuItems
                          shown.Add(String.Join(" ", Pay(item, Nothing)))
                      Next
                      Assert.Equal({"現金 130", "クレジット 130", "デビット 130", "商品券 130", "ギフト券 130", "サービス券 130", "クーポン券 130", "売掛 130"}, shown)
                      Assert.Equal(0L, Totals(frm)(5))
                      Assert.Equal(1, CType(Field(frm, "dataPayment"), Array).Length)
                      Assert.Equal("0", Rows("Select Count(*) From TradeLog"))
                  End Sub)
    End Sub

    ' A part payment keeps the sale open; cash over the balance writes it with a change line
    ' (code 01, the next number, a negative amount).
    <Fact>
    Sub PartPaymentThenCashWithChange()
        WithSales(Sub(frm)
                      Press(frm, "チョコレート")
                      Press(frm, "ガム")
                      Browse(frm, "日用品", "文房具")
                      Press(frm, "ノート")
                      Assert.Equal({"クレジット", "568"}, Pay(frm.MenuItem2, "300"))
                      Assert.Equal("0", Rows("Select Count(*) From TradeLog"))
                      Assert.Equal({"現金", "268"}, Pay(frm.MenuItem1, "1000"))
                      Assert.Equal({3L, 558L, 10L, 38L, 568L, 1300L}, Totals(frm))
                      Assert.Equal("1:568,3,10,38,558", Rows(TRADE_ROWS))
                      Assert.Equal("1 20 クレジット 300;2 01 現金 1000;3 01 現金 -732", Rows(PAYMENT_ROWS))
                  End Sub)
    End Sub
End Class
