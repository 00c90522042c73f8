Imports System.Reflection
Imports WELNONO.SAM.DAL
Imports TTDataAccess.FRW.TTDataAccess

' J11, J12 and J14: the rules that need no database, and setup.
Public Class SamRuleTests

    Private Shared ReadOnly Asm As Assembly = GetType(ClsCommon).Assembly

    ' One row of flags: New = "1", Modify = "0", View = "1".
    Private Shared Function Flags() As DataSet
        Dim ds As New DataSet
        ds.Tables.Add("Privilages")
        For Each strName As String In {"New", "Modify", "View"}
            ds.Tables(0).Columns.Add(strName)
        Next
        ds.Tables(0).Rows.Add("1", "0", "1")
        Return ds
    End Function

    Private Shared Function Pairs(ByVal ds As DataSet) As String()
        Return ds.Tables("Table").AsEnumerable().Select(Function(r) CStr(r("Value")) & ":" & CStr(r("Name"))).ToArray()
    End Function

    ' J11: the swaps that keep the true flags give a Value/Name row for each; no rows give an empty
    ' table; a flag that is no Boolean throws.
    <Fact>
    Public Sub Swapping_KeepsTheTrueFlags()
        Dim common As New ClsCommon, menu As New ClsDAL_MenuMaster, user As New ClsDAL_UserPrivilages, role As New ClsDAL_RolePrivilages
        Dim swaps As Func(Of DataSet, DataSet)() = {AddressOf common.DataSwapping, AddressOf common.DataOthersSwapping, AddressOf menu.DataSwapping,
            AddressOf user.DataSwapping, AddressOf user.DataOthersSwapping, AddressOf role.DataSwapping}
        For Each swap In swaps
            Assert.Equal({"1:New", "1:View"}, Pairs(swap(Flags())))
            Dim dsNone As DataSet = Flags()
            dsNone.Tables(0).Rows.Clear()
            Assert.Empty(swap(dsNone).Tables("Table").Rows)
            Dim dsBad As DataSet = Flags()
            dsBad.Tables(0).Rows(0)("Modify") = "abc"
            Assert.Throws(Of InvalidCastException)(Function() swap(dsBad))
        Next
    End Sub

    ' J11: the menu master's others-swaps keep the false flags; without the row-count check an empty
    ' table throws. ClsCommon's menu swap keeps every column, and throws for no rows.
    <Fact>
    Public Sub OthersSwapping_KeepsTheFalseFlagsOrAll()
        Dim menu As New ClsDAL_MenuMaster, common As New ClsCommon
        Dim dsNone As DataSet = Flags()
        dsNone.Tables(0).Rows.Clear()
        Assert.Equal({"0:Modify"}, Pairs(menu.DataOthersSwapping(Flags())))
        Assert.Empty(menu.DataOthersSwapping(dsNone).Tables("Table").Rows)
        Assert.Equal({"0:Modify"}, Pairs(menu.DataMenuOthersSwapping(Flags())))
        Assert.Throws(Of IndexOutOfRangeException)(Function() menu.DataMenuOthersSwapping(dsNone))
        Assert.Equal({"1:New", "0:Modify", "1:View"}, Pairs(common.DataMenuOthersSwapping(Flags())))
        Assert.Throws(Of IndexOutOfRangeException)(Function() common.DataMenuOthersSwapping(dsNone))
    End Sub

    ' J11, and back: the Value/Name rows set their flags to "1" among the fifteen, the rest "0"; a
    ' name that is no flag throws.
    <Fact>
    Public Sub SwapRowToColoumn_SetsTheNamedFlags()
        Dim strRows As String = New ClsCommon().DataSwapping(Flags()).GetXml()
        Dim swaps As Func(Of String, String)() = {AddressOf New ClsDAL_RolePrivilages().SwapRowToColoumn, AddressOf New ClsDAL_UserPrivilages().SwapRowToColoumn}
        For Each swap In swaps
            Dim row As XElement = XDocument.Parse(swap(strRows)).Root.Element("Privilages")
            Assert.Equal(15, row.Elements().Count())
            Assert.Equal({"New", "View"}, row.Elements().Where(Function(e) e.Value = "1").Select(Function(e) e.Name.LocalName))
            Assert.ThrowsAny(Of ArgumentException)(Function() swap("<Dataset><Table><Value>1</Value><Name>Fly</Name></Table></Dataset>"))
        Next
    End Sub

    Private Shared Function WithMethod(ByVal strName As String) As List(Of MethodInfo)
        Dim lst = Asm.GetTypes().Select(Function(t) t.GetMethod(strName)).Where(Function(m) m IsNot Nothing).ToList()
        Assert.NotEmpty(lst)
        Return lst
    End Function

    ' J12: SetTagValue replaces the first tag's content, as markup, and throws where the tag is absent.
    <Fact>
    Public Sub SetTagValue_ReplacesTheFirstTag()
        For Each m As MethodInfo In WithMethod("SetTagValue")
            Dim obj As Object = Activator.CreateInstance(m.DeclaringType)
            Assert.Equal("<R><A><C>x</C></A><B /><A>2</A></R>", CStr(m.Invoke(obj, {"<R><A>1</A><B/><A>2</A></R>", "A", "<C>x</C>"})))
            Dim ex = Assert.Throws(Of TargetInvocationException)(Function() m.Invoke(obj, {"<R/>", "A", "x"}))
            Assert.IsType(Of NullReferenceException)(ex.InnerException)
        Next
    End Sub

    ' J12: GetTagValue gives the first tag's content as markup, "" where the tag is absent.
    <Fact>
    Public Sub GetTagValue_GivesTheFirstTag()
        For Each m As MethodInfo In WithMethod("GetTagValue")
            Dim obj As Object = Activator.CreateInstance(m.DeclaringType)
            Assert.Equal("<C>a &amp; b</C>", CStr(m.Invoke(obj, {"<R><A><C>a &amp; b</C></A><A>2</A></R>", "A"})))
            Assert.Equal("", CStr(m.Invoke(obj, {"<R/>", "A"})))
        Next
    End Sub

    Public Shared Function InitClasses() As IEnumerable(Of Object())
        Return Asm.GetTypes().Where(Function(t) t.GetMethod("FnInitComp") IsNot Nothing OrElse t.GetMethod("FuncInitComp") IsNot Nothing) _
            .SelectMany(Function(t) {New Object() {t.FullName, "1"}, New Object() {t.FullName, "2"}})
    End Function

    ' J14: FnInitComp / FuncInitComp hands the DB type set in WELNONO_DBTYPE (SQL 1, OLE 2) to the
    ' DataAccess that it sets (clsDAL_ScreenMaster, which sets none, keeps it in P_strType).
    <Theory, MemberData(NameOf(InitClasses))>
    Public Sub InitComp_SetsTheConfiguredDbType(ByVal strClass As String, ByVal strType As String)
        Dim t As Type = Asm.GetType(strClass)
        Dim obj As Object = Activator.CreateInstance(t)
        Dim strOld As String = Environment.GetEnvironmentVariable("WELNONO_DBTYPE")
        Environment.SetEnvironmentVariable("WELNONO_DBTYPE", strType)
        Try
            Call If(t.GetMethod("FnInitComp"), t.GetMethod("FuncInitComp")).Invoke(obj, Nothing)
        Finally
            Environment.SetEnvironmentVariable("WELNONO_DBTYPE", strOld)
        End Try
        Dim flags As BindingFlags = BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic
        Dim fld As FieldInfo = t.GetFields(flags).SingleOrDefault(Function(f) f.FieldType Is GetType(DataAccess))
        If fld Is Nothing Then
            Assert.Equal(strType, CStr(t.GetField("P_strType", flags).GetValue(obj)))
        Else
            Assert.Equal(CInt(strType), CInt(CType(fld.GetValue(obj), DataAccess).propDBType))
        End If
    End Sub

    ' J14: every public class can be created as a caller creates it.
    <Fact>
    Public Sub EveryPublicClass_CanBeCreated()
        Dim types = Asm.GetTypes().Where(Function(t) t.IsClass AndAlso t.IsVisible AndAlso Not t.IsAbstract AndAlso t.GetConstructor(Type.EmptyTypes) IsNot Nothing).ToList()
        Assert.True(types.Count >= 60, types.Count & " classes")
        For Each t As Type In types
            Assert.IsType(t, Activator.CreateInstance(t))
        Next
    End Sub

End Class
