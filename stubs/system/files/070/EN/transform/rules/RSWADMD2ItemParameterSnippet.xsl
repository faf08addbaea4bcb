<?xml version="1.0" encoding="utf-8"?>
<!-- Initial markup of a web item or command (MDITEMNAME) and of a parameter (PARAMNAME); FULL gives all.
     COMPACT='true' gives the short tags (bi:CHART, bi:WIDTH), else the generic ones (bi:item, bi:param). -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform" xmlns:m="urn:bi:wad:metadata"
  xmlns:bi="http://xml.sap.com/2005/01/bi/wad/bisp" exclude-result-prefixes="m">
  <xsl:param name="MDITEMNAME" select="'FULL'"/>
  <xsl:param name="PARAMNAME" select="'FULL'"/>
  <xsl:param name="COMPACT" select="'true'"/>
  <xsl:template match="/m:biwadmd">
    <bi:SNIPPETS>
      <xsl:for-each select="m:mitems/m:it[(@ic='ITE' or @ic='CMD') and ($MDITEMNAME='FULL' or @in=$MDITEMNAME)]">
        <bi:INITIALCONTENT name="{@in}">
          <xsl:choose>
            <xsl:when test="$COMPACT='true'">
              <xsl:element name="bi:{@in}"><xsl:if test="@ic='ITE'"><xsl:attribute name="name">??</xsl:attribute></xsl:if></xsl:element>
            </xsl:when>
            <xsl:otherwise><bi:item name="??" type="{@in}"/></xsl:otherwise>
          </xsl:choose>
        </bi:INITIALCONTENT>
      </xsl:for-each>
      <xsl:for-each select="m:params/m:pa[$PARAMNAME='FULL' or @pn=$PARAMNAME]">
        <bi:INITIALCONTENT name="{@pn}">
          <xsl:choose>
            <xsl:when test="$COMPACT='true'"><xsl:element name="bi:{@pn}"><xsl:attribute name="value"/></xsl:element></xsl:when>
            <xsl:otherwise><bi:param name="{@pn}" value=""/></xsl:otherwise>
          </xsl:choose>
        </bi:INITIALCONTENT>
      </xsl:for-each>
    </bi:SNIPPETS>
  </xsl:template>
</xsl:stylesheet>
