Option Strict Off
Imports System.ComponentModel
Imports XYChartNet.XYChartNETCtl

' Construction, the public properties a host sets, painting and resizing, and the trend data.
Partial Public Class XYChartNETCtl

#Region " Construction "

    ''' <summary>
    ''' Creates every object the other routines use, then applies the defaults. No file holds the
    ''' toolbar button images or the zoom and pan cursors: blank 16 x 16 images (the 24 pixel
    ''' button less its 4 pixel inset on each side) and standard cursors stand in for them.
    ''' </summary>
    Private Sub InitProperties()
        Dim i As Integer

        ' Shared by every instance, so it is created once.
        If m_LogEvent Is Nothing Then m_LogEvent = New C_LogEvent

        gDefaultFont = New Font("Arial", 8.25!)
        gTooltipFont = gDefaultFont
        LegendFont = gDefaultFont
        gMyPen = New Pen(Color.Black)
        gMySolidBrush = New SolidBrush(Color.Black)
        gMyTrialSolidBrush = New SolidBrush(Color.Black)
        gMyStringFormat = New StringFormat
        ' ClearChartImage disposes both before it makes them at the client size.
        gBitmap = New Bitmap(1, 1)
        gZoomWindowBitmap = New Bitmap(1, 1)

        gCrosshairs = New Bitmap(16, 16) : gZoom = New Bitmap(16, 16) : gZoomOutAll = New Bitmap(16, 16)
        gPan = New Bitmap(16, 16) : gPanDisabled = New Bitmap(16, 16) : gSaveImage = New Bitmap(16, 16)
        gExportData = New Bitmap(16, 16) : gPageSetup = New Bitmap(16, 16) : gPrintPreview = New Bitmap(16, 16)
        gPrintChart = New Bitmap(16, 16)
        gZoomInCursor = Cursors.Cross
        gZoomInBlackBackgroundCursor = Cursors.Cross
        gPanCursor = Cursors.Hand

        m_Gradient = New C_Gradient
        m_Trend = New C_Trend
        m_Title = New C_Title
        m_Toolbar = New C_Toolbar
        m_Scrollbars = New C_Scrollbar
        m_Legend = New C_Legend
        m_CrossHairs = New C_Crosshairs
        m_PrintSettings = New C_PrintSettings
        m_Border = New C_Line
        m_Plot = New C_Plot
        For i = 0 To 99
            m_YStack(i) = New C_YStack
            m_YStack(i).SetIndex(i)
            m_XAxis(i).Grid = New C_Line
            m_XAxis(i).Scale = New C_Scale
            m_YAxis(i).Grid = New C_Line
            m_YAxis(i).Scale = New C_YScale
        Next
        ' RestoreDefaults keeps profile 0 and sets it up.
        ReDim m_Profile(0)
        m_Profile(0) = New C_Profile

        ' One vertical scroll bar per Y stack; it shows only when a zoom or pan enables it.
        m_NumYStacks = 1
        AddVScrollControlArray()
        VScrollArray(0).Visible = False
        ScalesInit()

        RestoreDefaults()
        bInitDone = True
        ' The first paint lays the chart out.
        bRefresh = True
    End Sub

#End Region

#Region " Public properties "

    <Description("Determines the number of profiles (data sets) in the chart."), DefaultValue(1)> _
    Public Property NumProfiles() As Integer
        Get
            Return m_NumProfiles
        End Get
        Set(ByVal Value As Integer)
            Dim i As Integer
            If Value < 1 Or Value > cMAX_NUMPROFILES Then
                m_LogEvent.ErrLogging("NumProfiles", "Invalid input (" & Value & ") for NumProfiles.", EventLogEntryType.Error)
                Exit Property
            End If
            ' Kept profiles keep their settings and data; new ones take the defaults, empty.
            ReDim Preserve m_Profile(Value - 1)
            ReDim Preserve m_ChartData(Value - 1)
            For i = m_NumProfiles To Value - 1
                m_Profile(i) = New C_Profile
                With m_Profile(i)
                    .Label = "Profile" & i
                    .SetYScaleUB(m_NumYScales - 1)
                    .SetXScaleUB(m_NumXScales - 1)
                    .SetProfileIndex(i)
                End With
                ClearProfileData(i)
            Next
            m_NumProfiles = Value
            SizeLegendArrays()
            CalcAbsXY = True
        End Set
    End Property

    <Description("Determines the number of X scales."), DefaultValue(1)> _
    Public Property NumXScales() As Integer
        Get
            Return m_NumXScales
        End Get
        Set(ByVal Value As Integer)
            Dim i As Integer
            If Value < 1 Or Value > cMAX_AXISXSCALE Then
                m_LogEvent.ErrLogging("NumXScales", "Invalid input (" & Value & ") for NumXScales.", EventLogEntryType.Error)
                Exit Property
            End If
            m_NumXScales = Value
            ' A profile on a scale that no longer exists moves to scale 0.
            For i = 0 To m_NumProfiles - 1
                m_Profile(i).SetXScaleUB(Value - 1)
                If m_Profile(i).XScale >= Value Then m_Profile(i).XScale = 0
            Next
            CalcAbsXY = True
        End Set
    End Property

    <Description("Determines the number of Y scales."), DefaultValue(1)> _
    Public Property NumYScales() As Integer
        Get
            Return m_NumYScales
        End Get
        Set(ByVal Value As Integer)
            Dim i As Integer
            If Value < 1 Or Value > cMAX_AXISYSCALE Then
                m_LogEvent.ErrLogging("NumYScales", "Invalid input (" & Value & ") for NumYScales.", EventLogEntryType.Error)
                Exit Property
            End If
            m_NumYScales = Value
            ' A profile on a scale that no longer exists moves to scale 0.
            For i = 0 To m_NumProfiles - 1
                m_Profile(i).SetYScaleUB(Value - 1)
                If m_Profile(i).YScale >= Value Then m_Profile(i).YScale = 0
            Next
            For i = 0 To 99
                m_YStack(i).SetNumYScales(Value)
            Next
            SizeLegendArrays()
            CalcAbsXY = True
        End Set
    End Property

    <Description("Returns the properties of profile (data set) i.")> _
    Public ReadOnly Property Profile(ByVal i As Integer) As C_Profile
        Get
            Return m_Profile(i)
        End Get
    End Property

    <Description("Returns the grid and scale of X scale i.")> _
    Public ReadOnly Property XAxis(ByVal i As Integer) As XSCALEPROP
        Get
            Return m_XAxis(i)
        End Get
    End Property

    <Description("Returns the grid and scale of Y scale i.")> _
    Public ReadOnly Property YAxis(ByVal i As Integer) As YSCALEPROP
        Get
            Return m_YAxis(i)
        End Get
    End Property

    <Description("Determines the chart's title."), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
    Public ReadOnly Property Title() As C_Title
        Get
            Return m_Title
        End Get
    End Property

    <Description("Determines the legend's characteristics."), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
    Public ReadOnly Property Legend() As C_Legend
        Get
            Return m_Legend
        End Get
    End Property

    <Description("Determines the border around the chart."), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
    Public ReadOnly Property Border() As C_Line
        Get
            Return m_Border
        End Get
    End Property

    <Description("Determines the plot area's characteristics."), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
    Public ReadOnly Property Plot() As C_Plot
        Get
            Return m_Plot
        End Get
    End Property

    <Description("Determines the crosshairs' characteristics."), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
    Public ReadOnly Property Crosshairs() As C_Crosshairs
        Get
            Return m_CrossHairs
        End Get
    End Property

    <Description("Determines the toolbar's characteristics."), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
    Public ReadOnly Property Toolbar() As C_Toolbar
        Get
            Return m_Toolbar
        End Get
    End Property

    <Description("Determines the trending characteristics and adds trend data."), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
    Public ReadOnly Property Trend() As C_Trend
        Get
            Return m_Trend
        End Get
    End Property

    <Description("Determines whether the scroll bars show after a zoom."), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
    Public ReadOnly Property Scrollbars() As C_Scrollbar
        Get
            Return m_Scrollbars
        End Get
    End Property

    <Description("Determines the margins, orientation, copies and document name of a printed chart."), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
    Public ReadOnly Property PrintSettings() As C_PrintSettings
        Get
            Return m_PrintSettings
        End Get
    End Property

    <Description("Determines how errors are logged and displayed."), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
    Public ReadOnly Property LogEvent() As C_LogEvent
        Get
            Return m_LogEvent
        End Get
    End Property

    ''' <summary>
    ''' The chart's data at the scale factors: one row a sample, column 2i the X and 2i + 1 the Y
    ''' of profile i. Cells with no sample are 0.
    ''' </summary>
    <Description("(Read-only) Returns the chart data; column 2i holds the X and 2i+1 the Y values of profile i."), Browsable(False)> _
    Public ReadOnly Property ChartData() As Double(,)
        Get
            Dim i, k As Integer
            Dim data(,) As Double = ChartDataAtScaleFactor()
            For i = 0 To m_NumProfiles - 1
                For k = 0 To m_Profile(i).NumSamples - 1
                    If m_ChartData(i).xData(k) = cNULLDATA Then data(k, 2 * i) = 0
                    If m_ChartData(i).yData(k) = cNULLDATA Then data(k, 2 * i + 1) = 0
                Next
            Next
            Return data
        End Get
    End Property

    <Description("Determines whether the host's ExportDataButtonSelected handler replaces the built-in data export."), DefaultValue(False)> _
    Public Property OverrideExportDataButton() As Boolean
        Get
            Return m_OverrideExportDataButton
        End Get
        Set(ByVal Value As Boolean)
            m_OverrideExportDataButton = Value
        End Set
    End Property

    ''' <summary>
    ''' The chart is drawn with m_BackColor, so the control's BackColor sets both.
    ''' </summary>
    <Description("Determines the background color outside the plot area."), DefaultValue(GetType(Color), "LightGray")> _
    Public Overrides Property BackColor() As Color
        Get
            Return MyBase.BackColor
        End Get
        Set(ByVal Value As Color)
            m_BackColor = Value
            MyBase.BackColor = Value
        End Set
    End Property

#End Region

#Region " Painting and resizing "

    ''' <summary>
    ''' Refresh lays the chart out and draws it, Redraw draws it again in the same layout; both
    ''' only set a flag and repaint, and the drawing happens here. The zoom window, the crosshairs
    ''' and the toolbar hover are drawn over the chart image.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        If bInitDone Then
            If bRefresh Then
                bRefresh = False
                bRedraw = False
                PosSizeObjects()
                GenerateChart()
            ElseIf bRedraw Then
                bRedraw = False
                ClearChartImage()
                GenerateChart()
            End If
            If ZoomStarted Then
                gMyPen.Color = m_ZoomWindowColor
                gMyPen.Width = 1
                gMyPen.DashStyle = Drawing2D.DashStyle.Dot
                e.Graphics.DrawRectangle(gMyPen, ZoomRectangle)
            End If
            If CrosshairsSelect Then DisplayCrosshairsNCoords(XCrossHair, YCrossHair, LastYIndex, e)
            If bInToolbarArea Then DisplayToolbarHover(e)
            bToolbarButtonClicked = False
        End If
        MyBase.OnPaint(e)
    End Sub

    ''' <summary>
    ''' A new size lays the chart out again at the next paint and raises the control's own Resize
    ''' event.
    ''' </summary>
    Protected Overrides Sub OnResize(ByVal e As EventArgs)
        MyBase.OnResize(e)
        If Not bInitDone Then Exit Sub
        bRefresh = True
        Invalidate()
        RaiseEvent Resize()
    End Sub

#End Region

#Region " Chart data and trend "

    ''' <summary>
    ''' Empties every profile: NumSamples cells each, all cNULLDATA (no sample).
    ''' </summary>
    Public Sub ClearChartData()
        Dim i As Integer
        For i = 0 To m_NumProfiles - 1
            ClearProfileData(i)
        Next
        CalcAbsXY = True
    End Sub

    Private Sub ClearProfileData(ByVal i As Integer)
        With m_ChartData(i)
            ReDim .xData(m_Profile(i).NumSamples - 1)
            ReDim .yData(m_Profile(i).NumSamples - 1)
            For k As Integer = 0 To .xData.Length - 1
                .xData(k) = cNULLDATA
                .yData(k) = cNULLDATA
            Next
        End With
        m_Profile(i).ClearNumSamplesChanged()
    End Sub

    ' The legend lists hold an entry for every profile under every Y scale, and a row for every
    ' profile and every Y scale.
    Private Sub SizeLegendArrays()
        ReDim LegendDisplay(m_NumYScales - 1)
        For i As Integer = 0 To m_NumYScales - 1
            ReDim LegendDisplay(i).Profile(m_NumProfiles - 1)
        Next
        ReDim LegendRow(m_NumProfiles + m_NumYScales - 1)
    End Sub

    ' Trend.AddData: row r of the array is a sample, column 2i the X and 2i + 1 the Y of profile i.
    Private Sub m_Trend_TrendDataAdded(ByVal NumSamples As Integer, ByVal DataToAddArray As Object, _
                                       ByVal appendOpt As AppendOpts) Handles m_Trend.TrendDataAdded
        For i As Integer = 0 To m_NumProfiles - 1
            AppendTrendData(i, NumSamples, DataToAddArray, 2 * i)
        Next
    End Sub

    ' Trend.AddDataSingleProfile: X in column 0 and Y in column 1.
    Private Sub m_Trend_TrendDataAddedSingleProfile(ByVal idxProfile As Integer, ByVal NumSamples As Integer, _
                        ByVal DataToAddArray As Object, ByVal appendOpt As AppendOpts) Handles m_Trend.TrendDataAddedSingleProfile
        If idxProfile < 0 Or idxProfile >= m_NumProfiles Then
            m_LogEvent.ErrLogging("Trend.AddDataSingleProfile", "Invalid profile index (" & idxProfile & ").", EventLogEntryType.Error)
            Exit Sub
        End If
        AppendTrendData(idxProfile, NumSamples, DataToAddArray, 0)
    End Sub

    ' A new DisplayLength takes effect when the X range is next calculated (ApplyTrendWindow).
    Private Sub m_Trend_TrendDispLength() Handles m_Trend.TrendDispLength
        CalcAbsXY = True
    End Sub

    ''' <summary>
    ''' Appends rows 0 to n - 1 of data (X in column col, Y in col + 1) after the last sample of
    ''' profile i. The profile holds at most its NumSamples: when full, the oldest samples are
    ''' dropped to make room, and of more rows than fit only the last ones are kept.
    ''' </summary>
    Private Sub AppendTrendData(ByVal i As Integer, ByVal n As Integer, ByVal data As Object, ByVal col As Integer)
        Dim r, filled, first, drop As Integer
        Try
            With m_ChartData(i)
                ' The samples fill the front of the arrays; the cells after the last X are empty.
                filled = .xData.Length
                Do While filled > 0 AndAlso .xData(filled - 1) = cNULLDATA
                    filled -= 1
                Loop
                first = Math.Max(0, n - .xData.Length)
                drop = Math.Max(0, filled + n - first - .xData.Length)
                If drop > 0 Then
                    Array.Copy(.xData, drop, .xData, 0, filled - drop)
                    Array.Copy(.yData, drop, .yData, 0, filled - drop)
                    filled -= drop
                End If
                For r = first To n - 1
                    .xData(filled) = CDbl(data(r, col))
                    .yData(filled) = CDbl(data(r, col + 1))
                    filled += 1
                Next
            End With
            CalcAbsXY = True
            DrawPlotPoints = True
        Catch ex As Exception
            m_LogEvent.ErrHandling("Trend.AddData", ex.Message, "Profile " & i, gbPrevErrEncountered)
            If Not gbPrevErrEncountered Then gbPrevErrEncountered = True
        End Try
    End Sub

    ''' <summary>
    ''' While trending, an auto X scale shows the last DisplayLength of X, the newest sample at the
    ''' right edge. With tsoLeft the first sample stays at the left edge until the data is longer.
    ''' </summary>
    Private Sub ApplyTrendWindow(ByRef props As typSCALEPROPERTIES)
        If m_Trend.StartPosition = TrendStartOptions.tsoLeft And props.dMax - props.dMin < m_Trend.DisplayLength Then
            props.dMax = props.dMin + m_Trend.DisplayLength
        Else
            props.dMin = props.dMax - m_Trend.DisplayLength
        End If
    End Sub

#End Region

End Class
