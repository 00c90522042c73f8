' Stand-in for the maker's framework maker-checker store (WELNONOFRW.FRW.TTUnAuthorized): pending
' records in table frw_tunauth, keyed by menu id, main value and branch id.

Namespace WELNONOFRW.FRW.TTUnAuthorized
    Public Class TTUnAuthorized

        ' "-1" with the count where records of the menu wait for approval, "0" where none does.
        Public Function FnChkApprv(ByVal strKey As String, ByVal strMenuId As String) As String()
            Dim lngCount As Long = RunSql(strKey, "SELECT count(*) FROM frw_tunauth WHERE menuid = $1", strMenuId).Rows(0)(0)
            Return Reply(If(lngCount > 0, "-1", "0"), CStr(lngCount))
        End Function

        ' "-1" with the pending screen XML where a record is pending, "0" where none is.
        Public Function FnFetchFrmUnAuth(ByVal strKey As String, ByVal strMenuId As String, ByVal strMainVal As String, ByVal strBrId As String) As String()
            Dim dt As DataTable = RunSql(strKey, "SELECT scrxml FROM frw_tunauth WHERE menuid = $1 AND mainval = $2 AND brid = $3", strMenuId, strMainVal, strBrId)
            If dt.Rows.Count = 0 Then Return Reply("0")
            Return Reply("-1", dt.Rows(0)(0).ToString())
        End Function

        Public Function FnInsertUnAuth(ByVal strKey As String, ByVal strMenuId As String, ByVal strMainVal As String, ByVal strBrId As String, ByVal strExtra As String, _
                                       ByVal strCrtdBy As String, ByVal strCrtdDt As String, ByVal strXml As String) As String()
            RunSql(strKey, "INSERT INTO frw_tunauth (menuid, mainval, brid, scrxml, crtdby, crtddt) VALUES ($1, $2, $3, $4, $5, $6)", strMenuId, strMainVal, strBrId, strXml, strCrtdBy, strCrtdDt)
            Return Reply("-1")
        End Function

        Public Function FnUpdateUnAuth(ByVal strKey As String, ByVal strMenuId As String, ByVal strMainVal As String, ByVal strBrId As String, ByVal strExtra As String, _
                                       ByVal strXml As String, ByVal strCrtdBy As String, ByVal strCrtdDt As String) As String()
            Dim dt As DataTable = RunSql(strKey, "UPDATE frw_tunauth SET scrxml = $4, crtdby = $5, crtddt = $6 WHERE menuid = $1 AND mainval = $2 AND brid = $3 RETURNING 1", strMenuId, strMainVal, strBrId, strXml, strCrtdBy, strCrtdDt)
            Return Reply(If(dt.Rows.Count > 0, "-1", "0"))
        End Function

        ' "1" with XML whose first cell holds the pending screen XML; "3" where the approver made
        ' the record; "4" where no record is pending.
        Public Function FnApprove(ByVal strKey As String, ByVal strMenuId As String, ByVal strMainVal As String, ByVal strBrId As String, ByVal strApprvBy As String, ByVal strApprvDt As String) As String()
            Dim dt As DataTable = RunSql(strKey, "SELECT scrxml, crtdby FROM frw_tunauth WHERE menuid = $1 AND mainval = $2 AND brid = $3", strMenuId, strMainVal, strBrId)
            If dt.Rows.Count = 0 Then Return Reply("4")
            If dt.Rows(0)("crtdby").ToString() = strApprvBy Then Return Reply("3")
            dt.Columns.Remove("crtdby")
            Dim ds As New DataSet
            ds.Tables.Add(dt)
            Return Reply("1", New TTDeveloper.StrManip().FnDSToXML(ds))
        End Function

        ' "-1" where a pending record was rejected (it is removed), "0" where none was pending.
        Public Function FnReject(ByVal strKey As String, ByVal strMenuId As String, ByVal strMainVal As String, ByVal strBrId As String) As String()
            Return FnDeleteUnAuth(strKey, strMenuId, strMainVal, strBrId)
        End Function

        Public Function FnDeleteUnAuth(ByVal strKey As String, ByVal strMenuId As String, ByVal strMainVal As String, ByVal strBrId As String) As String()
            Dim dt As DataTable = RunSql(strKey, "DELETE FROM frw_tunauth WHERE menuid = $1 AND mainval = $2 AND brid = $3 RETURNING 1", strMenuId, strMainVal, strBrId)
            Return Reply(If(dt.Rows.Count > 0, "-1", "0"))
        End Function

    End Class
End Namespace
