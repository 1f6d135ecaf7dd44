<?xml version="1.0" encoding="utf-8"?>
<!-- Turns the XML that JobInfo.WriteXml writes into an HTML page: the job, and for each folder its
     totals, file types, files in detail and problems. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:output method="html" encoding="utf-8" />

  <xsl:template match="/JobInfo">
    <html>
      <head><title>File Indexer Job</title></head>
      <body>
        <xsl:for-each select="Job">
          <h1>File Indexer Job</h1>
          <p>Date: <xsl:value-of select="Date" /><br />User: <xsl:value-of select="User" /></p>
          <xsl:apply-templates select="JobFolders" />
        </xsl:for-each>
      </body>
    </html>
  </xsl:template>

  <xsl:template match="JobFolders">
    <h2><xsl:value-of select="Path" /></h2>
    <p>
      Total bytes: <xsl:value-of select="format-number(TotalBytes, '#,##0')" /><br />
      Files: <xsl:value-of select="NumFiles" /><br />
      Subfolders: <xsl:value-of select="NumFolders" /><br />
      Scanned: <xsl:value-of select="Scanned" />
    </p>
    <h3>File types</h3>
    <table border="1">
      <tr><th>Extension</th><th>Type</th><th>Files</th><th>Total bytes</th></tr>
      <xsl:for-each select="FileTypes">
        <tr>
          <td><xsl:value-of select="Extension" /></td>
          <td><xsl:value-of select="TypeName" /></td>
          <td><xsl:value-of select="NumFiles" /></td>
          <td><xsl:value-of select="format-number(TotalBytes, '#,##0')" /></td>
        </tr>
      </xsl:for-each>
    </table>
    <h3>Files</h3>
    <table border="1">
      <tr><th>Name</th><th>Extension</th><th>Size</th><th>Subfolder</th></tr>
      <xsl:for-each select="ContainedFiles">
        <tr>
          <td><xsl:value-of select="Name" /></td>
          <td><xsl:value-of select="Extension" /></td>
          <td><xsl:value-of select="format-number(Size, '#,##0')" /></td>
          <td><xsl:value-of select="SubFolder" /></td>
        </tr>
      </xsl:for-each>
    </table>
    <h3>Problems</h3>
    <table border="1">
      <tr><th>Description</th><th>Details</th></tr>
      <xsl:for-each select="Problems">
        <tr>
          <td><xsl:value-of select="Description" /></td>
          <td><xsl:value-of select="Details" /></td>
        </tr>
      </xsl:for-each>
    </table>
  </xsl:template>
</xsl:stylesheet>
