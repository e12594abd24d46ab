<%@ Application Inherits="ProductWebSrv.Global" %>
