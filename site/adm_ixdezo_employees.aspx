<%@ Page Inherits="IXDEZOEmployeesAdmClass" %>
