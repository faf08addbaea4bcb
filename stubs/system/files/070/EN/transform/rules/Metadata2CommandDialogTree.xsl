<?xml version="1.0" encoding="utf-8"?>
<!-- Tree of the visible commands, one node per group. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform" xmlns:m="urn:bi:wad:metadata" exclude-result-prefixes="m">
  <xsl:key name="gr" match="m:mitems/m:it[@ic='CMD']" use="@gr"/>
  <xsl:template match="/m:biwadmd">
    <DIALOGTREE>
      <xsl:for-each select="m:mitems/m:it[generate-id()=generate-id(key('gr',@gr)[1]) and not(contains(@gr,'HIDDEN'))]">
        <GROUP name="{@gr}">
          <xsl:for-each select="key('gr',@gr)"><ITEM name="{@in}" class="{@ic}"/></xsl:for-each>
        </GROUP>
      </xsl:for-each>
    </DIALOGTREE>
  </xsl:template>
</xsl:stylesheet>
