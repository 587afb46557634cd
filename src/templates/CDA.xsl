<?xml version="1.0" encoding="UTF-8"?>
<!-- Renders a saved CDA document as HTML: the title, the patient and each section's title and narrative table. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform" xmlns:n1="urn:hl7-org:v3" exclude-result-prefixes="n1">
  <xsl:output method="html" indent="yes" encoding="UTF-8"/>
  <xsl:template match="/">
    <html>
      <head><title><xsl:value-of select="n1:ClinicalDocument/n1:title"/></title></head>
      <body>
        <h1><xsl:value-of select="n1:ClinicalDocument/n1:title"/></h1>
        <xsl:for-each select="n1:ClinicalDocument/n1:recordTarget/n1:patientRole/n1:patient/n1:name">
          <h2>Patient: <xsl:value-of select="n1:given"/><xsl:text> </xsl:text><xsl:value-of select="n1:family"/></h2>
        </xsl:for-each>
        <xsl:for-each select="n1:ClinicalDocument/n1:component/n1:structuredBody/n1:component/n1:section">
          <h3><xsl:value-of select="n1:title"/></h3>
          <xsl:apply-templates select="n1:text"/>
        </xsl:for-each>
      </body>
    </html>
  </xsl:template>
  <xsl:template match="n1:table|n1:caption|n1:thead|n1:tbody|n1:tr|n1:th|n1:td">
    <xsl:element name="{local-name()}">
      <xsl:if test="local-name()='table'"><xsl:attribute name="border">1</xsl:attribute></xsl:if>
      <xsl:apply-templates/>
    </xsl:element>
  </xsl:template>
</xsl:stylesheet>
