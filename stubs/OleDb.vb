' Stand-in for the Jet 4.0 / ACE 12.0 Excel provider behind System.Data.OleDb, which is Windows-only.
' It loads the workbook with NPOI (.xls for Excel 8.0, .xlsx for Excel 12.0) and evaluates the query
' forms that the upload classes give: a select list of *, [Name] or Name, 'literal' As Alias and
' ? As Alias; FROM [SheetName$]; WHERE terms joined by OR, read as Jet/ACE reads them:
' [Col] Is Not Null is true where the cell is not empty, and a comparison with Null ([Col]<>Null) is
' never true.
Imports System.Collections
Imports System.Data.Common
Imports System.IO
Imports System.Text.RegularExpressions
Imports NPOI.HSSF.UserModel
Imports NPOI.SS.UserModel
Imports NPOI.XSSF.UserModel

Namespace System.Data.OleDb

    Public Class OleDbConnectionStringBuilder
        Inherits DbConnectionStringBuilder

        Public Property Provider As String
            Get
                Return If(ContainsKey("Provider"), CStr(Me("Provider")), "")
            End Get
            Set(ByVal value As String)
                Me("Provider") = value
            End Set
        End Property

        Public Property DataSource As String
            Get
                Return If(ContainsKey("Data Source"), CStr(Me("Data Source")), "")
            End Get
            Set(ByVal value As String)
                Me("Data Source") = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Unlike the real OleDbConnection, this one has no State and is not disposable. Calling Open a
    ''' second time reloads the workbook without closing the one already held, where the real class
    ''' throws because the connection is already open.
    ''' </summary>
    Public Class OleDbConnection

        Private ReadOnly csb As New OleDbConnectionStringBuilder
        Friend Workbook As IWorkbook
        Friend HasHeaders As Boolean

        Public Sub New()
        End Sub

        Public Sub New(ByVal strConnectionString As String)
            csb.ConnectionString = strConnectionString
        End Sub

        ' Loads the workbook: Excel 8.0 is .xls, Excel 12.0 is .xlsx; HDR=No names the columns F1, F2, ...
        Public Sub Open()
            Dim strProps As String = If(csb.ContainsKey("Extended Properties"), CStr(csb("Extended Properties")), "")
            HasHeaders = Not Regex.IsMatch(strProps, "HDR\s*=\s*No", RegexOptions.IgnoreCase)
            ' The Provider key is never read here, so any provider name opens the file, whereas
            ' the real class fails where the named provider is not installed on the machine.
            Using fs As New FileStream(csb.DataSource, FileMode.Open, FileAccess.Read)
                If strProps.IndexOf("Excel 8.0", StringComparison.OrdinalIgnoreCase) >= 0 Then
                    Workbook = New HSSFWorkbook(fs)
                Else
                    Workbook = New XSSFWorkbook(fs)
                End If
            End Using
        End Sub

        Public Sub Close()
            If Workbook IsNot Nothing Then Workbook.Close()
            Workbook = Nothing
        End Sub
    End Class

    Public Class OleDbParameter
        Public Property ParameterName As String
        Public Property Value As Object
    End Class

    Public Class OleDbParameterCollection
        Inherits ObjectModel.Collection(Of OleDbParameter)

        Public Function AddWithValue(ByVal strName As String, ByVal objValue As Object) As OleDbParameter
            Dim prm As New OleDbParameter() With {.ParameterName = strName, .Value = objValue}
            Add(prm)
            Return prm
        End Function
    End Class

    Public Class OleDbCommand

        Private Shared ReadOnly QueryForm As New Regex("^\s*SELECT\s+(?<list>.+?)\s+FROM\s+\[(?<sheet>[^\]]+)\$\]\s*(WHERE\s+(?<where>.*?))?\s*$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        Private Shared ReadOnly ItemForm As New Regex("^(?<expr>'(?:[^']|'')*'|\?|\*|\[[^\]]+\]|[^\s'\[\]]+)(?:\s*\bAs\s+(?<alias>\[[^\]]+\]|\S+))?$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        Private Shared ReadOnly TermForm As New Regex("(?:\[(?<col>[^\]]+)\]|(?<col>\w+))\s*(?:(?<isnot>Is\s+Not\s+Null)|<>\s*Null)", RegexOptions.IgnoreCase)

        Private ReadOnly strSql As String
        Private ReadOnly cn As OleDbConnection

        Public Sub New(ByVal strCommandText As String, ByVal connection As OleDbConnection)
            strSql = strCommandText
            cn = connection
        End Sub

        Public ReadOnly Property Parameters As New OleDbParameterCollection

        ' Splits at the commas that stand outside quotes and brackets.
        Private Shared Function SplitList(ByVal strList As String) As List(Of String)
            Dim lst As New List(Of String)
            Dim intStart As Integer = 0
            Dim blnQuote As Boolean = False
            Dim blnBracket As Boolean = False
            For i As Integer = 0 To strList.Length - 1
                Dim c As Char = strList(i)
                If c = "'"c AndAlso Not blnBracket Then
                    blnQuote = Not blnQuote
                ElseIf c = "["c AndAlso Not blnQuote Then
                    blnBracket = True
                ElseIf c = "]"c AndAlso Not blnQuote Then
                    blnBracket = False
                ElseIf c = ","c AndAlso Not blnQuote AndAlso Not blnBracket Then
                    lst.Add(strList.Substring(intStart, i - intStart).Trim())
                    intStart = i + 1
                End If
            Next
            lst.Add(strList.Substring(intStart).Trim())
            Return lst
        End Function

        Private Shared Function Unbracket(ByVal strName As String) As String
            If strName.StartsWith("[") AndAlso strName.EndsWith("]") Then Return strName.Substring(1, strName.Length - 2)
            Return strName
        End Function

        Public Function ExecuteReader() As OleDbDataReader
            Dim m As Match = QueryForm.Match(strSql)
            If Not m.Success Then Throw New NotSupportedException("Query form not supported: " & strSql)
            ' Without a prior Open, Workbook is Nothing here and this line throws
            ' NullReferenceException, whereas the real OleDbCommand throws
            ' InvalidOperationException because the connection is not open.
            Dim sheet As ISheet = cn.Workbook.GetSheet(m.Groups("sheet").Value)
            If sheet Is Nothing Then Throw New InvalidOperationException("'" & m.Groups("sheet").Value & "$' is not a valid name.")

            ' The sheet as a table of text: the first row holds the headers (with HDR).
            Dim fmt As New DataFormatter(Globalization.CultureInfo.InvariantCulture)
            Dim src As New DataTable
            Dim intFirst As Integer = sheet.FirstRowNum
            Dim hdr As IRow = sheet.GetRow(intFirst)
            Dim intCols As Integer = If(hdr Is Nothing, 0, CInt(hdr.LastCellNum))
            For c As Integer = 0 To intCols - 1
                Dim strHead As String = If(cn.HasHeaders, fmt.FormatCellValue(hdr.GetCell(c)).Trim(), "")
                src.Columns.Add(If(strHead = "" OrElse src.Columns.Contains(strHead), "F" & (c + 1), strHead))
            Next
            For r As Integer = If(cn.HasHeaders, intFirst + 1, intFirst) To sheet.LastRowNum
                Dim row As IRow = sheet.GetRow(r)
                Dim values(intCols - 1) As Object
                For c As Integer = 0 To intCols - 1
                    ' Every cell comes back as formatted text in this stub. The Jet and ACE
                    ' providers instead give numbers and dates as typed values, with each column's
                    ' type guessed from its first rows, so a reader's GetDouble or GetDateTime
                    ' that works against them fails on these string columns.
                    Dim strCell As String = If(row Is Nothing, "", fmt.FormatCellValue(row.GetCell(c)))
                    values(c) = If(strCell = "", CObj(DBNull.Value), strCell)
                Next
                src.Rows.Add(values)
            Next

            ' WHERE: a row is kept where any Is Not Null term's cell is not empty; a comparison with
            ' Null is never true.
            Dim lstWhere As New List(Of DataColumn)
            If m.Groups("where").Success Then
                Dim strRest As String = TermForm.Replace(m.Groups("where").Value, "")
                If Not Regex.IsMatch(strRest, "^(\s*OR\s*)*$", RegexOptions.IgnoreCase) Then Throw New NotSupportedException("Condition not supported: " & m.Groups("where").Value)
                For Each t As Match In TermForm.Matches(m.Groups("where").Value)
                    If Not src.Columns.Contains(t.Groups("col").Value) Then Throw New InvalidOperationException("No value given for one or more required parameters.")
                    If t.Groups("isnot").Success Then lstWhere.Add(src.Columns(t.Groups("col").Value))
                Next
            End If

            ' The select list: each output column reads a sheet column or holds a constant.
            Dim result As New DataTable
            Dim lstSources As New List(Of Object)
            Dim intParam As Integer = 0
            For Each strItem As String In SplitList(m.Groups("list").Value)
                Dim im As Match = ItemForm.Match(strItem)
                If Not im.Success Then Throw New NotSupportedException("Select item not supported: " & strItem)
                Dim strExpr As String = im.Groups("expr").Value
                Dim strAlias As String = Unbracket(im.Groups("alias").Value)
                If strExpr = "*" Then
                    For Each dc As DataColumn In src.Columns
                        result.Columns.Add(dc.ColumnName)
                        lstSources.Add(dc)
                    Next
                    Continue For
                End If
                Dim objSource As Object
                If strExpr.StartsWith("'") Then
                    objSource = strExpr.Substring(1, strExpr.Length - 2).Replace("''", "'")
                ElseIf strExpr = "?" Then
                    objSource = If(Parameters(intParam).Value, DBNull.Value)
                    intParam += 1
                Else
                    If Not src.Columns.Contains(Unbracket(strExpr)) Then Throw New InvalidOperationException("No value given for one or more required parameters.")
                    objSource = src.Columns(Unbracket(strExpr))
                    If strAlias = "" Then strAlias = CType(objSource, DataColumn).ColumnName
                End If
                If strAlias = "" Then strAlias = "Expr" & (1000 + result.Columns.Count)
                Dim strName As String = strAlias
                Dim n As Integer = 0
                While result.Columns.Contains(strName)
                    n += 1
                    strName = strAlias & n
                End While
                result.Columns.Add(strName)
                lstSources.Add(objSource)
            Next

            For Each dr As DataRow In src.Rows
                If m.Groups("where").Success AndAlso lstWhere.All(Function(dc) IsDBNull(dr(dc))) Then Continue For
                result.Rows.Add(lstSources.Select(Function(s) If(TypeOf s Is DataColumn, dr(CType(s, DataColumn)), s)).ToArray())
            Next
            Return New OleDbDataReader(result.CreateDataReader())
        End Function
    End Class

    ' The rows of a query, read forward once.
    Public Class OleDbDataReader
        Inherits DbDataReader

        Private ReadOnly rdr As DataTableReader

        Friend Sub New(ByVal reader As DataTableReader)
            rdr = reader
        End Sub

        Public Overrides Function GetOrdinal(ByVal name As String) As Integer
            Return rdr.GetOrdinal(name)
        End Function
        Public Overrides Function Read() As Boolean
            Return rdr.Read()
        End Function
        Public Overrides Function GetValue(ByVal ordinal As Integer) As Object
            Return rdr.GetValue(ordinal)
        End Function
        Public Overrides Function GetName(ByVal ordinal As Integer) As String
            Return rdr.GetName(ordinal)
        End Function
        Public Overrides ReadOnly Property FieldCount As Integer
            Get
                Return rdr.FieldCount
            End Get
        End Property
        Public Overrides Function IsDBNull(ByVal ordinal As Integer) As Boolean
            Return rdr.IsDBNull(ordinal)
        End Function
        Public Overrides Function GetValues(ByVal values() As Object) As Integer
            Return rdr.GetValues(values)
        End Function
        Public Overrides Function GetString(ByVal ordinal As Integer) As String
            Return rdr.GetString(ordinal)
        End Function
        Public Overrides Function GetFieldType(ByVal ordinal As Integer) As Type
            Return rdr.GetFieldType(ordinal)
        End Function
        Public Overrides Function GetDataTypeName(ByVal ordinal As Integer) As String
            Return rdr.GetDataTypeName(ordinal)
        End Function
        Public Overrides Function NextResult() As Boolean
            Return rdr.NextResult()
        End Function
        Public Overrides Sub Close()
            rdr.Close()
        End Sub
        Public Overrides ReadOnly Property IsClosed As Boolean
            Get
                Return rdr.IsClosed
            End Get
        End Property
        Public Overrides ReadOnly Property HasRows As Boolean
            Get
                Return rdr.HasRows
            End Get
        End Property
        Public Overrides ReadOnly Property Depth As Integer
            Get
                Return 0
            End Get
        End Property
        Public Overrides ReadOnly Property RecordsAffected As Integer
            Get
                Return -1
            End Get
        End Property
        Default Public Overrides ReadOnly Property Item(ByVal ordinal As Integer) As Object
            Get
                Return rdr(ordinal)
            End Get
        End Property
        Default Public Overrides ReadOnly Property Item(ByVal name As String) As Object
            Get
                Return rdr(name)
            End Get
        End Property
        Public Overrides Function GetEnumerator() As IEnumerator
            Return New DbEnumerator(Me)
        End Function
        Public Overrides Function GetBoolean(ByVal ordinal As Integer) As Boolean
            Return rdr.GetBoolean(ordinal)
        End Function
        Public Overrides Function GetByte(ByVal ordinal As Integer) As Byte
            Return rdr.GetByte(ordinal)
        End Function
        Public Overrides Function GetBytes(ByVal ordinal As Integer, ByVal dataOffset As Long, ByVal buffer() As Byte, ByVal bufferOffset As Integer, ByVal length As Integer) As Long
            Return rdr.GetBytes(ordinal, dataOffset, buffer, bufferOffset, length)
        End Function
        Public Overrides Function GetChar(ByVal ordinal As Integer) As Char
            Return rdr.GetChar(ordinal)
        End Function
        Public Overrides Function GetChars(ByVal ordinal As Integer, ByVal dataOffset As Long, ByVal buffer() As Char, ByVal bufferOffset As Integer, ByVal length As Integer) As Long
            Return rdr.GetChars(ordinal, dataOffset, buffer, bufferOffset, length)
        End Function
        Public Overrides Function GetDateTime(ByVal ordinal As Integer) As Date
            Return rdr.GetDateTime(ordinal)
        End Function
        Public Overrides Function GetDecimal(ByVal ordinal As Integer) As Decimal
            Return rdr.GetDecimal(ordinal)
        End Function
        Public Overrides Function GetDouble(ByVal ordinal As Integer) As Double
            Return rdr.GetDouble(ordinal)
        End Function
        Public Overrides Function GetFloat(ByVal ordinal As Integer) As Single
            Return rdr.GetFloat(ordinal)
        End Function
        Public Overrides Function GetGuid(ByVal ordinal As Integer) As Guid
            Return rdr.GetGuid(ordinal)
        End Function
        Public Overrides Function GetInt16(ByVal ordinal As Integer) As Short
            Return rdr.GetInt16(ordinal)
        End Function
        Public Overrides Function GetInt32(ByVal ordinal As Integer) As Integer
            Return rdr.GetInt32(ordinal)
        End Function
        Public Overrides Function GetInt64(ByVal ordinal As Integer) As Long
            Return rdr.GetInt64(ordinal)
        End Function
    End Class

End Namespace
