<%@ WebService Class="Connectivity.Web.Services.AdminService" %>
