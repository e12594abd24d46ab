''' <summary>
''' Every web method through the SOAP proxy, against the running service and database.
''' Each test makes its own rows, named uniquely.
''' </summary>
Public Class ProductsServiceTests
    ''' <summary>
    ''' Each test calls the web methods through a fresh proxy, so the service and its database must
    ''' already be running.
    ''' </summary>
    Private ReadOnly Srv As New ProductsWebSrv.Products

    Private Shared Function NewName() As String
        Return "t" & Guid.NewGuid().ToString("N").Substring(0, 20)
    End Function

    ''' <summary>
    ''' The row is read back by exact name right after the add, so it carries the server's productid
    ''' and version for later updates and deletes.
    ''' </summary>
    Private Function AddProductRow(ByVal name As String, Optional ByVal price As Decimal = 100D) As DataRow
        Assert.True(Srv.AddProduct(name, price, "c"))
        Return Srv.GetProductsByEqualName(name).Tables("products").Rows(0)
    End Function

    Private Function ProductByName(ByVal name As String) As DataRow()
        Return Srv.GetProductsByEqualName(name).Tables("products").Select()
    End Function

    ''' <summary>
    ''' Orders are filtered on the client side, and Nothing signals that the order is absent, for
    ''' example after DeleteOrder.
    ''' </summary>
    Private Function OrderRow(ByVal id As Integer) As DataRow
        Dim rows As DataRow() = Srv.GetOrders().Tables("orders").Select("orderid=" & id)
        Return If(rows.Length = 0, Nothing, rows(0))
    End Function

    ''' <summary>
    ''' The update methods return the saved set as DiffGram text. Reading it into an empty clone of
    ''' the sent set's schema rebuilds the returned rows, with their row errors, for HasErrors and
    ''' GetErrors.
    ''' </summary>
    Private Shared Function Saved(ByVal ds As DataSet, ByVal diffgram As String) As DataSet
        Dim ret As DataSet = ds.Clone()
        ret.ReadXml(New StringReader(diffgram), XmlReadMode.DiffGram)
        Return ret
    End Function

    ''' <summary>Adds lines of (price, num) to an order through UpdateOrderDetails.</summary>
    Private Sub AddLines(ByVal orderid As Integer, ByVal product As DataRow, ParamArray lines As Decimal())
        ' Starting from the order's current details makes the added rows the only changes sent.
        ' Lines come in pairs, so (500, 2, 100, 3) gives a line of price 500, num 2 and a line of
        ' price 100, num 3.
        Dim ds As DataSet = Srv.GetDetails(orderid)
        For i As Integer = 0 To lines.Length - 1 Step 2
            Dim r As DataRow = ds.Tables("details").NewRow()
            r("reforderid") = orderid
            r("refproductid") = product("productid")
            r("price") = lines(i)
            ' The count arrives as Decimal through the ParamArray, so CInt converts it before it
            ' is stored.
            r("num") = CInt(lines(i + 1))
            ds.Tables("details").Rows.Add(r)
        Next
        ' A returned set without errors means that every line was saved.
        Assert.False(Saved(ds, Srv.UpdateOrderDetails(ds)).HasErrors)
    End Sub

    <Fact> Public Sub AddProduct_GetProducts_ListsLiveProductsByID()
        Dim name As String = NewName()
        Assert.True(Srv.AddProduct(name, 123.45D, "comment"))
        Dim rows As DataRowCollection = Srv.GetProducts().Tables("products").Rows
        Dim found As DataRow = Nothing
        For i As Integer = 0 To rows.Count - 1
            Assert.False(CBool(rows(i)("deleted")))
            ' IDs must strictly increase down the list, and no row may be marked deleted, so
            ' GetProducts is expected to list only live products, ordered by productid.
            If i > 0 Then Assert.True(CInt(rows(i)("productid")) > CInt(rows(i - 1)("productid")))
            If CStr(rows(i)("productname")) = name Then found = rows(i)
        Next
        Assert.Equal(123.45D, CDec(found("price")))
        ' The version column is expected to be an 8-byte array, and the update and delete calls
        ' are given this value.
        Assert.Equal(8, CType(found("version"), Byte()).Length)
    End Sub

    <Fact> Public Sub UpdateProduct_DeleteProduct_RefuseStaleVersion_AndSoftDelete()
        Dim row As DataRow = AddProductRow(NewName())
        Dim id As Integer = CInt(row("productid"))
        Dim renamed As String = NewName()
        Assert.True(Srv.UpdateProduct(id, row("version"), renamed, 200D, "x"))
        ' The successful update changed the version, so both this update and the delete below fail
        ' with the old one.
        Assert.False(Srv.UpdateProduct(id, row("version"), "stale", 1D, "stale"))
        Assert.False(Srv.DeleteProduct(id, row("version")))
        Dim cur As DataRow = ProductByName(renamed)(0)
        Assert.Equal(200D, CDec(cur("price")))
        Assert.Equal("x", cur("comment"))
        ' An id of -1 matches no product, so the delete is refused even with a current version.
        Assert.False(Srv.DeleteProduct(-1, cur("version")))
        Assert.True(Srv.DeleteProduct(id, cur("version")))
        Assert.Empty(Srv.GetProducts().Tables("products").Select("productid=" & id))
        ' The deleted product has left GetProducts, but GetProductsLastUpdate from its last seen
        ' lastupdate still returns it, flagged deleted.
        Dim since As DataRow() = Srv.GetProductsLastUpdate(CDate(cur("lastupdate"))).Tables("products").Select("productid=" & id)
        Assert.True(CBool(since(0)("deleted")))
    End Sub

    <Fact> Public Sub UpdateProductsSet_CommitsRows_AndReturnsStaleRowWithError()
        Dim a As DataRow = AddProductRow(NewName()), b As DataRow = AddProductRow(NewName()), c As DataRow = AddProductRow(NewName())
        Dim ds As DataSet = Srv.GetProducts()
        Dim t As DataTable = ds.Tables("products")
        ' Changing b on the server after ds was fetched makes b's copy in ds stale, so b's edit is
        ' the one expected to be refused.
        Assert.True(Srv.UpdateProduct(CInt(b("productid")), b("version"), CStr(b("productname")), 1D, "other"))
        t.Rows.Find(a("productid"))("price") = 555D
        t.Rows.Find(b("productid"))("price") = 666D
        t.Rows.Find(c("productid")).Delete()
        Dim added As String = NewName()
        Dim n As DataRow = t.NewRow()
        n("productname") = added
        n("price") = 7D
        t.Rows.Add(n)
        ' GetChanges keeps only a's and b's edits, c's deletion and the new row, and only those
        ' are sent.
        Dim changes As DataSet = ds.GetChanges()
        Dim errs As DataRow() = Saved(changes, Srv.UpdateProductsSet(changes)).Tables("products").GetErrors()
        ' Only b comes back with an error. The other three changes are still committed, and b
        ' keeps the server's price of 1, so one stale row does not stop the rest of the batch.
        Assert.Single(errs)
        Assert.Equal(b("productid"), errs(0)("productid"))
        Assert.Equal(555D, CDec(ProductByName(CStr(a("productname")))(0)("price")))
        Assert.Equal(1D, CDec(ProductByName(CStr(b("productname")))(0)("price")))
        Assert.Empty(ProductByName(CStr(c("productname"))))
        Assert.Equal(7D, CDec(ProductByName(added)(0)("price")))
    End Sub

    <Fact> Public Sub GetProductsByName_And_ByEqualName_FindLiveProducts()
        Dim key As String = NewName()
        Dim full As DataRow = AddProductRow("a" & key & "z")
        Dim gone As DataRow = AddProductRow("b" & key)
        Assert.True(Srv.DeleteProduct(CInt(gone("productid")), gone("version")))
        ' The key sits inside "a"&key&"z" and at the end of the deleted "b"&key. The substring
        ' search is expected to skip the deleted product, leaving one row.
        Dim found As DataRowCollection = Srv.GetProductsByName(key).Tables("products").Rows
        Assert.Single(found)
        Assert.Equal(full("productid"), found(0)("productid"))
        ' The equal-name search needs the whole name, so key alone finds nothing.
        Assert.Empty(ProductByName(key))
        Assert.Single(ProductByName("a" & key & "z"))
    End Sub

    <Fact> Public Sub AddOrder_GetOrders_GetDetails_TotalOverLiveLines()
        Dim product As DataRow = AddProductRow(NewName(), 500D)
        Dim id As Integer = Srv.AddOrder(NewName(), "100-0001", "Tokyo", "03-0000", "c")
        Assert.Equal(0D, CDec(OrderRow(id)("total")))
        ' The lines are 500 × 2 = 1000 and 100 × 3 = 300, so the total goes from 0 to 1300.
        AddLines(id, product, 500D, 2D, 100D, 3D)
        Assert.Equal(1300D, CDec(OrderRow(id)("total")))
        Dim det As DataSet = Srv.GetDetails(id)
        Assert.Single(det.Tables("orders").Rows)
        ' Sorting by subtotal puts the 300 line first and the 1000 line second. Each line is
        ' expected to carry its product's name.
        Dim lines As DataRow() = det.Tables("details").Select("", "subtotal")
        Assert.Equal(2, lines.Length)
        Assert.Equal(300D, CDec(lines(0)("subtotal")))
        Assert.Equal(product("productname"), lines(1)("productname"))
    End Sub

    <Fact> Public Sub UpdateOrder_DeleteOrder_RefuseStaleVersion_AndDeleteEmptiesDetails()
        Dim product As DataRow = AddProductRow(NewName())
        Dim id As Integer = Srv.AddOrder(NewName(), "1", "a", "t", "c")
        AddLines(id, product, 100D, 1D)
        Dim old As DataRow = OrderRow(id)
        Dim renamed As String = NewName()
        Assert.True(Srv.UpdateOrder(id, old("version"), renamed, "2", "b", "u", "d"))
        Assert.False(Srv.UpdateOrder(id, old("version"), "stale", "", "", "", ""))
        Assert.False(Srv.DeleteOrder(id, old("version")))
        Dim cur As DataRow = OrderRow(id)
        Assert.Equal(renamed, cur("customername"))
        Assert.Equal(100D, CDec(cur("total")))
        Assert.True(Srv.DeleteOrder(id, cur("version")))
        Assert.Null(OrderRow(id))
        ' A deleted order leaves both tables empty, so its lines are expected to be removed with
        ' it.
        Dim det As DataSet = Srv.GetDetails(id)
        Assert.Empty(det.Tables("orders").Rows)
        Assert.Empty(det.Tables("details").Rows)
    End Sub

    <Fact> Public Sub UpdateOrderDetails_CommitsRows_AndReturnsStaleRowWithError()
        Dim product As DataRow = AddProductRow(NewName())
        Dim id As Integer = Srv.AddOrder(NewName(), "1", "a", "t", "c")
        AddLines(id, product, 10D, 1D, 20D, 1D, 30D, 1D)
        ' Both sets start from the same state. Saving first changes the price-10 line, which makes
        ' second's copy of that line stale while its other rows stay current.
        Dim first As DataSet = Srv.GetDetails(id), second As DataSet = Srv.GetDetails(id)
        first.Tables("details").Select("price=10")(0)("num") = 5
        Assert.False(Saved(first, Srv.UpdateOrderDetails(first)).HasErrors)
        Dim renamed As String = NewName()
        second.Tables("orders").Rows(0)("customername") = renamed
        second.Tables("details").Select("price=10")(0)("num") = 9
        second.Tables("details").Select("price=20")(0)("num") = 2
        second.Tables("details").Select("price=30")(0).Delete()
        Dim errs As DataRow() = Saved(second, Srv.UpdateOrderDetails(second)).Tables("details").GetErrors()
        Assert.Single(errs)
        Assert.Equal(10D, CDec(errs(0)("price")))
        Assert.Equal(renamed, OrderRow(id)("customername"))
        ' The price-10 line keeps num 5 from first, the price-20 line now has num 2, and the
        ' price-30 line is gone, so the total is 50 + 40 = 90.
        Assert.Equal(10D * 5 + 20D * 2, CDec(OrderRow(id)("total")))
        ' An id of -1 gives the tables' schema with no rows, and the test builds a brand-new order
        ' in it.
        Dim batch As DataSet = Srv.GetDetails(-1)
        ' Nothing in the first column lets the table assign a local orderid. The detail row points
        ' to that id, and the returned set carries the server's id, with a total of 7 × 3 = 21.
        Dim order As DataRow = batch.Tables("orders").Rows.Add(New Object() {Nothing, NewName()})
        batch.Tables("details").Rows.Add(New Object() {Nothing, order("orderid"), product("productid"), 7D, 3})
        Dim newid As Object = Saved(batch, Srv.UpdateOrderDetails(batch)).Tables("orders").Rows(0)("orderid")
        Assert.Equal(21D, CDec(OrderRow(newid)("total")))
    End Sub
End Class
