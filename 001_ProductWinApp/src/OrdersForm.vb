Option Strict

Public Class OrdersForm

	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

		'Add any initialization after the InitializeComponent() call
		' Mono's DataGrid throws when it loses focus with no data source, so it starts on an empty table.
		OrdersGrid.DataSource = New Data.DataTable
	End Sub

	Private OrdersSet As Data.DataSet

	Private Sub ReloadDB()
		Dim webProxy As New ProductsWebSrv.Products()
		OrdersSet = webProxy.GetOrders()
		OrdersGrid.SetDataBinding(OrdersSet, "orders")
	End Sub

	Private Sub RefreshBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RefreshBtn.Click
		ReloadDB()
	End Sub

	Private Sub BtnEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnEdit.Click
		Dim webProxy As New ProductsWebSrv.Products()
		' Nothing until Refresh has run once.
		If OrdersSet Is Nothing Then
			Exit Sub
		End If
		' Same source and member as the grid binding, so Position is the selected row; -1 means
		' none.
		Dim ordercurrencymanager As CurrencyManager = CType(Me.BindingContext(OrdersSet, "orders"), CurrencyManager)
		If ordercurrencymanager.Position = -1 Then
			Exit Sub
		End If
		Dim orderrowview As Data.DataRowView = CType(ordercurrencymanager.Current, Data.DataRowView)
		Dim detailset As Data.DataSet
		detailset = webProxy.GetDetails(CInt(orderrowview("orderid")))
		If detailset.Tables("orders").Rows.Count = 0 Then
			MsgBox("該当の明細がありません")
			Exit Sub
		End If
		' Detail rows join OrdersSet so the dialog reads order and details from one set.
		' The dialog lists the whole details table, so lines merged for an earlier order are cleared first.
		OrdersSet.Tables("details").Clear()
		OrdersSet.Merge(detailset)
		Dim productdetailform As New DetailsForm()
		productdetailform.SetDetailSet(OrdersSet, OrdersSet.Tables("orders").Rows.IndexOf(orderrowview.Row))
		productdetailform.ShowDialog()
	End Sub
End Class
