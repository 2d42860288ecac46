<?xml version="1.0" encoding="utf-8"?>
<!-- The calibration report (Print > XML + XSLT): the XML the editor writes (Output: Calibration, Group,
     CalibrationValues, CalibrationCurves, CalibrationMaps with their array rows) as an HTML page. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:output method="html" encoding="utf-8" indent="yes"/>
  <xsl:template match="/Output">
    <html>
      <head><title><xsl:value-of select="Calibration/Name"/></title></head>
      <body>
        <h1><xsl:value-of select="Calibration/Name"/></h1>
        <p><xsl:value-of select="Calibration/Date"/><xsl:text> </xsl:text><xsl:value-of select="Calibration/Notes"/></p>
        <xsl:for-each select="Group">
          <xsl:variable name="id" select="ID"/>
          <h2><xsl:value-of select="DisplayedName"/></h2>
          <table border="1">
            <tr><th>Name</th><th>Description</th><th>Min</th><th>Value</th><th>Max</th><th>Unit</th></tr>
            <xsl:for-each select="../CalibrationValues[GroupID = $id]">
              <tr><td><xsl:value-of select="VarName"/></td><td><xsl:value-of select="Desc"/></td><td><xsl:value-of select="Var_MinEdit"/></td><td><xsl:value-of select="Var_Value"/></td><td><xsl:value-of select="Var_MaxEdit"/></td><td><xsl:value-of select="Var_Unit"/></td></tr>
            </xsl:for-each>
          </table>
          <xsl:for-each select="../CalibrationCurves[GroupID = $id] | ../CalibrationMaps[GroupID = $id]">
            <xsl:variable name="array" select="ArrayIndex"/>
            <h3><xsl:value-of select="VarName"/> (<xsl:value-of select="Var_Unit"/>)</h3>
            <table border="1">
              <xsl:for-each select="../CalibrationArrayTopRow[ArrayIndex = $array]">
                <tr><th><xsl:value-of select="RowHeader"/></th><th><xsl:value-of select="Values"/></th></tr>
              </xsl:for-each>
              <xsl:for-each select="../CalibrationArrayDataRow[ArrayIndex = $array]">
                <tr><th><xsl:value-of select="RowHeader"/></th><td><xsl:value-of select="Values"/></td></tr>
              </xsl:for-each>
            </table>
          </xsl:for-each>
        </xsl:for-each>
      </body>
    </html>
  </xsl:template>
</xsl:stylesheet>
