' Produces small results for screen code: a status array holding a process message read from
' resources in the given language, a helper that adds one string column and value to a data set,
' and a routine that replaces one XML element's contents.
Imports System.Xml
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONOFRW.FRW.TTXMLMessage
Imports System.Data.OleDb


Public Class DAL_ReceiptNoModification

    ''' <summary>
    ''' Returns "0" in slot 0 and the extended message in slot 1; slot 2 stays Nothing.
    ''' </summary>
    Function FnViewSelPrdIDDet(ByVal StrErrMsg As String, ByVal StrLang As String) As String()
        Dim ObjStrSub As New StrManip
        Dim XMLMsg As New clsXMLMessage
        Dim StrRet(2) As String
        Try


            StrErrMsg = XMLMsg.FuncAppendMessage(StrErrMsg, "P019", "PROCESS", ObjStrSub.FNReadResource("P019", StrLang, "MSG"), "")

            StrRet(0) = "0"
            StrRet(1) = StrErrMsg
            Return StrRet
        Catch ex As Exception
            Throw
        End Try
    End Function
    Private Function FnAssignToDS(ByRef DSet As DataSet, ByVal ItmName As String, ByVal ItmVal As String)
        Try


            ' Table 0 must already hold a row 0, and adding a column name the table already has
            ' throws.
            DSet.Tables(0).Columns.Add(ItmName, Type.GetType("System.String"))
            DSet.Tables(0).Rows(0).Item(ItmName) = ItmVal.ToString
        Catch ex As Exception
            Throw
        End Try
    End Function
    Property ScrXmlCaption() As String
    Property ScrXmlSchema() As String
    Function SetTagValue(ByVal XMLStr As String, ByVal TagName As String, ByVal value As String) As String

        Dim xmlDoc As New XmlDocument()
        xmlDoc.XmlResolver = Nothing

        xmlDoc.LoadXml(XMLStr)
        ' Only the first element with this tag changes; if the tag is absent, elem is Nothing and
        ' the next line throws.
        Dim elem As XmlElement = xmlDoc.GetElementsByTagName(TagName).Item(0)
        ' InnerXml parses value as markup, so text containing < or & must already be escaped or it
        ' throws.
        elem.InnerXml = value


        Return xmlDoc.InnerXml
    End Function
End Class
