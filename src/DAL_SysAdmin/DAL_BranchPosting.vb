' Loads the rows of a spreadsheet's Sheet1 into LON_tEcsData with SqlBulkCopy. Every row is
' stamped with the file name, cycle id, value date and nine posting values (GL codes, branch,
' amount, business date, account and remarks). FnInsertData passes the request XML to the XML
' helper, builds a channel id from three values read from Coln and hands it to objDATxn with the
' configured connection string. It then opens the workbook through OLE DB and streams the reader
' into the bulk copy. Because the class derives from MarshalByRefObject, remote callers share one
' instance and its fields, including the returned array.
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Data.Common
Namespace DAL_SysAdmin
Public Class DAL_BranchPosting : Inherits MarshalByRefObject
    Private P_CnStr, P_strType As String
    Private p_Result As Integer
    Private dataread As SqlDataReader
    Private intResult As Integer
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
    ''' that type. FnInsertData reads none of these fields, so an upload does not depend on it.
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
    ''' Returns a three-element array of which only element 0 is set: "-1" after the bulk copy
    ''' completes; a failed copy throws. StrLclRet is a field, so every call on this instance
    ''' returns the same array. Each parameter after filename is written into every row as a
    ''' constant column.
    ''' </summary>
    Public Function FnInsertData(ByVal strXml As String, _
                 ByVal filepath As String, ByVal flag As String, _
                 ByVal CycleId As String, ByVal valuedt As String, _
                 ByVal filename As String, _
                 ByVal RODebitGL As String, _
           ByVal ROCreditGL As String, _
           ByVal BrID As String, _
           ByVal BrDebitGL As String, _
           ByVal BrCreditGL As String, _
           ByVal Amount As String, _
           ByVal busnsdt As String, _
           ByVal AcctID As String, _
           ByVal Remarks As String _
                 ) As String()
        ' Created unopened so the Finally block always has a connection to close, even when the
        ' path is empty or an early step throws.
        Dim Con As New OleDb.OleDbConnection
        Try

            ' An empty path returns "0" without parsing the XML or touching either data source.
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
                    ' The channel id is user id, menu id and date-time joined with no separator,
                    ' e.g. "U1" & "M5" & "T9" gives "U1M5T9".
                    Dim StrChnlId As String = strChlUsrId & strChlMnuID & strChldatetime
                    strConn = objBConfg.GetCnStr
                    objDATxn.FuncCreateConnection(StrChnlId, strConn)
                End With
                Dim csb As New OleDb.OleDbConnectionStringBuilder()
                ' flag "1" selects the Jet provider; any other value selects ACE with HDR=Yes. Jet
                ' treats the first row as headers by default, so in both cases row one must name
                ' the columns the query and mappings use.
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
                ' Every caller value is embedded as a quoted literal with each ' doubled, e.g.
                ' Remarks a'b becomes 'a''b'. valuedt supplies ValueDt, EcsRunDt and DueDt, and
                ' Micr and TPSLId are fixed at '1'. Status comes from the sheet, so Sheet1 needs a
                ' Status column besides the nine columns tested in the WHERE clause. A row is kept
                ' when any of those nine is non-empty.
                strexpnc = "SELECT *,'" & Replace(filename, "'", "''") & "' As FileName" & _
                            " ,'" & Replace(RODebitGL, "'", "''") & "'as RODebitGL," & _
                          "'" & Replace(ROCreditGL, "'", "''") & "'as ROCreditGL," & _
                          "'" & Replace(BrID, "'", "''") & "'as BrID," & _
                          "'" & Replace(BrDebitGL, "'", "''") & "'as BrDebitGL," & _
                          "'" & Replace(BrCreditGL, "'", "''") & "'as BrCreditGL," & _
                          "'" & Replace(Amount, "'", "''") & "'as Amount," & _
                          "'" & Replace(busnsdt, "'", "''") & "'as busnsdt," & _
                          "'" & Replace(AcctID, "'", "''") & "'as AcctID," & _
                          "'" & Replace(Remarks, "'", "''") & "'as Remarks," & _
                          "'" & Replace(CycleId, "'", "''") & "' as CycleId," & _
                          "'" & Replace(valuedt, "'", "''") & "' as ValueDt, " & _
                          "'" & Replace(valuedt, "'", "''") & "' as EcsRunDt," & _
                          "'" & Replace(valuedt, "'", "''") & "' as DueDt," & _
                          "'1' as Micr,'1' as TPSLId" & _
                          ",[Status]" & _
                          "  " & _
                            " FROM [Sheet1$]  where [RODebitGL] Is Not Null OR  [ROCreditGL] Is Not Null OR [BrID] Is Not Null OR [BrDebitGL] Is Not Null OR [BrCreditGL] Is Not Null OR  [Amount] Is Not Null OR [busnsdt] Is Not Null OR [AcctID] Is Not Null OR [Remarks] Is Not Null "
                cmd = New OleDb.OleDbCommand(strexpnc, Con)
                Using dr As DbDataReader = cmd.ExecuteReader

                    Dim strSConn As String
                    ' SqlBulkCopy is given the connection string from ObjDb1 and opens its own
                    ' connection with it, apart from the channel set up through objDATxn.
                    strSConn = ObjDb1.FuncGetConnString
                    Using sqlBC As New SqlBulkCopy(strSConn)
                        ' Only these mapped columns reach LON_tEcsData; other columns returned by
                        ' SELECT * are ignored. A source name absent from the reader makes
                        ' WriteToServer throw. Source CycleId maps to destination CycleID.
                        sqlBC.ColumnMappings.Add("RODebitGL", "RODebitGL")
                        sqlBC.ColumnMappings.Add("ROCreditGL", "ROCreditGL")
                        sqlBC.ColumnMappings.Add("BrID", "BrID")
                        sqlBC.ColumnMappings.Add("BrDebitGL", "BrDebitGL")
                        sqlBC.ColumnMappings.Add("BrCreditGL", "BrCreditGL")
                        sqlBC.ColumnMappings.Add("Amount", "Amount")
                        sqlBC.ColumnMappings.Add("busnsdt", "busnsdt")
                        sqlBC.ColumnMappings.Add("AcctID", "AcctID")
                        sqlBC.ColumnMappings.Add("Remarks", "Remarks")
                        sqlBC.ColumnMappings.Add("TPSLId", "TPSLId")
                        sqlBC.ColumnMappings.Add("EcsRunDt", "EcsRunDt")
                        sqlBC.ColumnMappings.Add("DueDt", "DueDt")
                        sqlBC.ColumnMappings.Add("Micr", "Micr")
                        sqlBC.ColumnMappings.Add("FileName", "FileName")
                        sqlBC.ColumnMappings.Add("CycleId", "CycleID")
                        sqlBC.ColumnMappings.Add("Status", "Status")
                        sqlBC.ColumnMappings.Add("ValueDt", "ValueDt")
                        sqlBC.DestinationTableName = "LON_tEcsData"
                        Try
                            sqlBC.WriteToServer(dr)
                            dr.Close()
                            ' Set only once WriteToServer has returned. On failure the exception
                            ' propagates, so the code below runs only after a completed copy.
                            p_Result = -1
                        Catch ex As Exception
                            Throw
                        End Try
                    End Using
                End Using
                ' After a completed copy p_Result is -1 here, so element 0 is "-1". The field
                ' keeps that value for later calls on the same instance.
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
    ''' ScrXmlSchema and ScrXmlCaption only store the value they are given; no other member of the
    ''' class reads them.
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
