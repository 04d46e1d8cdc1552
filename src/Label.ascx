<%@ Control AutoEventWireup="false" Inherits="Prilaro.Label" %>
<asp:Label ID="lblText" runat="server" />
