''' <summary>
''' Print... goes through Page Setup and a preview to the default printer (the PDF printer
''' that .ci/run sets up, which writes to $HOME/PDF).
''' </summary>
Public Class PrintTests

    ''' <summary>
    ''' PDFs are looked for in the PDF folder under the HOME environment variable.
    ''' </summary>
    Private ReadOnly m_PdfFolder As String = IO.Path.Combine(Environment.GetEnvironmentVariable("HOME"), "PDF")

    <Fact>
    Public Sub PreviewThenYesPrintsTheGridWithHeaderAndFooter()
        ' Only PDFs written from one second before this moment count, so older files in the folder
        ' are ignored.
        Dim started As Date = Date.Now
        OnUiThread(Sub()
                       Using form As Form1 = ShowForm1()
                           ' The answers go in order to Page Setup, then the preview (closed),
                           ' then the confirmation message.
                           Dim dialogs As List(Of Form) = WithDialogs(AddressOf form.btnPrint.PerformClick, Click("OK"), Click("Close"), Click("Yes"))
                           Assert.IsType(Of PrintPreviewDialog)(dialogs(1))
                           Assert.Equal("Do you wish to print?", MessageText(dialogs(2)))
                       End Using
                   End Sub)

        Dim text As String = ""
        Dim deadline As Date = Date.Now.AddSeconds(60)
        ' The PDF is polled once a second for up to 60 seconds until it has been fully written. If
        ' it never appears, the text stays empty and the asserts below fail.
        While Not text.Contains("Page 1") AndAlso Date.Now < deadline
            Threading.Thread.Sleep(1000)
            Dim printed As IO.FileInfo = New IO.DirectoryInfo(m_PdfFolder).GetFiles("*.pdf").Where(Function(file) file.LastWriteTime >= started.AddSeconds(-1)).FirstOrDefault()
            If printed IsNot Nothing Then text = PdfText(printed.FullName)
        End While
        ' The header carries today's date in the current culture's short date format.
        Assert.Contains(started.ToString("d"), text)
        Assert.Contains("Interest Income (4900)", text)
        Assert.Contains("Total Revenue", text)
        Assert.Contains("Page 1", text)
    End Sub

    ''' <summary>
    ''' Cancel in Page Setup ends there; No after the preview prints nothing.
    ''' </summary>
    <Fact>
    Public Sub CancelOrNoPrintsNothing()
        OnUiThread(Sub()
                       Using form As Form1 = ShowForm1()
                           Dim prints As Integer = 0
                           ' InitializePrint would fire if anything were printed, so the count
                           ' must stay 0.
                           AddHandler form.ugridFinancialStatements.InitializePrint, Sub(sender, e) prints += 1
                           ' After Cancel, no preview opens, so only one dialog is answered and
                           ' the Close answer is never used.
                           Assert.Single(WithDialogs(AddressOf form.btnPrint.PerformClick, Click("Cancel"), Click("Close")))
                           Assert.Equal(3, WithDialogs(AddressOf form.btnPrint.PerformClick, Click("OK"), Click("Close"), Click("No")).Count)
                           Assert.Equal(0, prints)
                       End Using
                   End Sub)
    End Sub

    Private Shared Function PdfText(ByVal fileName As String) As String
        ' The trailing "-" makes pdftotext write to standard output. The file name is quoted in
        ' case it contains spaces.
        Using pdftotext As Process = Process.Start(New ProcessStartInfo("pdftotext", """" & fileName & """ -") With {.UseShellExecute = False, .RedirectStandardOutput = True})
            ' The output is read to the end before waiting, so a full output pipe cannot stall the
            ' process.
            Dim text As String = pdftotext.StandardOutput.ReadToEnd()
            pdftotext.WaitForExit()
            Return text
        End Using
    End Function

End Class
