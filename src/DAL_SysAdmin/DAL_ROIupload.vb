' Loads the first worksheet of an uploaded Excel workbook and bulk-copies its non-blank rows into
' the SQL Server table Lon_tRoidata. It adds the caller's file name, cycle id and value date to
' every row. FnInitComp reads the connection string and database type from configuration into
' fields. FnInsertData parses the request XML into the shared Coln and DS fields and opens a
' framework connection keyed on user, menu and time values. It then streams rows from an OLE DB
' reader straight into SqlBulkCopy and reports the outcome in element 0 of the field array
' StrLclRet, which each call on an instance reuses and overwrites.
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports TTDataAccess.FRW.TTDataAccess

Namespace DAL_SysAdmin

''' <summary>
''' Derives from MarshalByRefObject, so callers in another application domain use it through a proxy
''' rather than a copy.
''' </summary>
Public Class DAL_ROIUpload
    Inherits MarshalByRefObject


#Region " Class Data Members "
    Private strerrmsg As String = "<ERRMSG></ERRMSG>"
#End Region

#Region " ComponentS "
    Dim objBConfg As New WELNONOFRW.FRW.CBS_Config.CBS_Config
    Dim objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim objTheDll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim objdb As New TTDataAccess.FRW.TTDataAccess.DataAccess
    ''' <summary>
    ''' Receives the connection opened under the CCID key in FnInsertData.
    ''' </summary>
    Dim objDATxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
    Dim objbr As New WELNONO.BRValidation.ClsBRValidation
    Dim objBnkSysGen As New WELNONO.WELNONOGEN.clsWELNONOGEN
    ''' <summary>
    ''' Supplies the connection string for SqlBulkCopy, which opens its own connection apart from
    ''' the OLE DB one.
    ''' </summary>
    Dim ObjDb1 As New TTDataAccess.FRW.TTDataAccess.DAComCon
    Dim strConn As String
    Dim datast As DataSet
    Dim objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
#Region " ComponentS "
#End Region
#End Region


#Region " EntryPoints "
    ' ***** initialize the Composite
    Public Function FnInitComp()
        Try
            ' CInt below throws if the configured type is not numeric, and the exception is
            ' rethrown unchanged.
            P_CnStr = objBConfg.GetCnStr
            P_strType = objBConfg.GetDBType
            objdb = New TTDataAccess.FRW.TTDataAccess.DataAccess
            objdb.propDBType = CInt(P_strType)
        Catch Ex As Exception
            Throw
        Finally
        End Try
    End Function

#End Region


#Region " Public Methods "


    Public Function FnInsertData(ByVal strXml As String, ByVal filepath As String,
              ByVal flag As String, ByVal CycleId As String, ByVal valuedt As String, ByVal filename As String) As String()
        Dim MyCon As New OleDbConnection
        Try

            ' An empty path skips all work and returns "0" without touching the database.
            If filepath <> "" Then

                Dim SQL As String
                Dim MyCmd As OleDbCommand
                Dim CBD As String
                Dim CMID As String
                Dim CUID As String
                Dim CCID As String
                ' Fills Coln and DS, which FnRtnEntColValue reads just below.
                objXMLMsg.FuncGetXMLString(strXml, Coln, DS, strerrmsg, "")
                strXml = objXMLMsg.FuncSetXMLString(Coln, DS, strerrmsg)

                With objBnkSysGen
                    CUID = .FnRtnEntColValue(Coln, "evUsrId") 'CUID
                    CMID = .FnRtnEntColValue(Coln, "evMnuId") 'CMID
                    CBD = .FnRtnEntColValue(Coln, "evDateTime") 'CBD 
                End With
                ' With strings, + concatenates, so "U1", "M5" and "T9" give the key "U1M5T9".
                CCID = CUID + CMID + CBD
                strConn = objBConfg.GetCnStr
                objDATxn.FuncCreateConnection(CCID, strConn)

                ' Flag "1" picks the Jet provider for Excel 8.0 workbooks, and any other value
                ' uses ACE 12.0. The Jet string leaves HDR at the provider default of Yes, so in
                ' both cases the first sheet row supplies the column names used in the query.
                If flag = "1" Then
                    MyCon = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;" + _
                              "Data Source=" & filepath & ";" + "Extended Properties=""Excel 8.0;IMEX=2""")
                Else
                    MyCon = New OleDbConnection("Provider=Microsoft.ACE.OLEDB.12.0;" + _
                              "Data Source=" & filepath & ";" + "Extended Properties=""Excel 12.0;HDR=Yes;IMEX=2""")

                End If

                MyCon.Open()
                ' Single quotes in the three caller values are doubled so each stays one text
                ' literal, and valuedt fills ValueDt, EcsRunDt and DueDt alike. The OR filter
                ' keeps a row if any of the four sheet columns has a value, so only fully blank
                ' rows are dropped.
                SQL = "SELECT LoanAccountno,Name,ExistingRoi,RecommendedRoi,'" & Replace(filename, "'", "''") & "' As FileName ,'" _
                    & Replace(CycleId, "'", "''") & "' as CycleId,'" & Replace(valuedt, "'", "''") & "' as ValueDt, '" & Replace(valuedt, "'", "''") & "' as EcsRunDt,'" & Replace(valuedt, "'", "''") & _
                    "' as DueDt  FROM [Sheet1$]  where [Name] Is Not Null OR  [LoanAccountno] Is Not Null OR [ExistingRoi] Is Not Null OR [RecommendedRoi] Is Not Null"

                MyCmd = New OleDbCommand(SQL, MyCon)
                Using dr As System.Data.Common.DbDataReader = MyCmd.ExecuteReader
                    Dim ConnString As String
                    ConnString = ObjDb1.FuncGetConnString
                    ' Mappings are by name, with the source first, so CycleId goes to CycleID.
                    ' With mappings present, only mapped columns are copied, and a source name the
                    ' reader lacks makes WriteToServer fail.
                    Using sqlBC As New SqlBulkCopy(ConnString)
                        With sqlBC
                            .ColumnMappings.Add("LoanAccountno", "LoanAccountno")
                            .ColumnMappings.Add("Name", "Name")
                            .ColumnMappings.Add("ExistingRoi", "ExistingRoi")
                            .ColumnMappings.Add("RecommendedRoi", "RecommendedRoi")
                            .ColumnMappings.Add("EcsRunDt", "EcsRunDt")
                            .ColumnMappings.Add("DueDt", "DueDt")
                            .ColumnMappings.Add("FileName", "FileName")
                            .ColumnMappings.Add("CycleId", "CycleID")
                            .ColumnMappings.Add("ValueDt", "ValueDt")
                            .DestinationTableName = "Lon_tRoidata"

                            ' The date columns arrive as text and must be in a form the
                            ' destination accepts. Otherwise the write fails here and the error
                            ' is rethrown to the caller.
                            Try
                                .WriteToServer(dr)
                                dr.Close()
                                p_Result = -1
                            Catch ex As Exception
                                Throw
                            End Try
                        End With
                    End Using
                End Using
                ' After a successful write p_Result is -1, so element 0 becomes "-1".
                If (p_Result >= 1) Or (p_Result = -1) Then
                    StrLclRet(0) = "-1"

                Else
                    StrLclRet(0) = "0"
                    intResult = 0
                End If
                Return StrLclRet
            Else
                StrLclRet(0) = "0"
                Return StrLclRet
            End If
        Catch
            Throw
        Finally
            ' Close on a connection that was never opened does nothing, so the empty-path branch
            ' also ends here without error.
            MyCon.Close()
        End Try
    End Function
#End Region


#Region "File Local Data Members"
    Private P_CnStr As String
    Private P_strType As String
    ''' <summary>
    ''' Set to -1 after each successful write and never reset on the instance.
    ''' </summary>
    Private p_Result As Integer

#End Region

#Region "File Local Data Members "
    Private dataread As SqlDataReader

    Private intResult As Integer
    Private StrRet(2) As String
    ''' <summary>
    ''' Has three slots, 0 to 2, and FnInsertData writes only slot 0.
    ''' </summary>
    Private StrLclRet(2) As String
    Private intRet As Integer
    Private DSObj As DataSet
    Private colParam As Collection
    Private colparamName As Collection

    Private cnSQL As New SqlConnection()

    Dim Coln() As Collection
    Dim DS As New DataSet

    Dim _ScrXmlSchema As String
    Property ScrXmlSchema() As _
    String
        Get
            Return _ScrXmlSchema
        End Get

        Set(ByVal value As String)
            _ScrXmlSchema = value
        End Set
    End Property

    Dim _ScrXmlCaption As String
    Property ScrXmlCaption() As _
    String
        Get
            Return _ScrXmlCaption
        End Get

        Set(ByVal value As String)
            _ScrXmlCaption = value
        End Set
    End Property

#End Region
End Class

End Namespace
