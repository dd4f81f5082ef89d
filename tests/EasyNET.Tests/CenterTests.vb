Imports System.Net
Imports CALRIZO

' The head office's service stores a trade in one transaction (center database, DSN demo01).
Public Class CenterTests
    ''' <summary>
    ''' Each test starts from empty trade tables in the center database, so the row checks see only
    ''' its own trade.
    ''' </summary>
    Private Shared Sub EmptyCenter()
        For Each table As String In {"TradeLog", "TradeLineItemLog", "TradePaymentLog"}
            Sql("demo01", "Delete From " & table)
        Next
    End Sub

    ''' <summary>
    ''' The query's single value comes back as one string, so a whole result is checked with one
    ''' Assert.Equal.
    ''' </summary>
    Private Shared Function Rows(ByVal query As String) As String
        Return Sql("demo01", query).ToString()
    End Function

    ' A SOAP 1.1 request written from the service's WSDL and posted to the hosted page stores the
    ' trade, its two line items and its two payments, under every digit of its eight-digit number.
    <Fact>
    Sub UploadTradeStoresEveryRow()
        EmptyCenter()
        ' Takes the first targetNamespace="..." value of the WSDL: the text after that marker up
        ' to the next quote. The request then follows whatever namespace the service declares.
        Dim ns As String = New WebClient().DownloadString("http://localhost/CALRIZO/Service.asmx?wsdl").Split({"targetNamespace="""}, StringSplitOptions.None)(1).Split(""""c)(0)
        ' {0} is the line number, {1} the item code, {2} the price and {3} the tax area; quantity
        ' and group codes are fixed.
        Dim item As String = "<TradeLineItemLog><LineItemNo>{0}</LineItemNo><ItemCode>{1}</ItemCode><Quantity>1</Quantity><SalesPrice>{2}</SalesPrice><TaxArea>{3}</TaxArea><LargeGroupCode>10</LargeGroupCode><MiddleGroupCode>1010</MiddleGroupCode></TradeLineItemLog>"
        Dim payment As String = "<TradePaymentLog><PaymentNo>{0}</PaymentNo><PaymentArea>{1}</PaymentArea><PaymentPrice>{2}</PaymentPrice></TradePaymentLog>"
        Dim body As String = "<?xml version=""1.0"" encoding=""utf-8""?><soap:Envelope xmlns:soap=""http://schemas.xmlsoap.org/soap/envelope/""><soap:Body>" &
            "<UploadTrade xmlns=""" & ns & """><dataTrade><StoreCode>0001001</StoreCode><BusinessDate>2026-03-07</BusinessDate><TradeNumber>20000001</TradeNumber>" &
            "<TradeLog><TradeDateTime>2026-03-07T13:05:09</TradeDateTime><SalesQuantity>2</SalesQuantity><Price><SalesPrice>238</SalesPrice><OutTaxPrice>10</OutTaxPrice><InTaxPrice>8</InTaxPrice><SubPrice>228</SubPrice></Price></TradeLog>" &
            String.Format(item, 1, "1010001", 120, 1) & String.Format(item, 2, "1010003", 108, 2) &
            String.Format(payment, 1, "20", 100) & String.Format(payment, 2, "01", 138) &
            "</dataTrade></UploadTrade></soap:Body></soap:Envelope>"
        Dim client As New WebClient()
        client.Headers.Add("Content-Type", "text/xml; charset=utf-8")
        ' SOAP 1.1 names the operation in a quoted SOAPAction header: the namespace followed by
        ' UploadTrade.
        client.Headers.Add("SOAPAction", """" & ns & "UploadTrade""")
        Dim answer As String = client.UploadString("http://localhost/CALRIZO/Service.asmx", body)
        ' A fault would come back as an error status or a Fault element, not as this response
        ' element.
        Assert.Contains("UploadTradeResponse", answer)

        ' The || chain joins each column into one line; the stored timestamp reads back with a
        ' space instead of the T.
        Assert.Equal("2026-03-07 20000001 2026-03-07 13:05:09 238 2 10 8 228", Rows("Select BusinessDate||' '||TradeNumber||' '||TradeDateTime||' '||SalesPrice||' '||SalesQuantity||' '||OutTaxPrice||' '||InTaxPrice||' '||SubPrice From TradeLog"))
        ' string_agg ordered by LineItemNo gives one line per item, so the check also proves the
        ' numbering and that each item's codes landed in the right columns.
        Assert.Equal("1 1010001 1010 10 120 1 1;2 1010003 1010 10 108 1 2", Rows("Select string_agg(LineItemNo||' '||ItemCode||' '||MiddleGroupCode||' '||LargeGroupCode||' '||SalesPrice||' '||Quantity||' '||TaxArea, ';' Order by LineItemNo) From TradeLineItemLog Where TradeNumber=20000001"))
        ' PaymentArea 01 keeps its leading zero, so it is stored as text.
        Assert.Equal("1 20 100;2 01 138", Rows("Select string_agg(PaymentNo||' '||PaymentArea||' '||PaymentPrice, ';' Order by PaymentNo) From TradePaymentLog Where TradeNumber=20000001"))
    End Sub

    ' A trade that fails part-way (its second line item is missing) leaves no row, and the first
    ' error is kept inside the one that reaches the caller.
    <Fact>
    Sub FailedTradeRollsBackEveryRow()
        EmptyCenter()
        ' The second line item is Nothing, so the service fails only after the trade and its first
        ' line have been handled.
        Dim trade As New Trade With {.StoreCode = "0001001", .BusinessDate = #3/7/2026#, .TradeNumber = 13,
            .TradeLog = New TradeLog With {.TradeDateTime = Now, .SalesQuantity = 1, .Price = New Price With {.SalesPrice = 130, .SubPrice = 120, .OutTaxPrice = 10}},
            .TradeLineItemLog = {New TradeLineItemLog With {.LineItemNo = 1, .ItemCode = "1010001", .Quantity = 1, .SalesPrice = 120, .TaxArea = "1"}, Nothing},
            .TradePaymentLog = {New TradePaymentLog With {.PaymentNo = 1, .PaymentArea = "01", .PaymentPrice = 130}}}
        ' Assert.Throws matches the exact type, so a subclass of Exception would fail here.
        Dim ex = Assert.Throws(Of Exception)(Function() New Service1().UploadTrade(trade))
        Assert.IsType(Of NullReferenceException)(ex.InnerException)
        Assert.Equal(ex.InnerException.Message, ex.Message)
        ' All three counts are zero, so the rows stored before the failure were rolled back.
        Assert.Equal("0 0 0", Rows("Select (Select Count(*) From TradeLog)||' '||(Select Count(*) From TradeLineItemLog)||' '||(Select Count(*) From TradePaymentLog)"))
    End Sub
End Class
