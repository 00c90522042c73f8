Namespace DAL_WELNONO
    ''' <summary>
    ''' The library's configuration under its own name: GetCnStr and GetDBType come from CBS_Config.
    ''' </summary>
    Public Class clsWELNONO
        Inherits WELNONOFRW.FRW.CBS_Config.CBS_Config
    End Class
End Namespace
