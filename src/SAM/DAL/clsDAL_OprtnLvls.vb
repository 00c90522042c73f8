' Holds a screen schema string behind ScrXmlSchema, together with data-access, configuration,
' XML-message, string-handling and validation helpers built when the object is created. Inheriting
' MarshalByRefObject means a caller in another application domain works with the instance through
' a proxy instead of a copy.
Imports System.Data.SqlClient

Imports System.Data.OleDb
Imports System.Data
Imports TTDataAccess.FRW.TTDataAccess

Imports WELNONOFRW.FRW.TTXMLMessage
Imports WELNONOFRW.FRW.CBS_Config
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONOFRW.FRW.TTSeqCreator
Imports WELNONO.WELNONOGEN
Imports WELNONOFRW.FRW.TTErrorHandler
Imports WELNONO.BRValidation
Imports WELNONOFRW.FRW.TTUnAuthorized
Imports WELNONOFRW.FRW.TTDraft

Namespace SAM.DAL


    '*****************************************************Changes History*******************************************************
    '*****Created:15-JAN-2007
    '***************************************************************************************************************************

Public Class clsDAL_OprtnLvls
        Inherits MarshalByRefObject

        Dim P_CnStr As String
        Dim P_strType As String

        Dim p_Result As Integer
        Dim intResult As Integer
        ''' <summary>
        ''' An upper bound of 2 in Visual Basic gives three elements, indexes 0 to 2.
        ''' </summary>
        Dim StrRet(2) As String
        Dim StrLclRet(2) As String
        Dim DSObj As DataSet
        Dim colParam As Collection
        ''' <summary>
        ''' Declared without a size, so Coln stays Nothing until an array is assigned.
        ''' </summary>
        Dim Coln() As Collection
        Dim ds As New DataSet

        Dim dtreader As SqlDataReader
        Dim cnsql As New SqlConnection
        Dim cnole As New OleDbConnection
        Dim strerrmsg As String
        'added for schema based screens
        Private _ScrXmlSchema As String
        Dim colnEntVar() As Collection
        Dim colparamname As Collection
        Dim objBConfg As New CBS_Config
        Dim objXMLMsg As New clsXMLMessage
        'Declaring the object of the Developer class from ProcPCFRW
        Dim objTheDll As New StrManip
        Dim objTxn As New DAComCon
        Dim objbr As New ClsBRValidation

        ''' <summary>
        ''' Stores and returns the string exactly as given, with no parsing or check.
        ''' </summary>
        Public Property ScrXmlSchema() As String
            Get
                Return _ScrXmlSchema
            End Get
            Set(ByVal Value As String)
                _ScrXmlSchema = Value
            End Set
        End Property



End Class
End Namespace
