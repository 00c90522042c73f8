' Loads rows from the first worksheet of an uploaded Excel workbook and bulk-copies them into the
' SQL Server table LON_tSweepINOUTData. It renames several sheet columns and adds the file name, a
' business date taken from the request XML, and a fixed status of 'N'. FnInitComp loads
' configuration values into fields. FnInsertData parses the request XML into the shared Coln and
' DS fields and reads user, menu, time and business-date values from them. It opens a framework
' connection keyed on the first three, streams sheet rows through an OLE DB reader into
' SqlBulkCopy, and reports success as "-1" in element 0 of StrLclRet.
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports TTDataAccess.FRW.TTDataAccess

Namespace DAL_SysAdmin
''' <summary>
''' As a MarshalByRefObject, an instance used across application domains stays where it was created
''' and is called through a proxy.
''' </summary>
Public Class DAL_ServiceTax
    Inherits MarshalByRefObject


#Region " Class Data Members "
    Private strerrmsg As String = "<ERRMSG></ERRMSG>"
#End Region

#Region " ComponentS "
    Dim objBConfg As New WELNONOFRW.FRW.CBS_Config.CBS_Config
    Dim objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim objTheDll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim objdb As New TTDataAccess.FRW.TTDataAccess.DataAccess
    Dim objDATxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
    Dim objbr As New WELNONO.BRValidation.ClsBRValidation
    Dim objBnkSysGen As New WELNONO.WELNONOGEN.clsWELNONOGEN
    ''' <summary>
    ''' Its connection string feeds the bulk copy, separate from the sheet connection.
    ''' </summary>
    Dim ObjDb1 As New TTDataAccess.FRW.TTDataAccess.DAComCon
    Dim strConn As String
    Dim datast As DataSet
    Dim objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
#Region " ComponentS "
#End Region
#End Region


#Region " EntryPoints "
    ' ***** initialize the Composite
    Public Function FnInitComp()
        Try
            P_CnStr = objBConfg.GetCnStr
            P_strType = objBConfg.GetDBType
            objdb = New TTDataAccess.FRW.TTDataAccess.DataAccess
            ' CInt fails for a non-numeric configured type, and the error reaches the caller.
            objdb.propDBType = CInt(P_strType)
        Catch Ex As Exception
            Throw
        Finally
        End Try
    End Function

#End Region


#Region " Public Methods "


    Public Function FnInsertData(ByVal strXml As String, ByVal filepath As String,
              ByVal flag As String, ByVal CycleId As String, ByVal filename As String) As String()
        Dim MyCon As New OleDbConnection
        Try

            ' An empty path returns "0" at once.
            If filepath <> "" Then

                Dim SQL As String
                Dim MyCmd As OleDbCommand
                Dim CBD As String
                Dim CMID As String
                Dim CUID As String
                Dim CCID As String
                Dim BusnsDt As String
                objXMLMsg.FuncGetXMLString(strXml, Coln, DS, strerrmsg, "")
                strXml = objXMLMsg.FuncSetXMLString(Coln, DS, strerrmsg)

                With objBnkSysGen
                    CUID = .FnRtnEntColValue(Coln, "evUsrId") 'CUID
                    CMID = .FnRtnEntColValue(Coln, "evMnuId") 'CMID
                    CBD = .FnRtnEntColValue(Coln, "evDateTime") 'CBD 
                    ' Unlike the file name, the business date comes from the request XML, not from
                    ' a parameter.
                    BusnsDt = .FnRtnEntColValue(Coln, "EVBUSNSDT")
                End With
                ' The key is built by concatenation, so "U1", "M5" and "T9" become "U1M5T9".
                CCID = CUID + CMID + CBD
                strConn = objBConfg.GetCnStr
                objDATxn.FuncCreateConnection(CCID, strConn)

                ' "1" means an Excel 8.0 workbook via Jet, and anything else goes through ACE
                ' 12.0.
                If flag = "1" Then
                    MyCon = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;" + _
                              "Data Source=" & filepath & ";" + "Extended Properties=""Excel 8.0;IMEX=2""")
                Else
                    MyCon = New OleDbConnection("Provider=Microsoft.ACE.OLEDB.12.0;" + _
                              "Data Source=" & filepath & ";" + "Extended Properties=""Excel 12.0;HDR=Yes;IMEX=2""")

                End If

                MyCon.Open()
                ' The business date goes into both BusnsDt and ValueDt with its quotes doubled,
                ' and every row gets Status 'N'.
                SQL = "SELECT '" & Replace(filename, "'", "''") & "' As FileName ,'" & Replace(BusnsDt, "'", "''") & "' as BusnsDt,'" & Replace(BusnsDt, "'", "''") & "' as  ValueDt,'N' as Status "
                SQL = SQL & ", [BranchName],[GLHeadId],[AccountNumber],[Debit],[Credit],[ChequeNo]"
                ' A row holding only a ChequeNo is skipped, since the filter tests the other five
                ' columns and keeps a row when any of them has a value.
                SQL = SQL & " from [Sheet1$]  where [BranchName] Is Not Null OR  [AccountNumber] Is Not Null OR [Debit] Is Not Null OR [GLHeadId] Is Not Null OR [Credit] Is Not Null"

                MyCmd = New OleDbCommand(SQL, MyCon)
                Using dr As System.Data.Common.DbDataReader = MyCmd.ExecuteReader
                    Dim ConnString As String
                    ConnString = ObjDb1.FuncGetConnString
                    Using sqlBC As New SqlBulkCopy(ConnString)
                        With sqlBC
                            .ColumnMappings.Add("FileName", "FileName")
                            .ColumnMappings.Add("BusnsDt", "BusnsDt")
                            .ColumnMappings.Add("ValueDt", "ValueDt")
                            .ColumnMappings.Add("Status", "Status")
                            ' Five sheet columns land under different names: BranchName in Name,
                            ' GLHeadId in Branch, AccountNumber in AccountID, Debit in DrAmt and
                            ' Credit in CrAmt. If these pairs are swapped and the types allow it,
                            ' values go into the wrong columns without any error.
                            .ColumnMappings.Add("BranchName", "Name")
                            .ColumnMappings.Add("GLHeadId", "Branch")
                            .ColumnMappings.Add("AccountNumber", "AccountID")
                            .ColumnMappings.Add("Debit", "DrAmt")
                            .ColumnMappings.Add("Credit", "CrAmt")
                            .ColumnMappings.Add("ChequeNo", "ChequeNo")

                            .DestinationTableName = "LON_tSweepINOUTData"

                            ' An error here is rethrown to the caller, so this call leaves
                            ' p_Result untouched.
                            Try
                                .WriteToServer(dr)
                                dr.Close()
                                p_Result = -1
                            Catch ex As Exception
                                Throw

                            End Try

                        End With
                    End Using
                End Using
                ' After a write that returned, p_Result is -1 and the result is "-1".
                If (p_Result >= 1) Or (p_Result = -1) Then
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
            ' Closes the sheet connection whatever the outcome, and Close does nothing for a
            ' connection that was never opened.
            MyCon.Close()
        End Try
    End Function
#End Region


#Region "File Local Data Members"
    Private P_CnStr As String
    Private P_strType As String
    ''' <summary>
    ''' Once set to -1, it stays so for the life of the instance.
    ''' </summary>
    Private p_Result As Integer

#End Region

#Region "File Local Data Members "
    Private dataread As SqlDataReader

    Private intResult As Integer
    Private StrRet(2) As String
    ''' <summary>
    ''' The same three-slot array is returned by every call on the instance.
    ''' </summary>
    Private StrLclRet(2) As String
    Private intRet As Integer
    Private DSObj As DataSet
    Private colParam As Collection
    Private colparamName As Collection

    Private cnSQL As New SqlConnection()

    Dim Coln() As Collection
    Dim DS As New DataSet

    Dim _ScrXmlSchema As String
    Property ScrXmlSchema() As _
    String
        Get
            Return _ScrXmlSchema
        End Get

        Set(ByVal value As String)
            _ScrXmlSchema = value
        End Set
    End Property

    Dim _ScrXmlCaption As String
    Property ScrXmlCaption() As _
    String
        Get
            Return _ScrXmlCaption
        End Get

        Set(ByVal value As String)
            _ScrXmlCaption = value
        End Set
    End Property
#End Region
End Class
End Namespace
