<%@ WebService Class="Connectivity.Web.Services.SecurityService" %>
