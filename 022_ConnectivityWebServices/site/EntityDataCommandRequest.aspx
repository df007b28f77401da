<%@ Page Language="C#" Inherits="Connectivity.Web.Services.EntityDataCommandRequest" AutoEventWireup="false" %>
