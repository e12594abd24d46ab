<%@ WebService Class="ProductWebSrv.Products" %>
