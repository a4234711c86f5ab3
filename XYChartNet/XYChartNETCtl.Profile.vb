Option Explicit On

Imports System.Windows.Forms
Imports System.ComponentModel
Imports System.Drawing
Imports System.Math
Imports System.Diagnostics


Partial Public Class XYChartNETCtl
    Inherits System.Windows.Forms.UserControl

#Region " Public, class level classes "

    ''' <summary>
    ''' Holds the legend display options. Position is the only setting here that is validated.
    ''' </summary>
    Public Class C_Legend

        ''' <summary>
        ''' Each initial value here equals the DefaultValue attribute on its property, so the
        ''' Windows Forms designer writes a setting out only after it has been changed, and Reset in
        ''' the property grid brings back these values.
        ''' </summary>
        Private mvarVisible As Boolean = True
        Private mvarBorderVisible As Boolean = False
        Private mvarYScaleLabelVisible As Boolean = False
        ''' <summary>
        ''' Starts at rlRight, one end of the range the Position setter accepts, so a new legend
        ''' always holds a position that setter would have allowed.
        ''' </summary>
        Private mvarPosition As RLPositionOptions = RLPositionOptions.rlRight

        ''' <summary>
        ''' NotifyParentProperty(True) tells the property grid to refresh the property that holds
        ''' this object when this value is edited; Visible itself takes any Boolean with no check.
        ''' </summary>
        <NotifyParentProperty(True)> _
            <Description("Determines whether or not the legend is displayed.")> _
                <DefaultValue(True)> _
                    Public Property Visible() As Boolean
            Get
                Return mvarVisible
            End Get
            Set(ByVal Value As Boolean)
                ' Stored as given. C_Legend declares no event, unlike C_Scrollbar, so assigning a
                ' legend setting runs no handler.
                mvarVisible = Value
            End Set
        End Property

        <NotifyParentProperty(True)> _
            <Description("Determines whether or not a border is displayed around the legend.")> _
                <DefaultValue(False)> _
                    Public Property BorderVisible() As Boolean
            Get
                Return mvarBorderVisible
            End Get
            Set(ByVal Value As Boolean)
                ' BorderVisible is stored apart from Visible, so a border can be switched on while
                ' the legend itself is hidden.
                mvarBorderVisible = Value
            End Set
        End Property

        <NotifyParentProperty(True)> _
            <Description("Determines whether or not the Legend will contain the y-axis scale label(s).")> _
                <DefaultValue(False)> _
                    Public Property YScaleVisible() As Boolean
            Get
                ' YScaleVisible is backed by mvarYScaleLabelVisible; the property and field names
                ' differ, so search for the field name when tracing where the value goes.
                Return mvarYScaleLabelVisible
            End Get
            Set(ByVal Value As Boolean)
                mvarYScaleLabelVisible = Value
            End Set
        End Property

        <NotifyParentProperty(True)> _
            <Description("Determines location of the Legend, either right or left of the plot area.")> _
                <DefaultValue(GetType(RLPositionOptions), "rlRight")> _
                    Public Property Position() As RLPositionOptions
            Get
                ' Returns rlRight until a valid value is assigned, because the field initializer
                ' sets it and a rejected value never reaches the field.
                Return mvarPosition
            End Get
            Set(ByVal Value As RLPositionOptions)
                ' A rejected value is logged and the property exits without throwing, so the
                ' previous position is kept. The check assumes rlRight and rlLeft are the lowest
                ' and highest values of RLPositionOptions.
                If Value < RLPositionOptions.rlRight Or Value > RLPositionOptions.rlLeft Then
                    ' ErrLogging is handed "C_Legend.Position" and the Error entry type; no
                    ' exception reaches the caller, so reading Position back is the only way for
                    ' that code to see the value was refused.
                    m_LogEvent.ErrLogging("C_Legend.Position", "Invalid input for Legend Position.", EventLogEntryType.Error)
                    Exit Property
                End If
                ' Reached only for values from rlRight to rlLeft; assigning rlLeft stores it,
                ' while a value cast from an Integer above rlLeft is logged and dropped.
                mvarPosition = Value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Holds scrollbar visibility. ScrollbarChange fires whenever either flag is assigned.
    ''' </summary>
    Public Class C_Scrollbar
        ''' <summary>
        ''' Both flags start True through field initializers, which do not go through the property
        ''' setters, so creating a C_Scrollbar raises no ScrollbarChange.
        ''' </summary>
        Private mvarHorizontalVisible As Boolean = True
        Private mvarVerticalVisible As Boolean = True
        ' This event declaration informs WithEvents that it will be triggered.
        Event ScrollbarChange()

        ''' <summary>
        ''' RefreshProperties.Repaint makes the property grid repaint its view after an edit here;
        ''' the ScrollbarChange event is raised separately by the setter.
        ''' </summary>
        <NotifyParentProperty(True), RefreshProperties(RefreshProperties.Repaint), _
            Description("Determines whether or not the horizontal scrollbar is displayed."), _
            DefaultValue(True)> _
        Public Property HorizontalVisible() As Boolean
            Get
                ' Reading the flag raises nothing; only assignment raises ScrollbarChange.
                Return mvarHorizontalVisible
            End Get
            Set(ByVal Value As Boolean)
                ' The event is raised on every assignment, even when the value does not change,
                ' and handlers run before the setter returns.
                mvarHorizontalVisible = Value
                ' Raise the event.
                RaiseEvent ScrollbarChange()
            End Set
        End Property

        ''' <summary>
        ''' Same attributes as HorizontalVisible; the two flags are stored separately, so the
        ''' scrollbars can be shown or hidden in any combination.
        ''' </summary>
        <NotifyParentProperty(True), RefreshProperties(RefreshProperties.Repaint), _
            Description("Determines whether or not the vertical scrollbar is displayed."), _
            DefaultValue(True)> _
        Public Property VerticalVisible() As Boolean
            Get
                Return mvarVerticalVisible
            End Get
            Set(ByVal Value As Boolean)
                ' Raised on every assignment, as with HorizontalVisible.
                mvarVerticalVisible = Value
                ' Raise the event.
                RaiseEvent ScrollbarChange()
            End Set
        End Property

    End Class

    Partial Public Class C_Crosshairs
        ''' <summary>
        ''' Any Boolean is stored as given and, unlike the C_Scrollbar properties, no event is
        ''' raised on assignment.
        ''' </summary>
        <DefaultValue(False), Description("Determines whether or not to display the y-crosshair coordinate in the legend."), _
            NotifyParentProperty(True)> _
        Public Property YCoordInLegend() As Boolean
            Get
                Return mvarYCoordInLegend
            End Get
            Set(ByVal Value As Boolean)
                mvarYCoordInLegend = Value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Holds per-series appearance, sample and scale settings. Invalid assignments are logged and
    ''' ignored, so each getter returns either the last accepted value or the field's initial value.
    ''' </summary>
    Public Class C_Profile
        ''' <summary>
        ''' Highest Y scale index YScale accepts. Only SetYScaleUB changes it, and as a Friend
        ''' method it can be called only from inside this assembly.
        ''' </summary>
        Private mvarYScaleUB As Integer = 0
        ''' <summary>
        ''' The X counterpart, changed only by SetXScaleUB.
        ''' </summary>
        Private mvarXScaleUB As Integer = 0
        Private mvarProfileIndex As Integer = 0
        ''' <summary>
        ''' Becomes True in the NumSamples setter and False only in ClearNumSamplesChanged. It
        ''' starts False, so a profile whose NumSamples was never assigned reports no change even
        ''' though NumSamples reads 100.
        ''' </summary>
        Private mvarNumSamplesChanged As Boolean = False

        ''' <summary>
        ''' The four line flags are reached only through Friend properties, so code outside this
        ''' assembly cannot read or set them and the property grid, which lists public properties,
        ''' never shows them.
        ''' </summary>
        Private mvarVerticalLine1 As Boolean = False
        Private mvarVerticalLine2 As Boolean = False
        Private mvarHorizontalLine1 As Boolean = False
        Private mvarHorizontalLine2 As Boolean = False

        ''' <summary>
        ''' Starts at cfNone, the low end of the range ChartFeatureType accepts.
        ''' </summary>
        Private mvarChartFeatureType As ChartFeatureOptions = ChartFeatureOptions.cfNone
        ''' <summary>
        ''' Both scale indices start at 0, the one index YScale and XScale accept before their upper
        ''' bounds are raised.
        ''' </summary>
        Private mvarProfileYScale As Integer = 0
        Private mvarProfileXScale As Integer = 0
        ''' <summary>
        ''' The default label "Profile" is 7 characters, inside the 1 to 100 range the Label setter
        ''' enforces, so every profile starts with a label that setter would accept.
        ''' </summary>
        Private mvarLabel As String = "Profile"
        Private mvarMarkerOption As LineOptions = LineOptions.loCustom
        Private mvarMarkerBorderColor As Color = Color.Black
        Private mvarMarkerFillColor As Color = Color.Black
        ''' <summary>
        ''' Starts at 1, the lowest size MarkerSize accepts.
        ''' </summary>
        Private mvarMarkerSize As Integer = 1
        Private mvarMarkerStyle As MarkerStyleOptions = MarkerStyleOptions.msCircle
        Private mvarVisible As Boolean = True
        ''' <summary>
        ''' NumSamples starts at 100 and both step fields at 1, so the defaults already satisfy the
        ''' rule that each step lies between 1 and NumSamples.
        ''' </summary>
        Private mvarNumSamples As Integer = 100
        Private mvarSampleStep As Integer = 1
        Private mvarMarkerSampleStep As Integer = 1
        Private mvarDisplayInLegend As Boolean = True
        Private mvarLineColor As Color = Color.Black
        Private mvarLineOption As LineOptions = LineOptions.loCustom
        Private mvarLineWidth As WidthOptions = WidthOptions.woOnePoint
        Private mvarLineStyle As StyleOptions = StyleOptions.soSolid
        ''' <summary>
        ''' 0 is the lowest tension SplineTension accepts.
        ''' </summary>
        Private mvarSplineTension As Single = 0
        Private mvarStairMode As Boolean = False
        Private mvarBarHorizontal As Boolean = False
        ''' <summary>
        ''' Starts at 1 because BarWidth rejects 0 and negative widths; the setter could never
        ''' assign a 0 start value.
        ''' </summary>
        Private mvarBarWidth As Double = 1
        Private mvarBarBorderWidth As WidthOptions = WidthOptions.woOnePoint
        Private mvarBarBorderColor As Color = Color.Black
        Private mvarBarFillColor As Color = Color.Black
        Private mvarBarReference As Double = 0
        Private mvarFillEnabled As Boolean = False
        Private mvarFillReference As Double = 0
        Private mvarFillHorizontal As Boolean = False
        ''' <summary>
        ''' FillColor is the only color default here that is not Black, matching its DefaultValue of
        ''' LightYellow.
        ''' </summary>
        Private mvarFillColor As Color = Color.LightYellow
        ''' <summary>
        ''' These Doubles have no initializer and so start at 0; FillXRefPoint and FillYRefPoint
        ''' return 0 until they are assigned.
        ''' </summary>
        Private mvarFillRefXPoint As Double
        Private mvarFillRefYPoint As Double
        Private mvarFillRefFirstPoint As Double
        Private mvarFillRefLastPoint As Double
        ''' <summary>
        ''' Nothing until FillPoints is assigned, so FillPoints reads Nothing on a new profile.
        ''' </summary>
        Private mvarFillPoints() As PointF
        ''' <summary>
        ''' Both start False, matching the DefaultValue of their properties.
        ''' </summary>
        Private mvarXValuesAlwaysIncr As Boolean
        Private mvarYValuesAlwaysIncr As Boolean

        ''' <summary>
        ''' Sets the highest index YScale will accept. YScale compares against it only when YScale
        ''' is assigned.
        ''' </summary>
        Friend Sub SetYScaleUB(ByVal scaleNum As Integer)

            ' No check is made on scaleNum. After SetYScaleUB(2), YScale accepts 0, 1 and 2 and
            ' logs 3 as invalid; with a negative bound every YScale assignment fails, since no
            ' value is both at least 0 and at most the bound.
            mvarYScaleUB = scaleNum

        End Sub

        ''' <summary>
        ''' Sets the highest index XScale will accept. XScale compares against it only when XScale
        ''' is assigned.
        ''' </summary>
        Friend Sub SetXScaleUB(ByVal scaleNum As Integer)

            ' Works as SetYScaleUB does, for XScale: after SetXScaleUB(1), XScale accepts 0 and 1
            ' and logs 2.
            mvarXScaleUB = scaleNum

        End Sub

        ''' <summary>
        ''' Stores the index as given, with no range check.
        ''' </summary>
        Friend Sub SetProfileIndex(ByVal profileIndex As Integer)

            mvarProfileIndex = profileIndex

        End Sub

        ''' <summary>
        ''' Reports whether NumSamples has been assigned since the last ClearNumSamplesChanged.
        ''' </summary>
        Friend Function GetNumSamplesChanged() As Boolean

            ' Reading the flag leaves it set; the caller clears it with ClearNumSamplesChanged
            ' once it has acted on the change, otherwise every later read reports True again.
            Return mvarNumSamplesChanged

        End Function

        Friend Sub ClearNumSamplesChanged()

            ' After this, only the next accepted NumSamples assignment sets the flag; a rejected
            ' one, such as 0, leaves it False.
            mvarNumSamplesChanged = False

        End Sub

        <NotifyParentProperty(True), _
           Description("Determines the style the profile line will be displayed with."), _
           DefaultValue(GetType(StyleOptions), "soSolid")> _
       Public Property LineStyle() As StyleOptions
            Get
                Return mvarLineStyle
            End Get
            Set(ByVal Value As StyleOptions)
                ' The check assumes the StyleOptions values run contiguously from soSolid to
                ' soDashDotDot. Any member added outside that span would be rejected here.
                If Value < StyleOptions.soSolid Or Value > StyleOptions.soDashDotDot Then
                    ' A rejected style is logged and the previous style, soSolid on a new profile,
                    ' stays in place.
                    m_LogEvent.ErrLogging("C_Profile.LineStyle", "Invalid input for Profile LineStyle.", EventLogEntryType.Error)
                    Exit Property
                End If
                mvarLineStyle = Value
            End Set
        End Property

        <NotifyParentProperty(True), _
           Description("Determines the width the profile line will be displayed with."), _
           DefaultValue(GetType(WidthOptions), "woOnePoint")> _
       Public Property LineWidth() As WidthOptions
            Get
                Return mvarLineWidth
            End Get
            Set(ByVal Value As WidthOptions)
                ' Accepts woOnePoint through woFivePoint. BarBorderWidth checks the same range.
                If Value < WidthOptions.woOnePoint Or Value > WidthOptions.woFivePoint Then
                    ' Logged and dropped, so LineWidth keeps woOnePoint or the last accepted
                    ' width.
                    m_LogEvent.ErrLogging("C_Profile.LineWidth", "Invalid input for Profile LineWidth.", EventLogEntryType.Error)
                    Exit Property
                End If
                mvarLineWidth = Value
            End Set
        End Property

        <NotifyParentProperty(True), _
           Description("Determines whether or not a profile line is to be displayed."), _
           DefaultValue(GetType(LineOptions), "loCustom")> _
       Public Property LineOption() As LineOptions
            Get
                Return mvarLineOption
            End Get
            Set(ByVal Value As LineOptions)
                ' Accepts loNone through loCustom. MarkerOption uses the same range.
                If Value < LineOptions.loNone Or Value > LineOptions.loCustom Then
                    ' The entry is logged under "C_Profile.LineOption" and no exception is thrown,
                    ' so the caller sees the refusal only by reading the property back.
                    m_LogEvent.ErrLogging("C_Profile.LineOption", "Invalid input for Profile LineOption.", EventLogEntryType.Error)
                    Exit Property
                End If
                mvarLineOption = Value
            End Set
        End Property

        <NotifyParentProperty(True), _
           Description("Determines the color the profile line will be displayed in."), _
           DefaultValue(GetType(Color), "Black")> _
       Public Property LineColor() As Color
            Get
                Return mvarLineColor
            End Get
            Set(ByVal Value As Color)
                ' No validation: any Color value is stored, Color.Empty included.
                mvarLineColor = Value
            End Set
        End Property

        <NotifyParentProperty(True), _
            Description("Determines whether the profile's line segments will be displayed as steps."), _
            DefaultValue(False)> _
        Public Property StairMode() As Boolean
            Get
                Return mvarStairMode
            End Get
            Set(ByVal Value As Boolean)
                ' StairMode is a plain flag, stored with no check and raising no event.
                mvarStairMode = Value
            End Set
        End Property

        ''' <summary>
        ''' The body is empty; every default comes from the field initializers, which run as part of
        ''' this constructor before its body.
        ''' </summary>
        Public Sub New()
            ' the constructor is used to set default colors when chosen in Properties window
        End Sub

        <NotifyParentProperty(True), _
            Description("Determines which Y-axis scale the Profile will be plotted against."), _
                DefaultValue(GetType(Integer), "0")> _
        Public Property YScale() As Integer
            Get
                Return mvarProfileYScale
            End Get
            Set(ByVal Value As Integer)
                ' The upper bound comes from SetYScaleUB and starts at 0, so only scale 0 is
                ' accepted until that is called. A stored YScale is not re-checked if the bound
                ' later shrinks.
                If Value < 0 Or Value > mvarYScaleUB Then
                    ' The message carries the value and the current bound; with bound 2 and value
                    ' 3 it reads "Invalid input (3) for YScale.  Valid range is 0..2."
                    m_LogEvent.ErrLogging("C_Profile.YScale", "Invalid input (" & Value & ") for YScale.  Valid range is 0.." & mvarYScaleUB & ".", EventLogEntryType.Error)
                    Exit Property
                End If
                mvarProfileYScale = Value
            End Set
        End Property

        <NotifyParentProperty(True), _
            Description("Determines which X-axis scale the Profile will be plotted against."), _
                DefaultValue(GetType(Integer), "0")> _
        Public Property XScale() As Integer
            Get
                Return mvarProfileXScale
            End Get
            Set(ByVal Value As Integer)
                ' Same rule as YScale, with the bound taken from SetXScaleUB.
                If Value < 0 Or Value > mvarXScaleUB Then
                    ' With SetXScaleUB(1) and a value of -1 the message reads "Invalid input (-1)
                    ' for XScale.  Valid range is 0..1."
                    m_LogEvent.ErrLogging("C_Profile.XScale", "Invalid input (" & Value & ") for XScale.  Valid range is 0.." & mvarXScaleUB & ".", EventLogEntryType.Error)
                    Exit Property
                End If
                mvarProfileXScale = Value
            End Set
        End Property

        <NotifyParentProperty(True), _
            Description("Determines the label that will be displayed for the Profile in the Legend."), _
                DefaultValue(GetType(String), "Profile")> _
        Public Property Label() As String
            Get
                Return mvarLabel
            End Get
            Set(ByVal Value As String)
                ' Len returns 0 for Nothing, so a Nothing label is rejected as empty. Accepted
                ' labels are 1 to 100 characters.
                If Len(Value) > 100 Then
                    ' A 101-character label lands here and is logged; a 100-character label passes
                    ' both tests and is stored.
                    m_LogEvent.ErrLogging("C_Profile.Label", "Profile label cannot exceed 100 characters.", EventLogEntryType.Error)
                    Exit Property
                ElseIf Len(Value) = 0 Then
                    ' Reached for "" and for Nothing alike, because Len returns 0 for both.
                    m_LogEvent.ErrLogging("C_Profile.Label", "Profile label cannot be empty.", EventLogEntryType.Error)
                    Exit Property
                End If
                mvarLabel = Value
            End Set
        End Property

        <NotifyParentProperty(True), _
            Description("Determines whether or not a marker, for the individual Profile datapoints, is to be displayed."), _
                DefaultValue(GetType(LineOptions), "loCustom")> _
        Public Property MarkerOption() As LineOptions
            Get
                Return mvarMarkerOption
            End Get
            Set(ByVal Value As LineOptions)
                ' Same range as LineOption, but the two settings are checked and stored
                ' separately, so either may be loNone while the other is not.
                If Value < LineOptions.loNone Or Value > LineOptions.loCustom Then
                    m_LogEvent.ErrLogging("C_Profile.MarkerOption", "Invalid input for MarkerOption.", EventLogEntryType.Error)
                    Exit Property
                End If
                mvarMarkerOption = Value
            End Set
        End Property

        <NotifyParentProperty(True), _
            Description("Determines the color the marker will be outlined in."), _
                DefaultValue(GetType(Color), "Black")> _
        Public Property MarkerBorderColor() As Color
            Get
                Return mvarMarkerBorderColor
            End Get
            Set(ByVal Value As Color)
                ' Stored without a check, like MarkerFillColor.
                mvarMarkerBorderColor = Value
            End Set
        End Property

        <NotifyParentProperty(True), _
            Description("Determines the color the marker will be filled in with."), _
                DefaultValue(GetType(Color), "Black")> _
        Public Property MarkerFillColor() As Color
            Get
                Return mvarMarkerFillColor
            End Get
            Set(ByVal Value As Color)
                mvarMarkerFillColor = Value
            End Set
        End Property

        <NotifyParentProperty(True), _
            Description("Determines the display size of the marker."), _
                DefaultValue(GetType(Integer), "1")> _
        Public Property MarkerSize() As Integer
            Get
                Return mvarMarkerSize
            End Get
            Set(ByVal Value As Integer)
                ' Accepts 1 to 50. A rejected size keeps the previous one, which starts at 1.
                If Value < 1 Or Value > 50 Then
                    ' For example 0 and 51 are both logged here, while 1 and 50 are stored.
                    m_LogEvent.ErrLogging("C_Profile.MarkerSize", "Invalid input for MarkerSize.  Valid range is 1..50.", EventLogEntryType.Error)
                    Exit Property
                End If
                mvarMarkerSize = Value
            End Set
        End Property

        <NotifyParentProperty(True), _
            Description("Determines the style the marker will be displayed in."), _
                DefaultValue(GetType(MarkerStyleOptions), "msCircle")> _
        Public Property MarkerStyle() As MarkerStyleOptions
            Get
                Return mvarMarkerStyle
            End Get
            Set(ByVal Value As MarkerStyleOptions)
                ' Every style from msCircle to msTriangle is accepted, so a reset to the default
                ' msCircle passes.
                If Value < MarkerStyleOptions.msCircle Or Value > MarkerStyleOptions.msTriangle Then
                    ' Logged and ignored; MarkerStyle keeps msCircle or the last accepted style.
                    m_LogEvent.ErrLogging("C_Profile.MarkerStyle", "Invalid input for MarkerStyle.", EventLogEntryType.Error)
                    Exit Property
                End If
                mvarMarkerStyle = Value
            End Set
        End Property

        <NotifyParentProperty(True), _
            Description("Determines whether or not the Profile will be visible in the plot."), _
                DefaultValue(True)> _
        Public Property Visible() As Boolean
            Get
                Return mvarVisible
            End Get
            Set(ByVal Value As Boolean)
                ' ChartDataText reads Visible on each m_Profile entry when visibleOnly is True and
                ' leaves hidden profiles out of the exported text, with no fields at all for them.
                mvarVisible = Value
            End Set
        End Property

        <NotifyParentProperty(True), _
            Description("Determines the number of samples for the Profile."), _
                DefaultValue(GetType(Integer), "100")> _
        Public Property NumSamples() As Integer
            Get
                ' ChartDataText compares each row index with NumSamples of m_Profile(Index), so
                ' rows at or beyond this count export as two empty fields for that profile.
                Return mvarNumSamples
            End Get
            Set(ByVal Value As Integer)
                ' The floor of 1 means SampleStep and MarkerSampleStep, which must be at least 1,
                ' always have a valid value. The ceiling is cMAX_NUMSAMPLES.
                If Value < 1 Or Value > cMAX_NUMSAMPLES Then
                    ' With a value of 0 the message reads "Invalid input (0) for NumSamples.
                    ' Valid range is 1.." followed by cMAX_NUMSAMPLES.
                    m_LogEvent.ErrLogging("C_Profile.NumSamples", "Invalid input (" & Value & ") for NumSamples.  Valid range is 1.." & cMAX_NUMSAMPLES & ".", EventLogEntryType.Error)
                    Exit Property
                End If
                ' Lowering NumSamples does not touch SampleStep or MarkerSampleStep; with
                ' NumSamples 100 and SampleStep 80, setting NumSamples to 50 leaves SampleStep at
                ' 80.
                mvarNumSamples = Value
                ' This is set on every accepted assignment, even when the value equals the old
                ' one, and stays True until ClearNumSamplesChanged is called. A rejected value
                ' leaves it untouched.
                mvarNumSamplesChanged = True
            End Set
        End Property

        <NotifyParentProperty(True), _
            Description("Determines the step interval used when plotting data points."), _
                DefaultValue(GetType(Integer), "1")> _
        Public Property SampleStep() As Integer
            Get
                Return mvarSampleStep
            End Get
            Set(ByVal Value As Integer)
                ' The bound is the NumSamples value at the time of the call, so raise NumSamples
                ' first when raising both. For example, with NumSamples 100 a SampleStep of 150 is
                ' rejected, but after NumSamples = 200 it is accepted. Lowering NumSamples later
                ' does not re-check a step already stored.
                If Value < 1 Or Value > mvarNumSamples Then
                    ' The bound in the message is NumSamples at the time of the call, so a new
                    ' profile reports "Valid range is 1..100."
                    m_LogEvent.ErrLogging("C_Profile.SampleStep", "Invalid input (" & Value & ") for SampleStep.  Valid range is 1.." & mvarNumSamples & ".", EventLogEntryType.Error)
                    Exit Property
                End If
                mvarSampleStep = Value
            End Set
        End Property

        <NotifyParentProperty(True), _
            Description("Determines the step interval used when drawing data point markers."), _
                DefaultValue(GetType(Integer), "1")> _
        Public Property MarkerSampleStep() As Integer
            Get
                Return mvarMarkerSampleStep
            End Get
            Set(ByVal Value As Integer)
                ' Same rule as SampleStep: checked only against the current NumSamples, and not
                ' re-checked if NumSamples later drops below the stored step.
                If Value < 1 Or Value > mvarNumSamples Then
                    ' Logged with the current NumSamples as the bound, as in SampleStep.
                    m_LogEvent.ErrLogging("C_Profile.MarkerSampleStep", "Invalid input (" & Value & ") for MarkerSampleStep.  Valid range is 1.." & mvarNumSamples & ".", EventLogEntryType.Error)
                    Exit Property
                End If
                mvarMarkerSampleStep = Value
            End Set
        End Property

        <NotifyParentProperty(True), RefreshProperties(RefreshProperties.Repaint), _
            Description("Determines if the profile label is to be displayed in the Legend."), _
                DefaultValue(True)> _
        Public Property DisplayInLegend() As Boolean
            Get
                Return mvarDisplayInLegend
            End Get
            Set(ByVal Value As Boolean)
                ' Stored without a check; RefreshProperties.Repaint on this property only makes
                ' the property grid repaint after the edit.
                mvarDisplayInLegend = Value
            End Set
        End Property

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content), _
            Description("Determines how tightly the profile curve bends through its coordinates.")> _
            <DefaultValue("0")> _
                Public Property SplineTension() As Single
            Get
                Return mvarSplineTension
            End Get
            Set(ByVal Value As Single)
                ' Zero is allowed, and there is no upper bound.
                If Value < 0 Then
                    ' For example -0.5 is logged here and the tension keeps its previous value; 0
                    ' and any positive value pass.
                    m_LogEvent.ErrLogging("C_Profile.SplineTension", "SplineTension must be zero or greater.", EventLogEntryType.Error)
                    Exit Property
                End If
                mvarSplineTension = Value
            End Set
        End Property

        <NotifyParentProperty(True), _
            Description("Determines which charting feature to apply for the profile."), _
                DefaultValue(GetType(ChartFeatureOptions), "cfNone")> _
        Public Property ChartFeatureType() As ChartFeatureOptions
            Get
                Return mvarChartFeatureType
            End Get
            Set(ByVal Value As ChartFeatureOptions)
                ' Only cfNone through cfBar are stored.
                If Value < ChartFeatureOptions.cfNone Or Value > ChartFeatureOptions.cfBar Then
                    ' A value above cfBar, such as one cast from an out-of-range Integer, is
                    ' logged and the previous feature type is kept.
                    m_LogEvent.ErrLogging("C_Profile.ChartFeatureType", "Invalid input for Profile ChartFeatureType.", EventLogEntryType.Error)
                    Exit Property
                End If
                mvarChartFeatureType = Value
            End Set
        End Property

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content), _
            Description("Determines if a bar will be displayed horizontally."), _
                DefaultValue("False")> _
        Public Property BarHorizontal() As Boolean
            Get
                Return mvarBarHorizontal
            End Get
            Set(ByVal Value As Boolean)
                ' Any Boolean is stored; no event is raised.
                mvarBarHorizontal = Value
            End Set
        End Property

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content), _
            Description("Determines the width of each bar."), _
                DefaultValue("1")> _
        Public Property BarWidth() As Double
            Get
                Return mvarBarWidth
            End Get
            Set(ByVal Value As Double)
                ' Zero is rejected as well as negative widths.
                If Value <= 0 Then
                    ' Both 0 and -1 are logged here, while 0.5 is stored.
                    m_LogEvent.ErrLogging("C_Profile.BarWidth", "BarWidth must be greater than 0.", EventLogEntryType.Error)
                    Exit Property
                End If
                mvarBarWidth = Value
            End Set
        End Property

        <NotifyParentProperty(True), _
            Description("Determines the width the bar border will be displayed with."), _
                DefaultValue(GetType(WidthOptions), "woOnePoint")> _
        Public Property BarBorderWidth() As WidthOptions
            Get
                Return mvarBarBorderWidth
            End Get
            Set(ByVal Value As WidthOptions)
                If Value < WidthOptions.woOnePoint Or Value > WidthOptions.woFivePoint Then
                    ' The same range check as LineWidth, applied separately to the bar border.
                    m_LogEvent.ErrLogging("C_Profile.BarBorderWidth", "Invalid input for Profile BarBorderWidth.", EventLogEntryType.Error)
                    Exit Property
                End If
                mvarBarBorderWidth = Value
            End Set
        End Property

        <NotifyParentProperty(True), _
            Description("Determines the color the bar border will be displayed in."), _
                DefaultValue(GetType(Color), "Black")> _
        Public Property BarBorderColor() As Color
            Get
                Return mvarBarBorderColor
            End Get
            Set(ByVal Value As Color)
                ' No check on the border color.
                mvarBarBorderColor = Value
            End Set
        End Property

        <NotifyParentProperty(True), _
            Description("Determines the color the bar fill will be displayed in."), _
                DefaultValue(GetType(Color), "Black")> _
        Public Property BarFillColor() As Color
            Get
                Return mvarBarFillColor
            End Get
            Set(ByVal Value As Color)
                ' Stored as given, like the other color properties.
                mvarBarFillColor = Value
            End Set
        End Property

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content), _
            Description("Determines the reference line the bar will be drawn against."), _
                DefaultValue("0")> _
        Public Property BarReference() As Double
            Get
                Return mvarBarReference
            End Get
            Set(ByVal Value As Double)
                ' Any Double is stored, negative values included, with no check.
                mvarBarReference = Value
            End Set
        End Property

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content), _
            Description("Determines if the profile will be drawn filled up to the reference line."), _
                DefaultValue("False")> _
        Public Property FillEnabled() As Boolean
            Get
                Return mvarFillEnabled
            End Get
            Set(ByVal Value As Boolean)
                ' FillEnabled is a plain flag; FillReference, FillHorizontal and FillColor are
                ' stored whether it is True or False.
                mvarFillEnabled = Value
            End Set
        End Property

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content), _
            Description("Determines the direction of the profile fill."), _
                DefaultValue("False")> _
        Public Property FillHorizontal() As Boolean
            Get
                Return mvarFillHorizontal
            End Get
            Set(ByVal Value As Boolean)
                mvarFillHorizontal = Value
            End Set
        End Property

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content), _
            Description("Determines the reference line the profile fill will be drawn against."), _
                DefaultValue("0")> _
        Public Property FillReference() As Double
            Get
                Return mvarFillReference
            End Get
            Set(ByVal Value As Double)
                ' Any Double is stored, as with BarReference; the fill and bar references are
                ' separate fields.
                mvarFillReference = Value
            End Set
        End Property

        <NotifyParentProperty(True), _
            Description("Determines the color the profile fill will be displayed in."), _
                DefaultValue(GetType(Color), "LightYellow")> _
        Public Property FillColor() As Color
            Get
                Return mvarFillColor
            End Get
            Set(ByVal Value As Color)
                mvarFillColor = Value
            End Set
        End Property

        ' these properties aren't published, they are used by the control itself
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content), _
            Description(""), _
                DefaultValue("False")> _
        Friend Property VerticalLine1() As Boolean
            Get
                ' These Friend properties can be read and set only from inside this assembly, and
                ' their Description attribute is empty.
                Return mvarVerticalLine1
            End Get
            Set(ByVal Value As Boolean)
                mvarVerticalLine1 = Value
            End Set
        End Property

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content), _
            Description(""), _
                DefaultValue("False")> _
        Friend Property VerticalLine2() As Boolean
            Get
                Return mvarVerticalLine2
            End Get
            Set(ByVal Value As Boolean)
                mvarVerticalLine2 = Value
            End Set
        End Property

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content), _
            Description(""), _
                DefaultValue("False")> _
        Friend Property HorizontalLine1() As Boolean
            Get
                Return mvarHorizontalLine1
            End Get
            Set(ByVal Value As Boolean)
                mvarHorizontalLine1 = Value
            End Set
        End Property

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content), _
            Description(""), _
                DefaultValue("False")> _
        Friend Property HorizontalLine2() As Boolean
            Get
                Return mvarHorizontalLine2
            End Get
            Set(ByVal Value As Boolean)
                mvarHorizontalLine2 = Value
            End Set
        End Property

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content), _
            Description(""), _
                DefaultValue("0")> _
        Friend Property FillXRefPoint() As Double
            Get
                ' FillXRefPoint is backed by mvarFillRefXPoint, whose word order differs from the
                ' property name; FillYRefPoint pairs with mvarFillRefYPoint the same way.
                Return mvarFillRefXPoint
            End Get
            Set(ByVal Value As Double)
                mvarFillRefXPoint = Value
            End Set
        End Property

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content), _
            Description(""), _
                DefaultValue("0")> _
        Friend Property FillYRefPoint() As Double
            Get
                Return mvarFillRefYPoint
            End Get
            Set(ByVal Value As Double)
                mvarFillRefYPoint = Value
            End Set
        End Property

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content), _
            Description(""), _
                DefaultValue("0")> _
        Friend Property FillPoints() As PointF()
            Get
                ' Returns the stored array itself, not a copy, so a reader that changes its
                ' elements changes this profile's points; it is Nothing until the setter has run.
                Return mvarFillPoints
            End Get
            Set(ByVal Value() As PointF)
                ' Value must not be Nothing, because UBound raises on it. The assignment below
                ' stores the caller's own array reference, so later changes the caller makes to
                ' its elements show through here.
                ReDim mvarFillPoints(UBound(Value))
                mvarFillPoints = Value
            End Set
        End Property

        ''' <summary>
        ''' This only records the caller's statement about the data; setting it does not check the
        ''' data.
        ''' </summary>
        <NotifyParentProperty(True), _
            Description("Indicates the x-values, of the Profile's datapoints, are increasing."), _
                DefaultValue(False)> _
        Public Property XValuesAlwaysIncreasing() As Boolean
            Get
                Return mvarXValuesAlwaysIncr
            End Get
            Set(ByVal Value As Boolean)
                mvarXValuesAlwaysIncr = Value
            End Set
        End Property

        <NotifyParentProperty(True), _
            Description("Indicates the y-values, of the Profile's datapoints, are increasing."), _
                DefaultValue(False)> _
        Public Property YValuesAlwaysIncreasing() As Boolean
            Get
                ' As with XValuesAlwaysIncreasing, the y flag is stored as given and nothing here
                ' compares it with the data.
                Return mvarYValuesAlwaysIncr
            End Get
            Set(ByVal Value As Boolean)
                mvarYValuesAlwaysIncr = Value
            End Set
        End Property

    End Class

#End Region

End Class
