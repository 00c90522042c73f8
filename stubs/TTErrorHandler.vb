' Stand-in for the maker's framework error handler (WELNONOFRW.FRW.TTErrorHandler): the library
' creates it and calls nothing on it.
Namespace WELNONOFRW.FRW.TTErrorHandler
    Public Class ErrorHandler
    End Class
End Namespace
