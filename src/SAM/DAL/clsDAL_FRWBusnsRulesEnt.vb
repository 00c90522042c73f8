' Carries caption and schema strings in two properties and provides the same two helpers as its
' sibling classes. FnAssignToDS appends a string column to a dataset's first table and writes its
' value into row 0. SetTagValue rewrites the first matching XML element and returns the document
' markup. Field initializers create nine helper objects, including two StrManip instances, plus
' four empty DataSets whenever the class is instantiated. The remaining fields start as Nothing or
' zero.
Imports System
Imports System.Data
Imports System.Data.Sql
Imports System.Data.OleDb
Imports System.Xml
Imports System.Data.SqlClient
Imports TTDataAccess
Imports TTDataAccess.FRW.TTDataAccess
Imports WELNONOFRW.FRW
Imports WELNONOFRW.FRW.TTUtils
Imports WELNONOFRW.FRW.TTErrorHandler
Imports WELNONOFRW.FRW.TTSeqCreator
Imports TTDataAccess.FRW.TTDataAccess.DAComCon
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONOFRW.FRW.TTXMLMessage
Imports WELNONO.DAL_WELNONO
Imports WELNONO.WELNONOGEN
Imports WELNONOFRW.FRW.TTUnAuthorized

Namespace SAM.DAL
Public Class clsDAL_FRWBusnsRulesEnt

    ''' <summary>
    ''' Field initializers like this one run on every instantiation, so each instance gets its own
    ''' helpers rather than sharing them.
    ''' </summary>
    Dim objttdev As New StrManip
    Dim ObjWELNONO As New clsWELNONO
    Dim objxml As New clsXMLMessage
    Dim objErr As New ErrorHandler

    Private objWELNONOGEN As New clsWELNONOGEN
    Private objtxn As New DAComCon
    Private objUnA As New WELNONOFRW.FRW.TTUnAuthorized.TTUnAuthorized
    Dim objbr As New BRValidation.ClsBRValidation
    Dim objtdll As New StrManip
    Private Dss As DataSet
    Private P_strType As String
    Private _ScrXmlSchema As String
    Private _ScrXmlCaption As String

    Private mode As String
    Private strlang As String
    Private strerrmsg As String
    Private StrtblNm As String
    Private StrFldNm As String
    Private StrMsgParam As String
    Private strerrmsg1 As String
    Dim dsxml As DataSet
    Private DSObj As DataSet
    Private objds As DataSet
    Private dsgrid As New DataSet
    Private colResult() As Collection
    Private colParam, colparamname As Collection
    Private colnEntVar() As Collection
    Private lngRows As Long
    Private lngCols As Long
    Private lngloop As Long
    Private intResult As Int32
    Private P_blnLog As Boolean
    Private StrRet(2) As String
    Private StrLclRet(2) As String
    Dim ds As New DataSet
    Dim dsup As New DataSet
    Dim result As Integer


    Private uniqueid As String
    Private strscreen As String
    Private strCrtdBy As String
    Private strCrtdDt As String


    Private strTblName As String
    Private strTransXML As String


    Private Strgrid As String

    Private strbrid As String
    Private strprid As String
    Private strAcctid As String
    Private strsubid As String
    Private StrConv As String
    Private strguardid As String
    Private strMenuID As String
    Private strDatetime As String


    Private strMnuID As String
    Private StrChkApp(2) As String

    Private strmode As String
    Private dsby As DataSet
    Private dsom As New DataSet
    Private objdss As DataSet


    Public Property ScrXmlCaption() As String
        Get
            Return _ScrXmlCaption
        End Get
        Set(ByVal Value As String)
            _ScrXmlCaption = Value
        End Set
    End Property
    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal Value As String)
            _ScrXmlSchema = Value
        End Set
    End Property
    ''' <summary>
    ''' The column is always typed String, and ItmVal is stored as text. The first table must
    ''' already hold a row, and adding a column name that already exists raises a duplicate-name
    ''' exception, so each ItmName can be used once per table.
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
    ''' Only the first element named TagName is changed, and value replaces its children as parsed
    ''' markup. If TagName is absent, objXMLElement is Nothing and the assignment throws. The
    ''' returned string is the whole document, not just the element.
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
