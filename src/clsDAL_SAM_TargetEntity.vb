' Declares the helper objects, datasets, parameter collections and working fields of a target
' entity data class. It exposes two string properties, ScrXmlSchema and ScrXmlCaption. Each
' property reads and writes its own private backing field with no checks, so a caller gets back
' exactly the string it last assigned.
#Region " Imports "

Imports System.DateTime
Imports System.Data.SqlClient
Imports System.Data.Oledb
Imports TTFRW = WELNONOFRW.FRW
Imports TTDB = TTDataAccess.FRW.TTDataAccess

#End Region

Public Class clsDAL_SAM_TargetEntity


#Region " Private Variables "

    Private ObjWELNONO As New WELNONO.DAL_WELNONO.clsWELNONO
    Private ObjTTdll As New TTFRW.TTDeveloper.StrManip
    Private objWELNONOGEN As New WELNONO.WELNONOGEN.clsWELNONOGEN
    Private objBr As New WELNONO.BRValidation.ClsBRValidation
    Private objBSyGen As New WELNONO.WELNONOGEN.clsWELNONOGEN
    Private objdb As New TTDB.DataAccess
    Private objTTDepr As New TTFRW.TTDeveloper.StrManip
    Private objXMLMsg As New TTFRW.TTXMLMessage.clsXMLMessage
    Private objBConfg As New TTFRW.CBS_Config.CBS_Config
    Private objUnAuth As New TTFRW.TTUnAuthorized.TTUnAuthorized
    Private p_Result As Integer
    Private XMLSchema As String
    ''' <summary>
    ''' Three elements, indexes 0 to 2, all Nothing until assigned.
    ''' </summary>
    Private StrRet(2) As String

    Private dss As DataSet
    Private dsby As DataSet
    Private P_strType As String
    Private P_cnStr As String
    Private objdss As DataSet
    Private colParam As Collection
    Private colparamname As Collection
    Private ds As New DataSet
    Private colnEntVar() As Collection
    Private objTxn As New TTDB.DAComCon

    '---glbals used in functions 
    Private strlang As String
    Private mode As String
    Private StrRetValue As String
    Private _ScrXmlSchema As String
    Private _ScrXmlCaption As String
    Private Result As Integer
    Private strerrmsg As String
    Private objxml As New TTFRW.TTXMLMessage.clsXMLMessage
    Private StrLclRet(2) As String
    Private intResult As Integer
    ''' <summary>
    ''' With As New on a list of names, each variable gets its own DataSet instance, so dsOM and
    ''' dsup never share one object.
    ''' </summary>
    Private dsOM, dsup As New DataSet
    Private strscreen As String
    ''' <summary>
    ''' Every name in this list is typed String and starts as Nothing.
    ''' </summary>
    Private strCrtdBy, strOprtnid, strAssetID, strCrtdDt, strTblName, strxmlstring As String
    Private objErr As New TTFRW.TTErrorHandler.ErrorHandler
    Private strUnqID, strMnuID, strScrID, strOPRTN As String
    '---Procedure level variagles
    Private DSobj As DataSet
    Private colResult() As Collection
    Private colDisplay As New Collection
    Private lngRows As Long
    Private lngCols As Long
    Private lngLoop As Long

#End Region

#Region "UI Spec Implementation"

    ''' <summary>
    ''' Returns Nothing until a value is assigned; the setter stores the string exactly as given.
    ''' </summary>
    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal value As String)
            _ScrXmlSchema = value
        End Set
    End Property

    ''' <summary>
    ''' Independent of ScrXmlSchema: setting one never changes the other, and both start as Nothing.
    ''' </summary>
    Public Property ScrXmlCaption() As String
        Get
            Return _ScrXmlCaption
        End Get
        Set(ByVal value As String)
            _ScrXmlCaption = value
        End Set
    End Property

#End Region
   
End Class
