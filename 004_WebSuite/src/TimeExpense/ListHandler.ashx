<%@ WebHandler Language="vb" Class="WebSuite.ListHandler" %>
