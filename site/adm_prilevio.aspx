<%@ Page Inherits="PrileVioAdmClass" %>
