''' <summary>
''' Form1 loads Xresults.xml into the grid with its formats, colours and footers.
''' </summary>
Public Class StatementTests

    <Fact>
    Public Sub ShowsRevenueAndExpensesWithTheirFooters()
        OnUiThread(Sub()
                       Using form As Form1 = ShowForm1()
                           Dim grid As UltraGrid = form.ugridFinancialStatements
                           Dim revenue As UltraGridRow = grid.Rows(0)
                           ' The top band holds exactly these two section rows, in this order, and
                           ' both start out expanded.
                           Assert.Equal({"Revenue", "Expenses"}, grid.Rows.All.Cast(Of UltraGridRow)().Select(Function(section) CStr(section.Cells("Description").Value)))
                           Assert.True(revenue.Expanded AndAlso grid.Rows(1).Expanded)

                           Dim children As RowsCollection = revenue.ChildBands(0).Rows
                           Dim income As UltraGridRow = Row(children, "Interest Income (4900)")
                           ' Account rows are LightGray, while a subtotal row such as Sales shows
                           ' only its Description in MintCream.
                           Assert.Equal(Color.LightGray, income.Appearance.BackColor)
                           Assert.Equal(Color.MintCream, Row(children, "Sales").Cells("Description").Appearance.BackColor)
                           ' The column still exists in the data but is kept out of view.
                           Assert.True(grid.DisplayLayout.Bands(0).Columns("AccountNumber").Hidden)
                           Assert.Equal("Month Var %", grid.DisplayLayout.Bands(1).Columns("MonthVariancePercent").Header.Caption)
                           ' This throws unless an account row's cell is on screen.
                           CellPoint(grid, income, "MonthActual")

                           ' Under Revenue: the total of its children, and the summed $ variance over
                           ' the summed budget, 700 / 71,000.
                           Dim childFooter = children.SummaryFooter().ToDictionary(Function(cell) cell.Column.Key)
                           Assert.Equal("Total Revenue", childFooter("Description").Text)
                           Assert.Equal("$71,700.00", childFooter("MonthActual").Text)
                           ' 700 / 71,000 is about 0.99%, which shows rounded to a whole percent.
                           Assert.Equal("1%", childFooter("MonthVariancePercent").Text)
                           Assert.Equal(Color.AliceBlue, childFooter("MonthActual").BackColor)

                           ' Under the top band: Revenue minus Expenses, negative footers PaleVioletRed.
                           Dim netFooter = grid.Rows.SummaryFooter().ToDictionary(Function(cell) cell.Column.Key)
                           Assert.Equal("Net Profit/(Loss)", netFooter("Description").Text)
                           ' $71,700.00 of revenue less $29,550.00 of profit means the month's
                           ' expenses total $42,150.00.
                           Assert.Equal("$29,550.00", netFooter("MonthActual").Text)
                           ' Negative amounts show in parentheses, in both currency and percent
                           ' footers.
                           Assert.Equal("$(550.00)", netFooter("MonthVarianceDollar").Text)
                           Assert.Equal(Color.PaleVioletRed, netFooter("MonthVarianceDollar").BackColor)
                           Assert.Equal("(2)%", netFooter("MonthVariancePercent").Text)
                       End Using
                   End Sub)
    End Sub

    ''' <summary>
    ''' A first table with no rows says "No Data"; a missing file shows the read error. Both leave
    ''' the grid empty.
    ''' </summary>
    <Fact>
    Public Sub LoadMistakesLeaveAnEmptyGrid()
        Dim noRows As String = IO.Path.Combine(IO.Path.GetTempPath(), "statement-no-rows")
        Dim noFile As String = IO.Path.Combine(IO.Path.GetTempPath(), "statement-no-file")
        ' Both folders may be left over from an earlier run, so the file in the second folder is
        ' deleted to make sure it is missing.
        IO.Directory.CreateDirectory(noRows)
        IO.Directory.CreateDirectory(noFile)
        IO.File.Delete(IO.Path.Combine(noFile, "Xresults.xml"))
        Using data As New DataSet
            data.ReadXml(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Xresults.xml"))
            ' Only the rows of the first table are cleared. Writing the schema keeps its columns,
            ' so the file still reads as a table that has no rows.
            data.Tables("Table").Clear()
            data.WriteXml(IO.Path.Combine(noRows, "Xresults.xml"), XmlWriteMode.WriteSchema)
        End Using

        OnUiThread(Sub()
                       Dim form As Form1 = Nothing
                       ' The form is created inside WithDialogs because its Load shows a modal
                       ' message during Show, which would otherwise block. It is assigned inside
                       ' the lambda, so it is disposed by hand below instead of in a Using block.
                       Dim messages As List(Of Form) = WithDialogs(Sub() form = ShowForm1(noRows), Click("OK"))
                       Assert.Equal("No Data", MessageText(messages.Single()))
                       Assert.Empty(form.ugridFinancialStatements.Rows.All)
                       form.Dispose()

                       messages = WithDialogs(Sub() form = ShowForm1(noFile), Click("OK"))
                       ' The read error names the missing file.
                       Assert.Contains("Xresults.xml", MessageText(messages.Single()))
                       Assert.Empty(form.ugridFinancialStatements.Rows.All)
                       form.Dispose()
                   End Sub)
    End Sub

End Class
