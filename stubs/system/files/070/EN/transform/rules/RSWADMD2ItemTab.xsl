<?xml version="1.0" encoding="utf-8"?>
<!-- Item tree: the visible web items, sorted by group and name. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform" xmlns:m="urn:bi:wad:metadata" exclude-result-prefixes="m">
  <xsl:template match="/m:biwadmd">
    <ITEMTREE>
      <xsl:for-each select="m:mitems/m:it[@ic='ITE' and not(contains(@gr,'HIDDEN'))]">
        <xsl:sort select="@gr"/><xsl:sort select="@in"/>
        <ITEM name="{@in}" group="{@gr}"/>
      </xsl:for-each>
    </ITEMTREE>
  </xsl:template>
</xsl:stylesheet>
