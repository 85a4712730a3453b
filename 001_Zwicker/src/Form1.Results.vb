' Turns the per-block loudness results held in m_ResultList and m_SpecificList into on-screen and
' off-screen plots, percentile read-outs, a paged printed report and a text export.
' StartOfflineEvaluation opens the wave file and passes its duration and sample rate through the
' text boxes into the measurement settings before it calls MeasureLoudnessOffline. Every consumer
' walks the lists from item 1 to Count, flattens each block in order and gives the values times of
' 0.002 s, 0.004 s and so on, so both lists are read as holding the same number of blocks. The
' report is drawn one page per RPT_PrintPage call, with PagePoint carrying progress from page to
' page, and its chart sections call the hidden-chart builders to render images at print width.
Imports Microsoft.Win32
Imports System.IO
Imports System.Math

Imports Zwicker
Imports System.Threading

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' True while UpdatePercentiles is computing; Application.DoEvents inside that run can let a
    ''' second call arrive, which then only sets CalculationPending so the run repeats once it
    ''' finishes.
    ''' </summary>
    Private CalculationRunning As Boolean
    Private CalculationPending As Boolean

    ''' <summary>
    ''' Full path of the evaluated wave file, taken from TextBox3 when an offline evaluation starts.
    ''' </summary>
    Dim m_sourcePath As String

    ''' <summary>
    ''' Last segment of m_sourcePath after splitting on the directory separator.
    ''' </summary>
    Dim m_nameOfFile As String

    ''' <summary>
    ''' TextBox3 holds the wave file path, TextBox4 the sample rate and TextBox12 the duration in
    ''' seconds; StartOfflineEvaluation writes the last two and reads them back.
    ''' </summary>
    Friend WithEvents TextBox3 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox4 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox12 As System.Windows.Forms.TextBox

    ''' <summary>
    ''' Plots loudness in sone or loudness level in phon on WaveformGraph1, as the radio button
    ''' selects, with one point per block value and 2 ms between points.
    ''' </summary>
    Private Sub CreateDiagramm()
        Try
            If m_ResultList.Count > 0 Then
                Dim index As Integer = 0
                ' The x and y arrays are first sized for m_blockSizeZwicker values per result and
                ' then trimmed to the count actually copied; a result with more values than that
                ' raises an exception, which the empty Catch drops after the caption has already
                ' changed.
                Dim xAxis(-1) As Double
                Dim xOffset As Double = 0.002
                ReDim xAxis(m_ResultList.Count * m_blockSizeZwicker - 1)

                Dim factor As Double
                If RadioButton_sone.Checked = True Then
                    '----------------------------------------
                    'plot loudness
                    WaveformGraph1.YAxes.Item(0).Caption = "Loudness N/sone"
                    Dim yAxis_sone(-1) As Double
                    ReDim yAxis_sone(m_ResultList.Count * m_blockSizeZwicker - 1)
                    ' m_ResultList is read from item 1 to Count, as a 1-based collection.
                    For i As Integer = 1 To m_ResultList.Count
                        Dim Result As m_Result = m_ResultList.Item(i)
                        For j As Integer = 0 To Result.ResultLoudness.Length - 1
                            ' Values come from the result's default Item, while the loop length
                            ' comes from ResultLoudness.
                            yAxis_sone(index) = Result.Item(j)
                            xAxis(index) = xOffset
                            xOffset += 0.002
                            index += 1
                        Next
                    Next
                    ' With no values at all, index stays 0 and this leaves empty arrays, so factor
                    ' below is 0 and Compress is skipped.
                    ReDim Preserve xAxis(index - 1)
                    ReDim Preserve yAxis_sone(index - 1)

                    Dim curvesone As Curve
                    curvesone.XArray = xAxis
                    curvesone.YArray = yAxis_sone

                    ' Rounds the point count divided by 1024 up to a whole number: Convert.ToInt32
                    ' rounds to nearest, and the test adds 1 when that rounded down. For example,
                    ' 2500 points give 2.44, which rounds to 2 and becomes 3; 3000 points give
                    ' 2.93, which rounds to 3 and stays 3; 500 points give 0.49, which rounds to 0
                    ' and becomes 1.
                    factor = ((UBound(curvesone.XArray) + 1) / (1024))

                    If factor > 0 Then
                        If Convert.ToDouble(Convert.ToInt32(factor)) < factor Then factor = Convert.ToDouble(Convert.ToInt32(factor)) + 1
                        curvesone = Compress(curvesone, Convert.ToInt32(factor))
                    End If

                    SendCurve(curvesone)

                Else
                    '----------------------------------------
                    'plot loudness level
                    WaveformGraph1.YAxes.Item(0).Caption = "Loudness level LN/Phon"
                    ' Same flattening as the sone branch, but taken from ResultVolume and bounded
                    ' by its own length.
                    Dim yAxis_phon(-1) As Double
                    ReDim yAxis_phon(m_ResultList.Count * m_blockSizeZwicker - 1)
                    For i As Integer = 1 To m_ResultList.Count
                        Dim Result As m_Result = m_ResultList.Item(i)
                        For j As Integer = 0 To Result.ResultVolume.Length - 1
                            yAxis_phon(index) = Result.ResultVolume(j)
                            xAxis(index) = xOffset
                            xOffset += 0.002
                            index += 1
                        Next
                    Next
                    ReDim Preserve xAxis(index - 1)
                    ReDim Preserve yAxis_phon(index - 1)

                    Dim curvephon As Curve
                    curvephon.XArray = xAxis
                    curvephon.YArray = yAxis_phon

                    factor = ((UBound(curvephon.XArray) + 1) / (1024))

                    If factor > 0 Then
                        If Convert.ToDouble(Convert.ToInt32(factor)) < factor Then factor = Convert.ToDouble(Convert.ToInt32(factor)) + 1
                        curvephon = Compress(curvephon, Convert.ToInt32(factor))
                    End If
                    SendCurve(curvephon)

                End If
            End If
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Renders the same curve as CreateDiagramm on HiddenWaveformChart for the printed report;
    ''' Level chooses phon when True and sone when False, independent of the radio buttons, and
    ''' ChartWidth sets the rendered width.
    ''' </summary>
    Private Sub CreateHiddenDiagramm(ByVal Level As Boolean, ByVal ChartWidth As Integer)
        Try
            If m_ResultList.Count > 0 Then
                Dim index As Integer = 0
                Dim xAxis(-1) As Double
                Dim xOffset As Double = 0.002
                ReDim xAxis(m_ResultList.Count * m_blockSizeZwicker - 1)

                Dim factor As Double
                If Not Level Then
                    '----------------------------------------
                    'plot loudness
                    HiddenWaveformChart.YCaption = "Loudness N/sone"
                    Dim yAxis_sone(-1) As Double
                    ReDim yAxis_sone(m_ResultList.Count * m_blockSizeZwicker - 1)
                    For i As Integer = 1 To m_ResultList.Count
                        Dim Result As m_Result = m_ResultList.Item(i)
                        For j As Integer = 0 To Result.ResultLoudness.Length - 1
                            yAxis_sone(index) = Result.Item(j)
                            xAxis(index) = xOffset
                            xOffset += 0.002
                            index += 1
                        Next
                    Next
                    ReDim Preserve xAxis(index - 1)
                    ReDim Preserve yAxis_sone(index - 1)

                    Dim curvesone As Curve
                    curvesone.XArray = xAxis
                    curvesone.YArray = yAxis_sone

                    factor = ((UBound(curvesone.XArray) + 1) / (1024))

                    If factor > 0 Then
                        If Convert.ToDouble(Convert.ToInt32(factor)) < factor Then factor = Convert.ToDouble(Convert.ToInt32(factor)) + 1
                        curvesone = Compress(curvesone, Convert.ToInt32(factor))
                    End If

                    Dim RangeMax As Double = FindMax(curvesone.YArray)

                    ' The width is applied before PlotY so the curve is drawn at the printer's
                    ' width before Hardcopy is taken.
                    HiddenWaveformChart.ChartWidth = ChartWidth
                    HiddenWaveformChart.PlotY(curvesone)
                Else
                    '----------------------------------------
                    'plot loudness level
                    HiddenWaveformChart.YCaption = "Loudness level LN/Phon"
                    Dim yAxis_phon(-1) As Double
                    ReDim yAxis_phon(m_ResultList.Count * m_blockSizeZwicker - 1)
                    For i As Integer = 1 To m_ResultList.Count
                        Dim Result As m_Result = m_ResultList.Item(i)
                        For j As Integer = 0 To Result.ResultVolume.Length - 1
                            yAxis_phon(index) = Result.ResultVolume(j)
                            xAxis(index) = xOffset
                            xOffset += 0.002
                            index += 1
                        Next
                    Next
                    ReDim Preserve xAxis(index - 1)
                    ReDim Preserve yAxis_phon(index - 1)

                    Dim curvephon As Curve
                    curvephon.XArray = xAxis
                    curvephon.YArray = yAxis_phon

                    factor = ((UBound(curvephon.XArray) + 1) / (1024))

                    If factor > 0 Then
                        If Convert.ToDouble(Convert.ToInt32(factor)) < factor Then factor = Convert.ToDouble(Convert.ToInt32(factor)) + 1
                        curvephon = Compress(curvephon, Convert.ToInt32(factor))
                    End If

                    Dim RangeMax As Double = FindMax(curvephon.YArray)

                    HiddenWaveformChart.ChartWidth = ChartWidth
                    HiddenWaveformChart.PlotY(curvephon)

                End If
            End If
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Builds a 21-band by time matrix of specific loudness (rows 0 to 20, one column per 2 ms
    ''' step) and hands it to SendPlot after compressing the time axis.
    ''' </summary>
    Private Sub CreateSpecificDiagram()
        Try
            ' The test is on m_SpecificList, but the loop runs to m_ResultList.Count, so each
            ' result is paired with the specific-loudness entry of the same index.
            If m_SpecificList.Count > 0 Then
                Dim index As Integer = 0
                Dim yAxisInside(,) As Double
                ReDim yAxisInside(20, m_ResultList.Count * m_blockSizeZwicker - 1)
                Dim xOffset As Double = 0.002
                For k As Integer = 1 To m_ResultList.Count
                    Dim SpecificLoudness As m_SpecificLoudness = m_SpecificList.Item(k)
                    For j As Integer = 0 To SpecificLoudness.SpecificLoudness.GetUpperBound(1)
                        ' Copies every band row of one time column; a block with more than 21 rows
                        ' would overrun the matrix and end in the empty Catch.
                        For i As Integer = 0 To SpecificLoudness.SpecificLoudness.GetUpperBound(0)
                            yAxisInside(i, index) = SpecificLoudness.Item(i, j)
                        Next
                        ' xOffset starts at 0.002 and grows once per column, so it ends one step
                        ' past the last column's time: 500 columns give 0.002 + 500 × 0.002 =
                        ' 1.002.
                        xOffset += 0.002
                        index += 1
                    Next
                Next
                ' Only the last dimension of a two-dimensional array can be resized with Preserve,
                ' which is why the time index is the second one.
                ReDim Preserve yAxisInside(20, index - 1)

                ' The factor is taken from the allocated size rather than the columns actually
                ' copied, then rounded up as in CreateDiagramm: 10 results of 256 values give 2560
                ' / 1024 = 2.5, which rounds to 2 and becomes 3.
                Dim factor As Double = (m_ResultList.Count * m_blockSizeZwicker) / (1024)
                If factor > 0 Then
                    If Convert.ToDouble(Convert.ToInt32(factor)) < factor Then factor = Convert.ToDouble(Convert.ToInt32(factor)) + 1
                    yAxisInside = CompressX(yAxisInside, Convert.ToInt32(factor))
                End If

                SendPlot(yAxisInside, xOffset)
            End If
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Builds the same compressed specific-loudness matrix as CreateSpecificDiagram and renders it
    ''' on HiddenIntensityChart at ChartWidth for the report.
    ''' </summary>
    Private Sub CreateHiddenSpecificDiagram(ByVal ChartWidth As Integer)

        Try
            If m_SpecificList.Count > 0 Then
                Dim index As Integer = 0
                Dim yAxisInside(,) As Double
                ReDim yAxisInside(20, m_ResultList.Count * m_blockSizeZwicker - 1)
                Dim xOffset As Double = 0.002
                For k As Integer = 1 To m_ResultList.Count
                    Dim SpecificLoudness As m_SpecificLoudness = m_SpecificList.Item(k)
                    For j As Integer = 0 To SpecificLoudness.SpecificLoudness.GetUpperBound(1)
                        For i As Integer = 0 To SpecificLoudness.SpecificLoudness.GetUpperBound(0)
                            yAxisInside(i, index) = SpecificLoudness.Item(i, j)
                        Next
                        xOffset += 0.002
                        index += 1
                    Next
                Next
                ReDim Preserve yAxisInside(20, index - 1)

                Dim factor As Double = (m_ResultList.Count * m_blockSizeZwicker) / (1024)
                If factor > 0 Then
                    If Convert.ToDouble(Convert.ToInt32(factor)) < factor Then factor = Convert.ToDouble(Convert.ToInt32(factor)) + 1
                    yAxisInside = CompressX(yAxisInside, Convert.ToInt32(factor))
                End If

                ' The colour range is set to the largest value of the compressed matrix, so each
                ' printed chart is scaled to its own peak.
                Dim RangeMax As Double = FindMax(yAxisInside)

                HiddenIntensityChart.ZRange = RangeMax
                HiddenIntensityChart.ChartWidth = ChartWidth
                HiddenIntensityChart.Plot(yAxisInside, xOffset)
            End If
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Clears earlier results, opens the wave file named in TextBox3, shows its duration and sample
    ''' rate, loads the settings from the form and runs the offline measurement, closing the file
    ''' afterwards.
    ''' </summary>
    Private Sub StartOfflineEvaluation()
        ' Both lists are emptied before the file is opened, so a file that fails to open leaves no
        ' results behind.
        m_ResultList.Clear()
        m_SpecificList.Clear()
        m_sourcePath = TextBox3.Text
        With WaveReader
            Try
                .OpenFile(TextBox3.Text)
                ' Duration is shown to four decimals and read back from this text into
                ' m_fileLength, so the measurement works with the rounded value; both conversions
                ' use the current culture.
                TextBox12.Text = .Header.DurationInSeconds.ToString("0.0000")
                TextBox4.Text = Convert.ToInt32(.Header.SamplesPerSecond)
                Application.DoEvents()
            Catch ex As Exception
                ' No measurement runs on a file that can't be opened.
                MessageBox.Show("Audio test file can not be opened.", "Open File Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                ' Printing is disabled, since there is now nothing to report.
                EnablePrinting(False)
                Exit Sub
            End Try
        End With

        ' Keeps the text after the last directory separator; a path without one is used whole.
        Dim PathParts() As String = m_sourcePath.Split(Path.DirectorySeparatorChar)
        m_nameOfFile = PathParts(PathParts.Length - 1)
        m_sampleRateFilterBank = Convert.ToDouble(TextBox4.Text)
        m_fileLength = Convert.ToDouble(TextBox12.Text)

        ' The NumericUpDown3 value is raised by 3 before use.
        m_FS = Convert.ToDouble(NumericUpDown3.Value) + 3
        m_blockSizeFilterBank = CInt(Convert.ToDouble(comboBox_blockSize.SelectedItem))

        ' If neither field-type button is checked, m_fieldType keeps its previous value.
        If radioButton_free.Checked Then
            m_fieldType = "F"c
        ElseIf radioButton_diffuse.Checked Then
            m_fieldType = "D"c
        End If

        MeasureLoudnessOffline()
        WaveReader.CloseFile()
    End Sub

    ''' <summary>
    ''' Flattens all loudness and loudness-level values and shows the percentile chosen in
    ''' NumericUpDown1 in TextBox1 (sone) and TextBox13 (phon), while a progress box is shown.
    ''' </summary>
    Private Sub UpdatePercentiles()
        If m_ResultList.Count > 0 Then
            ' Only the call that runs the calculation ends it in the Finally below; a call that
            ' comes in while it runs leaves the run as it is.
            Dim Running As Boolean = Not CalculationRunning
            Try
                If CalculationRunning = False Then
                    CalculationRunning = True
                    ' DoEvents repaints the progress box, and it is also the point where user
                    ' actions, including a cancel that sets _BreakMeasurement or another call to
                    ' this method, can arrive.
                    Measurebox.MeasurementText = "Refreshing results..." : Measurebox.Show() : Application.DoEvents()
                    Dim index As Integer = 0
                    Dim TempLoudness() As Double
                    Dim TempVolume() As Double
                    ReDim TempLoudness(m_ResultList.Count * m_blockSizeZwicker - 1)
                    ReDim TempVolume(m_ResultList.Count * m_blockSizeZwicker - 1)
                    For i As Integer = 1 To m_ResultList.Count
                        ' _BreakMeasurement is checked inside both loops so a cancel stops the
                        ' copy quickly; the exits further down skip the percentile, and Finally
                        ' then marks the result as not available.
                        If _BreakMeasurement = True Then Exit For
                        Dim Result As m_Result = m_ResultList(i)
                        For j As Integer = 0 To (Result.ResultLoudness.Length) - 1
                            If _BreakMeasurement = True Then
                                Exit For
                            End If
                            TempLoudness(index) = Result(j)
                            TempVolume(index) = Result.ResultVolume(j)
                            index += 1
                        Next
                    Next
                    If _BreakMeasurement = True Then Exit Sub
                    ReDim Preserve TempLoudness(index - 1)
                    ReDim Preserve TempVolume(index - 1)

                    If _BreakMeasurement = True Then Exit Sub

                    ' NumericUpDown1 gives the percentile in percent, for example 5 for the value
                    ' exceeded 5% of the time if Percentile follows that convention; the result is
                    ' shown with two decimals.
                    TextBox1.Text = Percentile(TempLoudness, NumericUpDown1.Value()).ToString("0.00") & " " & "sone"
                    TextBox13.Text = Percentile(TempVolume, NumericUpDown1.Value()).ToString("0.00") & " " & "phon"

                    ' The flag is cleared before the pending re-run so the recursive call can take
                    ' ownership of its own run.
                    CalculationRunning = False
                    If CalculationPending Then
                        CalculationPending = False
                        UpdatePercentiles()
                    End If
                Else
                    ' A call arriving during a run only queues one more run; further calls during
                    ' the same run collapse into that one.
                    CalculationPending = True
                End If
            Catch ex As Exception
            Finally
                If Running Then
                    If _BreakMeasurement = True Then
                        ' "---" in TextBox1 is the marker RPT_PrintPage tests to leave the Result
                        ' section out of the report.
                        TextBox1.Text = "---"
                    End If
                    _BreakMeasurement = False
                    ' A cancelled or failed run ends here too, so later requests run again.
                    CalculationRunning = False
                    Measurebox.Hide()
                End If
            End Try
        End If
    End Sub

#Region "Report Printing"
    ''' <summary>
    ''' Report builder whose PrintPage and EndPrint events drive the page-by-page layout below.
    ''' </summary>
    Private WithEvents RPT As UPVReport
    ''' <summary>
    ''' Description(0) is printed as the sub-headline right under the report title.
    ''' </summary>
    Private Description() As String

    ' Set the first print document being printed after button click
    ' Print Result is a received event from the Print Thread on the print page
    ' the Print Thread first calls this function and then call printPage to print the
    ' content on the page according to this PagePoint

    Private PagePoint As Integer

    ''' <summary>
    ''' Resets the section pointer once printing ends so the next print job starts again with the
    ''' header section.
    ''' </summary>
    Private Sub RPT_EndPrint()
        PagePoint = 0
    End Sub

    ''' <summary>
    ''' Each If block is one report section keyed by PagePoint (0 header, 1 test object, 2 and 3
    ''' results, 4 loudness chart, 5 loudness-level chart, 6 specific loudness). The blocks are
    ''' plain Ifs, so sections that fit run on in one call; a section that does not fit leaves
    ''' PagePoint unchanged and sets HasMorePages, which stops every later block on this page and
    ''' repeats that section on the next.
    ''' </summary>
    Private Sub RPT_PrintPage()
        ' Generate the report, and detect whether the current page is full.
        ' If the current page is full, but the report hasn't been finished yet
        '       Set hasMorePages to True to print another page
        ' otherwise,
        '       Print the next item

        Dim printRes As UPVReport.PrintResult
        Try
            With RPT
                ' Cleared on every page so printing ends unless some section asks for another
                ' page.
                .HasMorePages = False

                If PagePoint = 0 Then
                    printRes = .AppendHeadline("SELTEZO Test Report")
                    printRes = .AppendSubHeadline(Description(0))
                    printRes = .HorizontalLine()
                    printRes = .AppendSubHeadline("General")
                    printRes = .AppendValueLine("Date:", Date.Now.ToString())
                    If TextBox5.Text <> String.Empty Then
                        printRes = .AppendValueLine("Operator:", TextBox5.Text)
                    End If
                    If TextBox10.Text <> String.Empty Then
                        printRes = .AppendValueLine("Comment:", TextBox10.Text)
                    End If

                    ' The outcome checked is that of the last append in the section, since
                    ' printRes is overwritten by each call.
                    If printRes = UPVReport.PrintResult.Success Then
                        PagePoint = PagePoint + 1
                    ElseIf printRes = UPVReport.PrintResult.PageFull Then
                        .HasMorePages = True
                    Else
                        MessageBox.Show("Report designing failed!", "Print Error")
                        Exit Sub
                    End If
                End If

                If PagePoint = 1 Then
                    ' With all four test-object fields empty, the section is skipped and no page
                    ' space is used.
                    If TextBox6.Text = String.Empty And TextBox7.Text = String.Empty And TextBox8.Text = String.Empty And TextBox9.Text = String.Empty Then
                        PagePoint = PagePoint + 1
                    Else
                        printRes = .HorizontalLine()
                        printRes = .AppendSubHeadline("Test Object")
                        If TextBox6.Text <> String.Empty Then
                            printRes = .AppendValueLine("Name:", TextBox6.Text)
                        End If
                        If TextBox7.Text <> String.Empty Then
                            printRes = .AppendValueLine("Manufacturer:", TextBox7.Text)
                        End If
                        If TextBox8.Text <> String.Empty Then
                            printRes = .AppendValueLine("Type:", TextBox8.Text)
                        End If
                        If TextBox9.Text <> String.Empty Then
                            printRes = .AppendValueLine("Serial No.:", TextBox9.Text)
                        End If

                        If printRes = UPVReport.PrintResult.Success Then
                            PagePoint = PagePoint + 1
                        ElseIf printRes = UPVReport.PrintResult.PageFull Then
                            .HasMorePages = True
                        Else
                            MessageBox.Show("Report designing failed!", "Print Error")
                            Exit Sub
                        End If
                    End If
                End If

                If PagePoint = 2 Then
                    ' TextBox1 shows "---" when no percentile result is available, and then both
                    ' value lines are left out.
                    If TextBox1.Text <> "---" Then
                        printRes = .HorizontalLine()
                        printRes = .AppendSubHeadline("Result")
                        printRes = .AppendValueLine("Percentile:", NumericUpDown1.Value.ToString + "%")

                        'Values for the print out.
                        Dim index As Integer = 0
                        Dim TempLoudness() As Double
                        Dim TempVolume() As Double
                        ReDim TempLoudness(m_ResultList.Count * m_blockSizeZwicker - 1)
                        ReDim TempVolume(m_ResultList.Count * m_blockSizeZwicker - 1)
                        For i As Integer = 1 To m_ResultList.Count
                            Dim Result As m_Result = m_ResultList(i)
                            For j As Integer = 0 To (Result.ResultLoudness.Length) - 1
                                TempLoudness(index) = Result(j)
                                TempVolume(index) = Result.ResultVolume(j)
                                index += 1
                            Next
                        Next
                        ReDim Preserve TempLoudness(index - 1)
                        ReDim Preserve TempVolume(index - 1)

                        printRes = .AppendValueLine("Loudness:", TextBox1.Text)
                        If printRes = UPVReport.PrintResult.Success Then
                            ' A successful Loudness line moves PagePoint to 3 and a successful
                            ' Loudness level line moves it to 4, so the chart sections can follow
                            ' in the same call.
                            PagePoint = PagePoint + 1
                        ElseIf printRes = UPVReport.PrintResult.PageFull Then
                            .HasMorePages = True
                        Else
                            MessageBox.Show("Report designing failed!", "Print Error")
                            Exit Sub
                        End If
                        printRes = .AppendValueLine("Loudness level:", TextBox13.Text)
                        If printRes = UPVReport.PrintResult.Success Then
                            PagePoint = PagePoint + 1
                        ElseIf printRes = UPVReport.PrintResult.PageFull Then
                            ' The whole section is built again on the next page.
                            PagePoint = 2
                            .HasMorePages = True
                        Else
                            MessageBox.Show("Report designing failed!", "Print Error")
                            Exit Sub
                        End If

                    Else
                        ' Skips both value lines, on to the chart sections at 4.
                        PagePoint = PagePoint + 2
                    End If
                End If

                ' print the loudness chart
                If PagePoint = 4 Then
                    If CheckBox3.Checked Then
                        ' A chart section needs about 410 units of height plus the headline
                        ' spacing below the current position; if that does not fit, the whole
                        ' section moves to the next page instead of being split.
                        If .CurrentYLocation + .PreSubHeadlineSpace + .SubHeadlineSpace + .LineSpace + 410 < .PageBottom Then
                            printRes = .HorizontalLine()
                            printRes = .AppendSubHeadline("Loudness")
                            ' The on-screen radio buttons are switched to sone as a side effect of
                            ' printing the loudness chart.
                            RadioButton_sone.Checked = True
                            RadioButton_phon.Checked = False

                            ' The chart is rendered off-screen at the printable width, and its
                            ' hardcopy image is placed in the report.
                            CreateHiddenDiagramm(False, .PrintWidth)
                            printRes = .AppendImage(HiddenWaveformChart.Hardcopy)

                            If printRes = UPVReport.PrintResult.Success Then
                                PagePoint = PagePoint + 1
                            ElseIf printRes = UPVReport.PrintResult.PageFull Then
                                .HasMorePages = True
                            Else
                                MessageBox.Show("Report designing failed!", "Print Error")
                                Exit Sub
                            End If
                        Else
                            .HasMorePages = True
                        End If
                    Else
                        ' When a chart is not selected, its section is skipped and the pointer
                        ' moves on.
                        PagePoint = PagePoint + 1
                    End If
                End If

                ' print the loudness level chart
                If PagePoint = 5 Then
                    If CheckBox2.Checked Then
                        ' Same space rule as the loudness chart: about 410 units plus the headline
                        ' spacing must fit above PageBottom.
                        If .CurrentYLocation + .PreSubHeadlineSpace + .SubHeadlineSpace + .LineSpace + 410 < .PageBottom Then
                            printRes = .HorizontalLine()
                            printRes = .AppendSubHeadline("Loudness level")

                            CreateHiddenDiagramm(True, .PrintWidth)
                            printRes = .AppendImage(HiddenWaveformChart.Hardcopy)

                            If printRes = UPVReport.PrintResult.Success Then
                                PagePoint = PagePoint + 1
                            ElseIf printRes = UPVReport.PrintResult.PageFull Then
                                .HasMorePages = True
                            Else
                                MessageBox.Show("Report designing failed!", "Print Error")
                                Exit Sub
                            End If
                        Else
                            .HasMorePages = True
                        End If
                    Else
                        PagePoint = PagePoint + 1
                    End If
                End If

                ' print the specific loudness
                If PagePoint = 6 Then
                    ' This is the last section; when it is not selected, PagePoint stays 6 and
                    ' printing ends because HasMorePages is still False.
                    If CheckBox6.Checked Then
                        If .CurrentYLocation + .PreSubHeadlineSpace + .SubHeadlineSpace + .LineSpace + 410 < .PageBottom Then
                            printRes = .HorizontalLine()
                            printRes = .AppendSubHeadline("Specific loudness")

                            CreateHiddenSpecificDiagram(.PrintWidth)
                            printRes = .AppendImage(HiddenIntensityChart.Hardcopy)

                            If printRes = UPVReport.PrintResult.Success Then
                                PagePoint = PagePoint + 1
                            ElseIf printRes = UPVReport.PrintResult.PageFull Then
                                .HasMorePages = True
                            Else
                                MessageBox.Show("Report designing failed!", "Print Error")
                                Exit Sub
                            End If
                        Else
                            .HasMorePages = True
                        End If
                    End If
                End If

            End With
        Catch ex As Exception
            ' Any exception while the page is being laid out ends this page with a message, and
            ' HasMorePages keeps whatever value it had reached.
            MessageBox.Show("Error in print preparation")
            Exit Sub
        End Try
    End Sub

#End Region

#Region "Print results into a file"
    ''' <summary>
    ''' Writes the results as one text row per 2 ms value, with an optional block of 21
    ''' specific-loudness bands, to a file chosen in a save dialog; cancelling the dialog writes
    ''' nothing.
    ''' </summary>
    Private Sub PrintInMeasFile()

        Dim DataFileDlg As SaveFileDialog
        ' Timestamps start at 0.002 s and run on across result blocks, matching the x values of
        ' the plots.
        Dim TimeStamp As Double = 0.002
        Dim Band As Integer
        Dim TxtBuffer As String

        ' create File Dialog
        DataFileDlg = SaveFileDialog1

        With DataFileDlg
            .Title = "Measurement Data File"
            .FileName = "LoudnessData"
            .Filter = "Tab Separated Text File (*.txt)|*.txt|Comma Separated File (*.csv)|*.csv"
            .InitialDirectory = SaveDirectory
        End With

        If DataFileDlg.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Dim fname As String = DataFileDlg.FileName
            ' The folder of the chosen file is kept so the dialog opens there next time.
            SaveDirectory = DataFileDlg.FileName.Remove(DataFileDlg.FileName.LastIndexOf(Path.DirectorySeparatorChar))

            ' open file
            FileOpen(1, fname, OpenMode.Output)

            Dim separator As String
            ' Tab-separated output uses the current culture's number format; comma-separated
            ' output switches to the invariant culture so a decimal comma cannot be mistaken for a
            ' field separator.
            Dim NumberFormat As IFormatProvider = Globalization.CultureInfo.CurrentCulture
            If DataFileDlg.FilterIndex = 1 Then
                separator = vbTab
            Else
                separator = ","
                ' Numbers between commas take a decimal point, whatever the culture.
                NumberFormat = Globalization.CultureInfo.InvariantCulture
            End If

            TxtBuffer = "Timestamp [s]" & separator & "Loudness level [phon]" & separator & "Loudness [sone]"

            If CheckBox1.Checked Then
                TxtBuffer = TxtBuffer & separator & "Specific loudness [sone/Bark]"
                ' Band headers are band centres 0.5, 1.5 … 20.5, one per row of the
                ' specific-loudness matrix.
                For i As Integer = 1 To 21
                    TxtBuffer = TxtBuffer & separator & (i - 0.5).ToString(NumberFormat)
                Next
            End If

            PrintLine(1, TxtBuffer)

            For i As Integer = 1 To m_ResultList.Count
                Dim Result As m_Result = m_ResultList.Item(i)
                ' m_SpecificList is read at the same index as m_ResultList, so both are expected
                ' to hold the same number of blocks.
                Dim SpecificLoudness As m_SpecificLoudness = m_SpecificList.Item(i)
                For TimeInside As Integer = 0 To Result.ResultLoudness.Length - 1

                    ' Columns are timestamp, loudness level in phon, then loudness in sone, in the
                    ' same order as the header.
                    TxtBuffer = TimeStamp.ToString("0.000", NumberFormat) & separator & Result.ResultVolume(TimeInside).ToString("0.0000", NumberFormat) & separator & Result(TimeInside).ToString("0.0000", NumberFormat)

                    If CheckBox1.Checked Then
                        ' The extra separator leaves an empty cell under the "Specific loudness"
                        ' caption, so each band value lines up under its band-centre header.
                        TxtBuffer = TxtBuffer & separator
                        For Band = 0 To 20
                            TxtBuffer = TxtBuffer & separator & SpecificLoudness(Band, TimeInside).ToString("0.0000", NumberFormat)
                        Next
                    End If


                    PrintLine(1, TxtBuffer)

                    ' The timestamp is summed step by step, and the three-decimal format hides the
                    ' small rounding drift that repeated adding of 0.002 builds up.
                    TimeStamp = TimeStamp + 0.002
                Next
            Next

            ' File number 1 is released here; it stays open only while the rows are written.
            FileClose(1)

        End If

        DataFileDlg = Nothing

    End Sub

#End Region

End Class
