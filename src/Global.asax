<%@ Application Language="C#" Inherits="GarbeTor.Global" %>
