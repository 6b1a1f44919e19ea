<%@ Page Inherits="GarsaLorAdmClass" %>
