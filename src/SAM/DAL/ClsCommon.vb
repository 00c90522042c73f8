#Region " Imports "

Imports TTFRW = WELNONOFRW.FRW
Imports TTDB = TTDataAccess.FRW.TTDataAccess
Imports WELNONO.SAM.DAL

#End Region

Namespace SAM.DAL
''' <summary>
''' Shared helpers that load menu, group and user group data as XML and turn a record's columns into
''' name/value rows.
''' </summary>
Public Class ClsCommon

    Private P_cnStr As String
    Private P_strType As udtDBType
    Private P_strApp As String
    Private P_strpath As String
    Private P_blnlog As Boolean
    Private ObjWELNONO As New TTFRW.CBS_Config.CBS_Config
    Private ObjTTdll As New TTFRW.TTDeveloper.StrManip
    Private ObjDB As New TTDB.DAComCon
    Private drSqlRead As SqlClient.SqlDataReader
    Private RetHasRel, StrRetValue As String
    Private StrLclRet(2) As String
    Private DSobj As DataSet
    Private colResult() As Collection
    Private colDisplay As New Collection
    Private lngRows As Long
    Private lngCols As Long
    Private lngLoop As Long

    Public Enum udtDBType
        SQL
        OLE
    End Enum
    Private Cnntype
    'Option added for role types:update option added
    '------role maintainence-----------------7/12/08---------------------------
    Public Function FnGetXMlTreeData(ByVal UniqueId As String) As String
        Try
            Dim ds As New DataSet
            ds = ObjDB.FuncSPRtnDS(UniqueId, "SAM_SSelectMenu")
            Return ObjTTdll.FnDSToXML(ds)
        Catch ex As Exception
            Throw
        End Try

    End Function

    ''' <summary>
    ''' FuncGetGroups extracts records from server
    ''' </summary>
    ''' 
    ''' <param name="UniqueId" >Role ID to be selected</param>
    ''' <returns>
    ''' XML string with records
    ''' </returns>
    ''' <remarks></remarks>
    Public Function FuncGetGroups(ByVal UniqueId As String) As String
        Try
            Dim ds As New DataSet
            ds = ObjDB.FuncSPRtnDS(UniqueId, "SAM_sCOMGroups")
            StrRetValue = ObjTTdll.FnDSToXML(ds)
            Return StrRetValue
        Catch ex As Exception
            Throw
        Finally
            DSobj = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as FuncGetGroups, using SAM_sUserGroups. It also overwrites StrRetValue.
    ''' </summary>
    Public Function FuncUserGroups(ByVal UniqueId As String) As String
        Try
            Dim ds As New DataSet
            ds = ObjDB.FuncSPRtnDS(UniqueId, "SAM_sUserGroups")
            StrRetValue = ObjTTdll.FnDSToXML(ds)
            Return StrRetValue
        Catch ex As Exception
            Throw
        Finally
            DSobj = Nothing
        End Try
    End Function

    '----------------end


    Public Function DataSwapping(ByVal DS As DataSet) As DataSet
        Try
            Dim DSNew As DataSet
            Dim Cols As DataColumnCollection
            Dim i As Integer
            Dim j As Integer

            'creating a New DataSet
            DSNew = New DataSet
            DSNew.DataSetName = "Dataset"

            'creating a New table
            DSNew.Tables.Add("Table")

            'creating the columns for newtable
            Cols = DSNew.Tables(0).Columns
            With Cols
                .Add("Value", GetType(System.String))
                .Add("Name", GetType(System.String))
            End With
            Dim R As DataRow
            j = 0

            ' With no source rows, the caller gets an empty two-column table, not Nothing.
            If DS.Tables(0).Rows.Count > 0 Then
                For i = 0 To DS.Tables(0).Columns.Count - 1
                    ' The cell is converted to Boolean implicitly, so a nonzero number or "True"
                    ' passes. DBNull or text such as "abc" throws InvalidCastException, which the
                    ' Catch passes on to the caller.
                    If DS.Tables(0).Rows(0).Item(i) Then
                        R = DSNew.Tables(0).NewRow
                        DSNew.Tables(0).Rows.Add(R)
                        ' j counts only the rows added, because skipped columns leave gaps in i.
                        DSNew.Tables(0).Rows(j).Item(0) = DS.Tables(0).Rows(0).Item(i)
                        ' The DataColumn is stored in a string column, so Name receives its text
                        ' form.
                        DSNew.Tables(0).Rows(j).Item(1) = DS.Tables(0).Columns(i)
                        j = j + 1
                    End If
                Next
            End If

            Return DSNew

        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Same flag filter and output layout as DataSwapping. A Nothing DS, or one with no tables, also
    ''' throws to the caller.
    ''' </summary>
    Public Function DataOthersSwapping(ByVal DS As DataSet) As DataSet
        Try
            Dim DSNew As DataSet
            Dim Cols As DataColumnCollection
            Dim i As Integer
            Dim j As Integer

            'creating a New DataSet
            DSNew = New DataSet
            DSNew.DataSetName = "Dataset"

            'creating a New table
            DSNew.Tables.Add("Table")

            'creating the columns for newtable
            Cols = DSNew.Tables(0).Columns
            With Cols
                .Add("Value", GetType(System.String))
                .Add("Name", GetType(System.String))
            End With
            Dim R As DataRow
            j = 0
            If DS.Tables(0).Rows.Count > 0 Then
                For i = 0 To DS.Tables(0).Columns.Count - 1
                    If DS.Tables(0).Rows(0).Item(i) Then
                        R = DSNew.Tables(0).NewRow
                        DSNew.Tables(0).Rows.Add(R)
                        DSNew.Tables(0).Rows(j).Item(0) = DS.Tables(0).Rows(0).Item(i)
                        DSNew.Tables(0).Rows(j).Item(1) = DS.Tables(0).Columns(i)
                        j = j + 1
                    End If
                Next
            End If

            Return DSNew

        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Copies every column of the first row, with no flag test. Example: three columns give three
    ''' rows. An empty table makes Rows(0) throw, and the Catch passes that on.
    ''' </summary>
    Public Function DataMenuOthersSwapping(ByVal DS As DataSet) As DataSet
        Try
            Dim DSNew As DataSet
            Dim Cols As DataColumnCollection
            Dim i As Integer
            Dim j As Integer

            'creating a New DataSet
            DSNew = New DataSet
            DSNew.DataSetName = "Dataset"

            'creating a New table
            DSNew.Tables.Add("Table")

            'creating the columns for newtable
            Cols = DSNew.Tables(0).Columns
            With Cols
                .Add("Value", GetType(System.String))
                .Add("Name", GetType(System.String))
            End With
            Dim R As DataRow
            j = 0
            For i = 0 To DS.Tables(0).Columns.Count - 1
                R = DSNew.Tables(0).NewRow
                DSNew.Tables(0).Rows.Add(R)
                DSNew.Tables(0).Rows(j).Item(0) = DS.Tables(0).Rows(0).Item(i)
                DSNew.Tables(0).Rows(j).Item(1) = DS.Tables(0).Columns(i)
                j = j + 1
            Next

            Return DSNew

        Catch ex As Exception
            Throw
        End Try
    End Function
End Class

End Namespace
