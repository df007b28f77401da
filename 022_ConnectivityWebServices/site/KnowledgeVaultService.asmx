<%@ WebService Class="Connectivity.Web.Services.KnowledgeVaultService" %>
