<?xml version="1.0" encoding="utf-8"?>
<!-- Metadata document to an XML schema of the bi tags: one element per item, keyword and parameter. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform" xmlns:m="urn:bi:wad:metadata"
  xmlns:xs="http://www.w3.org/2001/XMLSchema" xmlns:bi="http://xml.sap.com/2005/01/bi/wad/bisp" exclude-result-prefixes="m">
  <xsl:template match="/m:biwadmd">
    <xs:schema targetNamespace="http://xml.sap.com/2005/01/bi/wad/bisp" elementFormDefault="qualified">
      <xs:complexType name="ITEM" mixed="true">
        <xs:sequence><xs:any minOccurs="0" maxOccurs="unbounded" processContents="lax"/></xs:sequence>
        <xs:anyAttribute processContents="lax"/>
      </xs:complexType>
      <xsl:for-each select="m:nonmitems/m:it[@ic='KYW']">
        <xs:element name="{translate(@in,'ABCDEFGHIJKLMNOPQRSTUVWXYZ','abcdefghijklmnopqrstuvwxyz')}" type="bi:ITEM"/>
      </xsl:for-each>
      <xsl:for-each select="m:mitems/m:it">
        <xs:element name="{@in}" type="bi:ITEM"/>
      </xsl:for-each>
      <xsl:apply-templates select="m:params/m:pa"/>
    </xs:schema>
  </xsl:template>
  <xsl:template match="m:pa">
    <xs:element name="{@pn}">
      <xs:annotation><xs:documentation><xsl:value-of select="@ca"/></xs:documentation></xs:annotation>
      <xs:complexType>
        <xs:attribute name="value">
          <xs:simpleType>
            <xs:restriction base="xs:string">
              <xsl:if test="@pt='BOOL'"><xs:enumeration value=" "/><xs:enumeration value="X"/></xsl:if>
              <xsl:for-each select="m:pvs/m:pv"><xs:enumeration value="{@vk}"/></xsl:for-each>
            </xs:restriction>
          </xs:simpleType>
        </xs:attribute>
        <xs:attribute name="text" type="xs:string"/>
      </xs:complexType>
    </xs:element>
  </xsl:template>
</xsl:stylesheet>
