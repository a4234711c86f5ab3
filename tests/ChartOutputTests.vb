Imports System.Drawing
Imports System.Drawing.Printing
Imports System.IO
Imports System.Reflection
Imports System.Text.RegularExpressions
Imports System.Windows.Forms
Imports XYChartNet
Imports Xunit

''' <summary>
''' The chart's output: save image, export data, print and print preview, the
''' about box, the error log. The page setup and print dialogs are answered with their OK buttons
''' (ChartForm.Answer); other dialogs are not: the test runs the code that follows one, or lets
''' ChartForm close it where only the path to it is checked.
''' </summary>
<Collection("Chart")>
Public Class ChartOutputTests

    ''' <summary>
    ''' One scratch folder is shared by every test in the class; files in it are overwritten or
    ''' deleted before use.
    ''' </summary>
    Private Shared ReadOnly Scratch As String = Path.Combine(Path.GetTempPath(), "ChartOutputTests")

    ''' <summary>
    ''' xUnit builds a new instance for each test, so the folder exists before any test body runs.
    ''' </summary>
    Public Sub New()
        Directory.CreateDirectory(Scratch)
    End Sub

    ''' <summary>A chart of two profiles, red y = r*r and blue y = 50 - r, at x = r for r = 0..9.</summary>
    Private Shared Function NewChart() As ChartForm
        Dim f As New ChartForm()
        Dim c As XYChartNETCtl = f.Chart
        c.NumProfiles = 2
        c.Profile(0).LineColor = Color.Red
        c.Profile(1).LineColor = Color.Blue
        c.Trend.Enable = True
        Dim d(9, 3) As Double
        For r As Integer = 0 To 9
            d(r, 0) = r : d(r, 1) = r * r : d(r, 2) = r : d(r, 3) = 50 - r
        Next
        c.Trend.AddData(10, d)
        ' Refresh, then pumping the message loop, lets the paint run, so the image tests find the
        ' curves drawn.
        c.Refresh()
        f.Pump(300)
        Return f
    End Function

    ''' <summary>
    ''' If no non-public instance method has that name, GetMethod gives Nothing and the call throws,
    ''' failing the test.
    ''' </summary>
    Private Shared Function CallPrivate(ByVal c As XYChartNETCtl, ByVal name As String, ByVal ParamArray args() As Object) As Object
        Return GetType(XYChartNETCtl).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(c, args)
    End Function

    Private Shared Function Member(ByVal c As XYChartNETCtl, ByVal name As String) As Object
        Return GetType(XYChartNETCtl).GetProperty(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(c, Nothing)
    End Function

    ''' <summary>
    ''' Only exact ARGB matches count, so antialiased edge pixels of a blended shade are left out;
    ''' every pixel is checked.
    ''' </summary>
    Private Shared Function CountColor(ByVal b As Bitmap, ByVal col As Color) As Integer
        Dim n As Integer = 0
        For y As Integer = 0 To b.Height - 1
            For x As Integer = 0 To b.Width - 1
                If b.GetPixel(x, y).ToArgb = col.ToArgb Then n += 1
            Next
        Next
        Return n
    End Function

    <Fact>
    Public Sub SavedImageAndGetChartImageHoldTheChart()
        Using f As ChartForm = NewChart()
            Dim img As Bitmap = f.Chart.GetChartImage()
            Assert.Equal(f.Chart.ClientSize, img.Size)
            Assert.True(CountColor(img, Color.Red) > 20, "red curve in GetChartImage")
            Assert.True(CountColor(img, Color.Blue) > 20, "blue curve in GetChartImage")
            ' What follows the save dialog, with its 6th filter entry (PNG) chosen.
            Dim file As String = Path.Combine(Scratch, "chart.png")
            ' Deleted first, so a file left by an earlier run cannot make the test pass.
            IO.File.Delete(file)
            CallPrivate(f.Chart, "CaptureChartImage")
            CallPrivate(f.Chart, "SaveChartImage", file, 6)
            Using saved As New Bitmap(file)
                Assert.Equal(img.Size, saved.Size)
                ' Every third pixel in each direction is compared; PNG is lossless, so the values
                ' must match exactly.
                For y As Integer = 0 To img.Height - 1 Step 3
                    For x As Integer = 0 To img.Width - 1 Step 3
                        Assert.Equal(img.GetPixel(x, y).ToArgb, saved.GetPixel(x, y).ToArgb)
                    Next
                Next
            End Using
            Assert.Empty(f.Dialogs)
        End Using
    End Sub

    <Fact>
    Public Sub ExportWritesOneRowASampleAndTheOverrideSkipsIt()
        Using f As ChartForm = NewChart()
            Dim c As XYChartNETCtl = f.Chart
            ' With profile 1 hidden, only the visible-only export drops its columns.
            c.Profile(1).Visible = False
            Dim file As String = Path.Combine(Scratch, "data.txt")
            CallPrivate(c, "SaveChartDataToFile", file, ";", False)
            Dim lines() As String = IO.File.ReadAllLines(file)
            Assert.Equal(10, lines.Length)
            ' Row 3 is r = 3: red x 3, y 9, then blue x 3, y 50 - 3 = 47.
            Assert.Equal("3;9;3;47", lines(3))
            CallPrivate(c, "SaveChartDataToFile", file, ";", True)
            lines = IO.File.ReadAllLines(file)
            Assert.Equal(10, lines.Length)
            Assert.Equal("3;9", lines(3))
            ' The button raises ExportDataButtonSelected, then exports (here to the clipboard)
            ' unless the host set the override in its handler.
            With c.Toolbar.Buttons
                .ExportDataDestination = XYChartNETCtl.ExportDataOptions.edClipboard
                .ExportDataDelimiter = ";"
                .ExportDataVisibleProfilesOnly = True
            End With
            Dim raised As Integer = 0
            AddHandler c.ExportDataButtonSelected, Sub() raised += 1
            Clipboard.Clear()
            ' The argument 5 picks the export button.
            CallPrivate(c, "ToolBarButtonClick", 5)
            ' The last file was written with the same delimiter and visible-only setting, so the
            ' clipboard text must equal it.
            Assert.Equal(IO.File.ReadAllText(file), Clipboard.GetText())
            Clipboard.Clear()
            ' This second handler runs after the counting one, so the count still rises and the
            ' override is set before the export would start.
            AddHandler c.ExportDataButtonSelected, Sub() c.OverrideExportDataButton = True
            CallPrivate(c, "ToolBarButtonClick", 5)
            Assert.Equal(2, raised)
            ' The override suppressed the export, so nothing reached the cleared clipboard.
            Assert.False(Clipboard.ContainsText())
            Assert.Empty(f.Dialogs)
        End Using
    End Sub

    <Fact>
    Public Sub PageSetupKeepsWhatTheDialogChose()
        ' Landscape and margins of 10, 20, 30 and 40 mm (hundredths of an inch in PrintSettings).
        Using f As New ChartForm()
            ' Fills the page setup dialog's controls by their names, then presses its OK button.
            f.Answer = Sub(d)
                           CType(d.Controls.Find("radio_landscape", True)(0), RadioButton).Checked = True
                           For Each m In {"left:10", "top:20", "right:30", "bottom:40"}
                               d.Controls.Find("textbox_" & m.Split(":"c)(0), True)(0).Text = m.Split(":"c)(1)
                           Next
                           CType(d.AcceptButton, Button).PerformClick()
                       End Sub
            CallPrivate(f.Chart, "PageSetup")
            With f.Chart.PrintSettings
                Assert.Equal(XYChartNETCtl.PrintOrientationOptions.poLandscape, .Orientation)
                ' The millimetres become hundredths of an inch, truncated: 10 / 25.4 * 100 = 39.37
                ' gives 39, and 20 mm gives 78.74, hence 78.
                Assert.Equal({39, 78, 118, 157}, {.LeftMargin, .TopMargin, .RightMargin, .BottomMargin})
            End With
        End Using
    End Sub

    <Fact>
    Public Sub PrintAndPreviewInAnyOrderGoToThePrinterAndTheScreen()
        ' The test expects the print queue to write its PDFs here; files present beforehand are
        ' remembered, so only new ones count.
        Dim pdfDir As String = Path.Combine(Environment.GetEnvironmentVariable("HOME"), "PDF")
        Directory.CreateDirectory(pdfDir)
        Dim before As New HashSet(Of String)(Directory.GetFiles(pdfDir))
        Using f As ChartForm = NewChart()
            Dim c As XYChartNETCtl = f.Chart
            Dim doc As PrintDocument = CType(Member(c, "PrintDocument"), PrintDocument)
            Dim pages As Integer = 0
            ' Counts pages rendered by both previews and prints.
            AddHandler doc.PrintPage, Sub(s, e) pages += 1
            ' The preview is drawn as soon as it is shown; the print dialog is answered with OK.
            Dim preview As PrintPreviewDialog = CType(Member(c, "PrintPreviewDialog"), PrintPreviewDialog)
            ' Forces the preview to render while it is shown, so its page is counted before Answer
            ' closes it.
            AddHandler preview.Shown, Sub() preview.PrintPreviewControl.Refresh()
            ' The preview is closed; any other modal form, the print dialog, is accepted with OK.
            f.Answer = Sub(d) If d Is preview Then d.Close() Else CType(d.AcceptButton, Button).PerformClick()
            c.PrintSettings.Orientation = XYChartNETCtl.PrintOrientationOptions.poLandscape
            CallPrivate(c, "PrintPreview")
            CallPrivate(c, "PrintPreview")
            c.PrintChart()
            CallPrivate(c, "PrintPreview")
            c.PrintSettings.ShowDialog = False
            ' With ShowDialog off, this print opens no dialog.
            c.PrintChart()
            CallPrivate(c, "PrintPreview")
            ' Four previews and two prints give six pages; four previews and one print dialog give
            ' five dialogs.
            Assert.Equal(6, pages)
            Assert.Equal(5, f.Dialogs.Count)
        End Using
        ' The two prints, and nothing from the previews, reach the PDF queue: one landscape page each.
        Dim pdfs() As String = {}
        Dim stopAt As Date = Now.AddSeconds(30)
        ' Waits up to 30 seconds for two new PDFs to appear.
        Do While pdfs.Length < 2 AndAlso Now < stopAt
            Threading.Thread.Sleep(250)
            pdfs = Directory.GetFiles(pdfDir, "*.pdf").Where(Function(p) Not before.Contains(p)).ToArray()
        Loop
        ' Waits three more seconds and counts again, so the files have time to be finished and a
        ' stray third file would show up.
        Threading.Thread.Sleep(3000)
        pdfs = Directory.GetFiles(pdfDir, "*.pdf").Where(Function(p) Not before.Contains(p)).ToArray()
        Assert.Equal(2, pdfs.Length)
        For Each pdf As String In pdfs
            Dim pdfText As String = IO.File.ReadAllText(pdf, System.Text.Encoding.ASCII)
            ' The negative lookahead keeps the /Pages tree node from being counted as a page.
            Assert.Equal(1, Regex.Matches(pdfText, "/Type\s*/Page\b(?!s)").Count)
            Dim box As Match = Regex.Match(pdfText, "/MediaBox\s*\[\s*0 0 (\d+) (\d+)")
            ' A MediaBox wider than it is tall is a landscape page.
            Assert.True(CInt(box.Groups(1).Value) > CInt(box.Groups(2).Value), "landscape page")
        Next
    End Sub

    <Fact>
    Public Sub AboutBoxOpensAndCloses()
        Using f As New ChartForm()
            ' ShowAboutBox blocks until ChartForm's timer closes the dialog; the entry begins with
            ' the dialog's caption.
            f.Chart.ShowAboutBox()
            Assert.Equal(1, f.Dialogs.Count)
            Assert.StartsWith("About", f.Dialogs(0))
        End Using
    End Sub

    <Fact>
    Public Sub LoggedErrorCanBeReadBack()
        ' Mono keeps event log entries only in its file store, here a scratch folder.
        Dim oldType As String = Environment.GetEnvironmentVariable("MONO_EVENTLOG_TYPE")
        ' Set before the chart is created, so every log write goes to the scratch store.
        Environment.SetEnvironmentVariable("MONO_EVENTLOG_TYPE", "local:" & Path.Combine(Scratch, "eventlog"))
        Using f As New ChartForm()
            Try
                f.Chart.LogEvent.Enable = True
                ' Index 1 is expected to be rejected on a new chart, which logs the error.
                f.Chart.GetYStackIndex(1)
                Dim log As New EventLog("XYChartNET")
                Assert.Contains(log.Entries.Cast(Of EventLogEntry), Function(en) en.Message.Contains("(GetYStackIndex) Invalid YScaleIndex (1)"))
                ' DisplayErrorMsg (on by default) shows the message too.
                Assert.Equal(1, f.Dialogs.Count)
                ' Clearing is expected to remove the event source as well.
                f.Chart.LogEvent.Clear()
                Assert.False(EventLog.SourceExists("XYChartNET"))
            Finally
                ' Restored even when an assertion fails, so later tests neither log nor use the
                ' scratch store.
                f.Chart.LogEvent.Enable = False
                Environment.SetEnvironmentVariable("MONO_EVENTLOG_TYPE", oldType)
            End Try
        End Using
    End Sub

End Class
