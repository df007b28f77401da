<%@ WebService Class="Connectivity.Web.Services.InformationService" %>
