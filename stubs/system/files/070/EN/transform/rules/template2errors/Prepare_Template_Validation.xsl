<?xml version="1.0" encoding="utf-8"?>
<!-- Validation template to the validation stylesheet: each rule (a template holding only its message text)
     becomes a template writing an ERROR entry with the tag, the item name and the message. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform" xmlns:o="urn:bi:wad:xsl">
  <xsl:namespace-alias stylesheet-prefix="o" result-prefix="xsl"/>
  <xsl:template match="@*|node()">
    <xsl:copy><xsl:apply-templates select="@*|node()"/></xsl:copy>
  </xsl:template>
  <xsl:template match="xsl:template[not(*) and normalize-space()]">
    <o:template match="{@match}">
      <ERROR tag="{{local-name()}}" name="{{@name}}"><xsl:value-of select="normalize-space()"/></ERROR>
    </o:template>
  </xsl:template>
</xsl:stylesheet>
