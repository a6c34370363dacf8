<?xml version="1.0" encoding="UTF-8"?>
<!-- Plainest working form of the EN 16931 CII validation (a Schematron compiled to XSLT 2.0), shared by
     the XRechnung CII and the Factur-X profile stylesheets that import it: checks the first EN 16931
     business rules on a CrossIndustryInvoice and reports each broken rule as an SVRL failed-assert
     (flag "fatal"). An importing stylesheet sets $lines-required and adds rules in "national-rules". -->
<xsl:stylesheet version="2.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform"
                xmlns:xs="http://www.w3.org/2001/XMLSchema"
                xmlns:svrl="http://purl.oclc.org/dsdl/svrl"
                xmlns:rsm="urn:un:unece:uncefact:data:standard:CrossIndustryInvoice:100"
                xmlns:ram="urn:un:unece:uncefact:data:standard:ReusableAggregateBusinessInformationEntity:100"
                xmlns:udt="urn:un:unece:uncefact:data:standard:UnqualifiedDataType:100"
                exclude-result-prefixes="xs rsm ram udt">
  <xsl:output method="xml" indent="yes"/>

  <xsl:variable name="lines-required" as="xs:boolean" select="true()"/>

  <xsl:template match="/">
    <svrl:schematron-output title="EN 16931 CII">
      <xsl:for-each select="rsm:CrossIndustryInvoice">
        <svrl:fired-rule context="/rsm:CrossIndustryInvoice"/>
        <xsl:variable name="agreement" select="rsm:SupplyChainTradeTransaction/ram:ApplicableHeaderTradeAgreement"/>
        <xsl:call-template name="assert">
          <xsl:with-param name="id" select="'BR-01'"/>
          <xsl:with-param name="ok" select="normalize-space(rsm:ExchangedDocumentContext/ram:GuidelineSpecifiedDocumentContextParameter/ram:ID) != ''"/>
          <xsl:with-param name="text" select="'[BR-01]-An Invoice shall have a Specification identifier (BT-24).'"/>
        </xsl:call-template>
        <xsl:call-template name="assert">
          <xsl:with-param name="id" select="'BR-02'"/>
          <xsl:with-param name="ok" select="normalize-space(rsm:ExchangedDocument/ram:ID) != ''"/>
          <xsl:with-param name="text" select="'[BR-02]-An Invoice shall have an Invoice number (BT-1).'"/>
        </xsl:call-template>
        <xsl:call-template name="assert">
          <xsl:with-param name="id" select="'BR-03'"/>
          <xsl:with-param name="ok" select="matches(normalize-space(rsm:ExchangedDocument/ram:IssueDateTime/udt:DateTimeString), '^[0-9]{8}$')"/>
          <xsl:with-param name="text" select="'[BR-03]-An Invoice shall have an Invoice issue date (BT-2).'"/>
        </xsl:call-template>
        <xsl:call-template name="assert">
          <xsl:with-param name="id" select="'BR-04'"/>
          <xsl:with-param name="ok" select="normalize-space(rsm:ExchangedDocument/ram:TypeCode) != ''"/>
          <xsl:with-param name="text" select="'[BR-04]-An Invoice shall have an Invoice type code (BT-3).'"/>
        </xsl:call-template>
        <xsl:call-template name="assert">
          <xsl:with-param name="id" select="'BR-05'"/>
          <xsl:with-param name="ok" select="normalize-space(rsm:SupplyChainTradeTransaction/ram:ApplicableHeaderTradeSettlement/ram:InvoiceCurrencyCode) != ''"/>
          <xsl:with-param name="text" select="'[BR-05]-An Invoice shall have an Invoice currency code (BT-5).'"/>
        </xsl:call-template>
        <xsl:call-template name="assert">
          <xsl:with-param name="id" select="'BR-06'"/>
          <xsl:with-param name="ok" select="normalize-space($agreement/ram:SellerTradeParty/ram:Name) != ''"/>
          <xsl:with-param name="text" select="'[BR-06]-An Invoice shall contain the Seller name (BT-27).'"/>
        </xsl:call-template>
        <xsl:call-template name="assert">
          <xsl:with-param name="id" select="'BR-07'"/>
          <xsl:with-param name="ok" select="normalize-space($agreement/ram:BuyerTradeParty/ram:Name) != ''"/>
          <xsl:with-param name="text" select="'[BR-07]-An Invoice shall contain the Buyer name (BT-44).'"/>
        </xsl:call-template>
        <xsl:if test="$lines-required">
          <xsl:call-template name="assert">
            <xsl:with-param name="id" select="'BR-16'"/>
            <xsl:with-param name="ok" select="exists(rsm:SupplyChainTradeTransaction/ram:IncludedSupplyChainTradeLineItem)"/>
            <xsl:with-param name="text" select="'[BR-16]-An Invoice shall have at least one Invoice line (BG-25).'"/>
          </xsl:call-template>
        </xsl:if>
        <xsl:call-template name="national-rules">
          <xsl:with-param name="agreement" select="$agreement"/>
        </xsl:call-template>
      </xsl:for-each>
    </svrl:schematron-output>
  </xsl:template>

  <xsl:template name="national-rules">
    <xsl:param name="agreement"/>
  </xsl:template>

  <xsl:template name="assert">
    <xsl:param name="id" as="xs:string"/>
    <xsl:param name="ok" as="xs:boolean"/>
    <xsl:param name="text" as="xs:string"/>
    <xsl:if test="not($ok)">
      <svrl:failed-assert id="{$id}" flag="fatal" location="/rsm:CrossIndustryInvoice">
        <svrl:text><xsl:value-of select="$text"/></svrl:text>
      </svrl:failed-assert>
    </xsl:if>
  </xsl:template>
</xsl:stylesheet>
