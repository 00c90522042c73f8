' Runs the SAM_SValidUsrId stored procedure for one user id and reports the outcome in a
' three-slot string array. The first slot is "-1" and the second holds the result set as XML when
' the first table has rows; otherwise the first slot is "0". FnIsValidUser refills its parameter
' collections, result dataset and return array, all instance fields, on each call. SetTagValue is
' a separate helper that rewrites the first element with a given tag.
Imports System
Imports System.Data
Imports System.Data.Sql
Imports TTDataAccess
Imports TTDataAccess.FRW.TTDataAccess
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Xml
Imports WELNONOFRW.FRW
Imports WELNONOFRW.FRW.TTUtils
Imports WELNONOFRW.FRW.TTErrorHandler
Imports WELNONOFRW.FRW.TTSeqCreator
Imports TTDataAccess.FRW.TTDataAccess.DAComCon
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONOFRW.FRW.TTXMLMessage
Imports WELNONO.DAL_WELNONO
Imports WELNONO.WELNONOGEN

Namespace SAM.DAL
Public Class clsDAL_ForceLogout

    Private ObjDALComm As New ClsCommon
    Private objDB As New TTDataAccess.FRW.TTDataAccess.DAComCon
    Private objErr As New ErrorHandler
    Private ObjWELNONO As New clsWELNONO
    Private objtdll As New StrManip
    Private objseq As New clsDAL_SeqCreator
    Private objtxn As New DAComCon
    Private objxml As New clsXMLMessage
    Private objWELNONOGEN As New clsWELNONOGEN
    'Declare Connection object

    Private CnobjSQL As New SqlConnection
    Private CnobjOLE As New OleDbConnection

    Dim StrRet(2) As String
    Dim DSObj As DataSet
    Dim objds As DataSet
    Private ds As New DataSet
    Private DRSQL As SqlDataReader
    'Not managing any read stream here
    Private DROLE As OleDbDataReader
    'Not managing any read stream here
    Private colResult() As Collection
    Dim colParam As Collection

    Dim lngRows As Long
    Dim lngCols As Long
    Dim lngloop As Long

    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal Value As String)
            _ScrXmlSchema = Value
        End Set
    End Property
    Private _ScrXmlSchema As String

    Dim intResult As Int32
    Dim colnEntVar() As Collection
    Dim colparamname As Collection
    ''' <summary>
    ''' StrLclRet is an instance field; FnIsValidUser gives it a new array on every call.
    ''' </summary>
    Dim StrLclRet(2) As String
    Dim strerrmsg As String


    'Methods for data access for the Page


    Dim strscreen As String
    Dim strCrtdBy As String
    Dim strCrtdDt As String


    Dim strTblName As String
    Dim strchanges As String
    Dim uniqueid As String


    Dim strxmlstring As String
    Dim dsby As DataSet
    Dim strlang As String

    Public Function FnIsValidUser(ByVal struniqueid As String, ByVal StrUserId As String) As String()
        Try
            ' Because ReDim allocates a new array, an array returned by an earlier call keeps its
            ' contents after this call runs.
            ReDim StrLclRet(2)
            DSObj = New DataSet
            colparamname = New Collection
            colparamname.Add("@p_UsrId")
            colParam = New Collection
            colParam.Add(StrUserId)

            ' struniqueid is passed through as the helper's first argument, and StrUserId is the
            ' only procedure argument.
            DSObj = objtxn.FuncSPRtnDS(struniqueid, "SAM_SValidUsrId", colParam)


            ' No tables and an empty first table are both reported as "0", so the caller cannot
            ' tell the two apart.
            If DSObj.Tables.Count <> 0 Then
                If DSObj.Tables(0).Rows.Count <> 0 Then
                    StrLclRet(0) = "-1"
                    ' If the procedure returns one table with one row, the array becomes "-1",
                    ' then the string FnDSToXML builds from the whole dataset, then Nothing.
                    StrLclRet(1) = objtdll.FnDSToXML(DSObj)
                    Return StrLclRet
                Else
                    StrLclRet(0) = "0" 'no records
                    Return StrLclRet
                End If
            Else
                StrLclRet(0) = "0" 'no records
                Return StrLclRet
            End If
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' value is parsed as XML into the first element named TagName, and the full document markup is
    ''' returned. A tag that is not present leaves the element Nothing and makes the assignment
    ''' throw.
    ''' </summary>
    Public Function SetTagValue(ByVal XMLStr As String, ByVal TagName As String, ByVal value As String) As String
        Dim objXMLDoc As New XmlDocument()
        Dim objXMLElement As XmlElement
        objXMLDoc.LoadXml(XMLStr)
        objXMLElement = objXMLDoc.GetElementsByTagName(TagName).Item(0)
        objXMLElement.InnerXml = value
        Return objXMLDoc.InnerXml
    End Function


End Class
End Namespace
