<%@ Application Inherits="McmsHomeport.Global" %>
