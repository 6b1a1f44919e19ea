<%@ Page Inherits="GarsaLorClass" %>
