' Supports a screen master data layer: it loads connection settings, reads or rewrites single XML
' elements inside a string, and checks whether a screen ID exists. Fn_schkAsset passes the ID to
' the SAM_sValidScrID stored procedure through objTxn. It reports the outcome in the shared StrRet
' array as a status code plus, when rows come back, the result turned into XML by ObjTTdll.
' SetTagValue and GetTagValue parse their input fresh on each call, so they keep no state between
' calls.
#Region " Imports "

Imports TTFRW = WELNONOFRW.FRW
Imports TTDB = TTDataAccess.FRW.TTDataAccess
Imports System.Data.DataView
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Xml

#End Region
Namespace SAM.DAL
Public Class clsDAL_ScreenMaster

#Region " Private Variables "

    Private P_strType As String
    Private P_cnStr As String
    Private ObjWELNONO As New WELNONO.DAL_WELNONO.clsWELNONO
    Private cnSQL As New System.Data.SqlClient.SqlConnection
    Private cnOLE As New System.Data.OleDb.OleDbConnection
    Private objErr As New TTFRW.TTErrorHandler.ErrorHandler
    Private drSqlRead As SqlDataReader
    Private droleRead As OleDbDataReader
    Private DSobj As DataSet
    Private colResult() As Collection
    Private colDisplay As New Collection
    Private lngRows As Long
    Private lngCols As Long
    Private lngLoop As Long
    Private ObjTTdll As New TTFRW.TTDeveloper.StrManip
    Private StrRetValue As String
    Private _ScrXmlSchema As String
    Private Result As Integer
    Private strerrmsg As String
    Private objxml As New TTFRW.TTXMLMessage.clsXMLMessage
    Private StrLclRet(2) As String
    Private intResult As Integer
    Private dsup As New DataSet
    Private strscreen As String
    Private strCrtdBy, strCrtdDt, strTblName, strxmlstring As String
    Private objWELNONOGEN As New WELNONO.WELNONOGEN.clsWELNONOGEN
    Private dss As DataSet
    Private dsby As DataSet
    Private objdss As DataSet
    Private colParam As Collection
    Private colparamname As Collection
    Private ds As New DataSet
    Private colnEntVar() As Collection
    Private objTxn As New TTDB.DAComCon
    ''' <summary>
    ''' Reused by Fn_schkAsset: element 0 holds the status code, element 1 the XML result, and
    ''' element 2 is never set.
    ''' </summary>
    Private StrRet(2) As String
    'glbals used in functions 
    Private strlang As String

#End Region

    '******************************************************************************
    '* Private proc level variables needed for data entry form's internal implementations
#Region " Business Specific Functions "

    ''' <summary>
    ''' Only fills P_cnStr and P_strType from ObjWELNONO and returns Nothing. Errors from either
    ''' read are rethrown unchanged.
    ''' </summary>
    Public Function FuncInitComp()
        Try
            P_cnStr = ObjWELNONO.GetCnStr
            P_strType = ObjWELNONO.GetDBType
        Catch
            Throw
        Finally
        End Try
    End Function

#End Region

    '******************************************************************************
    '* Implementation of SECTION 2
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

    '******************************************************************************
    '* Implementation of SECTION 3
#Region "QBE & Filter section Implementation"
    ''' <summary>
    ''' Only the first element named TagName, in document order, is changed. value is parsed as
    ''' markup, so "&lt;b/&gt;" becomes a child element and unbalanced markup throws XmlException.
    ''' If no element matches, Item(0) is Nothing and setting InnerXml throws. The whole document is
    ''' returned, e.g. "&lt;r&gt;&lt;a&gt;1&lt;/a&gt;&lt;/r&gt;" with "a" and "2" gives
    ''' "&lt;r&gt;&lt;a&gt;2&lt;/a&gt;&lt;/r&gt;".
    ''' </summary>
    Public Function SetTagValue(ByVal XMLStr As String, ByVal TagName As String, ByVal value As String) As String
        Dim XMLDoc As New XmlDocument
        XMLDoc.LoadXml(XMLStr)
        Dim Elmt As XmlElement
        Elmt = XMLDoc.GetElementsByTagName(TagName).Item(0)
        Elmt.InnerXml = value
        Return XMLDoc.InnerXml
    End Function

    ''' <summary>
    ''' Returns the inner markup of the first match, e.g.
    ''' "&lt;r&gt;&lt;a&gt;1&lt;/a&gt;&lt;a&gt;2&lt;/a&gt;&lt;/r&gt;" with "a" gives "1". A missing
    ''' element and an empty one both give "", so callers cannot tell them apart.
    ''' </summary>
    Public Function GetTagValue(ByVal Str As String, ByVal TagName As String) As String
        Dim XMLDoc As New XmlDocument
        XMLDoc.LoadXml(Str)
        Dim Nodelist As XmlNodeList
        Nodelist = XMLDoc.GetElementsByTagName(TagName)
        If Nodelist.Count > 0 Then
            Return Nodelist.Item(0).InnerXml
        Else
            Return ""
        End If
    End Function


#End Region

#Region " Business Layer Functions "

    ''' <summary>
    ''' Method/Function for checking Existence of a Screen ID
    ''' </summary>
    ''' <param name="struniqueid">Unique Id of user</param>
    ''' <param name="strBrID">Screen ID to be checked</param>
    ''' <returns>Array Object</returns>
    ''' <remarks></remarks>
    Public Function Fn_schkAsset(ByVal struniqueid As String, ByVal strBrID As String) As String()
        Try
            ' ReDim without Preserve allocates a new, empty array, so no value from an earlier
            ' call carries over. An array returned before keeps its old contents.
            ReDim StrRet(2)
            DSobj = New DataSet
            colParam = New Collection
            colParam.Add(strBrID)
            DSobj = objTxn.FuncSPRtnDS(struniqueid, "SAM_sValidScrID", colParam)

            ' The counts convert implicitly to Boolean, so any nonzero count passes. With no
            ' tables at all, neither branch runs and the function returns Nothing instead of an
            ' array.
            If DSobj.Tables.Count Then
                If DSobj.Tables(0).Rows.Count Then 'If Exist in DB
                    StrRet(0) = "0"
                    StrRet(1) = ObjTTdll.FnDSToXML(DSobj)
                    Return StrRet
                Else
                    ' StrRet(1) stays Nothing here, so callers must test element 0 before reading
                    ' the XML.
                    StrRet(0) = "-1"
                    Return StrRet
                End If
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function


    ''' <summary>
    ''' Needs a dataset with a table and a row and a column name not yet used. The column stays
    ''' added even if writing the value fails.
    ''' </summary>
    Private Function FnAssignToDS(ByRef DSet As DataSet, ByVal ItmName As String, ByVal ItmVal As String)

        Try
            DSet.Tables(0).Columns.Add(ItmName, System.Type.GetType("System.String"))
            DSet.Tables(0).Rows(0).Item(ItmName) = ItmVal.ToString
        Catch ex As Exception
            Throw
        End Try
    End Function

#End Region
End Class
End Namespace
