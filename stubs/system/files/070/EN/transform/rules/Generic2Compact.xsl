<?xml version="1.0" encoding="utf-8"?>
<!-- Generic tags to their short form by the tag list (TAGLISTFILE): bi:item type="CHART" becomes bi:CHART,
     bi:param name="WIDTH" becomes bi:WIDTH. Everything else is copied; whitespace-only text is dropped. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform" xmlns:bi="http://xml.sap.com/2005/01/bi/wad/bisp">
  <xsl:param name="TAGLISTFILE"/>
  <xsl:variable name="tags" select="document($TAGLISTFILE)/bi:TAGLIST/bi:TAG"/>
  <xsl:template match="@*|node()">
    <xsl:copy><xsl:apply-templates select="@*|node()"/></xsl:copy>
  </xsl:template>
  <xsl:template match="text()[not(normalize-space())]"/>
  <xsl:template match="bi:*">
    <xsl:variable name="a" select="$tags[@genericname=local-name(current())]/@genericattrname"/>
    <xsl:variable name="t" select="$tags[@genericname=local-name(current()) and @name=current()/@*[local-name()=$a]]"/>
    <xsl:choose>
      <xsl:when test="$t">
        <xsl:element name="bi:{$t/@name}"><xsl:apply-templates select="@*[not(local-name()=$a)]|node()"/></xsl:element>
      </xsl:when>
      <xsl:otherwise>
        <xsl:copy><xsl:apply-templates select="@*|node()"/></xsl:copy>
      </xsl:otherwise>
    </xsl:choose>
  </xsl:template>
</xsl:stylesheet>
