' Provides XML and dataset helpers for a transfer-mapping add screen. FnAssignToDS appends a
' string column to a dataset's first table and fills it in the first row. SetTagValue rewrites the
' first element with a given tag name and returns the updated document text.
Imports System.Xml

Namespace SAM.DAL
Public Class clsDAL_A_CTransferMapping_Add
    Private _ScrXmlCaption As String
    Private _ScrXmlSchema As String
    ''' <summary>
    ''' Needs a dataset with at least one table and one row; a duplicate column name or an empty
    ''' table raises and is rethrown.
    ''' </summary>
    Private Function FnAssignToDS(ByRef DSet As DataSet, ByVal ItmName As String, ByVal ItmVal As String)
        Try

            DSet.Tables(0).Columns.Add(ItmName, System.Type.GetType("System.String"))
            DSet.Tables(0).Rows(0)(ItmName) = ItmVal.ToString()

        Catch ex As Exception

            Throw

        End Try
    End Function

    Public Property ScrXmlCaption() As String
        Get
            Return _ScrXmlCaption
        End Get
        Set(ByVal value As String)
            _ScrXmlCaption = value
        End Set
    End Property
    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal value As String)
            _ScrXmlSchema = value
        End Set
    End Property

    Public Function SetTagValue(ByVal XMLStr As String, ByVal TagName As String, ByVal value As String) As String
        Dim xmlDoc As XmlDocument = New XmlDocument()
        Dim element As XmlElement

        ' Clearing the resolver stops the parser from fetching external entities or DTDs while
        ' loading.
        xmlDoc.XmlResolver = Nothing
        xmlDoc.LoadXml(XMLStr)
        ' Only the first match changes; if the tag is absent, element is Nothing and the next line
        ' raises.
        element = CType(xmlDoc.GetElementsByTagName(TagName).Item(0), XmlElement)
        ' InnerXml parses value as markup, so value "<a>1</a>" becomes a child element rather than
        ' escaped text.
        element.InnerXml = value

        Return xmlDoc.InnerXml
    End Function

End Class
End Namespace
