' Loads rows from a spreadsheet file into the LON_tSweepINOUTData table by bulk copy. FnInsertData
' passes the request XML to clsXMLMessage along with Coln and DS, reads the user, menu, time and
' business date values from Coln, and opens a transaction connection keyed on user, menu and time.
' It then reads Sheet1 over OLE DB and streams the rows to SQL Server with SqlBulkCopy. FnInitComp
' prepares objdb separately, and FnInsertData does not rely on it. Because the class derives from
' MarshalByRefObject, callers in another application domain reach it through a proxy.
Imports WELNONOFRW.FRW
Imports TTDataAccess.FRW
Imports System
Imports System.Data
Imports System.Data.SqlTypes
Imports System.Data.SqlClient
Imports System.Runtime.Remoting
Imports System.Net.Mail
Imports System.Data.OleDb
Imports System.Data.Sql


Namespace DAL_SysAdmin
    Public Class DAL_EduCess
        Inherits MarshalByRefObject

        Dim P_CnStr As String
        Dim P_strType As String
        Dim p_Result As Integer
        Dim dataread As SqlDataReader
        Dim intResult As Integer
        Dim StrRet(2) As String
        ''' <summary>
        ''' StrLclRet is the array FnInsertData returns; as a field, every call hands back the same
        ''' instance with only element 0 written.
        ''' </summary>
        Dim StrLclRet(2) As String
        Dim intRet As Integer
        Dim DSObj As DataSet
        Dim colParam As Collection
        Dim colparamName As Collection
        Dim cnSQL As New SqlConnection
        ''' <summary>
        ''' Coln and DS are passed to FuncGetXMLString and FuncSetXMLString, and Coln is then
        ''' searched for the event values.
        ''' </summary>
        Dim Coln() As Collection
        Dim DS As New DataSet
        Dim _ScrXmlSchema As String
        Dim _ScrXmlCaption As String
        ''' <summary>
        ''' Starts as an empty ERRMSG envelope handed to the XML message helpers.
        ''' </summary>
        Dim strerrmsg As String = "<ERRMSG></ERRMSG>"

        Dim objBConfg As New WELNONOFRW.FRW.CBS_Config.CBS_Config
        Dim objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
        Dim objTheDll As New WELNONOFRW.FRW.TTDeveloper.StrManip
        Dim objdb As New TTDataAccess.FRW.TTDataAccess.DataAccess
        Dim objDATxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
        Dim objbr As New BRValidation.ClsBRValidation
        Dim objBnkSysGen As New WELNONOGEN.clsWELNONOGEN

        Dim ObjDb1 As New TTDataAccess.FRW.TTDataAccess.DAComCon
        Dim strConn As String
        Dim datast As DataSet
        Dim objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon


        ''' <summary>
        ''' Reads the connection string and database type from configuration and builds a fresh
        ''' DataAccess set to that type; a non-numeric type makes CInt throw, and no value is
        ''' returned.
        ''' </summary>
        Public Function FnInitComp()


            Try
                P_CnStr = objBConfg.GetCnStr
                P_strType = objBConfg.GetDBType

                objdb = New TTDataAccess.FRW.TTDataAccess.DataAccess
                objdb.propDBType = CInt(P_strType)
            Catch ex As Exception
                Throw
            Finally

            End Try
        End Function

#Region "FnInsertDataFromExcelToGrd"


        ''' <summary>
        ''' Element 0 of the result is "-1" when the bulk copy finished; a failed copy throws. An empty
        ''' filepath returns "0" without reading the XML or touching either database.
        ''' </summary>
        Public Function FnInsertData(ByVal strXml As String, ByVal filepath As String, ByVal flag As String,
      ByVal CycleId As String, ByVal filename As String) As String()
            Dim MyConnection As OleDbConnection = New OleDbConnection
            Try


                Dim strSrcSql As String
                Dim MyCommand As OleDbCommand
                Dim UsrId As String
                Dim MnuId As String
                Dim DateTime As String
                Dim Busdate As String
                Dim dr As Common.DbDataReader
                Dim ConString As String

                If filepath <> "" Then

                    objXMLMsg.FuncGetXMLString(strXml, Coln, DS, strerrmsg, "")
                    strXml = objXMLMsg.FuncSetXMLString(Coln, DS, strerrmsg)

                    With objBnkSysGen
                        UsrId = .FnRtnEntColValue(Coln, "evUsrId")
                        MnuId = .FnRtnEntColValue(Coln, "evMnuId")
                        DateTime = .FnRtnEntColValue(Coln, "evDateTime")
                        Busdate = .FnRtnEntColValue(Coln, "EVBUSNSDT")

                    End With
                    Dim ID As String

                    ' The connection key is plain concatenation with no separator, e.g. U1, M2 and
                    ' T3 give U1M2T3.
                    ID = UsrId + MnuId + DateTime
                    strConn = objBConfg.GetCnStr
                    objDATxn.FuncCreateConnection(ID, strConn)


                    Dim csb As New OleDbConnectionStringBuilder()
                    ' Only the exact string "1" picks the first provider; any other flag,
                    ' including Nothing, takes the second, whose HDR=Yes makes the first sheet row
                    ' supply the column names the query selects.
                    If flag = "1" Then
                        csb.Provider = "Microsoft.Jet.OLEDB.4.0"
                        csb.DataSource = filepath
                        csb("Extended Properties") = "Excel 8.0;IMEX=2"
                    Else
                        csb.Provider = "Microsoft.ACE.OLEDB.12.0"
                        csb.DataSource = filepath
                        csb("Extended Properties") = "Excel 12.0;HDR=Yes;IMEX=2"
                    End If
                    MyConnection = New OleDbConnection(csb.ConnectionString)

                    MyConnection.Open()
                    ' The file name and business date are embedded as literals with single quotes
                    ' doubled, e.g. a'b.xls becomes 'a''b.xls', and the business date fills both
                    ' BusnsDt and ValueDt. Status is fixed at N, and a row is left out only when
                    ' all five listed sheet columns are null.
                    strSrcSql = "SELECT '" & Replace(filename, "'", "''") & "' As FileName ,'" & Replace(Busdate, "'", "''") & "' as BusnsDt,'" & Replace(Busdate, "'", "''") & "' as  ValueDt,'N' as Status , [BranchName],[GLHeadId],[AccountNumber],[Debit],[Credit],[ChequeNo] from [Sheet1$]  where [BranchName] Is Not Null OR  [AccountNumber] Is Not Null OR [Debit] Is Not Null OR [GLHeadId] Is Not Null OR [Credit] Is Not Null"

                    MyCommand = New OleDbCommand(strSrcSql, MyConnection)
                    dr = MyCommand.ExecuteReader

                    Using dr
                        ' SqlBulkCopy opens its own connection from the string ObjDb1 returns, so
                        ' the copy does not run on the connection created through objDATxn.
                        ConString = ObjDb1.FuncGetConnString()
                        Using sbc As SqlBulkCopy = New SqlBulkCopy(ConString)
                            sbc.ColumnMappings.Add("FileName", "FileName")
                            sbc.ColumnMappings.Add("BusnsDt", "BusnsDt")
                            sbc.ColumnMappings.Add("ValueDt", "ValueDt")
                            sbc.ColumnMappings.Add("Status", "Status")
                            ' Mappings are by name, so sheet columns BranchName, GLHeadId and
                            ' AccountNumber land in Name, Branch and AccountID; a mapped name that
                            ' is absent from the reader or the table makes WriteToServer throw.
                            sbc.ColumnMappings.Add("BranchName", "Name")
                            sbc.ColumnMappings.Add("GLHeadId", "Branch")
                            sbc.ColumnMappings.Add("AccountNumber", "AccountID")
                            sbc.ColumnMappings.Add("Debit", "DrAmt")
                            sbc.ColumnMappings.Add("Credit", "CrAmt")
                            sbc.ColumnMappings.Add("ChequeNo", "ChequeNo")

                            sbc.DestinationTableName = "LON_tSweepINOUTData"
                            ' If the copy fails, the error is rethrown to the caller and p_Result
                            ' is not set in this call.
                            Try
                                sbc.WriteToServer(dr)
                                dr.Close()
                                p_Result = -1
                            Catch ex As Exception
                                Throw
                            End Try
                        End Using
                    End Using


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
                ' Runs on every exit, including the empty-path branch, where MyConnection is still
                ' the unopened instance created at the top, and closing it then has no effect.
                MyConnection.Close()

            End Try
        End Function

#End Region


        ''' <summary>
        ''' ScrXmlSchema and ScrXmlCaption only hold strings; nothing in this class reads them.
        ''' </summary>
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
