Option Strict

Partial Class OrdersForm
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
	Friend WithEvents OrdersGrid As System.Windows.Forms.DataGrid
	Friend WithEvents DataGridTableStyle1 As System.Windows.Forms.DataGridTableStyle
	Friend WithEvents orderidColumn As System.Windows.Forms.DataGridTextBoxColumn
	Friend WithEvents customernameColumn As System.Windows.Forms.DataGridTextBoxColumn
	Friend WithEvents totalcolumn As System.Windows.Forms.DataGridTextBoxColumn
	Friend WithEvents zipColumn As System.Windows.Forms.DataGridTextBoxColumn
	Friend WithEvents commentColumn As System.Windows.Forms.DataGridTextBoxColumn
	Friend WithEvents addressColumn As System.Windows.Forms.DataGridTextBoxColumn
	Friend WithEvents telColumn As System.Windows.Forms.DataGridTextBoxColumn
	Friend WithEvents BtnEdit As System.Windows.Forms.Button
	Friend WithEvents orderdateColumn As System.Windows.Forms.DataGridTextBoxColumn
	Friend WithEvents lastupdateColumn As System.Windows.Forms.DataGridTextBoxColumn
	Friend WithEvents RefreshBtn As System.Windows.Forms.Button

	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.OrdersGrid = New System.Windows.Forms.DataGrid
		Me.DataGridTableStyle1 = New System.Windows.Forms.DataGridTableStyle
		Me.orderidColumn = New System.Windows.Forms.DataGridTextBoxColumn
		Me.customernameColumn = New System.Windows.Forms.DataGridTextBoxColumn
		Me.totalcolumn = New System.Windows.Forms.DataGridTextBoxColumn
		Me.zipColumn = New System.Windows.Forms.DataGridTextBoxColumn
		Me.addressColumn = New System.Windows.Forms.DataGridTextBoxColumn
		Me.telColumn = New System.Windows.Forms.DataGridTextBoxColumn
		Me.commentColumn = New System.Windows.Forms.DataGridTextBoxColumn
		Me.orderdateColumn = New System.Windows.Forms.DataGridTextBoxColumn
		Me.lastupdateColumn = New System.Windows.Forms.DataGridTextBoxColumn
		Me.RefreshBtn = New System.Windows.Forms.Button
		Me.BtnEdit = New System.Windows.Forms.Button
		CType(Me.OrdersGrid, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		'
		'OrdersGrid
		'
		Me.OrdersGrid.AllowNavigation = False
		Me.OrdersGrid.DataMember = ""
		Me.OrdersGrid.HeaderForeColor = System.Drawing.SystemColors.ControlText
		Me.OrdersGrid.Location = New System.Drawing.Point(8, 8)
		Me.OrdersGrid.Name = "OrdersGrid"
		Me.OrdersGrid.ParentRowsVisible = False
		Me.OrdersGrid.ReadOnly = True
		Me.OrdersGrid.Size = New System.Drawing.Size(704, 264)
		Me.OrdersGrid.TabIndex = 0
		Me.OrdersGrid.TableStyles.AddRange(New System.Windows.Forms.DataGridTableStyle() {Me.DataGridTableStyle1})
		'
		'DataGridTableStyle1
		'
		Me.DataGridTableStyle1.DataGrid = Me.OrdersGrid
		Me.DataGridTableStyle1.GridColumnStyles.AddRange(New System.Windows.Forms.DataGridColumnStyle() {Me.orderidColumn, Me.customernameColumn, Me.totalcolumn, Me.zipColumn, Me.addressColumn, Me.telColumn, Me.commentColumn, Me.orderdateColumn, Me.lastupdateColumn})
		Me.DataGridTableStyle1.HeaderForeColor = System.Drawing.SystemColors.ControlText
		Me.DataGridTableStyle1.MappingName = "orders"
		Me.DataGridTableStyle1.ReadOnly = True
		'
		'orderidColumn
		'
		Me.orderidColumn.Format = ""
		Me.orderidColumn.FormatInfo = Nothing
		Me.orderidColumn.HeaderText = "注文ID"
		Me.orderidColumn.MappingName = "orderid"
		Me.orderidColumn.Width = 75
		'
		'customernameColumn
		'
		Me.customernameColumn.Format = ""
		Me.customernameColumn.FormatInfo = Nothing
		Me.customernameColumn.HeaderText = "顧客名"
		Me.customernameColumn.MappingName = "customername"
		Me.customernameColumn.Width = 75
		'
		'totalcolumn
		'
		Me.totalcolumn.Format = ""
		Me.totalcolumn.FormatInfo = Nothing
		Me.totalcolumn.HeaderText = "合計金額"
		Me.totalcolumn.MappingName = "total"
		Me.totalcolumn.Width = 75
		'
		'zipColumn
		'
		Me.zipColumn.Format = ""
		Me.zipColumn.FormatInfo = Nothing
		Me.zipColumn.HeaderText = "郵便番号"
		Me.zipColumn.MappingName = "zip"
		Me.zipColumn.Width = 75
		'
		'addressColumn
		'
		Me.addressColumn.Format = ""
		Me.addressColumn.FormatInfo = Nothing
		Me.addressColumn.HeaderText = "住所"
		Me.addressColumn.MappingName = "address"
		Me.addressColumn.Width = 75
		'
		'telColumn
		'
		Me.telColumn.Format = ""
		Me.telColumn.FormatInfo = Nothing
		Me.telColumn.HeaderText = "電話番号"
		Me.telColumn.MappingName = "tel"
		Me.telColumn.Width = 75
		'
		'commentColumn
		'
		Me.commentColumn.Format = ""
		Me.commentColumn.FormatInfo = Nothing
		Me.commentColumn.HeaderText = "備考"
		Me.commentColumn.MappingName = "comment"
		Me.commentColumn.Width = 75
		'
		'orderdateColumn
		'
		Me.orderdateColumn.Format = ""
		Me.orderdateColumn.FormatInfo = Nothing
		Me.orderdateColumn.HeaderText = "注文日"
		Me.orderdateColumn.MappingName = "orderdate"
		Me.orderdateColumn.Width = 75
		'
		'lastupdateColumn
		'
		Me.lastupdateColumn.Format = ""
		Me.lastupdateColumn.FormatInfo = Nothing
		Me.lastupdateColumn.HeaderText = "最終更新日"
		Me.lastupdateColumn.MappingName = "lastupdate"
		Me.lastupdateColumn.Width = 75
		'
		'RefreshBtn
		'
		Me.RefreshBtn.Location = New System.Drawing.Point(16, 304)
		Me.RefreshBtn.Name = "RefreshBtn"
		Me.RefreshBtn.Size = New System.Drawing.Size(80, 32)
		Me.RefreshBtn.TabIndex = 2
		Me.RefreshBtn.Text = "最新の状態に更新"
		'
		'BtnEdit
		'
		Me.BtnEdit.Location = New System.Drawing.Point(128, 304)
		Me.BtnEdit.Name = "BtnEdit"
		Me.BtnEdit.Size = New System.Drawing.Size(80, 32)
		Me.BtnEdit.TabIndex = 3
		Me.BtnEdit.Text = "明細..."
		'
		'OrdersForm
		'
		Me.AutoScaleBaseSize = New System.Drawing.Size(5, 12)
		Me.ClientSize = New System.Drawing.Size(728, 366)
		Me.Controls.Add(Me.BtnEdit)
		Me.Controls.Add(Me.RefreshBtn)
		Me.Controls.Add(Me.OrdersGrid)
		Me.Name = "OrdersForm"
		Me.Text = "注文一覧"
		CType(Me.OrdersGrid, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)

	End Sub

End Class
