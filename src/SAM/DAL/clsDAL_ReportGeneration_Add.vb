' Keeps a screen caption string and a screen schema string. Offers a private step that adds a
' named string column to a DataSet's first row, and a public step that replaces an element's
' content inside an XML string.
Imports System.EventLog
Imports System.Xml
Imports System.Xml.XPath
Imports System.Data.SqlClient
Imports System.Data
Imports TTDataAccess.FRW.TTDataAccess
Imports WELNONOFRW.FRW.TTSeqCreator
Imports WELNONOFRW.FRW.TTErrorHandler
Imports WELNONOFRW.FRW.TTXMLMessage
Namespace SAM.DAL
Public Class clsDAL_ReportGeneration_Add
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
    ''' Tables(0) must already hold a row. A repeated ItmName or a Nothing ItmVal throws and is
    ''' rethrown unchanged.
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
    ''' The whole document is reserialized, so the returned string can differ in whitespace from
    ''' XMLStr.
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
