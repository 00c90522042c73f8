' Shared by the framework stand-ins that keep tables of their own (TTUnAuthorized, TTDraft,
' TTSeqCreator): runs one parameterised statement and shapes the String() replies.
Imports Npgsql
Imports TTDataAccess.FRW.TTDataAccess

Friend Module FrwStore

    Friend Function RunSql(ByVal strKey As String, ByVal strSql As String, ByVal ParamArray values() As Object) As DataTable
        Dim dt As New DataTable("Table")
        Using cn As NpgsqlConnection = DAComCon.OpenConnection(strKey)
            Using cmd As New NpgsqlCommand(strSql, cn)
                For Each objVal As Object In values
                    cmd.Parameters.Add(DAComCon.TextParam(objVal))
                Next
                Using dr As NpgsqlDataReader = cmd.ExecuteReader()
                    dt.Load(dr)
                End Using
            End Using
        End Using
        Return dt
    End Function

    Friend Function Reply(ByVal strCode As String, Optional ByVal strData As String = Nothing) As String()
        Dim StrRet(2) As String
        StrRet(0) = strCode
        StrRet(1) = strData
        Return StrRet
    End Function

End Module
