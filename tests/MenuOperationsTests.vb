Imports WELNONO.SAM.DAL

''' <summary>
''' Both tests use ClsDAL_MenuMaster's operation flags without touching the database.
''' </summary>
Public Class MenuOperationsTests

    ' J10: the 18 flags start "0"; UpdateOperation sets "1" for each name in column 1 of the rows.
    <Fact>
    Public Sub UpdateOperation_SetsTheNamedFlags()
        Dim menu As New ClsDAL_MenuMaster
        Dim dsEmpty As DataSet = menu.BuildOperationDataset()
        ' The dataset holds one table with 18 flag columns and a single row.
        Assert.Equal(18, dsEmpty.Tables(0).Columns.Count)
        Assert.All(dsEmpty.Tables(0).Rows(0).ItemArray, Sub(v) Assert.Equal("0", CStr(v)))

        Dim dsNames As New DataSet
        dsNames.Tables.Add("Table")
        dsNames.Tables(0).Columns.Add("Value")
        dsNames.Tables(0).Columns.Add("Name")
        ' The flag name sits in the second column, Name; Value is not what selects it.
        dsNames.Tables(0).Rows.Add("1", "View")
        dsNames.Tables(0).Rows.Add("1", "Print")

        Dim doc As XDocument = XDocument.Parse(menu.UpdateOperation(dsEmpty, dsNames))
        Dim row As XElement = doc.Root.Element("Privilages")
        Assert.Equal("1", row.Element("View").Value)
        Assert.Equal("1", row.Element("Print").Value)
        ' Of the 18 flags, the 2 named ones are "1" and the other 16 stay "0".
        Assert.Equal(16, row.Elements().Count(Function(e) e.Value = "0"))
    End Sub

    ' J10: FuncSelectMenuOperations lists every flag as a Value/Name row, all "0".
    <Fact>
    Public Sub FuncSelectMenuOperations_ListsAllFlagsOff()
        ' The argument is empty; each flag comes back as one Table element, with "New" first.
        Dim doc As XDocument = XDocument.Parse(New ClsDAL_MenuMaster().FuncSelectMenuOperations(""))
        Dim rows = doc.Root.Elements("Table").ToList()
        Assert.Equal(18, rows.Count)
        Assert.Equal("New", rows(0).Element("Name").Value)
        Assert.All(rows, Sub(r) Assert.Equal("0", r.Element("Value").Value))
    End Sub

End Class
