<?xml version="1.0" encoding="utf-8"?>
<!-- Moves a BOM document into the namespace http://AutodeskDM/Schemas/Design/BOM/07/27/2005/, keeping element names, attributes and text. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:output method="xml" encoding="utf-8"/>
  <xsl:template match="*">
    <xsl:element name="{local-name()}" namespace="http://AutodeskDM/Schemas/Design/BOM/07/27/2005/">
      <xsl:copy-of select="@*"/>
      <xsl:apply-templates/>
    </xsl:element>
  </xsl:template>
</xsl:stylesheet>
