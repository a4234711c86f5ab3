Option Strict Off
Imports XYChartNet.XYChartNETCtl

' Construction, the public properties a host sets, painting and resizing, and the trend data.
Partial Public Class XYChartNETCtl

    Private Sub InitProperties()
    End Sub

    Public Sub ClearChartData()
    End Sub

End Class
