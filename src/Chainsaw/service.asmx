<%@ WebService Class="Chainsaw.Service" %>
