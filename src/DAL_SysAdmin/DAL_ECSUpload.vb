' Imports rows from the Excel worksheet named Sheet1 into LON_tEcsData. FnInsertData reads user,
' menu and time values from the XML message and passes them, joined, to FuncCreateConnection. It
' then opens the workbook through an OLE DB provider picked by flag and selects every sheet column
' plus parameter and constant columns. The reader is streamed into SqlBulkCopy, whose mappings
' decide which columns reach the table. FnInitComp sets fields that FnInsertData does not read.
Namespace DAL_SysAdmin
''' <summary>
''' Deriving from MarshalByRefObject lets callers in another application domain use one instance by
''' reference, keeping its fields between calls.
''' </summary>
Public Class DAL_ECSUpload
    Inherits MarshalByRefObject
    Dim P_CnStr As String
    Dim P_strType As String
    Dim p_Result As Integer
    Dim dataread As SqlClient.SqlDataReader
    Dim intResult As Integer
    Dim StrRet(2) As String
    ''' <summary>
    ''' Indexes 0 to 2; only index 0 is set, and this same array is returned by FnInsertData.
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
    ''' Takes the connection string and database type from objBConfg and sets the type on a new
    ''' objdb; CInt throws on a non-numeric type and the Catch rethrows it.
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
    ''' filepath returns "0" at once.
    ''' </summary>
    Public Function FnInsertData(ByVal strXml As String, ByVal filepath As String, ByVal flag As String, ByVal CycleId As String, ByVal valuedt As String, ByVal filename As String) As String()
        ' Built before the Try so the Finally has a connection to close even when filepath is
        ' empty or Open throws.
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
                ' Joined without separators: "U1", "M5" and "T9" become "U1M5T9".
                StrChnlId = User + MnuId + dt
                strConn = objBConfg.GetCnStr
                objDATxn.FuncCreateConnection(StrChnlId, strConn)
                ' "1" uses Jet 4.0 for Excel 8.0 (.xls) files; any other flag, Nothing included,
                ' uses ACE 12.0 for Excel 12.0 (.xlsx).
                If flag = "1" Then
                    cn = New System.Data.OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & filepath & ";Extended Properties=""Excel 8.0;IMEX=2""")
                Else
                    cn = New System.Data.OleDb.OleDbConnection("Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & filepath & ";Extended Properties=""Excel 12.0;HDR=Yes;IMEX=2""")
                End If

                cn.Open()
                ' SELECT * keeps every sheet column, and Micr and TPSLId are the literal '1' on
                ' each row. A row is kept if any one of Amount, Consumercode, Branch, CustomerName
                ' or Status is filled. The five ? markers are filled by position from the
                ' AddWithValue calls below.
                Dim strsql As String = "SELECT *,? As FileName ,? as CycleId,? as ValueDt, ? as EcsRunDt,? as DueDt,'1' as Micr,'1' as TPSLId,[Status]   FROM [Sheet1$]  where [Amount] Is Not Null OR  [Consumercode] Is Not Null OR [Branch] Is Not Null OR [CustomerName] Is Not Null or [Status] Is Not Null"
                Dim cmd As New System.Data.OleDb.OleDbCommand(strsql, cn)
                cmd.Parameters.AddWithValue("@FileName", If(filename, ""))
                cmd.Parameters.AddWithValue("@CycleId", If(CycleId, ""))
                ' ValueDt, EcsRunDt and DueDt all take valuedt; If(x, "") replaces Nothing with an
                ' empty string.
                cmd.Parameters.AddWithValue("@ValueDt", If(valuedt, ""))
                cmd.Parameters.AddWithValue("@EcsRunDt", If(valuedt, ""))
                cmd.Parameters.AddWithValue("@DueDt", If(valuedt, ""))
                Using dr As Common.DbDataReader = cmd.ExecuteReader()
                    ' Rows are written through ObjDb1's connection string, not through the strConn
                    ' used for FuncCreateConnection.
                    Dim strconnstring As String = ObjDb1.FuncGetConnString()
                    Using bulkcopy As New SqlClient.SqlBulkCopy(strconnstring)
                        ' Sheet columns with no mapping are not copied, but each mapped source
                        ' name must exist in the reader or WriteToServer throws. CustomerName goes
                        ' to Name, Amount to Amt and CycleId to CycleID.
                        bulkcopy.ColumnMappings.Add("Consumercode", "Consumercode")
                        bulkcopy.ColumnMappings.Add("Branch", "Branch")
                        bulkcopy.ColumnMappings.Add("CustomerName", "Name")
                        bulkcopy.ColumnMappings.Add("Amount", "Amt")
                        bulkcopy.ColumnMappings.Add("TPSLId", "TPSLId")
                        bulkcopy.ColumnMappings.Add("EcsRunDt", "EcsRunDt")
                        bulkcopy.ColumnMappings.Add("DueDt", "DueDt")
                        bulkcopy.ColumnMappings.Add("Micr", "Micr")
                        bulkcopy.ColumnMappings.Add("FileName", "FileName")
                        bulkcopy.ColumnMappings.Add("CycleId", "CycleID")
                        bulkcopy.ColumnMappings.Add("Status", "Status")
                        bulkcopy.ColumnMappings.Add("ValueDt", "ValueDt")
                        bulkcopy.DestinationTableName = "LON_tEcsData"
                        Try
                            bulkcopy.WriteToServer(dr)
                            dr.Close()
                            ' -1 is set only after WriteToServer completes; a failure is rethrown
                            ' to the caller.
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
