''' <summary>
''' The service's typed DataSet: tables products, orders and details as ProductDataSet.xsd
''' describes them, with their keys and negative auto-increment ids for rows a client adds.
''' </summary>
Public Class ProductDataSet
    Inherits DataSet

    Public Sub New()
        MyBase.New()
        ReadXmlSchema(GetType(ProductDataSet).Assembly.GetManifestResourceStream("ProductWebSrv.ProductDataSet.xsd"))
    End Sub
End Class
