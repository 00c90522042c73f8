' Holds the working state for user creation: framework helper instances, a three-slot result
' array, the language "en-US", and an error message seeded with an empty ERRMSG element. It
' declares fields only.
Imports System
Imports System.Data
Imports System.Data.OleDb
Imports WELNONOFRW.FRW.TTDeveloper
Imports Microsoft.VisualBasic
Imports System.Data.SqlClient

Namespace DAL_SysAdmin
Public Class DAL_UserCreation
    Dim DSObj As DataSet
    Dim dsOM As New DataSet
    ''' <summary>
    ''' strLang starts as "en-US" for every new instance.
    ''' </summary>
    Private strLang As String = "en-US"
    Private p_Result As Int32
    Private intResult As Int32
    Private colParam As Collection
    Private colParamName As Collection
    Private ColnEntVar() As Collection
    Private strTName As String
    Private XMLSchema As String
    ''' <summary>
    ''' StrRet and StrLclRet have upper bound 2, giving three slots each.
    ''' </summary>
    Private StrRet(2) As String
    Private StrLclRet(2) As String
    ''' <summary>
    ''' The empty ERRMSG element matches the seed that DAL_TDSOthers passes to the XML message
    ''' calls.
    ''' </summary>
    Dim strerrmsg As String = "<ERRMSG></ERRMSG>"
    Dim strUnqID As String
    Dim strLogDtTime As String
    Dim strUsrID As String
    Dim strMnuID As String
    Dim strScrID As String
    Dim strLogDt As String
    Dim strOPRTN As String

    Dim objBSyGen As New WELNONO.WELNONOGEN.clsWELNONOGEN
    Dim objdb As New TTDataAccess.FRW.TTDataAccess.DataAccess
    Dim objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon

    Dim objTTDepr As New WELNONOFRW.FRW.TTDeveloper.StrManip

    Dim objTDll As New WELNONOFRW.FRW.TTDeveloper.StrManip

    Dim ObjTTdll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim objTheDll As New WELNONOFRW.FRW.TTDeveloper.StrManip

    Dim objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim objxml As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage

    Dim objBConfg As New WELNONOFRW.FRW.CBS_Config.CBS_Config

    Dim objUnAuth As New WELNONOFRW.FRW.TTUnAuthorized.TTUnAuthorized

    Dim objbr As New WELNONO.BRValidation.ClsBRValidation


End Class
End Namespace
