' Sets up database access from the settings in clsWELNONO and draws numbers from a sequence store.
' FuncInitComp reads the connection string and database type and rebuilds objDB with that type.
' FnSetAutoNum and FnGetAutoNum both ask objseq for the next value by unique ID, purpose and
' branch, turn the XML reply into a DataSet with FnXMLToDS and read the Value column of its first
' row. Only FnSetAutoNum then writes that value back through SetNextValue. All three functions
' pass exceptions on unchanged.
Imports System.Xml
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Security.Cryptography
Imports WELNONO.DAL_WELNONO
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONOFRW.FRW.TTErrorHandler
Imports WELNONOFRW.FRW.TTSeqCreator
Imports TTDataAccess.FRW.TTDataAccess
Imports WELNONOFRW.FRW.TTXMLMessage
Imports WELNONO.BRValidation
Imports WELNONO.WELNONOGEN

Namespace SAM.DAL
Public Class clsDAL_UIMapping
    ''' <summary>
    ''' P_strType and P_cnStr stay Nothing until FuncInitComp fills them.
    ''' </summary>
    Private P_strType As String
    Private P_cnStr As String
    Private ObjWELNONO As New WELNONO.DAL_WELNONO.clsWELNONO
    Private cnSQL As New SqlConnection
    Private cnOLE As New OleDbConnection
    Private objErr As New ErrorHandler
    Private objDB As New DataAccess
    Private drSqlRead As SqlDataReader
    Private droleRead As OleDbDataReader
    Private DSobj As DataSet
    Private colResult() As Collection
    Private colDisplay As New Collection
    Private lngRows As Long
    Private lngCols As Long
    Private lngLoop As Long
    Private ObjTTdll As New StrManip
    Private StrRetValue As String
    ''' <summary>
    ''' Loads the connection string and database type from clsWELNONO and gives them to a new
    ''' DataAccess. Call this before anything uses objDB, because the field initialiser leaves the
    ''' type unset. Any exception is rethrown as is.
    ''' </summary>
    Public Function FuncInitComp()

        Try
            P_cnStr = ObjWELNONO.GetCnStr

            P_strType = ObjWELNONO.GetDBType
            objDB = New DataAccess

            objDB.propDBType = P_strType

        Catch ex As Exception
            Throw
        Finally

        End Try
    End Function
    Private _ScrXmlSchema As String
    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal value As String)
            _ScrXmlSchema = value
        End Set
    End Property
    Private Result As Integer
    Private strerrmsg As String
    Private objxml As New clsXMLMessage
    Private StrLclRet(2) As String
    Private intResult As Integer
    Private UniqueId As String
    Dim dsup As New DataSet
    Dim strscreen As String
    Dim strCrtdBy As String
    Dim strCrtdDt As String
    Dim strTblName As String
    Dim strxmlstring As String
    Dim objWELNONOGEN As New WELNONOGEN.clsWELNONOGEN()
    Dim dss, dsby, objdss As DataSet
    Dim colParam, colparamname As Collection
    Dim ds As New DataSet
    Dim colnEntVar() As Collection
    Dim objTxn As New DAComCon
    Dim strlang As String
    ''' <summary>
    ''' Sequence helper shared by FnSetAutoNum and FnGetAutoNum.
    ''' </summary>
    Dim objseq As New clsDAL_SeqCreator
    Dim objBr As New ClsBRValidation

    Private mode As String


    ''' <summary>
    ''' Returns the sequence value as an Object, because no return type is declared. For example, if
    ''' GetNextValue yields Value 105 and SetNextValue answers Changed "0", then 105 is returned. If
    ''' SetNextValue answers Changed "1" with Value 106, then 106 is returned.
    ''' </summary>
    Private Function FnSetAutoNum(ByVal strUnqID As String, ByVal strPurpose As String, ByVal strBrID As String)
        Try
            Dim DSTREAM As New DataSet
            Dim DSRet As New DataSet
            Dim lclvar As String

            With objseq
                DSTREAM = ObjTTdll.FnXMLToDS(.GetNextValue(strUnqID, strPurpose, strBrID), "")

                If DSTREAM.Tables.Count > 0 Then
                    If DSTREAM.Tables(0).Rows.Count > 0 Then
                        lclvar = DSTREAM.Tables(0).Rows(0)("Value")
                        DSRet = ObjTTdll.FnXMLToDS(.SetNextValue(strUnqID, lclvar, strPurpose, strBrID, ""), "")
                        ' DSRet is read without a table or row check, so a reply with neither
                        ' throws, and the error reaches the caller through the Throw.
                        If DSRet.Tables(0).Rows(0)("Changed") <> "0" Then
                            lclvar = DSRet.Tables(0).Rows(0)("Value")
                        End If
                        Return lclvar
                    End If
                End If
            End With
            ' Reached when the first reply has no table or no row, and the function then returns
            ' Nothing.
            Exit Function
        Catch ex As Exception
            Throw
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Reads the next value without calling SetNextValue, and returns Nothing when the first table
    ''' has no rows.
    ''' </summary>
    Private Function FnGetAutoNum(ByVal strUnqID As String, ByVal strPurpose As String, ByVal strBrID As String)
        Try
            Dim DSTREAM As New DataSet
            Dim lclvar As String

            With objseq
                DSTREAM = ObjTTdll.FnXMLToDS(.GetNextValue(strUnqID, strPurpose, strBrID), "")
                ' No table-count check comes first here, so a reply with no tables throws instead
                ' of returning Nothing.
                If DSTREAM.Tables(0).Rows.Count > 0 Then
                    lclvar = DSTREAM.Tables(0).Rows(0)("Value")
                    Return lclvar
                End If
            End With
            Exit Function
        Catch ex As Exception
            Throw
        Finally

        End Try
    End Function
End Class
End Namespace
