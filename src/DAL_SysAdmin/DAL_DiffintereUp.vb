' Copies rows from the worksheet named Sheet1 of an uploaded Excel file into
' lon_tdiffinterestdata. FnInsertData takes user, menu and time values from the XML message and
' passes their concatenation to FuncCreateConnection. It then opens the workbook with an OLE DB
' provider chosen by flag and pipes the query reader directly into SqlBulkCopy, so rows are never
' held in a DataSet. The filename, cycle and date columns do not come from the sheet; the query
' adds them as parameters. FnInsertData uses none of the fields FnInitComp sets.
Namespace DAL_SysAdmin
''' <summary>
''' As a MarshalByRefObject it is reached by reference across application domains, so one instance's
''' fields persist from call to call.
''' </summary>
Public Class DAL_DiffintereUp
    Inherits MarshalByRefObject
    Dim P_CnStr As String
    Dim P_strType As String
    Dim p_Result As Integer
    Dim dataread As SqlClient.SqlDataReader
    Dim intResult As Integer
    Dim StrRet(2) As String
    ''' <summary>
    ''' Three slots; only slot 0 is ever written, and the field itself is what FnInsertData returns.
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
    ''' Fills P_CnStr, P_strType and objdb from objBConfg; a non-numeric type makes CInt throw, and
    ''' the exception is rethrown.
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
    ''' Element 0 of the returned array is "-1" on success, and a failed copy throws. An empty or Nothing
    ''' filepath returns "0" without opening the workbook.
    ''' </summary>
    Public Function FnInsertData(ByVal strXml As String, ByVal filepath As String, ByVal flag As String, ByVal CycleId As String, ByVal valuedt As String, ByVal filename As String) As String()
        ' Declared outside the Try so the Finally can close it whether or not the workbook was
        ' ever opened.
        Dim cn As New System.Data.OleDb.OleDbConnection
        Try
            If filepath <> "" Then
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
                ' The three values are joined with nothing between them, e.g. "U1", "M5" and "T9"
                ' give "U1M5T9".
                StrChnlId = User + MnuId + dt
                strConn = objBConfg.GetCnStr
                objDATxn.FuncCreateConnection(StrChnlId, strConn)
                ' "1" chooses Jet 4.0 with Excel 8.0 (.xls); anything else, including Nothing,
                ' chooses ACE 12.0 with Excel 12.0 (.xlsx) and HDR=Yes.
                If flag = "1" Then
                    cn = New System.Data.OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & filepath & ";Extended Properties=""Excel 8.0;IMEX=2""")
                Else
                    cn = New System.Data.OleDb.OleDbConnection("Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & filepath & ";Extended Properties=""Excel 12.0;HDR=Yes;IMEX=2""")
                End If

                cn.Open()
                ' The five ? markers take the AddWithValue values in the order they are added. A
                ' row is kept only if Brid, Prdid or Acctid is filled, so a row holding just
                ' Amount or Txntype is dropped.
                Dim strsql As String = "SELECT Brid,Prdid,Acctid,Amount,Txntype,? As Filename ,? as Cycleid,? as AllowRundt, ? as Valuedt,? as Duedt  FROM [Sheet1$]  where [Brid] Is Not Null OR  [Prdid] Is Not Null OR [Acctid] Is Not Null"
                Dim cmd As New System.Data.OleDb.OleDbCommand(strsql, cn)
                cmd.Parameters.AddWithValue("@Filename", If(filename, ""))
                cmd.Parameters.AddWithValue("@Cycleid", If(CycleId, ""))
                ' AllowRundt, Valuedt and Duedt all receive the same valuedt; Nothing arguments
                ' become empty strings.
                cmd.Parameters.AddWithValue("@AllowRundt", If(valuedt, ""))
                cmd.Parameters.AddWithValue("@Valuedt", If(valuedt, ""))
                cmd.Parameters.AddWithValue("@Duedt", If(valuedt, ""))
                Using dr As Common.DbDataReader = cmd.ExecuteReader()
                    ' The target database comes from ObjDb1, separate from the strConn handed to
                    ' FuncCreateConnection.
                    Dim strconnstring As String = ObjDb1.FuncGetConnString()
                    Using bulkcopy As New SqlClient.SqlBulkCopy(strconnstring)
                        ' Every mapping keeps its name, so renaming a column means changing the
                        ' SELECT, these mappings and the table together.
                        bulkcopy.ColumnMappings.Add("Brid", "Brid")
                        bulkcopy.ColumnMappings.Add("Prdid", "Prdid")
                        bulkcopy.ColumnMappings.Add("Acctid", "Acctid")
                        bulkcopy.ColumnMappings.Add("Amount", "Amount")
                        bulkcopy.ColumnMappings.Add("Txntype", "Txntype")
                        bulkcopy.ColumnMappings.Add("Filename", "Filename")
                        bulkcopy.ColumnMappings.Add("Cycleid", "Cycleid")
                        bulkcopy.ColumnMappings.Add("AllowRundt", "AllowRundt")
                        bulkcopy.ColumnMappings.Add("Valuedt", "Valuedt")
                        bulkcopy.ColumnMappings.Add("Duedt", "Duedt")
                        bulkcopy.DestinationTableName = "lon_tdiffinterestdata"

                        Try
                            bulkcopy.WriteToServer(dr)
                            dr.Close()
                            ' Only a completed write sets the -1 success marker; a failure is
                            ' rethrown to the caller.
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
