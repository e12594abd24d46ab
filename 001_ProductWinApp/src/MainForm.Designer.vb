Option Strict

Partial Class MainForm
	Inherits System.Windows.Forms.Form

	'Form overrides dispose to clean up the component list.
	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
			If Not (components Is Nothing) Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(disposing)
	End Sub

	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer

	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.  
	'Do not modify it using the code editor.
	Friend WithEvents TopMenu As System.Windows.Forms.MainMenu
	Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
	Friend WithEvents MenuViewProduct As System.Windows.Forms.MenuItem
	Friend WithEvents MenuViewOrder As System.Windows.Forms.MenuItem

	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.TopMenu = New System.Windows.Forms.MainMenu
		Me.MenuItem2 = New System.Windows.Forms.MenuItem
		Me.MenuViewProduct = New System.Windows.Forms.MenuItem
		Me.MenuViewOrder = New System.Windows.Forms.MenuItem
		'
		'TopMenu
		'
		Me.TopMenu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem2})
		'
		'MenuItem2
		'
		Me.MenuItem2.Index = 0
		Me.MenuItem2.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuViewProduct, Me.MenuViewOrder})
		Me.MenuItem2.Text = "ウィンドウ(&W)"
		'
		'MenuViewProduct
		'
		Me.MenuViewProduct.Index = 0
		Me.MenuViewProduct.Text = "商品一覧"
		'
		'MenuViewOrder
		'
		Me.MenuViewOrder.Index = 1
		Me.MenuViewOrder.Text = "注文一覧"
		'
		'MainForm
		'
		Me.AutoScaleBaseSize = New System.Drawing.Size(5, 12)
		Me.ClientSize = New System.Drawing.Size(552, 441)
		Me.IsMdiContainer = True
		Me.Menu = Me.TopMenu
		Me.Name = "MainForm"
		Me.Text = "商品一覧"

	End Sub

End Class
