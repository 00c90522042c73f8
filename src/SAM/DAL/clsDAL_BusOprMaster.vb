' Deletes a record through the framework's stored-procedure helper and exposes a schema string
' property. FnDelete sends one key value to the SAM_dBusOprMaster procedure on a new DAComCon and
' returns a three-slot array. The other fields are helpers and scratch slots that this delete path
' does not touch.
Imports System
Imports System.Data
Imports System.Data.Sql
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Xml
Imports TTDataAccess
Imports TTDataAccess.FRW.TTDataAccess
Imports WELNONOFRW.FRW.TTUtils
Imports WELNONOFRW.FRW.TTErrorHandler
Imports WELNONOFRW.FRW.TTSeqCreator
Imports TTDataAccess.FRW.TTDataAccess.DAComCon
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONOFRW.FRW.TTXMLMessage
Imports WELNONO.DAL_WELNONO
Imports WELNONO.WELNONOGEN
Imports WELNONO.BRValidation
Namespace SAM.DAL
    Public Class clsDAL_BusOprMaster
        Private P_strType As String
        Private P_cnStr As String
        Private ObjWELNONO As New clsWELNONO
        Private objErr As New ErrorHandler
        Private DSobj As DataSet
        Private colResult() As Collection
        Private colDisplay As New Collection
        Private lngRows As Long
        Private lngCols As Long
        Private lngLoop As Long
        Private ObjTTdll As New StrManip
        Private StrRetValue As String
        Private _ScrXmlSchema As String
        Private Result As Integer
        Private strerrmsg As String
        Private objxml As New clsXMLMessage
        Private StrLclRet(2) As String
        Private intResult As Integer
        Private dsup As New DataSet
        Private strscreen As String
        Private strCrtdBy As String
        Private strCrtdDt As String
        Private strTblName As String
        Private strxmlstring As String
        Private objWELNONOGEN As New clsWELNONOGEN
        Private dss, dsby, objdss As DataSet
        Private colParam, colparamname As Collection
        Private ds As New DataSet
        Private colnEntVar() As Collection
        Private objTxn As New DAComCon
        Private strlang As String
        Private mode As String

        Private objBr As New ClsBRValidation
        ''' <summary>
        ''' UniqueID is passed through as the helper's first argument, and KeyFieldValue1 is the
        ''' only procedure argument. strRet(1) and strRet(2) stay Nothing.
        ''' </summary>
        Public Function FnDelete(ByVal UniqueID As String, ByVal KeyFieldValue1 As String) As String()
            Try
                Dim strRet(2) As String
                Dim objCon As New DAComCon
                Dim colParam As New Collection
                Dim colparamname As New Collection
                colparamname.Add("@P_OprtnId")
                colParam.Add(KeyFieldValue1)
                objCon.FuncSPRtnDS(UniqueID, "SAM_dBusOprMaster", colParam)

                ' "-1" is set whenever FuncSPRtnDS returns, and the returned dataset is not
                ' examined. A failure reaches the caller only as the rethrown exception.
                strRet(0) = "-1"
                Return strRet

            Catch
                Throw
            End Try
        End Function
        Public Property ScrXmlSchema() As String
            Get
                Return _ScrXmlSchema
            End Get
            Set(ByVal Value As String)
                _ScrXmlSchema = Value
            End Set
        End Property
    End Class
End Namespace
