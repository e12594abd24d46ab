''' <summary>
''' The Windows Forms client driven through MainForm's menu and the forms' buttons,
''' on the display in DISPLAY, against the running service (hosting/start.sh). Each test makes its own rows.
''' </summary>
Public Class ClientTests
    ''' <summary>
    ''' This shared proxy prepares rows before the UI runs and checks the server afterwards.
    ''' </summary>
    Private Shared ReadOnly Srv As New ProductsWebSrv.Products

    ''' <summary>Runs body on a new STA thread with a shown MainForm and rethrows what it threw.</summary>
    Private Shared Sub OnUI(ByVal body As Action(Of MainForm))
        ' Windows Forms needs a single-threaded apartment, so each test runs on a fresh STA thread
        ' with its own MainForm. Any exception there, assertions included, is kept in err rather
        ' than ending the thread.
        Dim err As Exception = Nothing
        Dim th As New Threading.Thread(Sub()
                                           Dim main As New MainForm()
                                           Try
                                               main.Show()
                                               body(main)
                                           Catch ex As Exception
                                               err = ex
                                           End Try
                                           ' The form is disposed whether the body passed or
                                           ' failed, before the thread ends.
                                           main.Dispose()
                                       End Sub)
        th.SetApartmentState(Threading.ApartmentState.STA)
        th.Start()
        th.Join()
        ' The exception is rethrown on the test thread with its original stack trace, so xUnit
        ' reports the failed assertion.
        If err IsNot Nothing Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(err).Throw()
    End Sub

    ''' <summary>
    ''' Clicks a button or menu item; a modal window it opens is closed (a DetailsForm by its OK button)
    ''' and returned, Nothing when none opened.
    ''' </summary>
    Private Shared Function Click(ByVal item As Object) As Form
        ' PerformClick does not return while a modal window it opened is shown. A Tick handler
        ' that runs during that modal loop therefore looks for the window and closes it.
        Dim seen As Form = Nothing
        Using t As New Timer With {.Interval = 100}
            AddHandler t.Tick, Sub()
                                   For Each f As Form In Application.OpenForms
                                       If f.Modal Then seen = f
                                   Next
                                   ' When no modal form is open yet, the handler returns and the
                                   ' timer keeps polling every 100 ms.
                                   If seen Is Nothing Then Return
                                   ' The timer stops before the close, so it cannot act on another
                                   ' window opened during the same click.
                                   t.Stop()
                                   ' A DetailsForm is closed through its OK button so its
                                   ' DialogResult can be checked. Any other modal window, such as
                                   ' a message box, is just closed.
                                   If TypeOf seen Is DetailsForm Then CType(seen, DetailsForm).BtnOK.PerformClick() Else seen.Close()
                               End Sub
            t.Start()
            item.PerformClick()
        End Using
        ' The returned window is already closed. Nothing means no dialog appeared, and the tests
        ' use that to assert that a sync showed no message.
        Return seen
    End Function

    ''' <summary>The text of a message box (Mono's MessageBoxForm keeps it in msgbox_text).</summary>
    Private Shared Function MsgText(ByVal box As Form) As String
        ' The text is read by reflection from a non-public field, which only works with a form
        ' that has msgbox_text.
        Return CStr(box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(box))
    End Function

    Private Shared Function NewName() As String
        Return "w" & Guid.NewGuid().ToString("N").Substring(0, 20)
    End Function

    Private Shared Function AddProduct() As String
        Dim name As String = NewName()
        Assert.True(Srv.AddProduct(name, 100D, "winapp"))
        Return name
    End Function

    Private Shared Function Find(ByVal t As DataTable, ByVal name As String) As DataRow
        ' The name is placed in the filter as is, which works because the names made here are
        ' letters and hex digits only.
        Dim rows() As DataRow = t.Select("productname = '" & name & "'")
        Return If(rows.Length = 0, Nothing, rows(0))
    End Function

    Private Shared Function ServerRow(ByVal name As String) As DataRow
        Return Find(Srv.GetProductsByEqualName(name).Tables("products"), name)
    End Function

    ''' <summary>An order with lines given as price, num pairs.</summary>
    Private Shared Function AddOrder(ByVal customer As String, ParamArray lines() As Decimal) As Integer
        ' Each line gets a product of its own, added through AddProduct.
        Dim id As Integer = Srv.AddOrder(customer, "100-0001", "東京", "03", "winapp")
        Dim ds As DataSet = Srv.GetDetails(id)
        For i As Integer = 0 To lines.Length - 1 Step 2
            ds.Tables("details").Rows.Add(New Object() {Nothing, id, ServerRow(AddProduct())("productid"), lines(i), lines(i + 1)})
        Next
        ' The DiffGram this returns is not checked here, so a refused line would go unnoticed.
        Srv.UpdateOrderDetails(ds)
        Return id
    End Function

    Private Shared Function OpenProducts(ByVal main As MainForm) As ProductsForm
        main.MenuViewProduct.PerformClick()
        Return CType(main.ActiveMdiChild, ProductsForm)
    End Function

    Private Shared Function Products(ByVal f As ProductsForm) As DataTable
        ' The products table is read from the grid's DataSet on each call, since a refresh may
        ' bind a different set. Tests therefore call this again after each refresh.
        Return CType(f.ProductsGrid.DataSource, DataSet).Tables("products")
    End Function

    <Fact> Public Sub WindowMenu_OpensProductsAndOrdersAsMdiChildren()
        OnUI(Sub(main)
                 main.MenuViewProduct.PerformClick()
                 main.MenuViewOrder.PerformClick()
                 Assert.Equal(2, main.MdiChildren.Length)
                 Assert.True(main.MdiChildren.OfType(Of ProductsForm).Single().Visible)
                 Assert.True(main.MdiChildren.OfType(Of OrdersForm).Single().Visible)
             End Sub)
    End Sub

    <Fact> Public Sub Sync_LoadsProducts_ThenSendsEditsAdditionsAndDeletions()
        Dim edited As String = AddProduct(), gone As String = AddProduct(), added As String = NewName()
        OnUI(Sub(main)
                 Dim f As ProductsForm = OpenProducts(main)
                 ' The first refresh loads the list, and Nothing from Click means no message box
                 ' appeared.
                 Assert.Null(Click(f.RefreshBtn))
                 Dim t As DataTable = Products(f)
                 Find(t, edited)("price") = 777D
                 Find(t, gone).Delete()
                 Dim row As DataRow = t.Rows.Add(New Object() {Nothing, added, 5D})
                 ' The test expects a locally added row to get a negative productid until the
                 ' server assigns one.
                 Assert.True(CInt(row("productid")) < 0)
                 ' This refresh sends the edit, deletion and addition and reloads the list.
                 ' Afterwards the new row has a positive id, and GetChanges returning Nothing
                 ' shows nothing is left pending.
                 Assert.Null(Click(f.RefreshBtn))
                 t = Products(f)
                 Assert.Equal(777D, CDec(Find(t, edited)("price")))
                 Assert.Null(Find(t, gone))
                 Assert.True(CInt(Find(t, added)("productid")) > 0)
                 Assert.Null(t.DataSet.GetChanges())
             End Sub)
        ' The server checks run after OnUI has joined the UI thread.
        Assert.Equal(777D, CDec(ServerRow(edited)("price")))
        Assert.Null(ServerRow(gone))
        Assert.NotNull(ServerRow(added))
    End Sub

    <Fact> Public Sub Sync_MarksRowsTheServerRefused_AndDropsRowsDeletedThere()
        Dim stale As String = AddProduct(), gone As String = AddProduct()
        OnUI(Sub(main)
                 Dim f As ProductsForm = OpenProducts(main)
                 Click(f.RefreshBtn)
                 Find(Products(f), stale)("price") = 1D
                 Find(Products(f), gone)("price") = 1D
                 Dim s As DataRow = ServerRow(stale), g As DataRow = ServerRow(gone)
                 ' Updating stale and deleting gone on the server after the load makes the form's
                 ' copies outdated, so both client edits should be refused.
                 Assert.True(Srv.UpdateProduct(s("productid"), s("version"), stale, 2D, "server"))
                 Assert.True(Srv.DeleteProduct(g("productid"), g("version")))
                 ' The refresh is expected to show a message box with exactly this text.
                 Assert.Equal("いくつかのデータを書き込めませんでした", MsgText(Click(f.RefreshBtn)))
                 Dim t As DataTable = Products(f)
                 ' A refused row keeps a non-empty RowError and shows the server's price of 2. A
                 ' row deleted on the server is dropped, not kept.
                 Assert.NotEqual("", Find(t, stale).RowError)
                 Assert.Equal(2D, CDec(Find(t, stale)("price")))
                 Assert.Null(Find(t, gone))
             End Sub)
    End Sub

    <Fact> Public Sub Sync_FromALoadedSetWithNoProducts_StartsFromTheBeginning()
        Dim kept As String = AddProduct(), added As String = NewName()
        OnUI(Sub(main)
                 Dim f As ProductsForm = OpenProducts(main)
                 Click(f.RefreshBtn)
                 ' DataTable.Clear removes the rows without marking them deleted, so the saved set
                 ' holds no products and no deletions to send.
                 Products(f).Clear()
                 Click(f.SaveBtn)
                 Click(f.LoadBtn)
                 Products(f).Rows.Add(New Object() {Nothing, added, 6D})
                 ' After loading that empty set, the refresh is expected to send the addition and
                 ' fetch every product again, kept included.
                 Assert.Null(Click(f.RefreshBtn))
                 Assert.True(CInt(Find(Products(f), added)("productid")) > 0)
                 Assert.NotNull(Find(Products(f), kept))
             End Sub)
    End Sub

    <Fact> Public Sub SaveThenLoad_BringsBackRowsWithPendingChanges_WhichSyncSends()
        Dim edited As String = AddProduct(), added As String = NewName()
        OnUI(Sub(main)
                 Dim f As ProductsForm = OpenProducts(main)
                 ' Saving before anything has been loaded is expected to show no message box.
                 Assert.Null(Click(f.SaveBtn))
                 Click(f.RefreshBtn)
                 Dim t As DataTable = Products(f)
                 Find(t, edited)("price") = 333D
                 t.Rows.Add(New Object() {Nothing, added, 4D})
                 Click(f.SaveBtn)
                 ' A second ProductsForm, with nothing loaded yet, receives the saved file.
                 Dim g As ProductsForm = OpenProducts(main)
                 Click(g.LoadBtn)
                 Dim l As DataTable = Products(g)
                 Assert.Equal(t.Rows.Count, l.Rows.Count)
                 Assert.Equal(333D, CDec(Find(l, edited)("price")))
                 ' The load brings back both row versions, so the edited row is still a change
                 ' from 100 to 333 and the new row is still Added, and the refresh below sends
                 ' both.
                 Assert.Equal(100D, CDec(Find(l, edited)("price", DataRowVersion.Original)))
                 Assert.Equal(DataRowState.Added, Find(l, added).RowState)
                 Assert.Null(Click(g.RefreshBtn))
             End Sub)
        Assert.Equal(333D, CDec(ServerRow(edited)("price")))
        Assert.NotNull(ServerRow(added))
    End Sub

    <Fact> Public Sub OrdersRefresh_ListsOrdersWithTotals()
        Dim customer As String = NewName()
        Dim id As Integer = AddOrder(customer, 500D, 2D, 100D, 3D)
        OnUI(Sub(main)
                 main.MenuViewOrder.PerformClick()
                 Dim f As OrdersForm = CType(main.ActiveMdiChild, OrdersForm)
                 Click(f.RefreshBtn)
                 ' Rows.Find by id assumes orderid is the orders table's primary key.
                 Dim row As DataRow = CType(f.OrdersGrid.DataSource, DataSet).Tables("orders").Rows.Find(id)
                 Assert.Equal(customer, row("customername"))
                 Assert.Equal(1300D, CDec(row("total")))
             End Sub)
    End Sub

    <Fact> Public Sub Details_ShowsOrderSelectedInASortedList_OKCloses_AndDeletedOrderGivesMessage()
        Dim customer As String = NewName()
        Dim other As Integer = AddOrder(NewName(), 1D, 1D)
        Dim id As Integer = AddOrder(customer, 500D, 2D, 100D, 3D)
        OnUI(Sub(main)
                 main.MenuViewOrder.PerformClick()
                 Dim f As OrdersForm = CType(main.ActiveMdiChild, OrdersForm)
                 Click(f.RefreshBtn)
                 Dim orders As CurrencyManager = CType(f.BindingContext(f.OrdersGrid.DataSource, "orders"), CurrencyManager)
                 ' The list shown by the grid is sorted by descending orderid, so a grid index no
                 ' longer matches the row's place in the table.
                 CType(orders.List, DataView).Sort = "orderid DESC"
                 ' select_ finds the view position of the given orderid and makes it the grid's
                 ' current row.
                 Dim select_ = Sub(orderid As Integer) f.OrdersGrid.CurrentRowIndex = Enumerable.Range(0, orders.Count).First(Function(i) CInt(CType(orders.List(i), DataRowView)("orderid")) = orderid)
                 select_(other)
                 ' Another order is opened and closed first, so the second dialog must show the
                 ' newly selected order rather than the previous one.
                 Click(f.BtnEdit)
                 select_(id)
                 Dim d As DetailsForm = CType(Click(f.BtnEdit), DetailsForm)
                 Assert.Equal(DialogResult.OK, d.DialogResult)
                 Assert.False(d.Visible)
                 Assert.Equal(CStr(id), d.orderidText.Text)
                 Assert.Equal(customer, d.customernameText.Text)
                 ' The total shown is expected to be 500 × 2 + 100 × 3 = 1300, and the details
                 ' grid should hold those two lines.
                 Assert.Equal(1300D, CDec(d.totalText.Text))
                 Dim lines As BindingManagerBase = d.BindingContext(d.DetailsGrid.DataSource, d.DetailsGrid.DataMember)
                 Assert.Equal(2, lines.Count)
                 Dim version As Object = Srv.GetOrders().Tables("orders").Rows.Find(id)("version")
                 Assert.True(Srv.DeleteOrder(id, version))
                 ' Once the order is deleted on the server, Edit is expected to show a message box
                 ' with this text instead of a DetailsForm.
                 Assert.Equal("該当の明細がありません", MsgText(Click(f.BtnEdit)))
             End Sub)
    End Sub
End Class
