<%@ WebService Class="Connectivity.Web.Services.SiteService" %>
