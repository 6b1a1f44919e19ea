<%@ Page Inherits="IXDEZOMailGroupsAdmClass" %>
