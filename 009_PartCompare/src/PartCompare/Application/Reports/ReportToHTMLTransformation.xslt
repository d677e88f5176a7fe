<?xml version="1.0" encoding="utf-8"?>
<!-- Turns the serialized ReportModel into the HTML report. STRID_ names are replaced by their texts before loading;
     the style sheet and the view images lie in the files folder next to the report. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:output method="html" encoding="utf-8" indent="yes"/>

  <xsl:template match="/ReportModel">
    <xsl:variable name="files" select="FilesDirectoryName"/>
    <html>
      <head>
        <meta charset="utf-8"/>
        <title>STRID_SolidEdge_Compare_Models_Report</title>
        <link rel="stylesheet" type="text/css" href="{$files}/style.css"/>
      </head>
      <body>
        <h1>STRID_SolidEdge_Compare_Models_Report</h1>
        <table class="keyvalue">
          <xsl:apply-templates select="Title/Item"/>
        </table>

        <h2>STRID_Options_Used</h2>
        <table class="keyvalue">
          <xsl:apply-templates select="OptionsUsed/Item"/>
        </table>

        <xsl:if test="ShowAssemblyCompare = 'true'">
          <h2>STRID_Assemblies_Compare_at_Part_Level</h2>
          <table class="grid">
            <tr><th>STRID_Part_Name_in_Tree_Browser</th><th>STRID_Part_Type</th></tr>
            <xsl:for-each select="AssemblyCompare/Item">
              <tr><td><xsl:value-of select="@Key"/></td><td><xsl:value-of select="@Value"/></td></tr>
            </xsl:for-each>
          </table>
        </xsl:if>

        <xsl:if test="Show3DViews = 'true'">
          <h2>STRID_Model_View_s</h2>
          <table class="legend">
            <tr>
              <td><span class="swatch" style="background-color:{Legend/AddedVolume}">&#160;</span> STRID_Added_Volume</td>
              <td><span class="swatch" style="background-color:{Legend/CommonVolume}">&#160;</span> STRID_Common_Volume</td>
              <xsl:if test="ShowAssemblyCompare = 'true'">
                <td><span class="swatch" style="background-color:{Legend/TranslatedVolume}">&#160;</span> STRID_Translated_Volume</td>
              </xsl:if>
            </tr>
          </table>
          <table class="views">
            <tr><th>&#160;</th><th>STRID_Reference_Document</th><th>STRID_ResultGeometry</th></tr>
            <xsl:call-template name="view"><xsl:with-param name="id" select="'ISO'"/><xsl:with-param name="name">STRID_ISO_View</xsl:with-param></xsl:call-template>
            <xsl:if test="ShowFrontView = 'true'">
              <xsl:call-template name="view"><xsl:with-param name="id" select="'FrontView'"/><xsl:with-param name="name">STRID_Front_View</xsl:with-param></xsl:call-template>
            </xsl:if>
            <xsl:if test="ShowBackView = 'true'">
              <xsl:call-template name="view"><xsl:with-param name="id" select="'BackView'"/><xsl:with-param name="name">STRID_Back_View</xsl:with-param></xsl:call-template>
            </xsl:if>
            <xsl:if test="ShowTopView = 'true'">
              <xsl:call-template name="view"><xsl:with-param name="id" select="'TopView'"/><xsl:with-param name="name">STRID_Top_View</xsl:with-param></xsl:call-template>
            </xsl:if>
            <xsl:if test="ShowBottomView = 'true'">
              <xsl:call-template name="view"><xsl:with-param name="id" select="'BottomView'"/><xsl:with-param name="name">STRID_Bottom_View</xsl:with-param></xsl:call-template>
            </xsl:if>
            <xsl:if test="ShowLeftSideView = 'true'">
              <xsl:call-template name="view"><xsl:with-param name="id" select="'LeftSideView'"/><xsl:with-param name="name">STRID_Left_Side_View</xsl:with-param></xsl:call-template>
            </xsl:if>
            <xsl:if test="ShowRightSideView = 'true'">
              <xsl:call-template name="view"><xsl:with-param name="id" select="'RightSideView'"/><xsl:with-param name="name">STRID_Right_Side_View</xsl:with-param></xsl:call-template>
            </xsl:if>
          </table>
        </xsl:if>

        <xsl:if test="ShowProperties = 'true'">
          <h2>STRID_Properties_Comparison</h2>
          <table class="grid">
            <tr><th>STRID_Property</th><th>STRID_Reference_Document</th><th>STRID_Modified_Document</th></tr>
            <xsl:for-each select="PropertiesComparison/ComparisonGroup">
              <tr class="group"><td colspan="3"><xsl:value-of select="Name"/></td></tr>
              <xsl:apply-templates select="Items/ComparisonItem"/>
            </xsl:for-each>
          </table>
          <h2>STRID_Mass_Properties</h2>
          <table class="grid">
            <tr><th>STRID_Property</th><th>STRID_Reference_Document</th><th>STRID_Modified_Document</th></tr>
            <xsl:apply-templates select="MassProperties/ComparisonItem"/>
          </table>
        </xsl:if>
      </body>
    </html>
  </xsl:template>

  <xsl:template match="Item">
    <tr><th><xsl:value-of select="@Key"/></th><td><xsl:value-of select="@Value"/></td></tr>
  </xsl:template>

  <xsl:template match="ComparisonItem">
    <tr>
      <xsl:if test="@Highlight = 'true'"><xsl:attribute name="class">changed</xsl:attribute></xsl:if>
      <td><xsl:value-of select="@Key"/></td>
      <td><xsl:value-of select="@ReferenceValue"/></td>
      <td><xsl:value-of select="@ModifiedValue"/></td>
    </tr>
  </xsl:template>

  <!-- Images are named reference_<view>.png and result_<view>.png. -->
  <xsl:template name="view">
    <xsl:param name="id"/>
    <xsl:param name="name"/>
    <tr>
      <th><xsl:value-of select="$name"/></th>
      <td><img src="{FilesDirectoryName}/reference_{$id}.png" alt="{$name}"/></td>
      <td><img src="{FilesDirectoryName}/result_{$id}.png" alt="{$name}"/></td>
    </tr>
  </xsl:template>
</xsl:stylesheet>
