-- Excel uploads: the staging tables that the DAL_SysAdmin upload classes bulk-copy Sheet1's rows
-- into, each with every destination column that any of their mappings writes, as text.

-- DAL_BRSUpload
CREATE TABLE lon_tbrsdata (
    dat_post text, dat_value text, cod_cc_brn_txn text, ref_chq_no text, cod_acct_no text, dat_txn text,
    debit text, credit text, txt_txn_desc text, closingbalance text, effects_cleared text, dat_clr_effect text,
    tpslid text, brsrundt text, duedt text, micr text, filename text, cycleid text, status text, valuedt text
);

-- DAL_BranchPosting and DAL_ECSUpload
CREATE TABLE lon_tecsdata (
    rodebitgl text, rocreditgl text, brid text, brdebitgl text, brcreditgl text, amount text, busnsdt text,
    acctid text, remarks text, consumercode text, branch text, name text, amt text,
    tpslid text, ecsrundt text, duedt text, micr text, filename text, cycleid text, status text, valuedt text
);

-- DAL_CloseAcctUp
CREATE TABLE lon_tallowacctdata (
    brid text, prdid text, acctid text, closureallowed text, allowedtill text,
    filename text, cycleid text, allowrundt text, valuedt text, duedt text
);

-- DAL_CoroacctUp
CREATE TABLE lon_tcoroacctdata (
    brid text, acctid text, emi_deduction_yesorno text, proofavailable text, crtddt text, crtdby text,
    filename text, cycleid text, allowrundt text, valuedt text, duedt text
);

-- DAL_DiffintereUp
CREATE TABLE lon_tdiffinterestdata (
    brid text, prdid text, acctid text, amount text, txntype text,
    filename text, cycleid text, allowrundt text, valuedt text, duedt text
);

-- DAL_EduCess, DAL_HighEdu, DAL_ServiceTax, DAL_SweepInOut, DAL_TDSDeposit and DAL_TDSOthers
CREATE TABLE lon_tsweepinoutdata (
    filename text, busnsdt text, valuedt text, status text, name text, branch text,
    accountid text, dramt text, cramt text, chequeno text
);

-- DAL_FAUpload
CREATE TABLE lon_tfadata (
    amount text, "loan no" text, "staff no" text, "name of the employee" text, narration text, filename text
);

-- DAL_FutureMarkingUpld
CREATE TABLE dep_tpaymentfileupload (
    fdrno text, foliono text, depstartdt text, depamt text, matdt text, matamt text, closuretype text,
    urn text, docid text, requestdate text, paymentdate text, netamt text, payto text, payeename text,
    payeepanno text, bankacct text, bankname text, branchname text, micr text, ifsc text, schemetype text,
    remarks text, tat text, reasonfordelay text, paymentfilename text, prcsdt text, cyclid text
);

-- DAL_LSWant
CREATE TABLE lon_tlswant (
    brid text, txndt text, valdt text, chqno text, narration text, cramt text, acctid text,
    crtdby text, crtddt text, approved text, rejected text, filename text, oprbrid text, busndt text
);

-- DAL_Micrupload
CREATE TABLE lon_tmicrdata (
    micr text, bankname text, branchaddress text, location text, valuedt text, filename text
);

-- DAL_NHBClaim
CREATE TABLE lon_tnhbclaim (
    acctid text, amount text, narration text, debitgl text, crdtby text, crdtdt text,
    approved text, rejected text, filename text, valuedt text
);

-- DAL_NachUpload
CREATE TABLE lon_tnachdata (
    consumerreferencenumber text, accountholdername text, umnrno text, mandatestatus text,
    ecsrundt text, duedt text, filename text, cycleid text, valuedt text
);

-- DAL_ROIUpload
CREATE TABLE lon_troidata (
    loanaccountno text, name text, existingroi text, recommendedroi text,
    ecsrundt text, duedt text, filename text, cycleid text, valuedt text
);

-- DAL_ReconUpload_Add
CREATE TABLE fas_tsyvelioldgr (
    brid text, transactiondt text, valuedt text, chequeno text, narration text, debit text, credit text,
    balance text, filename text, cycleid text
);

-- DAL_RefinUpload
CREATE TABLE ref_trefinblkupd (
    brid text, refacctno text, claimno text, txnamt text, busndate text, purpose text, filepath text
);

-- DAL_TakeOver_Bulk
CREATE TABLE lon_ttakeoverbulk (
    brname text, acctid text, osamt text, borrowername text, borrowermobno text, presentroi text,
    banknameroi text, ourcardrate text, remarks text, retained text, fname text, cycleid text,
    busndt text, valuedt text, approve text, rejected text, crtdby text, crtddt text
);
