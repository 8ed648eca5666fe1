<%@ Page Language="C#" AutoEventWireup="false" Inherits="GarbeTor.Affiliate1" %>
