' Imports an Excel sheet of bank entries into the SQL Server table Lon_tLSWant. FnInsertData reads
' the request XML for the user, menu and timestamp. It opens the workbook through the OLE DB
' provider picked by flag and selects seven spreadsheet columns. It adds creator, creation time,
' approval flags, operating branch and business date as literal columns, then bulk-copies the
' result. FnInitComp separately prepares DataAccess from configuration. Results live in instance
' fields shared by all calls on one instance.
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
''' Derives from MarshalByRefObject, so a remote caller reaches this instance by proxy and all its
''' calls share the fields below.
''' </summary>
Public Class DAL_LSWant
    Inherits MarshalByRefObject
    Private P_CnStr As String
    Private P_strType As String
    ''' <summary>
    ''' Becomes -1 after a completed bulk copy and is not cleared afterwards.
    ''' </summary>
    Private p_Result As Integer
    Private dataread As SqlDataReader
    Private intResult As Integer
    Private StrRet(2) As String
    ''' <summary>
    ''' Result array returned by FnInsertData; only slot 0 is set, and the same array object goes
    ''' back to every caller.
    ''' </summary>
    Private StrLclRet(2) As String
    Private intRet As Integer
    Private DSObj As DataSet
    Private colParam As Collection
    Private colparamName As Collection
    Private cnSQL As New SqlConnection
    ''' <summary>
    ''' Filled through the XML parser and then searched by key for the event values.
    ''' </summary>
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
    ''' Loads the connection string and database type from CBS_Config into a new DataAccess and
    ''' returns Nothing.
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
    ''' Slot 0 of the returned array is "-1" after the rows are copied and "0" when filepath is
    ''' empty; errors from any step are rethrown after conn2 is closed.
    ''' </summary>
    Public Function FnInsertData(ByVal strXml As String, ByVal filepath As String, ByVal flag As String, ByVal CycleId As String, ByVal valuedt As String, ByVal filename As String, ByVal OprBrID As String, ByVal BusnDt As String) As String()
        Dim conn2 As New OleDbConnection
        Try
            ' With no path nothing is parsed or written, and "0" is returned.
            If filepath <> "" Then                  '''CHECK FILE PATH

                Dim Sqlquery As String
                Dim odbcommand As OleDbCommand
                ' Coln must be filled here before FnRtnEntColValue can read the user, menu and
                ' timestamp below.
                objXMLMsg.FuncGetXMLString(strXml, Coln, DS, strerrmsg, "")
                strXml = objXMLMsg.FuncSetXMLString(Coln, DS, strerrmsg)
                Dim UsrId As String
                Dim MnuId As String
                Dim Datetime As String
                Dim TxnId As String
                With objBnkSysGen
                    UsrId = .FnRtnEntColValue(Coln, "evUsrId")
                    MnuId = .FnRtnEntColValue(Coln, "evMnuId")
                    Datetime = .FnRtnEntColValue(Coln, "evDateTime")
                End With
                ' Joins the three strings directly, e.g. "U1" + "M5" + "0930" gives "U1M50930".
                TxnId = UsrId + MnuId + Datetime

                strConn = objBConfg.GetCnStr
                ' Uses the composed TxnId with the configured connection string; the bulk copy
                ' does not go through objDATxn but opens its own connection from ObjDb1.
                objDATxn.FuncCreateConnection(TxnId, strConn)

                Dim csb As New OleDbConnectionStringBuilder()
                ' "1" opens the file as Excel 8.0 through Jet; every other value opens it as Excel
                ' 12.0 through ACE with HDR=Yes, so sheet headers become column names.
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
                ' Sheet headers such as [Branch ID] are selected as they appear, and the stamps
                ' are added as quoted literals with each single quote doubled, e.g. user O'Neil
                ' becomes 'O''Neil'. FileName takes filepath, the full path, rather than the
                ' filename argument. Approved and Rejected always start as 'N'. A row is kept when
                ' any of the seven sheet columns has a value, so fully blank rows are dropped.
                Sqlquery = "Select [Branch ID],[Transaction Date],[Value Date],[Cheque No],[Description(As Per Pass Sheet)],[Credit],[Bank account No]" _
                                & ",'" & Replace(filepath, "'", "''") & "' As FileName," _
                                & "'" & Replace(UsrId, "'", "''") & "' As CrtdBy," _
                                & "'" & Replace(Datetime, "'", "''") & "' As CrtdDt" & ",'N' As Approved,'N' As Rejected,'" _
                                & Replace(OprBrID, "'", "''") & "' As OprBrID,'" & Replace(BusnDt, "'", "''") & "' As BusnDt" _
                                & " from [Sheet1$] where  [Branch ID] Is Not Null OR" _
                                & "[Transaction Date] Is Not Null OR" _
                                & "[Value Date] Is Not Null OR" _
                                & "[Cheque No] Is Not Null OR" _
                                & "[Description(As Per Pass Sheet)] Is Not Null OR" _
                                & "[Credit] Is Not Null OR" _
                                & "[Bank account No] Is Not Null"

                odbcommand = New OleDbCommand(Sqlquery, conn2)
                Using dr As DbDataReader = odbcommand.ExecuteReader()
                    Dim ConString As String = ObjDb1.FuncGetConnString()
                    Using bulkCopy As New SqlBulkCopy(ConString)
                        ' Pairs the spreadsheet headers and the literal aliases with the table's
                        ' shorter column names, such as Credit into CrAmt and Bank account No into
                        ' AcctID.
                        bulkCopy.ColumnMappings.Add("[Branch ID]", "BrID")
                        bulkCopy.ColumnMappings.Add("[Transaction Date]", "TxnDt")
                        bulkCopy.ColumnMappings.Add("[Value Date]", "ValDt")
                        bulkCopy.ColumnMappings.Add("[Cheque No]", "ChqNo")
                        bulkCopy.ColumnMappings.Add("[Description(As Per Pass Sheet)]", "Narration")
                        bulkCopy.ColumnMappings.Add("[Credit]", "CrAmt")
                        bulkCopy.ColumnMappings.Add("[Bank account No]", "AcctID")
                        bulkCopy.ColumnMappings.Add("CrtdBy", "CrtdBy")
                        bulkCopy.ColumnMappings.Add("CrtdDt", "CrtdDt")
                        bulkCopy.ColumnMappings.Add("Approved", "Approved")
                        bulkCopy.ColumnMappings.Add("Rejected", "Rejected")
                        bulkCopy.ColumnMappings.Add("FileName", "FileName")
                        bulkCopy.ColumnMappings.Add("OprBrID", "OprBrID")
                        bulkCopy.ColumnMappings.Add("BusnDt", "BusnDt")

                        ' All fourteen mapped columns are written to this table; any table column
                        ' that is not mapped receives nothing from the sheet.
                        bulkCopy.DestinationTableName = "Lon_tLSWant"
                        'Write the data from the excel file to the SQL table.
                        Try
                            ' Reads the Excel reader to its end and writes every returned row in
                            ' this single call.
                            bulkCopy.WriteToServer(dr)
                            dr.Close()
                            p_Result = -1
                        Catch ex As Exception
                            Throw
                        End Try
                    End Using
                End Using

                ' After a completed copy p_Result is -1, so the result slot becomes "-1".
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
            ' Runs on every path; conn2 starts as a new unopened connection, so Close is harmless
            ' if the path was empty or Open threw.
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
