Imports WELNONO.SAM.DAL

' J1-J9 and J13: the security administration lookups, through the classes as a caller creates them,
' on rows that each test puts into the database itself.
Public Class SamLookupTests

    Private Const Key As String = "SAMTEST"

    Private Shared Function Uniq() As String
        Return "T" & Guid.NewGuid().ToString("N").Substring(0, 10)
    End Function

    ' The rows that FnDSToXML wrote for a table, each as column name -> value.
    Private Shared Function Rows(ByVal strXml As String, ByVal strTable As String) As List(Of Dictionary(Of String, String))
        Return XDocument.Parse(strXml).Root.Elements(strTable).Select(Function(r) r.Elements().ToDictionary(Function(e) e.Name.LocalName, Function(e) e.Value)).ToList()
    End Function

    ' J1: both classes give every menu, with its parent.
    <Fact>
    Public Sub MenuTree_GivesTheMenus()
        Dim id As String = Uniq()
        Query("INSERT INTO sam_tmenumst (menuid, menuname, parentid, scrid) VALUES ($1, 'Top', NULL, 'S1'), ($2, 'Leaf', $1, 'S2')", id, id & "C")
        For Each strXml As String In {New ClsCommon().FnGetXMlTreeData(Key), New ClsDAL_UserPrivilages().GetXMlData(Key)}
            Dim mine = Rows(strXml, "Table").Where(Function(r) r("menuid").StartsWith(id)).ToList()
            Assert.Equal(2, mine.Count)
            Assert.Equal("Top", mine(0)("menuname"))
            Assert.Equal(id, mine(1)("parentid"))
            Assert.Equal("S2", mine(1)("scrid"))
        Next
    End Sub

    ' J2: groups and user groups, each from its own table.
    <Fact>
    Public Sub Groups_GiveGroupsAndUserGroups()
        Dim id As String = Uniq()
        Query("INSERT INTO sam_tgrpmst (grpid, grpname) VALUES ($1, 'Tellers')", id)
        Query("INSERT INTO sam_tusrgrpmst (usrgrpid, usrgrpname) VALUES ($1, 'Night shift')", id)
        Dim common As New ClsCommon
        Assert.Equal("Tellers", Rows(common.FuncGetGroups(Key), "Table").Single(Function(r) r("grpid") = id)("grpname"))
        Assert.Equal("Night shift", Rows(common.FuncUserGroups(Key), "Table").Single(Function(r) r("usrgrpid") = id)("usrgrpname"))
    End Sub

    ' J3: "-1" and the branch for a known branch, "0" for an unknown one, in both classes.
    <Fact>
    Public Sub BranchCheck_FindsTheBranch()
        Dim id As String = Uniq()
        Query("INSERT INTO sam_tbrmst (brid, brname) VALUES ($1, 'Harbour Road')", id)
        Dim entity As New clsDAL_BranchEntity
        Dim banks As New DAL_BanksysInit
        For Each ret As String() In {entity.Fn_sSelBrName(Key, id), banks.FnSAM_sViewBanksInit(Key, id, "2024-01-31")}
            Assert.Equal("-1", ret(0))
            Assert.Equal("Harbour Road", Rows(ret(1), "Table").Single()("brname"))
        Next
        Assert.Equal("0", entity.Fn_sSelBrName(Key, id & "X")(0))
        Assert.Equal("0", banks.FnSAM_sViewBanksInit(Key, id & "X", "2024-01-31")(0))
    End Sub

    ' J4: the branch's history as DETAIL with SAM_tBrMst rows, newest first, in both classes.
    <Fact>
    Public Sub BranchHistory_GivesTheBranchsRecords()
        Dim id As String = Uniq()
        Query("INSERT INTO sam_tbrmsthist (brid, brname, hisdt) VALUES ($1, 'Old name', '2023-01-01'), ($1, 'New name', '2024-01-01'), ($2, 'Other', '2024-01-01')", id, id & "X")
        Dim colParam As New Collection
        colParam.Add(id)
        For Each strXml As String In {New clsDAL_BranchEntity().FuncCUS_sGETHISTBRANDETLDisp(Key, colParam), New DAL_BanksysInit().FuncCUS_sGETHISTBRANDETLDisp(Key, colParam)}
            Assert.Equal("DETAIL", XDocument.Parse(strXml).Root.Name.LocalName)
            Assert.Equal({"New name", "Old name"}, Rows(strXml, "SAM_tBrMst").Select(Function(r) r("brname")))
        Next
    End Sub

    ' J5: the roles of a branch: "0" and XML when found, "-1" when not, in both classes.
    <Fact>
    Public Sub RoleSearch_FindsTheBranchsRoles()
        Dim id As String = Uniq()
        Query("INSERT INTO sam_trolemst (roleid, rolename, brid) VALUES ($1, 'Cashier', $2), ($3, 'Clerk', 'ELSEWHERE')", id & "R", id, id & "Q")
        Dim admin As New clsDAL_UserAdministration
        Dim change As New DAL_UserRoleChng
        For Each ret As String() In {admin.Fn_SearchUser(Key, id), change.Fn_SearchUser(Key, id)}
            Assert.Equal("0", ret(0))
            Assert.Equal("Cashier", Rows(ret(1), "Table").Single()("rolename"))
        Next
        Assert.Equal("-1", admin.Fn_SearchUser(Key, id & "X")(0))
        Assert.Equal("-1", change.Fn_SearchUser(Key, id & "X")(0))
    End Sub

    ' J6: "-1" and the user for a known user id, "0" otherwise.
    <Fact>
    Public Sub ForceLogout_ChecksTheUser()
        Dim id As String = Uniq()
        Query("INSERT INTO sam_tusrmst (usrid, usrname, brid, roleid) VALUES ($1, 'A. Teller', 'B1', 'R1')", id)
        Dim logout As New clsDAL_ForceLogout
        Dim ret As String() = logout.FnIsValidUser(Key, id)
        Assert.Equal("-1", ret(0))
        Assert.Equal("A. Teller", Rows(ret(1), "Table").Single()("usrname"))
        Assert.Equal("0", logout.FnIsValidUser(Key, id & "X")(0))
    End Sub

    ' J7: the role as DETAIL with one Table row.
    <Fact>
    Public Sub RoleSelect_GivesTheRole()
        Dim id As String = Uniq()
        Query("INSERT INTO sam_trolemst (roleid, rolename, brid) VALUES ($1, 'Supervisor', 'B7')", id)
        Dim strXml As String = New clsDAL_RoleAdministration().FuncRoleSelect(Key, id)
        Assert.Equal("DETAIL", XDocument.Parse(strXml).Root.Name.LocalName)
        Dim row = Rows(strXml, "Table").Single()
        Assert.Equal("Supervisor", row("rolename"))
        Assert.Equal("B7", row("brid"))
    End Sub

    ' J8: "0" and the screen where it exists, "-1" where not.
    <Fact>
    Public Sub ScreenCheck_FindsTheScreen()
        Dim id As String = Uniq()
        Query("INSERT INTO sam_tscrmst (scrid, scrname) VALUES ($1, 'Branch entry')", id)
        Dim screens As New clsDAL_ScreenMaster
        Dim ret As String() = screens.Fn_schkAsset(Key, id)
        Assert.Equal("0", ret(0))
        Assert.Equal("Branch entry", Rows(ret(1), "Table").Single()("scrname"))
        Assert.Equal("-1", screens.Fn_schkAsset(Key, id & "X")(0))
    End Sub

    ' J9: the operation is gone after FnDelete, and only that one.
    <Fact>
    Public Sub BusOprDelete_RemovesTheOperation()
        Dim id As String = Uniq()
        Query("INSERT INTO sam_tbusoprmst (oprtnid, oprtnname) VALUES ($1, 'Cash deposit'), ($2, 'Cash withdrawal')", id, id & "K")
        Assert.Equal("-1", New clsDAL_BusOprMaster().FnDelete(Key, id)(0))
        Assert.Equal({id & "K"}, Query("SELECT oprtnid FROM sam_tbusoprmst WHERE oprtnid LIKE $1 || '%'", id).AsEnumerable().Select(Function(r) CStr(r(0))))
    End Sub

    ' J13: "0" and the ERRMSG document with P019 and its en-US text, in both classes.
    <Fact>
    Public Sub MessageP019_IsAppendedWithItsText()
        For Each ret As String() In {New DAL_FMarking().FnViewSelPrdIDDet("", "en-US"), New DAL_ReceiptNoModification().FnViewSelPrdIDDet("", "en-US")}
            Assert.Equal("0", ret(0))
            Dim doc As XDocument = XDocument.Parse(ret(1))
            Assert.Equal("ERRMSG", doc.Root.Name.LocalName)
            Dim msg As XElement = doc.Root.Elements().Single()
            Assert.Equal("P019", msg.Attribute("CODE").Value)
            Assert.Equal("No record found", msg.Value)
        Next
    End Sub

End Class
