Imports System.Data.SqlClient

Imports MyDBControl

Partial Public Class DetailsForm

	Private DetailSet As DataSet
	Private EditPos As Integer

	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

	End Sub

	''' <summary>
	''' Call only once per form, because each call adds new Text bindings and binding the same
	''' property twice throws. rowindex is the index of the orders row to show.
	''' </summary>
	Public Sub SetDetailSet(ByVal dSet As DataSet, ByVal rowindex As Integer)
		Dim cm As CurrencyManager
		DetailSet = dSet
		EditPos = rowindex
		Me.orderidText.DataBindings.Add("Text", DetailSet.Tables("orders"), "orderid")
		Me.customernameText.DataBindings.Add("Text", DetailSet.Tables("orders"), "customername")
		Me.totalText.DataBindings.Add("Text", DetailSet.Tables("orders"), "total")
		Me.zipText.DataBindings.Add("Text", DetailSet.Tables("orders"), "zip")
		Me.addressText.DataBindings.Add("Text", DetailSet.Tables("orders"), "address")
		Me.telText.DataBindings.Add("Text", DetailSet.Tables("orders"), "tel")
		Me.commentText.DataBindings.Add("Text", DetailSet.Tables("orders"), "comment")

		Me.DetailsGrid.SetDataBinding(DetailSet, "details")

		' The text boxes above share this CurrencyManager, so setting Position moves all of them
		' to row EditPos together.
		cm = DirectCast(Me.BindingContext(DetailSet.Tables("orders")), CurrencyManager)
		cm.Position = EditPos
	End Sub

	Private Sub BtnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnOK.Click
		Me.DialogResult = DialogResult.OK
		Me.Close()
	End Sub

	Private Sub BtnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
		Me.DialogResult = DialogResult.Cancel
		Me.Close()
	End Sub
End Class
