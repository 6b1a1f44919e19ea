<%@ Page Inherits="IOSClass" %>
