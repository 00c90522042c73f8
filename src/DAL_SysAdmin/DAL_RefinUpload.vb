' Reads the first worksheet of an uploaded Excel workbook and bulk-copies its non-blank rows into
' the SQL Server table Ref_tRefinBlkUpd, tagging each row with the uploaded file's path.
' FnInitComp loads configuration values. FnInsertData parses the request XML into shared fields,
' opens a framework connection keyed on user, menu and time values, then streams sheet rows
' through an OLE DB reader into SqlBulkCopy. Success is reported as "-1" in element 0 of the
' instance's StrLclRet array, which every call returns and overwrites.
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports TTDataAccess.FRW.TTDataAccess

Namespace DAL_SysAdmin

''' <summary>
''' Remote callers in another application domain reach instances through a proxy, as
''' MarshalByRefObject provides.
''' </summary>
Public Class DAL_RefinUpload
    Inherits MarshalByRefObject


#Region " Class Data Members "
    Private strerrmsg As String = "<ERRMSG></ERRMSG>"
#End Region

#Region " ComponentS "
    Dim objBConfg As New WELNONOFRW.FRW.CBS_Config.CBS_Config
    Dim objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim objTheDll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim objdb As New TTDataAccess.FRW.TTDataAccess.DataAccess
    Dim objDATxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
    Dim objbr As New WELNONO.BRValidation.ClsBRValidation
    Dim objBnkSysGen As New WELNONO.WELNONOGEN.clsWELNONOGEN
    ''' <summary>
    ''' Source of the connection string for the bulk copy, which runs on its own connection.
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
            P_CnStr = objBConfg.GetCnStr
            P_strType = objBConfg.GetDBType
            objdb = New TTDataAccess.FRW.TTDataAccess.DataAccess
            ' Throws if the configured database type is not numeric.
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

            ' No path means no reading or writing, and the caller just gets "0".
            If filepath <> "" Then

                Dim SQL As String
                Dim MyCmd As OleDbCommand
                Dim CBD As String
                Dim CMID As String
                Dim CUID As String
                Dim CCID As String
                objXMLMsg.FuncGetXMLString(strXml, Coln, DS, strerrmsg, "")
                strXml = objXMLMsg.FuncSetXMLString(Coln, DS, strerrmsg)

                With objBnkSysGen
                    CUID = .FnRtnEntColValue(Coln, "evUsrId") 'CUID
                    CMID = .FnRtnEntColValue(Coln, "evMnuId") 'CMID
                    CBD = .FnRtnEntColValue(Coln, "evDateTime") 'CBD 
                End With
                ' Concatenates three strings, so "U1" + "M5" + "T9" is "U1M5T9", the key passed to
                ' FuncCreateConnection.
                CCID = CUID + CMID + CBD
                strConn = objBConfg.GetCnStr
                objDATxn.FuncCreateConnection(CCID, strConn)

                ' Flag "1" reads .xls workbooks through Jet with Excel 8.0, and other values use
                ' ACE with Excel 12.0. Both treat the first row as column names.
                If flag = "1" Then
                    MyCon = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;" + _
                              "Data Source=" & filepath & ";" + "Extended Properties=""Excel 8.0;IMEX=2""")
                Else
                    MyCon = New OleDbConnection("Provider=Microsoft.ACE.OLEDB.12.0;" + _
                              "Data Source=" & filepath & ";" + "Extended Properties=""Excel 12.0;HDR=Yes;IMEX=2""")

                End If

                MyCon.Open()
                ' SELECT * returns every sheet column plus the escaped path as Filepath. A row
                ' survives if any of the five listed columns is non-null, so a row holding only
                ' Purpose is dropped.
                SQL = "SELECT *,'" & Replace(filepath, "'", "''") & "' As Filepath  FROM [Sheet1$]  where [Brid] Is Not Null OR  [RefAcctNo] Is Not Null OR [ClaimNo] Is Not Null OR [TxnAmt] Is Not Null or [Busndate] Is Not Null"

                MyCmd = New OleDbCommand(SQL, MyCon)
                Using dr As System.Data.Common.DbDataReader = MyCmd.ExecuteReader
                    Dim ConnString As String
                    ConnString = ObjDb1.FuncGetConnString
                    Using sqlBC As New SqlBulkCopy(ConnString)
                        With sqlBC
                            ' Only these seven columns are copied, and any other sheet column from
                            ' SELECT * is ignored. If one of these seven is missing, WriteToServer
                            ' throws.
                            .ColumnMappings.Add("Brid", "Brid")
                            .ColumnMappings.Add("RefAcctNo", "RefAcctNo")
                            .ColumnMappings.Add("ClaimNo", "ClaimNo")
                            .ColumnMappings.Add("TxnAmt", "TxnAmt")
                            .ColumnMappings.Add("Busndate", "Busndate")
                            .ColumnMappings.Add("Purpose", "Purpose")
                            .ColumnMappings.Add("Filepath", "Filepath")

                            .DestinationTableName = "Ref_tRefinBlkUpd"

                            Try
                                ' The reader streams rows while the sheet connection stays open,
                                ' and the Finally block closes it after the write.
                                .WriteToServer(dr)
                                dr.Close()
                                p_Result = -1
                            Catch ex As Exception
                                Throw

                            End Try

                        End With
                    End Using
                End Using
                ' A completed write leaves p_Result at -1, giving "-1".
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
            ' Runs on success, on failure and on the empty-path branch, and closing an unopened
            ' connection has no effect.
            MyCon.Close()
        End Try
    End Function
#End Region


#Region "File Local Data Members"
    Private P_CnStr As String
    Private P_strType As String
    ''' <summary>
    ''' Holds -1 after any successful write on this instance.
    ''' </summary>
    Private p_Result As Integer

#End Region

#Region "File Local Data Members "
    Private dataread As SqlDataReader

    Private intResult As Integer
    Private StrRet(2) As String
    ''' <summary>
    ''' Returned by reference, so callers share the array with later calls.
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
