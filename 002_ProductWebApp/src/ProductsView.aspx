<%@ Page Inherits="ProductWebApp.ProductsView" %>
<html>
<head><meta http-equiv="Content-Type" content="text/html; charset=utf-8"><title>商品一覧</title></head>
<body>
<form id="Form1" method="post" runat="server">
<asp:HyperLink id="HyperLink1" runat="server" NavigateUrl="OrderView.aspx">注文一覧へ</asp:HyperLink>
<asp:Button id="NewButton" runat="server" Text="新規"></asp:Button>
<asp:Label id="ErrLabel" runat="server" ForeColor="Red" EnableViewState="False"></asp:Label>
<asp:DataGrid id="ProductsGrid" runat="server" AutoGenerateColumns="False">
<Columns>
<asp:BoundColumn DataField="productid" HeaderText="商品ID" ReadOnly="True"></asp:BoundColumn>
<asp:TemplateColumn HeaderText="商品名">
<ItemTemplate><%# DataBinder.Eval(Container.DataItem, "productname") %></ItemTemplate>
<EditItemTemplate><asp:TextBox id="productname" runat="server" Text='<%# DataBinder.Eval(Container.DataItem, "productname") %>'></asp:TextBox></EditItemTemplate>
</asp:TemplateColumn>
<asp:TemplateColumn HeaderText="価格">
<ItemTemplate><%# DataBinder.Eval(Container.DataItem, "price") %></ItemTemplate>
<EditItemTemplate><asp:TextBox id="price" runat="server" Text='<%# DataBinder.Eval(Container.DataItem, "price") %>'></asp:TextBox></EditItemTemplate>
</asp:TemplateColumn>
<asp:TemplateColumn HeaderText="備考">
<ItemTemplate><%# DataBinder.Eval(Container.DataItem, "comment") %></ItemTemplate>
<EditItemTemplate><asp:TextBox id="comment" runat="server" Text='<%# DataBinder.Eval(Container.DataItem, "comment") %>'></asp:TextBox></EditItemTemplate>
</asp:TemplateColumn>
<asp:TemplateColumn Visible="False"><ItemTemplate><asp:Label id="version" runat="server" Text='<%# Convert.ToBase64String((byte[])DataBinder.Eval(Container.DataItem, "version")) %>'></asp:Label></ItemTemplate></asp:TemplateColumn>
<asp:EditCommandColumn EditText="編集" UpdateText="更新" CancelText="キャンセル"></asp:EditCommandColumn>
<asp:ButtonColumn CommandName="Delete" Text="削除"></asp:ButtonColumn>
</Columns>
</asp:DataGrid>
</form>
</body>
</html>
