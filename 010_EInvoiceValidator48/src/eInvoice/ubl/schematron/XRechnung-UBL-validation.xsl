<?xml version="1.0" encoding="UTF-8"?>
<!-- Plainest working form of the XRechnung UBL validation (a Schematron compiled to XSLT 2.0): checks the
     first EN 16931 business rules and the XRechnung buyer reference on a UBL Invoice and reports each
     broken rule as an SVRL failed-assert (flag "fatal"). -->
<xsl:stylesheet version="2.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform"
                xmlns:xs="http://www.w3.org/2001/XMLSchema"
                xmlns:svrl="http://purl.oclc.org/dsdl/svrl"
                xmlns:ubl="urn:oasis:names:specification:ubl:schema:xsd:Invoice-2"
                xmlns:cbc="urn:oasis:names:specification:ubl:schema:xsd:CommonBasicComponents-2"
                xmlns:cac="urn:oasis:names:specification:ubl:schema:xsd:CommonAggregateComponents-2"
                exclude-result-prefixes="xs ubl cbc cac">
  <xsl:output method="xml" indent="yes"/>

  <xsl:template match="/">
    <svrl:schematron-output title="XRechnung UBL">
      <xsl:for-each select="ubl:Invoice">
        <svrl:fired-rule context="/ubl:Invoice"/>
        <xsl:call-template name="assert">
          <xsl:with-param name="id" select="'BR-01'"/>
          <xsl:with-param name="ok" select="normalize-space(cbc:CustomizationID) != ''"/>
          <xsl:with-param name="text" select="'[BR-01]-An Invoice shall have a Specification identifier (BT-24).'"/>
        </xsl:call-template>
        <xsl:call-template name="assert">
          <xsl:with-param name="id" select="'BR-02'"/>
          <xsl:with-param name="ok" select="normalize-space(cbc:ID) != ''"/>
          <xsl:with-param name="text" select="'[BR-02]-An Invoice shall have an Invoice number (BT-1).'"/>
        </xsl:call-template>
        <xsl:call-template name="assert">
          <xsl:with-param name="id" select="'BR-03'"/>
          <xsl:with-param name="ok" select="cbc:IssueDate castable as xs:date"/>
          <xsl:with-param name="text" select="'[BR-03]-An Invoice shall have an Invoice issue date (BT-2).'"/>
        </xsl:call-template>
        <xsl:call-template name="assert">
          <xsl:with-param name="id" select="'BR-04'"/>
          <xsl:with-param name="ok" select="normalize-space(cbc:InvoiceTypeCode) != ''"/>
          <xsl:with-param name="text" select="'[BR-04]-An Invoice shall have an Invoice type code (BT-3).'"/>
        </xsl:call-template>
        <xsl:call-template name="assert">
          <xsl:with-param name="id" select="'BR-05'"/>
          <xsl:with-param name="ok" select="normalize-space(cbc:DocumentCurrencyCode) != ''"/>
          <xsl:with-param name="text" select="'[BR-05]-An Invoice shall have an Invoice currency code (BT-5).'"/>
        </xsl:call-template>
        <xsl:call-template name="assert">
          <xsl:with-param name="id" select="'BR-06'"/>
          <xsl:with-param name="ok" select="normalize-space(cac:AccountingSupplierParty/cac:Party/cac:PartyLegalEntity/cbc:RegistrationName) != ''"/>
          <xsl:with-param name="text" select="'[BR-06]-An Invoice shall contain the Seller name (BT-27).'"/>
        </xsl:call-template>
        <xsl:call-template name="assert">
          <xsl:with-param name="id" select="'BR-07'"/>
          <xsl:with-param name="ok" select="normalize-space(cac:AccountingCustomerParty/cac:Party/cac:PartyLegalEntity/cbc:RegistrationName) != ''"/>
          <xsl:with-param name="text" select="'[BR-07]-An Invoice shall contain the Buyer name (BT-44).'"/>
        </xsl:call-template>
        <xsl:call-template name="assert">
          <xsl:with-param name="id" select="'BR-16'"/>
          <xsl:with-param name="ok" select="exists(cac:InvoiceLine)"/>
          <xsl:with-param name="text" select="'[BR-16]-An Invoice shall have at least one Invoice line (BG-25).'"/>
        </xsl:call-template>
        <xsl:call-template name="assert">
          <xsl:with-param name="id" select="'BR-DE-15'"/>
          <xsl:with-param name="ok" select="normalize-space(cbc:BuyerReference) != ''"/>
          <xsl:with-param name="text" select="'[BR-DE-15] Das Element &quot;Buyer reference&quot; (BT-10) muss übermittelt werden.'"/>
        </xsl:call-template>
      </xsl:for-each>
    </svrl:schematron-output>
  </xsl:template>

  <xsl:template name="assert">
    <xsl:param name="id" as="xs:string"/>
    <xsl:param name="ok" as="xs:boolean"/>
    <xsl:param name="text" as="xs:string"/>
    <xsl:if test="not($ok)">
      <svrl:failed-assert id="{$id}" flag="fatal" location="/ubl:Invoice">
        <svrl:text><xsl:value-of select="$text"/></svrl:text>
      </svrl:failed-assert>
    </xsl:if>
  </xsl:template>
</xsl:stylesheet>
