<%@ Page Inherits="PrileVioClass" %>
