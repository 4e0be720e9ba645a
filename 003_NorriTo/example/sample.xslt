<?xml version="1.0"?>
<!-- Shows the reader's language section, which the placeholder hands over as <XX>text</XX>. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:output method="html" />
  <xsl:template match="/*">
    <div class="xmlContent"><xsl:value-of select="." /></div>
  </xsl:template>
</xsl:stylesheet>
