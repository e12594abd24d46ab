' Client proxy that sends SOAP document/literal requests over HTTP to a remote products and orders
' service and returns its replies as DataSets, Booleans, Integers or Strings. Each remote
' operation has three members: a blocking call that serializes its arguments through the base
' class Invoke, and a Begin/End pair that makes the same call asynchronously. The constructor
' picks the endpoint URL once per instance from application settings and otherwise uses a fixed
' local address. All members share that URL and the base class's connection settings, so set Url,
' Timeout or Credentials before calling.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Data
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace ProductsWebSrv
    
    ''' <summary>
    ''' The binding name and namespace here, together with each method's SOAP action and namespaces,
    ''' must match the service's description, or the server will not recognise the requests.
    ''' DebuggerStepThrough makes the debugger step over these members, and the designer category
    ''' keeps the class opening as code.
    ''' </summary>
    <System.Web.Services.WebServiceBindingAttribute(Name:="ProductsSoap", [Namespace]:="http://example.co.jp/ProductWebSrv/Products"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class Products
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Runs for every new instance, so the setting is read again each time a proxy is created;
        ''' a caller may still overwrite Url afterwards.
        ''' </summary>
        Public Sub New()
            MyBase.New
            ' Reads the appSettings entry keyed by this proxy's full name; a missing key yields
            ' Nothing.
            Dim urlSetting As String = System.Configuration.ConfigurationSettings.AppSettings("ProductExcel.ProductsWebSrv.Products")
            ' Only a missing key falls back to the default; a key that exists with an empty value
            ' is still taken as the URL.
            If (Not (urlSetting) Is Nothing) Then
                Me.Url = (urlSetting & "")
            Else
                ' Default endpoint, used when the configuration file has no entry for this key at
                ' all.
                Me.Url = "http://localhost/ProductWebSrv/Products.asmx"
            End If
        End Sub
        
        ''' <summary>
        ''' The SOAP action, request and response namespaces and the wrapped literal style fix the
        ''' XML shape of both messages; the Begin/End members reuse these settings because Invoke
        ''' finds them through the method name string.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://example.co.jp/ProductWebSrv/Products/GetProducts", RequestNamespace:="http://example.co.jp/ProductWebSrv/Products", ResponseNamespace:="http://example.co.jp/ProductWebSrv/Products", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetProducts() As System.Data.DataSet
            ' New Object(-1) {} is a zero-length array, matching an operation that takes no
            ' parameters; Invoke throws a SoapException when the server replies with a fault and a
            ' WebException when the HTTP request itself fails.
            Dim results() As Object = Me.Invoke("GetProducts", New Object(-1) {})
            ' Invoke puts the return value first in its results array, so element 0 is the
            ' DataSet; a null reply casts to Nothing.
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' Starts the same request without blocking; callback runs when it completes, and
        ''' asyncState is handed back through the IAsyncResult.
        ''' </summary>
        Public Function BeginGetProducts(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("GetProducts", New Object(-1) {}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Blocks until the started call finishes, rethrows any fault or transport error from it,
        ''' and unwraps element 0 as the blocking version does.
        ''' </summary>
        Public Function EndGetProducts(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://example.co.jp/ProductWebSrv/Products/GetProductsLastUpdate", RequestNamespace:="http://example.co.jp/ProductWebSrv/Products", ResponseNamespace:="http://example.co.jp/ProductWebSrv/Products", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetProductsLastUpdate(ByVal Lastupdate As Date) As System.Data.DataSet
            ' Arguments go into the array in the same order as the method's parameters, since
            ' Invoke maps them by position onto the request elements.
            Dim results() As Object = Me.Invoke("GetProductsLastUpdate", New Object() {Lastupdate})
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' The asynchronous pair takes the same arguments ahead of callback and asyncState and must
        ''' pass them in the same order as the blocking call.
        ''' </summary>
        Public Function BeginGetProductsLastUpdate(ByVal Lastupdate As Date, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("GetProductsLastUpdate", New Object() {Lastupdate}, callback, asyncState)
        End Function
        
        Public Function EndGetProductsLastUpdate(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://example.co.jp/ProductWebSrv/Products/UpdateProductsSet", RequestNamespace:="http://example.co.jp/ProductWebSrv/Products", ResponseNamespace:="http://example.co.jp/ProductWebSrv/Products", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function UpdateProductsSet(ByVal UpdateDataSet As System.Data.DataSet) As String
            ' Sends a whole DataSet as the request body and returns the server's String reply
            ' unchanged; what that text means is decided by the service.
            Dim results() As Object = Me.Invoke("UpdateProductsSet", New Object() {UpdateDataSet})
            ' A null String reply comes back as Nothing rather than an empty string, so a test of
            ' the result must allow for both.
            Return CType(results(0),String)
        End Function
        
        Public Function BeginUpdateProductsSet(ByVal UpdateDataSet As System.Data.DataSet, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("UpdateProductsSet", New Object() {UpdateDataSet}, callback, asyncState)
        End Function
        
        Public Function EndUpdateProductsSet(ByVal asyncResult As System.IAsyncResult) As String
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),String)
        End Function
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://example.co.jp/ProductWebSrv/Products/DeleteProduct", RequestNamespace:="http://example.co.jp/ProductWebSrv/Products", ResponseNamespace:="http://example.co.jp/ProductWebSrv/Products", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function DeleteProduct(ByVal productid As Integer, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal version() As Byte) As Boolean
            Dim results() As Object = Me.Invoke("DeleteProduct", New Object() {productid, version})
            ' CType of Nothing to Boolean gives False, so a reply carrying no value reads the same
            ' as an explicit False.
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' This Begin member has no base64 attribute of its own; the request is still shaped by
        ''' DeleteProduct's attributes, because BeginInvoke looks them up by the name passed here.
        ''' </summary>
        Public Function BeginDeleteProduct(ByVal productid As Integer, ByVal version() As Byte, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("DeleteProduct", New Object() {productid, version}, callback, asyncState)
        End Function
        
        Public Function EndDeleteProduct(ByVal asyncResult As System.IAsyncResult) As Boolean
            ' A False answer from the server comes back as False, not as an exception; faults
            ' still arrive as exceptions from EndInvoke.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Boolean)
        End Function
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://example.co.jp/ProductWebSrv/Products/AddProduct", RequestNamespace:="http://example.co.jp/ProductWebSrv/Products", ResponseNamespace:="http://example.co.jp/ProductWebSrv/Products", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function AddProduct(ByVal productname As String, ByVal price As Decimal, ByVal comment As String) As Boolean
            ' The three values fill the request's productname, price and comment elements in that
            ' order; price is written as an XML decimal, so no floating-point rounding happens on
            ' the wire.
            Dim results() As Object = Me.Invoke("AddProduct", New Object() {productname, price, comment})
            Return CType(results(0),Boolean)
        End Function
        
        Public Function BeginAddProduct(ByVal productname As String, ByVal price As Decimal, ByVal comment As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("AddProduct", New Object() {productname, price, comment}, callback, asyncState)
        End Function
        
        Public Function EndAddProduct(ByVal asyncResult As System.IAsyncResult) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Boolean)
        End Function
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://example.co.jp/ProductWebSrv/Products/UpdateProduct", RequestNamespace:="http://example.co.jp/ProductWebSrv/Products", ResponseNamespace:="http://example.co.jp/ProductWebSrv/Products", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function UpdateProduct(ByVal productid As Integer, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal version() As Byte, ByVal newproductname As String, ByVal newprice As Decimal, ByVal newcomment As String) As Boolean
            ' The five arguments must follow declaration order; swapping two String arguments,
            ' such as name and comment, would send each into the other's element without any
            ' error.
            Dim results() As Object = Me.Invoke("UpdateProduct", New Object() {productid, version, newproductname, newprice, newcomment})
            Return CType(results(0),Boolean)
        End Function
        
        Public Function BeginUpdateProduct(ByVal productid As Integer, ByVal version() As Byte, ByVal newproductname As String, ByVal newprice As Decimal, ByVal newcomment As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Asynchronous form of UpdateProduct; version is serialized as base64 here too, since
            ' the attributes come from the blocking method of the same name.
            Return Me.BeginInvoke("UpdateProduct", New Object() {productid, version, newproductname, newprice, newcomment}, callback, asyncState)
        End Function
        
        Public Function EndUpdateProduct(ByVal asyncResult As System.IAsyncResult) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Boolean)
        End Function
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://example.co.jp/ProductWebSrv/Products/GetOrders", RequestNamespace:="http://example.co.jp/ProductWebSrv/Products", ResponseNamespace:="http://example.co.jp/ProductWebSrv/Products", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetOrders() As System.Data.DataSet
            ' Same zero-argument pattern as GetProducts, reaching a different operation only
            ' through the method name and SOAP action.
            Dim results() As Object = Me.Invoke("GetOrders", New Object(-1) {})
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        Public Function BeginGetOrders(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("GetOrders", New Object(-1) {}, callback, asyncState)
        End Function
        
        Public Function EndGetOrders(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://example.co.jp/ProductWebSrv/Products/DeleteOrder", RequestNamespace:="http://example.co.jp/ProductWebSrv/Products", ResponseNamespace:="http://example.co.jp/ProductWebSrv/Products", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function DeleteOrder(ByVal orderid As Integer, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal version() As Byte) As Boolean
            ' Same shape as DeleteProduct: an Integer id and a base64 version array, returning the
            ' server's Boolean.
            Dim results() As Object = Me.Invoke("DeleteOrder", New Object() {orderid, version})
            Return CType(results(0),Boolean)
        End Function
        
        Public Function BeginDeleteOrder(ByVal orderid As Integer, ByVal version() As Byte, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("DeleteOrder", New Object() {orderid, version}, callback, asyncState)
        End Function
        
        Public Function EndDeleteOrder(ByVal asyncResult As System.IAsyncResult) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Boolean)
        End Function
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://example.co.jp/ProductWebSrv/Products/AddOrder", RequestNamespace:="http://example.co.jp/ProductWebSrv/Products", ResponseNamespace:="http://example.co.jp/ProductWebSrv/Products", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function AddOrder(ByVal customername As String, ByVal zip As String, ByVal address As String, ByVal tel As String, ByVal comment As String) As Integer
            ' Returns an Integer rather than a Boolean; a reply with no value would cast to 0
            ' through CType(Nothing, Integer).
            Dim results() As Object = Me.Invoke("AddOrder", New Object() {customername, zip, address, tel, comment})
            Return CType(results(0),Integer)
        End Function
        
        Public Function BeginAddOrder(ByVal customername As String, ByVal zip As String, ByVal address As String, ByVal tel As String, ByVal comment As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Passes the five Strings in the same order as AddOrder; the Integer result is only
            ' available from EndAddOrder.
            Return Me.BeginInvoke("AddOrder", New Object() {customername, zip, address, tel, comment}, callback, asyncState)
        End Function
        
        Public Function EndAddOrder(ByVal asyncResult As System.IAsyncResult) As Integer
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Integer)
        End Function
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://example.co.jp/ProductWebSrv/Products/UpdateOrder", RequestNamespace:="http://example.co.jp/ProductWebSrv/Products", ResponseNamespace:="http://example.co.jp/ProductWebSrv/Products", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function UpdateOrder(ByVal orderid As Integer, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal version() As Byte, ByVal newcustomername As String, ByVal newzip As String, ByVal newaddress As String, ByVal newtel As String, ByVal newcomment As String) As Boolean
            ' Seven arguments, id and version first, then five Strings; because all five Strings
            ' share one type, only their order keeps each value in its own request element.
            Dim results() As Object = Me.Invoke("UpdateOrder", New Object() {orderid, version, newcustomername, newzip, newaddress, newtel, newcomment})
            Return CType(results(0),Boolean)
        End Function
        
        Public Function BeginUpdateOrder(ByVal orderid As Integer, ByVal version() As Byte, ByVal newcustomername As String, ByVal newzip As String, ByVal newaddress As String, ByVal newtel As String, ByVal newcomment As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("UpdateOrder", New Object() {orderid, version, newcustomername, newzip, newaddress, newtel, newcomment}, callback, asyncState)
        End Function
        
        Public Function EndUpdateOrder(ByVal asyncResult As System.IAsyncResult) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Boolean)
        End Function
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://example.co.jp/ProductWebSrv/Products/GetDetails", RequestNamespace:="http://example.co.jp/ProductWebSrv/Products", ResponseNamespace:="http://example.co.jp/ProductWebSrv/Products", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetDetails(ByVal orderid As Integer) As System.Data.DataSet
            ' The single Integer goes into a one-element array; the returned DataSet may hold
            ' whatever tables the server chooses, so callers look them up by name, as the sheet
            ' code does with products.
            Dim results() As Object = Me.Invoke("GetDetails", New Object() {orderid})
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        Public Function BeginGetDetails(ByVal orderid As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("GetDetails", New Object() {orderid}, callback, asyncState)
        End Function
        
        Public Function EndGetDetails(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://example.co.jp/ProductWebSrv/Products/GetProductsByName", RequestNamespace:="http://example.co.jp/ProductWebSrv/Products", ResponseNamespace:="http://example.co.jp/ProductWebSrv/Products", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetProductsByName(ByVal productname As String) As System.Data.DataSet
            ' OfficeCodeBehind calls this with the text of the clicked cell; how the name is
            ' matched is left to the server and kept separate from GetProductsByEqualName below.
            Dim results() As Object = Me.Invoke("GetProductsByName", New Object() {productname})
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        Public Function BeginGetProductsByName(ByVal productname As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("GetProductsByName", New Object() {productname}, callback, asyncState)
        End Function
        
        Public Function EndGetProductsByName(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://example.co.jp/ProductWebSrv/Products/GetProductsByEqualName", RequestNamespace:="http://example.co.jp/ProductWebSrv/Products", ResponseNamespace:="http://example.co.jp/ProductWebSrv/Products", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetProductsByEqualName(ByVal productname As String) As System.Data.DataSet
            ' Differs from GetProductsByName only in the operation name and SOAP action it sends,
            ' so the matching rule lies entirely with the server.
            Dim results() As Object = Me.Invoke("GetProductsByEqualName", New Object() {productname})
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        Public Function BeginGetProductsByEqualName(ByVal productname As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("GetProductsByEqualName", New Object() {productname}, callback, asyncState)
        End Function
        
        Public Function EndGetProductsByEqualName(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://example.co.jp/ProductWebSrv/Products/UpdateOrderDetails", RequestNamespace:="http://example.co.jp/ProductWebSrv/Products", ResponseNamespace:="http://example.co.jp/ProductWebSrv/Products", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function UpdateOrderDetails(ByVal UpdateDataSet As System.Data.DataSet) As String
            ' Like UpdateProductsSet, sends a whole DataSet and returns the server's String reply,
            ' or Nothing if the reply is null.
            Dim results() As Object = Me.Invoke("UpdateOrderDetails", New Object() {UpdateDataSet})
            Return CType(results(0),String)
        End Function
        
        Public Function BeginUpdateOrderDetails(ByVal UpdateDataSet As System.Data.DataSet, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' As with every Begin member, callback runs on a worker thread, not necessarily the
            ' thread that called Begin.
            Return Me.BeginInvoke("UpdateOrderDetails", New Object() {UpdateDataSet}, callback, asyncState)
        End Function
        
        Public Function EndUpdateOrderDetails(ByVal asyncResult As System.IAsyncResult) As String
            ' Completes the call and unwraps the String; any server fault surfaces here rather
            ' than at the Begin call.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),String)
        End Function
    End Class
    
End Namespace
