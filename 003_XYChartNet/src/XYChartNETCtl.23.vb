Option Strict Off
Imports XYChartNet.XYChartNETCtl

' Scales: Y scale generation, the scale arithmetic, tick formatting and the drawing of the X and Y scales.
Partial Public Class XYChartNETCtl

    Private Sub GenerateYScale(ByVal iScale As Integer)
    End Sub

    Private Function fnGraphScale(ByVal bLog As Boolean, ByVal bDateTime As Boolean, ByVal bFreezeScale As Boolean, _
        ByVal dPrevScale As Double, ByVal dMin As Double, ByVal dMax As Double, ByVal dScaleInterval As Double, _
        ByVal iNumMajDivs As Integer) As typSCALERESULTS
    End Function

    Private Sub EnsureValidMinMax(ByRef props As typSCALEPROPERTIES)
    End Sub

    Private Function FormatTickValue(ByVal dValue As Double, ByRef typScale As typSCALE) As String
        Return ""
    End Function

    Private Function GetDecimalSeparator() As String
        Return "."
    End Function

    Private Sub DrawXScale()
    End Sub

    Private Sub DrawYScale()
    End Sub

End Class
