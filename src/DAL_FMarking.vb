' Helpers for screen XML and data: one appends a localized P019 process message to an error XML
' string, one replaces the contents of the first element with a given tag, and one adds a value to
' a DataSet as a new string column. They share no state, and the two properties only store strings
' for callers.
Imports System.Xml
Imports WELNONOFRW.FRW

Public Class DAL_FMarking

    Dim _ScrXmlCaption As String
    Dim _ScrXmlSchema As String


    Public Property ScrXmlCaption() As String
        Get
            Return _ScrXmlCaption
        End Get
        Set(ByVal Value As String)
            _ScrXmlCaption = Value
        End Set
    End Property


    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal Value As String)
            _ScrXmlSchema = Value
        End Set
    End Property

#Region "FnViewSelPrdIDDet"

    ''' <summary>
    ''' StrErrMsg is passed by value, so the updated message reaches the caller only through element
    ''' 1 of the three-element result; element 2 stays Nothing.
    ''' </summary>
    Public Function FnViewSelPrdIDDet(ByVal StrErrMsg As String, ByVal StrLang As String) As String()

        Dim objtdll As New WELNONOFRW.FRW.TTDeveloper.StrManip
        Dim strRetErr(2) As String
        Dim objclsXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage

        Try
            StrErrMsg = objclsXMLMsg.FuncAppendMessage(StrErrMsg, "P019", "PROCESS", objtdll.FNReadResource("P019", StrLang, "MSG"), "")

            strRetErr(0) = "0"
            strRetErr(1) = StrErrMsg

            Return strRetErr
        Catch ex As Exception
            Throw
        End Try

    End Function

#End Region

#Region "FnAssignToDS"

    ''' <summary>
    ''' Needs table 0 to already hold a row 0; adding a column name that already exists throws.
    ''' </summary>
    Private Function FnAssignToDS(ByRef DSet As DataSet, ByVal ItmName As String, ByVal ItmVal As String)

        Try
            DSet.Tables(0).Columns.Add(ItmName, Type.GetType("System.String"))
            DSet.Tables(0).Rows(0).Item(ItmName) = ItmVal.ToString()
        Catch ex As Exception
            Throw
        End Try

    End Function

#End Region

    ''' <summary>
    ''' Only the first matching element in document order changes, e.g. tag b with value x turns
    ''' &lt;a&gt;&lt;b&gt;1&lt;/b&gt;&lt;b&gt;2&lt;/b&gt;&lt;/a&gt; into
    ''' &lt;a&gt;&lt;b&gt;x&lt;/b&gt;&lt;b&gt;2&lt;/b&gt;&lt;/a&gt;; value is parsed as markup, and
    ''' a missing tag makes the InnerXml assignment throw.
    ''' </summary>
    Public Function SetTagValue(ByVal XMLStr As String, ByVal TagName As String, ByVal value As String) As String
        Dim xmlDoc As New XmlDocument
        xmlDoc.XmlResolver = Nothing
        xmlDoc.LoadXml(XMLStr)

        'Get the XmlElement according to the specified Tagname
        Dim xmlElemToModify As XmlElement = CType(xmlDoc.GetElementsByTagName(TagName).Item(0), XmlElement)

        xmlElemToModify.InnerXml = value


        Return (xmlDoc.InnerXml)
    End Function


End Class
