' Stand-in for the maker's framework configuration class (WELNONOFRW.FRW.CBS_Config): it gives the
' connection string and the database type from this machine's settings.
Namespace WELNONOFRW.FRW.CBS_Config
    Public Class CBS_Config

        Public Const DefaultCnStr As String = "Host=localhost;Port=5432;Database=welnono;Username=postgres;Password=postgres"

        ' The connection string: setting WELNONO_CNSTR (Npgsql syntax), else a localhost default.
        Public Function GetCnStr() As String
            Dim strCnStr As String = Environment.GetEnvironmentVariable("WELNONO_CNSTR")
            If String.IsNullOrEmpty(strCnStr) Then Return DefaultCnStr
            Return strCnStr
        End Function

        ' The database type as the number string that DataAccess.propDBType takes: setting
        ' WELNONO_DBTYPE, else SQL.
        Public Function GetDBType() As String
            Dim strType As String = Environment.GetEnvironmentVariable("WELNONO_DBTYPE")
            If String.IsNullOrEmpty(strType) Then Return CStr(CInt(TTDataAccess.FRW.TTDataAccess.DataAccess.UdtDataAccessType.SQL))
            Return strType
        End Function

    End Class
End Namespace
