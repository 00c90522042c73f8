' Stand-in for the maker's framework request and message XML helpers
' (WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage).
Imports System.IO
Imports System.Xml

Namespace WELNONOFRW.FRW.TTXMLMessage
    Public Class clsXMLMessage

        ' Reads the request XML into DS, and gives Coln one Collection per table holding row 0's
        ' values keyed by column name.
        Public Sub FuncGetXMLString(ByVal strXml As String, ByRef Coln() As Collection, ByRef DS As DataSet, ByRef strErrMsg As String, Optional ByVal strSchema As String = "")
            DS = New TTDeveloper.StrManip().FnXMLToDS(strXml, strSchema)
            ReDim Coln(Math.Max(DS.Tables.Count - 1, 0))
            For i As Integer = 0 To DS.Tables.Count - 1
                Coln(i) = New Collection
                If DS.Tables(i).Rows.Count > 0 Then
                    For Each dc As DataColumn In DS.Tables(i).Columns
                        Coln(i).Add(DS.Tables(i).Rows(0)(dc), dc.ColumnName)
                    Next
                End If
            Next
        End Sub

        ' Writes the values in Coln back into row 0 of DS's tables and returns DS as XML.
        Public Function FuncSetXMLString(ByVal Coln() As Collection, ByVal DS As DataSet, ByRef strErrMsg As String) As String
            For i As Integer = 0 To DS.Tables.Count - 1
                If DS.Tables(i).Rows.Count > 0 Then
                    For Each dc As DataColumn In DS.Tables(i).Columns
                        If Coln(i).Contains(dc.ColumnName) Then DS.Tables(i).Rows(0)(dc) = Coln(i)(dc.ColumnName)
                    Next
                End If
            Next
            Return DS.GetXml()
        End Function

        ' Adds a message to the <ERRMSG> document; an empty one is started where none is given.
        Public Function FuncAppendMessage(ByVal strErrMsg As String, ByVal strCode As String, ByVal strType As String, ByVal strText As String, ByVal strExtra As String) As String
            Dim doc As New XmlDocument()
            doc.LoadXml(If(String.IsNullOrEmpty(strErrMsg), "<ERRMSG></ERRMSG>", strErrMsg))
            Dim msg As XmlElement = doc.CreateElement("MESSAGE")
            msg.SetAttribute("CODE", strCode)
            msg.SetAttribute("TYPE", strType)
            If Not String.IsNullOrEmpty(strExtra) Then msg.SetAttribute("EXTRA", strExtra)
            msg.InnerText = strText
            doc.DocumentElement.AppendChild(msg)
            Return doc.OuterXml
        End Function

    End Class
End Namespace
