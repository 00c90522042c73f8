' Converts menu privilege data between row and column layouts, and reads or edits XML tags.
' GetXMlData runs SAM_SSelectMenu and returns the result as XML. SwapRowToColoumn takes XML whose
' first table lists action names in its second column and builds a single row of fifteen action
' flags. DataSwapping and DataOthersSwapping go the other way, turning each true column of a first
' row into a Value/Name row. SetTagValue and GetTagValue act on the first element with a given
' tag.
Imports System.Xml
Imports WELNONO.DAL_WELNONO
Imports WELNONOFRW.FRW.TTXMLMessage
Imports WELNONOFRW.FRW.TTDeveloper

Imports System.Data
Imports System

Imports TTDataAccess.FRW.TTDataAccess

Namespace SAM.DAL
Public Class ClsDAL_UserPrivilages
    Dim ErrMsg As String
    Dim objDB As New DAComCon
    Private ObjXML As New clsXMLMessage
    Dim ObjDev As New StrManip
    Dim ObjTTdll As New StrManip
    Private _ScrXmlSchema As String
    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema

        End Get
        Set(ByVal value As String)
            _ScrXmlSchema = value

        End Set
    End Property
    Public Function SetTagValue(ByVal XMLStr As String, ByVal TagName As String, ByVal value As String) As String
        Dim xdoc As New XmlDocument
        xdoc.LoadXml(XMLStr)
        Dim x_element As XmlElement
        x_element = xdoc.GetElementsByTagName(TagName).Item(0)
        x_element.InnerXml = value
        SetTagValue = xdoc.InnerXml
    End Function
    ''' <summary>
    ''' Gives an empty string when the tag is absent, and otherwise the first match's inner XML.
    ''' </summary>
    Public Function GetTagValue(ByVal Str As String, ByVal TagName As String) As String
        Dim xdoc As XmlDocument
        xdoc = New XmlDocument
        xdoc.LoadXml(Str)
        Dim nl As XmlNodeList

        nl = xdoc.GetElementsByTagName(TagName)

        If nl.Count > 0 Then
            GetTagValue = nl.Item(0).InnerXml
        Else
            GetTagValue = ""
        End If
    End Function

    ''' <summary>
    ''' Builds a MenuDetails DataSet with one Privilages row whose fifteen action columns start at
    ''' "0". It then sets to "1" each column named in the second field of an input row. For input
    ''' rows naming View and Print, the result XML has View and Print as 1 and the other thirteen
    ''' columns as 0.
    ''' </summary>
    Public Function SwapRowToColoumn(ByVal XmlString As String) As String
        Try


            Dim dc As DataColumnCollection
            Dim DsStream1 As New DataSet
            DsStream1.DataSetName = "MenuDetails"
            DsStream1.Tables.Add("Privilages")
            dc = DsStream1.Tables(0).Columns

            Dim DS As DataSet
            DS = ObjDev.FnXMLToDS(XmlString, "")

            With dc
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
            End With
            Dim dr As DataRow
            dr = DsStream1.Tables(0).NewRow()
            ' The row must be added before the loop, because the loop reaches it through Rows(0).
            DsStream1.Tables(0).Rows.Add(dr)

            With DsStream1.Tables(0).Rows(0)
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

            Dim i As Integer
            ' An input with no tables leaves every flag at "0".
            If DS.Tables.Count > 0 Then


                For i = 0 To DS.Tables(0).Rows.Count - 1
                    ' The name comes from column index 1 of each input row. A name outside the
                    ' fifteen columns makes the indexer throw, and the Catch passes that on.
                    ' Repeated names just set the same flag again.
                    DsStream1.Tables(0).Rows(0).Item(DS.Tables(0).Rows(i).Item(1)) = "1"
                Next
            End If



            Return DsStream1.GetXml

        Catch ex As Exception
            Throw
        End Try




    End Function
    ''' <summary>
    ''' Turns the first row of the first table into Value/Name rows, one for each column whose value
    ''' converts to True. A column holding "1" is kept and one holding "0" is skipped. Any
    ''' exception, such as a DBNull that cannot convert, is passed on to the caller.
    ''' </summary>
    Public Function DataOthersSwapping(ByVal DS As DataSet) As DataSet
        '' This function converts column values to row values
        Try

            Dim dc As DataColumnCollection

            Dim DsStream As New DataSet
            DsStream.DataSetName = "Dataset"
            DsStream.Tables.Add("Table")
            dc = DsStream.Tables(0).Columns
            With dc
                .Add("Value", Type.GetType("System.String"))
                .Add("Name", Type.GetType("System.String"))


            End With
            Dim INTROW As Integer
            Dim intcols As Integer


            INTROW = 0
            If DS.Tables(0).Rows.Count > 0 Then

                For intcols = 0 To DS.Tables(0).Columns.Count - 1

                    ' The cell is converted to Boolean under late binding, so text that is neither
                    ' numeric nor True/False raises an InvalidCastException.
                    If DS.Tables(0).Rows(0)(intcols) Then
                        Dim dr As DataRow
                        dr = DsStream.Tables(0).NewRow()

                        DsStream.Tables(0).Rows.Add(dr)
                        ' INTROW counts the rows added so far, so it indexes the row added just
                        ' above.
                        DsStream.Tables(0).Rows(INTROW).Item(0) = DS.Tables(0).Rows(0)(intcols)
                        DsStream.Tables(0).Rows(INTROW).Item(1) = DS.Tables(0).Columns(intcols)

                        INTROW = INTROW + 1
                    End If

                Next
            End If

            Return DsStream

        Catch EX As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Performs the same conversion as DataOthersSwapping. For a first row with New "1", Modify "0"
    ''' and View "1", it returns two rows, for New and View, each with Value 1. An input with no
    ''' tables throws at the Tables(0) lookup.
    ''' </summary>
    Public Function DataSwapping(ByVal DS As DataSet) As DataSet
        '' This function converts column values to row values
        Try

            Dim dc As DataColumnCollection

            Dim DsStream As New DataSet
            DsStream.DataSetName = "Dataset"
            DsStream.Tables.Add("Table")
            dc = DsStream.Tables(0).Columns
            With dc
                .Add("Value", Type.GetType("System.String"))
                .Add("Name", Type.GetType("System.String"))


            End With
            Dim INTROW As Integer
            Dim intcols As Integer


            INTROW = 0
            If DS.Tables(0).Rows.Count > 0 Then

                For intcols = 0 To DS.Tables(0).Columns.Count - 1

                    ' A cell that converts to False, such as "0", adds no row, while DBNull or
                    ' text that is neither numeric nor True/False throws.
                    If DS.Tables(0).Rows(0)(intcols) Then
                        Dim dr As DataRow
                        dr = DsStream.Tables(0).NewRow()

                        DsStream.Tables(0).Rows.Add(dr)
                        DsStream.Tables(0).Rows(INTROW).Item(0) = DS.Tables(0).Rows(0)(intcols)
                        ' Name receives the source column itself, while Value receives its cell.
                        DsStream.Tables(0).Rows(INTROW).Item(1) = DS.Tables(0).Columns(intcols)

                        INTROW = INTROW + 1
                    End If

                Next
            End If

            Return DsStream

        Catch EX As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Passes only the unique ID to SAM_SSelectMenu and returns whatever tables it yields as XML
    ''' via FnDSToXML.
    ''' </summary>
    Public Function GetXMlData(ByVal UniqueId As String) As String
        Try

            Dim DSTREAM As New DataSet


            DSTREAM = objDB.FuncSPRtnDS(UniqueId, "SAM_SSelectMenu")
            Return ObjTTdll.FnDSToXML(DSTREAM)

        Catch ex As Exception
            Throw
        End Try
    End Function
End Class

End Namespace
