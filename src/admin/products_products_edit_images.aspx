<%@ Page Language="C#" AutoEventWireup="false" Inherits="GarbeTor.products_products_edit_images" %>
<%@ Register TagPrefix="uc" TagName="AdminMenu" Src="~/admin/AdminMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminProductMenu" Src="~/admin/AdminProductMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminProductTabs" Src="~/admin/AdminProductTabs.ascx" %>
<%@ Register TagPrefix="uc" TagName="AdminFooter" Src="~/admin/AdminFooter.ascx" %>
<html>
<head><title>Product Images</title></head>
<body>
<uc:AdminMenu id="AdminMenu1" runat="server" />
<uc:AdminProductMenu id="AdminProductMenu1" runat="server" />
<form id="Form1" method="post" enctype="multipart/form-data" runat="server">
<uc:AdminProductTabs id="AdminProductTabs1" runat="server" ActiveTab="4" />
<h1>Images</h1>
<asp:Label ID="lblError" runat="server" ForeColor="Red" EnableViewState="False" /><br>
<asp:TextBox ID="inEditID" runat="server" style="display:none" />
<h2>Large Image of <asp:Label ID="lblProductName" runat="server" /></h2>
<asp:Label ID="lblErrorLarge" runat="server" ForeColor="Red" EnableViewState="False" /><br>
<asp:Image ID="imgLarge" runat="server" AlternateText="Large Image" /><asp:Literal ID="ProductAnimLarge" runat="server" /><br>
<input type="file" id="inLargeImageURL" runat="server" />
<asp:ImageButton ID="btnUploadLargeImage" runat="server" ImageUrl="images/btnUpload.gif" AlternateText="Upload Large Image" OnClick="btnUploadLargeImage_OnClick" />
<asp:ImageButton ID="btnRemoveLargePic" runat="server" ImageUrl="images/btnDelete.gif" AlternateText="Remove Large Image" OnClick="btnRemoveLargePic_OnClick" />
<asp:ImageButton ID="btnRotateLargePic" runat="server" ImageUrl="images/btnRotate.gif" AlternateText="Rotate Large Image" OnClick="btnRotateLargePic_OnClick" /><br>
Width: <asp:TextBox ID="inMedWidth" runat="server" Columns="4" />
Height: <asp:TextBox ID="inMedHeight" runat="server" Columns="4" />
Background: <asp:DropDownList ID="lstMedColor" runat="server" />
<asp:ImageButton ID="btnGenerateMedium" runat="server" ImageUrl="images/btnGenerate.gif" AlternateText="Make Medium From Large" OnClick="btnGenerateMedium_OnClick" />
<h2>Medium Image of <asp:Label ID="lblProductName2" runat="server" /></h2>
<asp:Label ID="lblErrorMedium" runat="server" ForeColor="Red" EnableViewState="False" /><br>
<asp:Image ID="imgMedium" runat="server" AlternateText="Medium Image" /><asp:Literal ID="ProductAnimMedium" runat="server" /><br>
<input type="file" id="inMediumImageURL" runat="server" />
<asp:ImageButton ID="btnUploadMediumImage" runat="server" ImageUrl="images/btnUpload.gif" AlternateText="Upload Medium Image" OnClick="btnUploadMediumImage_OnClick" />
<asp:ImageButton ID="btnRemoveMediumPic" runat="server" ImageUrl="images/btnDelete.gif" AlternateText="Remove Medium Image" OnClick="btnRemoveMediumPic_OnClick" />
<asp:ImageButton ID="btnRotateMediumPic" runat="server" ImageUrl="images/btnRotate.gif" AlternateText="Rotate Medium Image" OnClick="btnRotateMediumPic_OnClick" /><br>
Width: <asp:TextBox ID="inSmallWidth" runat="server" Columns="4" />
Height: <asp:TextBox ID="inSmallHeight" runat="server" Columns="4" />
Background: <asp:DropDownList ID="lstSmallColor" runat="server" />
<asp:ImageButton ID="btnGenerateSmall" runat="server" ImageUrl="images/btnGenerate.gif" AlternateText="Make Small From Medium" OnClick="btnGenerateSmall_OnClick" />
<h2>Small Image of <asp:Label ID="lblProductName3" runat="server" /></h2>
<asp:Label ID="lblErrorSmall" runat="server" ForeColor="Red" EnableViewState="False" /><br>
<asp:Image ID="imgSmall" runat="server" AlternateText="Small Image" /><asp:Literal ID="ProductAnimSmall" runat="server" /><br>
<input type="file" id="inSmallImageURL" runat="server" />
<asp:ImageButton ID="btnUploadSmallImage" runat="server" ImageUrl="images/btnUpload.gif" AlternateText="Upload Small Image" OnClick="btnUploadSmallImage_OnClick" />
<asp:ImageButton ID="btnRemoveSmallPic" runat="server" ImageUrl="images/btnDelete.gif" AlternateText="Remove Small Image" OnClick="btnRemoveSmallPic_OnClick" />
<asp:ImageButton ID="btnRotateSmallPic" runat="server" ImageUrl="images/btnRotate.gif" AlternateText="Rotate Small Image" OnClick="btnRotateSmallPic_OnClick" /><br>
<asp:ImageButton ID="btnBackToList" runat="server" ImageUrl="images/btnBackToList.gif" AlternateText="Back To List" />
</form>
<uc:AdminFooter id="AdminFooter1" runat="server" />
</body>
</html>
