<%@ Page Language="vb" AutoEventWireup="false" Codebehind="GetSummary.aspx.vb" Inherits="WebSuite.GetSummary"%>
