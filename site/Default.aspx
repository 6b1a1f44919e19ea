<%@ Page Inherits="IXDEZOMainAdmClass" %>
