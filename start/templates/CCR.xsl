<?xml version="1.0" encoding="UTF-8"?>
<!-- Shows a CCR document plainly: a title, then each section of its body with one line of text per entry. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform" xmlns:ccr="urn:astm-org:CCR" exclude-result-prefixes="ccr">
  <xsl:output method="html" encoding="UTF-8"/>
  <xsl:template match="/">
    <html>
      <head><title>Continuity of Care Record</title></head>
      <body>
        <h1>Continuity of Care Record</h1>
        <xsl:for-each select="ccr:ContinuityOfCareRecord/ccr:Body/*">
          <h2><xsl:value-of select="local-name()"/></h2>
          <xsl:for-each select="*">
            <p>
              <xsl:for-each select=".//ccr:Text">
                <xsl:if test="position() &gt; 1">; </xsl:if>
                <xsl:value-of select="."/>
              </xsl:for-each>
            </p>
          </xsl:for-each>
        </xsl:for-each>
      </body>
    </html>
  </xsl:template>
</xsl:stylesheet>
