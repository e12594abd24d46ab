/*
 * Shows all products in ProductsGrid and writes each add, update or delete straight to the web
 * service, reloading the list after every change. LoadProducts fetches and binds a new DataSet,
 * and each handler sets EditItemIndex around that call so the right row renders in edit mode. A
 * new product is an unsaved grid row with productid -1 until its Update click, which the update
 * handler routes to AddProduct.
 */
namespace ProductWebApp {
    using System;
    using System.ComponentModel;
    using System.Data;
    using System.Web;
    using System.Web.SessionState;
    using System.Web.UI;
    using System.Web.UI.WebControls;
    using System.Web.UI.HtmlControls;
    
    public partial class ProductsView : System.Web.UI.Page {
        private System.Web.UI.WebControls.HyperLink _HyperLink1;
        private System.Web.UI.WebControls.Button _NewButton;
        private System.Web.UI.WebControls.DataGrid _ProductsGrid;
        private System.Web.UI.WebControls.Label _ErrLabel;
        
        public ProductsView() {
            this.Load += new System.EventHandler(this.Page_Load);
            this.Init += new System.EventHandler(this.Page_Init);
        }
        
        [System.Diagnostics.DebuggerStepThroughAttribute()]
        private void InitializeComponent() {
        }
        
        protected virtual System.Web.UI.WebControls.HyperLink HyperLink1 {
            get {
                return this._HyperLink1;
            }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set {
                this._HyperLink1 = value;
            }
        }
        
        /// <summary>
        /// Moves NewButton_Click from the old button to the new one so the handler is attached
        /// once.
        /// </summary>
        protected virtual System.Web.UI.WebControls.Button NewButton {
            get {
                return this._NewButton;
            }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set {
                if (this._NewButton != null) {
                    this._NewButton.Click -= new System.EventHandler(this.NewButton_Click);
                }
                this._NewButton = value;
                if (this._NewButton != null) {
                    this._NewButton.Click += new System.EventHandler(this.NewButton_Click);
                }
            }
        }
        
        /// <summary>
        /// Wires Delete, Cancel, Update and Edit to the handlers below, detaching them from any
        /// previous grid first so each command is handled once.
        /// </summary>
        protected virtual System.Web.UI.WebControls.DataGrid ProductsGrid {
            get {
                return this._ProductsGrid;
            }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set {
                if (this._ProductsGrid != null) {
                    this._ProductsGrid.DeleteCommand -= new System.Web.UI.WebControls.DataGridCommandEventHandler(this.ProductsGrid_DeleteCommand);
                    this._ProductsGrid.CancelCommand -= new System.Web.UI.WebControls.DataGridCommandEventHandler(this.ProductsGrid_CancelCommand);
                    this._ProductsGrid.UpdateCommand -= new System.Web.UI.WebControls.DataGridCommandEventHandler(this.ProductsGrid_UpdateCommand);
                    this._ProductsGrid.EditCommand -= new System.Web.UI.WebControls.DataGridCommandEventHandler(this.ProductsGrid_EditCommand);
                }
                this._ProductsGrid = value;
                if (this._ProductsGrid != null) {
                    this._ProductsGrid.DeleteCommand += new System.Web.UI.WebControls.DataGridCommandEventHandler(this.ProductsGrid_DeleteCommand);
                    this._ProductsGrid.CancelCommand += new System.Web.UI.WebControls.DataGridCommandEventHandler(this.ProductsGrid_CancelCommand);
                    this._ProductsGrid.UpdateCommand += new System.Web.UI.WebControls.DataGridCommandEventHandler(this.ProductsGrid_UpdateCommand);
                    this._ProductsGrid.EditCommand += new System.Web.UI.WebControls.DataGridCommandEventHandler(this.ProductsGrid_EditCommand);
                }
            }
        }
        
        protected virtual System.Web.UI.WebControls.Label ErrLabel {
            get {
                return this._ErrLabel;
            }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set {
                this._ErrLabel = value;
            }
        }
        
        private void Page_Init(object sender, System.EventArgs e) {
            //CODEGEN: This method call is required by the Web Form Designer
            //Do not modify it using the code editor.
            InitializeComponent();
        }
        
        /// <summary>
        /// The grid's DataSource does not survive a postback, so NewButton_Click calls this to get
        /// a DataSet it can add a row to.
        /// </summary>
        private void LoadProducts() {
            ProductExcel.ProductsWebSrv.Products Prod = new ProductExcel.ProductsWebSrv.Products();
            this.ProductsGrid.DataSource = Prod.GetProducts();
            this.ProductsGrid.DataMember = "products";
            this.ProductsGrid.DataKeyField = "productid";
            this.ProductsGrid.DataBind();
        }
        
        /// <summary>
        /// Postbacks skip the load, so DataKeys and the values typed into the edit item are still
        /// there for the command handlers.
        /// </summary>
        private void Page_Load(object sender, System.EventArgs e) {
            // Put user code to initialize the page here
            if (!this.IsPostBack) {
                this.LoadProducts();
            }
        }
        
        /// <summary>
        /// The blank row exists only in this request's DataSet, so cancelling or any reload removes
        /// it.
        /// </summary>
        private void NewButton_Click(object sender, System.EventArgs e) {
            this.LoadProducts();
            DataTable T = ((DataSet)(this.ProductsGrid.DataSource)).Tables["products"];
            DataRow R = T.NewRow();
            // productid -1 becomes this row's DataKeys entry, and ProductsGrid_UpdateCommand reads
            // it to pick AddProduct over UpdateProduct.
            R["productid"] = -1;
            R["productname"] = "";
            R["comment"] = "";
            R["price"] = 0;
            R["deleted"] = 0;
            R["version"] = new byte[8];
            T.Rows.Add(R);
            this.ProductsGrid.DataBind();
            // Example: with 8 products the first bind yields 9 items, so EditItemIndex 8 opens the
            // new row in the second bind.
            this.ProductsGrid.EditItemIndex = (this.ProductsGrid.Items.Count - 1);
            this.ProductsGrid.DataBind();
        }
        
        /// <summary>
        /// Resetting EditItemIndex first makes the reload render every row read-only.
        /// </summary>
        private void ProductsGrid_CancelCommand(object source, System.Web.UI.WebControls.DataGridCommandEventArgs e) {
            this.ProductsGrid.EditItemIndex = -1;
            this.LoadProducts();
        }
        
        /// <summary>
        /// LoadProducts binds the fresh rows, then the second bind renders the clicked item with
        /// its edit template.
        /// </summary>
        private void ProductsGrid_EditCommand(object source, System.Web.UI.WebControls.DataGridCommandEventArgs e) {
            this.LoadProducts();
            this.ProductsGrid.EditItemIndex = e.Item.ItemIndex;
            this.ProductsGrid.DataBind();
        }
        
        private void ProductsGrid_UpdateCommand(object source, System.Web.UI.WebControls.DataGridCommandEventArgs e) {
            int ProdID = Convert.ToInt32(this.ProductsGrid.DataKeys[e.Item.ItemIndex]);
            // The version label holds base64 text; invalid text makes Convert.FromBase64String
            // throw FormatException. It is decoded for new rows too, but only UpdateProduct uses
            // it.
            byte[] version = Convert.FromBase64String(((Label)(e.Item.FindControl("version"))).Text);
            string productname = ((TextBox)(e.Item.FindControl("productname"))).Text;
            // Convert.ToDecimal throws FormatException on empty or non-numeric text and
            // OverflowException beyond the decimal range. In either case the handler stops before
            // calling the service.
            decimal price = Convert.ToDecimal(((TextBox)(e.Item.FindControl("price"))).Text);
            string comment = ((TextBox)(e.Item.FindControl("comment"))).Text;
            ProductExcel.ProductsWebSrv.Products Prod = new ProductExcel.ProductsWebSrv.Products();
            bool ret;
            // A key below zero is the unsaved row from NewButton_Click. AddProduct returns its
            // success flag directly, so both branches give ret the same meaning.
            if (ProdID < 0) ret = Prod.AddProduct(productname, price, comment); else {
                ret = Prod.UpdateProduct(ProdID, version, productname, price, comment);
            }
            // ErrLabel is written only on failure, and the reload runs either way.
            if (!ret) this.ErrLabel.Text = "更新できませんでした。他のユーザーが変更または削除した可能性があります";
            this.ProductsGrid.EditItemIndex = -1;
            this.LoadProducts();
        }
        
        /// <summary>
        /// Passes the clicked row's key and version to DeleteProduct, then leaves edit mode and
        /// reloads whether or not the delete succeeded.
        /// </summary>
        private void ProductsGrid_DeleteCommand(object source, System.Web.UI.WebControls.DataGridCommandEventArgs e) {
            int ProdID = Convert.ToInt32(this.ProductsGrid.DataKeys[e.Item.ItemIndex]);
            byte[] version = Convert.FromBase64String(((Label)(e.Item.FindControl("version"))).Text);
            ProductExcel.ProductsWebSrv.Products Prod = new ProductExcel.ProductsWebSrv.Products();
            if (!Prod.DeleteProduct(ProdID, version)) this.ErrLabel.Text = "削除できませんでした。他のユーザーが変更または削除した可能性があります";
            this.ProductsGrid.EditItemIndex = -1;
            this.LoadProducts();
        }
    }
}
