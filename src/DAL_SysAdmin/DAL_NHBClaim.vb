' Loads claim rows from a workbook into the Lon_tNHBClaim table. FnInsertData reads the user, menu
' and timestamp from the request XML, then opens the workbook through OLE DB with Jet or ACE
' chosen by flag. It selects four business columns from the sheet named Sheet1, plus audit columns
' built from the arguments. The resulting reader streams straight into SqlBulkCopy over its own
' SQL connection. FnInitComp prepares a DataAccess object from configuration, but FnInsertData
' does not read anything it sets.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports TTDataAccess.FRW.TTDataAccess
Imports WELNONOFRW.FRW.TTClassBase
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONOFRW.FRW.TTMessages
Imports WELNONOFRW.FRW.CBS_Config
Imports WELNONOFRW.FRW.TTXMLMessage
Namespace DAL_SysAdmin
''' <summary>
''' Inheriting MarshalByRefObject lets code in another application domain use an instance by
''' reference.
''' </summary>
Public Class DAL_NHBClaim
    Inherits MarshalByRefObject
    Private P_CnStr As String
    Private P_strType As String
    Private p_Result As Integer
    Private dataread As SqlDataReader
    Private intResult As Integer
    Private StrRet(2), StrLclRet(2) As String
    Private intRet As Integer
    Private DSObj As DataSet
    Private colParam, colparamName As Collection
    Private cnSQL As New SqlConnection
    Private Coln() As Collection
    Private DS As New DataSet
    Private _ScrXmlSchema As String
    Private _ScrXmlCaption As String
    ''' <summary>
    ''' Starts as an empty ERRMSG element and is passed to the XML message helpers along with the
    ''' parsed request.
    ''' </summary>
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
    ''' CInt throws if the configured database type is not numeric.
    ''' </summary>
    Function FnInitComp()
        Try
            P_CnStr = objBConfg.GetCnStr
            P_strType = objBConfg.GetDBType
            objdb = New DataAccess
            objdb.propDBType = CInt(P_strType)
        Catch ex As Exception
            Throw
        Finally
        End Try
    End Function
    Function FnInsertData(ByVal strXml As String, ByVal filepath As String, ByVal flag As String, ByVal CycleId As String, ByVal valuedt As String, ByVal filename As String) As String()
        Dim cnOLEDB As New System.Data.OleDb.OleDbConnection
        Try
            ' An empty path skips parsing and file access and returns "0".
            If filepath <> "" Then
                Dim ExLQuery, UsrId, MnuId, DateTime, UserTxnIDKey As String
                Dim ExLCmd As OleDbCommand
                Dim dataread As System.Data.Common.DbDataReader
                Dim ConString As String
                Dim ex As Exception
                ' Coln must be filled here before the ev* values below are read from it.
                objXMLMsg.FuncGetXMLString(strXml, Coln, DS, strerrmsg, "")
                strXml = objXMLMsg.FuncSetXMLString(Coln, DS, strerrmsg)
                UsrId = objBnkSysGen.FnRtnEntColValue(Coln, "evUsrId")
                MnuId = objBnkSysGen.FnRtnEntColValue(Coln, "evMnuId")
                DateTime = objBnkSysGen.FnRtnEntColValue(Coln, "evDateTime")
                ' Plain concatenation with no separator, so "U1", "M2" and "T3" give "U1M2T3".
                UserTxnIDKey = UsrId & MnuId & DateTime
                strConn = objBConfg.GetCnStr
                Call objDATxn.FuncCreateConnection(UserTxnIDKey, strConn)
                ' flag "1" opens an Excel 8.0 (.xls) workbook through Jet 4.0; any other value
                ' uses ACE 12.0 for Excel 12.0 files, with the first row as headers.
                If flag = "1" Then
                    cnOLEDB = New OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & filepath & ";Extended Properties=""Excel 8.0;IMEX=2""")
                Else
                    cnOLEDB = New OleDb.OleDbConnection("Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & filepath & ";Extended Properties=""Excel 12.0;HDR=Yes;IMEX=2""")
                End If
                cnOLEDB.Open()
                ' Arguments become quoted literals with single quotes doubled, so O'Neil becomes
                ' 'O''Neil'. FileName holds the full filepath, and Approved and Rejected always
                ' start as 'N'. A row is dropped only when all four business columns are null, so
                ' a row with only Narration filled is still loaded.
                ExLQuery = "Select [Loan No],[Amount],[Narration],[Debit GL],'" & Replace(filepath, "'", "''") & "' As FileName,'" & Replace(valuedt, "'", "''") & "' As ValueDt," & _
                "'" & Replace(UsrId, "'", "''") & "' As CrdtBy,'" & Replace(DateTime, "'", "''") & "' As CrdtDt,'N' As Approved,'N' As Rejected " & _
                "from [Sheet1$] where  [Loan No] Is Not Null OR[Amount] Is Not Null OR[Narration] Is Not Null OR[Debit GL] Is Not Null"
                ExLCmd = New OleDbCommand(ExLQuery, cnOLEDB)
                dataread = ExLCmd.ExecuteReader()
                Using (dataread)
                    ConString = ObjDb1.FuncGetConnString()
                    ' With explicit mappings, only these ten source columns are copied, and the
                    ' sheet headers must match the names on the left.
                    Using myBulkCopy = New System.Data.SqlClient.SqlBulkCopy(ConString)
                        myBulkCopy.ColumnMappings.Add("Loan No", "AcctID")
                        myBulkCopy.ColumnMappings.Add("Amount", "Amount")
                        myBulkCopy.ColumnMappings.Add("Narration", "Narration")
                        myBulkCopy.ColumnMappings.Add("Debit GL", "DebitGL")
                        myBulkCopy.ColumnMappings.Add("CrdtBy", "CrdtBy")
                        myBulkCopy.ColumnMappings.Add("CrdtDt", "CrdtDt")
                        myBulkCopy.ColumnMappings.Add("Approved", "Approved")
                        myBulkCopy.ColumnMappings.Add("Rejected", "Rejected")
                        myBulkCopy.ColumnMappings.Add("FileName", "FileName")
                        myBulkCopy.ColumnMappings.Add("ValueDt", "ValueDt")
                        myBulkCopy.DestinationTableName = "Lon_tNHBClaim"
                        Try
                            myBulkCopy.WriteToServer(dataread)
                            dataread.Close()
                            ' Reached only when WriteToServer returns; a failure is rethrown
                            ' before p_Result changes.
                            p_Result = -1
                        Catch ex
                            Throw
                        End Try
                    End Using
                End Using
                ' After a successful write p_Result is -1, so slot 0 becomes "-1".
                If p_Result >= 1 Or p_Result = -1 Then
                    StrLclRet(0) = "-1"
                Else
                    StrLclRet(0) = "0"
                    intResult = 0
                End If
                ' The caller gets the instance's own field array, so a later call on the same
                ' object overwrites its slot 0.
                Return StrLclRet
            End If
            StrLclRet(0) = "0"
            Return StrLclRet
        Catch
            Throw
        Finally
            ' Also runs when the path was empty and the connection was never opened.
            cnOLEDB.Close()

        End Try
    End Function
    Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal Value As String)
            _ScrXmlSchema = Value
        End Set
    End Property
    Property ScrXmlCaption() As String
        Get
            Return _ScrXmlCaption
        End Get
        Set(ByVal Value As String)
            _ScrXmlCaption = Value
        End Set
    End Property
End Class
End Namespace
