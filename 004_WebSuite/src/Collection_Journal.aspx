<%@ Page Language="vb" %>
<%-- The collections screen opens this in its journal frame: the journal of the invoice's project. --%>
<% Response.Redirect("Project/ProjectJournal.aspx?jProjectID=" & Server.UrlEncode(Request.QueryString("jProjectID") & "")) %>
