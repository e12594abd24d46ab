<%@ Page Inherits="ProductWebApp.Detail" %>
<html>
<head><meta http-equiv="Content-Type" content="text/html; charset=utf-8"><title>注文明細</title></head>
<body>
<form id="Form1" method="post" runat="server">
<asp:HyperLink id="HyperLink1" runat="server" NavigateUrl="OrderView.aspx">注文一覧へ</asp:HyperLink>
<asp:Button id="NewButton" runat="server" Text="新規"></asp:Button>
<asp:Button id="ResetBtn" runat="server" Text="リセット"></asp:Button>
<asp:Button id="AcceptBtn" runat="server" Text="確定"></asp:Button>
<asp:Label id="ErrLabel" runat="server" ForeColor="Red"></asp:Label>
<asp:DataGrid id="DetailsGrid" runat="server" AutoGenerateColumns="False">
<Columns>
<asp:BoundColumn DataField="detailid" HeaderText="明細ID" ReadOnly="True"></asp:BoundColumn>
<asp:TemplateColumn HeaderText="商品名">
<ItemTemplate><%# DataBinder.Eval(Container.DataItem, "productname") %></ItemTemplate>
<EditItemTemplate>
<asp:TextBox id="productname" runat="server" Text='<%# DataBinder.Eval(Container.DataItem, "productname") %>'></asp:TextBox>
<asp:DropDownList id="productlist" runat="server" Visible="False"></asp:DropDownList>
<asp:Label id="destmsg" runat="server" ForeColor="Red" Visible="False"></asp:Label>
</EditItemTemplate>
</asp:TemplateColumn>
<asp:TemplateColumn HeaderText="価格">
<ItemTemplate><%# DataBinder.Eval(Container.DataItem, "price") %></ItemTemplate>
<EditItemTemplate><asp:TextBox id="price" runat="server" Text='<%# DataBinder.Eval(Container.DataItem, "price") %>'></asp:TextBox></EditItemTemplate>
</asp:TemplateColumn>
<asp:TemplateColumn HeaderText="数量">
<ItemTemplate><%# DataBinder.Eval(Container.DataItem, "num") %></ItemTemplate>
<EditItemTemplate><asp:TextBox id="num" runat="server" Text='<%# DataBinder.Eval(Container.DataItem, "num") %>'></asp:TextBox></EditItemTemplate>
</asp:TemplateColumn>
<asp:BoundColumn DataField="subtotal" HeaderText="小計" ReadOnly="True"></asp:BoundColumn>
<asp:TemplateColumn HeaderText="備考">
<ItemTemplate><%# DataBinder.Eval(Container.DataItem, "comment") %></ItemTemplate>
<EditItemTemplate><asp:TextBox id="comment" runat="server" Text='<%# DataBinder.Eval(Container.DataItem, "comment") %>'></asp:TextBox></EditItemTemplate>
</asp:TemplateColumn>
<asp:EditCommandColumn EditText="編集" UpdateText="更新" CancelText="キャンセル"></asp:EditCommandColumn>
<asp:ButtonColumn CommandName="Delete" Text="削除"></asp:ButtonColumn>
</Columns>
</asp:DataGrid>
</form>
</body>
</html>
