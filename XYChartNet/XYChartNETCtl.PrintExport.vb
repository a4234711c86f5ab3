Option Strict Off
Imports System.IO
Imports System.Drawing.Printing
Imports XYChartNet.XYChartNETCtl

' Output: page setup, print preview, printing, and the chart's data saved to a file or the clipboard.
Partial Public Class XYChartNETCtl

#Region " Print "

    ''' <summary>
    ''' Shows the page setup dialog for the chart's print document. The margins and orientation
    ''' chosen there are copied back to the print settings, so they are used by the next print.</summary>
    Private Sub PageSetup()
        Try
            gstrErrLastAction = "UpdatePrintSettings"
            UpdatePrintSettings()
            gstrErrLastAction = "PageSetupDialog"
            If PageSetupDialog.ShowDialog(Me) = DialogResult.OK Then
                gstrErrLastAction = "Copy page settings"
                ' Each assignment raises PrintSettingsChange, which applies the print settings to the
                ' print document again, so the dialog's values are read from a copy taken first.
                With CType(PrintDocument.DefaultPageSettings.Clone(), PageSettings)
                    m_PrintSettings.LeftMargin = .Margins.Left
                    m_PrintSettings.RightMargin = .Margins.Right
                    m_PrintSettings.TopMargin = .Margins.Top
                    m_PrintSettings.BottomMargin = .Margins.Bottom
                    If .Landscape Then
                        m_PrintSettings.Orientation = PrintOrientationOptions.poLandscape
                    Else
                        m_PrintSettings.Orientation = PrintOrientationOptions.poPortrait
                    End If
                End With
            End If
        Catch ex As Exception
            m_LogEvent.ErrHandling("PageSetup", ex.Message, gstrErrLastAction, gbPrevErrEncountered)
            If Not gbPrevErrEncountered Then gbPrevErrEncountered = True
        End Try
    End Sub

    ''' <summary>
    ''' Shows the print preview dialog. The chart image is captured first, as it is when
    ''' printing, and PrintDocument_PrintPage draws it on the previewed page.</summary>
    Private Sub PrintPreview()
        Try
            gstrErrLastAction = "UpdatePrintSettings"
            UpdatePrintSettings()
            gstrErrLastAction = "CaptureChartImage"
            CaptureChartImage()
            gstrErrLastAction = "PrintPreviewDialog"
            PrintPreviewDialog.ShowDialog(Me)
        Catch ex As Exception
            m_LogEvent.ErrHandling("PrintPreview", ex.Message, gstrErrLastAction, gbPrevErrEncountered)
            If Not gbPrevErrEncountered Then gbPrevErrEncountered = True
        End Try
    End Sub

    ''' <summary>
    ''' Prints the chart on one page with the print settings. When PrintSettings.ShowDialog is
    ''' True the print dialog is shown first and Cancel prints nothing.</summary>
    Public Sub PrintChart()
        Try
            gstrErrLastAction = "UpdatePrintSettings"
            UpdatePrintSettings()
            gstrErrLastAction = "CaptureChartImage"
            CaptureChartImage()
            If m_PrintSettings.ShowDialog Then
                gstrErrLastAction = "PrintDialog"
                If PrintDialog.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
            End If
            gstrErrLastAction = "Print"
            ' A preview or the print dialog may have left its own controller on the document.
            PrintDocument.PrintController = New StandardPrintController
            PrintDocument.Print()
        Catch ex As Exception
            m_LogEvent.ErrHandling("PrintChart", ex.Message, gstrErrLastAction, gbPrevErrEncountered)
            If Not gbPrevErrEncountered Then gbPrevErrEncountered = True
        End Try
    End Sub

    ''' <summary>
    ''' Applies the print settings (document name, copies, margins, orientation, color) to the
    ''' print document used by the page setup, print preview and print dialogs.</summary>
    ''' <remarks>The page settings need an installed printer: with none they are left alone here,
    ''' and printing reports the missing printer when it is asked for.</remarks>
    Private Sub UpdatePrintSettings()
        Try
            gstrErrLastAction = "UpdatePrintSettings"
            With PrintDocument
                .DocumentName = m_PrintSettings.DocumentName
                ' Copies is a Short; NumCopies has no upper limit.
                .PrinterSettings.Copies = CShort(System.Math.Min(m_PrintSettings.NumCopies, Short.MaxValue))
                If .PrinterSettings.IsValid Then
                    With .DefaultPageSettings
                        .Margins = New Margins(m_PrintSettings.LeftMargin, m_PrintSettings.RightMargin, _
                                               m_PrintSettings.TopMargin, m_PrintSettings.BottomMargin)
                        .Landscape = (m_PrintSettings.Orientation = PrintOrientationOptions.poLandscape)
                        .Color = m_PrintSettings.Color
                    End With
                End If
            End With
        Catch ex As Exception
            m_LogEvent.ErrHandling("UpdatePrintSettings", ex.Message, gstrErrLastAction, gbPrevErrEncountered)
            If Not gbPrevErrEncountered Then gbPrevErrEncountered = True
        End Try
    End Sub

    ''' <summary>
    ''' Every print setting raises PrintSettingsChange when it is set. RestoreDefaults sets them
    ''' all and then calls UpdatePrintSettings itself, so nothing is applied before InitProperties
    ''' is done.</summary>
    Private Sub m_PrintSettings_PrintSettingsChange() Handles m_PrintSettings.PrintSettingsChange
        If bInitDone Then UpdatePrintSettings()
    End Sub

#End Region

#Region " Export data "

    ''' <summary>
    ''' Writes the chart's data to a text file, replacing the file.</summary>
    ''' <param name="fileName">The file to write.</param>
    ''' <param name="delimiter">String written between the fields of a row.</param>
    ''' <param name="visibleOnly">If True, profiles that are not visible are left out.</param>
    Private Sub SaveChartDataToFile(ByVal fileName As String, ByVal delimiter As String, ByVal visibleOnly As Boolean)
        Try
            gstrErrLastAction = "ChartDataText"
            Dim strData As String = ChartDataText(delimiter, visibleOnly)
            gstrErrLastAction = "Write " & fileName
            File.WriteAllText(fileName, strData)
        Catch ex As Exception
            m_LogEvent.ErrHandling("SaveChartDataToFile", ex.Message, gstrErrLastAction, gbPrevErrEncountered)
            If Not gbPrevErrEncountered Then gbPrevErrEncountered = True
        End Try
    End Sub

    ''' <summary>
    ''' Puts the chart's data on the clipboard as text, in the same layout as SaveChartDataToFile.</summary>
    ''' <remarks>The clipboard is cleared first, so an empty chart leaves it empty.</remarks>
    Private Sub SaveChartDataToClipboard(ByVal delimiter As String, ByVal visibleOnly As Boolean)
        Try
            gstrErrLastAction = "ChartDataText"
            Dim strData As String = ChartDataText(delimiter, visibleOnly)
            gstrErrLastAction = "Clipboard"
            Clipboard.Clear()
            If strData <> "" Then Clipboard.SetText(strData)
        Catch ex As Exception
            m_LogEvent.ErrHandling("SaveChartDataToClipboard", ex.Message, gstrErrLastAction, gbPrevErrEncountered)
            If Not gbPrevErrEncountered Then gbPrevErrEncountered = True
        End Try
    End Sub

    ''' <summary>
    ''' The chart's data as text: one line a sample, with the X and Y of each exported profile
    ''' (at the scale factors, as ChartDataAtScaleFactor gives them) separated by the delimiter.
    ''' For example, two profiles give "x0;y0;x1;y1" per line with delimiter ";". A sample that
    ''' is missing (cNULLDATA) or beyond a shorter profile's end gives two empty fields; a row
    ''' where no exported profile has a sample (room not yet filled) is left out.</summary>
    Private Function ChartDataText(ByVal delimiter As String, ByVal visibleOnly As Boolean) As String
        Dim mData As Object = ChartDataAtScaleFactor()
        ' ChartDataAtScaleFactor returns 0 instead of an array when it fails; it has logged why.
        If Not TypeOf mData Is Double(,) Then Return ""
        Dim dData(,) As Double = CType(mData, Double(,))
        Dim sb As New System.Text.StringBuilder
        Dim line As New System.Text.StringBuilder
        Dim bFirst, bAnySample As Boolean
        For Row As Integer = 0 To dData.GetUpperBound(0)
            line.Length = 0
            bFirst = True
            bAnySample = False
            For Index As Integer = 0 To m_NumProfiles - 1
                If visibleOnly AndAlso Not m_Profile(Index).Visible Then Continue For
                If Not bFirst Then line.Append(delimiter)
                bFirst = False
                ' The raw values are tested, because cNULLDATA times a scale factor above 1 overflows.
                If Row < m_Profile(Index).NumSamples AndAlso _
                   m_ChartData(Index).xData(Row) <> cNULLDATA AndAlso m_ChartData(Index).yData(Row) <> cNULLDATA Then
                    line.Append(CStr(dData(Row, Index * 2))).Append(delimiter).Append(CStr(dData(Row, Index * 2 + 1)))
                    bAnySample = True
                Else
                    line.Append(delimiter)
                End If
            Next
            If bAnySample Then sb.Append(line.ToString).Append(vbCrLf)
        Next
        Return sb.ToString
    End Function

#End Region

End Class
