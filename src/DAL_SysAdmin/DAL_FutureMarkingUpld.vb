' Loads a payment sheet from an Excel workbook into the SQL Server table DEP_TPAYMENTFILEUPLOAD.
' FnInsertData_new and FnInsertData run the same steps: they read user, menu and time from the
' request XML and open a named database connection. They then query Sheet1 through OLE DB, adding
' the file name, cycle id and process date as constant columns, and stream the reader into
' SqlBulkCopy. FnInitComp separately reads the connection string and database type from
' configuration into P_CnStr, P_strType and objdb. Status is returned in element 0 of the
' StrLclRet field, and any failure is rethrown.
Imports System.Data.SqlClient
Imports System.Data
Imports System.Data.Common
Imports System
Imports WELNONOFRW
Namespace DAL_SysAdmin
Public Class DAL_FutureMarkingUpld
    Inherits MarshalByRefObject
    ''' <summary>
    ''' Set only by FnInitComp, from configuration.
    ''' </summary>
    Dim P_CnStr As String
    Dim P_strType As String
    ''' <summary>
    ''' Not reset at the start of a call. The insert methods set it to -1 right after a completed
    ''' copy, and since a failed copy throws, their status check only runs with it at -1.
    ''' </summary>
    Private p_Result As Integer
    Dim dataread As SqlDataReader
    Private intResult As Integer
    ''' <summary>
    ''' Declared with upper bound 2, so it has three elements; the insert methods write only element
    ''' 0.
    ''' </summary>
    Private StrRet(2) As String
    Private StrLclRet(2) As String
    Private intRet As Integer
    Private DSObj As DataSet
    Dim colParam As Collection
    Dim colparamName As Collection
    Dim cnSQL As New SqlConnection
    ''' <summary>
    ''' Passed with DS and strerrmsg to FuncGetXMLString and FuncSetXMLString, then searched by
    ''' FnRtnEntColValue for the user, menu and time entries.
    ''' </summary>
    Private Coln() As Collection
    Private DS As New DataSet
    Private _ScrXmlSchema As String
    Private _ScrXmlCaption As String
    ''' <summary>
    ''' Starts as an empty ERRMSG element and is passed to both XML calls.
    ''' </summary>
    Private strerrmsg As String = "<ERRMSG></ERRMSG>"
    Dim objBConfg As New FRW.CBS_Config.CBS_Config
    Dim objXMLMsg As New FRW.TTXMLMessage.clsXMLMessage
    Dim objTheDll As New FRW.TTDeveloper.StrManip
    Dim objdb As New TTDataAccess.FRW.TTDataAccess.DataAccess
    Dim objDATxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
    Dim objbr As New BRValidation.ClsBRValidation
    Dim objBnkSysGen As New WELNONOGEN.clsWELNONOGEN
    Dim ObjDb1 As New TTDataAccess.FRW.TTDataAccess.DAComCon
    Dim strConn As String
    Dim datast As DataSet
    Dim objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon

    ''' <summary>
    ''' Replaces objdb with a new DataAccess whose propDBType is the configured type. The function
    ''' has no Return, so callers receive Nothing.
    ''' </summary>
    Public Function FnInitComp()
        Try
            P_CnStr = objBConfg.GetCnStr()
            P_strType = objBConfg.GetDBType()
            objdb = New TTDataAccess.FRW.TTDataAccess.DataAccess
            objdb.propDBType = P_strType
        Catch ex As Exception
            Throw
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Loads the sheet at filepath into DEP_TPAYMENTFILEUPLOAD and returns StrLclRet with "-1" in
    ''' element 0 on success; a failed copy throws. An empty filepath returns "0" without opening any
    ''' file or connection.
    ''' </summary>
    Public Function FnInsertData_new(ByVal strXml As String, ByVal filepath As String, ByVal flag As String, ByVal CycleId As String, ByVal valuedt As String, ByVal filename As String, ByVal BankCode As String, ByVal RefBank As String) As String()
        ' Created empty here so the Finally block can call Close on every path, even when filepath
        ' is empty.
        Dim cnn As New System.Data.OleDb.OleDbConnection
        Try
            Dim strUsrId As String
            Dim strMnuId As String
            Dim strDate As String
            Dim strUniqId As String
            Dim query As String
            Dim command As System.Data.OleDb.OleDbCommand


            If filepath <> "" Then

                ' The request XML is parsed and rebuilt before the three ev entries are read.
                objXMLMsg.FuncGetXMLString(strXml, Coln, DS, strerrmsg)
                strXml = objXMLMsg.FuncSetXMLString(Coln, DS, strerrmsg)
                strUsrId = objBnkSysGen.FnRtnEntColValue(Coln, "evUsrId")
                strMnuId = objBnkSysGen.FnRtnEntColValue(Coln, "evMnuId")
                strDate = objBnkSysGen.FnRtnEntColValue(Coln, "evDateTime")
                ' The connection key is the plain concatenation of the three values with nothing
                ' between them; for example, user "U1", menu "M7" and time "T9" give "U1M7T9".
                strUniqId = strUsrId + strMnuId + strDate
                strConn = objBConfg.GetCnStr()
                objDATxn.FuncCreateConnection(strUniqId, strConn)

                'Opens File and assign the records tot he temp table
                If flag = "1" Then
                    cnn = New System.Data.OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & filepath & ";Extended Properties=""Excel 8.0;IMEX=1""")
                Else
                    cnn = New System.Data.OleDb.OleDbConnection("Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & filepath & ";Extended Properties=""Excel 12.0;HDR=Yes;IMEX=1""")
                End If
                ' Opening throws if the file is missing or the provider is not installed; the
                ' Finally block still closes cnn.
                cnn.Open()
                'Modify the query according to the file uploaded
                query = "SELECT *,'" + Replace(filename, "'", "''") + "' As FileName ,'" + Replace(CycleId, "'", "''") + "' as CycleId,'" + Replace(valuedt, "'", "''") + "' as PrcsDT,[FDRNO],[FolioNo],[DepstartDt],[DepAmt],[MatDt],[MatAmt],[ClosureType],[URN],[DocID],[RequestDate],[PaymentDate],[NetAmt],[PayTo],[PayeeName],[PayeePANNo],[BankAcct],[BankName],[BranchName],[MICR],[IFSC],[SchemeType],[Remarks],[Tat],[ReasonforDelay]   FROM [Sheet1$] " & " where [FDRNO] Is Not Null"
                command = New OleDb.OleDbCommand(query, cnn)
                ' The reader and the bulk copy are disposed when their Using blocks end, even when
                ' WriteToServer throws.
                Using dr As DbDataReader = command.ExecuteReader()


                    ' Bulk Copy to SQL Server 
                    Dim constr As String
                    ' A SqlBulkCopy built from a connection string opens its own connection, so
                    ' the copy runs on a connection separate from the one named strUniqId above.
                    constr = ObjDb1.FuncGetConnString

                    Using bulkCopy As SqlBulkCopy = New SqlBulkCopy(constr)
                        ' Mappings match source columns by name, so every source name here must
                        ' exist in the reader or WriteToServer throws. Once any mapping is added,
                        ' reader columns without a mapping are not copied.
                        bulkCopy.ColumnMappings.Add("FDRNO", "FDRNO")
                        bulkCopy.ColumnMappings.Add("FolioNo", "FolioNo")
                        bulkCopy.ColumnMappings.Add("DepstartDt", "DepstartDt")
                        bulkCopy.ColumnMappings.Add("DepAmt", "DepAmt")
                        bulkCopy.ColumnMappings.Add("MatDt", "MatDt")
                        bulkCopy.ColumnMappings.Add("MatAmt", "MatAmt")
                        bulkCopy.ColumnMappings.Add("ClosureType", "ClosureType")
                        bulkCopy.ColumnMappings.Add("URN", "URN")
                        bulkCopy.ColumnMappings.Add("DocID", "DocID")
                        bulkCopy.ColumnMappings.Add("RequestDate", "RequestDate")
                        bulkCopy.ColumnMappings.Add("PaymentDate", "PaymentDate")
                        bulkCopy.ColumnMappings.Add("NetAmt", "NetAmt")
                        bulkCopy.ColumnMappings.Add("PayTo", "PayTo")
                        bulkCopy.ColumnMappings.Add("PayeeName", "PayeeName")
                        bulkCopy.ColumnMappings.Add("PayeePANNo", "PayeePANNo")
                        bulkCopy.ColumnMappings.Add("BankAcct", "BankAcct")
                        bulkCopy.ColumnMappings.Add("BankName", "BankName")
                        bulkCopy.ColumnMappings.Add("BranchName", "BranchName")
                        bulkCopy.ColumnMappings.Add("MICR", "MICR")
                        bulkCopy.ColumnMappings.Add("IFSC", "IFSC")
                        bulkCopy.ColumnMappings.Add("SchemeType", "SchemeType")
                        bulkCopy.ColumnMappings.Add("Remarks", "Remarks")
                        bulkCopy.ColumnMappings.Add("Tat", "Tat")
                        bulkCopy.ColumnMappings.Add("ReasonforDelay", "ReasonforDelay")
                        ' Of these three aliases from the query, two land under other names in the
                        ' table: FileName goes to PaymentFileName and CycleId to CYCLID.
                        bulkCopy.ColumnMappings.Add("FileName", "PaymentFileName")
                        bulkCopy.ColumnMappings.Add("PrcsDT", "PrcsDT")
                        bulkCopy.ColumnMappings.Add("CycleId", "CYCLID")
                        bulkCopy.DestinationTableName = "DEP_TPAYMENTFILEUPLOAD"

                        Try
                            ' p_Result is set to -1 only after a completed copy, and the status
                            ' below is read from it. A failed copy is rethrown to the caller.
                            bulkCopy.WriteToServer(dr)
                            dr.Close()
                            p_Result = -1
                        Catch ex As Exception
                            Throw
                        End Try

                    End Using
                End Using

                ' Reached only after a completed copy has set p_Result to -1, so element 0 is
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
        Catch ex As Exception
            Throw
        Finally
            ' Runs on every path, including the empty-filepath one where cnn was never opened;
            ' closing an unopened OleDbConnection does nothing.
            cnn.Close()
        End Try
    End Function

    ''' <summary>
    ''' Same steps and result as FnInsertData_new but without the bank parameters. An empty filepath
    ''' returns "0" without touching any file or database, a completed copy returns "-1" in element
    ''' 0, and any failure is rethrown.
    ''' </summary>
    Public Function FnInsertData(ByVal strXml As String, ByVal filepath As String, ByVal flag As String, ByVal CycleId As String, ByVal valuedt As String, ByVal filename As String) As String()
        Dim cnn As New System.Data.OleDb.OleDbConnection
        Try
            Dim strUsrId As String
            Dim strMnuId As String
            Dim strDate As String
            Dim strUniqId As String
            Dim query As String
            Dim command As System.Data.OleDb.OleDbCommand


            If filepath <> "" Then

                objXMLMsg.FuncGetXMLString(strXml, Coln, DS, strerrmsg)
                strXml = objXMLMsg.FuncSetXMLString(Coln, DS, strerrmsg)
                strUsrId = objBnkSysGen.FnRtnEntColValue(Coln, "evUsrId")
                strMnuId = objBnkSysGen.FnRtnEntColValue(Coln, "evMnuId")
                strDate = objBnkSysGen.FnRtnEntColValue(Coln, "evDateTime")
                strUniqId = strUsrId + strMnuId + strDate
                strConn = objBConfg.GetCnStr()
                objDATxn.FuncCreateConnection(strUniqId, strConn)

                'Opens File and assign the records tot he temp table
                If flag = "1" Then
                    cnn = New System.Data.OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & filepath & ";Extended Properties=""Excel 8.0;IMEX=1""")
                Else
                    cnn = New System.Data.OleDb.OleDbConnection("Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & filepath & ";Extended Properties=""Excel 12.0;HDR=Yes;IMEX=1""")
                End If
                cnn.Open()
                'Modify the query according to the file uploaded
                query = "SELECT *,'" + Replace(filename, "'", "''") + "' As FileName ,'" + Replace(CycleId, "'", "''") + "' as CycleId,'" + Replace(valuedt, "'", "''") + "' as PrcsDT,[FDRNO],[FolioNo],[DepstartDt],[DepAmt],[MatDt],[MatAmt],[ClosureType],[URN],[DocID],[RequestDate],[PaymentDate],[NetAmt],[PayTo],[PayeeName],[PayeePANNo],[BankAcct],[BankName],[BranchName],[MICR],[IFSC],[SchemeType],[Remarks],[Tat],[ReasonforDelay]   FROM [Sheet1$] " & " where [FDRNO] Is Not Null"
                command = New OleDb.OleDbCommand(query, cnn)
                Using dr As DbDataReader = command.ExecuteReader()


                    ' Bulk Copy to SQL Server 
                    Dim constr As String
                    constr = ObjDb1.FuncGetConnString

                    ' Destination names differ from source names only for FileName
                    ' (PaymentFileName) and CycleId (CYCLID). All other columns keep their names.
                    Using bulkCopy As SqlBulkCopy = New SqlBulkCopy(constr)
                        bulkCopy.ColumnMappings.Add("FDRNO", "FDRNO")
                        bulkCopy.ColumnMappings.Add("FolioNo", "FolioNo")
                        bulkCopy.ColumnMappings.Add("DepstartDt", "DepstartDt")
                        bulkCopy.ColumnMappings.Add("DepAmt", "DepAmt")
                        bulkCopy.ColumnMappings.Add("MatDt", "MatDt")
                        bulkCopy.ColumnMappings.Add("MatAmt", "MatAmt")
                        bulkCopy.ColumnMappings.Add("ClosureType", "ClosureType")
                        bulkCopy.ColumnMappings.Add("URN", "URN")
                        bulkCopy.ColumnMappings.Add("DocID", "DocID")
                        bulkCopy.ColumnMappings.Add("RequestDate", "RequestDate")
                        bulkCopy.ColumnMappings.Add("PaymentDate", "PaymentDate")
                        bulkCopy.ColumnMappings.Add("NetAmt", "NetAmt")
                        bulkCopy.ColumnMappings.Add("PayTo", "PayTo")
                        bulkCopy.ColumnMappings.Add("PayeeName", "PayeeName")
                        bulkCopy.ColumnMappings.Add("PayeePANNo", "PayeePANNo")
                        bulkCopy.ColumnMappings.Add("BankAcct", "BankAcct")
                        bulkCopy.ColumnMappings.Add("BankName", "BankName")
                        bulkCopy.ColumnMappings.Add("BranchName", "BranchName")
                        bulkCopy.ColumnMappings.Add("MICR", "MICR")
                        bulkCopy.ColumnMappings.Add("IFSC", "IFSC")
                        bulkCopy.ColumnMappings.Add("SchemeType", "SchemeType")
                        bulkCopy.ColumnMappings.Add("Remarks", "Remarks")
                        bulkCopy.ColumnMappings.Add("Tat", "Tat")
                        bulkCopy.ColumnMappings.Add("ReasonforDelay", "ReasonforDelay")
                        bulkCopy.ColumnMappings.Add("FileName", "PaymentFileName")
                        bulkCopy.ColumnMappings.Add("PrcsDT", "PrcsDT")
                        bulkCopy.ColumnMappings.Add("CycleId", "CYCLID")
                        bulkCopy.DestinationTableName = "DEP_TPAYMENTFILEUPLOAD"

                        Try
                            ' p_Result becomes -1 only when the copy completes. An exception is
                            ' rethrown to the caller.
                            bulkCopy.WriteToServer(dr)
                            dr.Close()
                            p_Result = -1
                        Catch ex As Exception
                            Throw
                        End Try

                    End Using
                End Using

                ' As in FnInsertData_new, this is only reached with p_Result at -1, so the status
                ' is "-1".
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
            cnn.Close()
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
