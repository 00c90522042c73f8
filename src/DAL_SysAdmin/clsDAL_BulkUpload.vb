' Holds connection settings and data-access helpers for bulk upload work. FnInitComp must run
' before the connection string or database type fields are relied on, because it reads both from
' the configuration object and rebuilds objdb with that type. ScrXmlSchema and ScrXmlCaption only
' store whatever strings callers assign.
Imports System.Data.Odbc
Imports System.Data.SqlClient
Namespace DAL_SysAdmin
Public Class clsDAL_BulkUpload
    Inherits MarshalByRefObject
    Dim P_CnStr, P_strType As String
    Dim p_Result As Integer
    Dim dataread As SqlDataReader
    Dim intResult As Integer
    ''' <summary>
    ''' Upper bound 2 gives three slots, indices 0 to 2.
    ''' </summary>
    Dim StrRet(2) As String
    Dim StrLclRet(2) As String
    Dim intRet As Integer
    Dim DSObj As DataSet
    Dim colParam, colparamName As Collection
    Dim cnSQL As New SqlConnection
    Dim Coln() As Collection
    Dim DS As New DataSet
    Dim _ScrXmlSchema As String
    Dim _ScrXmlCaption As String

    Dim strerrmsg As String = "<ERRMSG></ERRMSG>"

    Private objBConfg As New WELNONOFRW.FRW.CBS_Config.CBS_Config
    Private objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Private objTheDll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Private objdb As New TTDataAccess.FRW.TTDataAccess.DataAccess
    Private objDATxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
    Private objbr As New WELNONO.BRValidation.ClsBRValidation
    Private objBnkSysGen As New WELNONO.WELNONOGEN.clsWELNONOGEN
    Private strConn As String
    Private objDat As New TTDataAccess.FRW.TTDataAccess.DAComCon

    ''' <summary>
    ''' With no As clause and no Return, the function yields Nothing; its effect is only the fields
    ''' it sets.
    ''' </summary>
    Public Function FnInitComp()
        Try
            P_CnStr = objBConfg.GetCnStr
            P_strType = objBConfg.GetDBType
            ' Replaces the instance created at field initialization, so any setup done on the
            ' earlier objdb is dropped.
            objdb = New TTDataAccess.FRW.TTDataAccess.DataAccess
            ' The configured type string must convert to the enumeration's numeric value; a
            ' non-numeric string raises here and is rethrown.
            objdb.propDBType = CType(P_strType, TTDataAccess.FRW.TTDataAccess.DataAccess.UdtDataAccessType)
        Catch ex As Exception
            ' Throw without an argument keeps the original stack trace.
            Throw
        Finally

        End Try
    End Function

    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal value As String)
            _ScrXmlSchema = value
        End Set
    End Property

    Public Property ScrXmlCaption() As String
        Get
            Return _ScrXmlCaption
        End Get
        Set(ByVal value As String)
            _ScrXmlCaption = value
        End Set
    End Property

End Class
End Namespace
