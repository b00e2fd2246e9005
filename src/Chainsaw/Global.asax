<%@ Application Inherits="Chainsaw.Global" %>
