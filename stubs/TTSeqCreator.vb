' Stand-in for the maker's framework sequence numbers (WELNONOFRW.FRW.TTSeqCreator): the last value
' given for each purpose and branch, in table frw_tseqno; replies are XML with Value (and Changed).
Namespace WELNONOFRW.FRW.TTSeqCreator
    Public Class clsDAL_SeqCreator

        Private Shared Function ToXml(ByVal dt As DataTable) As String
            Dim ds As New DataSet
            ds.Tables.Add(dt)
            Return New TTDeveloper.StrManip().FnDSToXML(ds)
        End Function

        ' The value that would come next, without taking it.
        Public Function GetNextValue(ByVal strKey As String, ByVal strPurpose As String, ByVal strBrId As String) As String
            Return ToXml(RunSql(strKey, "SELECT (coalesce(max(lastvalue), 0) + 1)::text AS ""Value"" FROM frw_tseqno WHERE purpose = $1 AND brid = $2", strPurpose, strBrId))
        End Function

        ' Takes the value; where it is already taken, the next free one is taken instead and
        ' Changed is "1".
        Public Function SetNextValue(ByVal strKey As String, ByVal strValue As String, ByVal strPurpose As String, ByVal strBrId As String, ByVal strExtra As String) As String
            Return ToXml(RunSql(strKey, "INSERT INTO frw_tseqno AS s (purpose, brid, lastvalue) VALUES ($1, $2, $3::bigint) " & _
                                "ON CONFLICT (purpose, brid) DO UPDATE SET lastvalue = greatest(s.lastvalue + 1, EXCLUDED.lastvalue) " & _
                                "RETURNING lastvalue::text AS ""Value"", CASE WHEN lastvalue = $3::bigint THEN '0' ELSE '1' END AS ""Changed""", strPurpose, strBrId, strValue))
        End Function

    End Class
End Namespace
