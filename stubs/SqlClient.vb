' Stand-in for SQL Server's client (System.Data.SqlClient), which with SQL Server itself can't be
' had here: SqlBulkCopy writes into the PostgreSQL tables that stand in for SQL Server's.
Imports System.Data.Common
Imports Npgsql
Imports TTDataAccess.FRW.TTDataAccess

Namespace System.Data.SqlClient

    ' Only created as a field; nothing opens it.
    Public Class SqlConnection
    End Class

    ' Only declared as a field; nothing reads it.
    Public Class SqlDataReader
    End Class

    Public Class SqlBulkCopyColumnMapping
        Public Property SourceColumn As String
        Public Property DestinationColumn As String
    End Class

    Public Class SqlBulkCopyColumnMappingCollection
        Inherits ObjectModel.Collection(Of SqlBulkCopyColumnMapping)

        Public Overloads Function Add(ByVal strSource As String, ByVal strDestination As String) As SqlBulkCopyColumnMapping
            Dim map As New SqlBulkCopyColumnMapping() With {.SourceColumn = strSource, .DestinationColumn = strDestination}
            Add(map)
            Return map
        End Function
    End Class

    Public Class SqlBulkCopy
        Implements IDisposable

        Private ReadOnly strCnStr As String

        Public Sub New(ByVal strConnectionString As String)
            strCnStr = strConnectionString
        End Sub

        Public ReadOnly Property ColumnMappings As New SqlBulkCopyColumnMappingCollection
        Public Property DestinationTableName As String

        ' Inserts each row's mapped columns into the destination table, all rows in one
        ' transaction. A mapping whose source the reader lacks fails before anything is written; a
        ' source name in brackets is looked up without them, as SqlBulkCopy's is.
        Public Sub WriteToServer(ByVal reader As DbDataReader)
            Dim lstOrdinals As New List(Of Integer)
            For Each map As SqlBulkCopyColumnMapping In ColumnMappings
                Try
                    lstOrdinals.Add(reader.GetOrdinal(If(map.SourceColumn.StartsWith("["), map.SourceColumn.Substring(1, map.SourceColumn.Length - 2), map.SourceColumn)))
                Catch ex As IndexOutOfRangeException
                    Throw New InvalidOperationException("The given ColumnMapping does not match up with any column in the source or destination: " & map.SourceColumn, ex)
                End Try
            Next
            Dim strSql As String = "INSERT INTO " & DAComCon.QuoteName(DestinationTableName) & " (" & _
                String.Join(", ", ColumnMappings.Select(Function(m) DAComCon.QuoteName(m.DestinationColumn))) & ") VALUES (" & _
                String.Join(", ", Enumerable.Range(1, ColumnMappings.Count).Select(Function(i) "$" & i)) & ")"
            Using cn As New NpgsqlConnection(strCnStr)
                cn.Open()
                Using txn As NpgsqlTransaction = cn.BeginTransaction()
                    While reader.Read()
                        Using cmd As New NpgsqlCommand(strSql, cn, txn)
                            For Each intOrdinal As Integer In lstOrdinals
                                cmd.Parameters.Add(DAComCon.TextParam(reader.GetValue(intOrdinal)))
                            Next
                            cmd.ExecuteNonQuery()
                        End Using
                    End While
                    txn.Commit()
                End Using
            End Using
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

    End Class
End Namespace
