<%@ Page Language="C#" AutoEventWireup="false" Inherits="WebSuite.TestLogin.TestLogin" %>
