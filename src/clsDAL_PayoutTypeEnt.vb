' Carries one record through staged approval, keyed by a unique id, menu id, main value and
' branch. FnUpdateRec stages the screen XML in an unauthorised store and then flags the record in
' its own table. FnApprove and FnReject settle the staged entry and delete it. FnDraftConf and
' FnGetDraft save and reload drafts, and FnGetView loads an approved record into the caller's
' DataSet. Each returns a string array with a status in element 0 and, in most methods, a message
' code in element 1. The StrLclRet and intResult fields are shared by all calls.
Imports System.Data.SqlClient

Imports System.Data.OleDb
Imports WELNONOFRW.FRW
Imports WELNONOFRW.FRW.TTDraft

Partial Public Class clsDAL_PayoutTypeEnt

#Region "Form Variable Declaration and Class Initialization"


    Dim strerrmsg As String
    Dim colParName As Collection
    Dim colParValue As Collection

    'declaring the object of the developer class of procpcfrw

    Dim objdraft As DAL_Draft
    ''' <summary>
    ''' Left Nothing here; each method that uses it assigns a new StrManip first.
    ''' </summary>
    Dim ObjTTdll As TTDeveloper.StrManip

    Dim objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
    Dim objxml As New TTXMLMessage.clsXMLMessage
    Dim objWELNONOGEN As New WELNONOGEN.clsWELNONOGEN
    Private objuna As WELNONOFRW.FRW.TTUnAuthorized.TTUnAuthorized = _
                                   New WELNONOFRW.FRW.TTUnAuthorized.TTUnAuthorized
    Dim intResult As Integer

    Dim StrLclRet(2) As String


#End Region

    Public Function FnUpdateRec(ByVal StrUniqId As String, ByVal strMenuId As String, _
     ByVal strMainVal As String, ByVal strOprBrId As String, ByVal strCrdBy As String, _
      ByVal strCrdDt As String, ByVal strXml As String, ByVal StrBrId As String, ByVal strMode As String, ByVal StrScrId As String)

        Try

            'Updating the Unauth table here.
            'If the row exists in the UnAuth table then update the string present in there or insert into the table
            ColParName = New Collection
            ColParValue = New Collection

            ObjTTdll = New TTDeveloper.StrManip

            Dim intHisNo As Integer


            ' A "0" from the approval check asks FnIsHistory for a history number; any other
            ' result uses 0.
            StrLclRet = objuna.FnChkApprv(StrUniqId, strMenuId)
            If StrLclRet(0) = "0" Then
                intHisNo = Me.FnIsHistory(StrUniqId, StrScrId, strMenuId)
            Else
                'do nothing
                intHisNo = 0
            End If

            StrLclRet = objuna.FnFetchFrmUnAuth(StrUniqId, strMenuId, strMainVal, StrBrId)

            ' "-1" here means a staged row already exists, so it is updated; otherwise a new one
            ' is inserted.
            If StrLclRet(0) = "-1" Then
                StrLclRet = objuna.FnUpdateUnAuth(StrUniqId, strMenuId, strMainVal, StrBrId, "", strXml, strCrdBy, strCrdDt)
            Else
                StrLclRet = objuna.FnInsertUnAuth(StrUniqId, strMenuId, strMainVal, StrBrId, "", strCrdBy, strCrdDt, strXml)
            End If

            ' intResult is a field, so it is reset here; without this, a failed staging step would
            ' reuse the previous call's count.
            intResult = 0
            'If the function returns -1 then insertion or updation successful in the UnAuth table
            If StrLclRet(0) = "-1" Then

                'updating the manual table 
                intResult = Me.FnUpdateManTabFlag(StrUniqId, strXml, strMode, strCrdBy, strCrdDt, intHisNo)

            End If

            ' A result of -1 or any positive count counts as success. E.g. 3 updated rows gives
            ' "-1", while 0 or -2 gives "0".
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
        Dim ds As New DataSet
        Dim strErr As String
        Try

            ObjTTdll = New TTDeveloper.StrManip

            'getting the data from unauth table and inserting into respective tables
            StrLclRet = objuna.FnApprove(strUniqId, strMenuId, strMainval, StrBrId, strCrtdBy, strCrtdDt)

            ' Only "1" means the staged XML came back in element 1; the other statuses become
            ' message codes below.
            If StrLclRet(0) = "1" Then

                ' The staged payload is XML whose first cell holds another XML document, so it is
                ' parsed twice to reach the record.
                ds = ObjTTdll.FnXMLToDS(StrLclRet(1), "")
                ds = ObjTTdll.FnXMLToDS(ds.Tables(0).Rows(0)(0), "")

                StrLclRet = FnUpdApprove(strUniqId, ObjTTdll.FnDSToXML(ds), strMode, strCrtdBy, strCrtdDt)

                ' A "2" from FnUpdApprove also removes the staged row but is reported as E014,
                ' since only "-1" maps to P003.
                If StrLclRet(0) = "-1" Or StrLclRet(0) = "2" Then
                    objuna.FnDeleteUnAuth(strUniqId, strMenuId, strMainval, StrBrId)
                End If

                If StrLclRet(0) = "-1" Then
                    strErr = "P003"
                Else
                    strErr = "E014"
                End If

            Else
                ' A "2" from the staging layer is rewritten to "-1" so callers see success. A
                ' status outside 2 to 5 leaves strErr Nothing.
                If StrLclRet(0) = "2" Then
                    strErr = "P003"
                    'error code returned is a success code - View -> P003
                    StrLclRet(0) = "-1"
                    '----------------------------------------------------------------------
                ElseIf StrLclRet(0) = "3" Then
                    strErr = "P007"
                ElseIf StrLclRet(0) = "4" Then
                    strErr = "P008"
                ElseIf StrLclRet(0) = "5" Then
                    strErr = "P008"
                End If
            End If
            ' Element 1 is overwritten with the message code, replacing whatever the called layer
            ' returned there.
            StrLclRet(1) = strErr
            Return StrLclRet

        Catch ex As Exception
            Throw ex
        End Try

    End Function

    Public Function FnReject(ByVal strUniqId As String, ByVal strMenuId As String, ByVal strMainval As String, ByVal StrBrId As String, ByVal strMode As String, ByVal strScreenXml As String, ByVal strCrtdBy As String, ByVal strCrtdDt As String) As String()
        Dim strErr As String

        Try
            StrLclRet = objuna.FnReject(strUniqId, strMenuId, strMainval, StrBrId)

            ' FnUpdReject runs only after the staging layer accepts the rejection, and its status
            ' decides the message code below.
            If StrLclRet(0) = "-1" Then
                StrLclRet = FnUpdReject(strUniqId, strScreenXml, strMode, strCrtdBy, strCrtdDt)

                'no need to check again value of strlclret(0)
                'if strlclret(0)="-1" then, during rejection, one row is successfully deleted frm the unauth table
                objuna.FnDeleteUnAuth(strUniqId, strMenuId, strMainval, StrBrId)

            End If

            If StrLclRet(0) = "-1" Then
                strErr = "P004"
            Else
                strErr = "E001"
            End If
            StrLclRet(1) = strErr

            Return StrLclRet

        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' A new DAL_Draft is made on each call and the fifth argument is passed empty. The returned
    ''' array comes straight from FnInsertDraft.
    ''' </summary>
    Public Function FnDraftConf(ByVal strUniqId As String, ByVal strMenuId As String, ByVal strMainval As String, ByVal StrBrId As String, ByVal strScreenXml As String, ByVal strCrtdBy As String, ByVal strCrtdDt As String)

        Try

            objdraft = New DAL_Draft
            StrLclRet = objdraft.FnInsertDraft(strUniqId, strMenuId, strMainval, StrBrId, "", strScreenXml, strCrtdBy, strCrtdDt)

            Return StrLclRet

        Catch ex As Exception
            Throw ex
        End Try

    End Function

    Public Function FnGetDraft(ByVal strUniqId As String, ByVal strPKID As String, ByRef ds As DataSet) As String()


        Dim objds As New DataSet
        Dim i As Integer

        Try

            objdraft = New DAL_Draft
            ObjTTdll = New TTDeveloper.StrManip

            StrLclRet = objdraft.FnGetDraft(strUniqId, strPKID)

            objds = ObjTTdll.FnXMLToDS(StrLclRet(1), "")

            ' When the stored draft has no rows, the method reaches End Function without a Return
            ' and yields Nothing.
            If objds.Tables(0).Rows.Count > 0 Then

                objds = ObjTTdll.FnXMLToDS((objds.Tables(0).Rows(0)(0)), "")

                ' Columns are copied by position, so ds.Tables(0) must have a row and no more
                ' columns than the draft, in the same order. ds must also hold a TBLCONTROLDEF
                ' table with an HDU_PK_ID column for the key written next.
                For i = 0 To ds.Tables(0).Columns.Count - 1
                    ds.Tables(0).Rows(0)(i) = objds.Tables(0).Rows(0)(i)
                Next i

                'assigning the pk_id
                ds.Tables("TBLCONTROLDEF").Rows(0)("HDU_PK_ID") = strPKID

                Return StrLclRet

            End If

        Catch ex As Exception
            Throw ex
        End Try


    End Function

    Public Function FnGetView(ByVal strUniqId As String, ByVal strMainval As String, ByRef ds As DataSet) As String()
        Dim dtCtrlDef As New DataTable
        Dim ds1 As New DataSet
        Dim ds2 As New DataSet
        Dim strErr As String

        Try

            ObjTTdll = New TTDeveloper.StrManip

            ds1 = FnGetPayOutView(strUniqId, strMainval)

            ' A row whose Approve column is "Y" is loaded. A non-"Y" row gives V017 and no row
            ' gives P019, both with status "0".
            If ds1.Tables(0).Rows.Count <> 0 Then
                If (ds1.Tables(0).Rows(0)("Approve") = "Y") Then


                    Dim strDSXml As String

                    strDSXml = ObjTTdll.FnDSToXML(ds1)
                    ds1 = ObjTTdll.FnXMLToDS(strDSXml)

                    ' Tables are copied before being added because a DataTable that already
                    ' belongs to one DataSet cannot be added to another.
                    ds2 = ds1.Copy()

                    dtCtrlDef = ds.Tables("TBLCONTROL").Copy()
                    ds2.Tables.Add(dtCtrlDef)

                    dtCtrlDef = ds.Tables("TBLCONTROLDEF").Copy()
                    ds2.Tables.Add(dtCtrlDef)

                    dtCtrlDef = ds.Tables("TBLOMTASK").Copy()
                    ds2.Tables.Add(dtCtrlDef)

                    ' ds is ByRef, so replacing it hands the caller a new DataSet holding the view
                    ' tables plus copies of TBLCONTROL, TBLCONTROLDEF and TBLOMTASK. All three
                    ' must exist in the incoming ds.
                    ds = ds2.Copy()


                    StrLclRet(0) = "-1"
                Else
                    strErr = "V017"
                    StrLclRet(0) = "0"
                End If
            Else
                strErr = "P019"
                StrLclRet(0) = "0"

            End If
            StrLclRet(1) = strErr

            Return StrLclRet

        Catch ex As Exception
            Throw ex
        End Try
    End Function

End Class
