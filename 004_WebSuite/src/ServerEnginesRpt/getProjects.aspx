<%@ Page Language="vb" AutoEventWireup="false" Codebehind="ServerEnginesRpt_getProjects.aspx.vb" Inherits="WebSuite.ServerEnginesRpt_getProjects"%>
