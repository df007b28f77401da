<%@ WebService Class="Connectivity.Web.Services.KnowledgeLibraryService" %>
