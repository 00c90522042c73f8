' Loads rows from an Excel workbook into the SQL Server table LON_tSweepINOUTData. FnInsertData
' first parses the incoming XML envelope to read the user, menu, time and business date, then
' creates a connection registered under a unique id built from them. It then opens the workbook
' through an OLE DB Excel provider chosen by flag and streams a SELECT over Sheet1 straight into
' SqlBulkCopy. The result comes back in slot 0 of StrLclRet: "-1" after a successful copy, "0"
' when no file path is given. FnInitComp separately loads the connection string and database type
' from configuration into the instance fields.
#Region "Imports"
Imports System
Imports System.Data
Imports System.Data.OleDb
Imports WELNONOFRW.FRW.TTDeveloper
Imports Microsoft.VisualBasic
Imports System.Data.SqlClient
Imports System.Runtime.InteropServices


#End Region
Namespace DAL_SysAdmin
    ''' <summary>
    ''' Because the class inherits MarshalByRefObject, callers in another application domain work
    ''' with a proxy to this instance rather than a copy of it.
    ''' </summary>
    Public Class DAL_TDSOthers
        Inherits MarshalByRefObject
        Private P_CnStr As String
        Private P_strType As String
        Private p_Result As Integer
        Private dataread As SqlDataReader
        Private intResult As Int32

        Private StrRet(2) As String
        Private StrLclRet(2) As String
        Private intRet As Integer
        Private DSObj As DataSet
        Private colParam As Collection
        Private colparamName As Collection
        Private cnSQL As New SqlClient.SqlConnection
        Private Coln() As Collection
        Private DS As New DataSet
        Private _ScrXmlSchema As String
        Private _ScrXmlCaption As String
        ''' <summary>
        ''' strerrmsg starts as an empty ERRMSG element and is handed to the XML parse and build
        ''' calls.
        ''' </summary>
        Dim strerrmsg As String = "<ERRMSG></ERRMSG>"
        Dim objBConfg As New WELNONOFRW.FRW.CBS_Config.CBS_Config
        Dim objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
        Dim objTheDll As New WELNONOFRW.FRW.TTDeveloper.StrManip
        Dim objdb As New TTDataAccess.FRW.TTDataAccess.DataAccess
        Dim objDATxn As New TTDataAccess.FRW.TTDataAccess.DAComCon

        Dim objbr As New WELNONO.BRValidation.ClsBRValidation
        Dim objBnkSysGen As New WELNONO.WELNONOGEN.clsWELNONOGEN
        Dim ObjDb1 As New TTDataAccess.FRW.TTDataAccess.DAComCon
        Private strConn As String
        Private datast As DataSet
        Dim objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon


        ''' <summary>
        ''' Reads the connection string and the database type from CBS_Config and gives objdb a new
        ''' DataAccess configured with that type. CInt throws when the configured type is not
        ''' numeric. FnInsertData reads its own connection string, so it does not depend on this
        ''' call being made first.
        ''' </summary>
        Public Function FnInitComp()
            ' initial component and config..
            Try
                P_CnStr = objBConfg.GetCnStr()
                P_strType = objBConfg.GetDBType()
                objdb = New TTDataAccess.FRW.TTDataAccess.DataAccess
                objdb.propDBType = CInt(P_strType)

            Catch ex As Exception
                Throw
            Finally
            End Try
        End Function

        ''' Method : FnInsertData 
        '''<summary>
        ''' The purpose of this function to insert details of data to existing  tables in SysAdmin
        '''</summary> 
        '''<param name="strXml">
        ''' strXml contains User ID and Unique ID in Entcol
        '''</param><remarks>
        ''' if any error in insertion for any reason then the error is rethrown to the caller.
        '''</remarks>     

        Public Function FnInsertData(ByVal strXml As String, ByVal filepath As String, ByVal flag As String, ByVal CycleId As String, ByVal filename As String) As String()
            ' The connection is created before the Try so that the Finally block can always close
            ' it, including on the empty-path branch where it is never opened.
            Dim objConnection As New OleDb.OleDbConnection
            Try
                ' An empty file path skips all parsing and loading and returns "0".
                If (filepath <> "") Then
                    ' The entity collections parsed into Coln are what the FnRtnEntColValue
                    ' lookups below read from.
                    objXMLMsg.FuncGetXMLString(strXml, Coln, DS, strerrmsg, "")
                    strXml = objXMLMsg.FuncSetXMLString(Coln, DS, strerrmsg)

                    Dim Userid As String
                    Dim strDateTime As String
                    Dim MnuId As String
                    Dim StrUnqID As String
                    Dim strBusnsDt As String
                    With objBnkSysGen
                        Userid = .FnRtnEntColValue(Coln, "evUsrId")
                        MnuId = .FnRtnEntColValue(Coln, "evMnuId")
                        strDateTime = .FnRtnEntColValue(Coln, "evDateTime")
                        strBusnsDt = .FnRtnEntColValue(Coln, "EVBUSNSDT")
                    End With
                    ' The unique id is a plain concatenation of the three values. For example,
                    ' user "U1", menu "M5" and time "093000" give "U1M5093000".
                    StrUnqID = Userid & MnuId & strDateTime

                    strConn = objBConfg.GetCnStr
                    ' Registers a connection under StrUnqID. The bulk copy below opens its own
                    ' connection from ObjDb1.FuncGetConnString().
                    objDATxn.FuncCreateConnection(StrUnqID, strConn)

                    ' A flag of "1" picks the Jet 4.0 provider with Excel 8.0 (.xls). Any other
                    ' value picks ACE 12.0 with Excel 12.0 and HDR=Yes. The Jet string gives no
                    ' HDR, so the first row is read as headers by that provider's default.
                    If flag = "1" Then
                        objConnection = New OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & filepath & ";Extended Properties=""Excel 8.0;IMEX=2""")
                    Else
                        objConnection = New OleDb.OleDbConnection("Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & filepath & ";Extended Properties=""Excel 12.0;HDR=Yes;IMEX=2""")
                    End If
                    objConnection.Open()

                    ' File name and business date are inlined as SQL literals, so each single
                    ' quote is doubled to keep the literal closed. The sheet must be named Sheet1
                    ' and have the six bracketed header names. Every row gets Status 'N'.
                    Dim myData As String = "SELECT '" + Replace(filename, "'", "''") + "' As FileName ,'" & Replace(strBusnsDt, "'", "''") & "' as BusnsDt,'" & Replace(strBusnsDt, "'", "''") & "' as  ValueDt,'N' as Status , [BranchName],[GLHeadId],[AccountNumber],[Debit],[Credit],[ChequeNo] from [Sheet1$]  where [BranchName] Is Not Null OR  [AccountNumber] Is Not Null OR [Debit] Is Not Null OR [GLHeadId] Is Not Null OR [Credit] Is Not Null"
                    Dim dbCommand As New OleDbCommand(myData, objConnection)

                    ' The Using blocks dispose the reader and the bulk copy even when
                    ' WriteToServer throws.
                    Using reader As Common.DbDataReader = dbCommand.ExecuteReader

                        Dim connectionString As String = ObjDb1.FuncGetConnString()


                        ' Open bulkcopy connection.
                        Using bulkCopy As SqlBulkCopy = New SqlBulkCopy(connectionString)
                            ' Add your column mappings here.
                            bulkCopy.ColumnMappings.Add("FileName", "FileName")
                            bulkCopy.ColumnMappings.Add("BusnsDt", "BusnsDt")
                            bulkCopy.ColumnMappings.Add("ValueDt", "ValueDt")
                            bulkCopy.ColumnMappings.Add("Status", "Status")
                            ' Explicit mappings copy only these ten columns, matched by name, and
                            ' several are renamed on the way: BranchName goes to Name, GLHeadId to
                            ' Branch, AccountNumber to AccountID, Debit to DrAmt and Credit to
                            ' CrAmt.
                            bulkCopy.ColumnMappings.Add("BranchName", "Name")
                            bulkCopy.ColumnMappings.Add("GLHeadId", "Branch")
                            bulkCopy.ColumnMappings.Add("AccountNumber", "AccountID")
                            bulkCopy.ColumnMappings.Add("Debit", "DrAmt")
                            bulkCopy.ColumnMappings.Add("Credit", "CrAmt")
                            bulkCopy.ColumnMappings.Add("ChequeNo", "ChequeNo")

                            bulkCopy.DestinationTableName = "LON_tSweepINOUTData"

                            ' Pass reader to bulkcopy's WriteToServer.
                            ' ... Exceptions can be thrown at this time.
                            Try
                                bulkCopy.WriteToServer(reader)
                                reader.Close()
                                ' p_Result is set to -1 only after WriteToServer returns, because
                                ' a failed write rethrows before reaching this line.
                                p_Result = -1
                            Catch ex As System.Exception
                                Throw

                            End Try
                        End Using
                    End Using



                    ' Any failure has already left the method by the time this test runs, so
                    ' p_Result is -1 here and slot 0 becomes "-1".
                    If p_Result >= 1 Or p_Result = -1 Then
                        StrLclRet(0) = "-1"
                    Else
                        StrLclRet(0) = "0"
                        intResult = 0
                    End If
                    ' Only slot 0 of StrLclRet is set here.
                    Return StrLclRet

                Else
                    StrLclRet(0) = "0"
                    Return StrLclRet


                End If
            Catch ex As Exception
                Throw

            Finally
                ' Closes the Excel connection on every path, whether the method returns or throws.
                objConnection.Close()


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

        Public Property ScrXmlCaption() As String
            Get
                Return _ScrXmlCaption
            End Get
            Set(ByVal value As String)
                _ScrXmlCaption = value
            End Set
        End Property

    End Class
End Namespace
