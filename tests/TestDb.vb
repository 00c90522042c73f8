Imports Npgsql

' The tests' own access to the database that the library reaches: they put rows in and read what
' the jobs wrote. Tests run one at a time, since they share its tables.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Module TestDb

    Public Function CnStr() As String
        Return New WELNONOFRW.FRW.CBS_Config.CBS_Config().GetCnStr()
    End Function

    ' Runs one statement with $1, $2 ... bound to the values, and returns its rows.
    Public Function Query(ByVal strSql As String, ByVal ParamArray values() As Object) As DataTable
        Dim dt As New DataTable
        Using cn As New NpgsqlConnection(CnStr())
            cn.Open()
            Using cmd As New NpgsqlCommand(strSql, cn)
                For Each objVal As Object In values
                    cmd.Parameters.Add(New NpgsqlParameter() With {.Value = objVal})
                Next
                Using dr As NpgsqlDataReader = cmd.ExecuteReader()
                    dt.Load(dr)
                End Using
            End Using
        End Using
        Return dt
    End Function

End Module
