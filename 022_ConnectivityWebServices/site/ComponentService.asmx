<%@ WebService Class="ComponentService.ComponentService" %>
