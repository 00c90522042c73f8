' Looks up role data through a stored procedure and offers small helpers for DataSets and XML
' strings. Fn_SearchUser runs SAM_sValidRole for a branch through objtxn and packs the outcome
' into the StrRet field as a status code and XML. SetTagValue and GetTagValue work on the first
' element that has a given tag name. FnAssignToDS adds one string column to the first row of a
' DataSet.
Imports System.Xml
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Security.Cryptography

Imports WELNONO.BRValidation
Imports WELNONO.DAL_WELNONO
Imports WELNONO.WELNONOGEN
Imports WELNONOFRW.FRW.TTErrorHandler
Imports TTDataAccess.FRW.TTDataAccess
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONOFRW.FRW.TTSeqCreator
Imports WELNONOFRW.FRW.TTXMLMessage

Namespace SAM.DAL
Public Class clsDAL_UserAdministration
    Dim ObjDALComm As New ClsCommon
    Private objDB As New DAComCon
    Private objErr As New ErrorHandler
    Private ObjWELNONO As New DAL_WELNONO.clsWELNONO
    Private objtdll As New StrManip
    Private objseq As New clsDAL_SeqCreator
    Private objtxn As New DAComCon
    Private objxml As New clsXMLMessage

    Private objWELNONOGEN As New WELNONOGEN.clsWELNONOGEN
    Private CnobjSQL As New SqlConnection
    Private CnobjOLE As New OleDbConnection
    Private StrRet(2) As String
    Private DSObj As DataSet
    Private objds As DataSet, ds As New DataSet
    Private DRSQL As SqlDataReader
    Private DROLE As OleDbDataReader
    Private colResult() As Collection
    Private colParam As Collection
    Private lngRows As Long
    Private lngCols As Long
    Private lngloop As Long

    Private _ScrXmlSchema As String
    Private intResult As Integer
    Private colnEntVar() As Collection
    Private colparamname As Collection
    Private StrLclRet(2) As String
    Private strerrmsg As String
    Dim strscreen As String
    Dim strCrtdBy As String
    Dim strCrtdDt As String
    Dim strTblName As String
    Dim strchanges As String
    Private strxmlstring As String
    Dim dsby As DataSet
    Dim strlang As String

    ''' <summary>
    ''' When rows come back, StrRet(0) is "0" and StrRet(1) holds the XML. When the first table is
    ''' empty, StrRet(0) is "-1". If no table comes back at all, the function ends without a Return
    ''' and yields Nothing.
    ''' </summary>
    Public Function Fn_SearchUser(ByVal struniqueid As String, ByVal strBrID As String) As String()
        Try
            ' ReDim without Preserve makes a fresh array, so an array handed out by an earlier
            ' call is not overwritten.
            ReDim StrRet(2)
            DSObj = New DataSet
            colParam = New Collection
            colParam.Add(strBrID)
            DSObj = objtxn.FuncSPRtnDS(struniqueid, "SAM_sValidRole", colParam)
            If DSObj.Tables.Count <> 0 Then
                If DSObj.Tables(0).Rows.Count <> 0 Then
                    StrRet(0) = "0"
                    StrRet(1) = objtdll.FnDSToXML(DSObj)
                    Return StrRet
                End If
                StrRet(0) = "-1"
                Return StrRet
            End If
        Catch ex As Exception
            Throw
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

    ''' <summary>
    ''' Throws if the first table already has a column of that name or has no row, or if ItmVal is
    ''' Nothing.
    ''' </summary>
    Private Function FnAssignToDS(ByRef DSet As DataSet, ByVal ItmName As String, ByVal ItmVal As String)
        Try
            DSet.Tables(0).Columns.Add(ItmName, Type.GetType("System.String"))
            DSet.Tables(0).Rows(0)(ItmName) = ItmVal.ToString
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Replaces the inner XML of the first matching element, so value is parsed as markup. For
    ''' example, "&lt;a&gt;&lt;b&gt;1&lt;/b&gt;&lt;/a&gt;" with tag b and value 2 gives
    ''' "&lt;a&gt;&lt;b&gt;2&lt;/b&gt;&lt;/a&gt;". A missing tag leaves x_element as Nothing, and
    ''' the assignment then throws.
    ''' </summary>
    Public Function SetTagValue(ByVal XMLStr As String, ByVal TagName As String, ByVal value As String) As String
        Dim xdoc As New XmlDocument
        xdoc.LoadXml(XMLStr)
        Dim x_element As XmlElement
        x_element = xdoc.GetElementsByTagName(TagName).Item(0)
        x_element.InnerXml = value
        SetTagValue = xdoc.InnerXml
    End Function

    Public Function GetTagValue(ByVal Str As String, ByVal TagName As String) As String
        Dim xdoc As XmlDocument
        xdoc = New XmlDocument
        xdoc.LoadXml(Str)
        Dim nl As XmlNodeList

        nl = xdoc.GetElementsByTagName(TagName)

        ' A missing tag gives an empty string rather than an error, while a match returns its
        ' inner XML with any markup included.
        If nl.Count > 0 Then
            GetTagValue = nl.Item(0).InnerXml
        Else
            GetTagValue = ""
        End If
    End Function
End Class
End Namespace
