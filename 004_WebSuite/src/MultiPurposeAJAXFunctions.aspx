<%@ Page Language="vb" AutoEventWireup="false" Codebehind="MultiPurposeAJAXFunctions.aspx.vb" Inherits="WebSuite.MultiPurposeAJAXFunctions"%>
