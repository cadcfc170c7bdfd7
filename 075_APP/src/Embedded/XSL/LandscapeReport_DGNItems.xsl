<?xml version="1.0" encoding="utf-8"?>
<!-- The design file items report: one table a category, a column a field of the category, a row an item. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:output method="html" />
  <xsl:template match="/LandscapeReportDocument">
    <html>
      <head><title>Landscape Items</title></head>
      <body>
        <h2>Landscape Items</h2>
        <xsl:for-each select="Categories/Category">
          <xsl:variable name="category" select="." />
          <h3><xsl:value-of select="@name" /></h3>
          <table border="1" cellspacing="0" cellpadding="2">
            <tr>
              <xsl:for-each select="Fields/Field"><th><xsl:value-of select="@name" /></th></xsl:for-each>
            </tr>
            <xsl:for-each select="Items/Item">
              <xsl:variable name="item" select="." />
              <tr>
                <xsl:for-each select="$category/Fields/Field">
                  <xsl:variable name="field" select="@name" />
                  <td><xsl:value-of select="$item/Fields/Field[@name=$field]/@value" /></td>
                </xsl:for-each>
              </tr>
            </xsl:for-each>
          </table>
        </xsl:for-each>
      </body>
    </html>
  </xsl:template>
</xsl:stylesheet>
