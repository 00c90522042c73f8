Imports WELNONO.DAL_SysAdmin

' J18-J39: each upload reads Sheet1 of its own workbook (two data rows around an empty one) and
' bulk-copies the rows that its WHERE keeps, with the constants that its query adds, into its
' staging table.
Public Class UploadTests

    ''' <summary>
    ''' The request every upload gets; the checks find evUsrId in the created-by columns, evDateTime
    ''' in the created-date columns and EVBUSNSDT (2024-05-02) in the business-date columns, while
    ''' evMnuId shows up in none of them.
    ''' </summary>
    Private Const Req As String = "<DataSet><Table><evUsrId>UPU1</evUsrId><evMnuId>M9</evMnuId><evDateTime>2024-05-01 10:00</evDateTime><EVBUSNSDT>2024-05-02</EVBUSNSDT></Table></DataSet>"
    ''' <summary>
    ''' The date argument differs from both dates in Req, so a check shows which columns take it:
    ''' valuedt and the run and due dates read 2024-05-03.
    ''' </summary>
    Private Const Dt As String = "2024-05-03"

    ' A file name that no other test or run uses.
    Private Shared Function Tag(ByVal strJob As String) As String
        ' Job name plus the first eight hex digits of a GUID written without hyphens, e.g. "J18-"
        ' and eight characters, twelve in all.
        Return strJob & "-" & Guid.NewGuid().ToString("N").Substring(0, 8)
    End Function

    ' Slot 0 is "-1", and the rows whose keyCol holds key give, in the named columns ("|" between
    ' them), expected with "#" read as 1 for the first row and 2 for the second.
    Private Shared Sub Check(ByVal ret() As String, ByVal strTable As String, ByVal strKeyCol As String, ByVal strKey As String, ByVal strCols As String, ByVal strExpected As String)
        ' Tests that copy rows expect "-1" in slot 0; an empty path gives "0" instead.
        Assert.Equal("-1", ret(0))
        ' Each name is put in double quotes, so names with spaces or brackets such as "loan no"
        ' work; quoted names are case-sensitive in PostgreSQL, which is why the callers pass them
        ' in lower case.
        Dim strList As String = String.Join(", ", strCols.Split("|"c).Select(Function(n) """" & n & """"))
        ' Table and column names are concatenated because they cannot be bound; only the key goes
        ' in as $1. ORDER BY 1 sorts on the first listed column, so the row ending in "1" comes
        ' before the one ending in "2".
        Dim dt As DataTable = Query("SELECT " & strList & " FROM " & strTable & " WHERE """ & strKeyCol & """ = $1 ORDER BY 1", strKey)
        ' Each row becomes its values joined by "|", with a database null read as "", to match the
        ' expected string.
        Dim rows = dt.Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray.Select(Function(v) If(IsDBNull(v), "", CStr(v)))))
        ' Exactly two rows must come back, so the sheet's middle row, empty or filled only outside
        ' the WHERE, must not be copied; Cells("A|B") expects {"A1|B1", "A2|B2"}.
        Assert.Equal({strExpected.Replace("#", "1"), strExpected.Replace("#", "2")}, rows.ToArray())
    End Sub

    ' Runs the upload, then again on the same instance with the database out of reach: the failed
    ' copy's own error reaches the caller, and the first run's result is returned.
    Private Shared Function ThenFails(Of T)(ByVal up As T, ByVal job As Func(Of T, String())) As String()
        ' The result is cloned before the second run, so if that run writes into the same array it
        ' cannot change what is checked.
        Dim ret() As String = CType(job(up).Clone(), String())
        Dim strOld As String = Environment.GetEnvironmentVariable("WELNONO_CNSTR")
        ' Same server and login as the tests use, but a database name they expect not to exist, so
        ' opening the connection fails on the server.
        Environment.SetEnvironmentVariable("WELNONO_CNSTR", New Npgsql.NpgsqlConnectionStringBuilder(CnStr()) With {.Database = "welnono_none"}.ConnectionString)
        Try
            ' The second run must let Npgsql's own server error out, neither swallowing it nor
            ' wrapping it in another type.
            Assert.Throws(Of Npgsql.PostgresException)(Function() job(up))
        Finally
            ' Restored in Finally so the next test sees the real connection string even when the
            ' assert fails; setting a variable that was Nothing back to Nothing removes it.
            Environment.SetEnvironmentVariable("WELNONO_CNSTR", strOld)
        End Try
        Return ret
    End Function

    ' The headers ("|" between them) as the expected cells of Check: each header followed by "#".
    Private Shared Function Cells(ByVal strHeaders As String) As String
        ' "Brid|Acctid" gives "Brid#|Acctid#".
        Return String.Join("|", strHeaders.Split("|"c).Select(Function(h) h & "#"))
    End Function

    ''' <summary>
    ''' In these tests the third argument follows the workbook kind: "1" goes with an .xls book, "0"
    ''' with an .xlsx one.
    ''' </summary>
    <Fact>
    Public Sub J18_BRSUpload_Xls()
        Dim f As String = Tag("J18")
        Const Headers As String = "DAT_POST|DAT_VALUE|COD_CC_BRN_TXN|REF_CHQ_NO|COD_ACCT_NO|DAT_TXN|DEBIT|CREDIT|TXT_TXN_DESC|ClosingBalance|EFFECTS_CLEARED|DAT_CLR_EFFECT"
        Dim ret() As String = ThenFails(New DAL_BRSUpload(), Function(u) u.FnInsertData(Req, Book(Headers, True), "1", "C18", Dt, f))
        ' The sheet's columns land under their lower-cased headers; micr, tpslid and status are
        ' each the constant "1".
        Check(ret, "lon_tbrsdata", "filename", f, Headers.ToLower() & "|cycleid|valuedt|brsrundt|duedt|micr|tpslid|status", Cells(Headers) & "|C18|" & Dt & "|" & Dt & "|" & Dt & "|1|1|1")
    End Sub

    ''' <summary>
    ''' With no file path the result's slot 0 is "0", and no row carries the tag.
    ''' </summary>
    <Fact>
    Public Sub EmptyFilePath_GivesZeroAndReadsNothing()
        Dim f As String = Tag("J18")
        Assert.Equal("0", New DAL_BRSUpload().FnInsertData(Req, "", "1", "C18", Dt, f)(0))
        Assert.Equal(0, Query("SELECT * FROM lon_tbrsdata WHERE filename = $1", f).Rows.Count)
    End Sub

    ' The query also gives the posting values as literals under the sheet's own column names; the
    ' copy takes the sheet's, which come first.
    <Fact>
    Public Sub J19_BranchPosting()
        Dim f As String = Tag("J19")
        ' This writes to lon_tecsdata, as J23 does; the unique tag keeps the two tests' rows
        ' apart.
        Dim ret() As String = ThenFails(New DAL_BranchPosting(), Function(u) u.FnInsertData(Req, Book("RODebitGL|ROCreditGL|BrID|BrDebitGL|BrCreditGL|Amount|busnsdt|AcctID|Remarks|Status"), "0", "C19", Dt, f, "RD", "RC", "B19", "BD", "BC", "100", "2024-05-02", "A19", "R19"))
        Check(ret, "lon_tecsdata", "filename", f, "status|cycleid|valuedt|ecsrundt|duedt|micr|tpslid", "Status#|C19|" & Dt & "|" & Dt & "|" & Dt & "|1|1")
    End Sub

    ' The row filled only in columns outside the WHERE is not copied.
    <Fact>
    Public Sub J20_CloseAcctUp()
        Dim f As String = Tag("J20")
        Const Headers As String = "Brid|Prdid|Acctid|ClosureAllowed|AllowedTill"
        ' The middle row holds only "ClosureAllowed3" and "AllowedTill3".
        Dim ret() As String = ThenFails(New DAL_CloseAcctUp(), Function(u) u.FnInsertData(Req, Book(Headers, False, "ClosureAllowed|AllowedTill"), "0", "C20", Dt, f))
        Check(ret, "lon_tallowacctdata", "filename", f, Headers.ToLower() & "|cycleid|allowrundt|valuedt|duedt", Cells(Headers) & "|C20|" & Dt & "|" & Dt & "|" & Dt)
    End Sub

    <Fact>
    Public Sub J21_CoroacctUp_Xls()
        Dim f As String = Tag("J21")
        Dim ret() As String = ThenFails(New DAL_CoroacctUp(), Function(u) u.FnInsertData(Req, Book("Brid|Acctid|Emi_Deduction_yes|Proof_Available(Yes Proof Available/Proof will be obtained)", True), "1", "C21", Dt, f))
        ' The sheet header with brackets and a slash maps to proofavailable, and Emi_Deduction_yes
        ' maps to emi_deduction_yesorno.
        Check(ret, "lon_tcoroacctdata", "filename", f, "brid|acctid|emi_deduction_yesorno|proofavailable|crtddt|crtdby|cycleid|allowrundt|valuedt|duedt", "Brid#|Acctid#|Emi_Deduction_yes#|Proof_Available(Yes Proof Available/Proof will be obtained)#|" & Dt & "|UPU1|C21|" & Dt & "|" & Dt & "|" & Dt)
    End Sub

    <Fact>
    Public Sub J22_DiffintereUp()
        Dim f As String = Tag("J22")
        Const Headers As String = "Brid|Prdid|Acctid|Amount|Txntype"
        Dim ret() As String = ThenFails(New DAL_DiffintereUp(), Function(u) u.FnInsertData(Req, Book(Headers), "0", "C22", Dt, f))
        Check(ret, "lon_tdiffinterestdata", "filename", f, Headers.ToLower() & "|cycleid|allowrundt|valuedt|duedt", Cells(Headers) & "|C22|" & Dt & "|" & Dt & "|" & Dt)
    End Sub

    <Fact>
    Public Sub J23_ECSUpload()
        Dim f As String = Tag("J23")
        Dim ret() As String = ThenFails(New DAL_ECSUpload(), Function(u) u.FnInsertData(Req, Book("Amount|Consumercode|Branch|CustomerName|Status"), "0", "C23", Dt, f))
        ' Columns are taken out of sheet order: name comes from CustomerName and amt from Amount.
        Check(ret, "lon_tecsdata", "filename", f, "consumercode|branch|name|amt|status|cycleid|valuedt|ecsrundt|duedt|micr|tpslid", "Consumercode#|Branch#|CustomerName#|Amount#|Status#|C23|" & Dt & "|" & Dt & "|" & Dt & "|1|1")
    End Sub

    ' J24, J27, J35, J36, J37, J38: one query shape into LON_tSweepINOUTData, dated by EVBUSNSDT.
    <Theory>
    <InlineData("J24", GetType(DAL_EduCess))>
    <InlineData("J27", GetType(DAL_HighEdu))>
    <InlineData("J35", GetType(DAL_ServiceTax))>
    <InlineData("J36", GetType(DAL_SweepInOut))>
    <InlineData("J37", GetType(DAL_TDSDeposit))>
    <InlineData("J38", GetType(DAL_TDSOthers))>
    Public Sub SweepInOutUploads(ByVal strJob As String, ByVal typ As Type)
        Dim f As String = Tag(strJob)
        ' The upload is typed as Object, so FnInsertData is late-bound and one lambda serves all
        ' six types; these uploads take no date argument.
        Dim upload As Object = Activator.CreateInstance(typ)
        Dim ret() As String = ThenFails(upload, Function(u) u.FnInsertData(Req, Book("BranchName|GLHeadId|AccountNumber|Debit|Credit|ChequeNo"), "0", "C" & strJob, f))
        ' busnsdt and valuedt both come from EVBUSNSDT, and status is the constant "N".
        Check(ret, "lon_tsweepinoutdata", "filename", f, "name|branch|accountid|dramt|cramt|chequeno|busnsdt|valuedt|status", "BranchName#|GLHeadId#|AccountNumber#|Debit#|Credit#|ChequeNo#|2024-05-02|2024-05-02|N")
    End Sub

    <Fact>
    Public Sub J25_FAUpload()
        Dim strPath As String = Book("Amount|Loan No|Staff No|Name of the Employee|Narration")
        Dim ret() As String = ThenFails(New DAL_FAUpload(), Function(u) u.FnInsertData(Req, strPath, "0", "C25", Dt, Tag("J25")))
        ' This table is keyed by the workbook path rather than the tag; Book names every file by a
        ' fresh GUID, so the path is just as unique. J28, J30 and J34 do the same.
        Check(ret, "lon_tfadata", "filename", strPath, "loan no|staff no|name of the employee|amount|narration", "Loan No#|Staff No#|Name of the Employee#|Amount#|Narration#")
    End Sub

    ''' <summary>
    ''' The 24 columns shared by both J26 tests, stored under the same names in lower case.
    ''' </summary>
    Private Const PaymentHeaders As String = "FDRNO|FolioNo|DepstartDt|DepAmt|MatDt|MatAmt|ClosureType|URN|DocID|RequestDate|PaymentDate|NetAmt|PayTo|PayeeName|PayeePANNo|BankAcct|BankName|BranchName|MICR|IFSC|SchemeType|Remarks|Tat|ReasonforDelay"

    <Fact>
    Public Sub J26_FutureMarkingUpld()
        Dim f As String = Tag("J26")
        Dim ret() As String = ThenFails(New DAL_FutureMarkingUpld(), Function(u) u.FnInsertData(Req, Book(PaymentHeaders), "0", "C26", Dt, f))
        Check(ret, "dep_tpaymentfileupload", "paymentfilename", f, PaymentHeaders.ToLower() & "|cyclid|prcsdt", Cells(PaymentHeaders) & "|C26|" & Dt)
    End Sub

    <Fact>
    Public Sub J26_FutureMarkingUpld_New_Xls()
        Dim f As String = Tag("J26n")
        ' The _new variant takes two extra values, "BK1" and "RB1"; neither shows up in the
        ' checked columns, which match J26's.
        Dim ret() As String = ThenFails(New DAL_FutureMarkingUpld(), Function(u) u.FnInsertData_new(Req, Book(PaymentHeaders, True), "1", "C26n", Dt, f, "BK1", "RB1"))
        Check(ret, "dep_tpaymentfileupload", "paymentfilename", f, PaymentHeaders.ToLower() & "|cyclid|prcsdt", Cells(PaymentHeaders) & "|C26n|" & Dt)
    End Sub

    <Fact>
    Public Sub J28_LSWant()
        Dim strPath As String = Book("Branch ID|Transaction Date|Value Date|Cheque No|Description(As Per Pass Sheet)|Credit|Bank account No")
        ' busndt reads 2024-05-02, which both the argument and EVBUSNSDT carry, so this check
        ' cannot tell which of them the upload uses; oprbrid comes from "B28".
        Dim ret() As String = ThenFails(New DAL_LSWant(), Function(u) u.FnInsertData(Req, strPath, "0", "C28", Dt, Tag("J28"), "B28", "2024-05-02"))
        Check(ret, "lon_tlswant", "filename", strPath, "brid|txndt|valdt|chqno|narration|cramt|acctid|crtdby|crtddt|approved|rejected|oprbrid|busndt", "Branch ID#|Transaction Date#|Value Date#|Cheque No#|Description(As Per Pass Sheet)#|Credit#|Bank account No#|UPU1|2024-05-01 10:00|N|N|B28|2024-05-02")
    End Sub

    <Fact>
    Public Sub J29_Micrupload()
        Dim f As String = Tag("J29")
        Dim ret() As String = ThenFails(New DAL_Micrupload(), Function(u) u.FnInsertData(Req, Book("MICR|BANKNAME|BRANCHADDRESS|LOCATION"), "0", "C29", f))
        ' No date is passed here, so valuedt 2024-05-02 can only come from the request's
        ' EVBUSNSDT.
        Check(ret, "lon_tmicrdata", "filename", f, "micr|bankname|branchaddress|location|valuedt", "MICR#|BANKNAME#|BRANCHADDRESS#|LOCATION#|2024-05-02")
    End Sub

    <Fact>
    Public Sub J30_NHBClaim()
        Dim strPath As String = Book("Loan No|Amount|Narration|Debit GL")
        Dim ret() As String = ThenFails(New DAL_NHBClaim(), Function(u) u.FnInsertData(Req, strPath, "0", "C30", Dt, Tag("J30")))
        ' Created-by and created-date go under crdtby and crdtdt; approved and rejected are both
        ' "N".
        Check(ret, "lon_tnhbclaim", "filename", strPath, "acctid|amount|narration|debitgl|valuedt|crdtby|crdtdt|approved|rejected", "Loan No#|Amount#|Narration#|Debit GL#|" & Dt & "|UPU1|2024-05-01 10:00|N|N")
    End Sub

    <Fact>
    Public Sub J31_NachUpload()
        Dim f As String = Tag("J31")
        Dim ret() As String = ThenFails(New DAL_NachUpload(), Function(u) u.FnInsertData(Req, Book("AccountHolderName|ConsumerReferenceNumber|UMNRno|MandateStatus"), "0", "C31", Dt, f))
        Check(ret, "lon_tnachdata", "filename", f, "accountholdername|consumerreferencenumber|umnrno|mandatestatus|cycleid|valuedt|ecsrundt|duedt", "AccountHolderName#|ConsumerReferenceNumber#|UMNRno#|MandateStatus#|C31|" & Dt & "|" & Dt & "|" & Dt)
    End Sub

    <Fact>
    Public Sub J32_ROIupload()
        Dim f As String = Tag("J32")
        Dim ret() As String = ThenFails(New DAL_ROIupload(), Function(u) u.FnInsertData(Req, Book("LoanAccountno|Name|ExistingRoi|RecommendedRoi"), "0", "C32", Dt, f))
        Check(ret, "lon_troidata", "filename", f, "loanaccountno|name|existingroi|recommendedroi|cycleid|valuedt|ecsrundt|duedt", "LoanAccountno#|Name#|ExistingRoi#|RecommendedRoi#|C32|" & Dt & "|" & Dt & "|" & Dt)
    End Sub

    <Fact>
    Public Sub J33_ReconUpload_Add_Xls()
        Dim f As String = Tag("J33")
        Dim ret() As String = ThenFails(New DAL_ReconUpload_Add(), Function(u) u.FnInsertData(Req, Book("BrID|TransactionDt|ChequeNo|Narration|Debit|Credit|Balance", True), "1", "C33", Dt, f))
        ' valuedt is the date argument, and cycleid is listed after it.
        Check(ret, "fas_tsyvelioldgr", "filename", f, "brid|transactiondt|chequeno|narration|debit|credit|balance|valuedt|cycleid", "BrID#|TransactionDt#|ChequeNo#|Narration#|Debit#|Credit#|Balance#|" & Dt & "|C33")
    End Sub

    <Fact>
    Public Sub J34_RefinUpload()
        Dim strPath As String = Book("Brid|RefAcctNo|ClaimNo|TxnAmt|Busndate|Purpose")
        Dim ret() As String = ThenFails(New DAL_RefinUpload(), Function(u) u.FnInsertData(Req, strPath, "0", "C34", Dt, Tag("J34")))
        ' Keyed by filepath; only sheet values are checked, since no constant columns are listed.
        Check(ret, "ref_trefinblkupd", "filepath", strPath, "brid|refacctno|claimno|txnamt|busndate|purpose", "Brid#|RefAcctNo#|ClaimNo#|TxnAmt#|Busndate#|Purpose#")
    End Sub

    <Fact>
    Public Sub J39_TakeOver_Bulk()
        Dim f As String = Tag("J39")
        Dim ret() As String = ThenFails(New DAL_TakeOver_Bulk(), Function(u) u.FnInsertData(Req, Book("Branch Name|Account ID|Outstanding|Borrower Name|Borrower Mobile No|Present ROI|Bank name and ROI|Our Card Rate|Remarks|Retained"), "0", "C39", Dt, f))
        ' Keyed by fname; busndt comes from EVBUSNSDT while valuedt is the date argument.
        Check(ret, "lon_ttakeoverbulk", "fname", f, "brname|acctid|osamt|borrowername|borrowermobno|presentroi|banknameroi|ourcardrate|remarks|retained|cycleid|busndt|valuedt|approve|rejected|crtdby|crtddt", "Branch Name#|Account ID#|Outstanding#|Borrower Name#|Borrower Mobile No#|Present ROI#|Bank name and ROI#|Our Card Rate#|Remarks#|Retained#|C39|2024-05-02|" & Dt & "|N|N|UPU1|2024-05-01 10:00")
    End Sub

End Class
