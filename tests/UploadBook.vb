Imports System.IO
Imports NPOI.HSSF.UserModel
Imports NPOI.SS.UserModel
Imports NPOI.XSSF.UserModel

' Writes the small workbooks that the upload tests hand to FnInsertData.
Public Module UploadBook

    Private ReadOnly Folder As String = Directory.CreateTempSubdirectory("welnono-uploads").FullName

    ' Sheet1 of a new .xls (Excel 8.0) or .xlsx workbook in this run's temp folder: the headers ("|"
    ' between them), a row whose cells read header & "1", a row empty but for the strOutside
    ' columns (header & "3"), and a row of header & "2".
    Public Function Book(ByVal strHeaders As String, Optional ByVal blnXls As Boolean = False, Optional ByVal strOutside As String = "") As String
        Dim wb As IWorkbook = If(blnXls, CType(New HSSFWorkbook(), IWorkbook), New XSSFWorkbook())
        Dim sh As ISheet = wb.CreateSheet("Sheet1")
        Dim headers() As String = strHeaders.Split("|"c)
        For Each r As Integer In {0, 1, 2, 3}
            Dim row As IRow = sh.CreateRow(r)
            For c As Integer = 0 To headers.Length - 1
                Dim strCell As String = If(r = 0, headers(c), headers(c) & If(r = 1, "1", If(r = 2, "3", "2")))
                If r <> 2 OrElse strOutside.Split("|"c).Contains(headers(c)) Then row.CreateCell(c).SetCellValue(strCell)
            Next
        Next
        Dim strPath As String = Path.Combine(Folder, Guid.NewGuid().ToString("N") & If(blnXls, ".xls", ".xlsx"))
        Using fs As New FileStream(strPath, FileMode.Create)
            wb.Write(fs)
        End Using
        Return strPath
    End Function

End Module
