<%@ Page Inherits="ElreViaAdmClass" %>
