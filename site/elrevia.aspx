<%@ Page Inherits="ElreViaClass" %>
