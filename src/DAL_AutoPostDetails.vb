' Moves a screen record through a pending-approval cycle and a draft store. FnUpdate stages the
' screen XML as a pending entry and then writes it to the main table. FnApprove and FnReject
' settle that pending entry and then apply the outcome to the main table. FnGetView fills a grid
' from approved data, and FnDraftConf and FnGetDraft save and reload drafts. Every method reads
' and returns the shared StrLclRet array, where element 0 is the status ("-1" success, "0"
' failure) and element 1 holds payload XML or a message code.
Imports System.Data
Imports Microsoft.VisualBasic
Imports System.Configuration.ConfigurationSettings
Imports WELNONOFRW.FRW
Imports TTDataAccess.FRW
Imports DataAccess = TTDataAccess.FRW.TTDataAccess

Partial Public Class DAL_AutoPostDetails
    Dim objdraft As New TTDraft.DAL_Draft
    Dim ObjTTdll As New TTDeveloper.StrManip
    Dim objxml As New TTXMLMessage.clsXMLMessage
    Dim objWELNONOGEN As New WELNONOGEN.clsWELNONOGEN
    ''' <summary>
    ''' Pending-entry helper that every staging, approval and rejection step goes through.
    ''' </summary>
    Dim objuna As New TTUnAuthorized.TTUnAuthorized
    Dim objTxn As New DataAccess.DAComCon
    Dim ObjDB As New DataAccess.DAComCon
    Dim ColParName As Collection
    Dim ColParValue As Collection
    Dim intResult As Integer
    Dim strerrmsg As String
    ''' <summary>
    ''' Shared status array, overwritten by each helper call, so its contents are only valid until
    ''' the next method runs.
    ''' </summary>
    Dim StrLclRet(2) As String

    Public Function FnUpdate(ByVal StrUniqId As String, ByVal strMenuId As String, ByVal strMainVal As String, ByVal strOprBrId As String, _
     ByVal strCrdBy As String, ByVal strCrdDt As String, ByVal strXml As String, ByVal StrBrId As String, _
     ByVal strMode As String, ByVal StrScrId As String) As Object
        Dim intIsHisFlag As Integer

        Try

            ColParName = New Collection
            ColParValue = New Collection

            ' The history lookup runs only when the approval check returns "0"; any other status
            ' leaves the history flag at 0.
            StrLclRet = objuna.FnChkApprv(StrUniqId, strMenuId)

            'Check if this screen is History bound
            If StrLclRet(0) = "0" Then
                intIsHisFlag = FnIsHistory(StrUniqId, StrScrId, strMenuId)
            Else
                intIsHisFlag = 0
            End If

            ' A fetch status of "-1" means a pending entry already exists and is updated in place;
            ' any other status inserts a new one.
            StrLclRet = objuna.FnFetchFrmUnAuth(StrUniqId, strMenuId, strMainVal, StrBrId)

            If StrLclRet(0) = "-1" Then
                StrLclRet = objuna.FnUpdateUnAuth(StrUniqId, strMenuId, strMainVal, StrBrId, "", strXml, strCrdBy, strCrdDt)
            Else
                StrLclRet = objuna.FnInsertUnAuth(StrUniqId, strMenuId, strMainVal, StrBrId, "", strCrdBy, strCrdDt, strXml)
            End If

            ' intResult is a class field, so it is reset here so that a value from an earlier call
            ' cannot leak through when staging fails and the main table is not touched.
            intResult = 0
            If StrLclRet(0) = "-1" Then
                intResult = FnUpdateMainTab(StrUniqId, strXml, strMode, strCrdBy, strCrdDt, intIsHisFlag)
            End If

            ' The main-table write counts as success on -1 or any positive count. For example, 3
            ' gives "-1" and 0 gives "0".
            If intResult = -1 Or intResult >= 1 Then
                StrLclRet(0) = "-1"
            Else
                StrLclRet(0) = "0"
            End If

            Return StrLclRet

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Public Function FnApprove(ByVal strUniqId As String, ByVal strMenuId As String, ByVal strMainval As String, _
            ByVal StrBrId As String, ByVal strCrtdBy As String, ByVal strCrtdDt As String, ByVal strMode As String) As String()
        Dim dsCopy As New DataSet
        Dim strErrQ As String
        Dim strDetXML As String

        Try

            StrLclRet = objuna.FnApprove(strUniqId, strMenuId, strMainval, StrBrId, strCrtdBy, strCrtdDt)

            ' Status "1" means the pending entry was approved and element 1 carries its stored
            ' XML.
            If StrLclRet(0) = "1" Then
                dsCopy = ObjTTdll.FnXMLToDS(StrLclRet(1), "")
                ' The payload is nested: the first cell of the outer XML's first row holds the
                ' real detail XML, which is parsed a second time.
                dsCopy = ObjTTdll.FnXMLToDS(dsCopy.Tables(0).Rows(0)(0), "")
                strDetXML = ObjTTdll.FnDSToXML(dsCopy)
                ' Turns escaped angle brackets back into markup, because the nested XML comes back
                ' entity-encoded after the round trip.
                strDetXML = Replace(strDetXML, "&lt;", "<")
                strDetXML = Replace(strDetXML, "&gt;", ">")

                StrLclRet = FnUpdApprove(strUniqId, strDetXML, strMode, strCrtdBy, strCrtdDt)

                ' The pending entry is removed only when the main-table update reports "-1" or
                ' "2".
                If StrLclRet(0) = "-1" Or StrLclRet(0) = "2" Then
                    objuna.FnDeleteUnAuth(strUniqId, strMenuId, strMainval, StrBrId)
                End If

                If StrLclRet(0) = "-1" Then
                    strErrQ = "P003"
                Else
                    strErrQ = "E014"
                End If

            Else
                ' Maps the other approval statuses to message codes. "2" is turned into "-1" so
                ' the caller sees success, and any status not listed leaves the message code
                ' Nothing.
                If StrLclRet(0) = "2" Then
                    strErrQ = "P003"
                    StrLclRet(0) = "-1"
                ElseIf StrLclRet(0) = "3" Then
                    strErrQ = "P007"
                ElseIf StrLclRet(0) = "4" Then
                    strErrQ = "P008"
                ElseIf StrLclRet(0) = "5" Then
                    strErrQ = "P008"
                End If

            End If
            ' Replaces the payload in element 1 with the message code, so callers get only status
            ' and message.
            StrLclRet(1) = strErrQ
            Return StrLclRet

        Catch ex As Exception
            Throw ex
        End Try
    End Function
    Public Function FnReject(ByVal strUniqId As String, ByVal strMenuId As String, ByVal strMainval As String, _
        ByVal StrBrId As String, ByVal strMode As String, ByVal strScreenXml As String, ByVal strCrtdBy As String, ByVal strCrtdDt As String) As String()
        Dim strErrQ As String

        Try

            ' The main-table reject runs only when the pending reject returned "-1"; otherwise
            ' that status passes straight to the message mapping.
            StrLclRet = objuna.FnReject(strUniqId, strMenuId, strMainval, StrBrId)

            If StrLclRet(0) = "-1" Then
                StrLclRet = FnUpdReject(strUniqId, strScreenXml, strMode, strCrtdBy, strCrtdDt)
            End If

            If StrLclRet(0) = "-1" Then
                strErrQ = "P004"
            Else
                strErrQ = "E001"
            End If
            StrLclRet(1) = strErrQ
            Return StrLclRet

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' The ds argument must already hold a TBLCONTROL table with at least one row, because the grid
    ''' XML is written into it.
    ''' </summary>
    Public Function FnGetView(ByVal strUniqId As String, ByVal strMainval As String, ByRef ds As DataSet) As String()
        Dim dsCopy As New DataSet
        Dim dsRemoveCol As New DataSet
        Dim strDetXML As String
        Dim strErrQ As String

        Try
            dsCopy = FnGetAutoPostView(strUniqId, strMainval)

            If dsCopy.Tables(0).Rows.Count <> 0 Then
                If dsCopy.Tables(0).Rows(0)("Approve") = "Y" Then
                    dsCopy.Tables(0).TableName = "ITEMDET"
                    ' Works on a copy so the Approve column can be dropped from the grid XML
                    ' without changing dsCopy.
                    dsRemoveCol = dsCopy.Copy
                    dsRemoveCol.Tables(0).Columns.Remove("Approve")
                    strDetXML = ObjTTdll.FnXMLInAttrFrmt(dsRemoveCol)
                    strDetXML = Replace(strDetXML, "&lt;", "<")
                    strDetXML = Replace(strDetXML, "&gt;", ">")
                    ds.Tables("TBLCONTROL").Rows(0)("GrdBOAutoPost_GrdXml") = strDetXML

                    StrLclRet(0) = "-1"
                Else
                    strErrQ = "V017"
                    StrLclRet(0) = "0"
                End If
            Else
                strErrQ = "P019"
                StrLclRet(0) = "0"
            End If
            ' On success strErrQ was never set, so element 1 comes back as Nothing.
            StrLclRet(1) = strErrQ
            Return StrLclRet

        Catch ex As Exception
            Throw ex
        End Try
    End Function
    Public Function FnDraftConf(ByVal strUniqId As String, ByVal strMenuId As String, ByVal strMainval As String, _
    ByVal StrBrId As String, ByVal strScreenXml As String, ByVal strCrtdBy As String, ByVal strCrtdDt As String, _
    ByVal strPkId As String)
        Try

            ' Deleting before inserting replaces any draft under this key rather than adding a
            ' second one. With no declared return type, the function returns Object.
            objdraft.FnDeleteDraft(strUniqId, strPkId)
            StrLclRet = objdraft.FnInsertDraft(strUniqId, strMenuId, strMainval, StrBrId, "", strScreenXml, strCrtdBy, strCrtdDt)

            Return StrLclRet
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Public Function FnGetDraft(ByVal strUniqId As String, ByVal strPKID As String, ByRef ds As DataSet) As String()
        Dim dsCopy As New DataSet
        Dim i As Integer

        Try
            StrLclRet = objdraft.FnGetDraft(strUniqId, strPKID)
            dsCopy = ObjTTdll.FnXMLToDS(StrLclRet(1), "")

            ' With no draft rows the method leaves the Try block without a Return and so gives
            ' back Nothing.
            If dsCopy.Tables(0).Rows.Count > 0 Then
                dsCopy = ObjTTdll.FnXMLToDS(dsCopy.Tables(0).Rows(0)(0), "")
                ' Copies values by column position, so the draft's inner table must have at least
                ' as many columns, in the same order, as the first table of ds.
                For i = 0 To ds.Tables(0).Columns.Count - 1
                    ds.Tables(0).Rows(0)(i) = dsCopy.Tables(0).Rows(0)(i)
                Next
                ' Records the draft key on the screen so a later draft save targets the same
                ' entry.
                ds.Tables("TBLCONTROLDEF").Rows(0)("HDU_PK_ID") = strPKID

                Return StrLclRet
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Function

End Class
