' Loads mandate rows from a workbook into the lon_tNachdata table. FnInsertData takes the user,
' menu and timestamp from the request XML, opens the workbook with Jet or ACE according to flag,
' and reads every column of the sheet named Sheet1. It appends constant columns built from the
' file name, cycle and value date. SqlBulkCopy then writes the mapped columns over a connection
' string obtained from DAComCon. FnInitComp separately loads configuration into a DataAccess
' object that FnInsertData does not use.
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
''' Inheriting MarshalByRefObject lets an instance be used by reference across application domains.
''' </summary>
Public Class DAL_NachUpload
    Inherits MarshalByRefObject
    Private P_CnStr As String
    Private P_strType As String
    Private p_Result As Integer
    ''' <summary>
    ''' The local dataread declared in FnInsertData hides this field inside that method.
    ''' </summary>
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
    Function FnInitComp()
        Try
            P_CnStr = objBConfg.GetCnStr
            P_strType = objBConfg.GetDBType
            objdb = New DataAccess
            ' Throws if the configured database type cannot be converted with CInt.
            objdb.propDBType = CInt(P_strType)
        Catch ex As Exception
            Throw
        Finally
        End Try
    End Function
    Function FnInsertData(ByVal strXml As String, ByVal filepath As String, ByVal flag As String, ByVal CycleId As String, ByVal valuedt As String, ByVal filename As String) As String()
        Dim cnOLEDB As New System.Data.OleDb.OleDbConnection
        Try
            ' With an empty path nothing is parsed or opened and the result is "0".
            If filepath <> "" Then
                Dim ExLQuery, UsrId, MnuId, DateTime, UserTxnIDKey As String
                Dim ExLCmd As OleDbCommand
                Dim dataread As System.Data.Common.DbDataReader
                Dim ConString As String
                Dim ex As Exception
                ' Coln must hold the parsed request before FnRtnEntColValue reads the ev* keys
                ' from it.
                objXMLMsg.FuncGetXMLString(strXml, Coln, DS, strerrmsg, "")
                strXml = objXMLMsg.FuncSetXMLString(Coln, DS, strerrmsg)
                UsrId = objBnkSysGen.FnRtnEntColValue(Coln, "evUsrId")
                MnuId = objBnkSysGen.FnRtnEntColValue(Coln, "evMnuId")
                DateTime = objBnkSysGen.FnRtnEntColValue(Coln, "evDateTime")
                UserTxnIDKey = UsrId & MnuId & DateTime
                strConn = objBConfg.GetCnStr
                Call objDATxn.FuncCreateConnection(UserTxnIDKey, strConn)
                ' "1" selects Jet 4.0 for Excel 8.0 workbooks; any other flag uses ACE 12.0 with
                ' header row on.
                If flag = "1" Then
                    cnOLEDB = New OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & filepath & ";Extended Properties=""Excel 8.0;IMEX=2""")
                Else
                    cnOLEDB = New OleDb.OleDbConnection("Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & filepath & ";Extended Properties=""Excel 12.0;HDR=Yes;IMEX=2""")
                End If
                cnOLEDB.Open()
                ' ValueDt, EcsRunDt and DueDt all get the same valuedt argument, so valuedt "X"
                ' yields "X" in all three. Quotes are doubled before embedding, and a row is
                ' skipped only when all four mandate columns are null.
                ExLQuery = "SELECT *,'" & Replace(filename, "'", "''") & "' As FileName ,'" & Replace(CycleId, "'", "''") & "' as CycleId,'" & Replace(valuedt, "'", "''") & "' as ValueDt, " & _
                "'" & Replace(valuedt, "'", "''") & "' as EcsRunDt,'" & Replace(valuedt, "'", "''") & "' as DueDt  " & _
                "FROM [Sheet1$]  where [AccountHolderName] Is Not Null OR  [ConsumerReferenceNumber] Is Not Null OR [UMNRno] Is Not Null OR [MandateStatus] Is Not Null"
                ExLCmd = New OleDbCommand(ExLQuery, cnOLEDB)
                dataread = ExLCmd.ExecuteReader()
                Using (dataread)
                    ConString = ObjDb1.FuncGetConnString()
                    Using myBulkCopy = New System.Data.SqlClient.SqlBulkCopy(ConString)
                        ' The sheet must have headers named exactly as the four mandate columns;
                        ' other columns returned by SELECT * are ignored because only mapped
                        ' columns are copied.
                        myBulkCopy.ColumnMappings.Add("ConsumerReferenceNumber", "ConsumerReferenceNumber")
                        myBulkCopy.ColumnMappings.Add("AccountHolderName", "AccountHolderName")
                        myBulkCopy.ColumnMappings.Add("UMNRno", "UMNRno")
                        myBulkCopy.ColumnMappings.Add("MandateStatus", "MandateStatus")
                        myBulkCopy.ColumnMappings.Add("EcsRunDt", "EcsRunDt")
                        myBulkCopy.ColumnMappings.Add("DueDt", "DueDt")
                        myBulkCopy.ColumnMappings.Add("FileName", "FileName")
                        ' The source alias CycleId maps to the destination spelling CycleID.
                        myBulkCopy.ColumnMappings.Add("CycleId", "CycleID")
                        myBulkCopy.ColumnMappings.Add("ValueDt", "ValueDt")
                        myBulkCopy.DestinationTableName = "lon_tNachdata"
                        Try
                            myBulkCopy.WriteToServer(dataread)
                            dataread.Close()
                            ' Set only after WriteToServer returns without an exception.
                            p_Result = -1
                        Catch ex
                            Throw
                        End Try
                    End Using
                End Using
                ' A completed write leaves p_Result at -1, giving "-1" in slot 0; errors propagate
                ' instead of producing "0".
                If p_Result >= 1 Or p_Result = -1 Then
                    StrLclRet(0) = "-1"
                Else
                    StrLclRet(0) = "0"
                    intResult = 0
                End If
                ' This returns the shared field array, so a later call on the same instance
                ' rewrites the caller's slot 0.
                Return StrLclRet
            End If
            StrLclRet(0) = "0"
            Return StrLclRet
        Catch
            Throw
        Finally
            ' Closing a connection that never opened, as on the empty-path route, does nothing.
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
