<%@ Page Language="C#" AutoEventWireup="false" Inherits="torveVex.country_chart" %>
<embed src="<%# ChartFile %>" flashvars="dataURL=<%# XMLurl %>" type="application/x-shockwave-flash" width="100%" height="380" />
