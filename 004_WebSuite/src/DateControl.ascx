<%@ Control Language="vb" AutoEventWireup="false" Codebehind="DateControl.ascx.vb" Inherits="DateControl" %>
<asp:DropDownList ID="ddMonth2" runat="server" TabIndex="1" />
<asp:DropDownList ID="ddDay2" runat="server" TabIndex="2" />
<asp:DropDownList ID="ddYear2" runat="server" TabIndex="3" />
