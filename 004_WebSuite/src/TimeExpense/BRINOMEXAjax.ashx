<%@ WebHandler Language="vb" Class="WebSuite.BRINOMEXAjax" %>
