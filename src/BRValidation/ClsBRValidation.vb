Namespace BRValidation
    ''' <summary>
    ''' Business-rule validation; the data-access classes create it and call nothing on it yet.
    ''' </summary>
    Public Class ClsBRValidation
    End Class
End Namespace
