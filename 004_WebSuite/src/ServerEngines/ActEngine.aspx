<%@ Page Language="vb" AutoEventWireup="false" Codebehind="ActEngine.aspx.vb" Inherits="WebSuite.ServerEngines_ActEngine"%>
