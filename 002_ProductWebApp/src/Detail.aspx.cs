/*
 * Lets a user view and edit the detail lines of one order, chosen by the id query value, and keeps
 * every change in a DataSet held in Session["DataSet"] until all changes are sent to the web
 * service together. Page_Load fetches the details on the first visit and stores them in session.
 * Each grid command and button then reads that same DataSet, changes it in memory, stores it back
 * and rebinds DetailsGrid. Adding, editing, cancelling and deleting never call the service.
 * AcceptBtn_Click sends the DataSet through UpdateOrderDetails and refills it from the returned
 * XML, and ResetBtn_Click drops pending changes by fetching fresh details.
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
    
    public class Detail : System.Web.UI.Page {
        /// <summary>
        /// Each control field is reached through the matching property below, and that property's
        /// setter attaches the event handlers.
        /// </summary>
        private System.Web.UI.WebControls.DataGrid _DetailsGrid;
        private System.Web.UI.WebControls.HyperLink _HyperLink1;
        private System.Web.UI.WebControls.Label _ErrLabel;
        private System.Web.UI.WebControls.Button _ResetBtn;
        private System.Web.UI.WebControls.Button _AcceptBtn;
        private System.Web.UI.WebControls.Button _NewButton;
        
        public Detail() {
            this.Init += new System.EventHandler(this.Page_Init);
            this.Load += new System.EventHandler(this.Page_Load);
        }
        
        [System.Diagnostics.DebuggerStepThroughAttribute()]
        private void InitializeComponent() {
        }
        
        /// <summary>
        /// Assigning a button first detaches AcceptBtn_Click from the previous button and then
        /// attaches it to the new one, so the handler sits on one button at a time and is not added
        /// twice. The Synchronized setter holds a lock on the page instance while it swaps.
        /// </summary>
        protected virtual System.Web.UI.WebControls.Button AcceptBtn {
            get {
                return this._AcceptBtn;
            }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set {
                if (this._AcceptBtn != null) {
                    this._AcceptBtn.Click -= new System.EventHandler(this.AcceptBtn_Click);
                }
                this._AcceptBtn = value;
                if (this._AcceptBtn != null) {
                    this._AcceptBtn.Click += new System.EventHandler(this.AcceptBtn_Click);
                }
            }
        }
        
        /// <summary>
        /// Moves ResetBtn_Click to the new button with the same detach-then-attach swap as
        /// AcceptBtn.
        /// </summary>
        protected virtual System.Web.UI.WebControls.Button ResetBtn {
            get {
                return this._ResetBtn;
            }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set {
                if (this._ResetBtn != null) {
                    this._ResetBtn.Click -= new System.EventHandler(this.ResetBtn_Click);
                }
                this._ResetBtn = value;
                if (this._ResetBtn != null) {
                    this._ResetBtn.Click += new System.EventHandler(this.ResetBtn_Click);
                }
            }
        }
        
        /// <summary>
        /// Labels and links raise no handled events, so their setters only store the field.
        /// </summary>
        protected virtual System.Web.UI.WebControls.Label ErrLabel {
            get {
                return this._ErrLabel;
            }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set {
                this._ErrLabel = value;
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
        /// Wires the Update, Delete, Edit and Cancel grid commands to the handlers below, detaching
        /// them from any previous grid first so each command is handled once.
        /// </summary>
        protected virtual System.Web.UI.WebControls.DataGrid DetailsGrid {
            get {
                return this._DetailsGrid;
            }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set {
                if (this._DetailsGrid != null) {
                    this._DetailsGrid.UpdateCommand -= new System.Web.UI.WebControls.DataGridCommandEventHandler(this.DetailsGrid_UpdateCommand);
                    this._DetailsGrid.DeleteCommand -= new System.Web.UI.WebControls.DataGridCommandEventHandler(this.DetailsGrid_DeleteCommand);
                    this._DetailsGrid.EditCommand -= new System.Web.UI.WebControls.DataGridCommandEventHandler(this.DetailsGrid_EditCommand);
                    this._DetailsGrid.CancelCommand -= new System.Web.UI.WebControls.DataGridCommandEventHandler(this.DetailsGrid_CancelCommand);
                }
                this._DetailsGrid = value;
                if (this._DetailsGrid != null) {
                    this._DetailsGrid.UpdateCommand += new System.Web.UI.WebControls.DataGridCommandEventHandler(this.DetailsGrid_UpdateCommand);
                    this._DetailsGrid.DeleteCommand += new System.Web.UI.WebControls.DataGridCommandEventHandler(this.DetailsGrid_DeleteCommand);
                    this._DetailsGrid.EditCommand += new System.Web.UI.WebControls.DataGridCommandEventHandler(this.DetailsGrid_EditCommand);
                    this._DetailsGrid.CancelCommand += new System.Web.UI.WebControls.DataGridCommandEventHandler(this.DetailsGrid_CancelCommand);
                }
            }
        }
        
        private void Page_Init(object sender, System.EventArgs e) {
            //CODEGEN: This method call is required by the Web Form Designer
            //Do not modify it using the code editor.
            InitializeComponent();
        }
        
        /// <summary>
        /// Creates a new service proxy on each call and returns the service's DataSet as it is.
        /// Page_Load and ResetBtn_Click both bind the result and make it the session copy.
        /// </summary>
        private System.Data.DataSet ReloadOrderDetails(int orderid) {
            ProductExcel.ProductsWebSrv.Products Prod = new ProductExcel.ProductsWebSrv.Products();
            return Prod.GetDetails(orderid);
        }
        
        // Displays the contents of the Details table belonging to the order specified by the id= argument
        // The value of id is saved in OrderID
        // If the ID parameter is invalid, OrderID is assigned a negative value and the Detail table is still displayed but will be empty.
        // The contents of the Details table for the selected order is stored a session variable named DataSet
        private int OrderID;
        /// <summary>
        /// Runs on every request, postbacks included, before the button and grid handlers. OrderID
        /// is therefore parsed again each time, and NewButton_Click and ResetBtn_Click see the
        /// value from the current request. Only the first visit loads and stores the DataSet.
        /// </summary>
        private void Page_Load(object sender, System.EventArgs e) {
            // Put user code to initialize the page here
            this.ErrLabel.Visible = false;
            this.OrderID = -1;
            try {
                // A missing id reaches Convert.ToInt32 as a null string and yields 0, not -1. Only
                // text that fails to parse, such as "abc" or a number beyond the int range, throws
                // and leaves -1.
                this.OrderID = Convert.ToInt32(Request["id"]);
            } 
            catch (System.Exception) {
                this.ErrLabel.Text = "注文IDが不正です";
                this.ErrLabel.Visible = true;
            }
            // On postback the handlers work from the session copy, so reloading here would discard
            // pending edits.
            if (!this.IsPostBack) {
                DataSet DS = this.ReloadOrderDetails(this.OrderID);
                this.DetailsGrid.DataSource = DS;
                this.DetailsGrid.DataMember = "details";
                // DataKeyField is set on every bind because DataKeys must hold detailid values:
                // the grid handlers look rows up with Rows.Find on that key.
                this.DetailsGrid.DataKeyField = "detailid";
                this.DetailsGrid.DataBind();
                // Every later handler reads this working copy. It must exist before any postback
                // handler runs, or their casts yield null.
                Session["DataSet"] = DS;
            }
        }
        
        /// <summary>
        /// Appends a blank detail row for the current order to the session DataSet and opens it for
        /// editing. Nothing reaches the service until AcceptBtn_Click.
        /// </summary>
        private void NewButton_Click(object sender, System.EventArgs e) {
            DataSet DS = ((DataSet)(Session["DataSet"]));
            // The row's detailid is not assigned here, so its value comes from the table's own
            // column settings. DetailsGrid_CancelCommand treats a key below zero as a row added
            // this way.
            DataRow R = DS.Tables["details"].NewRow();
            R["reforderid"] = this.OrderID;
            // refproductid -1 and an empty productname stay until DetailsGrid_UpdateCommand
            // resolves a real product. A price of 0 there means the product's own price is used.
            R["refproductid"] = -1;
            R["productname"] = "";
            R["price"] = 0;
            R["num"] = 1;
            R["comment"] = "";
            R["lastupdate"] = DateTime.Now;
            R["deleted"] = 0;
            R["subtotal"] = 0;
            R["version"] = new byte[8];
            DS.Tables["details"].Rows.Add(R);
            this.DetailsGrid.DataSource = DS;
            this.DetailsGrid.DataMember = "details";
            this.DetailsGrid.DataKeyField = "detailid";
            this.DetailsGrid.DataBind();
            // The first DataBind updates PageCount to include the new row. The grid then moves to
            // the last page, EditItemIndex takes the last item index counted by that first bind,
            // and the second DataBind renders the row in edit mode. Example: 12 rows at 10 per
            // page give PageCount 2, so CurrentPageIndex becomes 1.
            this.DetailsGrid.CurrentPageIndex = (this.DetailsGrid.PageCount - 1);
            this.DetailsGrid.EditItemIndex = (this.DetailsGrid.Items.Count - 1);
            this.DetailsGrid.DataBind();
            Session["DataSet"] = DS;
        }
        
        /// <summary>
        /// Leaves edit mode. A row whose key is below zero was added on this page, so it is dropped
        /// from the session DataSet entirely and an abandoned new line is never sent.
        /// </summary>
        private void DetailsGrid_CancelCommand(object source, System.Web.UI.WebControls.DataGridCommandEventArgs e) {
            // DataKeys comes from view state, so the key matches the row as it was rendered even
            // though the grid has not been rebound yet.
            int DetID = Convert.ToInt32(this.DetailsGrid.DataKeys[e.Item.ItemIndex]);
            DataSet DS;
            DataRow R;
            if (DetID < 0) {
                DS = ((DataSet)(Session["DataSet"]));
                R = DS.Tables["details"].Rows.Find(DetID);
                // Rows.Remove detaches the row whatever its state, so it leaves no trace in the
                // DataSet that AcceptBtn_Click sends.
                DS.Tables["details"].Rows.Remove(R);
                Session["DataSet"] = DS;
            }
            // Values typed into the edit row are dropped, because this handler never wrote them to
            // the session row. Rebinding from session shows the stored values.
            this.DetailsGrid.EditItemIndex = -1;
            DS = ((DataSet)(Session["DataSet"]));
            this.DetailsGrid.DataSource = DS;
            this.DetailsGrid.DataMember = "details";
            this.DetailsGrid.DataKeyField = "detailid";
            this.DetailsGrid.DataBind();
        }
        
        /// <summary>
        /// Binds once from session so the grid has items, then sets EditItemIndex to the clicked
        /// item and binds again so that item renders with its edit template.
        /// </summary>
        private void DetailsGrid_EditCommand(object source, System.Web.UI.WebControls.DataGridCommandEventArgs e) {
            DataSet DS = ((DataSet)(Session["DataSet"]));
            this.DetailsGrid.DataSource = DS;
            this.DetailsGrid.DataMember = "details";
            this.DetailsGrid.DataKeyField = "detailid";
            this.DetailsGrid.DataBind();
            this.DetailsGrid.EditItemIndex = e.Item.ItemIndex;
            this.DetailsGrid.DataBind();
        }
        
        private void DetailsGrid_DeleteCommand(object source, System.Web.UI.WebControls.DataGridCommandEventArgs e) {
            int DetID = Convert.ToInt32(this.DetailsGrid.DataKeys[e.Item.ItemIndex]);
            // 現時点では仮のDeletedを設定する処理を行う。
            // この時点ではデータベースの内容に変更を加えない。
            DataSet DS = ((DataSet)(Session["DataSet"]));
            DataRow R = DS.Tables["details"].Rows.Find(DetID);
            // DataRow.Delete marks an existing row as Deleted; the bound view hides that row, and
            // AcceptBtn_Click later sends it. A row still in the Added state is removed from the
            // table at once.
            R.Delete();
            Session["DataSet"] = DS;
            this.DetailsGrid.DataSource = DS;
            this.DetailsGrid.DataMember = "details";
            this.DetailsGrid.DataKeyField = "detailid";
            this.DetailsGrid.DataBind();
        }
        
        /// <summary>
        /// Writes the edited values into the session row once the product name resolves to exactly
        /// one product. A name matching several products switches the item to a drop-down and waits
        /// for another Update click. A name matching none leaves the row unchanged and still in
        /// edit mode.
        /// </summary>
        private void DetailsGrid_UpdateCommand(object source, System.Web.UI.WebControls.DataGridCommandEventArgs e) {
            int DetID = Convert.ToInt32(this.DetailsGrid.DataKeys[e.Item.ItemIndex]);
            DataSet DS = ((DataSet)(Session["DataSet"]));
            DataRow R = DS.Tables["details"].Rows.Find(DetID);
            bool pnfromtextbox;
            string productname;
            // The productname text box is hidden only by the multiple-match branch below. A
            // visible text box means a first search with GetProductsByName. A hidden one means the
            // user picked an exact name from productlist, which is searched with
            // GetProductsByEqualName.
            if (e.Item.FindControl("productname").Visible) {
                productname = ((TextBox)(e.Item.FindControl("productname"))).Text;
                pnfromtextbox = true;
            }
            else {
                productname = ((DropDownList)(e.Item.FindControl("productlist"))).SelectedValue;
                pnfromtextbox = false;
            }
            decimal price;
            int num;
            // Both fields must parse before anything is written. On failure the handler returns
            // with the row unchanged and still in edit mode, and shows a message in the item's
            // destmsg label.
            if (!decimal.TryParse(((TextBox)(e.Item.FindControl("price"))).Text, out price) || !int.TryParse(((TextBox)(e.Item.FindControl("num"))).Text, out num)) {
                Label NumMsg = ((Label)(e.Item.FindControl("destmsg")));
                NumMsg.Text = "<BR>価格と数量には数値を入力してください";
                NumMsg.Visible = true;
                return;
            }
            string comm = ((TextBox)(e.Item.FindControl("comment"))).Text;
            ProductExcel.ProductsWebSrv.Products Prod = new ProductExcel.ProductsWebSrv.Products();
            DataSet DS2;
            if (pnfromtextbox) DS2 = Prod.GetProductsByName(productname); else {
                DS2 = Prod.GetProductsByEqualName(productname);
            }
            DataTable Tbl2 = DS2.Tables["products"];
            System.Web.UI.WebControls.DropDownList DDLprd;
            DataRow PR;
            System.Web.UI.WebControls.Label ErrMsg2;
            // The count of matching product rows decides the outcome: none shows a message, one
            // updates the row, and more than one offers the matches to choose from.
            switch (Tbl2.Rows.Count) {
                case 0:
                    ErrMsg2 = ((System.Web.UI.WebControls.Label)(e.Item.FindControl("destmsg")));
                    ErrMsg2.Text = "<BR>該当する商品が見つかりません";
                    ErrMsg2.Visible = true;
                    break;
                case 1:
                    PR = Tbl2.Rows[0];
                    // The stored name comes from the matched product row rather than from what was
                    // typed, and refproductid links the detail to that product.
                    productname = Convert.ToString(PR["productname"]);
                    R["refproductid"] = Convert.ToInt32(PR["productid"]);
                    R["productname"] = productname;
                    // A price of 0 takes the product's own price. Example: price 0, num 3 and a
                    // product price of 250 store price 250 and subtotal 750, while a typed price
                    // of 200 gives subtotal 600.
                    if (price == 0) price = Convert.ToDecimal(PR["price"]);
                    R["price"] = price;
                    R["num"] = num;
                    R["comment"] = comm;
                    R["subtotal"] = num * price;
                    R["lastupdate"] = DateTime.Now;
                    // Only the session DataSet changes here; the new values reach the service when
                    // AcceptBtn_Click sends the whole DataSet.
                    Session["DataSet"] = DS;
                    this.DetailsGrid.EditItemIndex = -1;
                    this.DetailsGrid.DataSource = DS;
                    this.DetailsGrid.DataMember = "details";
                    this.DetailsGrid.DataKeyField = "detailid";
                    this.DetailsGrid.DataBind();
                    break;
                default:
                    ErrMsg2 = ((System.Web.UI.WebControls.Label)(e.Item.FindControl("destmsg")));
                    ErrMsg2.Text = "<BR>該当する商品が複数見つかりました";
                    ErrMsg2.Visible = true;
                    DDLprd = ((System.Web.UI.WebControls.DropDownList)(e.Item.FindControl("productlist")));
                    DDLprd.DataSource = DS2;
                    DDLprd.DataMember = "products";
                    DDLprd.DataTextField = "productname";
                    // Text and value are both the product name, so SelectedValue on the next
                    // Update click is an exact name for GetProductsByEqualName.
                    DDLprd.DataValueField = "productname";
                    DDLprd.Visible = true;
                    // Hiding the text box makes the next Update click on this item read
                    // productlist instead.
                    e.Item.FindControl("productname").Visible = false;
                    DDLprd.DataBind();
                    break;
            }
        }
        
        /// <summary>
        /// Discards every pending add, edit and delete by replacing the session DataSet with a
        /// fresh copy from the service. It uses the OrderID that Page_Load parsed for this request.
        /// </summary>
        private void ResetBtn_Click(object sender, System.EventArgs e) {
            DataSet DS = this.ReloadOrderDetails(this.OrderID);
            this.DetailsGrid.DataSource = DS;
            this.DetailsGrid.DataMember = "details";
            this.DetailsGrid.DataKeyField = "detailid";
            this.DetailsGrid.DataBind();
            Session["DataSet"] = DS;
        }
        
        /// <summary>
        /// Sends the whole session DataSet, with added, edited and deleted rows alike, to
        /// UpdateOrderDetails. It then replaces the DataSet's contents with the XML the service
        /// returns and reports the outcome in ErrLabel.
        /// </summary>
        private void AcceptBtn_Click(object sender, System.EventArgs e) {
            // セッションのデータセットを取り出す。
            DataSet DS = ((DataSet)(Session["DataSet"]));
            // ProductsWebSrvを呼び出して、注文表を更新する。
            ProductExcel.ProductsWebSrv.Products Prod = new ProductExcel.ProductsWebSrv.Products();
            string newds;
            // Row errors left from an earlier attempt are cleared on both tables first, so
            // HasErrors after the reload reflects only this update. The session DataSet must
            // therefore contain an orders table as well as details.
            foreach (DataRow R in DS.Tables["orders"].GetErrors()) {
                R.ClearErrors();
            }
            foreach (DataRow R in DS.Tables["details"].GetErrors()) {
                R.ClearErrors();
            }
            newds = Prod.UpdateOrderDetails(DS);
            // Clear empties every table but keeps the schema, and ReadXml refills the same DataSet
            // object from the returned string. HasErrors is then true when any refilled row
            // carries an error, and that decides which of the two messages is shown.
            DS.Clear();
            DS.ReadXml(new System.IO.StringReader(newds), XmlReadMode.Auto);
            // 更新されたデータセットを使ってデータグリッドを再描画する。
            if (DS.HasErrors) this.ErrLabel.Text = "更新時にいくつかのエラーがあり更新できませんでした"; else this.ErrLabel.Text = "正しく更新しました";
            this.ErrLabel.Visible = true;
            this.DetailsGrid.DataSource = DS;
            this.DetailsGrid.DataMember = "details";
            this.DetailsGrid.DataKeyField = "detailid";
            this.DetailsGrid.DataBind();
            // The refilled DataSet becomes the new working copy for later edits and resets.
            Session["DataSet"] = DS;
        }
    }
}
