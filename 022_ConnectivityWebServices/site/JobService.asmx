<%@ WebService Class="Connectivity.Web.Services.JobService" %>
