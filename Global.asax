<%@ Application Inherits="VisitorManagementSystem.MvcApplication" Language="VB" %>
