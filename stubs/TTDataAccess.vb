' Stand-in for the maker's data-access framework (TTDataAccess.FRW.TTDataAccess). It reaches the
' PostgreSQL database that stands in for SQL Server, through Npgsql.
Imports Npgsql
Imports System.Collections.Concurrent

Namespace TTDataAccess.FRW.TTDataAccess

    Public Class DataAccess
        Public Enum UdtDataAccessType
            SQL = 1
            OLE = 2
        End Enum

        Public Property propDBType As UdtDataAccessType
    End Class

    Public Class DAComCon

        ' Connection strings kept under the caller's key, shared by every instance.
        Private Shared ReadOnly Connections As New ConcurrentDictionary(Of String, String)

        Public Sub FuncCreateConnection(ByVal strKey As String, ByVal strCnStr As String)
            Connections(strKey) = strCnStr
        End Sub

        ' The connection string that a bulk copy is handed.
        Public Function FuncGetConnString() As String
            Return New WELNONOFRW.FRW.CBS_Config.CBS_Config().GetCnStr()
        End Function

        ' Opens a connection for a key; a key never created uses the configured connection string.
        Friend Shared Function OpenConnection(ByVal strKey As String) As NpgsqlConnection
            Dim strCnStr As String = Nothing
            If strKey Is Nothing OrElse Not Connections.TryGetValue(strKey, strCnStr) Then
                strCnStr = New WELNONOFRW.FRW.CBS_Config.CBS_Config().GetCnStr()
            End If
            Dim cn As New NpgsqlConnection(strCnStr)
            cn.Open()
            Return cn
        End Function

        ' Folds a name that the VB code gives to lower case and quotes it, as db/ declares it.
        Friend Shared Function QuoteName(ByVal strName As String) As String
            Return """" & strName.ToLowerInvariant().Replace("""", """""") & """"
        End Function

        ' A value sent as untyped text, so that the server casts it to the type that it needs.
        Friend Shared Function TextParam(ByVal objVal As Object) As NpgsqlParameter
            Dim objText As Object = DBNull.Value
            If objVal IsNot Nothing AndAlso Not IsDBNull(objVal) Then objText = Convert.ToString(objVal, Globalization.CultureInfo.InvariantCulture)
            Return New NpgsqlParameter() With {.Value = objText, .NpgsqlDbType = NpgsqlTypes.NpgsqlDbType.Unknown}
        End Function

        ' Runs the procedure (a PostgreSQL function) with the Collection's items as positional
        ' parameters and returns its result set.
        Public Function FuncSPRtnDS(ByVal strKey As String, ByVal strProcName As String, Optional ByVal colParam As Collection = Nothing) As DataSet
            Dim ds As New DataSet
            Using cn As NpgsqlConnection = OpenConnection(strKey)
                Dim lstMarks As New List(Of String)
                Using cmd As New NpgsqlCommand()
                    cmd.Connection = cn
                    If colParam IsNot Nothing Then
                        For Each objVal As Object In colParam
                            cmd.Parameters.Add(TextParam(objVal))
                            lstMarks.Add("$" & cmd.Parameters.Count)
                        Next
                    End If
                    cmd.CommandText = "SELECT * FROM " & QuoteName(strProcName) & "(" & String.Join(", ", lstMarks) & ")"
                    Using da As New NpgsqlDataAdapter(cmd)
                        da.Fill(ds)
                    End Using
                End Using
            End Using
            Return ds
        End Function

    End Class
End Namespace
