' Loads the rows of a spreadsheet's Sheet1 into LON_tBRSData with SqlBulkCopy, stamping each row
' with the upload's file name, cycle id and value date. FnInsertData passes the request XML to the
' XML helper, builds a channel id from three values read from Coln and hands it to objDATxn with
' the configured connection string. It then opens the workbook through OLE DB and streams the
' reader straight into the bulk copy. The class derives from MarshalByRefObject, so remote callers
' share one instance and its fields across calls.
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Data.Common
Namespace DAL_SysAdmin
Public Class DAL_BRSUpload : Inherits MarshalByRefObject
    Private P_CnStr, P_strType As String
    Private p_Result As Integer
    Private dataread As SqlDataReader
    Private intResult As Integer
    ''' <summary>
    ''' StrLclRet is the array FnInsertData returns, and it lives on the instance, so a result held
    ''' by a caller changes when the next call writes element 0.
    ''' </summary>
    Private StrRet(2) As String, StrLclRet(2) As String, intRet As Integer
    Private DSObj As System.Data.DataSet
    Private colParam As Collection
    Private colparamName As Collection
    Private cnSQL As New SqlConnection
    Private Coln() As Collection
    Private DS As New DataSet
    Private _ScrXmlSchema As String
    Private _ScrXmlCaption As String
    Private strerrmsg As String = "<ERRMSG></ERRMSG>"
    Private objBConfg As New WELNONOFRW.FRW.CBS_Config.CBS_Config
    Private objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Private objTheDll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Private objdb As New TTDataAccess.FRW.TTDataAccess.DataAccess
    Private objDATxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
    Private objbr As New WELNONO.BRValidation.ClsBRValidation
    Private objBnkSysGen As New WELNONO.WELNONOGEN.clsWELNONOGEN
    Private ObjDb1 As New TTDataAccess.FRW.TTDataAccess.DAComCon
    Private strConn As String
    Private datast As DataSet
    Private objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon

    ''' <summary>
    ''' Reads the connection string and database type from configuration and rebuilds objdb with
    ''' that type. FnInsertData reads none of these fields, so an upload does not need this called
    ''' first.
    ''' </summary>
    Public Function FnInitComp()
        Try
            P_CnStr = objBConfg.GetCnStr
            P_strType = objBConfg.GetDBType
            objdb = New TTDataAccess.FRW.TTDataAccess.DataAccess
            objdb.propDBType = P_strType
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Returns a three-element array with only element 0 set: "-1" after the bulk copy completes;
    ''' a failed copy throws. The array is a field shared by all calls on this instance.
    ''' </summary>
    Public Function FnInsertData(ByVal strXml As String, _
                 ByVal filepath As String, ByVal flag As String, _
                 ByVal CycleId As String, ByVal valuedt As String, _
                 ByVal filename As String) As String()
        ' Con starts as an unopened connection so the Finally block can close it even when the
        ' method leaves before the workbook is opened.
        Dim Con As New OleDb.OleDbConnection
        Try

            ' An empty path returns "0" before any XML is parsed or any connection is made.
            If filepath <> "" Then

                Dim strexpnc As String
                Dim cmd As OleDb.OleDbCommand
                objXMLMsg.FuncGetXMLString(strXml, Coln, DS, strerrmsg, "")
                strXml = objXMLMsg.FuncSetXMLString(Coln, DS, strerrmsg)
                With objBnkSysGen
                    Dim strChlUsrId As String
                    Dim strChlMnuID As String
                    Dim strChldatetime As String
                    strChlUsrId = .FnRtnEntColValue(Coln, "evUsrId")
                    strChlMnuID = .FnRtnEntColValue(Coln, "evMnuId")
                    strChldatetime = .FnRtnEntColValue(Coln, "evDateTime")
                    ' The three values are joined with no separator, e.g. "U1", "M5" and "T9" give
                    ' "U1M5T9".
                    Dim StrChnlId As String = strChlUsrId & strChlMnuID & strChldatetime
                    strConn = objBConfg.GetCnStr
                    objDATxn.FuncCreateConnection(StrChnlId, strConn)
                End With
                Dim csb As New OleDb.OleDbConnectionStringBuilder()
                ' flag "1" selects the Jet provider; any other value, including Nothing, selects
                ' ACE with HDR=Yes. Jet also reads the first row as headers by default, so either
                ' way row one must hold the column names used below.
                If flag = "1" Then
                    csb.Provider = "Microsoft.Jet.OLEDB.4.0"
                    csb.DataSource = filepath
                    csb("Extended Properties") = "Excel 8.0;IMEX=2"
                Else
                    csb.Provider = "Microsoft.ACE.OLEDB.12.0"
                    csb.DataSource = filepath
                    csb("Extended Properties") = "Excel 12.0;HDR=Yes;IMEX=2"

                End If
                Con = New OleDb.OleDbConnection(csb.ConnectionString)
                Con.Open()
                ' Each caller value becomes a quoted literal with every ' doubled, so a'b.xls
                ' becomes 'a''b.xls'. valuedt fills ValueDt, BRSRunDt and DueDt alike. Rows with
                ' CREDIT, DEBIT, COD_ACCT_NO and REF_CHQ_NO all empty, such as blank trailing
                ' rows, are dropped. The sheet must be named Sheet1.
                strexpnc = "SELECT *,'" & Replace(filename, "'", "''") & "' As FileName" & _
                            " ,'" & Replace(CycleId, "'", "''") & "' as CycleId," & _
                          "'" & Replace(valuedt, "'", "''") & "' as ValueDt, " & _
                          "'" & Replace(valuedt, "'", "''") & "' as BRSRunDt," & _
                          "'" & Replace(valuedt, "'", "''") & "' as DueDt," & _
                          "'1' as Micr,'1' as TPSLId" & _
                          ",'1' as [Status]" & _
                          "  " & _
                            " FROM [Sheet1$]  where [CREDIT] Is Not Null OR [DEBIT] Is Not Null OR [COD_ACCT_NO] Is Not Null OR [REF_CHQ_NO] Is Not Null"
                cmd = New OleDb.OleDbCommand(strexpnc, Con)
                Using dr As DbDataReader = cmd.ExecuteReader

                    Dim strSConn As String
                    ' The bulk copy gets its connection string from ObjDb1, not objDATxn. Built
                    ' from a string, SqlBulkCopy opens and closes its own connection.
                    strSConn = ObjDb1.FuncGetConnString
                    Using sqlBC As New SqlBulkCopy(strSConn)
                        ' With explicit mappings, only these source columns are copied and the
                        ' other columns from SELECT * are skipped. A mapped name missing from the
                        ' reader makes WriteToServer throw. Source CycleId goes to destination
                        ' CycleID.
                        sqlBC.ColumnMappings.Add("DAT_POST", "DAT_POST")
                        sqlBC.ColumnMappings.Add("DAT_VALUE", "DAT_VALUE")
                        sqlBC.ColumnMappings.Add("COD_CC_BRN_TXN", "COD_CC_BRN_TXN")
                        sqlBC.ColumnMappings.Add("REF_CHQ_NO", "REF_CHQ_NO")
                        sqlBC.ColumnMappings.Add("COD_ACCT_NO", "COD_ACCT_NO")
                        sqlBC.ColumnMappings.Add("DAT_TXN", "DAT_TXN")
                        sqlBC.ColumnMappings.Add("DEBIT", "DEBIT")
                        sqlBC.ColumnMappings.Add("CREDIT", "CREDIT")
                        sqlBC.ColumnMappings.Add("TXT_TXN_DESC", "TXT_TXN_DESC")
                        sqlBC.ColumnMappings.Add("ClosingBalance", "ClosingBalance")
                        sqlBC.ColumnMappings.Add("EFFECTS_CLEARED", "EFFECTS_CLEARED")
                        sqlBC.ColumnMappings.Add("DAT_CLR_EFFECT", "DAT_CLR_EFFECT")
                        sqlBC.ColumnMappings.Add("TPSLId", "TPSLId")
                        sqlBC.ColumnMappings.Add("BRSRunDt", "BRSRunDt")
                        sqlBC.ColumnMappings.Add("DueDt", "DueDt")
                        sqlBC.ColumnMappings.Add("Micr", "Micr")
                        sqlBC.ColumnMappings.Add("FileName", "FileName")
                        sqlBC.ColumnMappings.Add("CycleId", "CycleID")
                        sqlBC.ColumnMappings.Add("Status", "Status")
                        sqlBC.ColumnMappings.Add("ValueDt", "ValueDt")
                        sqlBC.DestinationTableName = "LON_tBRSData"
                        Try
                            sqlBC.WriteToServer(dr)
                            dr.Close()
                            ' Set only after WriteToServer returns. A failed copy rethrows,
                            ' skipping this line and the check below.
                            p_Result = -1
                        Catch ex As Exception
                            Throw
                        End Try
                    End Using
                End Using
                ' Reached only after a successful copy, when p_Result is -1, so element 0 becomes
                ' "-1".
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
        Catch
            Throw
        Finally
            Con.Close()
        End Try
    End Function
    ''' <summary>
    ''' ScrXmlSchema and ScrXmlCaption only store and return a value; nothing else in the class
    ''' reads them.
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
