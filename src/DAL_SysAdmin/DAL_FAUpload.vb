' Loads rows from a spreadsheet file into the Lon_tFAdata table by bulk copy. FnInsertData passes
' the request XML to clsXMLMessage with Coln and DS, takes the user, menu and time values from
' Coln to key a transaction connection, then reads Sheet1 over OLE DB and streams the rows to SQL
' Server with SqlBulkCopy. FnInitComp separately prepares objdb from configuration, which
' FnInsertData does not use. As a MarshalByRefObject, the class can be called across application
' domains through a proxy.
Imports WELNONOFRW.FRW
Imports TTDataAccess.FRW
Imports System
Imports System.Data
Imports System.Data.SqlTypes
Imports System.Data.SqlClient
Imports System.Runtime.Remoting
Imports System.Net.Mail
Imports System.Data.OleDb
Imports System.Data.Sql


Namespace DAL_SysAdmin
    Public Class DAL_FAUpload
        Inherits MarshalByRefObject

        Dim P_CnStr As String
        Dim P_strType As String
        Dim p_Result As Integer
        Dim dataread As SqlDataReader
        Dim intResult As Integer
        Dim StrRet(2) As String
        ''' <summary>
        ''' Return array shared by all calls: each call returns this same instance and writes only
        ''' element 0.
        ''' </summary>
        Dim StrLclRet(2) As String
        Dim intRet As Integer
        Dim DSObj As DataSet
        Dim colParam As Collection
        Dim colparamName As Collection
        Dim cnSQL As New SqlConnection
        ''' <summary>
        ''' Coln and DS are passed to the XML message helpers, and Coln is then searched by
        ''' FnRtnEntColValue for the event values.
        ''' </summary>
        Dim Coln() As Collection
        Dim DS As New DataSet
        Dim _ScrXmlSchema As String
        Dim _ScrXmlCaption As String
        ''' <summary>
        ''' Empty ERRMSG envelope given to FuncGetXMLString and FuncSetXMLString.
        ''' </summary>
        Dim strerrmsg As String = "<ERRMSG></ERRMSG>"
        Dim objBConfg As New WELNONOFRW.FRW.CBS_Config.CBS_Config
        Dim objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
        Dim objTheDll As New WELNONOFRW.FRW.TTDeveloper.StrManip
        Dim objdb As New TTDataAccess.FRW.TTDataAccess.DataAccess
        Dim objDATxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
        Dim objbr As New BRValidation.ClsBRValidation
        Dim objBnkSysGen As New WELNONOGEN.clsWELNONOGEN

        Dim ObjDb1 As New TTDataAccess.FRW.TTDataAccess.DAComCon
        Dim strConn As String
        Dim datast As DataSet
        Dim objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon


        ''' <summary>
        ''' Replaces objdb with a new DataAccess whose database type is the configured value
        ''' converted by CInt, which throws if it is not numeric; the configured connection string
        ''' is kept in P_CnStr.
        ''' </summary>
        Public Function FnInitComp()


            Try
                P_CnStr = objBConfg.GetCnStr
                P_strType = objBConfg.GetDBType

                objdb = New TTDataAccess.FRW.TTDataAccess.DataAccess
                objdb.propDBType = CInt(P_strType)
            Catch ex As Exception
                Throw
            Finally

            End Try
        End Function

#Region "FnInsertDataFromExcelToGrd"


        ''' <summary>
        ''' Returns "-1" in element 0 after a completed bulk copy; a failed copy throws. An empty
        ''' filepath returns "0" straight away.
        ''' </summary>
        Public Function FnInsertData(ByVal strXml As String, ByVal filepath As String, ByVal flag As String, ByVal CycleId As String, ByVal valuedt As String, ByVal filename As String) As String()
            ' Created before the Try so the Finally block always has a connection to close, even
            ' when the path is empty and nothing is opened.
            Dim MyConnection As OleDbConnection = New OleDbConnection
            Try

                Dim strSrcSql As String
                Dim MyCommand As OleDbCommand
                Dim UsrId As String
                Dim MnuId As String
                Dim DateTime As String

                Dim dr As Common.DbDataReader
                Dim ConString As String


                If filepath <> "" Then

                    objXMLMsg.FuncGetXMLString(strXml, Coln, DS, strerrmsg, "")
                    strXml = objXMLMsg.FuncSetXMLString(Coln, DS, strerrmsg)
                    With objBnkSysGen
                        UsrId = .FnRtnEntColValue(Coln, "evUsrId")
                        MnuId = .FnRtnEntColValue(Coln, "evMnuId")
                        DateTime = .FnRtnEntColValue(Coln, "evDateTime")
                    End With
                    Dim ID As String
                    ' The three values are joined with no separator, e.g. user 7, menu 12 and time
                    ' 0930 give the key 7120930.
                    ID = UsrId + MnuId + DateTime
                    strConn = objBConfg.GetCnStr
                    objDATxn.FuncCreateConnection(ID, strConn)
                    Dim csb As New OleDbConnectionStringBuilder()
                    ' Any flag other than the exact string "1" takes the second provider, whose
                    ' HDR=Yes makes the first sheet row name the columns the query selects.
                    If flag = "1" Then
                        csb.Provider = "Microsoft.Jet.OLEDB.4.0"
                        csb.DataSource = filepath
                        csb("Extended Properties") = "Excel 8.0;IMEX=2"
                    Else
                        csb.Provider = "Microsoft.ACE.OLEDB.12.0"
                        csb.DataSource = filepath
                        csb("Extended Properties") = "Excel 12.0;HDR=Yes;IMEX=2"
                    End If
                    MyConnection = New OleDbConnection(csb.ConnectionString)

                    MyConnection.Open()

                    ' Here the full filepath, not the filename parameter, is embedded as the
                    ' FileName literal, with single quotes doubled; no business or value date is
                    ' selected. A row is skipped only when all five listed sheet columns are null.
                    strSrcSql = "Select [Amount],[Loan No],[Staff No],[Name of the Employee],[Narration],'" & Replace(filepath, "'", "''") & "' As FileName from [Sheet1$] where  [Amount] Is Not Null OR [Loan No] Is Not Null OR[Staff No] Is Not Null OR[Name of the Employee] Is Not Null OR [Narration] Is Not Null"
                    MyCommand = New OleDbCommand(strSrcSql, MyConnection)


                    dr = MyCommand.ExecuteReader


                    Using dr
                        ' The bulk copy opens its own connection from the string ObjDb1 returns,
                        ' separate from the one created through objDATxn.
                        ConString = ObjDb1.FuncGetConnString()
                        Using sbc As SqlBulkCopy = New SqlBulkCopy(ConString)
                            ' Source and destination names match one to one, including the names
                            ' with spaces, so the target table must have columns with exactly
                            ' these names or WriteToServer throws.
                            sbc.ColumnMappings.Add("Amount", "Amount")
                            sbc.ColumnMappings.Add("Loan No", "Loan No")
                            sbc.ColumnMappings.Add("Staff No", "Staff No")
                            sbc.ColumnMappings.Add("Name of the Employee", "Name of the Employee")
                            sbc.ColumnMappings.Add("Narration", "Narration")

                            sbc.ColumnMappings.Add("FileName", "FileName")

                            sbc.DestinationTableName = "Lon_tFAdata"
                            ' A failure is rethrown to the caller, so the status below is never
                            ' read for it.
                            Try
                                sbc.WriteToServer(dr)
                                dr.Close()
                                p_Result = -1
                            Catch ex As Exception
                                Throw
                            End Try
                        End Using
                    End Using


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
                ' Also runs for the empty-path branch, where closing the unopened connection does
                ' nothing.
                MyConnection.Close()

            End Try
        End Function

#End Region


        ''' <summary>
        ''' These two properties only store strings; no code in this class reads them.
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
