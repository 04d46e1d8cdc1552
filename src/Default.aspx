<%@ Page AutoEventWireup="false" MasterPageFile="~/Basic.Master" Inherits="Prilaro._Default" %>
<%@ Register TagPrefix="prilaro" TagName="Label" Src="~/Label.ascx" %>
<asp:Content ContentPlaceHolderID="contents" runat="server">
    <prilaro:Label ID="lblItemName" runat="server" Sanitize="true" />
    <prilaro:Label ID="lblPrice" runat="server" Format="Price: {0}" />
</asp:Content>
