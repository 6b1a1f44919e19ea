<%@ Page Inherits="ZalleRixClass" %>
