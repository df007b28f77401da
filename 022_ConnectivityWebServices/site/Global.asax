<%@ Application Inherits="Connectivity.Web.Services.Global" %>
