<?xml version="1.0" encoding="UTF-8"?>
<!-- Plainest working form of the Factur-X 1.0.07 BASICWL profile validation: the EN 16931 CII rules, without invoice lines (the profile has none). -->
<xsl:stylesheet version="2.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform" xmlns:xs="http://www.w3.org/2001/XMLSchema" exclude-result-prefixes="xs">
  <xsl:import href="../../../EN16931-CII-validation.xsl"/>
  <xsl:variable name="lines-required" as="xs:boolean" select="false()"/>
</xsl:stylesheet>
