<%@ Application Inherits="JobApplicationSystem.Global" %>
