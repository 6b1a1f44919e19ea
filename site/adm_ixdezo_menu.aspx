<%@ Page Inherits="IXDEZOMenuAdmClass" %>
