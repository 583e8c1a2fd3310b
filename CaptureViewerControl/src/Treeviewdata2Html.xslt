<?xml version="1.0" encoding="utf-8"?>
<!-- Turns <Treeviewdata><Node Text="" Nodetype=""/></Treeviewdata> into HTML by each node's style:
     OL/UL put the children into list items, B/P/H1-H3 wrap the text, anything else is plain text. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:output method="html" indent="no" omit-xml-declaration="yes"/>

  <xsl:template match="/Treeviewdata">
    <xsl:apply-templates select="Node"/>
  </xsl:template>

  <xsl:template match="Node[@Nodetype='OL']">
    <xsl:value-of select="@Text"/>
    <ol><xsl:for-each select="Node"><li><xsl:apply-templates select="."/></li></xsl:for-each></ol>
  </xsl:template>

  <xsl:template match="Node[@Nodetype='UL']">
    <xsl:value-of select="@Text"/>
    <ul><xsl:for-each select="Node"><li><xsl:apply-templates select="."/></li></xsl:for-each></ul>
  </xsl:template>

  <xsl:template match="Node[@Nodetype='B']">
    <b><xsl:value-of select="@Text"/></b>
    <xsl:apply-templates select="Node"/>
  </xsl:template>

  <xsl:template match="Node[@Nodetype='P']">
    <p><xsl:value-of select="@Text"/></p>
    <xsl:apply-templates select="Node"/>
  </xsl:template>

  <xsl:template match="Node[@Nodetype='H1']">
    <h1><xsl:value-of select="@Text"/></h1>
    <xsl:apply-templates select="Node"/>
  </xsl:template>

  <xsl:template match="Node[@Nodetype='H2']">
    <h2><xsl:value-of select="@Text"/></h2>
    <xsl:apply-templates select="Node"/>
  </xsl:template>

  <xsl:template match="Node[@Nodetype='H3']">
    <h3><xsl:value-of select="@Text"/></h3>
    <xsl:apply-templates select="Node"/>
  </xsl:template>

  <xsl:template match="Node">
    <xsl:value-of select="@Text"/>
    <xsl:apply-templates select="Node"/>
  </xsl:template>
</xsl:stylesheet>
