<%@ Application Inherits="ProductWebApp.Global" %>
