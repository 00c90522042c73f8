Imports System.Data

Partial Public Class clsDAL_PayoutTypeEnt

    ''' <summary>
    ''' The screen's values from its XML, in the order that the main-table functions take them,
    ''' followed by the extra values given.
    ''' </summary>
    Private Function FnScreenParams(ByVal strXml As String, ByVal ParamArray extra() As Object) As Collection
        Dim Coln() As Collection
        Dim dsScr As New DataSet
        objxml.FuncGetXMLString(strXml, Coln, dsScr, strerrmsg, "")
        ColParValue = New Collection
        For Each strName As String In New String() {"PayoutTypeId", "PayoutTypeDesc", "PayoutMode"}
            ColParValue.Add(objWELNONOGEN.FnRtnEntColValue(Coln, strName))
        Next
        For Each objVal As Object In extra
            ColParValue.Add(objVal)
        Next
        Return ColParValue
    End Function

    ''' <summary>
    ''' The number of the screen's menus that keep history; 0 where none does.
    ''' </summary>
    Private Function FnIsHistory(ByVal StrUniqId As String, ByVal StrScrId As String, ByVal strMenuId As String) As Integer
        Dim colParam As New Collection
        colParam.Add(StrScrId)
        colParam.Add(strMenuId)
        Return objTxn.FuncSPRtnDS(StrUniqId, "SAM_sIsHistReqd", colParam).Tables(0).Rows(0)(0)
    End Function

    ''' <summary>
    ''' Marks the record pending (Approve "N"), adding a new one so; with intIsHisFlag the previous
    ''' values go to the history table first. Returns the rows written.
    ''' </summary>
    Private Function FnUpdateManTabFlag(ByVal StrUniqId As String, ByVal strXml As String, ByVal strMode As String, ByVal strCrdBy As String, _
        ByVal strCrdDt As String, ByVal intIsHisFlag As Integer) As Integer
        Return objTxn.FuncSPRtnDS(StrUniqId, "LON_uPayoutTypeFlag", FnScreenParams(strXml, strCrdBy, strCrdDt, intIsHisFlag)).Tables(0).Rows(0)(0)
    End Function

    ''' <summary>
    ''' Writes the approved screen's values into the main table with Approve "Y"; "-1" on success.
    ''' </summary>
    Private Function FnUpdApprove(ByVal strUniqId As String, ByVal strXml As String, ByVal strMode As String, ByVal strCrtdBy As String, ByVal strCrtdDt As String) As String()
        StrLclRet(0) = objTxn.FuncSPRtnDS(strUniqId, "LON_uPayoutTypeApprv", FnScreenParams(strXml, strCrtdBy, strCrtdDt)).Tables(0).Rows(0)(0)
        Return StrLclRet
    End Function

    ''' <summary>
    ''' Restores the record to its approved values, or removes one that was never approved; "-1" on
    ''' success.
    ''' </summary>
    Private Function FnUpdReject(ByVal strUniqId As String, ByVal strXml As String, ByVal strMode As String, ByVal strCrtdBy As String, ByVal strCrtdDt As String) As String()
        Dim colParam As New Collection
        colParam.Add(FnScreenParams(strXml)(1))
        StrLclRet(0) = objTxn.FuncSPRtnDS(strUniqId, "LON_uPayoutTypeRej", colParam).Tables(0).Rows(0)(0)
        Return StrLclRet
    End Function

    ''' <summary>
    ''' The stored record with its Approve column.
    ''' </summary>
    Private Function FnGetPayOutView(ByVal strUniqId As String, ByVal strMainval As String) As DataSet
        Dim colParam As New Collection
        colParam.Add(strMainval)
        Return objTxn.FuncSPRtnDS(strUniqId, "LON_sPayoutTypeView", colParam)
    End Function

End Class
