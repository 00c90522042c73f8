' Stand-in for the maker's framework helpers (WELNONOFRW.FRW.TTDeveloper.StrManip): DataSet and XML
' conversions, and message texts read from Messages.xml shipped beside this file.
Imports System.IO
Imports System.Xml

Namespace WELNONOFRW.FRW.TTDeveloper
    Public Class StrManip

        ' Writes the DataSet with its schema, so that a table without rows survives the round trip.
        Public Function FnDSToXML(ByVal ds As DataSet) As String
            Using sw As New StringWriter()
                ds.WriteXml(sw, XmlWriteMode.WriteSchema)
                Return sw.ToString()
            End Using
        End Function

        ' Reads XML written by FnDSToXML, or plain XML, into a DataSet; a schema, where given, first.
        Public Function FnXMLToDS(ByVal strXml As String, Optional ByVal strSchema As String = "") As DataSet
            Dim ds As New DataSet
            If Not String.IsNullOrEmpty(strSchema) Then ds.ReadXmlSchema(New StringReader(strSchema))
            ds.ReadXml(New StringReader(strXml))
            Return ds
        End Function

        ' Each row becomes an element named after its table, with the columns as attributes.
        Public Function FnXMLInAttrFrmt(ByVal ds As DataSet) As String
            Dim sb As New Text.StringBuilder
            Using xw As XmlWriter = XmlWriter.Create(sb, New XmlWriterSettings() With {.ConformanceLevel = ConformanceLevel.Fragment, .OmitXmlDeclaration = True})
                For Each dt As DataTable In ds.Tables
                    For Each dr As DataRow In dt.Rows
                        xw.WriteStartElement(XmlConvert.EncodeLocalName(dt.TableName))
                        For Each dc As DataColumn In dt.Columns
                            If Not IsDBNull(dr(dc)) Then xw.WriteAttributeString(XmlConvert.EncodeLocalName(dc.ColumnName), Convert.ToString(dr(dc), Globalization.CultureInfo.InvariantCulture))
                        Next
                        xw.WriteEndElement()
                    Next
                Next
            End Using
            Return sb.ToString()
        End Function

        ' The text of a message code for a language, from Messages.xml; "" where it has none.
        Public Function FNReadResource(ByVal strCode As String, ByVal strLang As String, ByVal strType As String) As String
            Dim doc As New XmlDocument()
            doc.Load(Path.Combine(AppContext.BaseDirectory, "Messages.xml"))
            For Each node As XmlElement In doc.DocumentElement.GetElementsByTagName(strType)
                If node.GetAttribute("CODE") = strCode AndAlso node.GetAttribute("LANG") = strLang Then Return node.InnerText
            Next
            Return ""
        End Function

    End Class
End Namespace
