' Moves a GL auto-post screen record through a pending-approval flow: FnUpdate saves the submitted
' XML as a pending entry through objuna and then writes the main table, while FnApprove and
' FnReject settle that entry and hand its XML to FnUpdApprove or FnUpdReject. FnGetView and
' FnGetDraft fill a caller's DataSet passed by reference, and FnDraftConf replaces a saved draft.
' Results travel in the instance field StrLclRet, with element 0 holding the status and "-1" taken
' as the passing case.
Imports System.Data.SqlClient
Imports System.Data
Imports System.Data.Common
Imports System
Imports WELNONOFRW
Partial Public Class DAL_GLAutoPostDetails

    Dim objdraft As New FRW.TTDraft.DAL_Draft
    Dim ObjTTdll As New FRW.TTDeveloper.StrManip
    Dim objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
    Dim objxml As New FRW.TTXMLMessage.clsXMLMessage
    Dim objWELNONOGEN As New WELNONOGEN.clsWELNONOGEN
    Dim objuna As New FRW.TTUnAuthorized.TTUnAuthorized
    Dim ObjDB As New TTDataAccess.FRW.TTDataAccess.DAComCon

    Dim ColParName As Collection
    Dim ColParValue As Collection
    Dim intResult As Integer
    Dim strerrmsg As String


    Dim StrLclRet(2) As String


    ''' <summary>
    ''' A history count comes from FnIsHistory only when FnChkApprv answers "0"; otherwise 0 is
    ''' passed. A "-1" from FnFetchFrmUnAuth updates the pending entry in place, and any other
    ''' answer inserts a new one. The main-table write runs only if that save answers "-1".
    ''' </summary>
    Public Function FnUpdate(ByVal StrUniqId As String, ByVal strMenuId As String, ByVal strMainVal As String, ByVal strOprBrId As String, ByVal strCrdBy As String, ByVal strCrdDt As String, ByVal strXml As String, ByVal StrBrId As String, ByVal strMode As String, ByVal StrScrId As String)

        Try
            Dim intHstCnt As Integer

            ColParName = New Collection
            ColParValue = New Collection


            StrLclRet = objuna.FnChkApprv(StrUniqId, strMenuId)
            If StrLclRet(0) = "0" Then
                intHstCnt = FnIsHistory(StrUniqId, StrScrId, strMenuId)
            Else
                intHstCnt = 0
            End If
            StrLclRet = objuna.FnFetchFrmUnAuth(StrUniqId, strMenuId, strMainVal, StrBrId)
            If StrLclRet(0) = "-1" Then
                StrLclRet = objuna.FnUpdateUnAuth(StrUniqId, strMenuId, strMainVal, StrBrId, "", strXml, strCrdBy, strCrdDt)
            Else
                StrLclRet = objuna.FnInsertUnAuth(StrUniqId, strMenuId, strMainVal, StrBrId, "", strCrdBy, strCrdDt, strXml)
            End If
            intResult = 0
            If StrLclRet(0) = "-1" Then
                intResult = FnUpdateMainTab(StrUniqId, strXml, strMode, strCrdBy, strCrdDt, intHstCnt)
            End If
            ' For example, 3 rows written or -1 gives "-1", while 0 gives "0", including a skipped
            ' write. Element 1 keeps the value set by the pending-store call.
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

    Public Function FnApprove(ByVal strUniqId As String, ByVal strMenuId As String, ByVal strMainval As String, ByVal StrBrId As String, ByVal strCrtdBy As String, ByVal strCrtdDt As String, ByVal strMode As String) As String()
        Dim dsTemp As New DataSet
        Dim strXmlTempNew As String
        Dim strerror As String

        Try
            StrLclRet = objuna.FnApprove(strUniqId, strMenuId, strMainval, StrBrId, strCrtdBy, strCrtdDt)
            If StrLclRet(0) = "1" Then

                ' The first cell of the approval result's first table holds the screen XML itself,
                ' so it is parsed twice: once for the wrapper and once for that cell.
                dsTemp = ObjTTdll.FnXMLToDS(StrLclRet(1))
                dsTemp = ObjTTdll.FnXMLToDS(dsTemp.Tables(0).Rows(0).Item(0))
                strXmlTempNew = ObjTTdll.FnDSToXML(dsTemp)
                ' Restores escaped angle brackets so nested XML in cell values reaches
                ' FnUpdApprove as markup; other entities stay escaped.
                strXmlTempNew = Replace(strXmlTempNew, "&lt;", "<")
                strXmlTempNew = Replace(strXmlTempNew, "&gt;", ">")

                StrLclRet = FnUpdApprove(strUniqId, strXmlTempNew, strMode, strCrtdBy, strCrtdDt)

                ' The pending entry is deleted only after "-1" or "2" from FnUpdApprove.
                If StrLclRet(0) = "-1" Or StrLclRet(0) = "2" Then

                    objuna.FnDeleteUnAuth(strUniqId, strMenuId, strMainval, StrBrId)
                End If

                If StrLclRet(0) = "-1" Then
                    strerror = "P003"
                Else
                    strerror = "E014"
                End If

            Else

                ' Refusal codes from objuna map as follows: "2" reports P003 and becomes "-1", "3"
                ' gives P007, and "4" and "5" give P008. Any other code leaves strerror unset, so
                ' element 1 becomes Nothing.
                If StrLclRet(0) = "2" Then
                    strerror = "P003"
                    StrLclRet(0) = "-1"
                ElseIf StrLclRet(0) = "3" Then
                    strerror = "P007"
                ElseIf StrLclRet(0) = "4" Then
                    strerror = "P008"
                ElseIf StrLclRet(0) = "5" Then
                    strerror = "P008"
                End If

            End If
            StrLclRet(1) = strerror
            Return StrLclRet
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' FnUpdReject runs only when objuna answers "-1". The final status picks P004 for "-1" and
    ''' E001 otherwise.
    ''' </summary>
    Public Function FnReject(ByVal strUniqId As String, ByVal strMenuId As String, ByVal strMainval As String, ByVal StrBrId As String, ByVal strMode As String, ByVal strScreenXml As String, ByVal strCrtdBy As String, ByVal strCrtdDt As String) As String()
        Try
            Dim strerror As String

            StrLclRet = objuna.FnReject(strUniqId, strMenuId, strMainval, StrBrId)
            If StrLclRet(0) = "-1" Then
                StrLclRet = FnUpdReject(strUniqId, strScreenXml, strMode, strCrtdBy, strCrtdDt)
            End If
            If StrLclRet(0) = "-1" Then
                strerror = "P004"
            Else
                strerror = "E001"
            End If
            StrLclRet(1) = strerror
            Return StrLclRet
        Catch ex As Exception
            Throw ex
        End Try


    End Function

    ''' <summary>
    ''' ds must already hold a TBLCONTROL table with a row and a GrdBOAutoPost_GrdXml column. No
    ''' rows gives P019, and a first row not marked "Y" gives V017; both return "0".
    ''' </summary>
    Public Function FnGetView(ByVal strUniqId As String, ByVal strMainval As String, ByRef ds As DataSet) As String()
        Dim dsnew As New DataSet
        Dim dsnew1 As New DataSet
        Dim strXmlnew As String
        Dim strerror As String


        Try
            dsnew = FnGetAutoPostView(strUniqId, strMainval)
            If dsnew.Tables(0).Rows.Count <> 0 Then
                If dsnew.Tables(0).Rows(0).Item("Approve") = "Y" Then

                    dsnew.Tables(0).TableName = "ITEMDET"

                    ' Approve is dropped from the copy only, so it stays out of the grid XML while
                    ' dsnew keeps it.
                    dsnew1 = dsnew.Copy()
                    dsnew1.Tables(0).Columns.Remove("Approve")
                    strXmlnew = ObjTTdll.FnXMLInAttrFrmt(dsnew1)
                    strXmlnew = Replace(strXmlnew, "&lt;", "<")
                    strXmlnew = Replace(strXmlnew, "&gt;", ">")
                    ds.Tables("TBLCONTROL").Rows(0).Item("GrdBOAutoPost_GrdXml") = strXmlnew
                    StrLclRet(0) = "-1"
                Else
                    strerror = "V017"
                    StrLclRet(0) = "0"
                End If
            Else
                strerror = "P019"
                StrLclRet(0) = "0"
            End If
            StrLclRet(1) = strerror
            Return StrLclRet
        Catch ex As Exception

            Throw ex
        End Try

    End Function

    Public Function FnDraftConf(ByVal strUniqId As String, ByVal strMenuId As String, ByVal strMainval As String, ByVal StrBrId As String, ByVal strScreenXml As String, ByVal strCrtdBy As String, ByVal strCrtdDt As String, ByVal strPkId As String)
        Try
            objdraft.FnDeleteDraft(strUniqId, strPkId)
            StrLclRet = objdraft.FnInsertDraft(strUniqId, strMenuId, strMainval, StrBrId, "", strScreenXml, strCrtdBy, strCrtdDt)
            Return StrLclRet
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Values go into the first row of ds.Tables(0) by column position, so the draft's first table
    ''' needs at least as many columns in the same order. With no draft rows, no Return runs and the
    ''' result is Nothing.
    ''' </summary>
    Public Function FnGetDraft(ByVal strUniqId As String, ByVal strPKID As String, ByRef ds As DataSet) As String()
        Dim ds1 As New DataSet
        Dim i As Integer
        Try
            StrLclRet = objdraft.FnGetDraft(strUniqId, strPKID)
            ds1 = ObjTTdll.FnXMLToDS(StrLclRet(1))
            If ds1.Tables(0).Rows.Count > 0 Then
                ds1 = ObjTTdll.FnXMLToDS(ds1.Tables(0).Rows(0).Item(0))

                For i = 0 To ds.Tables(0).Columns.Count - 1
                    ds.Tables(0).Rows(0).Item(i) = ds1.Tables(0).Rows(0).Item(i)
                Next
                ds.Tables("TBLCONTROLDEF").Rows(0).Item("HDU_PK_ID") = strPKID
                Return StrLclRet
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Function


End Class
