Imports System.Drawing.Printing

Public Class ReportTests

    ''' <summary>Runs the report's print job into a preview and returns its pages.</summary>
    Private Shared Function Pages(ByVal form As Form) As PreviewPageInfo()
        ' RPT's Document is printed through a PreviewPrintController, which renders the pages in
        ' memory instead of on a printer.
        Dim document As PrintDocument = CType(GetMember(GetMember(form, "RPT"), "Document"), PrintDocument)
        Dim preview As New PreviewPrintController
        document.PrintController = preview
        document.Print()
        ' There is one PreviewPageInfo per printed page, so Length is the page count.
        Return preview.GetPreviewPageInfo()
    End Function

    <Fact>
    Public Sub TheReportHoldsTheChartsThatAreOnAndTheTestObjectWhenGiven()
        Using dialogs As New Dialogs()
            Dim form As Form = Start(NewPath())
            OfflineTests.Calculate(form, dialogs, WriteWav(48000, 16, 1.0, 0.1))
            Control(Of TextBox)(form, "TextBox5").Text = "Operator A"
            Control(Of TextBox)(form, "TextBox10").Text = "Fan, full speed"
            ' The three charts don't hold on one page.
            Assert.Equal(2, Pages(form).Length)
            Dim report As _Zwicker.UPVReport = CType(GetMember(form, "RPT"), _Zwicker.UPVReport)

            ' These three boxes turn the charts off, leaving the text part on one page.
            Control(Of CheckBox)(form, "CheckBox2").Checked = False
            Control(Of CheckBox)(form, "CheckBox3").Checked = False
            Control(Of CheckBox)(form, "CheckBox6").Checked = False
            Assert.Equal(1, Pages(form).Length)
            ' CurrentYLocation is where the last print stopped drawing.
            Dim withoutTestObject As Single = report.CurrentYLocation
            Control(Of TextBox)(form, "TextBox6").Text = "Fan"
            Assert.Equal(1, Pages(form).Length)
            ' A test object name adds one block: half a line, the spaces before and of a
            ' subheading, and one line.
            Assert.Equal(withoutTestObject + report.LineSpace / 2 + report.PreSubHeadlineSpace + report.SubHeadlineSpace + report.LineSpace, report.CurrentYLocation)

            ' When only the result's last line does not fit, the result goes on the next page.
            Dim margins As Margins = CType(GetMember(report, "Document"), PrintDocument).DefaultPageSettings.Margins
            ' Raising the bottom margin by this shift puts the page end half a line above the end
            ' of the result's last line, so only that line overflows.
            Dim shift As Integer = CInt(report.PageBottom - report.CurrentYLocation + report.LineSpace / 2)
            margins.Bottom += shift
            Assert.Equal(2, Pages(form).Length)
            ' On the second page the whole result block starts at the top margin: half a line, the
            ' subheading spaces, then three lines.
            Assert.Equal(margins.Top + report.LineSpace / 2 + report.PreSubHeadlineSpace + report.SubHeadlineSpace + 3 * report.LineSpace, report.CurrentYLocation)
            ' The margin is set back so later prints use the normal page.
            margins.Bottom -= shift

            ' A cancelled result ("---") is left out, and the charts still follow.
            OfflineTests.CancelNextRun(form, Sub() Control(Of NumericUpDown)(form, "NumericUpDown1").Value = 50)
            For Each chart As String In {"CheckBox2", "CheckBox3", "CheckBox6"}
                Control(Of CheckBox)(form, chart).Checked = True
            Next
            Assert.Equal(2, Pages(form).Length)
            form.Close()
        End Using
    End Sub

    <Fact>
    Public Sub PageSetupPreviewAndPrintReachThePrinter()
        Using dialogs As New Dialogs()
            Dim form As Form = Start(NewPath())
            OfflineTests.Calculate(form, dialogs, WriteWav(48000, 16, 1.0, 0.1))
            Dim drawn As Integer = 0
            ' Counts the report's PrintPage events, one for each page drawn by the preview or the
            ' print.
            AddHandler CType(GetMember(form, "RPT"), _Zwicker.UPVReport).PrintPage, Sub() drawn += 1
            ' The PDF printer writes to the PDF folder of the user's home.
            Dim printed As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), "PDF")
            ' A second of slack before the clicks, so a PDF stamped within the same second still
            ' counts as new.
            Dim started As DateTime = DateTime.Now.AddSeconds(-1)
            Click(form, "Button13")
            Click(form, "Button14")
            ' The preview has drawn its pages before the print.
            Assert.True(drawn > 0)
            Click(form, "Button15")
            form.Close()
            ' After the file path no answers are left, so Dialogs draws and closes each later
            ' dialog, recording its title.
            Assert.Equal({"Zwicker audio file", "Page Setup", ""}, dialogs.Seen)
            Dim waited As Integer = Environment.TickCount
            ' Waits up to 20 s, polling every 200 ms, for a PDF written since the start.
            Do Until Directory.Exists(printed) AndAlso Directory.GetFiles(printed, "*.pdf").Any(Function(pdf) File.GetLastWriteTime(pdf) >= started) OrElse Environment.TickCount - waited > 20000
                Threading.Thread.Sleep(200)
            Loop
            Assert.True(Directory.GetFiles(printed, "*.pdf").Any(Function(pdf) File.GetLastWriteTime(pdf) >= started))
        End Using
    End Sub

End Class
