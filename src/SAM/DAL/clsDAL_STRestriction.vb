#Region " Imports "

Imports TTFRW = WELNONOFRW.FRW
Imports TTDB = TTDataAccess.FRW.TTDataAccess
Imports System.Data.DataView
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Xml

#End Region

Namespace SAM.DAL
''' <summary>
''' Holds state and helper objects for the restriction screen's data access.
''' </summary>
Public Class clsDAL_STRestriction
    Private P_strType As String
    Private P_cnStr As String
  
    '-Vars Used in Functions
    Private StrRetValue As String
    Private _ScrXmlSchema As String
    Private Result As Integer
    Private strerrmsg As String
    Private StrLclRet(2) As String
    Private strUnAuth(2) As String
    Private StrRet(2) As String
    Private strscreen As String
    Private strCrtdBy, strCrtdDt, strMnuId, strOprn, strTblName, strxmlstring As String
    Private IsHistory As String
    'glbals used in functions 
    Private strlang As String
    Private mode As String
    Private intResult As Integer
    Private lngRows As Long
    Private lngCols As Long
    Private lngLoop As Long
    'object of the class StrManip
    Private ObjTTdll As New TTFRW.TTDeveloper.StrManip
    Private objtdll As New TTFRW.TTDeveloper.StrManip
    'object of the class clsWELNONO
    Private ObjWELNONO As New WELNONO.DAL_WELNONO.clsWELNONO

    'object of the class DB's
    Private cnSQL As New System.Data.SqlClient.SqlConnection
    Private cnOLE As New System.Data.OleDb.OleDbConnection

    'object of the class Errorhandler
    Private objErr As New TTFRW.TTErrorHandler.ErrorHandler

    'object of the class DataReaders
    Private drSqlRead As SqlDataReader
    Private droleRead As OleDbDataReader

    'object of the class clsDataAccess
    Private objDB As New TTDB.DataAccess

    Private objWELNONOGEN As New WELNONO.WELNONOGEN.clsWELNONOGEN
    Private objTxn As New TTDB.DAComCon
    Private objxml As New TTFRW.TTXMLMessage.clsXMLMessage
    Private objunauth As New TTFRW.TTUnAuthorized.TTUnAuthorized
    Private objBr As New WELNONO.BRValidation.ClsBRValidation
    Private dss As DataSet
    Private dsup As New DataSet
    Private ds As New DataSet
    Private dsby As DataSet
    Private objdss As DataSet
    Private DSobj As DataSet
    Private objds As New DataSet
    ''' <summary>
    ''' Both collections are created once with the instance, so every call on this instance shares
    ''' them.
    ''' </summary>
    Private colParam As New Collection
    Private colparamname As New Collection
    '---Procedure level variables
    Private colResult() As Collection
    Private colDisplay As New Collection
    Private colnEntVar() As Collection

#Region " Database Centric Functions "

    'utility function used for openning a Db connection
    Public Function FuncInitComp()
        Try
            P_cnStr = ObjWELNONO.GetCnStr
            P_strType = ObjWELNONO.GetDBType
            ' The new instance drops anything set on the DataAccess created with the field.
            objDB = New TTDB.DataAccess
            objDB.propDBType = P_strType
        Catch
            Throw
        Finally
        End Try
    End Function

    'function used for assigning value to a DsNew created
    Private Function FnAssignToDS(ByRef DSet As DataSet, ByVal ItmName As String, ByVal ItmVal As String)
        Try
            DSet.Tables(0).Columns.Add(ItmName, System.Type.GetType("System.String"))
            DSet.Tables(0).Rows(0).Item(ItmName) = ItmVal.ToString
        Catch ex As Exception
            Throw
        End Try
    End Function

#End Region


#Region "UI Spec Implementation"
    '**Summary of UI spec functions:	
    '******************************************************************************
    '* Define the types of contents tobe dispalyed on the screen
    '******************************************************************************
    '*
    '* Destription: Used to define the Schema which used to create the XML stream
    '*              which convert the data to presentation.
    '*
    '*
    '* Comments   : Its take the parameter as string and data set and return string 
    '*              as XML schema.
    '*
    '******************************************************************************

    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal value As String)
            _ScrXmlSchema = value
        End Set
    End Property
#End Region

End Class
End Namespace
