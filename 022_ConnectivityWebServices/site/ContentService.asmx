<%@ WebService Class="Connectivity.Web.Services.ContentService" %>
