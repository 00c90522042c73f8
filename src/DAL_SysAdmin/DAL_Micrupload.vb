' Uploads an Excel sheet of MICR codes with bank name, branch address and location into the SQL
' Server table Lon_tmicrdata. FnInsertData takes the user, menu, timestamp and business date from
' the request XML, opens the workbook through the OLE DB provider selected by flag and selects the
' four sheet columns. It adds the file name and business date, then streams the rows with
' SqlBulkCopy. FnInitComp only sets up DataAccess from configuration. Result state sits in
' instance fields.
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Data.Common

Imports WELNONOFRW.FRW.CBS_Config
Imports WELNONOFRW.FRW.TTXMLMessage
Imports WELNONOFRW.FRW.TTDeveloper
Imports TTDataAccess.FRW.TTDataAccess
Imports WELNONO.BRValidation

Namespace DAL_SysAdmin
''' <summary>
''' As a MarshalByRefObject the instance can be used through a proxy from another application
''' domain, with every call sharing these fields.
''' </summary>
Public Class DAL_Micrupload
    Inherits MarshalByRefObject
    Private P_CnStr As String
    Private P_strType As String
    ''' <summary>
    ''' Set to -1 by a completed copy and kept at that value for later calls on the same instance.
    ''' </summary>
    Private p_Result As Integer
    Private dataread As SqlDataReader
    Private intResult As Integer
    Private StrRet(2) As String
    ''' <summary>
    ''' Returned by FnInsertData with only slot 0 filled; every call returns this same array.
    ''' </summary>
    Private StrLclRet(2) As String
    Private intRet As Integer
    Private DSObj As DataSet
    Private colParam As Collection
    Private colparamName As Collection
    Private cnSQL As New SqlConnection
    Private Coln() As Collection
    Private DS As New DataSet
    Private _ScrXmlSchema As String
    Private _ScrXmlCaption As String
    Private strerrmsg As String = "<ERRMSG></ERRMSG>"
    Private objBConfg As New CBS_Config
    Private objXMLMsg As New clsXMLMessage
    Private objTheDll As New StrManip
    Private objdb As New DataAccess
    Private objDATxn As New DAComCon
    Private objbr As New BRValidation.ClsBRValidation
    Private objBnkSysGen As New WELNONOGEN.clsWELNONOGEN
    Private ObjDb1 As New DAComCon
    Private strConn As String
    Private datast As DataSet
    Private objTxn As New DAComCon
    ''' <summary>
    ''' Reads the connection string and database type from CBS_Config, applies the type to a new
    ''' DataAccess, and returns Nothing.
    ''' </summary>
    Public Function FnInitComp()
        Try
            P_CnStr = objBConfg.GetCnStr
            P_strType = objBConfg.GetDBType
            objdb = New DataAccess
            objdb.propDBType = P_strType
        Catch ex As Exception
            Throw
        Finally
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Slot 0 of the result is "-1" when the copy completes and "0" for an empty filepath;
    ''' exceptions propagate to the caller after conn2 is closed.
    ''' </summary>
    Public Function FnInsertData(ByVal strXml As String, ByVal filepath As String, ByVal flag As String, ByVal CycleId As String, ByVal filename As String) As String()
        Dim conn2 As New OleDbConnection
        Try
            ' An empty path bypasses parsing and copying and yields "0".
            If filepath <> "" Then                  '''CHECK FILE PATH

                Dim Sqlquery As String
                Dim odbcommand As OleDbCommand
                ' Coln has to be filled here, because the four values read just below come from
                ' it.
                objXMLMsg.FuncGetXMLString(strXml, Coln, DS, strerrmsg, "")
                strXml = objXMLMsg.FuncSetXMLString(Coln, DS, strerrmsg)
                Dim UsrId As String
                Dim MnuId As String
                Dim Datetime As String
                Dim TxnId As String
                Dim busnsDt As String
                With objBnkSysGen
                    UsrId = .FnRtnEntColValue(Coln, "evUsrId")
                    MnuId = .FnRtnEntColValue(Coln, "evMnuId")
                    Datetime = .FnRtnEntColValue(Coln, "evDateTime")
                    busnsDt = .FnRtnEntColValue(Coln, "EVBUSNSDT")
                End With
                ' Simple concatenation: "U1", "M5" and "0930" give "U1M50930".
                TxnId = UsrId + MnuId + Datetime

                strConn = objBConfg.GetCnStr
                ' Receives TxnId and the configured connection string; the bulk copy opens its own
                ' connection from ObjDb1 instead.
                objDATxn.FuncCreateConnection(TxnId, strConn)

                Dim csb As New OleDbConnectionStringBuilder()
                ' "1" reads the file as Excel 8.0 through Jet; any other flag reads it as Excel
                ' 12.0 through ACE with HDR=Yes, so the first row gives the column names.
                If flag = "1" Then
                    csb.Provider = "Microsoft.Jet.OLEDB.4.0"
                    csb.DataSource = filepath
                    csb("Extended Properties") = "Excel 8.0;IMEX=2"
                Else
                    csb.Provider = "Microsoft.ACE.OLEDB.12.0"
                    csb.DataSource = filepath
                    csb("Extended Properties") = "Excel 12.0;HDR=Yes;IMEX=2"
                End If
                conn2 = New OleDbConnection(csb.ConnectionString)
                conn2.Open()
                ' The file name and business date are embedded as quoted literals with single
                ' quotes doubled, e.g. O'Neil.xls becomes 'O''Neil.xls'; the business date is
                ' exposed as ValueDt. A row is kept if any of MICR, BANKNAME, BRANCHADDRESS or
                ' LOCATION has a value.
                Sqlquery = "SELECT '" & Replace(filename, "'", "''") & "' As FileName ," & "'" & Replace(busnsDt, "'", "''") & "' as  ValueDt" _
                                & ", [MICR],[BANKNAME],[BRANCHADDRESS],[LOCATION] from [Sheet1$]  where [MICR] Is Not Null OR  [BANKNAME] Is Not Null" _
                                & " OR [BRANCHADDRESS] Is Not Null OR [LOCATION] Is Not Null"
                odbcommand = New OleDbCommand(Sqlquery, conn2)
                Using dr As DbDataReader = odbcommand.ExecuteReader()
                    Dim ConString As String = ObjDb1.FuncGetConnString()
                    Using bulkCopy As New SqlBulkCopy(ConString)
                        ' Each sheet column keeps its name in the table; the ValueDt alias goes
                        ' into Valuedt and FileName into FileName.
                        bulkCopy.ColumnMappings.Add("MICR", "MICR")
                        bulkCopy.ColumnMappings.Add("BANKNAME", "BANKNAME")
                        bulkCopy.ColumnMappings.Add("BRANCHADDRESS", "BRANCHADDRESS")
                        bulkCopy.ColumnMappings.Add("LOCATION", "LOCATION")
                        bulkCopy.ColumnMappings.Add("ValueDt", "Valuedt")
                        bulkCopy.ColumnMappings.Add("FileName", "FileName")
                        bulkCopy.DestinationTableName = "Lon_tmicrdata"
                        Try
                            'Write the data from the excel file to the SQL table.
                            bulkCopy.WriteToServer(dr)
                            ' Reached only when WriteToServer returned normally, so p_Result is
                            ' set only for a completed copy.
                            dr.Close()
                            p_Result = -1
                        Catch ex As Exception
                            Throw
                        End Try
                    End Using
                End Using

                ' After a completed copy p_Result is -1, so "-1" is returned in slot 0.
                If p_Result >= 1 Or p_Result = -1 Then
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
        Catch ex As Exception
            Throw
        Finally
            ' Runs on every path; conn2 begins unopened, so Close is harmless when the path was
            ' empty or Open failed.
            conn2.Close()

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
    Public Property ScrXmlCaption() As String
        Get
            Return _ScrXmlCaption
        End Get
        Set(ByVal Value As String)
            _ScrXmlCaption = Value
        End Set
    End Property
End Class
End Namespace
