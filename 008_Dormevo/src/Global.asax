<%@ Application Inherits="MeldaLix.Global" %>
