<?xml version="1.0" encoding="utf-8"?>
<!-- The device editor's HTML export (020, ExportForm): one table per table of the reduced device,
     with the columns its schema declares, in the schema's order. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform" xmlns:xs="http://www.w3.org/2001/XMLSchema" exclude-result-prefixes="xs">
  <xsl:output method="html" encoding="utf-8" indent="yes"/>
  <xsl:key name="rows" match="/*/*[not(self::xs:schema)]" use="local-name()"/>
  <xsl:template match="/">
    <html>
      <head><title><xsl:value-of select="local-name(/*)"/></title></head>
      <body>
        <h1><xsl:value-of select="local-name(/*)"/></h1>
        <xsl:for-each select="/*/*[not(self::xs:schema)][generate-id() = generate-id(key('rows', local-name())[1])]">
          <xsl:variable name="table" select="local-name()"/>
          <xsl:variable name="columns" select="/*/xs:schema//xs:element[@name = $table]/xs:complexType/xs:sequence/xs:element/@name"/>
          <h2><xsl:value-of select="$table"/></h2>
          <table border="1">
            <tr><xsl:for-each select="$columns"><th><xsl:value-of select="."/></th></xsl:for-each></tr>
            <xsl:for-each select="key('rows', $table)">
              <xsl:variable name="row" select="."/>
              <tr><xsl:for-each select="$columns"><td><xsl:value-of select="$row/*[local-name() = current()]"/></td></xsl:for-each></tr>
            </xsl:for-each>
          </table>
        </xsl:for-each>
      </body>
    </html>
  </xsl:template>
</xsl:stylesheet>
