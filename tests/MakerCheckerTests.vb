Imports WELNONO

' J15-J17: maker-checker records. A maker's change waits in the framework's pending store while its
' main-table row says Approve "N"; a checker approves it (values written, Approve "Y") or rejects it.
Public Class MakerCheckerTests

    ''' <summary>
    ''' Connection key handed to every call in these tests; no test registers it with
    ''' FuncCreateConnection, so wherever the call reaches DAComCon.OpenConnection the configured
    ''' connection string is used.
    ''' </summary>
    Private Const Key As String = "MKRTEST"
    ''' <summary>
    ''' The same branch goes in twice on each update call: once as the record's branch and once as a
    ''' later argument.
    ''' </summary>
    Private Const Br As String = "001"

    ''' <summary>
    ''' The prefix plus the first 10 hex digits of a new GUID, so "AP" gives a 12-character id, and
    ''' each test works on rows that no other run touches.
    ''' </summary>
    Private Shared Function NewId(ByVal strPrefix As String) As String
        Return strPrefix & Guid.NewGuid().ToString("N").Substring(0, 10)
    End Function

    ' The caller's screen DataSet: the entity's row, then TBLCONTROL and TBLCONTROLDEF.
    Private Shared Function Screen(ByVal strEntity As String, ByVal ParamArray values() As String) As DataSet
        ' Values alternate column name and value. ("AutoPostId", id, "OprtnId", "OP1") gives
        ' columns AutoPostId and OprtnId with one row {id, "OP1"}. The DataSet's name becomes the
        ' root element of GetXml.
        Dim ds As New DataSet("DataSet")
        Dim dt As DataTable = ds.Tables.Add(strEntity)
        ' Step 2 visits only the even positions, which hold the names.
        For i As Integer = 0 To values.Length - 1 Step 2
            dt.Columns.Add(values(i))
        Next
        ' With 8 values, \ 2 gives 4 cells, taken from the odd positions 1, 3, 5 and 7.
        dt.Rows.Add(Enumerable.Range(0, values.Length \ 2).Select(Function(i) values(2 * i + 1)).ToArray())
        ' FnGetView writes the approved row's XML into this grid column, which the tests read
        ' back. It needs a row to land in, so one empty row is added.
        ds.Tables.Add("TBLCONTROL").Columns.Add("GrdBOAutoPost_GrdXml")
        ds.Tables("TBLCONTROL").Rows.Add("")
        ' FnGetDraft puts the draft's key here, as DraftConf_ThenGetDraft checks.
        ds.Tables.Add("TBLCONTROLDEF").Columns.Add("HDU_PK_ID")
        ds.Tables("TBLCONTROLDEF").Rows.Add("")
        ' The PayoutType test checks that a view leaves this table's "T1" as it was.
        ds.Tables.Add("TBLOMTASK").Columns.Add("Task")
        ds.Tables("TBLOMTASK").Rows.Add("T1")
        Return ds
    End Function

    ''' <summary>
    ''' The count is taken across all branches: 1 while a change waits, 0 after it is approved or
    ''' rejected.
    ''' </summary>
    Private Shared Function Pending(ByVal strMenu As String, ByVal strMainVal As String) As Integer
        Return Query("SELECT 1 FROM frw_tunauth WHERE menuid = $1 AND mainval = $2", strMenu, strMainVal).Rows.Count
    End Function

    ' The named columns ("|" between them) of the rows with the id, "|" between values, ";" between rows.
    Private Shared Function Rows(ByVal strTable As String, ByVal strIdCol As String, ByVal strId As String, ByVal strCols As String) As String
        ' Table and column names are spliced into the SQL text, and only the id is a parameter.
        ' strCols "oprtnid|approve" becomes "SELECT oprtnid, approve …", and a row reads back as
        ' "OP1|Y".
        Dim dt As DataTable = Query("SELECT " & strCols.Replace("|", ", ") & " FROM " & strTable & " WHERE " & strIdCol & " = $1", strId)
        Return String.Join(";", dt.Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray)))
    End Function

    ' After the first approval, on a menu that keeps history: a second maker's change of one value
    ' (strOld to strNew) copies the approved row to the history table, and a checker's approval
    ' writes the new value with Approve "Y"; a further change that is rejected leaves those standing.
    Private Shared Sub ChangeApproveChangeReject(ByVal obj As Object, ByVal strUpdate As String, ByVal strMenu As String, ByVal strId As String, ByVal strXml As String, _
            ByVal strTable As String, ByVal strIdCol As String, ByVal strCols As String, ByVal strOld As String, ByVal strNew As String)
        ' This menu row is inserted only here, so the first change and approval ran on a menu with
        ' no sam_tmenumst row at all.
        Query("INSERT INTO sam_tmenumst (menuid, scrid, ishistreqd) VALUES ($1, 'S1', '1')", strMenu)
        ' This snapshot of the approved row is compared with the history table, and with itself
        ' after strOld is replaced by strNew.
        Dim strApproved As String = Rows(strTable, strIdCol, strId, strCols)
        ' CallByName lets one helper drive both FnUpdate and FnUpdateRec. The change is made by
        ' "MAKER2" and passes "M" where the first-time calls pass "N".
        CallByName(obj, strUpdate, CallType.Method, Key, strMenu, strId, Br, "MAKER2", "2026-12-03", strXml.Replace(strOld, strNew), Br, "M", "S1")
        ' The history table is the main table's name plus "hist". Equality with the joined string
        ' also means it holds exactly one row for the id.
        Assert.Equal(strApproved, Rows(strTable & "hist", strIdCol, strId, strCols))
        ' obj is Object, so FnApprove is bound late; slot 1 is the message code.
        Assert.Equal("P003", CStr(obj.FnApprove(Key, strMenu, strId, Br, "CHECKER", "2026-12-04", "M")(1)))
        ' The replace works on the joined text: "OP1|GL10|GL20|Y" becomes "OP1|GL10|GL30|Y". This
        ' holds only while strOld occurs nowhere else in the row.
        Assert.Equal(strApproved.Replace(strOld, strNew), Rows(strTable, strIdCol, strId, strCols))
        ' strXml still holds strOld, so this change, by the first maker, differs from both the
        ' approved values and the pending one before it.
        CallByName(obj, strUpdate, CallType.Method, Key, strMenu, strId, Br, "MAKER", "2026-12-05", strXml.Replace(strOld, "X"), Br, "M", "S1")
        Assert.Equal("P004", CStr(obj.FnReject(Key, strMenu, strId, Br, "M", strXml, "CHECKER", "2026-12-06")(1)))
        ' The rejected "X" never reaches the main row, which keeps the values of the last
        ' approval.
        Assert.Equal(strApproved.Replace(strOld, strNew), Rows(strTable, strIdCol, strId, strCols))
    End Sub

    <Fact>
    Public Sub AutoPost_UpdateViewApproveView()
        Dim strId As String = NewId("AP"), strMenu As String = NewId("M")
        Dim obj As New DAL_AutoPostDetails
        Dim ds As DataSet = Screen("TBLAUTOPOST", "AutoPostId", strId, "OprtnId", "OP1", "DrGLCode", "GL10", "CrGLCode", "GL20")

        ' A new id, so slot 0 "-1" means the record was created, with approve "N" until a checker
        ' acts.
        Assert.Equal("-1", CStr(obj.FnUpdate(Key, strMenu, strId, Br, "MAKER", "2026-12-01", ds.GetXml(), Br, "N", "S1")(0)))
        Assert.Equal("N", CStr(Query("SELECT approve FROM acc_tautopostdtls WHERE autopostid = $1", strId).Rows(0)(0)))
        ' A view while the change is pending gives "0" with V017; Take(2) ignores any further
        ' slots.
        Assert.Equal(New String() {"0", "V017"}, obj.FnGetView(Key, strId, ds).Take(2).ToArray())

        ' "CHECKER" differs from "MAKER", so the approval goes through and P003 comes back.
        Assert.Equal(New String() {"-1", "P003"}, obj.FnApprove(Key, strMenu, strId, Br, "CHECKER", "2026-12-02", "N").Take(2).ToArray())
        Dim row As DataRow = Query("SELECT * FROM acc_tautopostdtls WHERE autopostid = $1", strId).Rows(0)
        ' authby records the approver, and the values the maker sent are now in the main row.
        Assert.Equal(New Object() {"OP1", "GL10", "GL20", "Y", "CHECKER"}, New Object() {row("oprtnid"), row("drglcode"), row("crglcode"), row("approve"), row("authby")})
        Assert.Equal(0, Pending(strMenu, strId))

        Assert.Equal("-1", CStr(obj.FnGetView(Key, strId, ds)(0)))
        ' The approved row comes back as a single ITEMDET element with lower-case column names as
        ' attributes; approve is not among them.
        Dim item As XElement = XElement.Parse(ds.Tables("TBLCONTROL").Rows(0)("GrdBOAutoPost_GrdXml"))
        Assert.Equal("ITEMDET", item.Name.LocalName)
        Assert.Equal("GL20", item.Attribute("crglcode").Value)
        Assert.Null(item.Attribute("approve"))

        ChangeApproveChangeReject(obj, "FnUpdate", strMenu, strId, ds.GetXml(), "acc_tautopostdtls", "autopostid", "oprtnid|drglcode|crglcode|approve", "GL20", "GL30")
    End Sub

    ' A new record that the checker rejects is gone.
    <Fact>
    Public Sub AutoPost_RejectRemovesNewRecord()
        Dim strId As String = NewId("AP"), strMenu As String = NewId("M")
        Dim obj As New DAL_AutoPostDetails
        Dim strXml As String = Screen("TBLAUTOPOST", "AutoPostId", strId, "OprtnId", "OP1", "DrGLCode", "GL10", "CrGLCode", "GL20").GetXml()

        obj.FnUpdate(Key, strMenu, strId, Br, "MAKER", "2026-12-01", strXml, Br, "N", "S1")
        ' On a record that was never approved, rejection deletes the main-table row as well as the
        ' pending one.
        Assert.Equal(New String() {"-1", "P004"}, obj.FnReject(Key, strMenu, strId, Br, "N", strXml, "CHECKER", "2026-12-02").Take(2).ToArray())
        Assert.Equal(0, Query("SELECT 1 FROM acc_tautopostdtls WHERE autopostid = $1", strId).Rows.Count)
        Assert.Equal(0, Pending(strMenu, strId))
    End Sub

    ' The maker can't approve their own change (P007); with nothing pending there is nothing to
    ' approve (P008); a view of an unknown record gives P019.
    <Fact>
    Public Sub AutoPost_RefusedApprovals()
        Dim strId As String = NewId("AP"), strMenu As String = NewId("M")
        Dim obj As New DAL_AutoPostDetails
        Dim ds As DataSet = Screen("TBLAUTOPOST", "AutoPostId", strId, "OprtnId", "OP1", "DrGLCode", "GL10", "CrGLCode", "GL20")
        ' The checks run in this order: nothing exists yet (P019), then nothing is pending (P008),
        ' then the maker tries to approve their own change (P007).
        Assert.Equal(New String() {"0", "P019"}, obj.FnGetView(Key, strId, ds).Take(2).ToArray())
        Assert.Equal("P008", CStr(obj.FnApprove(Key, strMenu, strId, Br, "CHECKER", "2026-12-02", "N")(1)))
        obj.FnUpdate(Key, strMenu, strId, Br, "MAKER", "2026-12-01", ds.GetXml(), Br, "N", "S1")
        ' The refusal changes nothing: the change stays pending and the row stays "N".
        Assert.Equal("P007", CStr(obj.FnApprove(Key, strMenu, strId, Br, "MAKER", "2026-12-02", "N")(1)))
        Assert.Equal(1, Pending(strMenu, strId))
        Assert.Equal("N", CStr(Query("SELECT approve FROM acc_tautopostdtls WHERE autopostid = $1", strId).Rows(0)(0)))
    End Sub

    <Fact>
    Public Sub GLAutoPost_UpdateViewApproveViewAndReject()
        Dim strId As String = NewId("GL"), strMenu As String = NewId("M")
        Dim obj As New DAL_GLAutoPostDetails
        Dim ds As DataSet = Screen("TBLGLAUTOPOST", "GLAutoPostId", strId, "GLCode", "GL55", "DrCr", "D", "Narration", "Rent")

        Assert.Equal("-1", CStr(obj.FnUpdate(Key, strMenu, strId, Br, "MAKER", "2026-12-01", ds.GetXml(), Br, "N", "S1")(0)))
        Assert.Equal(New String() {"0", "V017"}, obj.FnGetView(Key, strId, ds).Take(2).ToArray())
        Assert.Equal(New String() {"-1", "P003"}, obj.FnApprove(Key, strMenu, strId, Br, "CHECKER", "2026-12-02", "N").Take(2).ToArray())
        Assert.Equal(0, Pending(strMenu, strId))
        Assert.Equal("-1", CStr(obj.FnGetView(Key, strId, ds)(0)))
        Assert.Equal("Rent", XElement.Parse(ds.Tables("TBLCONTROL").Rows(0)("GrdBOAutoPost_GrdXml")).Attribute("narration").Value)
        ' Both sides of the record are kept: crtdby and crtddt from the maker, authby and authdt
        ' from the checker.
        Assert.Equal(strId & "|GL55|D|Rent|Y|MAKER|2026-12-01|CHECKER|2026-12-02", Rows("acc_tglautopostdtls", "glautopostid", strId, "glautopostid|glcode|drcr|narration|approve|crtdby|crtddt|authby|authdt"))
        ChangeApproveChangeReject(obj, "FnUpdate", strMenu, strId, ds.GetXml(), "acc_tglautopostdtls", "glautopostid", "glcode|drcr|narration|approve|authby", "Rent", "Lease")

        Dim strNew As String = NewId("GL")
        ' A second record is made by putting a new id into the same screen XML.
        Dim strXml As String = ds.GetXml().Replace(strId, strNew)
        obj.FnUpdate(Key, strMenu, strNew, Br, "MAKER", "2026-12-01", strXml, Br, "N", "S1")
        Assert.Equal(New String() {"-1", "P004"}, obj.FnReject(Key, strMenu, strNew, Br, "N", strXml, "CHECKER", "2026-12-02").Take(2).ToArray())
        Assert.Equal(0, Query("SELECT 1 FROM acc_tglautopostdtls WHERE glautopostid = $1", strNew).Rows.Count)
        Assert.Equal(0, Pending(strMenu, strNew))
    End Sub

    <Fact>
    Public Sub PayoutType_UpdateViewApproveViewAndReject()
        Dim strId As String = NewId("PT"), strMenu As String = NewId("M")
        Dim obj As New clsDAL_PayoutTypeEnt
        Dim ds As DataSet = Screen("TBLPAYOUTTYPE", "PayoutTypeId", strId, "PayoutTypeDesc", "Monthly interest", "PayoutMode", "CASH")
        Dim strXml As String = ds.GetXml()

        ' FnUpdateRec is this class's counterpart of FnUpdate, with the same arguments.
        Assert.Equal("-1", CStr(obj.FnUpdateRec(Key, strMenu, strId, Br, "MAKER", "2026-12-01", strXml, Br, "N", "S1")(0)))
        Assert.Equal(New String() {"0", "V017"}, obj.FnGetView(Key, strId, ds).Take(2).ToArray())
        Assert.Equal(New String() {"-1", "P003"}, obj.FnApprove(Key, strMenu, strId, Br, "CHECKER", "2026-12-02", "N").Take(2).ToArray())
        Assert.Equal(0, Pending(strMenu, strId))
        Assert.Equal("-1", CStr(obj.FnGetView(Key, strId, ds)(0)))
        ' The lower-case name still finds PayoutTypeDesc, because a DataRow's column lookup falls
        ' back to a case-insensitive match.
        Assert.Equal("Monthly interest", CStr(ds.Tables(0).Rows(0)("payouttypedesc")))
        Assert.Equal("T1", CStr(ds.Tables("TBLOMTASK").Rows(0)("Task")))
        ' The helper gets the XML taken before the views refilled ds.
        ChangeApproveChangeReject(obj, "FnUpdateRec", strMenu, strId, strXml, "lon_tpayouttype", "payouttypeid", "payouttypedesc|payoutmode|approve|authby", "Monthly interest", "Half-yearly")

        Dim strNew As String = NewId("PT")
        strXml = Screen("TBLPAYOUTTYPE", "PayoutTypeId", strNew, "PayoutTypeDesc", "Quarterly", "PayoutMode", "CASH").GetXml()
        obj.FnUpdateRec(Key, strMenu, strNew, Br, "MAKER", "2026-12-01", strXml, Br, "N", "S1")
        Assert.Equal(New String() {"-1", "P004"}, obj.FnReject(Key, strMenu, strNew, Br, "N", strXml, "CHECKER", "2026-12-02").Take(2).ToArray())
        Assert.Equal(0, Query("SELECT 1 FROM lon_tpayouttype WHERE payouttypeid = $1", strNew).Rows.Count)
        Assert.Equal(0, Pending(strMenu, strNew))
    End Sub

    ' A saved draft comes back into the caller's DataSet, with its key in TBLCONTROLDEF.
    <Fact>
    Public Sub DraftConf_ThenGetDraft_FillsTheCallersDataSet()
        Dim strId As String = NewId("AP")
        Dim saved As DataSet = Screen("TBLAUTOPOST", "AutoPostId", strId, "OprtnId", "OP1", "DrGLCode", "GL10", "CrGLCode", "GL20")
        ' Slot 1 of the reply holds the new draft's key, which FnGetDraft takes.
        Dim ret() As String = New DAL_AutoPostDetails().FnDraftConf(Key, "M1", strId, Br, saved.GetXml(), "MAKER", "2026-12-01", "0")
        Assert.Equal("-1", CStr(ret(0)))

        ' The screen has the same columns but blank values; FnGetDraft overwrites row 0 with the
        ' saved ones.
        Dim ds As DataSet = Screen("TBLAUTOPOST", "AutoPostId", "", "OprtnId", "", "DrGLCode", "", "CrGLCode", "")
        Assert.Equal("-1", CStr(New DAL_AutoPostDetails().FnGetDraft(Key, ret(1), ds)(0)))
        Assert.Equal(New Object() {strId, "OP1", "GL10", "GL20"}, ds.Tables(0).Rows(0).ItemArray)
        Assert.Equal(ret(1), CStr(ds.Tables("TBLCONTROLDEF").Rows(0)("HDU_PK_ID")))

        ' This class's FnDraftConf takes one argument fewer. The table is named "T", yet the draft
        ' still comes back into table 0.
        Dim strPk As String = New clsDAL_PayoutTypeEnt().FnDraftConf(Key, "M2", "PT1", Br, Screen("T", "PayoutTypeId", "PT1").GetXml(), "MAKER", "2026-12-01")(1)
        ds = Screen("T", "PayoutTypeId", "")
        Assert.Equal("-1", CStr(New clsDAL_PayoutTypeEnt().FnGetDraft(Key, strPk, ds)(0)))
        Assert.Equal("PT1", CStr(ds.Tables(0).Rows(0)(0)))
    End Sub

End Class
