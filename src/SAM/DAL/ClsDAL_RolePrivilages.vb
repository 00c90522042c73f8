' Converts privilege flags between two shapes and edits XML strings. DataSwapping turns a one-row
' table of flag columns into rows of Value and Name. SwapRowToColoumn goes the other way: it reads
' rows whose second column names a privilege and builds one MenuDetails row of fifteen fixed
' privilege columns, each "0" or "1". Because DataSwapping's result puts Value first and Name
' second, the name sits at index 1, the position SwapRowToColoumn reads. SetTagValue and
' GetTagValue work on the first element with a given tag.
Imports System.Xml
Imports TTDataAccess.FRW.TTDataAccess
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONOFRW.FRW.TTXMLMessage
Namespace SAM.DAL
Public Class ClsDAL_RolePrivilages
    Private ErrMsg As String
    Private objDB As New DAComCon
    Dim ObjXML As New clsXMLMessage
    Dim ObjDev As New StrManip
    Dim ObjTTdll As New StrManip
    Private _ScrXmlSchema As String
    Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal Value As String)
            _ScrXmlSchema = Value
        End Set
    End Property

    ''' <summary>
    ''' Turns the first row of DS.Tables(0) into Value/Name rows, one for each column whose cell
    ''' reads as True. For example, a row with Add = 1 and Edit = 0 yields one output row, for Add.
    ''' Any exception is passed on to the caller.
    ''' </summary>
    Public Function DataSwapping(ByVal DS As DataSet) As DataSet
        Try

            Dim dsTmp As New DataSet
            Dim dcTemp As DataColumnCollection
            Dim dr As DataRow
            Dim intCol As Integer
            Dim intRow As Integer
            ' DataSetName and TableName become the root and row element names when the result is
            ' written as XML.
            dsTmp.DataSetName = "Dataset"
            dsTmp.Tables.Add("Table")
            dcTemp = dsTmp.Tables(0).Columns


            With dcTemp
                .Add("Value", GetType(System.String))
                .Add("Name", GetType(System.String))
            End With
            intRow = 0

            ' A source table with no rows gives back an empty table that still has both columns.
            If DS.Tables(0).Rows.Count > 0 Then
                For intCol = 0 To DS.Tables(0).Columns.Count - 1

                    ' The cell is converted to Boolean. True or a non-zero number passes, and
                    ' False or 0 is skipped. DBNull or text such as "Y" raises an error that the
                    ' Catch below passes on.
                    If DS.Tables(0).Rows(0)(intCol) Then
                        dr = dsTmp.Tables(0).NewRow
                        dsTmp.Tables(0).Rows.Add(dr)
                        dsTmp.Tables(0).Rows(intRow)(0) = DS.Tables(0).Rows(0)(intCol)
                        ' Assigning the DataColumn object to a String column stores its text form,
                        ' which for a plain column is its name, e.g. "Add".
                        dsTmp.Tables(0).Rows(intRow)(1) = DS.Tables(0).Columns(intCol)
                        intRow = intRow + 1
                    End If
                Next
            End If
            Return dsTmp
        Catch ex As Exception
            Throw
        End Try
    End Function

#Region "SetTagValue"
    ''' <summary>
    ''' The value is parsed as markup, so text such as "a &amp; b" must arrive escaped. A missing
    ''' tag leaves Item(0) Nothing, and the assignment throws.
    ''' </summary>
    Public Function SetTagValue(ByVal XMLStr As String, ByVal TagName As String, ByVal value As String) As String
        Dim xmlDoc As New XmlDocument
        xmlDoc.LoadXml(XMLStr)
        Dim objXMLElmt As XmlElement
        objXMLElmt = xmlDoc.GetElementsByTagName(TagName).Item(0)
        objXMLElmt.InnerXml = value
        Return xmlDoc.InnerXml
    End Function
    ''' <summary>
    ''' Returns the first match's inner markup, so entities stay escaped. An absent tag gives ""
    ''' rather than an error.
    ''' </summary>
    Public Function GetTagValue(ByVal Str As String, ByVal TagName As String) As String
        Dim XMLDoc As New XmlDocument
        XMLDoc.LoadXml(Str)
        Dim NodLst As XmlNodeList = XMLDoc.GetElementsByTagName(TagName)
        If NodLst.Count > 0 Then
            Return NodLst(0).InnerXml
        Else
            Return ""
        End If
    End Function
#End Region
    Public Function SwapRowToColoumn(ByVal XmlString As String) As String
        Try
            Dim DSXML As New DataSet
            Dim dcTemp As DataColumnCollection
            Dim dr As DataRow
            Dim intRow As Integer

            Dim ds As New DataSet

            DSXML.DataSetName = "MenuDetails"
            DSXML.Tables.Add("Privilages")
            dcTemp = DSXML.Tables(0).Columns
            ds = ObjDev.FnXMLToDS(XmlString)
            With dcTemp
                .Add("New", GetType(System.String))
                .Add("Modify", GetType(System.String))
                .Add("Confirm", GetType(System.String))
                .Add("Clear", GetType(System.String))
                .Add("Cancel", GetType(System.String))
                .Add("View", GetType(System.String))
                .Add("Print", GetType(System.String))
                .Add("Delete", GetType(System.String))
                .Add("Approve", GetType(System.String))
                .Add("Reject", GetType(System.String))
                .Add("Draft", GetType(System.String))
                .Add("GetDrafts", GetType(System.String))
                .Add("GetUnAuthorized", GetType(System.String))
                .Add("GetHistory", GetType(System.String))
                .Add("Execute", GetType(System.String))
            End With
            dr = DSXML.Tables(0).NewRow
            DSXML.Tables(0).Rows.Add(dr)
            With DSXML.Tables(0).Rows(0)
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
            End With

            ' Input that yields no tables leaves all fifteen columns at "0".
            If ds.Tables.Count > 0 Then
                For intRow = 0 To ds.Tables(0).Rows.Count - 1
                    ' The second column names the flag to set, and the first is ignored. E.g. rows
                    ' (1, View) and (1, Print) give View = "1" and Print = "1", with the rest "0".
                    ' A repeated name just sets "1" again. A name outside the fifteen columns
                    ' throws, which the Catch passes on.
                    DSXML.Tables(0).Rows(0)(ds.Tables(0).Rows(intRow)(1)) = "1"
                Next
            End If
            Return DSXML.GetXml()
        Catch ex As Exception
            Throw
        End Try
    End Function


End Class
End Namespace
