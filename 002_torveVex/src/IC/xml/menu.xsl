<?xml version="1.0"?>
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
<xsl:output method="html"/>
<xsl:template match="/menu">
<xsl:for-each select="item"><a href="{@href}"><xsl:value-of select="@text"/></a> | </xsl:for-each>
</xsl:template>
</xsl:stylesheet>
