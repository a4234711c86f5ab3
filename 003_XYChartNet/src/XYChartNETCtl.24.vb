Option Strict Off
Imports XYChartNet.XYChartNETCtl

' Toolbar modes and scroll bars: the initial toolbar state, zoom out all, crosshairs on request, the scroll bars' settings.
Partial Public Class XYChartNETCtl

    Private Sub InitToolbarState()
    End Sub

    Private Sub SetToolbarZoomOutAll()
    End Sub

    Private Sub SetToolbarCrosshairs(ByVal ButtonSelected As Boolean)
    End Sub

    Private Sub SetScrollProps()
    End Sub

End Class
