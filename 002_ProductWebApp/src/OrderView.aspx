<%@ Page Inherits="ProductWebApp.OrderView" %>
<html>
<head><meta http-equiv="Content-Type" content="text/html; charset=utf-8"><title>注文一覧</title></head>
<body>
<form id="Form1" method="post" runat="server">
<asp:HyperLink id="HyperLink1" runat="server" NavigateUrl="ProductsView.aspx">商品一覧へ</asp:HyperLink>
<asp:Button id="NewButton" runat="server" Text="新規"></asp:Button>
<asp:Label id="ErrLabel" runat="server" ForeColor="Red" EnableViewState="False"></asp:Label>
<asp:DataGrid id="OrdersGrid" runat="server" AutoGenerateColumns="False">
<Columns>
<asp:HyperLinkColumn DataTextField="orderid" DataNavigateUrlField="orderid" DataNavigateUrlFormatString="Detail.aspx?id={0}" HeaderText="注文ID"></asp:HyperLinkColumn>
<asp:TemplateColumn HeaderText="顧客名">
<ItemTemplate><%# DataBinder.Eval(Container.DataItem, "customername") %></ItemTemplate>
<EditItemTemplate><asp:TextBox id="customername" runat="server" Text='<%# DataBinder.Eval(Container.DataItem, "customername") %>'></asp:TextBox></EditItemTemplate>
</asp:TemplateColumn>
<asp:TemplateColumn HeaderText="郵便番号">
<ItemTemplate><%# DataBinder.Eval(Container.DataItem, "zip") %></ItemTemplate>
<EditItemTemplate><asp:TextBox id="zip" runat="server" Text='<%# DataBinder.Eval(Container.DataItem, "zip") %>'></asp:TextBox></EditItemTemplate>
</asp:TemplateColumn>
<asp:TemplateColumn HeaderText="住所">
<ItemTemplate><%# DataBinder.Eval(Container.DataItem, "address") %></ItemTemplate>
<EditItemTemplate><asp:TextBox id="address" runat="server" Text='<%# DataBinder.Eval(Container.DataItem, "address") %>'></asp:TextBox></EditItemTemplate>
</asp:TemplateColumn>
<asp:TemplateColumn HeaderText="電話番号">
<ItemTemplate><%# DataBinder.Eval(Container.DataItem, "tel") %></ItemTemplate>
<EditItemTemplate><asp:TextBox id="tel" runat="server" Text='<%# DataBinder.Eval(Container.DataItem, "tel") %>'></asp:TextBox></EditItemTemplate>
</asp:TemplateColumn>
<asp:TemplateColumn HeaderText="備考">
<ItemTemplate><%# DataBinder.Eval(Container.DataItem, "comment") %></ItemTemplate>
<EditItemTemplate><asp:TextBox id="comment" runat="server" Text='<%# DataBinder.Eval(Container.DataItem, "comment") %>'></asp:TextBox></EditItemTemplate>
</asp:TemplateColumn>
<asp:BoundColumn DataField="total" HeaderText="合計金額" ReadOnly="True"></asp:BoundColumn>
<asp:BoundColumn DataField="orderdate" HeaderText="注文日" ReadOnly="True"></asp:BoundColumn>
<asp:TemplateColumn Visible="False"><ItemTemplate><asp:Label id="version" runat="server" Text='<%# Convert.ToBase64String((byte[])DataBinder.Eval(Container.DataItem, "version")) %>'></asp:Label></ItemTemplate></asp:TemplateColumn>
<asp:EditCommandColumn EditText="編集" UpdateText="更新" CancelText="キャンセル"></asp:EditCommandColumn>
<asp:ButtonColumn CommandName="Delete" Text="削除"></asp:ButtonColumn>
</Columns>
</asp:DataGrid>
</form>
</body>
</html>
