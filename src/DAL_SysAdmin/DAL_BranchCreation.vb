' Declares the state for branch-creation data access: helper objects, status arrays, parameter
' collections and log context fields, each initialised when the instance is created.
Imports System.Data
Imports Microsoft.VisualBasic
Imports WELNONOFRW.FRW
Imports TTDataAccess.FRW
Imports DataAccess = TTDataAccess.FRW.TTDataAccess

Namespace DAL_SysAdmin
Public Class DAL_BranchCreation
    Private DSObj As DataSet, dsOM As New DataSet
    ''' <summary>
    ''' The language defaults to en-US unless something reassigns it.
    ''' </summary>
    Private strLang As String = "en-US"

    Private p_Result, intResult As Integer
    Private colParam, colParamName As Collection
    Private ColnEntVar() As Collection
    Private strTName, XMLSchema As String
    Private StrRet(2) As String
    Private StrLclRet(2) As String
    ''' <summary>
    ''' The error message starts as an empty ERRMSG element, not Nothing.
    ''' </summary>
    Private strerrmsg As String = "<ERRMSG></ERRMSG>"
    Private strUnqID, strLogDtTime, strUsrID, strMnuID, strScrID, strLogDt, strOPRTN As String
    Private objBSyGen As New WELNONO.WELNONOGEN.clsWELNONOGEN
    Private objdb As New DataAccess.DataAccess
    Private objTxn As New DataAccess.DAComCon
    Private objTTDepr As New TTDeveloper.StrManip
    Private objTDll As New TTDeveloper.StrManip
    Private ObjTTdll As New TTDeveloper.StrManip
    Private objTheDll As New TTDeveloper.StrManip
    Private objXMLMsg As New TTXMLMessage.clsXMLMessage
    Private objxml As New TTXMLMessage.clsXMLMessage
    Private objBConfg As New CBS_Config.CBS_Config
    Private objUnAuth As New TTUnAuthorized.TTUnAuthorized
    Private objbr As New WELNONO.BRValidation.ClsBRValidation

End Class
End Namespace
