' Serves a role screen: FuncRoleSelect fetches a role's rows through a stored procedure and
' returns them as XML. Helpers add a string column to a DataSet and read or write an XML element's
' content. The parameter collection and the result DataSet are instance fields that each call
' overwrites, so two calls running at once on one instance would share them.
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Data
Imports System.Xml
Imports TTDataAccess.FRW.TTDataAccess
Imports WELNONOFRW.FRW.TTErrorHandler
Imports WELNONOFRW.FRW.TTDeveloper

Imports WELNONOFRW.FRW.TTXMLMessage
Imports WELNONOFRW.FRW.TTSeqCreator
Namespace SAM.DAL
Public Class clsDAL_RoleAdministration
    Dim objDB As New DAComCon
    Dim objErr As New ErrorHandler
    Dim ObjWELNONO As New WELNONO.DAL_WELNONO.clsWELNONO
    Dim objtdll As New StrManip
    Dim objseq As New clsDAL_SeqCreator
    Dim objtxn As New DAComCon
    Dim objxml As New clsXMLMessage
    Dim objWELNONOGEN As New WELNONOGEN.clsWELNONOGEN
    Dim CnobjSQL As New SqlConnection
    Dim CnobjOLE As New OleDbConnection

    Dim StrRet(2) As String
    Dim DSObj As DataSet
    Dim objds As DataSet
    Dim ds As New DataSet
    Dim DRSQL As SqlDataReader
    Dim DROLE As OleDbDataReader
    Dim colResult() As Collection
    Dim colParam As Collection
    Dim lngRows As Long
    Dim lngCols As Long
    Dim lngloop As Long
    'added for schema based screens
    Private _ScrXmlSchema As String
    Dim intResult As Integer
    Dim colnEntVar() As Collection
    Dim colparamname As Collection
    Dim StrLclRet(2) As String
    Dim strerrmsg As String
    Dim strscreen, strCrtdBy, strCrtdDt As String
    Dim strTblName As String
    Dim strchanges As String
    Dim strxmlstring As String
    Dim dsby As DataSet
    Dim strlang As String

    Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal Value As String)
            _ScrXmlSchema = Value
        End Set
    End Property


#Region "FuncRoleselect"

    'Screen Name : Role Administration
    'Used for getting the values for Populating the screen

    Public Function FuncRoleSelect(ByVal uniqueid As String, ByVal strMainVal As String) As String

        Try

            colParam = New Collection
            ' The trailing empty arguments leave the key, before and after positions unset, so
            ' strMainVal is the only, positional parameter.
            colParam.Add(strMainVal, , , )
            DSObj = New DataSet
            ' The stored procedure SAM_SSelectRole receives strMainVal as its only parameter.
            DSObj = objtxn.FuncSPRtnDS(uniqueid, "SAM_SSelectRole", colParam)
            ' Renaming the DataSet and its first table fixes the root and row element names in the
            ' XML. A result with no tables makes Tables(0) throw, which the Catch rethrows.
            DSObj.DataSetName = "DETAIL"
            DSObj.Tables(0).TableName = "Table"

            ' Assigning to the function name sets the return value, and control then leaves
            ' through End Function.
            FuncRoleSelect = objtdll.FnDSToXML(DSObj)

        Catch ex As Exception
            Throw
        End Try

    End Function

#End Region

#Region "FnAssignToDS"

    ''' <summary>
    ''' Adds ItmName as a new String column on Tables(0) and fills it in row 0, so the table needs a
    ''' row and the name must be new.
    ''' </summary>
    Private Function FnAssignToDS(ByRef DSet As DataSet, ByVal ItmName As String, ByVal ItmVal As String)

        Try


            DSet.Tables(0).Columns.Add(ItmName, Type.GetType("System.String"))
            DSet.Tables(0).Rows(0)(ItmName) = ItmVal.ToString


        Catch ex As Exception
            Throw
        End Try

    End Function
#End Region

#Region "SetTagValue"
    ''' <summary>
    ''' Only the first element with TagName changes. The value must be well-formed markup, and an
    ''' absent tag makes the assignment throw.
    ''' </summary>
    Public Function SetTagValue(ByVal XMLStr As String, ByVal TagName As String, ByVal value As String) As String
        Dim xmlDoc As New XmlDocument
        xmlDoc.LoadXml(XMLStr)
        Dim objXMLElmt As XmlElement
        objXMLElmt = xmlDoc.GetElementsByTagName(TagName).Item(0)
        objXMLElmt.InnerXml = value
        Return xmlDoc.InnerXml
    End Function
#End Region
    ''' <summary>
    ''' Getting value from xml according to tag name provided
    ''' </summary>
    ''' <param name="Str"></param>
    ''' <param name="TagName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetTagValue(ByVal Str As String, ByVal TagName As String) As String
        ' Only the first match is read, as markup: for <Amt>a &amp; b</Amt> the result is "a &amp;
        ' b", not "a & b". An absent tag gives "".
        Dim XMLDoc As New XmlDocument
        XMLDoc.LoadXml(Str)
        Dim NodLst As XmlNodeList = XMLDoc.GetElementsByTagName(TagName)
        If NodLst.Count > 0 Then
            Return NodLst(0).InnerXml
        Else
            Return ""
        End If
    End Function
End Class
End Namespace
