<%@ Page Language="C#" AutoEventWireup="false" Inherits="GarbeTor.reports_sales_graph" %>
