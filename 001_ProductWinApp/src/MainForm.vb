Option Strict

Public Class MainForm

	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

		'Add any initialization after the InitializeComponent() call
	End Sub

	Dim frmProducts As ProductsForm = Nothing
	Dim frmOrders As OrdersForm = Nothing


	''' <summary>
	''' Each click opens a new child window; the field keeps only the latest one, earlier windows
	''' stay open.
	''' </summary>
	Private Sub MenuViewProduct_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuViewProduct.Click
		frmProducts = New ProductsForm()
		frmProducts.MdiParent = Me
		frmProducts.Show()
	End Sub

	Private Sub MenuViewOrder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuViewOrder.Click
		frmOrders = New OrdersForm()
		frmOrders.MdiParent = Me
		frmOrders.Show()
	End Sub
End Class
