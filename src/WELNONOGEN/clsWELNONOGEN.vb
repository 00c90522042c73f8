Namespace WELNONOGEN
    ''' <summary>
    ''' General helpers over the request's collections, as clsXMLMessage.FuncGetXMLString fills them.
    ''' </summary>
    Public Class clsWELNONOGEN

        ''' <summary>
        ''' The value under StrName in the first of the request's collections that holds it, or ""
        ''' where none does.
        ''' </summary>
        Public Function FnRtnEntColValue(ByVal Coln() As Collection, ByVal StrName As String) As String
            If Coln Is Nothing Then Return ""
            For Each colEnt As Collection In Coln
                If colEnt IsNot Nothing AndAlso colEnt.Contains(StrName) Then
                    If IsDBNull(colEnt(StrName)) Then Return ""
                    Return colEnt(StrName)
                End If
            Next
            Return ""
        End Function

    End Class
End Namespace
