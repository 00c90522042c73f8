' Holds two string properties and two helpers: one adds a string column to the first row of a data
' set, and the other rewrites one element of an XML string.
Imports System.Data.SqlClient
Imports System.Xml
Imports System.Data.OleDb

Namespace SAM.DAL
Public Class DAL_SAMSequenceCreator

#Region "Property Variables"

    Public Property ScrXmlCaption() As String

    Public Property ScrXmlSchema() As String


#End Region


    Private Function FnAssignToDS(ByRef DSet As DataSet, ByVal ItmName As String, ByVal ItmVal As String)

        Try
            DSet.Tables(0).Columns.Add(ItmName, Type.GetType("System.String"))
            ' Columns.Add throws if ItmName already exists, and a Nothing ItmVal fails on
            ' ToString.
            DSet.Tables(0).Rows(0).Item(ItmName) = (ItmVal.ToString)
        Catch
            Throw
        End Try

    End Function

    Public Function SetTagValue(ByVal XMLStr As String, ByVal TagName As String, ByVal value As String) As String
        Dim doc As New XmlDocument
        Dim ele As XmlElement

        doc.LoadXml(XMLStr)
        ' If no element has that tag, ele is Nothing and the next line throws. The value is parsed
        ' as markup, not escaped text.
        ele = doc.GetElementsByTagName(TagName).Item(0)
        ele.InnerXml = value

        Return doc.InnerXml
    End Function
End Class
End Namespace
