' Prepares a DataAccess object from configuration and carries a schema string for callers, inside
' a MarshalByRefObject so a proxy from another application domain can use it. FnInitComp and the
' ScrXmlSchema property are its only public members.
Imports System.Data.SqlClient

Imports WELNONOFRW.FRW.CBS_Config
Imports WELNONOFRW.FRW.TTXMLMessage
Imports WELNONOFRW.FRW.TTDeveloper
Imports TTDataAccess.FRW.TTDataAccess
Imports WELNONO.BRValidation

Namespace SysAdmin_NACH
Public Class DAL_NACHReversal
    Inherits MarshalByRefObject
    Private P_CnStr As String
    Private P_strType As String
    Private p_Result As Integer
    Private dataread As SqlDataReader
    Private intResult As Integer
    Private StrRet(2) As String
    Private StrLclRet(2) As String
    Private intRet As Integer
    Private DSObj As DataSet
    Private colParam As Collection
    Private colparamName As Collection
    Private cnSQL As New SqlConnection
    Private Coln() As Collection
    Private DS As New DataSet
    Private _ScrXmlSchema As String
    ''' <summary>
    ''' Starts as Nothing here, unlike the empty ERRMSG element used as the initial value in the
    ''' upload classes.
    ''' </summary>
    Private strerrmsg As String
    Private strmsgparam1 As String
    Private strmsgparam2 As String
    Private strerrmsg1 As String
    Private objBConfg As New CBS_Config
    Private objXMLMsg As New clsXMLMessage
    Private objTheDll As New StrManip
    Private objdb As New DataAccess
    Private objTxn As New DAComCon

    Private objbr As New BRValidation.ClsBRValidation

    ''' <summary>
    ''' Reads the connection string and database type from CBS_Config into fields, then hands the
    ''' type to a new DataAccess; it returns Nothing.
    ''' </summary>
    Public Function FnInitComp()
        Try
            P_CnStr = objBConfg.GetCnStr
            P_strType = objBConfg.GetDBType
            objdb = New DataAccess
            objdb.propDBType = P_strType
        Catch ex As Exception
            Throw
        Finally
        End Try
        Return Nothing
    End Function


    ''' <summary>
    ''' Stores and returns the value as given, with no checks.
    ''' </summary>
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
