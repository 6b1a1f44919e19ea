<%@ Page Inherits="IXDEZOShowPhotoClass" %>
