<?xml version="1.0" encoding="utf-8"?>
<!-- The help page of an Access report: its caption, its screenshot (where HasMap is True, with a
     map linking each control's area on that picture to its entry) and a list of its controls,
     from the XML that XmlForm writes. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform" xmlns="http://www.w3.org/1999/xhtml">
  <xsl:output method="xml" omit-xml-declaration="yes" indent="yes" doctype-public="-//W3C//DTD XHTML 1.0 Strict//EN" doctype-system="http://www.w3.org/TR/xhtml1/DTD/xhtml1-strict.dtd"/>

  <xsl:template match="/Report">
    <html xmlns="http://www.w3.org/1999/xhtml">
      <head>
        <title><xsl:value-of select="@Text"/></title>
      </head>
      <body>
        <h1><xsl:value-of select="@Text"/></h1>
        <xsl:if test="@Description != ''">
          <p><xsl:value-of select="@Description"/></p>
        </xsl:if>
        <xsl:if test="@PicFileName">
          <p><img src="{translate(@PicFileName, '\', '/')}" alt="{@Text}">
            <xsl:if test="@HasMap = 'True'"><xsl:attribute name="usemap">#<xsl:value-of select="@Name"/>_map</xsl:attribute></xsl:if>
          </img></p>
          <xsl:if test="@HasMap = 'True'">
            <!-- The hot spots inside a tab page or subform are relative to its own picture. -->
            <map name="{@Name}_map" id="{@Name}_map">
              <xsl:for-each select="Controls//*[@HotSpot and @Name][not(ancestor::TabPage or ancestor::SubForm or ancestor::Subform or ancestor::SubReport or ancestor::Subreport)]">
                <area shape="rect" coords="{@HotSpot}" href="#{@Name}" alt="{@Text}"/>
              </xsl:for-each>
            </map>
          </xsl:if>
        </xsl:if>
        <xsl:if test="Controls/*">
          <h2>Controls</h2>
          <xsl:apply-templates select="Controls"/>
        </xsl:if>
      </body>
    </html>
  </xsl:template>

  <xsl:template match="Controls">
    <ul>
      <xsl:for-each select="*">
        <li>
          <a>
            <xsl:attribute name="name">
              <xsl:choose>
                <xsl:when test="@BookmarkName"><xsl:value-of select="@BookmarkName"/></xsl:when>
                <xsl:otherwise><xsl:value-of select="@Name"/></xsl:otherwise>
              </xsl:choose>
            </xsl:attribute>
            <xsl:attribute name="id">
              <xsl:value-of select="@Name"/>
            </xsl:attribute>
          </a>
          <b>
            <xsl:choose>
              <xsl:when test="@Text != ''"><xsl:value-of select="@Text"/></xsl:when>
              <xsl:otherwise><xsl:value-of select="@Name"/></xsl:otherwise>
            </xsl:choose>
          </b>
          <xsl:text> (</xsl:text><xsl:value-of select="name()"/><xsl:text> </xsl:text><xsl:value-of select="@Name"/><xsl:text>)</xsl:text>
          <xsl:if test="@Description != ''">
            <br/><xsl:value-of select="@Description"/>
          </xsl:if>
          <xsl:if test="@PicFileName">
            <br/><img src="{translate(@PicFileName, '\', '/')}" alt="{@Text}"/>
          </xsl:if>
          <xsl:apply-templates select="Controls"/>
        </li>
      </xsl:for-each>
    </ul>
  </xsl:template>
</xsl:stylesheet>
