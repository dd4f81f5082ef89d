''' <summary>
''' These classes define the XML shape of the trade request.
''' </summary>
<System.Xml.Serialization.XmlRoot(IsNullable:=False)> _
Public Class TradePaymentLog
    Public PaymentNo As Single
    Public PaymentArea As String
    Public PaymentPrice As Single
End Class

<System.Xml.Serialization.XmlRoot(IsNullable:=False)> _
Public Class TradeLog
    ''' <summary>
    ''' Unlike BusinessDate, this keeps its time, and UploadTrade writes both the date and the time.
    ''' </summary>
    Public TradeDateTime As Date
    Public SalesQuantity As Single
    Public Price As Price
End Class

<System.Xml.Serialization.XmlRoot(IsNullable:=False)> _
Public Class Price
    Public SalesPrice As Single
    Public OutTaxPrice As Single
    Public InTaxPrice As Single
    Public SubPrice As Single
End Class


<System.Xml.Serialization.XmlRoot(IsNullable:=False)> _
Public Class TradeLineItemLog
    Public LineItemNo As Single
    Public ItemCode As String
    Public Quantity As Single
    Public SalesPrice As Single
    Public TaxArea As String
    Public LargeGroupCode As String
    Public MiddleGroupCode As String
End Class

<System.Xml.Serialization.XmlRoot(IsNullable:=False)> _
Public Class Trade
    Public StoreCode As String
    ''' <summary>
    ''' DataType "date" carries only the date part, so BusinessDate has no time of day.
    ''' </summary>
    <System.Xml.Serialization.XmlElement(DataType:="date")> _
    Public BusinessDate As Date
    ''' <summary>
    ''' Numeric fields reach the database as the text CType gives them. TradeNumber is Long, so
    ''' every digit of the number is kept; the other numeric fields are Single.
    ''' </summary>
    Public TradeNumber As Long
    Public TradeLog As TradeLog
    ''' <summary>
    ''' Repeated elements sit directly under Trade with no wrapping element, and each one becomes
    ''' one array entry.
    ''' </summary>
    <System.Xml.Serialization.XmlElement("TradeLineItemLog")> _
    Public TradeLineItemLog() As TradeLineItemLog
    <System.Xml.Serialization.XmlElement("TradePaymentLog")> _
    Public TradePaymentLog() As TradePaymentLog
End Class
