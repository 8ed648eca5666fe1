<%@ Page Language="C#" AutoEventWireup="false" Inherits="GarbeTor.logout" %>
