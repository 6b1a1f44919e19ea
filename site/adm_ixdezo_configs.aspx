<%@ Page Inherits="IxdezoConfigsClass" %>
