' Searches roles through the stored procedure SAM_sValidRole and returns the result as a status
' code plus XML, using the codes opposite to DAL_BanksysInit. The helpers read or replace the
' inner XML of the first element with a given tag name. They load the string into an XmlDocument
' with the resolver disabled and, when setting, serialize the whole document back. The shared
' instance fields are overwritten by each search on the same instance.
#Region "Imports"
Imports System
Imports System.Data
Imports System.Data.OleDb
Imports WELNONOFRW.FRW.TTDeveloper
Imports System.Xml
Imports Microsoft.VisualBasic
Imports System.Data.SqlClient
#End Region

Namespace SAM.DAL
Public Class DAL_UserRoleChng

#Region "Global Member"

    Dim ObjDALComm As New ClsCommon
    Dim objDB As New TTDataAccess.FRW.TTDataAccess.DAComCon
    'To get the instance for error handler
    Dim objErr As New WELNONOFRW.FRW.TTErrorHandler.ErrorHandler
    'To get sysadmin Dal instance
    Dim ObjWELNONO As New WELNONO.DAL_WELNONO.clsWELNONO
    'To get the instance for dll 
    Dim objtdll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    'To get the instance for seqno
    Dim objseq As New WELNONOFRW.FRW.TTSeqCreator.clsDAL_SeqCreator
    ''' <summary>
    ''' objtxn is the object Fn_SearchUser runs its stored procedure through.
    ''' </summary>
    Dim objtxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
    Dim objxml As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim objWELNONOGEN As New WELNONO.WELNONOGEN.clsWELNONOGEN
    Dim CnobjSQL As New SqlClient.SqlConnection
    Dim CnobjOLE As New OleDb.OleDbConnection
    Dim StrRet(2) As String
    Dim DSObj As DataSet
    Dim objds As DataSet
    Dim ds As New DataSet
    Dim DRSQL As SqlClient.SqlDataReader
    Dim DROLE As OleDb.OleDbDataReader
    Dim colResult() As Collection
    Dim colParam As Collection
    Dim lngRows As Long
    Dim lngCols As Long
    Dim lngloop As Long
    Private _ScrXmlSchema As String
    Dim intResult As Integer
    Dim colnEntVar() As Collection
    Dim colparamname As Collection
    Dim StrLclRet(2) As String
    Dim strerrmsg As String
    Dim strscreen As String
    Dim strCrtdBy As String
    Dim strCrtdDt As String
    Dim strTblName As String
    Dim strchanges As String
    Dim strxmlstring As String
    Dim dsby As DataSet
    Dim strlang As String

#End Region

    ''' <summary>
    ''' Passes strBrID as the only parameter to SAM_sValidRole. Returns "0" and the XML when the
    ''' first table has rows, and "-1" when it is empty. If no table comes back, the function ends
    ''' without a Return and yields Nothing.
    ''' </summary>
    Public Function Fn_SearchUser(ByVal struniqueid As String, ByVal strBrID As String) As String()
        Try
            ' ReDim clears slot 1 so that XML from an earlier search cannot accompany a "-1"
            ' result.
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

#Region "Helper Functions"

    ''' <summary>
    ''' Same as the DAL_BanksysInit helper: it needs a first table with at least one row, and it
    ''' throws on a duplicate column name or a Nothing value.
    ''' </summary>
    Private Function FnAssignToDS(ByRef DSet As DataSet, ByVal ItmName As String, ByVal ItmVal As String)
        Try

            DSet.Tables(0).Columns.Add(ItmName, System.Type.GetType("System.String"))
            DSet.Tables(0).Rows(0).Item(ItmName) = ItmVal.ToString


        Catch ex As Exception

            Throw
        End Try

    End Function

    ''' <summary>
    ''' Replaces the content of the first element named TagName and returns the whole document.
    ''' Because value is assigned to InnerXml, it is parsed as markup and must be well-formed. For
    ''' example, SetTagValue("&lt;R&gt;&lt;A&gt;1&lt;/A&gt;&lt;/R&gt;", "A", "2") returns
    ''' "&lt;R&gt;&lt;A&gt;2&lt;/A&gt;&lt;/R&gt;". If the tag is absent, Item(0) is Nothing and the
    ''' assignment throws NullReferenceException.
    ''' </summary>
    Public Function SetTagValue(ByVal XMLStr As String, ByVal TagName As String, ByVal value As String) As String

        Dim xmldoc As New XmlDocument
        ' With no resolver, the XmlDocument does not fetch external DTDs or entities while
        ' loading.
        xmldoc.XmlResolver = Nothing
        xmldoc.LoadXml(XMLStr)
        ' GetElementsByTagName searches the whole tree in document order, so the first match at
        ' any depth is the one changed.
        Dim objXMLElement As XmlElement = xmldoc.GetElementsByTagName(TagName).Item(0)
        objXMLElement.InnerXml = value
        Return xmldoc.InnerXml
    End Function

    ''' <summary>
    ''' Returns the InnerXml of the first matching element, or "" when there is none, so a missing
    ''' tag cannot be told apart from an empty element. Escapes are kept:
    ''' "&lt;R&gt;&lt;A&gt;x&amp;amp;y&lt;/A&gt;&lt;/R&gt;" with "A" gives "x&amp;amp;y".
    ''' </summary>
    Public Function GetTagValue(ByVal Str As String, ByVal TagName As String) As String
        Dim xmldoc As New XmlDocument
        xmldoc.XmlResolver = Nothing
        xmldoc.LoadXml(Str)
        Dim NL As XmlNodeList = xmldoc.GetElementsByTagName(TagName)
        If NL.Count > 0 Then Return NL(0).InnerXml Else Return ""

    End Function

#End Region


End Class
End Namespace
