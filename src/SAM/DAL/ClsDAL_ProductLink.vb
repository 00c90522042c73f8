' Holds a screen caption string and a screen schema string. Offers two helpers: a private one that
' adds a string column to a DataSet's first row, and a public one that rewrites the content of an
' XML element.
Imports System.EventLog
Imports System.Xml
Imports System.Xml.XPath
Namespace SAM.DAL
Public Class ClsDAL_ProductLink
    Private _ScrXmlCaption As String
    Private _ScrXmlSchema As String
    Property ScrXmlCaption() As String
        Get
            Return _ScrXmlCaption
        End Get
        Set(ByVal Value As String)
            _ScrXmlCaption = Value
        End Set
    End Property
    Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal Value As String)
            _ScrXmlSchema = Value
        End Set
    End Property


    ''' <summary>
    ''' Tables(0) must already hold a row. A column name that already exists, or a Nothing ItmVal,
    ''' throws, and the Catch passes the error on unchanged.
    ''' </summary>
    Private Function FnAssignToDS(ByRef DSet As DataSet, ByVal ItmName As String, ByVal ItmVal As String)
        Try
            DSet.Tables(0).Columns.Add(ItmName, Type.GetType("System.String"))
            DSet.Tables(0).Rows(0)(ItmName) = ItmVal.ToString
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Only the first element named TagName changes. If the tag is absent, Item(0) is Nothing and
    ''' the assignment throws.
    ''' </summary>
    Public Function SetTagValue(ByVal XMLStr As String, ByVal TagName As String, ByVal value As String) As String
        Dim xmlDoc As New XmlDocument
        xmlDoc.LoadXml(XMLStr)
        Dim objXMLElmt As XmlElement
        objXMLElmt = xmlDoc.GetElementsByTagName(TagName).Item(0)
        objXMLElmt.InnerXml = value
        Return xmlDoc.InnerXml
    End Function
End Class
End Namespace
