Option Strict Off
Imports XYChartNet.XYChartNETCtl

' Output: page setup, print preview, printing, and the chart's data saved to a file or the clipboard.
Partial Public Class XYChartNETCtl

    Private Sub PageSetup()
    End Sub

    Private Sub PrintPreview()
    End Sub

    Public Sub PrintChart()
    End Sub

    Private Sub UpdatePrintSettings()
    End Sub

    Private Sub SaveChartDataToFile(ByVal fileName As String, ByVal delimiter As String, ByVal visibleOnly As Boolean)
    End Sub

    Private Sub SaveChartDataToClipboard(ByVal delimiter As String, ByVal visibleOnly As Boolean)
    End Sub

End Class
