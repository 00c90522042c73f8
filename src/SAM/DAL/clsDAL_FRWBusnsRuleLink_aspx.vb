' Holds a screen's caption and schema strings in plain properties next to two standalone helpers.
' One adds a string column to a dataset's first table and sets its row-0 value. The other parses
' XML, replaces the inner content of the first element with a given name, and returns the updated
' document.
Imports System
Imports System.Data
Imports System.Data.Sql
Imports System.Data.OleDb
Imports System.Xml
Imports System.Data.SqlClient
Imports TTDataAccess
Imports WELNONOFRW.FRW
Imports WELNONOFRW.FRW.TTUtils
Imports WELNONOFRW.FRW.TTErrorHandler
Imports WELNONOFRW.FRW.TTSeqCreator
Imports TTDataAccess.FRW.TTDataAccess.DAComCon
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONOFRW.FRW.TTXMLMessage
Imports WELNONO.DAL_WELNONO
Imports WELNONO.WELNONOGEN

Namespace SAM.DAL
Public Class clsDAL_FRWBusnsRuleLink_aspx

    Public Property ScrXmlCaption() As String
        Get
            Return _ScrXmlCaption
        End Get
        Set(ByVal Value As String)
            _ScrXmlCaption = Value
        End Set
    End Property
    Private _ScrXmlCaption As String

    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal Value As String)
            _ScrXmlSchema = Value
        End Set
    End Property
    Private _ScrXmlSchema As String


    ''' <summary>
    ''' Row 0 of the first table must already exist, and a column name already present makes
    ''' Columns.Add throw.
    ''' </summary>
    Private Function FnAssignToDS(ByRef DSet As DataSet, ByVal ItmName As String, ByVal ItmVal As String)
        Try
            DSet.Tables(0).Columns.Add(ItmName, Type.GetType("System.String"))
            DSet.Tables(0).Rows(0).Item(ItmName) = ItmVal.ToString
        Catch ex As Exception
            Throw
        End Try
    End Function


    ''' <summary>
    ''' The new content is parsed as XML, not escaped. A tag name that matches nothing leaves
    ''' objXMLElement Nothing, so the assignment fails.
    ''' </summary>
    Public Function SetTagValue(ByVal XMLStr As String, ByVal TagName As String, ByVal value As String) As String
        Dim objXMLDoc As New XmlDocument()
        Dim objXMLElement As XmlElement
        objXMLDoc.LoadXml(XMLStr)
        objXMLElement = objXMLDoc.GetElementsByTagName(TagName).Item(0)
        objXMLElement.InnerXml = value
        Return objXMLDoc.InnerXml
    End Function
End Class
End Namespace
