Imports Xunit

' The chart's data: Trend.AddData, ClearChartData, ChartData.
<Collection("Chart")>
Public Class ChartDataTests

    ''' <summary>
    ''' The value that marks a missing sample in data handed to AddData;
    ''' ChartDataReturnsWhatWasAddedWithGapsAsZero expects such a cell to come back from ChartData
    ''' as 0.
    ''' </summary>
    Const NULLDATA As Double = 1.79E+308

    ' n rows from x = first on: profile 0 has y = 10 + x (columns 0, 1), profile 1 y = 20 + x (2, 3).
    Private Shared Function Rows(ByVal first As Integer, ByVal n As Integer) As Double(,)
        Dim d(n - 1, 3) As Double
        For r As Integer = 0 To n - 1
            ' For example, Rows(4, 3) gives x = 4, 5, 6, so profile 1's y values are 24, 25, 26.
            d(r, 0) = first + r : d(r, 1) = 10 + first + r
            d(r, 2) = first + r : d(r, 3) = 20 + first + r
        Next
        Return d
    End Function

    ''' <summary>
    ''' Copies column c of every row into a flat array, so Assert.Equal can compare it with an array
    ''' literal.
    ''' </summary>
    Private Shared Function Column(ByVal d(,) As Double, ByVal c As Integer) As Double()
        Return Enumerable.Range(0, d.GetLength(0)).Select(Function(r) d(r, c)).ToArray()
    End Function

    Private Shared Function TrendOfTwoProfiles(ByVal numSamples As Integer) As ChartForm
        Dim f As New ChartForm()
        With f.Chart
            .NumProfiles = 2
            .Profile(0).NumSamples = numSamples
            .Profile(1).NumSamples = numSamples
            ' ClearChartData runs after the sample counts are set, and the tests expect ChartData
            ' then to hold numSamples rows, with unfilled cells as 0.
            .ClearChartData()
            .Trend.Enable = True
        End With
        Return f
    End Function

    <Fact>
    Public Sub TrendAddDataAppendsAndDropsTheOldestAtNumSamples()
        Using f = TrendOfTwoProfiles(4)
            f.Chart.Trend.AddData(3, Rows(1, 3))
            ' Three samples in four slots: the fourth row is still empty and reads 0.
            Assert.Equal({1.0, 2, 3, 0}, Column(f.Chart.ChartData, 0))
            ' Six samples for four slots, so the two oldest (x = 1, 2) are dropped and x = 3 to 6
            ' remain.
            f.Chart.Trend.AddData(3, Rows(4, 3))
            Assert.Equal({3.0, 4, 5, 6}, Column(f.Chart.ChartData, 2))
            Assert.Equal({23.0, 24, 25, 26}, Column(f.Chart.ChartData, 3))
            Assert.Empty(f.Dialogs)
        End Using
    End Sub

    <Fact>
    Public Sub ClearChartDataEmptiesEveryProfile()
        Using f = TrendOfTwoProfiles(4)
            f.Chart.Trend.AddData(3, Rows(1, 3))
            f.Chart.ClearChartData()
            Assert.All(f.Chart.ChartData.Cast(Of Double), Sub(v) Assert.Equal(0.0, v))
            f.Chart.Trend.AddData(1, Rows(7, 1))
            ' After the clear, new data starts again at row 0.
            Assert.Equal({7.0, 0, 0, 0}, Column(f.Chart.ChartData, 0))
        End Using
    End Sub

    <Fact>
    Public Sub ChartDataReturnsWhatWasAddedWithGapsAsZero()
        Using f = TrendOfTwoProfiles(3)
            Dim d = Rows(1, 2)
            d(1, 3) = NULLDATA
            f.Chart.Trend.AddData(2, d)
            ' Only profile 0 gets a third sample, so profile 1's third row stays 0, as does the
            ' gap.
            f.Chart.Trend.AddDataSingleProfile(0, 1, New Double(,) {{5, 50}})
            Dim data = f.Chart.ChartData
            Assert.Equal(New Double(,) {{1, 11, 1, 21}, {2, 12, 2, 0}, {5, 50, 0, 0}}, data)
            Assert.Empty(f.Dialogs)
        End Using
    End Sub

End Class
