' Reads branch data through stored procedures and returns it as XML. Each public method passes a
' parameter collection to the shared transaction object, receives a dataset and converts it with
' the string-manipulation helper's dataset-to-XML routine. Working datasets and result arrays live
' in class fields, so each call replaces what the previous call left there.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Math
Imports WELNONOFRW.FRW
Imports System.Xml
Imports System
Imports WELNONOFRW.FRW.TTErrorHandler
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONOFRW.FRW.TTXMLMessage
Imports TTDataAccess.FRW.TTDataAccess
Imports WELNONOFRW.FRW.TTSeqCreator
Imports WELNONO.DAL_WELNONO
Imports WELNONO.WELNONOGEN

Namespace SAM.DAL
Public Class clsDAL_BranchEntity

    'Declaration of object variables
    Private objDB As New DataAccess
    Private objErr As New WELNONOFRW.FRW.TTErrorHandler.ErrorHandler
    Private ObjWELNONO As New clsWELNONO
    Private objtdll As New TTDeveloper.StrManip
    Private objseq As New clsDAL_SeqCreator
    Private objtxn As New DAComCon
    Private objxml As New clsXMLMessage
    Private objWELNONOGEN As New clsWELNONOGEN
    Private CnobjSQL As New SqlConnection
    Private CnobjOLE As New OleDbConnection
    Private DRSQL As SqlDataReader
    Private DROLE As OleDbDataReader
    Private _ScrXmlSchema As String
    Private StrLclRet(2) As String
    Private strerrmsg, strscreen, strCrtdBy, strCrtdDt, strTblName, strchanges, uniqueid, strxmlstring, strlang As String
    Private StrRet(2) As String
    Private lngRows, lngCols, lngloop As Long
    Private intResult As Integer
    Private colnEntVar() As Collection
    Private colparamname As Collection
    Private colResult() As Collection
    Private colParam As Collection
    Private DSObj, objds As DataSet
    Private ds As New DataSet
    Private dsby As DataSet

#Region "BranchSelect"
    ''' <summary>
    ''' Returns a string array. Slot 0 is "-1" when the lookup found rows, with slot 1 holding the
    ''' XML, or "0" when the first table is empty.
    ''' </summary>
    Public Function Fn_sSelBrName(ByVal struniqueid As String, ByVal strBrID As String) As String()
        'Get the values from DB to Dataset(in XML format)
        Try
            ' ReDim gives a fresh array, so slot 1 from an earlier call does not carry into a "0"
            ' result.
            ReDim StrRet(2)
            DSObj = New DataSet
            colParam = New Collection

            ' The branch ID is the only procedure parameter, passed by position.
            colParam.Add(strBrID)
            DSObj = objtxn.FuncSPRtnDS(struniqueid, "SAM_sCOMValidBranch", colParam)

            ' When no table comes back, neither Return runs and the caller receives Nothing.
            If DSObj.Tables.Count <> 0 Then
                If DSObj.Tables(0).Rows.Count <> 0 Then
                    StrRet(0) = "-1"
                    StrRet(1) = objtdll.FnDSToXML(DSObj)
                    Return StrRet
                Else
                    StrRet(0) = "0"
                    Return StrRet
                End If
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Needs a dataset with at least one table and one row; a duplicate column name or an empty
    ''' table raises and is rethrown.
    ''' </summary>
    Private Function FnAssignToDS(ByRef DSet As DataSet, ByVal ItmName As String, ByVal ItmVal As String)
        Try

            DSet.Tables(0).Columns.Add(ItmName, System.Type.GetType("System.String"))
            DSet.Tables(0).Rows(0)(ItmName) = ItmVal.ToString()

        Catch ex As Exception

            Throw

        End Try
    End Function

#Region "Printing Branchdetailshistory"

    ''' <summary>
    ''' The caller supplies the whole parameter collection, which goes to the procedure unchanged.
    ''' </summary>
    Public Function FuncCUS_sGETHISTBRANDETLDisp(ByVal uniqueid As String, ByVal colparam As Collection) As String
        Try
            ' This empty DataSet is replaced by the procedure's result on the next line.
            DSObj = New DataSet
            DSObj = objtxn.FuncSPRtnDS(uniqueid, "CUS_sGETHISTBRANDETLDisp", colparam)
            ' The rename of the dataset and its first table happens before conversion; a result
            ' with no tables raises on the table rename and is rethrown.
            DSObj.DataSetName = "DETAIL"
            DSObj.Tables(0).TableName = "SAM_tBrMst"

            Return objtdll.FnDSToXML(DSObj)

        Catch ex As Exception
            Throw
        End Try

    End Function
#End Region
    ''' <summary>
    ''' Only stores the caller-assigned schema string; no method in this class reads it.
    ''' </summary>
    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal value As String)
            _ScrXmlSchema = value
        End Set
    End Property
End Class
End Namespace
