' Loads account-closure permissions from a spreadsheet's Sheet1 into lon_tAllowacctdata with
' SqlBulkCopy, stamping each row with the file name, cycle id and value date. FnInsertData passes
' the request XML to the XML helper and builds a channel id from three values read from Coln. It
' opens objDATxn's connection with that id, then opens the workbook through OLE DB and streams the
' selected rows into the bulk copy. The class derives from MarshalByRefObject, so remote callers
' share an instance's fields, including the returned array.
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Data.Common
Namespace DAL_SysAdmin
Public Class DAL_CloseacctUp : Inherits MarshalByRefObject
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
    ''' Reads the configured connection string and database type and builds a new objdb with that
    ''' type. FnInsertData does not use these fields.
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
        ' Starts unopened so the Finally block can close it on every path, including the
        ' empty-path return.
        Dim Con As New OleDb.OleDbConnection
        Try

            ' With no path, "0" is returned and neither the XML nor any data source is touched.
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
                    ' The id joins the three values with no separator, e.g. "U1", "M5" and "T9"
                    ' give "U1M5T9".
                    Dim StrChnlId As String = strChlUsrId & strChlMnuID & strChldatetime
                    strConn = objBConfg.GetCnStr
                    objDATxn.FuncCreateConnection(StrChnlId, strConn)
                End With
                Dim csb As New OleDb.OleDbConnectionStringBuilder()
                ' flag "1" selects the Jet provider; anything else selects ACE with HDR=Yes. Both
                ' read the first row as column names, which must match the five names selected
                ' below.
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
                ' Unlike SELECT *, the explicit list means Sheet1 must have Brid, Prdid, Acctid,
                ' ClosureAllowed and AllowedTill columns or the command fails. Caller values are
                ' quoted with each ' doubled, e.g. a'b.xls becomes 'a''b.xls', and valuedt fills
                ' AllowRundt, Valuedt and Duedt. A row is kept when Brid, Prdid or Acctid is
                ' non-empty.
                strexpnc = "SELECT Brid,Prdid,Acctid,ClosureAllowed,AllowedTill,'" & Replace(filename, "'", "''") & "' As Filename" & _
                            " ,'" & Replace(CycleId, "'", "''") & "' as Cycleid," & _
                          "'" & Replace(valuedt, "'", "''") & "' as AllowRundt, " & _
                          "'" & Replace(valuedt, "'", "''") & "' as Valuedt," & _
                          "'" & Replace(valuedt, "'", "''") & "' as Duedt" & _
                          " " & _
                            " FROM [Sheet1$]  where [Brid] Is Not Null OR  [Prdid] Is Not Null OR [Acctid] Is Not Null"
                cmd = New OleDb.OleDbCommand(strexpnc, Con)
                Using dr As DbDataReader = cmd.ExecuteReader

                    Dim strSConn As String
                    ' The bulk copy connects with ObjDb1's connection string, opening its own
                    ' connection.
                    strSConn = ObjDb1.FuncGetConnString
                    Using sqlBC As New SqlBulkCopy(strSConn)
                        ' All ten selected columns are mapped under the same names, so every
                        ' column the query returns is copied.
                        sqlBC.ColumnMappings.Add("Brid", "Brid")
                        sqlBC.ColumnMappings.Add("Prdid", "Prdid")
                        sqlBC.ColumnMappings.Add("Acctid", "Acctid")
                        sqlBC.ColumnMappings.Add("ClosureAllowed", "ClosureAllowed")
                        sqlBC.ColumnMappings.Add("AllowedTill", "AllowedTill")
                        sqlBC.ColumnMappings.Add("Filename", "Filename")
                        sqlBC.ColumnMappings.Add("Cycleid", "Cycleid")
                        sqlBC.ColumnMappings.Add("AllowRundt", "AllowRundt")
                        sqlBC.ColumnMappings.Add("Valuedt", "Valuedt")
                        sqlBC.ColumnMappings.Add("Duedt", "Duedt")

                        sqlBC.DestinationTableName = "lon_tAllowacctdata"
                        Try
                            sqlBC.WriteToServer(dr)
                            dr.Close()
                            ' Assigned only after WriteToServer returns. A failed copy rethrows,
                            ' skipping this line and the result check.
                            p_Result = -1
                        Catch ex As Exception
                            Throw
                        End Try
                    End Using
                End Using
                ' Reached only after a completed copy, so p_Result is -1 and element 0 becomes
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
    ''' ScrXmlSchema and ScrXmlCaption only store and return a value; nothing in the class reads
    ''' them.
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
