' Sets up database access for the restriction screen and provides a helper that adds values to a
' data set. FuncInitComp must run first: it reads the connection string and database type, then
' replaces objDB so the type is set. FnAssignToDS adds one named string value to the first row of
' a data set's first table.
Imports System.Data.SqlClient
Imports System.Data
Imports Microsoft.VisualBasic
Imports System.Configuration.ConfigurationSettings
Imports TTDataAccess.FRW
Imports WELNONOFRW.FRW
Imports DataAccess = TTDataAccess.FRW.TTDataAccess

Namespace SAM.DAL
Public Class clsDALUTRestriction

#Region "Functions"

    Dim P_strType As String
    Dim P_cnStr As String
    Dim strlang As String
    Dim mode As String
    Dim StrRetValue As String
    Dim _ScrXmlSchema As String
    Dim strscreen As String
    Dim strCrtdBy As String
    Dim strCrtdDt As String
    Dim strTblName As String
    Dim strxmlstring As String
    Dim strMnuId As String
    Dim strOprn As String
    Dim objDB As New DataAccess.DataAccess
    Dim Result As Integer
    Dim drSqlRead As SqlDataReader
    Dim droleRead As OleDb.OleDbDataReader
    Dim StrRet(2) As String
    Dim objtdll As New TTDeveloper.StrManip
    Dim ObjTTdll As New TTDeveloper.StrManip
    Dim objxml As New TTXMLMessage.clsXMLMessage
    Dim objWELNONOGEN As New WELNONOGEN.clsWELNONOGEN
    Dim strerrmsg As String
    Dim IsHistory As String
    Dim intResult As Integer
    Dim lngRows As Long
    Dim lngCols As Long
    Dim lngLoop As Long
    Dim objunauth As New TTUnAuthorized.TTUnAuthorized
    Dim StrLclRet(2) As Object
    Dim strunauth(2) As String
    Dim ObjWELNONO As New DAL_WELNONO.clsWELNONO
    Dim cnSQL As New SqlConnection
    Dim cnOLE As New OleDb.OleDbConnection
    Dim objErr As New TTErrorHandler.ErrorHandler
    Dim objTxn As New DataAccess.DAComCon
    Dim objBr As New BRValidation.ClsBRValidation
    Dim dsup As New DataSet
    Dim ds As New DataSet
    Dim DSobj As DataSet
    Dim dss As DataSet
    Dim objdss As DataSet
    Dim dsby As DataSet
    Dim colParam As New Collection
    Dim colparamname As New Collection
    Dim colnEntVar() As Collection
    Dim colResult() As Collection
    Dim colDisplay As New Collection


    ''' <summary>
    ''' Declares no return type, so it returns Nothing as an Object. Its value is the side effect on
    ''' P_cnStr, P_strType and objDB.
    ''' </summary>
    Public Function FuncInitComp()
        '--- Function to initialise the various connections at the startup of the application.
        Try

            P_cnStr = ObjWELNONO.GetCnStr()
            P_strType = ObjWELNONO.GetDBType()

            ' Replaces the instance created with the field, so only this new object carries the
            ' configured database type.
            objDB = New DataAccess.DataAccess
            objDB.propDBType = P_strType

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
    ''' <summary>
    ''' Adds ItmName as a string column on the first table and sets it in row 0. The table must
    ''' already have a row, a name already present throws a duplicate-column error, and a Nothing
    ''' ItmVal fails on ToString.
    ''' </summary>
    Private Function FnAssignToDS(ByRef DSet As DataSet, ByVal ItmName As String, _
                            ByVal ItmVal As String)
        Try
            DSet.Tables(0).Columns.Add(ItmName, Type.GetType("System.String"))
            DSet.Tables(0).Rows(0)(ItmName) = ItmVal.ToString
        Catch ex As Exception
            Throw
        End Try
    End Function

#End Region
End Class
End Namespace
