<?xml version="1.0" encoding="UTF-8"?>
<!-- Plainest working form of the XRechnung CII validation: the EN 16931 CII rules plus the XRechnung
     buyer reference rule. -->
<xsl:stylesheet version="2.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform"
                xmlns:ram="urn:un:unece:uncefact:data:standard:ReusableAggregateBusinessInformationEntity:100"
                exclude-result-prefixes="ram">
  <xsl:import href="EN16931-CII-validation.xsl"/>

  <xsl:template name="national-rules">
    <xsl:param name="agreement"/>
    <xsl:call-template name="assert">
      <xsl:with-param name="id" select="'BR-DE-15'"/>
      <xsl:with-param name="ok" select="normalize-space($agreement/ram:BuyerReference) != ''"/>
      <xsl:with-param name="text" select="'[BR-DE-15] Das Element &quot;Buyer reference&quot; (BT-10) muss übermittelt werden.'"/>
    </xsl:call-template>
  </xsl:template>
</xsl:stylesheet>
