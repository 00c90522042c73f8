' Builds and reshapes a one-row table of menu-operation flags. BuildOperationDataset creates 18
' flag columns that all start at "0", and UpdateOperation sets chosen flags to "1" by column name.
' The swapping methods turn row 0 of a table into Value/Name rows, filtered by whether each flag
' converts to True or False. FuncSelectMenuOperations sends the default flags through ClsCommon's
' DataMenuOthersSwapping and returns the result as XML. The methods keep their work in locals, so
' no call depends on state left by another.
Imports System
Imports System.Data
Imports System.Data.Sql
Imports TTDataAccess
Imports TTDataAccess.FRW.TTDataAccess
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Xml
Imports WELNONOFRW.FRW
Imports WELNONOFRW.FRW.TTUtils
Imports WELNONOFRW.FRW.TTErrorHandler
Imports WELNONOFRW.FRW.TTSeqCreator
Imports TTDataAccess.FRW.TTDataAccess.DAComCon
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONOFRW.FRW.TTXMLMessage
Imports WELNONO.DAL_WELNONO
Imports WELNONO.WELNONOGEN

Namespace SAM.DAL
Public Class ClsDAL_MenuMaster

    Private objDB As New TTDataAccess.FRW.TTDataAccess.DAComCon
    Private objErr As New ErrorHandler
    Private ObjWELNONO As New clsWELNONO
    Private objtdll As New StrManip
    Private objseq As New clsDAL_SeqCreator
    Private objtxn As New DAComCon
    Private objxml As New clsXMLMessage
    Private objWELNONOGEN As New clsWELNONOGEN
    'Declare Connection object

    Private CnobjSQL As New SqlConnection
    Private CnobjOLE As New OleDbConnection

    Dim StrRet(2) As String
    Dim DSObj As DataSet
    Dim objds As DataSet
    Private dsMenu As New DataSet
    Private DRSQL As SqlDataReader
    'Not managing any read stream here
    Private DROLE As OleDbDataReader
    'Not managing any read stream here
    Private colResult() As Collection
    Dim colParam As Collection

    Dim lngRows As Long
    Dim lngCols As Long
    Dim lngloop As Long

    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal Value As String)
            _ScrXmlSchema = Value
        End Set
    End Property
    Private _ScrXmlSchema As String

    Dim intResult As Int32
    Dim colnEntVar() As Collection
    Dim colparamname As Collection
    Dim StrLclRet(2) As String
    Dim strerrmsg As String


    'Methods for data access for the Page


    Dim strscreen As String
    Dim strCrtdBy As String
    Dim strCrtdDt As String


    Dim strTblName As String
    Dim strchanges As String


    Dim strxmlstring As String
    Dim dsby As DataSet
    Dim strlang As String
    ''' <summary>
    ''' Each call makes a new ClsCommon and a fresh default flag set from BuildOperationDataset,
    ''' then returns the XML of the swapped dataset; any exception is rethrown unchanged.
    ''' </summary>
    Public Function FuncSelectMenuOperations(ByVal XMLString As String) As String
        ''SELECT THE DISPLAY FIELDS, AND ADD OTHER FIELDS THAT ARE USED ONLY BY PROGRAM
        Dim objCommon As New ClsCommon
        Try
            Return objCommon.DataMenuOthersSwapping(BuildOperationDataset).GetXml
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' The result is a DataSet named "MenuOperations" with one table, "Privilages", whose single
    ''' row holds "0" in each of 18 string columns. UpdateOperation looks flags up by these column
    ''' names, so renaming a column breaks any caller that marks that operation.
    ''' </summary>
    Public Function BuildOperationDataset()
        Dim dsTemp As DataSet
        Dim drRow As DataRow
        Try
            dsTemp = New DataSet
            dsTemp.DataSetName = "MenuOperations"
            dsTemp.Tables.Add("Privilages")
            Dim dcColumns As System.Data.DataColumnCollection = dsTemp.Tables(0).Columns

            With dcColumns
                ''Cmplx COLUMNS ARE NOT ADDED
                .Add("New", Type.GetType("System.String"))
                .Add("Modify", Type.GetType("System.String"))
                .Add("Confirm", Type.GetType("System.String"))
                .Add("Clear", Type.GetType("System.String"))
                .Add("Cancel", Type.GetType("System.String"))
                .Add("View", Type.GetType("System.String"))
                .Add("Print", Type.GetType("System.String"))
                .Add("Delete", Type.GetType("System.String"))
                .Add("Approve", Type.GetType("System.String"))
                .Add("Reject", Type.GetType("System.String"))
                .Add("Draft", Type.GetType("System.String"))
                .Add("GetDrafts", Type.GetType("System.String"))
                .Add("GetUnAuthorized", Type.GetType("System.String"))
                .Add("GetHistory", Type.GetType("System.String"))
                .Add("Execute", Type.GetType("System.String"))
                .Add("IsAuditReqd", Type.GetType("System.String"))
                .Add("IsHistReqd", Type.GetType("System.String"))
                .Add("IsChild", Type.GetType("System.String"))
            End With
            ' The row must be added to the table before the block below can reach it as Rows(0).
            drRow = dsTemp.Tables(0).NewRow
            dsTemp.Tables(0).Rows.Add(drRow)
            With dsTemp.Tables(0).Rows(0)
                .Item("New") = "0"
                .Item("Modify") = "0"
                .Item("Confirm") = "0"
                .Item("Clear") = "0"
                .Item("Cancel") = "0"
                .Item("View") = "0"
                .Item("Print") = "0"
                .Item("Delete") = "0"
                .Item("Approve") = "0"
                .Item("Reject") = "0"
                .Item("Draft") = "0"
                .Item("GetDrafts") = "0"
                .Item("GetUnAuthorized") = "0"
                .Item("GetHistory") = "0"
                .Item("Execute") = "0"
                .Item("IsAuditReqd") = "0"
                .Item("IsHistReqd") = "0"
                .Item("IsChild") = "0"
            End With
        Catch ex As Exception
            Throw
        End Try
        Return dsTemp
    End Function
    ''' <summary>
    ''' For each row of ObjDataDS's first table, the value in column 1 names a flag column in row 0
    ''' of ObjEmptyDs, and that flag is set to "1". For example, data rows whose second field is
    ''' "View" and "Print" leave those two flags at "1" and the other 16 at "0". ObjEmptyDs is
    ''' changed in place, so the caller's dataset keeps the marks. Repeated names just set the same
    ''' flag again, and a name with no matching column raises an exception. If ObjDataDS has no
    ''' tables, the XML comes back unmarked.
    ''' </summary>
    Public Function UpdateOperation(ByVal ObjEmptyDs As DataSet, ByVal ObjDataDS As DataSet)
        If ObjDataDS.Tables.Count > 0 Then
            For i As Integer = 0 To ObjDataDS.Tables(0).Rows.Count - 1
                ObjEmptyDs.Tables(0).Rows(0).Item(ObjDataDS.Tables(0).Rows(i).Item(1)) = "1"
            Next
        End If
        Return ObjEmptyDs.GetXml
    End Function
    ''' <summary>
    ''' Replaces the inner content of the first element named TagName and returns the whole
    ''' document's markup. value is parsed as XML, so it must be well-formed markup or text without
    ''' reserved characters. If no element has that name, Item(0) is Nothing and the assignment
    ''' throws.
    ''' </summary>
    Public Function SetTagValue(ByVal XMLStr As String, ByVal TagName As String, ByVal value As String) As String
        Dim objXMLDoc As New XmlDocument()
        Dim objXMLElement As XmlElement
        objXMLDoc.LoadXml(XMLStr)
        objXMLElement = objXMLDoc.GetElementsByTagName(TagName).Item(0)
        objXMLElement.InnerXml = value
        Return objXMLDoc.InnerXml
    End Function
    ''' <summary>
    ''' Returns an empty string when no element matches, so a missing tag and an empty tag give the
    ''' same result.
    ''' </summary>
    Public Shared Function GetTagValue(ByVal Str As String, ByVal TagName As String) As String
        Dim objXMLDoc As New XmlDocument()
        Dim objXMLList As XmlNodeList
        objXMLDoc.LoadXml(Str)
        objXMLList = objXMLDoc.GetElementsByTagName(TagName)
        If objXMLList.Count > 0 Then
            Return objXMLList(0).InnerXml
        Else
            Return ""
        End If
    End Function
    ''' <summary>
    ''' Turns row 0 of DS's first table into Value/Name rows, keeping only the columns whose cell
    ''' converts to True. For example, a row with New = "1" and View = "0" yields one row with Value
    ''' "1" and Name "New". The Visual Basic Boolean conversion accepts "1"/"0" and "True"/"False",
    ''' but DBNull or other text throws. An empty table gives an empty result.
    ''' </summary>
    Public Function DataSwapping(ByVal DS As DataSet) As DataSet
        Dim dsTemp As DataSet
        Dim intColCount As Integer
        Dim intDRowCount As Integer
        Dim drRow As DataRow
        Try
            dsTemp = New DataSet
            dsTemp.DataSetName = "Dataset"
            dsTemp.Tables.Add("Table")
            Dim dcColumns As System.Data.DataColumnCollection = dsTemp.Tables(0).Columns
            With dcColumns
                .Add("Value", Type.GetType("System.String"))
                .Add("Name", Type.GetType("System.String"))
            End With
            intDRowCount = 0
            If DS.Tables(0).Rows.Count > 0 Then
                For intColCount = 0 To DS.Tables(0).Columns.Count - 1
                    If DS.Tables(0).Rows(0).Item(intColCount) Then 'result field is 'true'
                        drRow = dsTemp.Tables(0).NewRow
                        dsTemp.Tables(0).Rows.Add(drRow)
                        ' intDRowCount always equals the index of the row just added, so
                        ' Rows(intDRowCount) is the new row.
                        dsTemp.Tables(0).Rows(intDRowCount).Item(0) = DS.Tables(0).Rows(0).Item(intColCount)
                        ' The DataColumn object is stored in a string column as its text form,
                        ' which is the column name for a column without an expression.
                        dsTemp.Tables(0).Rows(intDRowCount).Item(1) = DS.Tables(0).Columns(intColCount)
                        intDRowCount = intDRowCount + 1
                    End If
                Next
            End If
            ''the up part for the rowcount of the result dataset
            Return dsTemp
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Works like DataSwapping but keeps the columns whose value converts to False. Applied to
    ''' BuildOperationDataset's default row, it therefore returns all 18 operations.
    ''' </summary>
    Public Function DataOthersSwapping(ByVal DS As DataSet) As DataSet
        Dim dsTemp As DataSet
        Dim intColCount As Integer
        Dim intDRowCount As Integer
        Dim drRow As DataRow
        Try
            dsTemp = New DataSet
            dsTemp.DataSetName = "Dataset"
            dsTemp.Tables.Add("Table")
            Dim dcColumns As System.Data.DataColumnCollection = dsTemp.Tables(0).Columns
            With dcColumns
                .Add("Value", Type.GetType("System.String"))
                .Add("Name", Type.GetType("System.String"))
            End With
            intDRowCount = 0
            If DS.Tables(0).Rows.Count > 0 Then
                For intColCount = 0 To DS.Tables(0).Columns.Count - 1
                    If Not CBool(DS.Tables(0).Rows(0).Item(intColCount)) Then
                        drRow = dsTemp.Tables(0).NewRow
                        dsTemp.Tables(0).Rows.Add(drRow)
                        dsTemp.Tables(0).Rows(intDRowCount).Item(0) = DS.Tables(0).Rows(0).Item(intColCount)
                        dsTemp.Tables(0).Rows(intDRowCount).Item(1) = DS.Tables(0).Columns(intColCount)
                        intDRowCount = intDRowCount + 1
                    End If
                Next
            End If
            ''the up part for the rowcount of the result dataset
            Return dsTemp
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Uses the same False filter as DataOthersSwapping but reads row 0 without checking the row
    ''' count, so DS must have a first table with at least one row.
    ''' </summary>
    Public Function DataMenuOthersSwapping(ByVal DS As DataSet) As DataSet
        Dim dsTemp As DataSet
        Dim intColCount As Integer
        Dim intDRowCount As Integer
        Dim drRow As DataRow
        Try
            dsTemp = New DataSet
            dsTemp.DataSetName = "Dataset"
            dsTemp.Tables.Add("Table")
            Dim dcColumns As System.Data.DataColumnCollection = dsTemp.Tables(0).Columns
            With dcColumns
                .Add("Value", Type.GetType("System.String"))
                .Add("Name", Type.GetType("System.String"))
            End With
            intDRowCount = 0
            For intColCount = 0 To DS.Tables(0).Columns.Count - 1
                If Not CBool(DS.Tables(0).Rows(0).Item(intColCount)) Then
                    drRow = dsTemp.Tables(0).NewRow
                    dsTemp.Tables(0).Rows.Add(drRow)
                    dsTemp.Tables(0).Rows(intDRowCount).Item(0) = DS.Tables(0).Rows(0).Item(intColCount)
                    dsTemp.Tables(0).Rows(intDRowCount).Item(1) = DS.Tables(0).Columns(intColCount)
                    intDRowCount = intDRowCount + 1
                End If
            Next
            ''the up part for the rowcount of the result dataset
            Return dsTemp
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Adds a string column named ItmName to the first table and stores ItmVal in row 0. The table
    ''' must already have a row, and a name that already exists raises a duplicate-name exception.
    ''' </summary>
    Private Function FnAssignToDS(ByRef DSet As DataSet, ByVal ItmName As String, ByVal ItmVal As String)
        Try
            DSet.Tables(0).Columns.Add(ItmName, Type.GetType("System.String"))
            DSet.Tables(0).Rows(0).Item(ItmName) = ItmVal.ToString
        Catch ex As Exception
            Throw
        End Try
    End Function


End Class
End Namespace
