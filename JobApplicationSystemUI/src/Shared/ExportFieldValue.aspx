<%@ Page AutoEventWireup="false" Inherits="JobApplicationSystem.UI.ExportFieldValue" %>
