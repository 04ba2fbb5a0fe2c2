' Turns an XML file whose root element holds repeated <root>_row children into a CSV file. An XSLT
' stylesheet is built from the root element's name, written to a temp file, compiled and run over
' the loaded document, and its output goes straight to the target file. The header row lists the
' first row's child element names, each data line lists one row's child values, and every field is
' wrapped in double quotes. Returns 0 on success, and -1 after showing a message box for any
' exception.
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Xml
Imports System.Xml.Xsl
Imports System.Xml.XPath

<ComClass(XmlToCsv.ClassId, XmlToCsv.InterfaceId, XmlToCsv.EventsId)> _
Public Class XmlToCsv

  Public Const ClassId As String = "c15f3ed9-1de8-4310-803b-8c44a5ec765f"
  Public Const InterfaceId As String = "acab4102-cbd6-45e5-8c47-c5019f7819ef"
  Public Const EventsId As String = "de543738-4493-4b94-bb6b-88720ecaed7c"

  ''==================================================================================================================================================
  '' Function: convertXMLtoCSV (transform the xml string to a csv list)
  ''==================================================================================================================================================

  Public Function convertXMLtoCSV(ByVal as_xmlFilePath As String, ByVal as_fileToSaveAs As String) As Long
    Dim ls_saveFileName As String
    Dim lb_fileExists As Boolean
    Dim ls_xmlFilename As String
    Dim ls_csvFileName As String
    Try
      convertXMLtoCSV = 0

      lb_fileExists = False
      ls_xmlFilename = System.IO.Path.GetFileNameWithoutExtension(as_xmlFilePath)
      ' An empty or Nothing target saves the CSV beside the source with a .csv extension, so
      ' C:\data\orders.xml gives C:\data\orders.csv.
      If Len(as_fileToSaveAs) = 0 Then
        ls_csvFileName = System.IO.Path.GetDirectoryName(as_xmlFilePath)
        ls_saveFileName = System.IO.Path.Combine(ls_csvFileName, ls_xmlFilename & ".csv")
      Else
        ls_saveFileName = as_fileToSaveAs
      End If

      Dim xd As New XmlDocument
      Dim xslt As New XmlDocument
      ' With no resolver, loading does not fetch external DTDs or entities that the file refers
      ' to.
      xd.XmlResolver = Nothing
      xd.Load(as_xmlFilePath)
      If (Err.Number) Then
        Dim ls_error As String
        ls_error = Err.Description & ControlChars.NewLine
        MsgBox(ls_error, MsgBoxStyle.Critical, "Error loading the XML")
        Return -1
      End If

      '
      ' Use a XSLT stylesheet to generate CSV
      ' It is written this way to allow addition of text for a header row at a later date.
      ' In the stylesheet you can use a number of control characters by escaping them within
      ' the xsl:text directive. The most common of which are:
      '  &#9;	tab
      '  &#10;	line feed
      '  &#13; carriage return
      '

      Dim ls_root, ls_xslString As String
      Dim ls_tempPath As String

      ' get the root node
      Dim xmlRoot As XmlElement
      xmlRoot = xd.DocumentElement
      ' The root name drives every match pattern, so for root "orders" the rows must be named
      ' "orders_row"; other children of the root are not written.
      ls_root = xmlRoot.Name

      ' Each "<!--" and "-->" pair swallows the vbCrLf between literal quote characters, so those
      ' line breaks are not copied into the CSV. Data rows are separated by CRLF, with none after
      ' the last row. csvescape doubles embedded quotes by splitting at the first quote and
      ' recursing, so a"b"c becomes a""b""c. For example,
      ' <orders_row><id>1</id><name>A"B</name></orders_row> yields "id","name" and then
      ' "1","A""B".
      ls_xslString = "<?xml version=""1.0"" encoding=""UTF-8""?>" & vbCrLf & _
        "<xsl:stylesheet version=""1.0""" & vbCrLf & _
        "xmlns:xsl=""http://www.w3.org/1999/XSL/Transform"">" & vbCrLf & _
        "<xsl:output method=""text"" version=""1.0"" encoding=""UTF-8"" indent=""no""/>" & vbCrLf & _
        "<xsl:template match=""" & ls_root & """>" & vbCrLf & _
        "<xsl:apply-templates select=""" & ls_root & "_row[1]/*"" mode=""fieldnames""/>" & vbCrLf & _
        "<xsl:text>&#13;&#10;</xsl:text>" & vbCrLf & _
        "<xsl:apply-templates select=""" & ls_root & "_row""/>" & vbCrLf & _
        "</xsl:template>" & vbCrLf & _
        "<xsl:template match=""" & ls_root & "_row"" xml:space=""default"">" & vbCrLf & _
        " <xsl:apply-templates select=""*""/>" & vbCrLf & _
        " <xsl:if test=""position() != last()""><xsl:text>&#13;&#10;</xsl:text></xsl:if>" & vbCrLf & _
        "</xsl:template>" & vbCrLf & _
        "<xsl:template match=""*"" mode=""fieldnames""><!--" & vbCrLf & _
        " -->""<xsl:value-of select=""name()""/>""<!--" & vbCrLf & _
        " --><xsl:if test=""position() != last()"">,</xsl:if><!--" & vbCrLf & _
        "--></xsl:template>" & vbCrLf & _
        "<xsl:template match=""*""><!-- fakespace" & vbCrLf & _
        " -->""<xsl:call-template name=""csvescape""><xsl:with-param name=""s"" select="".""/></xsl:call-template>""<!-- fakespace" & vbCrLf & _
        " --><xsl:if test=""position() != last()"">,</xsl:if><!--" & vbCrLf & _
        "--></xsl:template>" & vbCrLf & _
        "<xsl:template name=""csvescape"">" & vbCrLf & _
        " <xsl:param name=""s""/>" & vbCrLf & _
        " <xsl:choose>" & vbCrLf & _
        "  <xsl:when test=""contains($s, '&quot;')""><xsl:value-of select=""substring-before($s, '&quot;')""/><xsl:text>""""</xsl:text><xsl:call-template name=""csvescape""><xsl:with-param name=""s"" select=""substring-after($s, '&quot;')""/></xsl:call-template></xsl:when>" & vbCrLf & _
        "  <xsl:otherwise><xsl:value-of select=""$s""/></xsl:otherwise>" & vbCrLf & _
        " </xsl:choose>" & vbCrLf & _
        "</xsl:template>" & vbCrLf & _
        "</xsl:stylesheet>"

      ' The stylesheet file has a fixed name in the TEMP folder and is overwritten on each call.
      ls_tempPath = Environment.GetEnvironmentVariable("TEMP") & "\mibelor_xmltocsv.xslt"
      Dim xslSW As StreamWriter = New StreamWriter(ls_tempPath, False)
      xslSW.Write(ls_xslString)
      xslSW.Flush()
      xslSW.Close()
      Dim XslTrans As New XslCompiledTransform()
      XslTrans.Load(ls_tempPath)

      ' The file is opened without append, so an existing CSV at this path is replaced.
      Dim sw As StreamWriter = New StreamWriter(ls_saveFileName, False)
      XslTrans.Transform(xd.CreateNavigator(), Nothing, sw)
      sw.Flush()
      sw.Close()
      If (Err.Number) Then
        Dim ls_error As String
        ls_error = Err.Description & ControlChars.NewLine
        MsgBox(ls_error, MsgBoxStyle.Critical, "Error executing the Transform")
        Return -3
      End If

    Catch ex As Exception
      MsgBox(ex.StackTrace, MsgBoxStyle.OkOnly, ex.Message)
      Return -1
    End Try

  End Function

End Class
