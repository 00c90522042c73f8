' Loads rows from an Excel workbook's worksheet named Sheet1 into the SQL Server table
' lon_tCoroacctdata. FnInsertData reads the user, menu and time values from the caller's XML
' message and passes them, joined, to FuncCreateConnection. It then opens the workbook through OLE
' DB and runs a query that adds date, user, file and cycle columns as parameters. The query reader
' is streamed straight into SqlBulkCopy. FnInitComp sets P_CnStr, P_strType and objdb, which
' FnInsertData never reads, so the two calls need no particular order.
Namespace DAL_SysAdmin
''' <summary>
''' Because it inherits MarshalByRefObject, a caller in another application domain holds a proxy to
''' one instance, so fields such as StrLclRet and p_Result keep their values between calls on it.
''' </summary>
Public Class DAL_CoroacctUp
    Inherits MarshalByRefObject
    Dim P_CnStr As String
    Dim P_strType As String
    Dim p_Result As Integer
    Dim dataread As SqlClient.SqlDataReader
    Dim intResult As Integer
    Dim StrRet(2) As String
    ''' <summary>
    ''' Indexes 0 to 2; FnInsertData writes only index 0 and returns this field itself, so
    ''' successive calls hand back the same array.
    ''' </summary>
    Dim StrLclRet(2) As String
    Dim intRet As Integer
    Dim DSObj As DataSet
    Dim colParam As Collection
    Dim colparamName As Collection
    Dim cnSQL As New SqlClient.SqlConnection
    Dim Coln() As Collection
    Dim DS As New DataSet
    Private _ScrXmlSchema As String
    Private _ScrXmlCaption As String
    Private strerrmsg As String = "<ERRMSG></ERRMSG>"
    Dim objBConfg As New WELNONOFRW.FRW.CBS_Config.CBS_Config
    Dim objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim objTheDll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim objdb As New TTDataAccess.FRW.TTDataAccess.DataAccess
    Dim objDATxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
    Dim objbr As New WELNONO.BRValidation.ClsBRValidation
    Dim objBnkSysGen As New WELNONO.WELNONOGEN.clsWELNONOGEN
    Dim ObjDb1 As New TTDataAccess.FRW.TTDataAccess.DAComCon
    Dim strConn As String
    ''' <summary>
    ''' Reads the connection string and database type from objBConfg and gives a new objdb that
    ''' type. CInt throws on a non-numeric type and the Catch only rethrows it; with no As clause it
    ''' returns Nothing.
    ''' </summary>
    Public Function FnInitComp()
        Try
            P_CnStr = objBConfg.GetCnStr
            P_strType = objBConfg.GetDBType
            objdb = New TTDataAccess.FRW.TTDataAccess.DataAccess
            objdb.propDBType = CInt(P_strType)
        Catch Exp As Exception
            Throw
        Finally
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
    Dim datast As DataSet
    Dim objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
    ''' <summary>
    ''' Returns StrLclRet, whose element 0 is "-1" on success, and a failed copy throws; the other elements
    ''' are not set here. An empty or Nothing filepath returns "0" at once, because VB treats
    ''' Nothing as equal to "".
    ''' </summary>
    Public Function FnInsertData(ByVal strXml As String, ByVal filepath As String, ByVal flag As String, ByVal CycleId As String, ByVal valuedt As String, ByVal filename As String) As String()
        ' Created before the Try so the Finally can call Close on every path, including the
        ' empty-filepath return and a failed Open.
        Dim cn As New System.Data.OleDb.OleDbConnection
        Try
            If filepath <> "" Then
                ' FnRtnEntColValue below reads evUsrId, evMnuId and evDateTime from Coln once it
                ' has gone through these two XML calls.
                objXMLMsg.FuncGetXMLString(strXml, Coln, DS, strerrmsg, "")
                strXml = objXMLMsg.FuncSetXMLString(Coln, DS, strerrmsg)
                Dim User As String
                Dim MnuId As String
                Dim dt As String
                With objBnkSysGen
                    User = .FnRtnEntColValue(Coln, "evUsrId")
                    MnuId = .FnRtnEntColValue(Coln, "evMnuId")
                    dt = .FnRtnEntColValue(Coln, "evDateTime")
                End With
                Dim StrChnlId As String
                ' No separator is added: "U1" + "M5" + "T9" gives "U1M5T9".
                StrChnlId = User + MnuId + dt
                strConn = objBConfg.GetCnStr
                objDATxn.FuncCreateConnection(StrChnlId, strConn)
                ' Only "1" picks the Jet 4.0 provider for Excel 8.0 (.xls) files; any other value,
                ' Nothing included, picks ACE 12.0 for Excel 12.0 (.xlsx).
                If flag = "1" Then
                    cn = New System.Data.OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & filepath & ";Extended Properties=""Excel 8.0;IMEX=2""")
                Else
                    cn = New System.Data.OleDb.OleDbConnection("Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & filepath & ";Extended Properties=""Excel 12.0;HDR=Yes;IMEX=2""")
                End If

                cn.Open()
                ' OLE DB fills ? markers by position, so the AddWithValue calls must stay in this
                ' order whatever their names. Bracketed names must match the header text exactly,
                ' and a row is kept if any one of Brid, Acctid or Emi_Deduction_yes is filled.
                Dim strsql As String = "SELECT [Brid],[Acctid],[Emi_Deduction_yes],[Proof_Available(Yes Proof Available/Proof will be obtained)],? As CrtdDt ,? As CrtdBy ,? As filename ,? as Cycleid,? as AllowRundt, ? as Valuedt,? as Duedt  FROM [Sheet1$]  where [Brid] Is Not Null OR [Acctid] Is Not Null OR [Emi_Deduction_yes] Is Not Null"
                Dim cmd As New System.Data.OleDb.OleDbCommand(strsql, cn)
                ' CrtdDt, AllowRundt, Valuedt and Duedt all take valuedt; If(x, "") sends an empty
                ' string in place of Nothing.
                cmd.Parameters.AddWithValue("@CrtdDt", If(valuedt, ""))
                cmd.Parameters.AddWithValue("@CrtdBy", If(User, ""))
                cmd.Parameters.AddWithValue("@filename", If(filename, ""))
                cmd.Parameters.AddWithValue("@Cycleid", If(CycleId, ""))
                cmd.Parameters.AddWithValue("@AllowRundt", If(valuedt, ""))
                cmd.Parameters.AddWithValue("@Valuedt", If(valuedt, ""))
                cmd.Parameters.AddWithValue("@Duedt", If(valuedt, ""))
                Using dr As Common.DbDataReader = cmd.ExecuteReader()
                    ' The bulk copy goes through ObjDb1's connection string, not the strConn given
                    ' to FuncCreateConnection.
                    Dim strconnstring As String = ObjDb1.FuncGetConnString()
                    Using bulkcopy As New SqlClient.SqlBulkCopy(strconnstring)
                        ' Once mappings exist, SqlBulkCopy copies only mapped columns; two are
                        ' renamed here, Emi_Deduction_yes to Emi_Deduction_yesorno and the long
                        ' proof header to proofavailable.
                        bulkcopy.ColumnMappings.Add("Brid", "Brid")
                        bulkcopy.ColumnMappings.Add("Acctid", "Acctid")
                        bulkcopy.ColumnMappings.Add("Emi_Deduction_yes", "Emi_Deduction_yesorno")
                        bulkcopy.ColumnMappings.Add("Proof_Available(Yes Proof Available/Proof will be obtained)", "proofavailable")
                        bulkcopy.ColumnMappings.Add("CrtdDt", "CrtdDt")
                        bulkcopy.ColumnMappings.Add("CrtdBy", "CrtdBy")
                        bulkcopy.ColumnMappings.Add("filename", "filename")
                        bulkcopy.ColumnMappings.Add("Cycleid", "Cycleid")
                        bulkcopy.ColumnMappings.Add("AllowRundt", "AllowRundt")
                        bulkcopy.ColumnMappings.Add("Valuedt", "Valuedt")
                        bulkcopy.ColumnMappings.Add("Duedt", "Duedt")
                        bulkcopy.DestinationTableName = "lon_tCoroacctdata"
                        Try
                            bulkcopy.WriteToServer(dr)
                            dr.Close()
                            ' -1 is the success marker tested below. A failed write is rethrown to
                            ' the caller.
                            p_Result = -1
                        Catch ex As Exception
                            Throw
                        End Try


                    End Using
                End Using
                If p_Result >= 1 Or p_Result = -1 Then
                    StrLclRet(0) = "-1"
                    Return StrLclRet
                Else
                    StrLclRet(0) = "0"
                    intResult = 0
                    Return StrLclRet
                End If
            Else
                StrLclRet(0) = "0"
                Return StrLclRet
            End If
        Catch ex As Exception
            Throw
        Finally
            cn.Close()

        End Try

    End Function

End Class
End Namespace
