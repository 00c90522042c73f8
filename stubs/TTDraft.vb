' Stand-in for the maker's framework draft store (WELNONOFRW.FRW.TTDraft.DAL_Draft): screen XML
' kept in table frw_tdraft under a generated key.
Namespace WELNONOFRW.FRW.TTDraft
    Public Class DAL_Draft

        ' "-1" with the new draft's key in slot 1.
        Public Function FnInsertDraft(ByVal strKey As String, ByVal strMenuId As String, ByVal strMainVal As String, ByVal strBrId As String, ByVal strExtra As String, _
                                      ByVal strXml As String, ByVal strCrtdBy As String, ByVal strCrtdDt As String) As String()
            Dim dt As DataTable = RunSql(strKey, "INSERT INTO frw_tdraft (menuid, mainval, brid, scrxml, crtdby, crtddt) VALUES ($1, $2, $3, $4, $5, $6) RETURNING pkid", strMenuId, strMainVal, strBrId, strXml, strCrtdBy, strCrtdDt)
            Return Reply("-1", dt.Rows(0)(0).ToString())
        End Function

        ' Slot 1: XML whose first cell holds the draft's screen XML; the table is there without a row
        ' where no draft has that key.
        Public Function FnGetDraft(ByVal strKey As String, ByVal strPkId As String) As String()
            Dim ds As New DataSet
            ds.Tables.Add(RunSql(strKey, "SELECT scrxml FROM frw_tdraft WHERE pkid::text = $1", strPkId))
            Return Reply(If(ds.Tables(0).Rows.Count > 0, "-1", "0"), New TTDeveloper.StrManip().FnDSToXML(ds))
        End Function

        Public Function FnDeleteDraft(ByVal strKey As String, ByVal strPkId As String) As String()
            Dim dt As DataTable = RunSql(strKey, "DELETE FROM frw_tdraft WHERE pkid::text = $1 RETURNING 1", strPkId)
            Return Reply(If(dt.Rows.Count > 0, "-1", "0"))
        End Function

    End Class
End Namespace
