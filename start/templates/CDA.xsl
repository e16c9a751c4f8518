<?xml version="1.0" encoding="UTF-8"?>
<!-- Shows a CDA document plainly: its title, then each section's title and narrative text. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform" xmlns:n1="urn:hl7-org:v3" exclude-result-prefixes="n1">
  <xsl:output method="html" encoding="UTF-8"/>
  <xsl:template match="/">
    <html>
      <head><title><xsl:value-of select="n1:ClinicalDocument/n1:title"/></title></head>
      <body>
        <h1><xsl:value-of select="n1:ClinicalDocument/n1:title"/></h1>
        <xsl:for-each select="n1:ClinicalDocument/n1:component/n1:structuredBody/n1:component/n1:section">
          <h2><xsl:value-of select="n1:title"/></h2>
          <div><xsl:apply-templates select="n1:text"/></div>
        </xsl:for-each>
      </body>
    </html>
  </xsl:template>
  <!-- The narrative's tables, lists and paragraphs as their HTML counterparts; other markup gives its text. -->
  <xsl:template match="n1:table|n1:thead|n1:tbody|n1:tr|n1:th|n1:td|n1:caption|n1:br">
    <xsl:element name="{local-name()}"><xsl:apply-templates/></xsl:element>
  </xsl:template>
  <xsl:template match="n1:list"><ul><xsl:apply-templates/></ul></xsl:template>
  <xsl:template match="n1:item"><li><xsl:apply-templates/></li></xsl:template>
  <xsl:template match="n1:paragraph"><p><xsl:apply-templates/></p></xsl:template>
</xsl:stylesheet>
