' OfficeCodeBehind driven as Excel calls it, on the Excel stand-in, and the SOAP proxy, against the
' running service (hosting/start.sh).
Public Class OfficeCodeBehindTests
    ''' <summary>
    ''' Field initializers run in order, so Sheet1 exists before the code is started against the
    ''' book, and, as the first sheet added, it becomes the book's active sheet.
    ''' </summary>
    Private ReadOnly book As New Workbook
    Private ReadOnly sheet As Worksheet = book.AddSheet("Sheet1")
    Private ReadOnly code As New OfficeCodeBehind
    Private ReadOnly srv As New Products

    ''' <summary>
    ''' xUnit makes a new instance for each test, so each test gets its own book, sheet and started
    ''' code. Rows added on the service are not undone and stay shared between tests.
    ''' </summary>
    Public Sub New()
        code._Startup(New Application, book)
        book.RaiseOpen()
    End Sub

    Private Function AddProduct() As String
        ' "xl" plus 12 hex digits of a new Guid gives a name that rows from other tests or runs
        ' are not expected to contain.
        Dim name As String = "xl" & Guid.NewGuid().ToString("N").Substring(0, 12)
        Assert.True(srv.AddProduct(name, 120D, "from excel test"))
        Return name
    End Function

    <Fact>
    Public Sub StartupFindControlCloseAndShutdown()
        ' A bare Object is enough because FindControl is checked only by reference, with
        ' Assert.Same.
        Dim button As New Object
        sheet.AddOLEObject("Button1", button)
        Dim other As Worksheet = book.AddSheet("Sheet2")

        Assert.Same(button, code.FindControl("Button1"))
        Assert.Same(button, code.FindControl("Button1", sheet))
        ' Sheet2 has no Button1, and the expected result is Nothing rather than the
        ' KeyNotFoundException that OLEObjects throws for an unknown name.
        Assert.Null(code.FindControl("Button1", other))
        Assert.True(book.Close())

        ' After _Shutdown, a followed link is expected to write nothing, so row 2 stays empty.
        code._Shutdown()
        book.FollowHyperlink(sheet, "A1")
        Assert.Null(sheet.Cells(2, 1).Value)
    End Sub

    <Fact>
    Public Sub FollowHyperlinkWritesMatchingProductsAndEmptiesRowsOfALongerList()
        ' The tag matches its own product and tag & "b", but not the third product's unrelated
        ' name, so the tag search finds exactly two rows.
        Dim tag As String = AddProduct()
        srv.AddProduct(tag & "b", 80D, "second")
        AddProduct()
        ' With A1 still empty, B1 lists all products. Row 4 is filled, so the later two-row result
        ' must also clear row 4.
        book.FollowHyperlink(sheet, "B1")
        Assert.NotNull(sheet.Cells(4, 5).Value)
        sheet.Range("A1").Value = tag

        book.FollowHyperlink(sheet, "A1")

        Dim rows As DataRowCollection = srv.GetProductsByName(tag).Tables("products").Rows
        Assert.Equal(2, rows.Count)
        Dim columns() As String = {"productid", "productname", "price", "comment", "lastupdate"}
        For i As Integer = 0 To 1
            For c As Integer = 0 To 4
                Assert.Equal(rows(i)(columns(c)), sheet.Cells(i + 2, c + 1).Value)
            Next
        Next
        For c As Integer = 1 To 5
            Assert.Null(sheet.Cells(4, c).Value)
        Next
    End Sub

    <Fact>
    Public Sub FollowHyperlinkToEmptyCellWritesAllProducts()
        AddProduct()
        ' B1 is never written, so the expected output is every product, one per row from row 2,
        ' followed by an empty cell.
        book.FollowHyperlink(sheet, "B1")

        Dim rows As DataRowCollection = srv.GetProducts().Tables("products").Rows
        For i As Integer = 0 To rows.Count - 1
            Assert.Equal(rows(i)("productid"), sheet.Cells(i + 2, 1).Value)
        Next
        Assert.Null(sheet.Cells(rows.Count + 2, 1).Value)
    End Sub

    <Fact>
    Public Sub GetProductsReturnsTheServiceProducts()
        Dim name As String = AddProduct()
        Assert.Single(code.GetProducts().Tables("products").Select("productname = '" & name & "'"))
    End Sub

    <Fact>
    Public Sub ProxyBeginEndReachesTheService()
        Dim name As String = "xl" & Guid.NewGuid().ToString("N").Substring(0, 12)
        ' Each End call blocks until its Begin call completes, so the product exists before
        ' GetProducts runs. The callback and state are both Nothing.
        Assert.True(srv.EndAddProduct(srv.BeginAddProduct(name, 50D, "async", Nothing, Nothing)))
        Dim ds As DataSet = srv.EndGetProducts(srv.BeginGetProducts(Nothing, Nothing))
        Assert.Single(ds.Tables("products").Select("productname = '" & name & "'"))
    End Sub
End Class
