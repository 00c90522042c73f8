' Declares a class in the DAL_SysAdmin namespace whose body holds instance fields and no methods.
' Creating an instance runs every field initialiser, so each object builds its own DataAccess,
' DAComCon, four StrManip and two clsXMLMessage objects, plus CBS_Config, TTUnAuthorized,
' ClsBRValidation and clsWELNONOGEN helpers, none of them shared between instances.
Imports System
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Data

Imports TTDataAccess.FRW.TTDataAccess
Imports WELNONOFRW.FRW.TTErrorHandler
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONOFRW.FRW.TTXMLMessage
Imports WELNONO.WELNONOGEN
Imports WELNONO.DAL_WELNONO
Imports WELNONOFRW.FRW.CBS_Config
Imports WELNONOFRW.FRW.TTUnAuthorized
Imports WELNONO.BRValidation

Namespace DAL_SysAdmin
   Public Class clsDAL_UserLeaveBlock

      Dim DSObj As DataSet, dsOM As New DataSet
      Dim strLang As String = "en-US"
      Dim p_Result As Integer
      Dim intResult As Integer
      Dim colParam, colParamName As Collection
      Dim ColnEntVar() As Collection
      Dim strTName As String
      Dim XMLSchema As String
      ''' <summary>
      ''' Each of these arrays has three slots, indices 0 to 2, because a VB array bound gives the
      ''' highest index.
      ''' </summary>
      Dim StrRet(2) As String
      Dim StrLclRet(2) As String
      ''' <summary>
      ''' Starts as an empty ERRMSG element, just as strLang starts as en-US.
      ''' </summary>
      Dim strerrmsg As String = "<ERRMSG></ERRMSG>"
      Dim strUnqID As String
      Dim strLogDtTime As String
      Dim strUsrID As String
      Dim strMnuID As String
      Dim strScrID As String
      Dim strLogDt As String
      Dim strOPRTN As String
      Dim objBSyGen As New WELNONOGEN.clsWELNONOGEN
      Dim objdb As New DataAccess
      Dim objTxn As New DAComCon
      Dim objTTDepr As New StrManip
      Dim objTDll As New WELNONOFRW.FRW.TTDeveloper.StrManip
      Dim ObjTTdll As New WELNONOFRW.FRW.TTDeveloper.StrManip
      Dim objTheDll As New StrManip
      Dim objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
      Dim objxml As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
      Dim objBConfg As New CBS_Config
      Dim objUnAuth As New TTUnAuthorized
      Dim objbr As New ClsBRValidation

   End Class
End Namespace
