''' <summary>
''' Looks up a branch through the stored procedure SAM_sCOMValidBranch and fetches branch history
''' detail through CUS_sGETHISTBRANDETLDisp, turning each DataSet into an XML string with
''' objtdll.FnDSToXML. FnSAM_sViewBanksInit reports through a three-slot string array: slot 0 holds
''' a status code and slot 1 the XML. FuncCUS_sGETHISTBRANDETLDisp returns the XML directly, after
''' renaming the DataSet and its first table. Both methods write to the instance fields DSObj,
''' colParam and StrRet, so calls on one instance overwrite each other's intermediate state.
''' </summary>
Public Class DAL_BanksysInit

#Region "private Member "
    'to get db connection
    Dim objDB As New TTDataAccess.FRW.TTDataAccess.DataAccess


    'to get error handler
    Dim objErr As New WELNONOFRW.FRW.TTErrorHandler.ErrorHandler

    'To get the DAL instance
    Dim ObjWELNONO As New WELNONO.DAL_WELNONO.clsWELNONO

    'To get the instance for dll 
    Dim objtdll As New WELNONOFRW.FRW.TTDeveloper.StrManip


    'To get the instance for seqno
    Dim objseq As New WELNONOFRW.FRW.TTSeqCreator.clsDAL_SeqCreator

    ''' <summary>
    ''' objtxn runs every stored procedure in this class. It is called with the caller's unique id
    ''' and a Collection of parameter values, and it returns a DataSet.
    ''' </summary>
    Dim objtxn As New TTDataAccess.FRW.TTDataAccess.DAComCon

    Dim objxml As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim objWELNONOGEN As New WELNONO.WELNONOGEN.clsWELNONOGEN
    Dim CnobjSQL As New SqlClient.SqlConnection
    Dim CnobjOLE As New OleDb.OleDbConnection
    Dim DRSQL As SqlClient.SqlDataReader
    Dim DROLE As OleDb.OleDbDataReader

    ''' <value>To Write Scr XML string in Scr Schema</value>
    Private _ScrXmlSchema As String

    ''' <summary>
    ''' StrRet and StrLclRet are declared with upper bound 2, so each holds three slots (0 to 2).
    ''' </summary>
    Dim StrLclRet(2) As String
    Dim strerrmsg As String
    Dim strscreen As String
    Dim strCrtdBy As String
    Dim strCrtdDt As String
    Dim strTblName As String
    Dim strchanges As String
    Dim uniqueid As String
    Dim strxmlstring As String

    Dim strlang As String


    Dim StrRet(2) As String
    Dim lngRows As Long
    Dim lngCols As Long
    Dim lngloop As Long
    Dim intResult As Integer
    Dim colnEntVar() As Collection
    Dim colparamname As Collection

    Dim colResult() As Collection
    Dim colParam As Collection
    Dim DSObj As DataSet

    Dim objds As DataSet
    Dim ds As New DataSet

    Dim dsby As DataSet
#End Region


#Region "Views"


#Region "SAM_sViewBanksInitList"

    ''' <summary>To retrieve the valid branch details of a branch</summary>
    ''' <remarks>
    ''' Functions Calls : SAM_sCOMValidBranch
    ''' Function Called By : 
    ''' Calling Param :  struniqueid, strBrID and strBussDtVal
    ''' </remarks>

    Public Function FnSAM_sViewBanksInit(ByVal struniqueid As String, ByVal strBrID As String, ByVal strBussDtVal As String) As String()
        ' Returns "-1" and the XML when the first table has rows, and "0" when it is empty. If no
        ' table comes back at all, the function ends without a Return, so the caller gets Nothing.
        Try
            ' ReDim clears StrRet so that XML left in slot 1 by an earlier call does not come back
            ' with a "0" result.
            ReDim StrRet(2)
            DSObj = New DataSet
            colParam = New Collection

            ' strBrID is the only value passed to the procedure.
            colParam.Add(strBrID)

            DSObj = objtxn.FuncSPRtnDS(struniqueid, "SAM_sCOMValidBranch", colParam)

            If DSObj.Tables.Count <> 0 Then


                If DSObj.Tables(0).Rows.Count <> 0 Then
                    ' In this class "-1" means a row was found. DAL_UserRoleChng.Fn_SearchUser
                    ' uses the opposite codes.
                    StrRet(0) = "-1"
                    StrRet(1) = objtdll.FnDSToXML(DSObj)
                    Return StrRet

                End If

                StrRet(0) = "0"
                Return StrRet

            End If

        Catch ex As Exception
            Throw
        End Try
    End Function

#End Region

#End Region


#Region "Helper Functions"

#Region "FnAssignToDS"

    ''' <summary>
    ''' Adds a string column named ItmName to the first table and stores ItmVal in its first row.
    ''' The DataSet must already have a table with at least one row. Adding a column name that
    ''' already exists throws DuplicateNameException.
    ''' </summary>
    Private Function FnAssignToDS(ByRef DSet As DataSet, ByVal ItmName As String, ByVal ItmVal As String)
        Try

            DSet.Tables(0).Columns.Add(ItmName, System.Type.GetType("System.String"))
            ' ItmVal.ToString throws NullReferenceException when ItmVal is Nothing.
            DSet.Tables(0).Rows(0).Item(ItmName) = ItmVal.ToString


        Catch ex As Exception

            Throw
        End Try

    End Function

#End Region

#End Region

    ''' <summary>
    ''' Passes the caller's colparam to the procedure unchanged. The renames below set the XML
    ''' names: the root becomes DETAIL and each row becomes a SAM_tBrMst element. If the procedure
    ''' returns no table, Tables(0) throws.
    ''' </summary>
    Public Function FuncCUS_sGETHISTBRANDETLDisp(ByVal uniqueid As String, ByVal colparam As Collection) As String
        Try
            DSObj = New DataSet
            DSObj = objtxn.FuncSPRtnDS(uniqueid, "CUS_sGETHISTBRANDETLDisp", colparam)
            DSObj.DataSetName = "DETAIL"
            DSObj.Tables(0).TableName = "SAM_tBrMst"
            Return objtdll.FnDSToXML(DSObj)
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

End Class
