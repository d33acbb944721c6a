<%@ Control Language="C#" AutoEventWireup="false" Inherits="torveVex.texto" %>
<script type="text/javascript">
function pickColor(e) { var w = open('select_color.aspx', 'palette', 'width=320,height=300'); w.addEventListener('pagehide', function () { if (w.returnValue) e.value = w.returnValue; }); }
</script>
<form id="Form1" runat="server" onsubmit="this.XfontName.value = this.getElementsByTagName('select')[0].value; return parent.send(this, 'applyText.aspx');">
Text <input name="ORGSTR" /> left <input name="left" size="3" value="0" /> top <input name="top" size="3" value="0" /><br />
Size <input name="XFontSize" size="3" value="12" /> colour #<input name="XfontColor" size="6" value="000000" /> <input type="button" value="::" onclick="pickColor(this.form.XfontColor);" /> background #<input name="XfontBGColor" size="6" value="FFFFFF" /> <input type="button" value="::" onclick="pickColor(this.form.XfontBGColor);" /><br />
Font <asp:DropDownList ID="fontName" runat="server" /><input type="hidden" name="XfontName" />
<label><input type="checkbox" name="saveMode" value="true" /> and save</label> <input type="submit" value="Add text" />
</form>
