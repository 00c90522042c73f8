' Declares only field state for a data-access class, with no methods of its own. Each field
' declared with As New gets its own instance when the class is constructed. These include the
' framework helpers, the error handler, the unauthorized-access helper and the transaction object.
' Fields declared without New start as Nothing, and the string fields start as Nothing too, until
' some code assigns them.
Imports System.Data.Odbc
Imports System.Data.SqlClient
Imports WELNONOFRW.FRW


Namespace SAM.DAL
Public Class clsDAL_BODetails_Add
    Dim P_strType As String
    Dim P_cnStr As String
    Dim ObjWELNONO As New WELNONO.DAL_WELNONO.clsWELNONO
    Dim ObjTTdll As New TTDeveloper.StrManip
    Dim objWELNONOGEN As New WELNONO.WELNONOGEN.clsWELNONOGEN
    Dim objBr As New WELNONO.BRValidation.ClsBRValidation
    Dim objBSyGen As New WELNONO.WELNONOGEN.clsWELNONOGEN
    Dim objdb As New TTDataAccess.FRW.TTDataAccess.DataAccess
    Dim objTTDepr As New TTDeveloper.StrManip
    Dim objXMLMsg As New TTXMLMessage.clsXMLMessage
    Dim objBConfg As New WELNONOFRW.FRW.CBS_Config.CBS_Config
    Dim objUnAuth As New TTUnAuthorized.TTUnAuthorized

    Dim p_Result As Integer
    Dim XMLSchema As String
    ''' <summary>
    ''' Upper bound 2 gives three string slots, indices 0 to 2.
    ''' </summary>
    Dim StrRet(2) As String
    ''' <summary>
    ''' All three start as Nothing; none is created at construction.
    ''' </summary>
    Dim dss, dsby, objdss As DataSet
    Dim colParam, colparamname As Collection
    Dim ds As New DataSet
    Dim colnEntVar() As Collection
    Dim objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
    Dim strlang As String
    Dim mode As String
    Dim StrRetValue As String
    Dim _ScrXmlSchema As String

    Dim Result As Integer
    Dim strerrmsg As String
    Dim objxml As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim StrLclRet(2) As String
    Dim intResult As Integer
    ''' <summary>
    ''' dsOM and dsup each receive a separate new DataSet, since As New applies to every name in the
    ''' list.
    ''' </summary>
    Dim dsOM, dsup As New DataSet
    ''' <summary>
    ''' The String type applies to every name in the list, and each starts as Nothing.
    ''' </summary>
    Dim strscreen, strCrtdBy, strOprtnid, strCrtdDt, strTblName, strxmlstring As String
    Private objErr As New WELNONOFRW.FRW.TTErrorHandler.ErrorHandler
    Dim strUnqID As String
    Dim strMnuID As String
    Dim strScrID As String
    Dim strOPRTN As String
    Dim DSobj As DataSet
    Dim colResult() As Collection
    Dim colDisplay As New Collection
    ''' <summary>
    ''' All three are Long, as the type applies to every name in the list.
    ''' </summary>
    Dim lngRows, lngCols, lngLoop As Long

End Class
End Namespace
