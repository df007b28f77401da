<%@ WebService Class="Connectivity.Web.Services.DocumentService, Connectivity.Web.Services.Objects" %>
