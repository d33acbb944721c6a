<%@ Page Language="C#" Inherits="autoUpdate.default_inside" %>
<asp:Repeater id="BinList" runat="server" />
