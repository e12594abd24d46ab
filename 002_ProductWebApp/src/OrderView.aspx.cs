/*
 * Shows all orders in OrdersGrid and sends each add, update or delete straight to the web service,
 * then reloads the whole list from the service. LoadOrders is the single read path: it fetches a
 * new DataSet and binds it, and every handler calls it after changing EditItemIndex so the grid
 * shows current data. A new order exists only as an unsaved grid row with orderid -1 until its
 * Update click. That key makes the update handler call AddOrder instead of UpdateOrder.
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
    
    public partial class OrderView : System.Web.UI.Page {
        private System.Web.UI.WebControls.HyperLink _HyperLink1;
        private System.Web.UI.WebControls.Label _ErrLabel;
        private System.Web.UI.WebControls.Button _NewButton;
        private System.Web.UI.WebControls.DataGrid _OrdersGrid;
        
        public OrderView() {
            this.Load += new System.EventHandler(this.Page_Load);
            this.Init += new System.EventHandler(this.Page_Init);
        }
        
        [System.Diagnostics.DebuggerStepThroughAttribute()]
        private void InitializeComponent() {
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
        
        /// <summary>
        /// Moves NewButton_Click from the old button to the new one, detaching before attaching so
        /// the handler is never added twice.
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
        /// Wires all four grid commands to the handlers below with the same detach-then-attach
        /// swap.
        /// </summary>
        protected virtual System.Web.UI.WebControls.DataGrid OrdersGrid {
            get {
                return this._OrdersGrid;
            }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set {
                if (this._OrdersGrid != null) {
                    this._OrdersGrid.UpdateCommand -= new System.Web.UI.WebControls.DataGridCommandEventHandler(this.OrdersGrid_UpdateCommand);
                    this._OrdersGrid.EditCommand -= new System.Web.UI.WebControls.DataGridCommandEventHandler(this.OrdersGrid_EditCommand);
                    this._OrdersGrid.DeleteCommand -= new System.Web.UI.WebControls.DataGridCommandEventHandler(this.OrdersGrid_DeleteCommand);
                    this._OrdersGrid.CancelCommand -= new System.Web.UI.WebControls.DataGridCommandEventHandler(this.OrdersGrid_CancelCommand);
                }
                this._OrdersGrid = value;
                if (this._OrdersGrid != null) {
                    this._OrdersGrid.UpdateCommand += new System.Web.UI.WebControls.DataGridCommandEventHandler(this.OrdersGrid_UpdateCommand);
                    this._OrdersGrid.EditCommand += new System.Web.UI.WebControls.DataGridCommandEventHandler(this.OrdersGrid_EditCommand);
                    this._OrdersGrid.DeleteCommand += new System.Web.UI.WebControls.DataGridCommandEventHandler(this.OrdersGrid_DeleteCommand);
                    this._OrdersGrid.CancelCommand += new System.Web.UI.WebControls.DataGridCommandEventHandler(this.OrdersGrid_CancelCommand);
                }
            }
        }
        
        private void Page_Init(object sender, System.EventArgs e) {
            //CODEGEN: This method call is required by the Web Form Designer
            //Do not modify it using the code editor.
            InitializeComponent();
        }
        
        /// <summary>
        /// A DataGrid's DataSource is not kept across postbacks, so any handler that needs the
        /// rows, NewButton_Click included, must call this first. The bind uses whatever
        /// EditItemIndex is set at that moment.
        /// </summary>
        private void LoadOrders() {
            ProductExcel.ProductsWebSrv.Products Prod = new ProductExcel.ProductsWebSrv.Products();
            this.OrdersGrid.DataSource = Prod.GetOrders();
            this.OrdersGrid.DataMember = "orders";
            this.OrdersGrid.DataKeyField = "orderid";
            this.OrdersGrid.DataBind();
        }
        
        /// <summary>
        /// Loads only on the first visit. On postback the command handlers can still read DataKeys
        /// and the edit item's controls before they reload.
        /// </summary>
        private void Page_Load(object sender, System.EventArgs e) {
            // Put user code to initialize the page here
            if (!this.IsPostBack) {
                this.LoadOrders();
            }
        }
        
        /// <summary>
        /// The added row lives only in this request's DataSet, so a Cancel or any later reload
        /// drops it. It reaches the service only through OrdersGrid_UpdateCommand.
        /// </summary>
        private void NewButton_Click(object sender, System.EventArgs e) {
            this.LoadOrders();
            DataRow R = ((DataSet)(this.OrdersGrid.DataSource)).Tables["orders"].NewRow();
            // orderid -1 becomes this row's DataKeys entry, and OrdersGrid_UpdateCommand checks
            // that entry to choose AddOrder.
            R["orderid"] = -1;
            R["customername"] = "";
            R["total"] = 0;
            R["zip"] = "";
            R["address"] = "";
            R["tel"] = "";
            R["comment"] = "";
            R["orderdate"] = DateTime.Now;
            R["lastupdate"] = DateTime.Now;
            R["deleted"] = 0;
            R["version"] = new byte[8];
            ((DataSet)(this.OrdersGrid.DataSource)).Tables["orders"].Rows.Add(R);
            this.OrdersGrid.DataBind();
            // After the first DataBind counts the new row, the last item index points at it, and
            // the second bind opens it in edit mode. Example: 5 orders plus the new row give 6
            // items, so EditItemIndex becomes 5.
            this.OrdersGrid.EditItemIndex = (this.OrdersGrid.Items.Count - 1);
            this.OrdersGrid.DataBind();
        }
        
        /// <summary>
        /// Clearing EditItemIndex before LoadOrders makes the reload render every row read-only and
        /// drops an unsaved new row.
        /// </summary>
        private void OrdersGrid_CancelCommand(object source, System.Web.UI.WebControls.DataGridCommandEventArgs e) {
            this.OrdersGrid.EditItemIndex = -1;
            this.LoadOrders();
        }
        
        /// <summary>
        /// The bind inside LoadOrders fills the grid with fresh rows, then the second bind renders
        /// the clicked item index with its edit template.
        /// </summary>
        private void OrdersGrid_EditCommand(object source, System.Web.UI.WebControls.DataGridCommandEventArgs e) {
            this.LoadOrders();
            this.OrdersGrid.EditItemIndex = e.Item.ItemIndex;
            this.OrdersGrid.DataBind();
        }
        
        /// <summary>
        /// Reads the edited fields from the item's controls and writes them to the service, then
        /// leaves edit mode and reloads so the grid shows the stored rows.
        /// </summary>
        private void OrdersGrid_UpdateCommand(object source, System.Web.UI.WebControls.DataGridCommandEventArgs e) {
            int OrdID = Convert.ToInt32(this.OrdersGrid.DataKeys[e.Item.ItemIndex]);
            // The version label carries the row's version bytes as base64 text, and
            // Convert.FromBase64String throws FormatException if that text is not valid base64. It
            // is decoded even for a new row, but only UpdateOrder uses it.
            byte[] version = Convert.FromBase64String(((Label)(e.Item.FindControl("version"))).Text);
            string customername = ((TextBox)(e.Item.FindControl("customername"))).Text;
            string zip = ((TextBox)(e.Item.FindControl("zip"))).Text;
            string address = ((TextBox)(e.Item.FindControl("address"))).Text;
            string tel = ((TextBox)(e.Item.FindControl("tel"))).Text;
            string comment = ((TextBox)(e.Item.FindControl("comment"))).Text;
            ProductExcel.ProductsWebSrv.Products Prod = new ProductExcel.ProductsWebSrv.Products();
            bool ret;
            // A key below zero marks the unsaved row from NewButton_Click. AddOrder's returned
            // number counts as success when it is 0 or more, and any negative result counts as
            // failure.
            if (OrdID < 0) ret = (Prod.AddOrder(customername, zip, address, tel, comment) >= 0); else {
                ret = Prod.UpdateOrder(OrdID, version, customername, zip, address, tel, comment);
            }
            // ErrLabel is written only on failure, and the reload below runs either way.
            if (!ret) this.ErrLabel.Text = "更新できませんでした。他のユーザーが変更または削除した可能性があります";
            this.OrdersGrid.EditItemIndex = -1;
            this.LoadOrders();
        }
        
        /// <summary>
        /// Sends the clicked row's key and version to DeleteOrder, shows the failure message on a
        /// false result, and reloads whether or not the delete succeeded.
        /// </summary>
        private void OrdersGrid_DeleteCommand(object source, System.Web.UI.WebControls.DataGridCommandEventArgs e) {
            int OrdID = Convert.ToInt32(this.OrdersGrid.DataKeys[e.Item.ItemIndex]);
            byte[] version = Convert.FromBase64String(((Label)(e.Item.FindControl("version"))).Text);
            ProductExcel.ProductsWebSrv.Products Prod = new ProductExcel.ProductsWebSrv.Products();
            if (!Prod.DeleteOrder(OrdID, version)) this.ErrLabel.Text = "削除できませんでした。他のユーザーが変更または削除した可能性があります";
            this.OrdersGrid.EditItemIndex = -1;
            this.LoadOrders();
        }
    }
}
