// C# form of the SOAP proxy that 003 holds in VB (src/ProductsWebSrv/Products.vb), with only the
// operations the pages call, in their blocking form.
namespace ProductWebApp.ProductsWebSrv {
    using System;
    using System.ComponentModel;
    using System.Data;
    using System.Diagnostics;
    using System.Web.Services;
    using System.Web.Services.Protocols;
    using System.Xml.Serialization;
    
    [System.Web.Services.WebServiceBindingAttribute(Name="ProductsSoap", Namespace="http://example.co.jp/ProductWebSrv/Products")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class Products : System.Web.Services.Protocols.SoapHttpClientProtocol {
        
        public Products() {
            string urlSetting = System.Configuration.ConfigurationSettings.AppSettings["ProductWebApp.ProductsWebSrv.Products"];
            if ((urlSetting != null)) {
                this.Url = (urlSetting + "");
            }
            else {
                this.Url = "http://localhost/ProductWebSrv/Products.asmx";
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://example.co.jp/ProductWebSrv/Products/GetProducts", RequestNamespace="http://example.co.jp/ProductWebSrv/Products", ResponseNamespace="http://example.co.jp/ProductWebSrv/Products", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public System.Data.DataSet GetProducts() {
            object[] results = this.Invoke("GetProducts", new object[] {});
            return ((System.Data.DataSet)(results[0]));
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://example.co.jp/ProductWebSrv/Products/DeleteProduct", RequestNamespace="http://example.co.jp/ProductWebSrv/Products", ResponseNamespace="http://example.co.jp/ProductWebSrv/Products", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public bool DeleteProduct(int productid, [System.Xml.Serialization.XmlElementAttribute(DataType="base64Binary")] byte[] version) {
            object[] results = this.Invoke("DeleteProduct", new object[] {productid, version});
            return ((bool)(results[0]));
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://example.co.jp/ProductWebSrv/Products/AddProduct", RequestNamespace="http://example.co.jp/ProductWebSrv/Products", ResponseNamespace="http://example.co.jp/ProductWebSrv/Products", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public bool AddProduct(string productname, decimal price, string comment) {
            object[] results = this.Invoke("AddProduct", new object[] {productname, price, comment});
            return ((bool)(results[0]));
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://example.co.jp/ProductWebSrv/Products/UpdateProduct", RequestNamespace="http://example.co.jp/ProductWebSrv/Products", ResponseNamespace="http://example.co.jp/ProductWebSrv/Products", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public bool UpdateProduct(int productid, [System.Xml.Serialization.XmlElementAttribute(DataType="base64Binary")] byte[] version, string newproductname, decimal newprice, string newcomment) {
            object[] results = this.Invoke("UpdateProduct", new object[] {productid, version, newproductname, newprice, newcomment});
            return ((bool)(results[0]));
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://example.co.jp/ProductWebSrv/Products/GetOrders", RequestNamespace="http://example.co.jp/ProductWebSrv/Products", ResponseNamespace="http://example.co.jp/ProductWebSrv/Products", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public System.Data.DataSet GetOrders() {
            object[] results = this.Invoke("GetOrders", new object[] {});
            return ((System.Data.DataSet)(results[0]));
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://example.co.jp/ProductWebSrv/Products/DeleteOrder", RequestNamespace="http://example.co.jp/ProductWebSrv/Products", ResponseNamespace="http://example.co.jp/ProductWebSrv/Products", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public bool DeleteOrder(int orderid, [System.Xml.Serialization.XmlElementAttribute(DataType="base64Binary")] byte[] version) {
            object[] results = this.Invoke("DeleteOrder", new object[] {orderid, version});
            return ((bool)(results[0]));
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://example.co.jp/ProductWebSrv/Products/AddOrder", RequestNamespace="http://example.co.jp/ProductWebSrv/Products", ResponseNamespace="http://example.co.jp/ProductWebSrv/Products", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public int AddOrder(string customername, string zip, string address, string tel, string comment) {
            object[] results = this.Invoke("AddOrder", new object[] {customername, zip, address, tel, comment});
            return ((int)(results[0]));
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://example.co.jp/ProductWebSrv/Products/UpdateOrder", RequestNamespace="http://example.co.jp/ProductWebSrv/Products", ResponseNamespace="http://example.co.jp/ProductWebSrv/Products", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public bool UpdateOrder(int orderid, [System.Xml.Serialization.XmlElementAttribute(DataType="base64Binary")] byte[] version, string newcustomername, string newzip, string newaddress, string newtel, string newcomment) {
            object[] results = this.Invoke("UpdateOrder", new object[] {orderid, version, newcustomername, newzip, newaddress, newtel, newcomment});
            return ((bool)(results[0]));
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://example.co.jp/ProductWebSrv/Products/GetDetails", RequestNamespace="http://example.co.jp/ProductWebSrv/Products", ResponseNamespace="http://example.co.jp/ProductWebSrv/Products", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public System.Data.DataSet GetDetails(int orderid) {
            object[] results = this.Invoke("GetDetails", new object[] {orderid});
            return ((System.Data.DataSet)(results[0]));
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://example.co.jp/ProductWebSrv/Products/GetProductsByName", RequestNamespace="http://example.co.jp/ProductWebSrv/Products", ResponseNamespace="http://example.co.jp/ProductWebSrv/Products", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public System.Data.DataSet GetProductsByName(string productname) {
            object[] results = this.Invoke("GetProductsByName", new object[] {productname});
            return ((System.Data.DataSet)(results[0]));
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://example.co.jp/ProductWebSrv/Products/GetProductsByEqualName", RequestNamespace="http://example.co.jp/ProductWebSrv/Products", ResponseNamespace="http://example.co.jp/ProductWebSrv/Products", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public System.Data.DataSet GetProductsByEqualName(string productname) {
            object[] results = this.Invoke("GetProductsByEqualName", new object[] {productname});
            return ((System.Data.DataSet)(results[0]));
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://example.co.jp/ProductWebSrv/Products/UpdateOrderDetails", RequestNamespace="http://example.co.jp/ProductWebSrv/Products", ResponseNamespace="http://example.co.jp/ProductWebSrv/Products", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public string UpdateOrderDetails(System.Data.DataSet UpdateDataSet) {
            object[] results = this.Invoke("UpdateOrderDetails", new object[] {UpdateDataSet});
            return ((string)(results[0]));
        }
    }
}
