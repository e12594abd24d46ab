Partial Public Class DetailsForm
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
	Friend WithEvents Label1 As System.Windows.Forms.Label
	Friend WithEvents orderidText As System.Windows.Forms.TextBox
	Friend WithEvents Label2 As System.Windows.Forms.Label
	Friend WithEvents customernameText As System.Windows.Forms.TextBox
	Friend WithEvents Label3 As System.Windows.Forms.Label
	Friend WithEvents totalText As System.Windows.Forms.TextBox
	Friend WithEvents Label4 As System.Windows.Forms.Label
	Friend WithEvents zipText As System.Windows.Forms.TextBox
	Friend WithEvents addressText As System.Windows.Forms.TextBox
	Friend WithEvents Label5 As System.Windows.Forms.Label
	Friend WithEvents Label6 As System.Windows.Forms.Label
	Friend WithEvents telText As System.Windows.Forms.TextBox
	Friend WithEvents Label7 As System.Windows.Forms.Label
	Friend WithEvents commentText As System.Windows.Forms.TextBox
	Friend WithEvents BtnOK As System.Windows.Forms.Button
	Friend WithEvents DetailsGrid As System.Windows.Forms.DataGrid
	Friend WithEvents DataGridTableStyle1 As System.Windows.Forms.DataGridTableStyle
	Friend WithEvents productnameColumn As System.Windows.Forms.DataGridTextBoxColumn
	Friend WithEvents priceColumn As System.Windows.Forms.DataGridTextBoxColumn
	Friend WithEvents numColumn As System.Windows.Forms.DataGridTextBoxColumn
	Friend WithEvents subtotalColumn As System.Windows.Forms.DataGridTextBoxColumn
	Friend WithEvents commentColumn As System.Windows.Forms.DataGridTextBoxColumn
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.Label1 = New System.Windows.Forms.Label
		Me.orderidText = New System.Windows.Forms.TextBox
		Me.Label2 = New System.Windows.Forms.Label
		Me.customernameText = New System.Windows.Forms.TextBox
		Me.Label3 = New System.Windows.Forms.Label
		Me.totalText = New System.Windows.Forms.TextBox
		Me.Label4 = New System.Windows.Forms.Label
		Me.zipText = New System.Windows.Forms.TextBox
		Me.addressText = New System.Windows.Forms.TextBox
		Me.Label5 = New System.Windows.Forms.Label
		Me.Label6 = New System.Windows.Forms.Label
		Me.telText = New System.Windows.Forms.TextBox
		Me.Label7 = New System.Windows.Forms.Label
		Me.commentText = New System.Windows.Forms.TextBox
		Me.DetailsGrid = New System.Windows.Forms.DataGrid
		Me.DataGridTableStyle1 = New System.Windows.Forms.DataGridTableStyle
		Me.productnameColumn = New System.Windows.Forms.DataGridTextBoxColumn
		Me.priceColumn = New System.Windows.Forms.DataGridTextBoxColumn
		Me.numColumn = New System.Windows.Forms.DataGridTextBoxColumn
		Me.subtotalColumn = New System.Windows.Forms.DataGridTextBoxColumn
		Me.commentColumn = New System.Windows.Forms.DataGridTextBoxColumn
		Me.BtnOK = New System.Windows.Forms.Button
		CType(Me.DetailsGrid, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		'
		'Label1
		'
		Me.Label1.Location = New System.Drawing.Point(16, 16)
		Me.Label1.Name = "Label1"
		Me.Label1.Size = New System.Drawing.Size(56, 16)
		Me.Label1.TabIndex = 0
		Me.Label1.Text = "注文ID"
		'
		'orderidText
		'
		Me.orderidText.Location = New System.Drawing.Point(72, 16)
		Me.orderidText.Name = "orderidText"
		Me.orderidText.ReadOnly = True
		Me.orderidText.TabIndex = 1
		Me.orderidText.Text = ""
		'
		'Label2
		'
		Me.Label2.Location = New System.Drawing.Point(208, 16)
		Me.Label2.Name = "Label2"
		Me.Label2.Size = New System.Drawing.Size(64, 23)
		Me.Label2.TabIndex = 2
		Me.Label2.Text = "顧客名"
		'
		'customernameText
		'
		Me.customernameText.Location = New System.Drawing.Point(280, 16)
		Me.customernameText.Name = "customernameText"
		Me.customernameText.ReadOnly = True
		Me.customernameText.Size = New System.Drawing.Size(288, 19)
		Me.customernameText.TabIndex = 3
		Me.customernameText.Text = ""
		'
		'Label3
		'
		Me.Label3.Location = New System.Drawing.Point(16, 56)
		Me.Label3.Name = "Label3"
		Me.Label3.Size = New System.Drawing.Size(56, 24)
		Me.Label3.TabIndex = 4
		Me.Label3.Text = "合計金額"
		'
		'totalText
		'
		Me.totalText.Location = New System.Drawing.Point(80, 56)
		Me.totalText.Name = "totalText"
		Me.totalText.ReadOnly = True
		Me.totalText.TabIndex = 5
		Me.totalText.Text = ""
		'
		'Label4
		'
		Me.Label4.Location = New System.Drawing.Point(208, 56)
		Me.Label4.Name = "Label4"
		Me.Label4.Size = New System.Drawing.Size(56, 23)
		Me.Label4.TabIndex = 6
		Me.Label4.Text = "郵便番号"
		'
		'zipText
		'
		Me.zipText.Location = New System.Drawing.Point(280, 56)
		Me.zipText.Name = "zipText"
		Me.zipText.ReadOnly = True
		Me.zipText.Size = New System.Drawing.Size(72, 19)
		Me.zipText.TabIndex = 7
		Me.zipText.Text = ""
		'
		'addressText
		'
		Me.addressText.Location = New System.Drawing.Point(72, 96)
		Me.addressText.Name = "addressText"
		Me.addressText.ReadOnly = True
		Me.addressText.Size = New System.Drawing.Size(288, 19)
		Me.addressText.TabIndex = 8
		Me.addressText.Text = ""
		'
		'Label5
		'
		Me.Label5.Location = New System.Drawing.Point(16, 96)
		Me.Label5.Name = "Label5"
		Me.Label5.Size = New System.Drawing.Size(48, 24)
		Me.Label5.TabIndex = 9
		Me.Label5.Text = "住所"
		'
		'Label6
		'
		Me.Label6.Location = New System.Drawing.Point(384, 96)
		Me.Label6.Name = "Label6"
		Me.Label6.Size = New System.Drawing.Size(56, 23)
		Me.Label6.TabIndex = 10
		Me.Label6.Text = "電話番号"
		'
		'telText
		'
		Me.telText.Location = New System.Drawing.Point(456, 96)
		Me.telText.Name = "telText"
		Me.telText.ReadOnly = True
		Me.telText.TabIndex = 11
		Me.telText.Text = ""
		'
		'Label7
		'
		Me.Label7.Location = New System.Drawing.Point(16, 136)
		Me.Label7.Name = "Label7"
		Me.Label7.Size = New System.Drawing.Size(48, 23)
		Me.Label7.TabIndex = 12
		Me.Label7.Text = "備考"
		'
		'commentText
		'
		Me.commentText.Location = New System.Drawing.Point(72, 136)
		Me.commentText.Name = "commentText"
		Me.commentText.ReadOnly = True
		Me.commentText.Size = New System.Drawing.Size(488, 19)
		Me.commentText.TabIndex = 13
		Me.commentText.Text = ""
		'
		'DetailsGrid
		'
		Me.DetailsGrid.AllowNavigation = False
		Me.DetailsGrid.DataMember = ""
		Me.DetailsGrid.HeaderForeColor = System.Drawing.SystemColors.ControlText
		Me.DetailsGrid.Location = New System.Drawing.Point(16, 176)
		Me.DetailsGrid.Name = "DetailsGrid"
		Me.DetailsGrid.ParentRowsVisible = False
		Me.DetailsGrid.Size = New System.Drawing.Size(544, 248)
		Me.DetailsGrid.TabIndex = 14
		Me.DetailsGrid.TableStyles.AddRange(New System.Windows.Forms.DataGridTableStyle() {Me.DataGridTableStyle1})
		'
		'DataGridTableStyle1
		'
		Me.DataGridTableStyle1.DataGrid = Me.DetailsGrid
		Me.DataGridTableStyle1.GridColumnStyles.AddRange(New System.Windows.Forms.DataGridColumnStyle() {Me.productnameColumn, Me.priceColumn, Me.numColumn, Me.subtotalColumn, Me.commentColumn})
		Me.DataGridTableStyle1.HeaderForeColor = System.Drawing.SystemColors.ControlText
		Me.DataGridTableStyle1.MappingName = "details"
		Me.DataGridTableStyle1.ReadOnly = True
		'
		'productnameColumn
		'
		Me.productnameColumn.Format = ""
		Me.productnameColumn.FormatInfo = Nothing
		Me.productnameColumn.HeaderText = "商品名"
		Me.productnameColumn.MappingName = "productname"
		Me.productnameColumn.Width = 75
		'
		'priceColumn
		'
		Me.priceColumn.Format = ""
		Me.priceColumn.FormatInfo = Nothing
		Me.priceColumn.HeaderText = "価格"
		Me.priceColumn.MappingName = "price"
		Me.priceColumn.Width = 75
		'
		'numColumn
		'
		Me.numColumn.Format = ""
		Me.numColumn.FormatInfo = Nothing
		Me.numColumn.HeaderText = "数量"
		Me.numColumn.MappingName = "num"
		Me.numColumn.Width = 75
		'
		'subtotalColumn
		'
		Me.subtotalColumn.Format = ""
		Me.subtotalColumn.FormatInfo = Nothing
		Me.subtotalColumn.HeaderText = "小計"
		Me.subtotalColumn.MappingName = "subtotal"
		Me.subtotalColumn.Width = 75
		'
		'commentColumn
		'
		Me.commentColumn.Format = ""
		Me.commentColumn.FormatInfo = Nothing
		Me.commentColumn.HeaderText = "備考"
		Me.commentColumn.MappingName = "comment"
		Me.commentColumn.Width = 75
		'
		'BtnOK
		'
		Me.BtnOK.Location = New System.Drawing.Point(504, 440)
		Me.BtnOK.Name = "BtnOK"
		Me.BtnOK.Size = New System.Drawing.Size(75, 32)
		Me.BtnOK.TabIndex = 15
		Me.BtnOK.Text = "&OK"
		'
		'DetailsForm
		'
		Me.AutoScaleBaseSize = New System.Drawing.Size(5, 12)
		Me.ClientSize = New System.Drawing.Size(608, 494)
		Me.Controls.Add(Me.BtnOK)
		Me.Controls.Add(Me.DetailsGrid)
		Me.Controls.Add(Me.commentText)
		Me.Controls.Add(Me.telText)
		Me.Controls.Add(Me.addressText)
		Me.Controls.Add(Me.zipText)
		Me.Controls.Add(Me.totalText)
		Me.Controls.Add(Me.customernameText)
		Me.Controls.Add(Me.orderidText)
		Me.Controls.Add(Me.Label7)
		Me.Controls.Add(Me.Label6)
		Me.Controls.Add(Me.Label5)
		Me.Controls.Add(Me.Label4)
		Me.Controls.Add(Me.Label3)
		Me.Controls.Add(Me.Label2)
		Me.Controls.Add(Me.Label1)
		Me.Name = "DetailsForm"
		Me.Text = "注文明細"
		CType(Me.DetailsGrid, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)

	End Sub

End Class
