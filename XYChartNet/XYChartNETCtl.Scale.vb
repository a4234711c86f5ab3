#Region "Imports"
Imports System.IO
Imports System.ComponentModel.Design.Serialization
Imports System.CodeDom
Imports Microsoft.Win32
Imports System.Resources
#End Region 'Imports

Partial Public Class XYChartNETCtl
    Inherits UserControl

#Region "SubClass Definitions"

    '******************************************************
    '             START OF SUB-CLASS DEFINITIONS
    '            - C_Scale class
    '            - C_YScale class
    '            - C_YStack class
    '            - C_PrintSettings class
    '******************************************************

    '''-------------------------------------------------------
    ''' <exclude/>
    ''' <summary>
    ''' Generic Scale sub-class
    ''' </summary>
    '''-------------------------------------------------------
    Public Class C_Scale

        ''' <summary>
        ''' Starts at 1.0, the same as the ScaleFactor default. Before any SetOldScaleFactor
        ''' call, the old and current factors are therefore equal.
        ''' </summary>
        Private mvarOldScaleFactor As Double = 1.0

        '''--------------------------------------------------------------------
        ''' <summary>
        ''' Gets the old scale factor.
        ''' </summary>
        '''--------------------------------------------------------------------
        Friend Function GetOldScaleFactor() As Double
            Return mvarOldScaleFactor
        End Function

        '''--------------------------------------------------------------------
        ''' <summary>
        ''' Sets the old scale factor.
        ''' </summary>
        ''' <param name="scaleFactor">The scale factor.</param>
        '''--------------------------------------------------------------------
        Friend Sub SetOldScaleFactor(ByVal scaleFactor As Double)
            mvarOldScaleFactor = scaleFactor
        End Sub

        ''' <summary>
        ''' Starts False, matching the Invert default, so the old and current invert flags agree
        ''' until SetOldScaleInvert is called.
        ''' </summary>
        Private mvarOldScaleInvert As Boolean = False

        '''--------------------------------------------------------------------
        ''' <summary>
        ''' Gets the old scale invert.
        ''' </summary>
        '''--------------------------------------------------------------------
        Friend Function GetOldScaleInvert() As Boolean
            Return mvarOldScaleInvert
        End Function

        '''--------------------------------------------------------------------
        ''' <summary>
        ''' Sets the old scale invert.
        ''' </summary>
        ''' <param name="scaleInvert">The scale invert.</param>
        '''--------------------------------------------------------------------
        Friend Sub SetOldScaleInvert(ByVal scaleInvert As Boolean)
            mvarOldScaleInvert = scaleInvert
        End Sub

        '''---------------------------------------------------------------------------
        ''' <exclude/>
        ''' <summary>
        ''' C_Scale Visible property.
        ''' </summary>
        '''---------------------------------------------------------------------------
        <System.ComponentModel.NotifyParentProperty(True), _
        System.ComponentModel.Description("Determines whether or not the scale will be visible on the chart."), _
        System.ComponentModel.DefaultValue(True)> _
       Public Property Visible() As Boolean
            Get
                Visible = mvarVisible
            End Get
            Set(ByVal Value As Boolean)
                mvarVisible = Value
            End Set
        End Property
        Dim mvarVisible As Boolean = True

        '''---------------------------------------------------------------------------
        ''' <exclude/>
        ''' <summary>
        ''' C_Scale Invert property.
        ''' </summary>
        '''---------------------------------------------------------------------------
        <System.ComponentModel.NotifyParentProperty(True), _
        System.ComponentModel.DefaultValue(False), _
        System.ComponentModel.Description("Determines whether or not the scale will be inverted on the chart.")> _
        Public Property Invert() As Boolean
            Get
                Invert = mvarInvert
            End Get
            Set(ByVal Value As Boolean)
                mvarInvert = Value
            End Set
        End Property
        Dim mvarInvert As Boolean = False

        '''---------------------------------------------------------------------------
        ''' <exclude/>
        ''' <summary>
        ''' C_Scale ForceZeroDisplay property.
        ''' </summary>
        '''---------------------------------------------------------------------------
        <System.ComponentModel.NotifyParentProperty(True), _
        System.ComponentModel.Description("Determines whether or not the scale will force the display of zero major tick on the scale."), _
        System.ComponentModel.DefaultValue(False)> _
       Public Property ForceZeroDisplay() As Boolean
            Get
                ForceZeroDisplay = mvarForceZeroDisplay
            End Get
            Set(ByVal Value As Boolean)
                mvarForceZeroDisplay = Value
            End Set
        End Property
        Dim mvarForceZeroDisplay As Boolean = False

        '''---------------------------------------------------------------------------
        ''' <exclude/>
        ''' <summary>
        ''' C_Scale Label property.
        ''' </summary>
        '''---------------------------------------------------------------------------
        <System.ComponentModel.NotifyParentProperty(True), _
        System.ComponentModel.Description("Determines the label the scale will display."), _
        System.ComponentModel.DefaultValue("")> _
       Public Property Label() As String
            Get
                Label = mvarLabel
            End Get
            Set(ByVal Value As String)
                ' Every validated setter in these classes handles bad input the same way: it
                ' is logged through m_LogEvent and the property keeps its previous value. Len
                ' returns 0 for Nothing, so Nothing passes here. A label of exactly 100
                ' characters is still accepted.
                If Len(Value) > 100 Then
                    m_LogEvent.ErrLogging("C_Scale.Label", "Label cannot exceed 100 characters.", EventLogEntryType.Error)
                    Exit Property
                End If

                mvarLabel = Value
            End Set
        End Property
        Dim mvarLabel As String = ""

        '''---------------------------------------------------------------------------
        ''' <exclude/>
        ''' <summary>
        ''' C_Scale LabelFont property.
        ''' </summary>
        '''---------------------------------------------------------------------------
        <System.ComponentModel.NotifyParentProperty(True), _
        System.ComponentModel.Description("Determines the font characteristics for the label."), _
        System.ComponentModel.DefaultValue(GetType(Font), "Arial, 8.25pt")> _
        Public Property LabelFont() As Font
            Get
                LabelFont = mvarLabelFont
            End Get
            Set(ByVal Value As Font)
                mvarLabelFont = Value
            End Set
        End Property
        Dim mvarLabelFont As Font

        '''---------------------------------------------------------------------------
        ''' <exclude/>
        ''' <summary>
        ''' C_Scale LabelColor property.
        ''' </summary>
        '''---------------------------------------------------------------------------
        <System.ComponentModel.NotifyParentProperty(True), _
        System.ComponentModel.Description("Determines the color used to display the label."), _
        System.ComponentModel.DefaultValue(GetType(Color), "Black")> _
        Public Property LabelColor() As Color
            Get
                LabelColor = mvarLabelColor
            End Get
            Set(ByVal Value As Color)
                mvarLabelColor = Value
            End Set
        End Property
        Dim mvarLabelColor As Color = Color.Black

        '''---------------------------------------------------------------------------
        ''' <exclude/>
        ''' <summary>
        ''' C_Scale LabelGradient property.
        ''' </summary>
        '''---------------------------------------------------------------------------
        <System.ComponentModel.Description("Determines the gradient characteristics for the label."), _
        System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content), _
        System.ComponentModel.NotifyParentProperty(True), _
        System.ComponentModel.DefaultValue("")> _
       Public Property LabelGradient() As C_Gradient
            Get
                LabelGradient = mvarLabelGradient
            End Get
            Set(ByVal Value As C_Gradient)
                mvarLabelGradient = Value
            End Set
        End Property
        ''' <summary>
        ''' Created with New, so a fresh scale always has a gradient object, but the setter
        ''' stores whatever it is given, Nothing included.
        ''' DesignerSerializationVisibility.Content makes the designer write out the gradient's
        ''' own properties instead of assigning a new instance.
        ''' </summary>
        Dim mvarLabelGradient As New C_Gradient

        '''---------------------------------------------------------------------------
        ''' <exclude/>
        ''' <summary>
        ''' C_Scale TicksFont property.
        ''' </summary>
        '''---------------------------------------------------------------------------
        <System.ComponentModel.Description("Determines the font characteristics for the ticks."), _
        System.ComponentModel.DefaultValue(GetType(Font), "Arial, 8.25pt"), _
        System.ComponentModel.NotifyParentProperty(True)> _
        Public Property TicksFont() As Font
            Get
                TicksFont = mvarTicksFont
            End Get
            Set(ByVal Value As Font)
                mvarTicksFont = Value
            End Set
        End Property
        Dim mvarTicksFont As Font

        '''---------------------------------------------------------------------------
        ''' <exclude/>
        ''' <summary>
        ''' C_Scale TicksColor property.
        ''' </summary>
        '''---------------------------------------------------------------------------
        <System.ComponentModel.NotifyParentProperty(True), _
        System.ComponentModel.Description("Determines the color used to display the tick text."), _
        System.ComponentModel.DefaultValue(GetType(Color), "Black")> _
        Public Property TicksColor() As Color
            Get
                TicksColor = mvarTicksColor
            End Get
            Set(ByVal Value As Color)
                mvarTicksColor = Value
            End Set
        End Property
        Dim mvarTicksColor As Color = Color.Black

        '''---------------------------------------------------------------------------
        ''' <exclude/>
        ''' <summary>
        ''' C_Scale TickLabelSpacing property.
        ''' </summary>
        '''---------------------------------------------------------------------------
        <System.ComponentModel.DefaultValue(GetType(Double), "1"), _
        System.ComponentModel.NotifyParentProperty(True), _
        System.ComponentModel.Description("Determines the minimum spacing between major tick labels.")> _
        Public Property TickLabelSpacing() As Double
            Get
                TickLabelSpacing = mvarTickLabelSpacing
            End Get
            Set(ByVal Value As Double)
                ' Zero is accepted. Only negative spacing is refused.
                If Value < 0 Then
                    m_LogEvent.ErrLogging("C_Scale.TickLabelSpacing", "Invalid input for TickLabelSpacing.", EventLogEntryType.Error)
                    Exit Property
                End If

                mvarTickLabelSpacing = Value
            End Set
        End Property
        Dim mvarTickLabelSpacing As Double = 1

        '''---------------------------------------------------------------------------
        ''' <exclude/>
        ''' <summary>
        ''' C_Scale ScaleType property.
        ''' </summary>
        '''---------------------------------------------------------------------------
        <System.ComponentModel.NotifyParentProperty(True), _
        System.ComponentModel.Description("Determines the scale type - either Linear or Logarithmic."), _
        System.ComponentModel.DefaultValue(GetType(XYChartNETCtl.ScaleTypes), "stLinear")> _
        Public Property ScaleType() As ScaleTypes
            Get
                ScaleType = mvarScaleType
            End Get
            Set(ByVal Value As ScaleTypes)
                ' Checks the raw underlying value, so only 0 and 1 are accepted. A ScaleTypes
                ' member with a higher value would be refused here until this literal range is
                ' widened.
                If Value < 0 Or Value > 1 Then
                    m_LogEvent.ErrLogging("C_Scale.ScaleType", "Invalid input for ScaleType.", EventLogEntryType.Error)
                    Exit Property
                End If

                mvarScaleType = Value
            End Set
        End Property
        Dim mvarScaleType As ScaleTypes = ScaleTypes.stLinear

        '''---------------------------------------------------------------------------
        ''' <exclude/>
        ''' <summary>
        ''' C_Scale ScaleMode property.
        ''' </summary>
        '''---------------------------------------------------------------------------
        <System.ComponentModel.NotifyParentProperty(True), _
        System.ComponentModel.Description("Determines the scale mode - either Auto or Manual."), _
        System.ComponentModel.DefaultValue(GetType(XYChartNETCtl.ScaleModes), "smAuto")> _
        Public Property ScaleMode() As ScaleModes
            Get
                ScaleMode = mvarScaleMode
            End Get
            Set(ByVal Value As ScaleModes)
                ' Same raw 0 to 1 check as ScaleType. Extending ScaleModes needs this bound
                ' changed too.
                If Value < 0 Or Value > 1 Then
                    m_LogEvent.ErrLogging("C_Scale.ScaleMode", "Invalid input for ScaleMode.", EventLogEntryType.Error)
                    Exit Property
                End If

                mvarScaleMode = Value
            End Set
        End Property
        Dim mvarScaleMode As ScaleModes = ScaleModes.smAuto

        '''---------------------------------------------------------------------------
        ''' <exclude/>
        ''' <summary>
        ''' C_Scale ScaleManualMin property.
        ''' </summary>
        '''---------------------------------------------------------------------------
        <System.ComponentModel.NotifyParentProperty(True), _
        System.ComponentModel.Description("Determines the minimum scale value in the Manual scale mode."), _
        System.ComponentModel.DefaultValue(GetType(Double), "0")> _
        Public Property ScaleManualMin() As Double
            Get
                ScaleManualMin = mvarMinValue
            End Get
            Set(ByVal Value As Double)
                ' The value is stored only when ScaleMode is already smManual. Otherwise it is
                ' logged and dropped. Set ScaleMode to smManual before ScaleManualMin,
                ' including in any code that restores saved settings, or the minimum stays at
                ' its old value.
                If ScaleMode = ScaleModes.smManual Then
                    mvarMinValue = Value
                Else
                    m_LogEvent.ErrLogging("C_Scale.ScaleManualMin", "Unable to set min value(" & CStr(Value) & ") since not in Manual mode.", EventLogEntryType.Error)
                    Exit Property
                End If
            End Set
        End Property
        Dim mvarMinValue As Double = 0

        '''---------------------------------------------------------------------------
        ''' <exclude/>
        ''' <summary>
        ''' C_Scale ScaleManualMax property.
        ''' </summary>
        '''---------------------------------------------------------------------------
        <System.ComponentModel.NotifyParentProperty(True), _
        System.ComponentModel.Description("Determines the maximum scale value in the Manual scale mode."), _
        System.ComponentModel.DefaultValue(GetType(Double), "0")> _
        Public Property ScaleManualMax() As Double
            Get
                ScaleManualMax = mvarMaxValue
            End Get

            Set(ByVal Value As Double)
                ' Same rule as ScaleManualMin. An assignment made while ScaleMode is smAuto is
                ' logged and discarded, so ScaleMode must be switched to smManual first.
                If ScaleMode = ScaleModes.smManual Then
                    mvarMaxValue = Value
                Else
                    m_LogEvent.ErrLogging("C_Scale.ScaleManualMax", "Unable to set max value(" & CStr(Value) & ") since not in Manual mode.", EventLogEntryType.Error)
                    Exit Property
                End If

            End Set
        End Property
        Dim mvarMaxValue As Double = 0

        '''---------------------------------------------------------------------------
        ''' <exclude/>
        ''' <summary>
        ''' C_Scale FormatStyle property.
        ''' </summary>
        '''---------------------------------------------------------------------------
        <System.ComponentModel.NotifyParentProperty(True), _
        System.ComponentModel.DefaultValue(GetType(XYChartNETCtl.FormatStyles), "fsNumeric"), _
        System.ComponentModel.Description("Determines the scale's format style - either Numeric or DateTime.")> _
        Public Property FormatStyle() As FormatStyles
            Get
                FormatStyle = mvarFormatStyle
            End Get
            Set(ByVal Value As FormatStyles)
                ' Unlike the other enum setters here, the bounds come from FormatStyles
                ' members. This check must be updated if a member is added after fsDateTime.
                If Value < FormatStyles.fsNumeric Or Value > FormatStyles.fsDateTime Then
                    m_LogEvent.ErrLogging("C_Scale.FormatStyle", "Invalid input for FormatStyle.", EventLogEntryType.Error)
                    Exit Property
                End If

                mvarFormatStyle = Value
            End Set
        End Property
        Dim mvarFormatStyle As FormatStyles = FormatStyles.fsNumeric

        '''---------------------------------------------------------------------------
        ''' <exclude/>
        ''' <summary>
        ''' C_Scale DateTimeFormat property.
        ''' </summary>
        '''---------------------------------------------------------------------------
        <System.ComponentModel.NotifyParentProperty(True), _
        System.ComponentModel.Description("Determines the format string for the DateTime format style."), _
        System.ComponentModel.DefaultValue("hh:mm:ss")> _
        Public Property DateTimeFormat() As String
            Get
                DateTimeFormat = mvarDateTimeFormat
            End Get
            Set(ByVal Value As String)
                mvarDateTimeFormat = Value
            End Set
        End Property
        Dim mvarDateTimeFormat As String = "hh:mm:ss"

        '''---------------------------------------------------------------------------
        ''' <exclude/>
        ''' <summary>
        ''' C_Scale NumericFormat property.
        ''' </summary>
        '''---------------------------------------------------------------------------
        <System.ComponentModel.Description("Determines the format string for the Numeric format style."), _
        System.ComponentModel.DefaultValue("(Auto)"), _
        System.ComponentModel.NotifyParentProperty(True)> _
       Public Property NumericFormat() As String
            Get
                NumericFormat = mvarNumericFormat
            End Get
            Set(ByVal Value As String)
                mvarNumericFormat = Value
            End Set
        End Property
        Dim mvarNumericFormat As String = cNUMERICAUTOFORMAT

        '''---------------------------------------------------------------------------
        ''' <exclude/>
        ''' <summary>
        ''' C_Scale ScaleWidthHeight property.
        ''' </summary>
        '''---------------------------------------------------------------------------
        <System.ComponentModel.DefaultValue(GetType(Integer), "0"), _
        System.ComponentModel.Description("For Y scales, determines the scale's width (in pixels).  For X scales, determines the scale's height (in pixels).  A value of zero enables the scale width/height to be calculated automatically."), _
        System.ComponentModel.NotifyParentProperty(True)> _
       Public Property ScaleWidthHeight() As Integer
            Get
                ScaleWidthHeight = mvarScaleWidthHeight
            End Get
            Set(ByVal Value As Integer)
                ' Zero is valid and, per the description, lets the width or height be
                ' calculated automatically. Only negatives are refused.
                If Value < 0 Then
                    m_LogEvent.ErrLogging("C_Scale.ScaleWidthHeight", "Invalid input for ScaleWidthHeight.", EventLogEntryType.Error)
                    Exit Property
                End If

                mvarScaleWidthHeight = Value
            End Set
        End Property
        Dim mvarScaleWidthHeight As Integer = 0

        '''---------------------------------------------------------------------------
        ''' <exclude/>
        ''' <summary>
        ''' C_Scale ScaleInterval property.
        ''' </summary>
        '''---------------------------------------------------------------------------
        <System.ComponentModel.Description("Determines the interval between two major ticks. A value of zero enables the scale interval to be calculated automatically."), _
        System.ComponentModel.DefaultValue(GetType(Double), "0"), _
        System.ComponentModel.NotifyParentProperty(True)> _
        Public Property ScaleInterval() As Double
            Get
                ScaleInterval = mvarScaleInterval
            End Get
            Set(ByVal Value As Double)
                ' Zero is valid and lets the interval be calculated automatically. Only
                ' negatives are refused.
                If Value < 0 Then
                    m_LogEvent.ErrLogging("C_Scale.ScaleInterval", "Invalid input for ScaleInterval.", EventLogEntryType.Error)
                    Exit Property
                End If

                mvarScaleInterval = Value
            End Set
        End Property
        Dim mvarScaleInterval As Double = 0

        '''---------------------------------------------------------------------------
        ''' <exclude/>
        ''' <summary>
        ''' C_Scale ScaleFactor property.
        ''' </summary>
        '''---------------------------------------------------------------------------
        <System.ComponentModel.NotifyParentProperty(True), _
        System.ComponentModel.Description("Determines the scaling factor for the axis."), _
        System.ComponentModel.DefaultValue(GetType(Double), "1")> _
          Public Property ScaleFactor() As Double
            Get
                ScaleFactor = mvarScaleFactor
            End Get
            Set(ByVal Value As Double)
                ' Only exactly zero is refused. Negative and fractional factors are stored.
                If Value = 0 Then
                    m_LogEvent.ErrLogging("C_Scale.ScaleFactor", "ScaleFactor cannot be zero.", EventLogEntryType.Error)
                    Exit Property
                End If

                mvarScaleFactor = Value

            End Set
        End Property
        Dim mvarScaleFactor As Double = 1

        '''---------------------------------------------------------------------------
        ''' <exclude/>
        ''' <summary>
        ''' C_Scale Position property.
        ''' </summary>
        '''---------------------------------------------------------------------------
        <System.ComponentModel.Description("Determines the position of the scale with respect to the plot area."), _
        System.ComponentModel.DefaultValue(GetType(XYChartNETCtl.ScalePositionOptions), "spLeftOrBottom"), _
        System.ComponentModel.NotifyParentProperty(True)> _
                Public Property Position() As ScalePositionOptions
            Get
                Position = mvarScalePosition
            End Get
            Set(ByVal Value As ScalePositionOptions)
                ' Same raw 0 to 1 check. Any ScalePositionOptions value above 1 is refused and
                ' logged.
                If Value < 0 Or Value > 1 Then
                    m_LogEvent.ErrLogging("C_Scale.Position", "Invalid input for Scale Position.", EventLogEntryType.Error)
                    Exit Property
                End If

                mvarScalePosition = Value
            End Set
        End Property
        Dim mvarScalePosition As ScalePositionOptions = ScalePositionOptions.spLeftOrBottom

    End Class

    '''-------------------------------------------------------
    ''' <exclude/>
    ''' <summary>
    ''' Y Scale sub-class
    ''' </summary>
    '''-------------------------------------------------------
    Public Class C_YScale
        Inherits C_Scale

        '''---------------------------------------------------------------------------
        ''' <exclude/>
        ''' <summary>
        ''' YScale LabelVertical property.
        ''' </summary>
        '''---------------------------------------------------------------------------
        <System.ComponentModel.NotifyParentProperty(True), _
        System.ComponentModel.Description("Determines the vertical label the scale will display."), _
        System.ComponentModel.DefaultValue("")> _
       Public Property LabelVertical() As String
            Get
                LabelVertical = mvarLabelVertical
            End Get
            Set(ByVal Value As String)
                ' Same 100-character limit as C_Scale.Label. Nothing passes because Len
                ' returns 0 for it.
                If Len(Value) > 100 Then
                    m_LogEvent.ErrLogging("C_YScale.LabelVertical", "LabelVertical cannot exceed 100 characters.", EventLogEntryType.Error)
                    Exit Property
                End If

                mvarLabelVertical = Value
            End Set
        End Property
        Dim mvarLabelVertical As String = ""

        '''--------------------------------------------------------------
        ''' <exclude/>
        ''' <summary>
        ''' YScale LabelVerticalFont property.
        ''' </summary>
        '''-------------------------------------------------------------- 
        <System.ComponentModel.NotifyParentProperty(True), _
        System.ComponentModel.Description("Determines the font characteristics for the vertical label."), _
        System.ComponentModel.DefaultValue(GetType(Font), "Arial, 8.25pt")> _
        Public Property LabelVerticalFont() As Font
            Get
                LabelVerticalFont = mvarLabelVerticalFont
            End Get
            Set(ByVal Value As Font)
                mvarLabelVerticalFont = Value
            End Set
        End Property
        Dim mvarLabelVerticalFont As Font

        '''--------------------------------------------------------------
        ''' <exclude/>
        ''' <summary>
        ''' YScale LabelVerticalColor property.
        ''' </summary>
        '''-------------------------------------------------------------- 
        <System.ComponentModel.NotifyParentProperty(True), _
        System.ComponentModel.Description("Determines the color used to display the vertical label text."), _
        System.ComponentModel.DefaultValue(GetType(Color), "Black")> _
        Public Property LabelVerticalColor() As Color
            Get
                LabelVerticalColor = mvarLabelVerticalColor
            End Get
            Set(ByVal Value As Color)
                mvarLabelVerticalColor = Value
            End Set
        End Property
        Dim mvarLabelVerticalColor As Color = Color.Black

        '''-------------------------------------------------------------------
        ''' <exclude/>
        ''' <summary>
        ''' YScale LabelVerticalGradient property.
        ''' </summary>
        '''-------------------------------------------------------------------
        <System.ComponentModel.Description("Determines the gradient characteristics for the vertical label."), _
        System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content), _
        System.ComponentModel.NotifyParentProperty(True), _
        System.ComponentModel.DefaultValue("")> _
       Public Property LabelVerticalGradient() As C_Gradient
            Get
                LabelVerticalGradient = mvarLabelVerticalGradient
            End Get
            Set(ByVal Value As C_Gradient)
                mvarLabelVerticalGradient = Value
            End Set
        End Property
        ''' <summary>
        ''' Same as LabelGradient. The object exists from construction and is serialized by
        ''' content, and the setter accepts Nothing without a check.
        ''' </summary>
        Dim mvarLabelVerticalGradient As New C_Gradient

    End Class

    '''-------------------------------------------------------
    ''' <exclude/>
    ''' <summary>
    ''' YStack sub-class
    ''' </summary>
    '''-------------------------------------------------------
    Public Class C_YStack

        '''--------------------------------------------------------------
        ''' <exclude/>
        ''' <summary>
        ''' YStack StackVisible property.
        ''' </summary>
        '''-------------------------------------------------------------- 
        <System.ComponentModel.Description("Determines whether or not the stacked graph will be displayed on the chart."), _
        System.ComponentModel.NotifyParentProperty(True), _
        System.ComponentModel.DefaultValue(True)> _
        Public Property Visible() As Boolean
            Get
                Visible = mvarStackVisible
            End Get
            Set(ByVal Value As Boolean)
                mvarStackVisible = Value
            End Set
        End Property
        Dim mvarStackVisible As Boolean = True

        '''--------------------------------------------------------------
        ''' <exclude/>
        ''' <summary>
        ''' YStack HeightPercentage property.
        ''' </summary>
        '''-------------------------------------------------------------- 
        <System.ComponentModel.NotifyParentProperty(True), _
        System.ComponentModel.Description("Determines the height percentage the stacked graph will occupy."), _
        System.ComponentModel.DefaultValue(GetType(Single), "100")> _
        Public Property HeightPercentage() As Single
            Get
                HeightPercentage = mvarHeightPercentage
            End Get
            Set(ByVal Value As Single)
                ' The range is 1 to 100 inclusive. A Single such as 0.5 or 100.5 is refused
                ' and the old value is kept. mvarIndex in the message is 0 unless SetIndex has
                ' been called.
                If Value < 1 Or Value > 100 Then
                    m_LogEvent.ErrLogging("C_YScale.HeightPercentage", "Invalid input (" & CStr(Value) & ") for YStack(" & CStr(mvarIndex) & ").HeightPercentage.", EventLogEntryType.Error)
                    Exit Property
                End If

                mvarHeightPercentage = Value
            End Set
        End Property
        Dim mvarHeightPercentage As Single = 100

        '''--------------------------------------------------------------
        ''' <exclude/>
        ''' <summary>
        ''' YStack NumYScales property.
        ''' </summary>
        '''-------------------------------------------------------------- 
        <System.ComponentModel.NotifyParentProperty(True), _
        System.ComponentModel.DefaultValue(GetType(Integer), "1"), _
        System.ComponentModel.Description("Determines the number of YScales for a YStack.")> _
        Public Property NumYScales() As Integer
            Get
                NumYScales = mvarNumYScales
            End Get
            Set(ByVal Value As Integer)
                ' The upper bound comes from mvarYNumScalesUB, not a constant. It starts at 1,
                ' so only 1 is accepted until SetNumYScales raises it. For example, after
                ' SetNumYScales(3), values 1 to 3 pass and 4 is refused.
                If Value < 1 Or Value > mvarYNumScalesUB Then
                    m_LogEvent.ErrLogging("C_YScale.NumYScales", "Invalid input (" & CStr(Value) & ") for YStack(" & CStr(mvarIndex) & ").NumYScales.", EventLogEntryType.Error)
                    Exit Property
                End If

                mvarNumYScales = Value
            End Set
        End Property
        Dim mvarNumYScales As Integer = 1
        ''' <summary>
        ''' Upper bound for NumYScales. It changes only through SetNumYScales.
        ''' </summary>
        Dim mvarYNumScalesUB As Integer = 1

        '''---------------------------------------------------------------------------
        ''' <exclude/>
        ''' <summary>
        ''' YStack Left property
        ''' </summary>
        '''---------------------------------------------------------------------------
        <System.ComponentModel.NotifyParentProperty(True), _
        System.ComponentModel.Description("(Read-only) Returns the graph's left position."), _
        System.ComponentModel.DefaultValue("")> _
        Public ReadOnly Property Left() As Integer
            Get
                ' Read-only. The value is set only by SetPlotLocation and is 0 before that.
                Left = mvarLeft
            End Get
        End Property
        Dim mvarLeft As Integer

        '''---------------------------------------------------------------------------
        ''' <exclude/>
        ''' <summary>
        ''' YStack Top property
        ''' </summary>
        '''---------------------------------------------------------------------------
        <System.ComponentModel.NotifyParentProperty(True), _
        System.ComponentModel.Description("(Read-only) Returns the graph's top position."), _
        System.ComponentModel.DefaultValue("")> _
        Public ReadOnly Property Top() As Integer
            Get
                Top = mvarTop
            End Get
        End Property
        Dim mvarTop As Integer

        '''---------------------------------------------------------------------------
        ''' <exclude/>
        ''' <summary>
        ''' YStack Width property
        ''' </summary>
        '''---------------------------------------------------------------------------
        <System.ComponentModel.NotifyParentProperty(True), _
        System.ComponentModel.Description("(Read-only) Returns the graph's width."), _
        System.ComponentModel.DefaultValue("")> _
        Public ReadOnly Property Width() As Integer
            Get
                Width = mvarWidth
            End Get
        End Property
        Dim mvarWidth As Integer

        '''---------------------------------------------------------------------------
        ''' <exclude/>
        ''' <summary>
        ''' YStack Height property
        ''' </summary>
        '''---------------------------------------------------------------------------
        <System.ComponentModel.NotifyParentProperty(True), _
        System.ComponentModel.Description("(Read-only) Returns the graph's height."), _
        System.ComponentModel.DefaultValue("")> _
        Public ReadOnly Property Height() As Integer
            Get
                Height = mvarHeight
            End Get
        End Property
        Dim mvarHeight As Integer

        '''---------------------------------------------------------------------------
        ''' <exclude/>
        ''' <summary>
        ''' Sets the plot location.
        ''' </summary>
        ''' <param name="locLeft">The loc left.</param>
        ''' <param name="locWidth">Width of the loc.</param>
        ''' <param name="locTop">The loc top.</param>
        ''' <param name="locHeight">Height of the loc.</param>
        '''---------------------------------------------------------------------------
        Friend Sub SetPlotLocation( _
                                    ByVal locLeft As Integer, _
                                    ByVal locWidth As Integer, _
                                    ByVal locTop As Integer, _
                                    ByVal locHeight As Integer _
                                  )

            ' Arguments arrive as left, width, top, height, not left, top, width, height, and
            ' callers must keep this order. These fields back the read-only Left, Top, Width
            ' and Height properties, which stay 0 until this is called.
            mvarLeft = locLeft
            mvarWidth = locWidth
            mvarTop = locTop
            mvarHeight = locHeight

        End Sub

        '''---------------------------------------------------------------------------
        ''' <exclude/>
        ''' <summary>
        ''' Sets the height percentage.
        ''' </summary>
        ''' <param name="hghtPercent">The HGHT percent.</param>
        '''---------------------------------------------------------------------------
        Friend Sub SetHeightPercentage(ByVal hghtPercent As Single)
            ' Skips the 1 to 100 check and the logging done by the HeightPercentage setter, so
            ' any Single stored here is returned as is.
            mvarHeightPercentage = hghtPercent
        End Sub

        '''---------------------------------------------------------------------------
        ''' <exclude/>
        ''' <summary>
        ''' Sets the num Y scales.
        ''' </summary>
        ''' <param name="scaleNum">The scale num.</param>
        '''---------------------------------------------------------------------------
        Friend Sub SetNumYScales(ByVal scaleNum As Integer)
            ' Changes only the upper bound that NumYScales checks against. mvarNumYScales
            ' itself is left alone, so lowering the bound below the current NumYScales does
            ' not reduce it.
            mvarYNumScalesUB = scaleNum
        End Sub

        '''---------------------------------------------------------------------------
        ''' <exclude/>
        ''' <summary>
        ''' Sets the index.
        ''' </summary>
        ''' <param name="iIndex">Index of the i.</param>
        '''---------------------------------------------------------------------------
        Friend Sub SetIndex(ByVal iIndex As Integer)
            ' Within this class, mvarIndex is used only in log messages.
            mvarIndex = iIndex
        End Sub
        Dim mvarIndex As Integer

    End Class

    '''-------------------------------------------------------
    ''' <exclude/>
    ''' <summary>
    ''' Print Settings sub-class
    ''' </summary>
    '''-------------------------------------------------------
    Public Class C_PrintSettings

        '''---------------------------------------------------------------------------
        ''' <exclude/>
        ''' <summary>
        ''' Raised when a print setting changes.
        ''' </summary>
        '''---------------------------------------------------------------------------
        Public Event PrintSettingsChange()

        '''---------------------------------------------------------------------------
        ''' <exclude/>
        ''' <summary>
        ''' C_PrintSettings ShowDialog property.
        ''' </summary>
        '''---------------------------------------------------------------------------
        <System.ComponentModel.Description("Determines if the Print dialog is displayed when the toolbar print button is selected or the PrintChart method is called."), _
           System.ComponentModel.DefaultValue(True), _
        System.ComponentModel.NotifyParentProperty(True)> _
       Public Property ShowDialog() As Boolean
            Get
                ShowDialog = mvarShowDialog
            End Get
            Set(ByVal Value As Boolean)
                ' ShowDialog is the only print setting whose setter does not raise
                ' PrintSettingsChange.
                mvarShowDialog = Value
            End Set
        End Property
        Dim mvarShowDialog As Boolean = True

        '''---------------------------------------------------------------------------
        ''' <exclude/>
        ''' <summary>
        ''' C_PrintSettings Color property.
        ''' </summary>
        '''---------------------------------------------------------------------------
        <System.ComponentModel.NotifyParentProperty(True), _
        System.ComponentModel.Description("Determines if the printout is in color (if printer supports color) or black/white."), _
        System.ComponentModel.DefaultValue(False)> _
       Public Property Color() As Boolean
            Get
                ' Inside this class, the name Color refers to this Boolean property, so
                ' System.Drawing.Color must be written out in full here.
                Color = mvarColor
            End Get
            Set(ByVal Value As Boolean)
                ' Raised after every accepted assignment, even when the new value equals the
                ' old one, so handlers may run when nothing has really changed.
                mvarColor = Value
                RaiseEvent PrintSettingsChange()
            End Set
        End Property
        Dim mvarColor As Boolean = False

        '''---------------------------------------------------------------------------
        ''' <exclude/>
        ''' <summary>
        ''' C_PrintSettings Orientation property.
        ''' </summary>
        '''---------------------------------------------------------------------------
        <System.ComponentModel.NotifyParentProperty(True), _
        System.ComponentModel.DefaultValue(GetType(XYChartNETCtl.PrintOrientationOptions), "poPortrait"), _
        System.ComponentModel.Description("Determines paper orientation when chart is printed.")> _
        Public Property Orientation() As PrintOrientationOptions
            Get
                Orientation = mvarOrientation
            End Get
            Set(ByVal Value As PrintOrientationOptions)
                ' There is no range check here, unlike the margins and NumCopies. Any
                ' PrintOrientationOptions value, named or not, is stored and raises
                ' PrintSettingsChange.
                mvarOrientation = Value
                RaiseEvent PrintSettingsChange()
            End Set
        End Property
        Dim mvarOrientation As PrintOrientationOptions = PrintOrientationOptions.poPortrait

        '''---------------------------------------------------------------------------
        ''' <exclude/>
        ''' <summary>
        ''' C_PrintSettings NumCopies property.
        ''' </summary>
        '''---------------------------------------------------------------------------
        <System.ComponentModel.NotifyParentProperty(True), _
        System.ComponentModel.Description("Determines number of copies to print."), _
        System.ComponentModel.DefaultValue(1)> _
       Public Property NumCopies() As Integer
            Get
                NumCopies = mvarNumCopies
            End Get
            Set(ByVal Value As Integer)
                ' There is no upper limit. Any value from 1 up is stored and raises
                ' PrintSettingsChange.
                If Value < 1 Then
                    m_LogEvent.ErrLogging("C_PrintSettings.NumCopies", "NumCopies cannot be less than 1.", EventLogEntryType.Error)
                    Exit Property
                End If

                mvarNumCopies = Value
                RaiseEvent PrintSettingsChange()
            End Set
        End Property
        Dim mvarNumCopies As Integer = 1

        '''---------------------------------------------------------------------------
        ''' <exclude/>
        ''' <summary>
        ''' C_PrintSettings DocumentName property.
        ''' </summary>
        '''---------------------------------------------------------------------------
        <System.ComponentModel.NotifyParentProperty(True), _
        System.ComponentModel.Description("Determines Document Name to display in the printer queue."), _
        System.ComponentModel.DefaultValue("XYChartNET document")> _
       Public Property DocumentName() As String
            Get
                DocumentName = mvarDocumentName
            End Get
            Set(ByVal Value As String)
                ' VB string equality treats Nothing as equal to "", so Nothing is refused as
                ' well as an empty string. A name made only of spaces passes.
                If Value = "" Then
                    m_LogEvent.ErrLogging("C_PrintSettings.DocumentName", "DocumentName cannot be empty.", EventLogEntryType.Error)
                    Exit Property
                End If

                mvarDocumentName = Value
                RaiseEvent PrintSettingsChange()
            End Set
        End Property
        Dim mvarDocumentName As String = "XYChartNET document"

        '''---------------------------------------------------------------------------
        ''' <exclude/>
        ''' <summary>
        ''' C_PrintSettings TopMargin property.
        ''' </summary>
        '''---------------------------------------------------------------------------
        <System.ComponentModel.NotifyParentProperty(True), _
        System.ComponentModel.Description("Determines top margin when chart is printed."), _
        System.ComponentModel.DefaultValue(75)> _
       Public Property TopMargin() As Integer
            Get
                TopMargin = mvarTopMargin
            End Get
            Set(ByVal Value As Integer)
                ' Zero is allowed and only negatives are refused. The event is raised only
                ' after a value is stored, so a refused margin raises nothing. The other three
                ' margins follow the same rule.
                If Value < 0 Then
                    m_LogEvent.ErrLogging("C_PrintSettings.TopMargin", "TopMargin cannot be less than 0.", EventLogEntryType.Error)
                    Exit Property
                End If

                mvarTopMargin = Value
                RaiseEvent PrintSettingsChange()
            End Set
        End Property
        Dim mvarTopMargin As Integer = 75

        '''---------------------------------------------------------------------------
        ''' <exclude/>
        ''' <summary>
        ''' C_PrintSettings RightMargin property.
        ''' </summary>
        '''---------------------------------------------------------------------------
        <System.ComponentModel.NotifyParentProperty(True), _
        System.ComponentModel.Description("Determines right margin when chart is printed."), _
        System.ComponentModel.DefaultValue(75)> _
       Public Property RightMargin() As Integer
            Get
                RightMargin = mvarRightMargin
            End Get
            Set(ByVal Value As Integer)
                If Value < 0 Then
                    m_LogEvent.ErrLogging("C_PrintSettings.RightMargin", "RightMargin cannot be less than 0.", EventLogEntryType.Error)
                    Exit Property
                End If

                mvarRightMargin = Value
                RaiseEvent PrintSettingsChange()
            End Set
        End Property
        Dim mvarRightMargin As Integer = 75

        '''---------------------------------------------------------------------------
        ''' <exclude/>
        ''' <summary>
        ''' C_PrintSettings LeftMargin property.
        ''' </summary>
        '''---------------------------------------------------------------------------
        <System.ComponentModel.NotifyParentProperty(True), _
        System.ComponentModel.DefaultValue(75), _
        System.ComponentModel.Description("Determines left margin when chart is printed.")> _
       Public Property LeftMargin() As Integer
            Get
                LeftMargin = mvarLeftMargin
            End Get
            Set(ByVal Value As Integer)
                If Value < 0 Then
                    m_LogEvent.ErrLogging("C_PrintSettings.LeftMargin", "LeftMargin cannot be less than 0.", EventLogEntryType.Error)
                    Exit Property
                End If

                mvarLeftMargin = Value
                RaiseEvent PrintSettingsChange()
            End Set
        End Property
        Dim mvarLeftMargin As Integer = 75

        '''---------------------------------------------------------------------------
        ''' <exclude/>
        ''' <summary>
        ''' C_PrintSettings BottomMargin property.
        ''' </summary>
        '''---------------------------------------------------------------------------
        <System.ComponentModel.NotifyParentProperty(True), _
               System.ComponentModel.DefaultValue(75), _
        System.ComponentModel.Description("Determines bottom margin when chart is printed.")> _
        Public Property BottomMargin() As Integer
            Get
                BottomMargin = mvarBottomMargin
            End Get
            Set(ByVal Value As Integer)
                If Value < 0 Then
                    m_LogEvent.ErrLogging("C_PrintSettings.BottomMargin", "BottomMargin cannot be less than 0.", EventLogEntryType.Error)
                    Exit Property
                End If

                mvarBottomMargin = Value
                RaiseEvent PrintSettingsChange()
            End Set
        End Property
        Dim mvarBottomMargin As Integer = 75

    End Class

    '******************************************************
    '            END OF SUB-CLASS DEFINITIONS
    '******************************************************

#End Region 'SubClass Definitions

#Region "Enumerations (public)"

    '******************************************************
    '            START OF ENUM DEFINITIONS
    '******************************************************

    '''-------------------------------------------------------
    ''' <summary>
    ''' The Enum defining Gradient options
    ''' </summary>
    '''-------------------------------------------------------
    Public Enum GradientOptions
        ''' <summary>
        ''' No Gradient
        ''' </summary>
        goNone = 0
        ''' <summary>
        ''' Custom Gradient
        ''' </summary>
        goCustom = 1
    End Enum

    '''-------------------------------------------------------
    ''' <summary>
    ''' The Enum defining Line options
    ''' </summary>
    '''-------------------------------------------------------
    Public Enum LineOptions
        ''' <summary>
        ''' No lines
        ''' </summary>
        loNone = 0
        ''' <summary>
        ''' Custom Line
        ''' </summary>
        loCustom = 1
    End Enum

    '''-------------------------------------------------------
    ''' <summary>
    ''' The Enum defining marker style options
    ''' </summary>
    '''-------------------------------------------------------
    Public Enum MarkerStyleOptions
        ''' <summary>
        ''' Circle
        ''' </summary>
        msCircle = 1
        ''' <summary>
        ''' Square
        ''' </summary>
        msSquare = 2
        ''' <summary>
        ''' Diamond
        ''' </summary>
        msDiamond = 3
        ''' <summary>
        ''' Triangle
        ''' </summary>
        msTriangle = 4
    End Enum

    '''-------------------------------------------------------
    ''' <summary>
    ''' The Enum defining ChartFeature options
    ''' </summary>
    '''-------------------------------------------------------
    Public Enum ChartFeatureOptions
        ''' <summary>
        ''' None
        ''' </summary>
        cfNone = 0
        ''' <summary>
        ''' Stacked bar graph
        ''' </summary>
        cfBar = 1
    End Enum

    '''-------------------------------------------------------
    ''' <exclude/>
    ''' <summary>
    ''' The Enum defining AppendOpt options.
    ''' </summary>
    '''-------------------------------------------------------
      Public Enum AppendOpts
        ''' <summary>
        ''' Append option.
        ''' </summary>
        aoAppendToEnd = 0
    End Enum
    '''-------------------------------------------------------
    ''' <exclude/>
    ''' <summary>
    ''' The Enum defining export data options.
    ''' </summary>
    '''-------------------------------------------------------
    Public Enum ExportDataOptions
        ''' <summary>
        ''' File export option.
        ''' </summary>
        edFile = 0
        ''' <summary>
        ''' Clipboard export option.
        ''' </summary>
        edClipboard = 1
    End Enum

    '''-------------------------------------------------------
    ''' <exclude/>
    ''' <summary>
    ''' The Enum defining scale label orientation options.
    ''' </summary>
    '''-------------------------------------------------------
    Public Enum LabelOrientationOptions
        ''' <summary>
        ''' Horizontal orientation.
        ''' </summary>
        loHorizontal = 1
        ''' <summary>
        ''' Vertical orientation.
        ''' </summary>
        loVertical = 2
    End Enum

    '''-------------------------------------------------------
    ''' <exclude/>
    ''' <summary>
    ''' The Enum defining scale orientation options.
    ''' </summary>
    '''-------------------------------------------------------
    Public Enum OrientationOptions
        ''' <summary>
        ''' Horizontal orientation.
        ''' </summary>
        ooHorizontal = 0
        ''' <summary>
        ''' Vertical orientation.
        ''' </summary>
        ooVertical = 1
        ''' <summary>
        ''' Forward diagonal orientation.
        ''' </summary>
        ooForwardDiagonal = 2
        ''' <summary>
        ''' Backward diagonal orientation.
        ''' </summary>
        ooBackwardDiagonal = 3
        ''' <summary>
        ''' Rectangular orientation.
        ''' </summary>
        ooRectangular = 4
        ''' <summary>
        ''' Circular orientation.
        ''' </summary>
        ooCircular = 5
    End Enum

    '''-------------------------------------------------------
    ''' <exclude/>
    ''' <summary>
    ''' The Enum defining Format Styles.
    ''' </summary>
    '''-------------------------------------------------------
    Public Enum FormatStyles
        ''' <summary>
        ''' Numeric Format
        ''' </summary>
        fsNumeric = 0
        ''' <summary>
        ''' Date/Time Format
        ''' </summary>
        fsDateTime = 1
    End Enum

    '******************************************************
    '            END OF ENUM DEFINITIONS
    '******************************************************

#End Region 'Enumerations (public)

#Region "Structure Definitions (private)"

    '******************************************************
    '             START OF STRUCTURE DEFINITIONS
    '******************************************************

    '''-------------------------------------------------------
    ''' <summary>
    ''' Structure defining the contents of the Legend profile and profile property row
    ''' </summary>
    '''-------------------------------------------------------
    Private Structure LEGENDROWCONTENT
        ''' <summary>
        ''' Flag indicating whether it is a profile label (=True), or a profile property (=False)
        ''' </summary>
        Dim ProfileLabel As Boolean
        ''' <summary>
        ''' Index of the profile's label or property.
        ''' </summary>
        Dim Num As Integer
    End Structure

    '''-------------------------------------------------------
    ''' <summary>
    ''' Defined structure for the profile properties
    ''' </summary>
    '''-------------------------------------------------------
    Private Structure PROFILEPROP
        ''' <summary>
        ''' Holds the index of the profile to be used in the legend.
        ''' </summary>
        Dim ProfileNum As Integer
        ''' <summary>
        ''' Holds the label to be associated with this profile in the legend
        ''' </summary>
        Dim Label As String
    End Structure

    '''-------------------------------------------------------------
    ''' <exclude/>
    ''' <summary>
    ''' Defined structure for the position of the legend
    ''' </summary>
    '''-------------------------------------------------------------
    Private Structure OBJPOSITION
        ''' <summary>
        ''' Legend top
        ''' </summary>
        Dim Top As Integer
        ''' <summary>
        ''' Legend left
        ''' </summary>
        Dim Left As Integer
        ''' <summary>
        ''' Legend width
        ''' </summary>
        Dim Width As Integer
        ''' <summary>
        ''' Legend height
        ''' </summary>
        Dim Height As Integer
    End Structure

    '''-------------------------------------------------------------
    ''' <exclude/>
    ''' <summary>
    ''' Defined structure for the profile data
    ''' </summary>
    '''-------------------------------------------------------------
    Friend Structure PROFILEXYDATA
        ''' <summary> X Data</summary>
        Dim xData() As Double
        ''' <summary> Y Data</summary>
        Dim yData() As Double
    End Structure

    '******************************************************
    '            END OF STRUCTURE DEFINITIONS
    '******************************************************

#End Region 'Structure Definitions (private)

#Region "Events"

    '''-------------------------------------------------------
    ''' <exclude/>
    ''' <summary>
    ''' Raised when a profile is to be drawn.
    ''' </summary>
    ''' <param name="Index">The profile's index.</param>
    ''' <param name="gPlotCanvas">Graphics window to draw the profile</param>
    '''<remarks>
    '''<para>Use this function to draw your XY Plot profile on this event.</para>
    ''' </remarks>
    '''-------------------------------------------------------
    Public Delegate Sub DrawProfileEventHandler(ByVal Index As Integer, ByVal gPlotCanvas As Graphics)

    '''-------------------------------------------------------
    ''' <exclude/>
    ''' <summary>
    ''' Raised when the Chart has been drawn and the application is free to paint its own profile circles.
    ''' </summary>
    ''' <param name="gCanvas">Graphics window to perform the drawing of the profile circles</param>
    '''<remarks>
    '''<para>This event is fired after the chart has been drawn.  At this point, the plotting circles (if any) are
    '''not drawn yet. To customize the plotting circles, if any, you add your own drawing algorithm to this event. </para>
    ''' </remarks>
    '''-------------------------------------------------------
    Public Delegate Sub DrawProfilesDoneEventHandler(ByVal gCanvas As Graphics)

    '''-------------------------------------------------------
    ''' <exclude/>
    ''' <summary>
    ''' Raised when the Chart's gridlines must be drawn.
    ''' </summary>
    ''' <param name="gCanvas">Graphics window to perform the drawing of the grid lines</param>
    '''<remarks>
    '''<para>In case you want to draw your own gridlines, you add your own homemade drawing algorithm
    '''to this event.</para>
    ''' </remarks>
    '''-------------------------------------------------------
    Public Delegate Sub DrawGridLinesEventHandler(ByVal gCanvas As Graphics)

    '''-------------------------------------------------------
    ''' <exclude/>
    ''' <summary>
    ''' Raised when the mouse clicks on the datapoint/plot area (not in the legend area).
    ''' </summary>
    ''' <param name="Index">The profile's index.</param>
    ''' <param name="xPos">The x Pos.</param>
    ''' <param name="yPos">The y Pos.</param>
    '''-------------------------------------------------------
    Public Delegate Sub PlotClickEventHandler(ByVal Index As Integer, ByVal xPos As Integer, ByVal yPos As Integer)
    '''-------------------------------------------------------
    ''' <exclude/>
    ''' <summary>
    ''' Raised when the mouse clicks the legend area.
    ''' </summary>
    ''' <param name="Button">Shows which mouse button was clicked</param>
    ''' <param name="Profile">Shows which profile (label) has been clicked on.</param>
    ''' <param name="YScaleLabel">Indicates if it is a label and if so, the yscale label index.</param>
    ''' <param name="xPos">Shows the point where the event happened along the x axis (in pixels).</param>
    ''' <param name="yPos">Shows the point where the event happened along the y axis (in pixels).</param>
    '''-------------------------------------------------------
    Public Delegate Sub LegendClickEventHandler(ByVal Button As System.Windows.Forms.MouseButtons, ByVal Profile As Integer, ByVal YScaleLabel As Integer, ByVal xPos As Integer, ByVal yPos As Integer)

    '''-------------------------------------------------------
    ''' <exclude/>
    ''' <summary>
    ''' Raised when the mouse double clicks on the button in the datapoint/plot area (not the legend area).
    ''' </summary>
    ''' <param name="Index">The profile's index.</param>
    ''' <param name="xPos">The x Pos.</param>
    ''' <param name="yPos">The y Pos.</param>
    '''-------------------------------------------------------
    Public Delegate Sub PlotDoubleClickEventHandler(ByVal Index As Integer, ByVal xPos As Integer, ByVal yPos As Integer)

    '''-------------------------------------------------------
    ''' <exclude/>
    ''' <summary>
    ''' Raised when the mouse double cliks the legend area.
    ''' </summary>
    ''' <param name="Profile">Shows which profile (label) has been double clicked on.</param>
    ''' <param name="YScaleLabel">Indicates if it is a label and if so, the yscale label index.</param>
    ''' <param name="xPos">Shows the point where the event happened along the x axis (in pixels).</param>
    ''' <param name="yPos">Shows the point where the event happened along the y axis (in pixels).</param>
    '''-------------------------------------------------------
    Public Delegate Sub LegendDoubleClickEventHandler(ByVal Profile As Integer, ByVal YScaleLabel As Integer, ByVal xPos As Integer, ByVal yPos As Integer)

    '''-------------------------------------------------------
    ''' <exclude/>
    ''' <summary>
    ''' Raised when the mouse button is pressed (not released) on the datapoint/plot area (not in the legend area).
    ''' </summary>
    ''' <param name="Button">   
    ''' Shows which mouse button was clicked.  The possible values are
    ''' <list type="bullet">
    ''' <item>LeftButton (Left mouse button)</item>
    ''' <item>MiddleButton (Middle mouse button)</item>
    ''' <item>RightButton (Right mouse button)</item>
    ''' </list>
    ''' </param>
    ''' <param name="Index">The profile's index.</param>
    ''' <param name="xPos">The x Pos.</param>
    ''' <param name="yPos">The y Pos.</param>
    '''-------------------------------------------------------
    Public Delegate Sub PlotMouseDownEventHandler(ByVal Button As System.Windows.Forms.MouseButtons, ByVal Index As Integer, ByVal xPos As Integer, ByVal yPos As Integer)

    '''-------------------------------------------------------
    ''' <exclude/>
    ''' <summary>
    ''' Raised when the mouse button (left, middle or right) is pressed on the legend.
    ''' </summary>
    ''' <param name="Button">   
    ''' Shows which mouse button was clicked.  The possible values are
    ''' <list type="bullet">
    ''' <item>LeftButton (Left mouse button)</item>
    ''' <item>MiddleButton (Middle mouse button)</item>
    ''' <item>RightButton (Right mouse button)</item>
    ''' </list>
    ''' </param>
    ''' <param name="Profile">Shows which profile (label) has been clicked on.</param>
    ''' <param name="YScaleLabel">Indicates if it is a label and if so, the yscale label index.</param>
    ''' <param name="xPos">Shows the point where the event happened along the x axis (in pixels).</param>
    ''' <param name="yPos">Shows the point where the event happened along the y axis (in pixels).</param>
    '''-------------------------------------------------------
    Public Delegate Sub LegendMouseDownEventHandler(ByVal Button As System.Windows.Forms.MouseButtons, ByVal Profile As Integer, ByVal YScaleLabel As Integer, ByVal xPos As Integer, ByVal yPos As Integer)

    '''-------------------------------------------------------
    ''' <exclude/>
    ''' <summary>
    ''' Raised when the user releases the mouse button (left, middle or right) on the legend.
    ''' </summary>
    ''' <param name="Button">   
    ''' Shows which mouse button was clicked.  The possible values are
    '''<list type="bullet">
    ''' <item>LeftButton (Left mouse button)</item>
    ''' <item>MiddleButton (Middle mouse button)</item>
    ''' <item>RightButton (Right mouse button)</item>
    ''' </list>
    ''' </param>
    ''' <param name="Profile">Shows which profile (label) has been clicked on.</param>
    ''' <param name="YScaleLabel">Indicates if it is a label and if so, the yscale label index.</param>
    ''' <param name="xPos">Shows the point where the event happened along the x axis (in pixels).</param>
    ''' <param name="yPos">Shows the point where the event happened along the y axis (in pixels).</param>
    '''-------------------------------------------------------
    Public Delegate Sub LegendMouseUpEventHandler(ByVal Button As System.Windows.Forms.MouseButtons, ByVal Profile As Integer, ByVal YScaleLabel As Integer, ByVal xPos As Integer, ByVal yPos As Integer)

    '''-------------------------------------------------------
    ''' <exclude/>
    ''' <summary>
    ''' Raised when the mouse is moved over the data points.
    ''' </summary>
    ''' <param name="Button">   
    ''' Shows which mouse button was clicked.  The possible values are
    ''' <list type="bullet">
    ''' <item>LeftButton (Left mouse button)</item>
    ''' <item>MiddleButton (Middle mouse button)</item>
    ''' <item>RightButton (Right mouse button)</item>
    ''' </list>
    ''' </param>
    ''' <param name="Index">Profile index.</param>
    ''' <param name="xPos">Shows the point where the event happened along the x axis (in pixels).</param>
    ''' <param name="yPos">Shows the point where the event happened along the y axis (in pixels).</param>
    '''-------------------------------------------------------
    Public Delegate Sub PlotMouseMoveEventHandler(ByVal Button As System.Windows.Forms.MouseButtons, ByVal Index As Integer, ByVal xPos As Integer, ByVal yPos As Integer)
    '''-------------------------------------------------------
    ''' <exclude/>
    ''' <summary>
    ''' Raised when the mouse is moved over the legend.
    ''' </summary>
    ''' <param name="Button">   
    ''' Shows which mouse button was clicked.  The possible values are
    ''' <list type="bullet">
    ''' <item>LeftButton (Left mouse button)</item>
    ''' <item>MiddleButton (Middle mouse button)</item>
    ''' <item>RightButton (Right mouse button)</item>
    ''' </list>
    ''' </param>
    ''' <param name="Profile">Shows which profile is under the mouse.</param>
    ''' <param name="YScaleLabel">Indicates if it is a label and if so, the yscale label index.</param>
    ''' <param name="xPos">Shows the point where the event happened along the x axis (in pixels).</param>
    ''' <param name="yPos">Shows the point where the event happened along the y axis (in pixels).</param>
    '''-------------------------------------------------------
   Public Delegate Sub LegendMouseMoveEventHandler(ByVal Button As System.Windows.Forms.MouseButtons, ByVal Profile As Integer, ByVal YScaleLabel As Integer, ByVal xPos As Integer, ByVal yPos As Integer)
    '''-------------------------------------------------------
    ''' <exclude/>
    ''' <summary>
    ''' Delegate to add a scrollbar control.
    ''' </summary>
    '''-------------------------------------------------------
    Private Delegate Sub Controls_Add_Scrollbar_Delegate(ByVal value As Control)
    '''-------------------------------------------------------
    ''' <exclude/>
    ''' <summary>
    ''' Raised when the crosshairs have been selected.
    ''' </summary>
    '''-------------------------------------------------------
    Public Delegate Sub CrossHairsSelectedEventHandler()

    '''-------------------------------------------------------
    ''' <exclude/>
    ''' <summary>
    ''' Raised when the crosshairs have not been selected.
    ''' </summary>
    '''-------------------------------------------------------
    Public Delegate Sub CrossHairsNotSelectedEventHandler()

    '''-------------------------------------------------------
    ''' <exclude/>
    ''' <summary>
    ''' Raised when the crosshairs have moved.
    ''' </summary>
    '''-------------------------------------------------------
    Public Delegate Sub CrossHairsMoveEventHandler()

    '''-------------------------------------------------------
    ''' <exclude/>
    ''' <summary>
    ''' Raised when the crosshairs have left the plotting area.
    ''' </summary>
    '''-------------------------------------------------------
    Public Delegate Sub CrossHairsLeaveEventHandler()

    '''-------------------------------------------------------
    ''' <exclude/>
    ''' <summary>
    ''' Raised when the print setup button is selected in the toolbar.
    ''' </summary>
    '''-------------------------------------------------------
    Public Delegate Sub PageSetupButtonSelectedEventHandler()

    '''-------------------------------------------------------
    ''' <exclude/>
    ''' <summary>
    ''' Raised when the export data button is selected in the toolbar.
    ''' </summary>
    '''-------------------------------------------------------
    Public Delegate Sub ExportDataButtonSelectedEventHandler()

    '''-------------------------------------------------------
    ''' <exclude/>
    ''' <summary>
    ''' Raised when the user left clicks in a data point.
    ''' </summary>
    ''' <param name="xPos">The x Pos.</param>
    ''' <param name="yPos">The y Pos.</param>
    '''-------------------------------------------------------
    Public Delegate Sub ClickEventHandler( _
                                           ByVal xPos As Integer, _
                                           ByVal yPos As Integer _
                                         )

    '''-------------------------------------------------------
    ''' <exclude/>
    ''' <summary>
    ''' Raised when the user double clicks in a data point.
    ''' </summary>
    ''' <param name="xPos">The x Pos.</param>
    ''' <param name="yPos">The y Pos.</param>
    '''-------------------------------------------------------
    Public Delegate Sub DoubleClickEventHandler( _
                                                 ByVal xPos As Integer, _
                                                 ByVal yPos As Integer _
                                               )

#End Region 'Events

End Class

' END OF FILE
