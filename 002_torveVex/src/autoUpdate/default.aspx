<%@ Page Language="C#" Inherits="autoUpdate.defaultaspx" %>
<asp:Repeater id="BinList" runat="server" />
