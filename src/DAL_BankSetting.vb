' Declares the helper objects, data sets and scratch fields used for bank-setting data access. It
' exposes the screen's XML schema and caption as read/write properties backed by private fields.
' No member here reads those fields itself; they only store whatever value a caller assigns.
Imports System.Data.SqlClient
Imports System.Data
Imports Microsoft.VisualBasic
Imports System.Configuration.ConfigurationSettings
Imports WELNONOFRW.FRW
Imports TTDataAccess.FRW
Imports DataAccess = TTDataAccess.FRW.TTDataAccess


Public Class DAL_BankSetting
    Dim ObjWELNONO As New DAL_WELNONO.clsWELNONO
    Dim ObjTTdll As New TTDeveloper.StrManip
    Dim objWELNONOGEN As New WELNONOGEN.clsWELNONOGEN
    Dim objBr As New BRValidation.ClsBRValidation
    Dim objBSyGen As New WELNONOGEN.clsWELNONOGEN
    Dim objdb As New DataAccess.DataAccess
    Dim objTTDepr As New TTDeveloper.StrManip
    Dim objXMLMsg As New TTXMLMessage.clsXMLMessage
    Dim objBConfg As New WELNONOFRW.FRW.CBS_Config.CBS_Config
    Dim objUnAuth As New TTUnAuthorized.TTUnAuthorized

    Dim p_Result As Integer
    Dim XMLSchema As String
    ''' <summary>
    ''' Status array with indexes 0 to 2, matching the status-array pattern used by the other
    ''' data-access classes.
    ''' </summary>
    Dim StrRet(2) As String
    Dim dss As DataSet
    Dim dsby As DataSet
    Dim P_strType As String
    Dim P_cnStr As String
    Dim objdss As DataSet
    Dim colParam As Collection
    Dim colparamname As Collection
    Dim ds As New DataSet
    Dim colnEntVar() As Collection
    Dim strconn As String
    Dim objTxn As New DataAccess.DAComCon
    Dim strlang As String
    Dim mode As String
    Dim StrRetValue As String
    Dim _ScrXmlSchema As String
    Dim _ScrXmlCaption As String
    Dim Result As Integer
    Dim strerrmsg As String
    Dim objxml As New TTXMLMessage.clsXMLMessage
    Dim StrLclRet(2) As String
    Dim intResult As Integer
    Dim dsOM As New DataSet
    Dim dsup As New DataSet

    Dim strscreen As String
    Dim strCrtdBy As String
    Dim strOprtnid As String
    Dim strAssetID As String
    Dim strCrtdDt As String
    Dim strTblName As String
    Dim strxmlstring As String
    Dim objErr As New TTErrorHandler.ErrorHandler
    Dim strUnqID As String
    Dim strMnuID As String
    Dim strScrID As String
    Dim strOPRTN As String
    Dim DSobj As DataSet

    Dim colResult() As Collection
    Dim colDisplay As New Collection
    Dim lngRows As Long
    Dim lngCols As Long
    Dim lngLoop As Long

    ''' <summary>
    ''' Plain pass-through to _ScrXmlSchema, with no validation on set.
    ''' </summary>
    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal Value As String)
            _ScrXmlSchema = Value
        End Set
    End Property
    ''' <summary>
    ''' Plain pass-through to _ScrXmlCaption.
    ''' </summary>
    Public Property ScrXmlCaption() As String
        Get
            Return _ScrXmlCaption
        End Get
        Set(ByVal Value As String)
            _ScrXmlCaption = Value
        End Set
    End Property

End Class
