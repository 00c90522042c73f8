Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System
Imports System.Math
Imports WELNONOFRW.FRW.TTErrorHandler
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONOFRW.FRW.CBS_Config
Imports WELNONOFRW.FRW.TTXMLMessage
Imports WELNONO.WELNONOGEN
Imports WELNONOFRW.FRW.TTUnAuthorized
Imports WELNONO.BRValidation
Imports TTDataAccess.FRW

Namespace DAL_SAM_General
''' <summary>
''' Deriving from MarshalByRefObject means a caller in another application domain holds a proxy, and
''' these fields stay with the object across its calls.
''' </summary>
Public Class DAL_SAM_General
    Inherits System.MarshalByRefObject
    Dim DSObj As DataSet
    Dim dsOM As New DataSet
    Dim strLang As String
    Dim p_Result As Integer
    Dim intResult As Integer
    Dim colParam As Collection
    Dim colParamName As Collection
    Dim ColnEntVar() As Collection
    Dim strTName As String
    Dim StrErrMsg As String

    ' Added for schema based screens.
    Private XMLSchema As String
    Private ScrCaptnSchema As String
    ''' <summary>
    ''' (2) gives three elements, indexes 0 to 2.
    ''' </summary>
    Dim StrRet(2) As String
    Dim StrLclRet(2) As String
    Dim strUnqID As String
    Dim strUsrID As String
    Dim strMnuID As String
    Dim strScrID As String
    Dim strLogDt As String
    Dim strOPRTN As String
    Dim P_CnStr As String
    Dim P_strType As String
    Dim strLogDtTime As String

    ''' <summary>
    ''' Every helper below is created when the instance is built, before any method runs.
    ''' </summary>
    Dim objBSyGen As New WELNONO.WELNONOGEN.clsWELNONOGEN
    'objdb as new object of dataaccess class

    Dim objdb As New TTDataAccess.FRW.TTDataAccess.DataAccess

    Dim objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
    'objTTDepr as new object of devloper class

    Dim objTTDepr As New WELNONOFRW.FRW.TTDeveloper.StrManip
    ' objXMLMsg as new object of XML class

    Dim objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage

    ' objected created for the class of CBS_config
    Dim objBConfg As New WELNONOFRW.FRW.CBS_Config.CBS_Config
    ' object for the unauthorised class

    Dim objUnAuth As New WELNONOFRW.FRW.TTUnAuthorized.TTUnAuthorized

    '''''UNAUTH HANDLING CHANGES
    '''''added for bus rules
    Dim objbr As New ClsBRValidation


    ''' <summary>
    ''' The schema is kept in XMLSchema and returned as set, with no parsing or checks.
    ''' </summary>
    Public Property ScrXmlSchema() As String
        Get
            Return XMLSchema
        End Get
        Set(ByVal Value As String)
            XMLSchema = Value
        End Set
    End Property

    ' Returns the screen specific caption tag label, help message, error message is being passed in xml.
    Public Property ScrXmlCaption() As String
        Get
            Return ScrCaptnSchema
        End Get
        Set(ByVal Value As String)
            ScrCaptnSchema = Value
        End Set
    End Property

End Class
End Namespace
