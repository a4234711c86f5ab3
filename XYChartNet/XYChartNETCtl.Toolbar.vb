#Region "Imports"
Imports Microsoft.Win32
Imports System.Drawing.Imaging
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing
Imports System.Data.OleDb
Imports System.ComponentModel
Imports System.ComponentModel.Design
#End Region

Partial Public Class XYChartNETCtl
    Inherits System.Windows.Forms.UserControl

#Region "General"
    Partial Public Class C_Gradient

        ''' <summary>
        ''' The designer converts the string "ooHorizontal" to the enum and compares the current
        ''' value against it. That comparison decides whether the property is written to the
        ''' designer file and whether Reset is offered. NotifyParentProperty makes a change here
        ''' refresh the property grid entry of whichever settings object holds this gradient.
        ''' </summary>
        <System.ComponentModel.DefaultValue(GetType(XYChartNETCtl.OrientationOptions), "ooHorizontal")> <System.ComponentModel.Description("Determines the gradient's orientation."), System.ComponentModel.NotifyParentProperty(True)> Public Property Orientation() As XYChartNETCtl.OrientationOptions
            Get
                ' In VB, assigning to the property name sets the getter's return value, so this
                ' returns the stored orientation unchanged and does no conversion.
                Orientation = mvarOrientation
            End Get
            Set(ByVal Value As XYChartNETCtl.OrientationOptions)
                ' Values outside 0 to 5 are logged and dropped. The previous orientation stays in
                ' effect and the caller gets no exception.
                If CInt(Value) < 0 Or CInt(Value) > 5 Then
                    ' The check uses Or, which evaluates both comparisons, and either one failing
                    ' is enough. The log entry names C_Gradient.Orientation, so the source of the
                    ' rejected value can be found in the event log.
                    m_LogEvent.ErrLogging("C_Gradient.Orientation", "Invalid input for Orientation.", EventLogEntryType.Error)
                    ' Leaving here skips the assignment below, so a rejected value never reaches
                    ' mvarOrientation.
                    Exit Property
                End If
                ' Reached only for values 0 through 5 inclusive. For example, 5 is stored, while 6
                ' or -1 is logged and dropped.
                mvarOrientation = Value
            End Set
        End Property

        ''' <summary>
        ''' Color is a structure, so the stored start color is a copy. Changing the caller's
        ''' variable afterwards does not alter the gradient. No validation is done, so Color.Empty
        ''' or a fully transparent colour is kept as given.
        ''' </summary>
        <System.ComponentModel.DefaultValue(GetType(System.Drawing.Color), "Black")> <System.ComponentModel.Description("Determines the gradient's start color."), System.ComponentModel.NotifyParentProperty(True)> Public Property StartColor() As System.Drawing.Color
            Get
                StartColor = mvarStartColor
            End Get
            Set(ByVal Value As System.Drawing.Color)
                ' The colour is stored directly. Nothing is redrawn and no event is raised here,
                ' so the new colour takes effect only when drawing code next reads the property.
                mvarStartColor = Value
            End Set
        End Property

        ''' <summary>
        ''' With StartColor's Black default, the designer defaults describe a black-to-white
        ''' gradient. An end colour equal to White is treated as unchanged and is not written to the
        ''' designer file.
        ''' </summary>
        <System.ComponentModel.DefaultValue(GetType(System.Drawing.Color), "White"), System.ComponentModel.Description("Determines the gradient's end color."), System.ComponentModel.NotifyParentProperty(True)> Public Property EndColor() As System.Drawing.Color
            Get
                EndColor = mvarEndColor
            End Get
            Set(ByVal Value As System.Drawing.Color)
                mvarEndColor = Value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Plot area settings. Transparent defaults to False, so the white background is displayed
    ''' unless it is switched on.
    ''' </summary>
    Public Class C_Plot
        ''' <summary>
        ''' This starts as White to match the DefaultValue on BackColor below, so the designer does
        ''' not serialize an untouched plot background.
        ''' </summary>
        Private mvarBackColor As System.Drawing.Color = System.Drawing.Color.White
        ''' <summary>
        ''' Each plot gets its own C_Line instance. The setter stores whatever reference it is
        ''' given, including Nothing, without a check.
        ''' </summary>
        Private mvarBorder As XYChartNet.XYChartNETCtl.C_Line = New XYChartNet.XYChartNETCtl.C_Line
        ''' <summary>
        ''' This matches DefaultValue(False) on the Transparent property, so the designer writes the
        ''' flag only once it is switched on.
        ''' </summary>
        Private mvarTransparent As Boolean = False

        ''' <summary>
        ''' NotifyParentProperty makes the property grid refresh the owning property whenever a
        ''' value inside the border changes.
        ''' </summary>
        <System.ComponentModel.Description("Determines the border characteristics for the Plot area."), System.ComponentModel.DefaultValue(""), System.ComponentModel.NotifyParentProperty(True), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content)> Public Property Border() As XYChartNet.XYChartNETCtl.C_Line
            Get
                ' The getter returns the stored C_Line itself rather than a new one, so setting
                ' properties on the returned border changes this plot's border.
                Border = mvarBorder
            End Get
            Set(ByVal Value As XYChartNet.XYChartNETCtl.C_Line)
                ' The assigned value replaces the border created with the field initialiser. No
                ' event is raised, so nothing here triggers a redraw.
                mvarBorder = Value
            End Set
        End Property

        ''' <summary>
        ''' The setter stores the colour whatever the value of Transparent. The two settings are
        ''' independent fields and neither setter touches the other.
        ''' </summary>
        <System.ComponentModel.Description("Determines the background color the plot area will be displayed in."), System.ComponentModel.NotifyParentProperty(True), System.ComponentModel.DefaultValue(GetType(System.Drawing.Color), "White")> Public Property BackColor() As System.Drawing.Color
            Get
                BackColor = mvarBackColor
            End Get
            Set(ByVal Value As System.Drawing.Color)
                mvarBackColor = Value
            End Set
        End Property

        ''' <summary>
        ''' Transparent and BackColor are kept in separate fields. Switching Transparent back to
        ''' False therefore brings back whatever BackColor was last set, rather than a default.
        ''' </summary>
        <System.ComponentModel.NotifyParentProperty(True), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content), System.ComponentModel.Description("Determines whether the plot's background color will be displayed."), System.ComponentModel.DefaultValue(False)> Public Property Transparent() As Boolean
            Get
                Transparent = mvarTransparent
            End Get
            Set(ByVal Value As Boolean)
                ' The flag is stored with no check and no notification.
                mvarTransparent = Value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Holds the toolbar button settings and a running count of visible buttons, which starts at 9.
    ''' The count is Crosshairs 1, Zoom 2 (Zoom in/out plus Zoom out all), Pan 1, Save Image 1,
    ''' Export Data 1, Page Setup 1, Print Preview 1 and Print 1. Every Visible setter keeps that
    ''' count in step, and C_Toolbar.Dock multiplies it by 24 to size the toolbar.
    ''' </summary>
    Public Class C_ToolbarButton
        'namespace variables
        Private mvarCount As Integer = 9
        ''' <summary>
        ''' Each Visible flag starts True, and the 9 in mvarCount is the number of buttons these
        ''' defaults show. If any of these initial values changes, mvarCount must change by the same
        ''' weight (2 for zoom, 1 for the rest), or GetCount is wrong from the start.
        ''' </summary>
        Private mvarCrosshairsVisible As Boolean = True
        ''' <summary>
        ''' This one flag covers both zoom buttons, so its weight in mvarCount is 2 rather than 1.
        ''' </summary>
        Private mvarZoomVisible As Boolean = True
        Private mvarExportDataVisible As Boolean = True
        Private mvarSaveImageVisible As Boolean = True
        Private mvarPageSetupVisible As Boolean = True
        Private mvarPrintPreviewVisible As Boolean = True
        Private mvarPrintVisible As Boolean = True
        Private mvarPanVisible As Boolean = True
        ''' <summary>
        ''' The pressed flags start as False and change only through SetButtonPressedState.
        ''' </summary>
        Private mvarCrosshairsPressed As Boolean
        Private mvarZoomInOutPressed As Boolean
        Private mvarZoomOutAllPressed As Boolean
        Private mvarPanPressed As Boolean
        ''' <summary>
        ''' Pan starts disabled even though its button starts visible.
        ''' </summary>
        Private mvarPanEnabled As Boolean = False
        ''' <summary>
        ''' Each tooltip default repeats the DefaultValue string on its property, so the designer
        ''' does not serialize unchanged tooltip text. The print button's text is Print Chart, not
        ''' Print.
        ''' </summary>
        Private mvarCrosshairsToolTipText As String = "Crosshairs"
        Private mvarZoomInOutToolTipText As String = "Zoom in/out"
        Private mvarZoomOutAllToolTipText As String = "Zoom out all"
        Private mvarPanToolTipText As String = "Pan"
        Private mvarSaveImageToolTipText As String = "Save Image"
        Private mvarExportDataToolTipText As String = "Export Data"
        Private mvarPageSetupToolTipText As String = "Page Setup"
        Private mvarPrintPreviewToolTipText As String = "Print Preview"
        Private mvarPrintToolTipText As String = "Print Chart"
        ''' <summary>
        ''' Export goes to a file by default, which is one of the two destinations the
        ''' ExportDataDestination setter accepts.
        ''' </summary>
        Private mvarExportData As XYChartNET.XYChartNETCtl.ExportDataOptions = XYChartNET.XYChartNETCtl.ExportDataOptions.edFile
        ''' <summary>
        ''' Tab is the default field separator. The setter stores any string as given, including an
        ''' empty one.
        ''' </summary>
        Private mvarExportDataDelimiter As String = vbTab
        ''' <summary>
        ''' Off by default. Its setter only stores the flag: it does not touch mvarCount and does
        ''' not raise ButtonStateChange.
        ''' </summary>
        Private mvarExportDataVisibleProfilesOnly As Boolean = False


        ''' <summary>
        ''' Raised by each Visible setter after the new value and count are stored.
        ''' </summary>
        Public Event ButtonStateChange()

        ''' <summary>
        ''' Visibility must be changed through this setter rather than the field, because the setter
        ''' keeps mvarCount, and so GetCount and the toolbar length, in step.
        ''' </summary>
        <System.ComponentModel.DefaultValue(True), System.ComponentModel.NotifyParentProperty(True), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content), System.ComponentModel.Description("Determines whether or not the Crosshairs button is displayed in the Toolbar.")> Public Property CrosshairsVisible() As Boolean
            Get
                CrosshairsVisible = mvarCrosshairsVisible
            End Get
            Set(ByVal Value As Boolean)
                ' The count changes only when the value actually flips. Setting the same value
                ' twice therefore cannot count a button twice or drop the count below the number
                ' of visible buttons.
                If Value <> mvarCrosshairsVisible Then
                    ' True here means the button is being shown after having been hidden, so one
                    ' slot is added back.
                    If Value = True Then
                        mvarCount = mvarCount + 1
                    Else
                        ' Hiding crosshairs from the default state gives 9 - 1 = 8.
                        mvarCount = mvarCount - 1
                    End If
                End If
                ' The flag is stored after the count is updated. When ButtonStateChange fires, the
                ' flag and GetCount therefore already agree.
                mvarCrosshairsVisible = Value
                ' The event is raised on every assignment, including one that leaves the value
                ' unchanged, so handlers must tolerate repeats.
                RaiseEvent ButtonStateChange()
            End Set
        End Property

        <System.ComponentModel.DefaultValue("Crosshairs"), System.ComponentModel.NotifyParentProperty(True), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content), System.ComponentModel.Description("Tool tip text for the Crosshairs button.")> Public Property CrosshairsToolTipText() As String
            Get
                CrosshairsToolTipText = mvarCrosshairsToolTipText
            End Get
            Set(ByVal Value As String)
                mvarCrosshairsToolTipText = Value
            End Set
        End Property

        ''' <summary>
        ''' One property drives both zoom buttons, so this class cannot show Zoom in/out while
        ''' hiding Zoom out all, or the other way round.
        ''' </summary>
        <System.ComponentModel.DefaultValue(True), System.ComponentModel.NotifyParentProperty(True), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content), System.ComponentModel.Description("Determines whether or not the Zoom in/out and Zoom out all buttons are displayed in the Toolbar.")> Public Property ZoomVisible() As Boolean
            Get
                ZoomVisible = mvarZoomVisible
            End Get
            Set(ByVal Value As Boolean)
                ' Zoom visibility covers two buttons, so the count moves by 2 here while the other
                ' Visible setters move it by 1. Hiding zoom from the default state leaves 9 - 2 =
                ' 7 buttons.
                If Value <> mvarZoomVisible Then
                    If Value = True Then
                        ' Showing zoom again after hiding it restores both slots: 7 + 2 = 9.
                        mvarCount = mvarCount + 2
                    Else
                        mvarCount = mvarCount - 2
                    End If
                End If
                ' The flag is written only after the count is adjusted, the same order as in the
                ' other Visible setters.
                mvarZoomVisible = Value
                RaiseEvent ButtonStateChange()
            End Set
        End Property

        <System.ComponentModel.DefaultValue("Zoom in/out"), System.ComponentModel.NotifyParentProperty(True), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content), System.ComponentModel.Description("Tool tip text for the Zoom in/out button.")> Public Property ZoomInOutToolTipText() As String
            Get
                ZoomInOutToolTipText = mvarZoomInOutToolTipText
            End Get
            Set(ByVal Value As String)
                mvarZoomInOutToolTipText = Value
            End Set
        End Property

        <System.ComponentModel.DefaultValue("Zoom out all"), System.ComponentModel.NotifyParentProperty(True), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content), System.ComponentModel.Description("Tool tip text for the Zoom out all button.")> Public Property ZoomOutAllToolTipText() As String
            Get
                ZoomOutAllToolTipText = mvarZoomOutAllToolTipText
            End Get
            Set(ByVal Value As String)
                mvarZoomOutAllToolTipText = Value
            End Set
        End Property

        <System.ComponentModel.DefaultValue(True), System.ComponentModel.NotifyParentProperty(True), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content), System.ComponentModel.Description("Determines whether or not the Pan button is displayed in the Toolbar.")> Public Property PanVisible() As Boolean
            Get
                PanVisible = mvarPanVisible
            End Get
            Set(ByVal Value As Boolean)
                ' Counts combine across setters. With zoom and pan both hidden, the count is 9 - 2
                ' - 1 = 6, and showing pan again makes it 7.
                If Value <> mvarPanVisible Then
                    If Value = True Then
                        mvarCount = mvarCount + 1
                    Else
                        mvarCount = mvarCount - 1
                    End If
                End If
                mvarPanVisible = Value
                RaiseEvent ButtonStateChange()
            End Set
        End Property

        <System.ComponentModel.DefaultValue("Pan"), System.ComponentModel.NotifyParentProperty(True), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content), System.ComponentModel.Description("Tool tip text for the Pan button.")> Public Property PanToolTipText() As String
            Get
                PanToolTipText = mvarPanToolTipText
            End Get
            Set(ByVal Value As String)
                mvarPanToolTipText = Value
            End Set
        End Property

        ''' <summary>
        ''' Hiding the Export Data button leaves ExportDataDestination, ExportDataDelimiter and
        ''' ExportDataVisibleProfilesOnly as they were. Those settings stay stored for when the
        ''' button is shown again.
        ''' </summary>
        <System.ComponentModel.NotifyParentProperty(True), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content), System.ComponentModel.Description("Determines whether or not the Export Data button is displayed in the Toolbar."), System.ComponentModel.DefaultValue(True)> Public Property ExportDataVisible() As Boolean
            Get
                ExportDataVisible = mvarExportDataVisible
            End Get
            Set(ByVal Value As Boolean)
                If Value <> mvarExportDataVisible Then
                    If Value = True Then
                        mvarCount = mvarCount + 1
                    Else
                        mvarCount = mvarCount - 1
                    End If
                End If
                mvarExportDataVisible = Value
                RaiseEvent ButtonStateChange()
            End Set
        End Property

        <System.ComponentModel.NotifyParentProperty(True), System.ComponentModel.DefaultValue("Export Data"), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content), System.ComponentModel.Description("Tool tip text for the Export Data button.")> Public Property ExportDataToolTipText() As String
            Get
                ExportDataToolTipText = mvarExportDataToolTipText
            End Get
            Set(ByVal Value As String)
                mvarExportDataToolTipText = Value
            End Set
        End Property

        <System.ComponentModel.NotifyParentProperty(True), System.ComponentModel.DefaultValue(True), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content), System.ComponentModel.Description("Determines whether or not the Save Image button is displayed in the Toolbar.")> Public Property SaveImageVisible() As Boolean
            Get
                SaveImageVisible = mvarSaveImageVisible
            End Get
            Set(ByVal Value As Boolean)
                ' The flip-only rule applies here too. Assigning False twice from the default
                ' subtracts once, leaving 8 rather than 7.
                If Value <> mvarSaveImageVisible Then
                    If Value = True Then
                        mvarCount = mvarCount + 1
                    Else
                        mvarCount = mvarCount - 1
                    End If
                End If
                mvarSaveImageVisible = Value
                RaiseEvent ButtonStateChange()
            End Set
        End Property

        <System.ComponentModel.DefaultValue("Save Image"), System.ComponentModel.NotifyParentProperty(True), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content), System.ComponentModel.Description("Tool tip text for the Save Image button.")> Public Property SaveImageToolTipText() As String
            Get
                SaveImageToolTipText = mvarSaveImageToolTipText
            End Get
            Set(ByVal Value As String)
                mvarSaveImageToolTipText = Value
            End Set
        End Property

        <System.ComponentModel.NotifyParentProperty(True), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content), System.ComponentModel.Description("Determines whether or not the Page Setup button is displayed in the Toolbar."), System.ComponentModel.DefaultValue(True)> Public Property PageSetupVisible() As Boolean
            Get
                PageSetupVisible = mvarPageSetupVisible
            End Get
            Set(ByVal Value As Boolean)
                ' Page Setup, Print Preview and Print each have weight 1. Hiding all three from
                ' the default state gives 9 - 3 = 6.
                If Value <> mvarPageSetupVisible Then
                    If Value = True Then
                        mvarCount = mvarCount + 1
                    Else
                        mvarCount = mvarCount - 1
                    End If
                End If
                mvarPageSetupVisible = Value
                RaiseEvent ButtonStateChange()
            End Set
        End Property

        <System.ComponentModel.NotifyParentProperty(True), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content), System.ComponentModel.DefaultValue("Page Setup"), System.ComponentModel.Description("Tool tip text for the Page Setup button.")> Public Property PageSetupToolTipText() As String
            Get
                PageSetupToolTipText = mvarPageSetupToolTipText
            End Get
            Set(ByVal Value As String)
                mvarPageSetupToolTipText = Value
            End Set
        End Property

        <System.ComponentModel.NotifyParentProperty(True), System.ComponentModel.DefaultValue(True), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content), System.ComponentModel.Description("Determines whether or not the Print Preview button is displayed in the Toolbar.")> Public Property PrintPreviewVisible() As Boolean
            Get
                PrintPreviewVisible = mvarPrintPreviewVisible
            End Get
            Set(ByVal Value As Boolean)
                ' This uses the same comparison against the stored flag as the other Visible
                ' setters, so repeated assignments leave the count unchanged.
                If Value <> mvarPrintPreviewVisible Then
                    If Value = True Then
                        mvarCount = mvarCount + 1
                    Else
                        mvarCount = mvarCount - 1
                    End If
                End If
                mvarPrintPreviewVisible = Value
                RaiseEvent ButtonStateChange()
            End Set
        End Property

        <System.ComponentModel.NotifyParentProperty(True), System.ComponentModel.DefaultValue("Print Preview"), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content), System.ComponentModel.Description("Tool tip text for the Print Preview button.")> Public Property PrintPreviewToolTipText() As String
            Get
                PrintPreviewToolTipText = mvarPrintPreviewToolTipText
            End Get
            Set(ByVal Value As String)
                mvarPrintPreviewToolTipText = Value
            End Set
        End Property

        <System.ComponentModel.NotifyParentProperty(True), System.ComponentModel.DefaultValue(True), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content), System.ComponentModel.Description("Determines whether or not the Print Chart button is displayed in the Toolbar.")> Public Property PrintVisible() As Boolean
            Get
                PrintVisible = mvarPrintVisible
            End Get
            Set(ByVal Value As Boolean)
                ' Hiding every button adjusts the count to 9 - 1 - 2 - 1 - 1 - 1 - 1 - 1 - 1 = 0,
                ' so a toolbar docked afterwards gets a length of zero.
                If Value <> mvarPrintVisible Then
                    If Value = True Then
                        mvarCount = mvarCount + 1
                    Else
                        mvarCount = mvarCount - 1
                    End If
                End If
                mvarPrintVisible = Value
                RaiseEvent ButtonStateChange()
            End Set
        End Property

        ''' <summary>
        ''' The default text is Print Chart, matching the field initialiser above.
        ''' </summary>
        <System.ComponentModel.NotifyParentProperty(True), System.ComponentModel.DefaultValue("Print Chart"), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content), System.ComponentModel.Description("Tool tip text for the Print Chart button.")> Public Property PrintToolTipText() As String
            Get
                PrintToolTipText = mvarPrintToolTipText
            End Get
            Set(ByVal Value As String)
                mvarPrintToolTipText = Value
            End Set
        End Property

        ''' <summary>
        ''' This is read-only to users of the class. It reports the value from the last
        ''' SetButtonPressedState call, or False if there has been no call.
        ''' </summary>
        <System.ComponentModel.NotifyParentProperty(True), System.ComponentModel.DefaultValue(""), System.ComponentModel.Description("Returns the pressed state of the Crosshairs button.")> ReadOnly Public Property CrosshairsPressed() As Boolean
            Get
                CrosshairsPressed = mvarCrosshairsPressed
            End Get
        End Property

        <System.ComponentModel.NotifyParentProperty(True), System.ComponentModel.DefaultValue(""), System.ComponentModel.Description("Returns the pressed state of the Zoom in/out button.")> ReadOnly Public Property ZoomInOutPressed() As Boolean
            Get
                ZoomInOutPressed = mvarZoomInOutPressed
            End Get
        End Property

        <System.ComponentModel.NotifyParentProperty(True), System.ComponentModel.DefaultValue(""), System.ComponentModel.Description("Returns the pressed state of the Zoom out all button.")> ReadOnly Public Property ZoomOutAllPressed() As Boolean
            Get
                ZoomOutAllPressed = mvarZoomOutAllPressed
            End Get
        End Property

        ''' <summary>
        ''' Pan reports pressed whenever SetButtonPressedState passes True for butPan. Nothing in
        ''' this class ties that to PanEnabled or PanVisible.
        ''' </summary>
        <System.ComponentModel.NotifyParentProperty(True), System.ComponentModel.DefaultValue(""), System.ComponentModel.Description("Returns the pressed state of the Pan button.")> ReadOnly Public Property PanPressed() As Boolean
            Get
                PanPressed = mvarPanPressed
            End Get
        End Property

        ''' <summary>
        ''' The designer converts "edFile" to the enum. This matches the field's initial value, so
        ''' an untouched destination is not serialized.
        ''' </summary>
        <System.ComponentModel.NotifyParentProperty(True), System.ComponentModel.DefaultValue(GetType(XYChartNETCtl.ExportDataOptions), "edFile"), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content), System.ComponentModel.Description("Determines where the chart data will be exported to.")> Public Property ExportDataDestination() As XYChartNETCtl.ExportDataOptions
            Get
                ExportDataDestination = mvarExportData
            End Get
            Set(ByVal Value As XYChartNETCtl.ExportDataOptions)
                ' Only the enum values 0 and 1 are accepted. An out-of-range value is logged and
                ' the destination stays as it was.
                If CInt(Value) < 0 Or CInt(Value) > 1 Then
                    m_LogEvent.ErrLogging("C_ToolbarButton.ExportDataDestination", "Invalid input for ExportDataDestination.", EventLogEntryType.Error)
                    Exit Property
                End If
                ' Reached only for 0 or 1. A value of 2 is logged, and mvarExportData keeps edFile
                ' or the last valid choice.
                mvarExportData = Value
            End Set
        End Property

        ''' <summary>
        ''' DefaultValue(vbTab) equals the initial field value, so the designer treats a tab
        ''' delimiter as unchanged. Multi-character strings are also stored exactly as given.
        ''' </summary>
        <System.ComponentModel.NotifyParentProperty(True), System.ComponentModel.DefaultValue(vbTab), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content), System.ComponentModel.Description("String used to delimit the chart data.")> Public Property ExportDataDelimiter() As String
            Get
                ExportDataDelimiter = mvarExportDataDelimiter
            End Get
            Set(ByVal Value As String)
                mvarExportDataDelimiter = Value
            End Set
        End Property

        <System.ComponentModel.DefaultValue(False), System.ComponentModel.NotifyParentProperty(True), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content), System.ComponentModel.Description("Determines whether to export data from only visible profiles, or from all profiles.")> Public Property ExportDataVisibleProfilesOnly() As Boolean
            Get
                ExportDataVisibleProfilesOnly = mvarExportDataVisibleProfilesOnly
            End Get
            Set(ByVal Value As Boolean)
                ' The flag is stored with no event and no effect on the button count.
                mvarExportDataVisibleProfilesOnly = Value
            End Set
        End Property

        ''' <summary>
        ''' The enabled state is separate from PanVisible and does not change the button count.
        ''' Being Friend, it can be switched only from within the control's own assembly.
        ''' </summary>
        <System.ComponentModel.DefaultValue(False), System.ComponentModel.NotifyParentProperty(True), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content), System.ComponentModel.Description("Determines whether or not the Pan button is enabled in the Toolbar.")> Friend Property PanEnabled() As Boolean
            Get
                ' Returns the flag last written by the setter, or False before any write.
                PanEnabled = mvarPanEnabled
            End Get
            Set(ByVal Value As Boolean)
                ' No event is raised and mvarCount is not touched. Enabling pan therefore neither
                ' resizes the toolbar nor notifies ButtonStateChange handlers.
                mvarPanEnabled = Value
            End Set
        End Property

        ''' <summary>
        ''' This is the only place the pressed flags are written, since the public pressed
        ''' properties are read-only. No ButtonStateChange is raised here, so handlers of that event
        ''' do not see pressed-state changes.
        ''' </summary>
        Friend Sub SetButtonPressedState(ByVal butCrosshairs As Boolean, ByVal butZoomIn As Boolean, ByVal butZoomOutAll As Boolean, ByVal butPan As Boolean)
            ' All four flags are overwritten on every call. A caller that wants to change one
            ' state must pass the current values of the other three, for example read back through
            ' the pressed properties. Passing False for all four clears every pressed state, and
            ' nothing here prevents several from being True at once.
            mvarCrosshairsPressed = butCrosshairs
            mvarZoomInOutPressed = butZoomIn
            mvarZoomOutAllPressed = butZoomOutAll
            mvarPanPressed = butPan
        End Sub

        ''' <summary>
        ''' Returns the number of visible buttons, with Zoom counting as two. C_Toolbar.Dock uses it
        ''' to size the toolbar.
        ''' </summary>
        Friend Function GetCount() As Integer
            ' Returns the running count kept by the Visible setters. It is not recomputed from the
            ' flags, so it matches them only while every visibility change goes through those
            ' setters.
            GetCount = mvarCount
        End Function
    End Class

    ''' <summary>
    ''' Toolbar settings. Dock range-checks its input and recomputes the toolbar's length from the
    ''' visible-button count. Position and size are read-only outside the control.
    ''' </summary>
    Public Class C_Toolbar
        'namespace variables
        Private mvarVisible As Boolean = True
        ''' <summary>
        ''' The initial poTop does not pass through the Dock setter, so no toolbar length is
        ''' computed from it when the object is created.
        ''' </summary>
        Private mvarDock As XYChartNETCtl.PositionOptions = XYChartNETCtl.PositionOptions.poTop
        ''' <summary>
        ''' Position and size stay 0 until Dock or SetToolbarLocation assigns them.
        ''' </summary>
        Private mvarLeft As Integer
        Private mvarWidth As Integer
        Private mvarTop As Integer
        Private mvarHeight As Integer
        ''' <summary>
        ''' This matches the DefaultValue LightGray on BackColor, so the designer does not serialize
        ''' an unchanged toolbar colour.
        ''' </summary>
        Private mvarBackColor As System.Drawing.Color = Drawing.Color.LightGray
        ''' <summary>
        ''' This C_ToolbarButton's visible-button count drives the toolbar length computed in Dock.
        ''' </summary>
        Private mvarButtons As New C_ToolbarButton

        ''' <summary>
        ''' Replacing the Buttons instance also replaces the visible-button count and pressed state,
        ''' since both live on the C_ToolbarButton object. Content serialization makes the designer
        ''' write the buttons' own properties instead of assigning a new object.
        ''' </summary>
        <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content), System.ComponentModel.Description("Determines the toolbar button's characteristics."), System.ComponentModel.DefaultValue(""), System.ComponentModel.NotifyParentProperty(True)> Public Property Buttons() As C_ToolbarButton
            Get
                ' Returns the live C_ToolbarButton. Setting Buttons.ZoomVisible and similar
                ' properties updates the same count that Dock reads later.
                Buttons = mvarButtons
            End Get
            Set(ByVal Value As C_ToolbarButton)
                ' Dock calls GetCount through this reference, so it must hold an instance whenever
                ' Dock is given a valid position. A new object's count has no effect on Width or
                ' Height until Dock is set again.
                mvarButtons = Value
            End Set
        End Property

        ''' <summary>
        ''' Only the flag is stored. Left, Top, Width and Height are unchanged when the toolbar is
        ''' hidden or shown.
        ''' </summary>
        <System.ComponentModel.NotifyParentProperty(True), System.ComponentModel.DefaultValue(True), System.ComponentModel.Description("Determines whether or not the toolbar is displayed.")> Public Property Visible() As Boolean
            Get
                Visible = mvarVisible
            End Get
            Set(ByVal Value As Boolean)
                mvarVisible = Value
            End Set
        End Property

        <System.ComponentModel.NotifyParentProperty(True), System.ComponentModel.DefaultValue(GetType(XYChartNETCtl.PositionOptions), "poTop"), System.ComponentModel.Description("Determines the toolbar's docking position.")> Public Property Dock() As XYChartNETCtl.PositionOptions
            Get
                Dock = mvarDock
            End Get
            Set(ByVal Value As XYChartNETCtl.PositionOptions)
                ' Only 0 to 3 is accepted. Anything else is logged and ignored, so the previous
                ' dock and size stay untouched and the caller gets no exception.
                If CInt(Value) < 0 Or CInt(Value) > 3 Then
                    m_LogEvent.ErrLogging("C_Toolbar.Dock", "Invalid input for Toolbar Dock.", EventLogEntryType.Error)
                    Exit Property
                End If
                ' The dock is stored before the length is recomputed. Assigning the same dock
                ' again still reruns the computation, which refreshes the length after button
                ' visibility has changed.
                mvarDock = Value

                ' The toolbar's length along its docked edge is 24 per visible button. With all 9
                ' buttons shown, a top or bottom toolbar is 216 wide and a left or right one is
                ' 216 high. The other dimension is left as it was.
                Select Case mvarDock
                    ' Example: with zoom hidden, GetCount returns 7, so Width becomes 7 *
                    ' TOOLBAR_BUTTON_WIDTH. Height keeps its earlier value.
                    Case PositionOptions.poTop, PositionOptions.poBottom
                        ' GetCount is read at the moment Dock is set, so the length reflects the
                        ' buttons visible at that time. SetToolbarLocation can later overwrite all
                        ' four values.
                        mvarWidth = mvarButtons.GetCount * TOOLBAR_BUTTON_WIDTH
                    Case PositionOptions.poLeft, PositionOptions.poRight
                        ' Vertical docks multiply by TOOLBAR_BUTTON_HEIGHT rather than the width
                        ' constant. Moving from poTop to poLeft leaves the Width computed for
                        ' poTop in place beside the new Height.
                        mvarHeight = mvarButtons.GetCount * TOOLBAR_BUTTON_HEIGHT
                End Select
            End Set
        End Property

        ''' <summary>
        ''' Dock never changes Left or Top. SetToolbarLocation is their only writer, so both stay 0
        ''' until it is called.
        ''' </summary>
        <System.ComponentModel.Description("(Read-only) Returns the toolbar's left position."), System.ComponentModel.DefaultValue(""), System.ComponentModel.NotifyParentProperty(True)> ReadOnly Public Property Left() As Integer
            Get
                Left = mvarLeft
            End Get
        End Property

        <System.ComponentModel.Description("(Read-only) Returns the toolbar's top position."), System.ComponentModel.DefaultValue(""), System.ComponentModel.NotifyParentProperty(True)> ReadOnly Public Property Top() As Integer
            Get
                Top = mvarTop
            End Get
        End Property

        ''' <summary>
        ''' Width is written by Dock for top and bottom positions and by SetToolbarLocation. The
        ''' value reported is whichever of them ran last.
        ''' </summary>
        <System.ComponentModel.NotifyParentProperty(True), System.ComponentModel.Description("(Read-only) Returns the toolbar's width."), System.ComponentModel.DefaultValue("")> ReadOnly Public Property Width() As Integer
            Get
                Width = mvarWidth
            End Get
        End Property

        ''' <summary>
        ''' Height follows the same rule as Width: Dock writes it for left and right positions,
        ''' SetToolbarLocation writes it always, and the later call wins.
        ''' </summary>
        <System.ComponentModel.Description("(Read-only) Returns the toolbar's height."), System.ComponentModel.DefaultValue(""), System.ComponentModel.NotifyParentProperty(True)> ReadOnly Public Property Height() As Integer
            Get
                Height = mvarHeight
            End Get
        End Property

        <System.ComponentModel.DefaultValue(GetType(System.Drawing.Color), "LightGray"), System.ComponentModel.Description("Determines the background color the toolbar will be displayed in."), System.ComponentModel.NotifyParentProperty(True)> Public Property BackColor() As System.Drawing.Color
            Get
                BackColor = mvarBackColor
            End Get
            Set(ByVal Value As System.Drawing.Color)
                ' The colour is stored without a check. A toolbar that is hidden keeps its colour
                ' for when it is shown again.
                mvarBackColor = Value
            End Set
        End Property

        ''' <summary>
        ''' This is the only writer of the toolbar's position and size, which are read-only to users
        ''' of the class. It replaces any width or height that Dock computed.
        ''' </summary>
        Friend Sub SetToolbarLocation(ByVal locLeft As Integer, ByVal locWidth As Integer, ByVal locTop As Integer, ByVal locHeight As Integer)
            ' The parameters are ordered left, width, top, height, not left, top, width, height. A
            ' call that swaps width and top still compiles, because all four are Integer.
            mvarLeft = locLeft
            mvarWidth = locWidth
            mvarTop = locTop
            mvarHeight = locHeight
        End Sub
    End Class

    ''' <summary>
    ''' Title settings. Only Position is range-checked, and the label starts as an empty string
    ''' rather than Nothing.
    ''' </summary>
    Public Class C_Title
        'namespace variables
        Private mvarLabel As String = ""
        ''' <summary>
        ''' This matches the DefaultValue poTop on Position, so the designer does not serialize an
        ''' untouched title position.
        ''' </summary>
        Private mvarPosition As XYChartNETCtl.PositionOptions = XYChartNETCtl.PositionOptions.poTop
        ''' <summary>
        ''' The font stays Nothing until one is assigned. The DefaultValue attribute only tells the
        ''' designer which value counts as default and does not set the field.
        ''' </summary>
        Private mvarFont As System.Drawing.Font
        Private mvarColor As System.Drawing.Color = System.Drawing.Color.Black
        ''' <summary>
        ''' Each title creates its own C_Gradient along with the title, so the Gradient getter never
        ''' returns Nothing.
        ''' </summary>
        Private mvarGradient As New C_Gradient

        ''' <summary>
        ''' The label is stored without a check. That includes Nothing, which would replace the
        ''' empty string the field starts with.
        ''' </summary>
        <System.ComponentModel.Description("Determines the title to display on the chart."), System.ComponentModel.NotifyParentProperty(True), System.ComponentModel.DefaultValue("")> Public Property Label() As String
            Get
                Label = mvarLabel
            End Get
            Set(ByVal Value As String)
                mvarLabel = Value
            End Set
        End Property

        ''' <summary>
        ''' The getter returns the field as it is, and the field has no initialiser, so callers must
        ''' allow for Nothing until a font has been assigned.
        ''' </summary>
        <System.ComponentModel.NotifyParentProperty(True), System.ComponentModel.DefaultValue(GetType(System.Drawing.Font), "Arial, 8.25pt"), System.ComponentModel.Description("Determines the font characteristics for the chart's title.")> Public Property Font() As System.Drawing.Font
            Get
                Font = mvarFont
            End Get
            Set(ByVal Value As System.Drawing.Font)
                mvarFont = Value
            End Set
        End Property

        ''' <summary>
        ''' Black matches the field initialiser, so an unchanged title colour is not written by the
        ''' designer.
        ''' </summary>
        <System.ComponentModel.DefaultValue(GetType(System.Drawing.Color), "Black"), System.ComponentModel.Description("Determines the color used to display the chart's title."), System.ComponentModel.NotifyParentProperty(True)> Public Property Color() As System.Drawing.Color
            Get
                Color = mvarColor
            End Get
            Set(ByVal Value As System.Drawing.Color)
                mvarColor = Value
            End Set
        End Property

        <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content), System.ComponentModel.DefaultValue(""), System.ComponentModel.Description("Determines the gradient characteristics for the chart's title.")> Public Property Gradient() As C_Gradient
            Get
                ' Returns the instance created with the field. With Content serialization, the
                ' designer writes this gradient's own properties, such as StartColor and EndColor,
                ' instead of assigning a new object.
                Gradient = mvarGradient
            End Get
            Set(ByVal Value As C_Gradient)

            End Set
        End Property

        <System.ComponentModel.NotifyParentProperty(True), System.ComponentModel.DefaultValue(GetType(XYChartNETCtl.PositionOptions), "poTop"), System.ComponentModel.Description("Determines the position of the Title within the chart.")> Public Property Position() As XYChartNETCtl.PositionOptions
            Get
                Position = mvarPosition
            End Get
            Set(ByVal Value As XYChartNETCtl.PositionOptions)
                ' This uses the same 0 to 3 check as the toolbar's Dock. An invalid position is
                ' logged and the current one is kept.
                If CInt(Value) < 0 Or CInt(Value) > 3 Then
                    m_LogEvent.ErrLogging("C_Title.Position", "Invalid input for Title Position.", EventLogEntryType.Error)
                    Exit Property
                End If
                ' Reached only for positions 0 through 3. Any other value has already been logged
                ' and the setter has exited.
                mvarPosition = Value
            End Set
        End Property
    End Class
#End Region

    Partial Public Class C_Crosshairs
        ''' <summary>
        ''' Settings for the crosshair lines and their coordinate labels. Width is the only value
        ''' that is range-checked; colours and flags are stored as given.
        ''' </summary>
        Private mvarHorizontalVisible As Boolean = True
        ''' <summary>
        ''' Both crosshair lines start visible, and each flag is independent, so either line can be
        ''' hidden on its own.
        ''' </summary>
        Private mvarVerticalVisible As Boolean = True
        Private mvarWidth As XYChartNETCtl.WidthOptions = XYChartNETCtl.WidthOptions.woOnePoint
        ''' <summary>
        ''' The defaults are red lines with a yellow coordinate background. They match the
        ''' DefaultValue attributes on Color and CoordsBackcolor, so unchanged colours are not
        ''' serialized.
        ''' </summary>
        Private mvarColor As System.Drawing.Color = Drawing.Color.Red
        Private mvarCoordsVisible As Boolean = True
        Private mvarCoordsBackcolor As System.Drawing.Color = Drawing.Color.Yellow
        Private mvarYCoordInLegend As Boolean = False

        <System.ComponentModel.Description("Determines whether or not the horizontal crosshair is displayed."), System.ComponentModel.DefaultValue(True), System.ComponentModel.NotifyParentProperty(True)> Public Property HorizontalVisible() As Boolean
            Get
                HorizontalVisible = mvarHorizontalVisible
            End Get
            Set(ByVal Value As Boolean)
                mvarHorizontalVisible = Value
            End Set
        End Property

        <System.ComponentModel.NotifyParentProperty(True), System.ComponentModel.Description("Determines whether or not the vertical crosshair is displayed."), System.ComponentModel.DefaultValue(True)> Public Property VerticalVisible() As Boolean
            Get
                VerticalVisible = mvarVerticalVisible
            End Get
            Set(ByVal Value As Boolean)
                mvarVerticalVisible = Value
            End Set
        End Property

        ''' <summary>
        ''' The designer converts "woOnePoint" to the enum value and compares against it to decide
        ''' whether the width needs to be serialized.
        ''' </summary>
        <System.ComponentModel.NotifyParentProperty(True), System.ComponentModel.Description("Determines the crosshairs width."), System.ComponentModel.DefaultValue(GetType(XYChartNETCtl.WidthOptions), "woOnePoint")> Public Property Width() As XYChartNETCtl.WidthOptions
            Get
                Width = mvarWidth
            End Get
            Set(ByVal Value As XYChartNETCtl.WidthOptions)
                ' The accepted range starts at 1, not 0. A zero width is rejected and logged like
                ' any other out-of-range value, and the current width is kept.
                If CInt(Value) < 1 Or CInt(Value) > 5 Then
                    ' The log entry names C_Crosshairs.Width, and the setter exits before the
                    ' value is stored.
                    m_LogEvent.ErrLogging("C_Crosshairs.Width", "Invalid input for Crosshairs Width.", EventLogEntryType.Error)
                    Exit Property
                End If
                ' Reached only for 1 through 5. For example, 5 is stored, while 0 or 6 leaves the
                ' previous width in place.
                mvarWidth = Value
            End Set
        End Property

        <System.ComponentModel.DefaultValue(GetType(System.Drawing.Color), "Red"), System.ComponentModel.NotifyParentProperty(True), System.ComponentModel.Description("Determines the crosshairs color.")> Public Property Color() As System.Drawing.Color
            Get
                Color = mvarColor
            End Get
            Set(ByVal Value As System.Drawing.Color)
                mvarColor = Value
            End Set
        End Property

        ''' <summary>
        ''' The coordinate labels can be hidden while the lines stay visible. CoordsBackcolor is
        ''' still stored while the labels are off.
        ''' </summary>
        <System.ComponentModel.Description("Determines whether or not the crosshairs coordinates are displayed along the axis."), System.ComponentModel.DefaultValue(True), System.ComponentModel.NotifyParentProperty(True)> Public Property CoordsVisible() As Boolean
            Get
                CoordsVisible = mvarCoordsVisible
            End Get
            Set(ByVal Value As Boolean)
                mvarCoordsVisible = Value
            End Set
        End Property

        <System.ComponentModel.DefaultValue(GetType(System.Drawing.Color), "Yellow"), System.ComponentModel.Description("Determines the background color for the crosshairs coordinates."), System.ComponentModel.NotifyParentProperty(True)> Public Property CoordsBackcolor() As System.Drawing.Color
            Get
                CoordsBackcolor = mvarCoordsBackcolor
            End Get
            Set(ByVal Value As System.Drawing.Color)
                mvarCoordsBackcolor = Value
            End Set
        End Property
    End Class

End Class
