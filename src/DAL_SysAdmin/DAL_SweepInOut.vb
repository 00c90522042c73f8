' Loads rows from the worksheet named Sheet1 of an uploaded spreadsheet into the SQL Server table
' LON_tSweepINOUTData. FnInsertData reads the user, menu, timestamp and business date from an XML
' request and opens the workbook through an OLE DB provider chosen by flag. It then selects the
' non-blank rows, adding the file name, the business date (twice) and a status of 'N' as constant
' columns, and passes that reader straight to SqlBulkCopy. The parsed request, the result array
' and the success marker are fields, so one instance carries them from call to call.
Imports System.Data.SqlClient
Imports TTDataAccess.FRW.TTDataAccess
Imports System.Data.OleDb
Namespace DAL_SysAdmin
    ''' <summary>
    ''' Deriving from MarshalByRefObject lets a caller in another application domain hold a proxy to
    ''' an instance rather than a copy.
    ''' </summary>
    Public Class DAL_SweepInOut
        Inherits System.MarshalByRefObject
        Private P_CnStr As String
        Private P_strType As String
        Private p_Result As Integer
        Dim dataread As SqlDataReader
        Private intResult As Integer
        Dim StrRet(2) As String
        ''' <summary>
        ''' Shared result buffer: each call writes element 0 and returns this same array instance,
        ''' so an array kept from an earlier call changes when the next call runs on the same
        ''' object.
        ''' </summary>
        Dim StrLclRet(2) As String
        Dim intRet As Integer
        Dim DSObj As DataSet
        Private colParam As Collection
        Private colparamName As Collection
        Private cnSQL As New SqlConnection
        ''' <summary>
        ''' Coln and DS are passed to the XML message parser, and Coln is then searched by entry
        ''' name for request values; as fields they persist between calls.
        ''' </summary>
        Private Coln() As Collection
        Private DS As New DataSet
        Private _ScrXmlSchema As String
        Private _ScrXmlCaption As String
        ''' <summary>
        ''' Starting error-message buffer handed to both XML message calls.
        ''' </summary>
        Private strerrmsg As String = "<ERRMSG></ERRMSG>"
        dim objBConfg as new WELNONOFRW.FRW.CBS_Config.CBS_Config
        dim objXMLMsg as new WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
        dim objTheDll as new WELNONOFRW.FRW.TTDeveloper.StrManip

        Dim objdb As New DataAccess
        Dim objDATxn As New DAComCon
        Dim objbr As New WELNONO.BRValidation.ClsBRValidation
        Dim objBnkSysGen As New WELNONO.WELNONOGEN.clsWELNONOGEN
        Dim ObjDb1 As New TTDataAccess.FRW.TTDataAccess.DAComCon
        Dim strConn As String
        Dim datast As DataSet
        Dim objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
        ''' <summary>
        ''' Reads the connection string and database type from configuration and replaces the
        ''' field-initialized DataAccess object with a new one set to that type; any failure is
        ''' rethrown unchanged.
        ''' </summary>
        Public Function FnInitComp()
            Try

                P_CnStr = objBConfg.GetCnStr
                P_strType = objBConfg.GetDBType

                objdb = New TTDataAccess.FRW.TTDataAccess.DataAccess
                objdb.propDBType = P_strType

            Catch ex As Exception
                Throw
            Finally
            End Try
        End Function
        ''' <summary>
        ''' Returns a three-element array in which only element 0 is set: "-1" for success; a
        ''' failed copy throws. An empty filepath returns "0" without reading the request or the file.
        ''' </summary>
        Public Function FnInsertData(ByVal strXml As String, ByVal filepath As String, ByVal flag As String, ByVal CycleId As String, ByVal filename As String) As String()
            ' Created empty up front so the Finally block can always call Close, even when
            ' filepath is empty or a failure comes before the workbook connection is built;
            ' closing a connection that was never opened does not throw.
            Dim Con As OleDbConnection = New OleDbConnection()
            Try



                Dim cmd As OleDbCommand
                If filepath <> "" Then
                    Dim USRID, MNUID, DTID, BSDT, KEY As String

                    ' The request is parsed into Coln and DS and then rebuilt into strXml.
                    objXMLMsg.FuncGetXMLString(strXml, Coln, DS, strerrmsg, "")
                    strXml = objXMLMsg.FuncSetXMLString(Coln, DS, strerrmsg)
                    With objBnkSysGen
                        ' Each value is looked up in the parsed request by entry name; the
                        ' business date read here feeds both date columns of the query.
                        USRID = .FnRtnEntColValue(Coln, "evUsrId")
                        MNUID = .FnRtnEntColValue(Coln, "evMnuId")
                        DTID = .FnRtnEntColValue(Coln, "evDateTime")
                        BSDT = .FnRtnEntColValue(Coln, "EVBUSNSDT")


                    End With
                    ' Plain concatenation with no separator, e.g. user "U1", menu "M5" and time
                    ' "T9" give "U1M5T9", which keys the connection created next.
                    KEY = USRID & MNUID & DTID
                    strConn = objBConfg.GetCnStr
                    objDATxn.FuncCreateConnection(KEY, strConn)
                    ' A flag of "1" selects the Jet provider with the Excel 8.0 format; any other
                    ' value, empty included, selects the ACE provider with Excel 12.0 and HDR=Yes,
                    ' so the first sheet row supplies the column names the SELECT uses.
                    If flag = "1" Then
                        Con = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & filepath & ";Extended Properties=""Excel 8.0;IMEX=2""")
                    Else
                        Con = New OleDbConnection("Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & filepath & ";Extended Properties=""Excel 12.0;HDR=Yes;IMEX=2""")
                    End If

                    Con.Open()

                    ' Quotes in the file name and the business date are doubled so each literal
                    ' stays intact, e.g. a'b.xls becomes 'a''b.xls'. A row is kept when any of
                    ' five columns is non-null, so fully blank rows are dropped, and so is a row
                    ' holding only ChequeNo.
                    Dim str As String = "SELECT '" & Replace(filename, "'", "''") & "' As FileName ,'" & Replace(BSDT, "'", "''") & "' as BusnsDt,'" & Replace(BSDT, "'", "''") & "' as  ValueDt,'N' as Status , [BranchName],[GLHeadId],[AccountNumber],[Debit],[Credit],[ChequeNo] from [Sheet1$]  where [BranchName] Is Not Null OR  [AccountNumber] Is Not Null OR [Debit] Is Not Null OR [GLHeadId] Is Not Null OR [Credit] Is Not Null"
                    cmd = New OleDbCommand(str, Con)
                    Using dr As System.Data.Common.DbDataReader = cmd.ExecuteReader()


                        ' The bulk copy connects with the string from ObjDb1, not with strConn.
                        Dim conString As String = ObjDb1.FuncGetConnString()

                        Using bulkCopy As SqlBulkCopy = New SqlBulkCopy(conString)

                            ' Mappings pair a source column name with a destination column name;
                            ' source columns without a mapping are not copied.
                            bulkCopy.ColumnMappings.Add("FileName", "FileName")
                            bulkCopy.ColumnMappings.Add("BusnsDt", "BusnsDt")
                            bulkCopy.ColumnMappings.Add("ValueDt", "ValueDt")
                            bulkCopy.ColumnMappings.Add("Status", "Status")
                            ' Here the names differ: BranchName lands in Name and GLHeadId in
                            ' Branch.
                            bulkCopy.ColumnMappings.Add("BranchName", "Name")
                            bulkCopy.ColumnMappings.Add("GLHeadId", "Branch")
                            bulkCopy.ColumnMappings.Add("AccountNumber", "AccountID")
                            bulkCopy.ColumnMappings.Add("Debit", "DrAmt")
                            bulkCopy.ColumnMappings.Add("Credit", "CrAmt")
                            bulkCopy.ColumnMappings.Add("ChequeNo", "ChequeNo")

                            bulkCopy.DestinationTableName = "LON_tSweepINOUTData"
                            ' A bulk copy failure is rethrown here and again by the outer Catch.
                            Try

                                ' WriteToServer reads the reader to its end before it is closed
                                ' and success is recorded.
                                bulkCopy.WriteToServer(dr)
                                dr.Close()
                                p_Result = -1
                            Catch ex As Exception
                                Throw
                            End Try
                        End Using
                    End Using


                    ' After a successful copy p_Result is -1, so element 0 becomes "-1".
                    If p_Result >= 1 Or p_Result = -1 Then

                        StrLclRet(0) = "-1"

                    Else
                        StrLclRet(0) = "0"
                        intResult = 0


                    End If


                    Return StrLclRet
                Else
                    ' An empty filepath skips parsing, the connection key and the workbook
                    ' entirely.
                    StrLclRet(0) = "0"
                    Return StrLclRet
                End If
            Catch
                Throw
            Finally
                ' Runs on every exit, including the early return for an empty filepath and any
                ' rethrown failure.
                Con.Close()
            End Try

        End Function
        ''' <summary>
        ''' Stored and returned as given, with no checks.
        ''' </summary>
        Public Property ScrXmlSchema() As String
            Set(ByVal Value As String)

                _ScrXmlSchema = Value

            End Set
            Get

                Return _ScrXmlSchema

            End Get
        End Property
        Public Property ScrXmlCaption() As String
            Set(ByVal Value As String)

                _ScrXmlCaption = Value

            End Set
            Get

                Return _ScrXmlCaption

            End Get
        End Property
    End Class
End Namespace
