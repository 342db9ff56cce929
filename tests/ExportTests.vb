''' <summary>
''' Excel Export... writes the visible rows and columns to a real .xls.
''' </summary>
Public Class ExportTests

    <Fact>
    Public Sub WritesVisibleRowsAndColumnsInDisplayOrder()
        Dim fileName As String = IO.Path.Combine(IO.Path.GetTempPath(), "statement-export.xls")
        Dim collapsedFileName As String = IO.Path.Combine(IO.Path.GetTempPath(), "statement-export-collapsed.xls")
        ' File.Delete does nothing when the file is absent. Clearing both files first means the
        ' Exists check and the reads below see only what this run wrote.
        IO.File.Delete(fileName)
        IO.File.Delete(collapsedFileName)
        OnUiThread(Sub()
                       Using form As Form1 = ShowForm1()
                           Row(form.ugridFinancialStatements.Rows(0).ChildBands(0).Rows, "Sales").Expanded = True
                           Dim columns As ColumnsCollection = form.ugridFinancialStatements.DisplayLayout.Bands(0).Columns
                           ' Giving Year Actual the visible position Month Actual holds puts it in
                           ' that slot and pushes Month Actual one place right, so the export must
                           ' follow display order rather than column order.
                           columns("YearActual").Header.VisiblePosition = columns("MonthActual").Header.VisiblePosition
                           WithDialogs(AddressOf form.btnExcelExport.PerformClick, Click("Cancel"))
                           Assert.False(IO.File.Exists(fileName))
                           WithDialogs(AddressOf form.btnExcelExport.PerformClick, SaveAs(fileName))
                           ' Sales stays expanded under the collapsed Revenue, whose rows are all hidden.
                           form.ugridFinancialStatements.Rows(0).Expanded = False
                           WithDialogs(AddressOf form.btnExcelExport.PerformClick, SaveAs(collapsedFileName))
                       End Using
                   End Sub)

        ' The files are read only after the UI thread has ended and the form has been disposed.
        Using stream As New IO.FileStream(fileName, IO.FileMode.Open)
            Dim sheet As NPOI.SS.UserModel.ISheet = New NPOI.HSSF.UserModel.HSSFWorkbook(stream).GetSheet("IncomeStatement")
            ' Row 1 holds the title and row 2 holds the date, both in column 2. Account rows start
            ' at row 4.
            Assert.Equal("Income Statement", sheet.GetRow(1).GetCell(2).StringCellValue)
            Assert.True(Date.TryParse(sheet.GetRow(2).GetCell(2).StringCellValue, Nothing))
            Dim first As NPOI.SS.UserModel.IRow = sheet.GetRow(4)
            Assert.Equal("Revenue", first.GetCell(0).StringCellValue)
            ' Year Actual, moved before Month Actual, comes first.
            Assert.Equal(757500.0, first.GetCell(1).NumericCellValue)
            Assert.Equal(71700.0, first.GetCell(2).NumericCellValue)
            ' Description and the twelve figures; AccountNumber and the other hidden columns are left out.
            Assert.Equal(13, first.LastCellNum)
            Assert.Equal({"Revenue", "Sales", "Product Sales (4000)", "Service Sales (4100)", "Interest Income (4900)",
                          "Expenses", "Operating Expenses", "Interest Expense (7000)"}, Descriptions(sheet))
        End Using
        Using stream As New IO.FileStream(collapsedFileName, IO.FileMode.Open)
            Dim sheet As NPOI.SS.UserModel.ISheet = New NPOI.HSSF.UserModel.HSSFWorkbook(stream).GetSheet("IncomeStatement")
            Assert.Equal({"Revenue", "Expenses", "Operating Expenses", "Interest Expense (7000)"}, Descriptions(sheet))
        End Using
    End Sub

    Private Function Descriptions(ByVal sheet As NPOI.SS.UserModel.ISheet) As List(Of String)
        ' Rows 4 through LastRowNum are read. For example, if LastRowNum is 11, the range starts
        ' at 4 with 11 − 3 = 8 items, which covers rows 4 to 11.
        Return Enumerable.Range(4, sheet.LastRowNum - 3).Select(Function(index) sheet.GetRow(index).GetCell(0).StringCellValue).ToList()
    End Function

End Class
