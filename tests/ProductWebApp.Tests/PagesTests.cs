/*
 * These tests drive the pages through Browser and use Srv, the web service proxy, to create rows
 * before a page loads and to read the database after a postback, so each check sees what the page
 * really stored. Every product or order name comes from NewName, so tests can share one database
 * and Row or Contains lookups match only the current test's rows. The conflict tests change a row
 * through Srv between loading a page and posting it back, so the version the page holds is stale
 * when it saves, deletes or accepts.
 */
namespace ProductWebApp.Tests {
    using System;
    using System.Data;
    using ProductExcel.ProductsWebSrv;
    using Xunit;

    // The pages under http://localhost/ProductWebApp/, driven as a browser drives them,
    // against the running service. Each test makes its own rows, named uniquely.
    public class PagesTests {
        private readonly Products Srv = new Products();
        private readonly Browser B = new Browser();

        private static string NewName() {
            // A "w" and 20 hex digits of a new Guid give 21 letters and digits. That needs no
            // quoting inside the Orders filter and is almost surely unmatched by other rows.
            return "w" + Guid.NewGuid().ToString("N").Substring(0, 20);
        }

        private DataRow Product(string name) {
            // Gives the first products row for the name, or null when there is none; the delete
            // checks rely on that null.
            DataRow[] rows = Srv.GetProductsByEqualName(name).Tables["products"].Select();
            return rows.Length == 0 ? null : rows[0];
        }

        private DataRow AddProduct(string name, decimal price) {
            // Fails the test at once if the service refuses the insert, then reads the row back so
            // callers get its productid and version.
            Assert.True(Srv.AddProduct(name, price, "c"));
            return Product(name);
        }

        private DataRow[] Orders(string filter) {
            // The filter is a DataTable.Select expression over all orders, such as "orderid=5" or
            // "customername='w…'".
            return Srv.GetOrders().Tables["orders"].Select(filter);
        }

        [Fact] public void ProductsView_ListsEditsAddsAndDeletes() {
            string name = NewName(), renamed = NewName(), added = NewName();
            AddProduct(name, 100m);
            Assert.Contains(name, B.Get("ProductsView.aspx"));
            Assert.Contains("href=\"OrderView.aspx\"", B.Page);
            B.Click(name, "編集");
            // Cancel must leave the row out of edit mode, which the empty text-box list below
            // checks.
            B.Click(name, "キャンセル");
            Assert.Empty(B.TextBoxes(name));
            B.Click(name, "編集");
            string[] t = B.TextBoxes(name);
            // In page order t[0] is the name box and t[1] the price box, as the checks on the new
            // name and the 250 price confirm.
            B.Click(name, "更新", t[0], renamed, t[1], "250");
            Assert.Contains(renamed, B.Row(renamed));
            Assert.Equal(250m, (decimal)Product(renamed)["price"]);
            B.Post("NewButton", "新規");
            // The new blank row is the only one in edit mode, so the update link text ">更新<" finds
            // it.
            t = B.TextBoxes(">更新<");
            B.Click(">更新<", "更新", t[0], added, t[1], "30", t[2], "new");
            Assert.Contains(added, B.Page);
            Assert.Equal("new", Product(added)["comment"]);
            B.Click(renamed, "削除");
            Assert.DoesNotContain(renamed, B.Page);
            Assert.Null(Product(renamed));
        }

        [Fact] public void ProductsView_RefusesSaveAndDeleteOfARowChangedMeanwhile() {
            string name = NewName();
            DataRow r = AddProduct(name, 100m);
            B.Get("ProductsView.aspx");
            B.Click(name, "編集");
            string[] t = B.TextBoxes(name);
            // The update made through the service gives the row a new version, so the page's
            // postback below, which carries the old one, must be refused and the price must stay
            // 200.
            Assert.True(Srv.UpdateProduct((int)r["productid"], (byte[])r["version"], name, 200m, "other"));
            B.Click(name, "更新", t[1], "300");
            Assert.Contains("更新できませんでした", B.Page);
            Assert.Equal(200m, (decimal)Product(name)["price"]);
            // r is read again because the update above changed the version; with the old one this
            // second update would also be refused.
            r = Product(name);
            Assert.True(Srv.UpdateProduct((int)r["productid"], (byte[])r["version"], name, 400m, "other"));
            B.Click(name, "削除");
            Assert.Contains("削除できませんでした", B.Page);
            Assert.Equal(400m, (decimal)Product(name)["price"]);
        }

        [Fact] public void OrderView_ListsLinksEditsAddsAndDeletes() {
            string name = NewName(), renamed = NewName(), added = NewName();
            int id = Srv.AddOrder(name, "100-0001", "Tokyo", "03", "c");
            Assert.Contains(name, B.Get("OrderView.aspx"));
            Assert.Contains("href=\"ProductsView.aspx\"", B.Page);
            Assert.Contains("href=\"Detail.aspx?id=" + id + "\"", B.Row(name));
            B.Click(name, "編集");
            string[] t = B.TextBoxes(name);
            // t[3] is the fourth text box, the tel box, as the check on "06" below confirms.
            B.Click(name, "更新", t[0], renamed, t[3], "06");
            Assert.Equal("06", Orders("orderid=" + id)[0]["tel"]);
            Assert.Equal(renamed, Orders("orderid=" + id)[0]["customername"]);
            B.Post("NewButton", "新規");
            t = B.TextBoxes(">更新<");
            B.Click(">更新<", "更新", t[0], added, t[2], "Osaka");
            Assert.Contains(added, B.Page);
            DataRow order = Orders("customername='" + added + "'")[0];
            Assert.Equal("Osaka", order["address"]);
            // A box left blank is expected to be stored as an empty string, not as DBNull.
            Assert.Equal("", order["zip"]);
            B.Click(renamed, "削除");
            Assert.DoesNotContain(renamed, B.Page);
            Assert.Empty(Orders("orderid=" + id));
        }

        [Fact] public void Detail_NewEditDeleteResetAccept() {
            string pname = NewName();
            DataRow p = AddProduct(pname, 500m);
            int id = Srv.AddOrder(NewName(), "", "", "", "");
            Assert.Contains("注文IDが不正です", B.Get("Detail.aspx?id=x"));
            B.Get("Detail.aspx?id=" + id);
            B.Post("NewButton", "新規");
            string[] t = B.TextBoxes(">更新<");
            // t[0] is the product name box and t[2] the quantity box; a 500 price times 2 gives
            // the 1000 that the row must show.
            B.Click(">更新<", "更新", t[0], pname, t[2], "2");
            Assert.Contains(">1000", B.Row(pname));
            // Lines reach the database only on accept, so GetDetails is read after it.
            B.Post("AcceptBtn", "確定");
            Assert.Contains("正しく更新しました", B.Page);
            DataRow line = Srv.GetDetails(id).Tables["details"].Rows[0];
            Assert.Equal(p["productid"], line["refproductid"]);
            Assert.Equal(2, (int)line["num"]);
            B.Click(pname, "編集");
            B.Click(pname, "キャンセル");
            Assert.Empty(B.TextBoxes(pname));
            B.Click(pname, "削除");
            Assert.DoesNotContain(pname, B.Page);
            // Reset brings back the line deleted on the page, so the second delete finds it again;
            // the accept then removes it from the database, leaving no lines.
            B.Post("ResetBtn", "リセット");
            B.Click(pname, "削除");
            B.Post("AcceptBtn", "確定");
            Assert.Contains("正しく更新しました", B.Page);
            Assert.Equal(0, Srv.GetDetails(id).Tables["details"].Rows.Count);
        }

        [Fact] public void Detail_UpdateLooksTheProductUp_NoneSeveralThenTheChosenOne() {
            string stem = NewName();
            AddProduct(stem + "a", 10m);
            AddProduct(stem + "b", 20m);
            B.Get("Detail.aspx?id=" + Srv.AddOrder(NewName(), "", "", "", ""));
            B.Post("NewButton", "新規");
            string box = B.TextBoxes(">更新<")[0], price = B.TextBoxes(">更新<")[1];
            // "abc" in the second box must be rejected as not numeric before any product lookup.
            B.Click(">更新<", "更新", box, stem, price, "abc");
            Assert.Contains("価格と数量には数値を入力してください", B.Page);
            B.Click(">更新<", "更新", box, NewName(), price, "0");
            Assert.Contains("該当する商品が見つかりません", B.Page);
            // The stem is expected to match both products, so the page offers a choice list that
            // holds the "a" product.
            B.Click(">更新<", "更新", box, stem);
            Assert.Contains("該当する商品が複数見つかりました", B.Page);
            Assert.Contains(stem + "a</option>", B.Page);
            // The choice list's name is the name box's name with productname replaced by
            // productlist, and choosing "b" must leave only that product with its price of 20.
            B.Click(">更新<", "更新", box.Replace("productname", "productlist"), stem + "b");
            Assert.DoesNotContain(stem + "a", B.Page);
            Assert.Contains(">20", B.Row(stem + "b"));
        }

        [Fact] public void Detail_AcceptReportsALineChangedMeanwhile() {
            string pname = NewName();
            DataRow p = AddProduct(pname, 100m);
            int id = Srv.AddOrder(NewName(), "", "", "", "");
            DataSet ds = Srv.GetDetails(id);
            ds.Tables["details"].Rows.Add(null, id, p["productid"], 100m, 1);
            Srv.UpdateOrderDetails(ds);
            B.Get("Detail.aspx?id=" + id);
            B.Click(pname, "削除");
            ds = Srv.GetDetails(id);
            // The line changes after the page loaded it, so the page's pending delete conflicts on
            // accept and the quantity stays 5.
            ds.Tables["details"].Rows[0]["num"] = 5;
            Srv.UpdateOrderDetails(ds);
            B.Post("AcceptBtn", "確定");
            Assert.Contains("更新時にいくつかのエラーがあり更新できませんでした", B.Page);
            Assert.Equal(5, (int)Srv.GetDetails(id).Tables["details"].Rows[0]["num"]);
        }
    }
}
