' Client-side SOAP proxy for the trade upload service, plus the data classes that XmlSerializer
' turns into its message body. Service inherits SoapHttpClientProtocol: each operation has a
' blocking call built on Invoke and a Begin/End pair built on BeginInvoke and EndInvoke. Trade
' holds a TradeLog with its Price, and arrays of line items and payments; the upload worker fills
' it and sends it with UploadTrade.
Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace WebSrv
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="ServiceSoap", [Namespace]:="http://www.lorsarex.co.jp/dotnet_book/webservices/")>  _
    Public Class Service
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        Public Sub New()
            MyBase.New
            ' This is only the default endpoint. The upload worker replaces it with CenterURL
            ' before every call.
            Me.Url = "http://localhost/CALRIZO/Service.asmx"
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.lorsarex.co.jp/dotnet_book/webservices/UploadTrade", RequestNamespace:="http://www.lorsarex.co.jp/dotnet_book/webservices/", ResponseNamespace:="http://www.lorsarex.co.jp/dotnet_book/webservices/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function UploadTrade(<System.Xml.Serialization.XmlElementAttribute("dataTrade", IsNullable:=true)> ByVal Trade As Trade) As String
            ' Sends Trade as the wrapped dataTrade element and returns the first result as a
            ' string. The upload worker ignores that string and relies on an exception to detect
            ' failure.
            Dim results() As Object = Me.Invoke("UploadTrade", New Object() {Trade})
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' Starts the same call without blocking. The result is read by passing the returned
        ''' IAsyncResult to EndUploadTrade.
        ''' </summary>
        Public Function BeginUploadTrade(ByVal Trade As Trade, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("UploadTrade", New Object() {Trade}, callback, asyncState)
        End Function
        
        Public Function EndUploadTrade(ByVal asyncResult As System.IAsyncResult) As String
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),String)
        End Function
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.lorsarex.co.jp/dotnet_book/webservices/GetVersion", RequestNamespace:="http://www.lorsarex.co.jp/dotnet_book/webservices/", ResponseNamespace:="http://www.lorsarex.co.jp/dotnet_book/webservices/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetVersion() As String
            ' New Object(-1) {} is a zero-length argument array, because GetVersion takes no
            ' parameters.
            Dim results() As Object = Me.Invoke("GetVersion", New Object(-1) {})
            Return CType(results(0),String)
        End Function
        
        Public Function BeginGetVersion(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("GetVersion", New Object(-1) {}, callback, asyncState)
        End Function
        
        Public Function EndGetVersion(ByVal asyncResult As System.IAsyncResult) As String
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),String)
        End Function
    End Class
    
    <System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.lorsarex.co.jp/dotnet_book/webservices/")>  _
    Public Class Trade
        
        Public StoreCode As String
        
        ''' <summary>
        ''' DataType date makes the serializer send only the date part of BusinessDate.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(DataType:="date")>  _
        Public BusinessDate As Date
        
        Public TradeNumber As Long
        
        Public TradeLog As TradeLog
        
        ''' <summary>
        ''' XmlElement on an array writes each item as a repeated TradeLineItemLog element with no
        ''' wrapping element.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("TradeLineItemLog")>  _
        Public TradeLineItemLog() As TradeLineItemLog
        
        <System.Xml.Serialization.XmlElementAttribute("TradePaymentLog")>  _
        Public TradePaymentLog() As TradePaymentLog
    End Class
    
    <System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.lorsarex.co.jp/dotnet_book/webservices/")>  _
    Public Class TradeLog
        
        Public TradeDateTime As Date
        
        ''' <summary>
        ''' The amount and quantity fields are Single, so the Long values read from the database are
        ''' converted when assigned.
        ''' </summary>
        Public SalesQuantity As Single
        
        Public Price As Price
    End Class
    
    <System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.lorsarex.co.jp/dotnet_book/webservices/")>  _
    Public Class Price
        
        Public SalesPrice As Single
        
        Public OutTaxPrice As Single
        
        Public InTaxPrice As Single
        
        Public SubPrice As Single
    End Class
    
    <System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.lorsarex.co.jp/dotnet_book/webservices/")>  _
    Public Class TradePaymentLog
        
        Public PaymentNo As Single
        
        Public PaymentArea As String
        
        Public PaymentPrice As Single
    End Class
    
    <System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.lorsarex.co.jp/dotnet_book/webservices/")>  _
    Public Class TradeLineItemLog
        
        ''' <summary>
        ''' LineItemNo is also a Single, filled from a Long column by the upload worker.
        ''' </summary>
        Public LineItemNo As Single
        
        Public ItemCode As String
        
        Public MiddleGroupCode As String
        
        Public LargeGroupCode As String
        
        Public Quantity As Single
        
        Public SalesPrice As Single
        
        Public TaxArea As String
    End Class
    
End Namespace
