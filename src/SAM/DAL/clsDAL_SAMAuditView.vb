' Holds the database settings and a screen XML schema string for an audit view data class.
' FuncInitComp copies the connection string and database type from ObjWELNONO into P_cnStr and
' P_strType. It also builds a fresh objDB set to that type. FnAssignToDS writes one named string
' value into a dataset's first row, and ScrXmlSchema keeps whatever string a caller assigns.
#Region " Imports "

Imports TTFRW = WELNONOFRW.FRW
Imports TTDB = TTDataAccess.FRW.TTDataAccess
Imports System.Data.DataView
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Xml

#End Region

Namespace SAM.DAL
Public Class clsDAL_SAMAuditView

    Private P_strType As String
    Private P_cnStr As String
    Private drSqlRead As SqlDataReader
    Private droleRead As OleDbDataReader
    Private lngRows As Long
    Private lngCols As Long
    Private lngLoop As Long
    Private StrRetValue As String
    Private _ScrXmlSchema As String
    Private Result As Integer
    Private strerrmsg As String
    Private StrLclRet(2) As String
    Private strUnAuth(2) As String
    Private intResult As Integer
    Private strscreen As String
    Private strCrtdBy, strCrtdDt, strMnuId, strOprn, strTblName, strxmlstring As String
    Private IsHistory As String
    Private ObjTTdll As New TTFRW.TTDeveloper.StrManip
    Private objtdll As New TTFRW.TTDeveloper.StrManip
    Private ObjWELNONO As New WELNONO.DAL_WELNONO.clsWELNONO
    Private cnSQL As New System.Data.SqlClient.SqlConnection
    Private cnOLE As New System.Data.OleDb.OleDbConnection
    Private objErr As New TTFRW.TTErrorHandler.ErrorHandler
    Private objDB As New TTDB.DataAccess
    Private objWELNONOGEN As New WELNONO.WELNONOGEN.clsWELNONOGEN
    Private objTxn As New TTDB.DAComCon
    Private objxml As New TTFRW.TTXMLMessage.clsXMLMessage
    Private objunauth As New TTFRW.TTUnAuthorized.TTUnAuthorized
    Private dss As DataSet
    Private dsup As New DataSet
    Private ds As New DataSet
    Private dsby As DataSet
    Private objdss As DataSet
    Private DSobj As DataSet
    Private StrRet(2) As String
    Private colParam As Collection
    Private colparamname As Collection
    '---Procedure level variagles
    Private colResult() As Collection
    Private colDisplay As New Collection
    Private colnEntVar() As Collection
    '--Database Centric Function
    Public Function FuncInitComp()
        Try
            P_cnStr = ObjWELNONO.GetCnStr
            P_strType = ObjWELNONO.GetDBType
            objDB = New TTDB.DataAccess
            objDB.propDBType = P_strType
        Catch
            Throw
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Adds ItmName as a String column on the first table, then writes ItmVal into the first row.
    ''' The dataset needs a table and a row, and ItmName must not already be a column, or the call
    ''' throws. The column is added first, so a failure on the row still leaves it behind. Example:
    ''' ItmName "Mode", ItmVal "A" gives a Mode column whose row-0 value is "A".
    ''' </summary>
    Private Function FnAssignToDS(ByRef DSet As DataSet, ByVal ItmName As String, ByVal ItmVal As String)
        Try
            DSet.Tables(0).Columns.Add(ItmName, System.Type.GetType("System.String"))
            DSet.Tables(0).Rows(0).Item(ItmName) = ItmVal.ToString
        Catch ex As Exception
            Throw
        End Try
    End Function


#Region "UI Spec Implementation"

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
