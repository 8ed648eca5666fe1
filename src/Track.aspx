<%@ Page Language="C#" AutoEventWireup="false" Inherits="GarbeTor.Track" %>
