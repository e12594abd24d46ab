Partial Class ProductsForm
    Inherits System.Windows.Forms.Form

    'フォームが dispose をオーバーライドしてコンポーネントの一覧をクリーンアップします。
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    Friend WithEvents DataGridTableStyle1 As System.Windows.Forms.DataGridTableStyle
    Friend WithEvents RefreshBtn As System.Windows.Forms.Button
    Friend WithEvents productidColumn As System.Windows.Forms.DataGridTextBoxColumn
    Friend WithEvents productnameColumn As System.Windows.Forms.DataGridTextBoxColumn
    Friend WithEvents priceColumn As System.Windows.Forms.DataGridTextBoxColumn
    Friend WithEvents commentColumn As System.Windows.Forms.DataGridTextBoxColumn
    Friend WithEvents lastupdateColumn As System.Windows.Forms.DataGridTextBoxColumn
    Friend WithEvents ProductsGrid As System.Windows.Forms.DataGrid
    Friend WithEvents SaveBtn As System.Windows.Forms.Button
    Friend WithEvents LoadBtn As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.ProductsGrid = New System.Windows.Forms.DataGrid
        Me.DataGridTableStyle1 = New System.Windows.Forms.DataGridTableStyle
        Me.productidColumn = New System.Windows.Forms.DataGridTextBoxColumn
        Me.productnameColumn = New System.Windows.Forms.DataGridTextBoxColumn
        Me.priceColumn = New System.Windows.Forms.DataGridTextBoxColumn
        Me.commentColumn = New System.Windows.Forms.DataGridTextBoxColumn
        Me.lastupdateColumn = New System.Windows.Forms.DataGridTextBoxColumn
        Me.RefreshBtn = New System.Windows.Forms.Button
        Me.SaveBtn = New System.Windows.Forms.Button
        Me.LoadBtn = New System.Windows.Forms.Button
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.Panel2 = New System.Windows.Forms.Panel
        CType(Me.ProductsGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'ProductsGrid
        '
        Me.ProductsGrid.DataMember = ""
        Me.ProductsGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ProductsGrid.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.ProductsGrid.Location = New System.Drawing.Point(0, 0)
        Me.ProductsGrid.Name = "ProductsGrid"
        Me.ProductsGrid.Size = New System.Drawing.Size(528, 358)
        Me.ProductsGrid.TabIndex = 0
        Me.ProductsGrid.TableStyles.AddRange(New System.Windows.Forms.DataGridTableStyle() {Me.DataGridTableStyle1})
        '
        'DataGridTableStyle1
        '
        Me.DataGridTableStyle1.DataGrid = Me.ProductsGrid
        Me.DataGridTableStyle1.GridColumnStyles.AddRange(New System.Windows.Forms.DataGridColumnStyle() {Me.productidColumn, Me.productnameColumn, Me.priceColumn, Me.commentColumn, Me.lastupdateColumn})
        Me.DataGridTableStyle1.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.DataGridTableStyle1.MappingName = "products"
        '
        'productidColumn
        '
        Me.productidColumn.Alignment = System.Windows.Forms.HorizontalAlignment.Right
        Me.productidColumn.Format = ""
        Me.productidColumn.FormatInfo = Nothing
        Me.productidColumn.HeaderText = "商品ID"
        Me.productidColumn.MappingName = "productid"
        Me.productidColumn.Width = 75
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
        Me.priceColumn.Alignment = System.Windows.Forms.HorizontalAlignment.Right
        Me.priceColumn.Format = "c0"
        Me.priceColumn.FormatInfo = Nothing
        Me.priceColumn.HeaderText = "価格"
        Me.priceColumn.MappingName = "price"
        Me.priceColumn.Width = 75
        '
        'commentColumn
        '
        Me.commentColumn.Format = ""
        Me.commentColumn.FormatInfo = Nothing
        Me.commentColumn.HeaderText = "備考"
        Me.commentColumn.MappingName = "comment"
        Me.commentColumn.Width = 75
        '
        'lastupdateColumn
        '
        Me.lastupdateColumn.Format = ""
        Me.lastupdateColumn.FormatInfo = Nothing
        Me.lastupdateColumn.HeaderText = "最終更新日"
        Me.lastupdateColumn.MappingName = "lastupdate"
        Me.lastupdateColumn.ReadOnly = True
        Me.lastupdateColumn.Width = 75
        '
        'RefreshBtn
        '
        Me.RefreshBtn.Location = New System.Drawing.Point(8, 16)
        Me.RefreshBtn.Name = "RefreshBtn"
        Me.RefreshBtn.Size = New System.Drawing.Size(80, 32)
        Me.RefreshBtn.TabIndex = 1
        Me.RefreshBtn.Text = "同期"
        '
        'SaveBtn
        '
        Me.SaveBtn.Location = New System.Drawing.Point(136, 16)
        Me.SaveBtn.Name = "SaveBtn"
        Me.SaveBtn.Size = New System.Drawing.Size(80, 32)
        Me.SaveBtn.TabIndex = 2
        Me.SaveBtn.Text = "ファイルに保存"
        '
        'LoadBtn
        '
        Me.LoadBtn.Location = New System.Drawing.Point(224, 16)
        Me.LoadBtn.Name = "LoadBtn"
        Me.LoadBtn.Size = New System.Drawing.Size(80, 32)
        Me.LoadBtn.TabIndex = 3
        Me.LoadBtn.Text = "ファイルから読み込み"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.RefreshBtn)
        Me.Panel1.Controls.Add(Me.SaveBtn)
        Me.Panel1.Controls.Add(Me.LoadBtn)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 358)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(528, 64)
        Me.Panel1.TabIndex = 4
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.ProductsGrid)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel2.Location = New System.Drawing.Point(0, 0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(528, 358)
        Me.Panel2.TabIndex = 5
        '
        'ProductsForm
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 12)
        Me.ClientSize = New System.Drawing.Size(528, 422)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel1)
        Me.Name = "ProductsForm"
        Me.ShowInTaskbar = False
        Me.Text = "商品一覧"
        CType(Me.ProductsGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
