' Holds the chart control's nested option classes (logging, trend, line, gradient) and its
' vertical-scrollbar handling. C_LogEvent sends error text to the Windows event log when Enable is
' True and to a message box when DisplayErrorMsg is True; the other option classes check each
' value they are given and report bad input through m_LogEvent.ErrLogging instead of throwing.
' AddVScrollControlArray creates one VScrollBar per Y stack, and each bar's ValueChanged reaches
' VScrollArrayClick, which finds the bar's index and calls VScrollChange. VScrollChange moves the
' Y windows inside AbsMinY/AbsMaxY, freezes every scale while it regenerates and redraws, then
' unfreezes them and raises YScroll. Error paths share gstrErrLastAction and gbPrevErrEncountered;
' once that flag is set, later errors are still logged but no longer shown in a box.
Option Strict Off
Option Explicit On 

Imports Microsoft.Win32
Imports System.ComponentModel

Partial Public Class XYChartNETCtl
    Inherits System.Windows.Forms.UserControl



#Region " LogEvent Properties"

#Region " LogEvent"

    ''' <summary>
    ''' Keeps the logging switches and the form and instance names; the other nested classes reach
    ''' it through m_LogEvent.
    ''' </summary>
    Public Class C_LogEvent

        <Description("Clears XYChartNet log from the Event Viewer.")> _
        Public Sub Clear()
            ' The source and the log were created with the same name in CreateEventSource, so
            ' deleting the log under the source name removes both.
            If EventLog.SourceExists(sEventSource) Then
                EventLog.Delete(sEventSource)
            End If
        End Sub

#Region " Variables"

        ''' <summary>
        ''' Only read by Formatted, where it fills the bracketed prefix of each written entry.
        ''' </summary>
        Private mvarCTRLInstName As String    'local copy
        Private mvarFormName As String    'local copy
        ''' <summary>
        ''' False by default, so WriteLog writes nothing until this is set. ErrHandling also uses it
        ''' to choose which hint to add to its message box.
        ''' </summary>
        Private mvarEnable As Boolean = False
        ''' <summary>
        ''' Checked on its own, separately from Enable, so message boxes can appear even when
        ''' nothing is written to the event log.
        ''' </summary>
        Private mvarDispErrMsg As Boolean = True

#End Region

#Region " LogEvent Properties"

        <DefaultValue(""), _
            NotifyParentProperty(True), _
            Description("Name of the application form containing the XYChartNet control.")> _
        Public Property FormName() As String
            Get
                Return mvarFormName
            End Get
            Set(ByVal Value As String)
                mvarFormName = Value
            End Set
        End Property

        <DefaultValue(""), _
            NotifyParentProperty(True), _
            Description("Name of the XYChartNet control instance.")> _
        Public Property CTRLInstName() As String
            Get
                Return mvarCTRLInstName
            End Get
            Set(ByVal Value As String)
                mvarCTRLInstName = Value
            End Set
        End Property

        <DefaultValue(False), _
            NotifyParentProperty(True), _
            Description("Determines whether or not event logs are logged to the Windows Event Viewer.")> _
        Public Property Enable() As Boolean
            Get
                Return mvarEnable
            End Get
            Set(ByVal Value As Boolean)
                mvarEnable = Value
            End Set
        End Property

        <DefaultValue(True), _
            NotifyParentProperty(True), _
            Description("Determines whether or not error messages are displayed to the screen.")> _
        Public Property DisplayErrorMsg() As Boolean
            Get
                Return mvarDispErrMsg
            End Get
            Set(ByVal Value As Boolean)
                mvarDispErrMsg = Value
            End Set
        End Property

#End Region

#Region " LogEvent Internal Routines"

        ''' <summary>
        ''' Used for invalid property input, not exceptions. It ignores gbPrevErrEncountered, so
        ''' with DisplayErrorMsg on every call shows a box. For example, ("C_Trend.AddData", "x")
        ''' writes "(C_Trend.AddData) x" to the log and shows "C_Trend.AddData - x".
        ''' </summary>
        Friend Sub ErrLogging(ByVal strErrComp As String, ByVal strMsg As String, _
                          ByVal type As EventLogEntryType)
            Dim msg As String = "(" & strErrComp & ") " & strMsg
            WriteLog(msg, type)
            If mvarDispErrMsg Then
                msg = strErrComp & " - " & strMsg
                MsgBox(msg)
            End If
        End Sub

        ''' <summary>
        ''' Called from Catch blocks with the step that was running. The entry is always passed to
        ''' WriteLog, but the box appears only while bPrevError is False; each caller sets
        ''' gbPrevErrEncountered right after this call, so later exceptions are logged without a
        ''' box.
        ''' </summary>
        Friend Sub ErrHandling(ByVal strErrComp As String, ByVal strMsg As String, _
                        ByVal strErrLastAction As String, ByVal bPrevError As Boolean)
            Dim msg As String = "(" & strErrComp & " - " & strErrLastAction & ") " & strMsg
            WriteLog(msg, EventLogEntryType.Error)
            If mvarDispErrMsg AndAlso bPrevError = False Then
                msg = "The following exception occurred: " & vbCrLf & _
                      "          " & strErrComp & " - " & strErrLastAction & vbCrLf & _
                      "          " & strMsg
                ' The added hint reflects whether this error has also gone to the event log.
                If mvarEnable Then
                    MsgBox(msg & vbCrLf & vbCrLf & "Refer to the Windows Event Viewer, XYChartNET Log for all error messages.")
                Else
                    MsgBox(msg & vbCrLf & vbCrLf & "The Error Logging feature is not enabled. To capture all error messages, enable this feature by setting LogEvent.Enable = True.")
                End If
            End If
        End Sub

#Region " LogEvent Private Routines"

        ''' <summary>
        ''' Serves as both the source name and the log name; Clear depends on the two being equal.
        ''' </summary>
        Private Const sEventSource As String = "XYChartNET"

        Private Sub CreateEventSource()
            ' An existing source returns here, so the registry values below are written only on
            ' the call that creates it.
            If EventLog.SourceExists(sEventSource) Then Exit Sub
            EventLog.CreateEventSource(sEventSource, sEventSource)
            ' On Windows CreateEventSource has made this key; Mono's event log makes none, so it
            ' is created here when missing (in Mono's own registry store).
            Dim Key As RegistryKey = _
                Registry.LocalMachine.CreateSubKey(LOGEVENT_REGKEY)
            ' ErrLogging calls WriteLog again from here; the source created above already exists
            ' by then, so the nested CreateEventSource call returns at its first check instead of
            ' looping.
            If Key Is Nothing Then
                ErrLogging("CreateEventSource", "Unable to open Registry key", EventLogEntryType.Error)
            Else
                ' Writes 524288 (512 × 1024) to LOGEVENT_MAXSIZE_VALUE and 0 to
                ' LOGEVENT_RETENTION_VALUE, then closes the key.
                Key.SetValue(LOGEVENT_MAXSIZE_VALUE, 512 * 1024)
                Key.SetValue(LOGEVENT_RETENTION_VALUE, 0)
                Key.Close()
            End If
        End Sub

        ''' <summary>
        ''' Builds "[FormName.CTRLInstName] Message", for example "[Form1.Chart1] (VScrollChange -
        ''' Update min/max) text". While both names are unset, String.Format renders Nothing as
        ''' empty, giving "[.] text".
        ''' </summary>
        Private Function Formatted(ByVal Message As String) As String
            Return String.Format("[{0}.{1}] {2}", _
              mvarFormName, mvarCTRLInstName, Message)
        End Function

        Private Sub WriteLog(ByVal Message As String, ByVal type As EventLogEntryType)
            ' With Enable False nothing at all touches the event log, not even the source
            ' creation.
            If mvarEnable Then
                ' The callers run inside Catch blocks: a log that cannot be written (no rights
                ' to create the source or its key) must not throw from there. The message still
                ' reaches the screen through the caller when DisplayErrorMsg is set.
                Try
                    CreateEventSource()
                    EventLog.WriteEntry(sEventSource, Formatted(Message), type)
                Catch ex As Exception
                End Try
            End If
        End Sub

#End Region

#End Region

    End Class

#End Region

#End Region


#Region " Trend Properties"

    ''' <summary>
    ''' Stores no chart data itself: AddData and AddDataSingleProfile only raise events, and the
    ''' control that handles them owns the data.
    ''' </summary>
    Public Class C_Trend

        <Description("Appends NumSamples from vDataToAddArray to the internal chart data array.")> _
        Public Sub AddData(ByVal NumSamples As Integer, ByVal DataToAddArray As Object, _
                            Optional ByVal appendOpt As AppendOpts = AppendOpts.aoAppendToEnd)
            ' While the trend is disabled the data is dropped and an error is reported; no event
            ' is raised.
            If mvarEnabled Then
                RaiseEvent TrendDataAdded(NumSamples, DataToAddArray, appendOpt)
            Else
                m_LogEvent.ErrLogging("C_Trend.AddData", _
                    "Trend.Enable must first be set to TRUE.  Trend.AddData values not set.", _
                    System.Diagnostics.EventLogEntryType.Error)
            End If
        End Sub

        <Description("Appends NumSamples from vDataToAddArray to the internal chart data array for the specified profile index (idxProfile).")> _
        Public Sub AddDataSingleProfile(ByVal idxProfile As Integer, ByVal NumSamples As Integer, _
                            ByVal DataToAddArray As Object, Optional ByVal appendOpt As AppendOpts = AppendOpts.aoAppendToEnd)
            ' Same gate as AddData; idxProfile is passed through unchecked to the event handler.
            If mvarEnabled Then
                RaiseEvent TrendDataAddedSingleProfile(idxProfile, NumSamples, DataToAddArray, _
                        appendOpt)
            Else
                m_LogEvent.ErrLogging("C_Trend.AddDataSingleProfile", _
                    "Trend.Enable must first be set to TRUE.  Trend.AddDataSingleProfile values not set.", _
                    System.Diagnostics.EventLogEntryType.Error)
            End If
        End Sub

#Region " Variables"

        ''' <summary>
        ''' Starts at 1.0 and can only be changed through the DisplayLength setter, which accepts
        ''' strictly positive values.
        ''' </summary>
        Private mvarDisplayLength As Double = 1.0
        Private mvarEnabled As Boolean = False
        Private mvarStart As TrendStartOptions = TrendStartOptions.tsoRight

#End Region

        <Description("Determines whether the Trending feature is ON or OFF."),
         DesignerSerializationVisibility(DesignerSerializationVisibility.Content),
         DefaultValue(False),
         NotifyParentProperty(True)>
        Public Property Enable() As Boolean
            Get
                Return mvarEnabled
            End Get
            Set(ByVal Value As Boolean)
                ' Sets the flag only and raises nothing. DisplayLength, AddData and
                ' AddDataSingleProfile refuse work until it is True, so it has to be set before
                ' them.
                mvarEnabled = Value
            End Set
        End Property

        <DefaultValue(GetType(Double), "1"),
         NotifyParentProperty(True),
         Description("Determines the length of the trending window.")>
        Public Property DisplayLength() As Double
            Get
                Return mvarDisplayLength
            End Get
            Set(ByVal Value As Double)
                ' A value is accepted only when the trend is enabled and the value is above zero.
                ' Setting 0 or -5 logs an error and keeps the old length, and TrendDispLength is
                ' raised only after an accepted change.
                If mvarEnabled Then
                    If Value > 0 Then
                        mvarDisplayLength = Value
                        RaiseEvent TrendDispLength()
                    Else
                        m_LogEvent.ErrLogging("C_Trend.DisplayLength", _
                            "Trend.DisplayLength must be greater than zero.", _
                            System.Diagnostics.EventLogEntryType.Error)
                    End If
                Else
                    m_LogEvent.ErrLogging("C_Trend.DisplayLength", _
                            "Trend.Enable must first be set to TRUE.  Trend.DisplayLength value not set.", _
                            System.Diagnostics.EventLogEntryType.Error)
                End If
            End Set
        End Property

        <DefaultValue(GetType(TrendStartOptions), "tsoRight"),
         Description("Determines the starting position for the trend."),
         NotifyParentProperty(True)>
        Public Property StartPosition() As TrendStartOptions
            Get
                Return mvarStart
            End Get
            Set(ByVal Value As TrendStartOptions)
                ' Only 0 and 1 are accepted. Anything else is reported and the previous position
                ' stays; unlike DisplayLength, this setter works while the trend is disabled and
                ' raises no event.
                If Value < 0 Or Value > 1 Then
                    m_LogEvent.ErrLogging("C_Trend.StartPosition", _
                        "Invalid input for Trend StartPosition.", _
                        EventLogEntryType.Error)
                Else
                    mvarStart = Value
                End If
            End Set
        End Property

        ''' <summary>
        ''' Raised by AddData with its arguments unchanged, so the handler has to check NumSamples
        ''' against DataToAddArray.
        ''' </summary>
        Public Event TrendDataAdded(ByVal NumSamples As Integer, ByVal DataToAddArray As Object, _
                                    ByVal appendOpt As AppendOpts)
        Public Event TrendDataAddedSingleProfile(ByVal idxProfile As Integer, ByVal NumSamples As Integer, _
                                    ByVal DataToAddArray As Object, ByVal appendOpt As AppendOpts)
        ''' <summary>
        ''' Carries no value; handlers read DisplayLength, which is already updated when this is
        ''' raised.
        ''' </summary>
        Public Event TrendDispLength()

    End Class

#End Region


#Region " Line Object Properties"

''' <summary>
''' Stores line settings only. Each enum setter range-checks its value and reports rejects through
''' m_LogEvent instead of throwing.
''' </summary>
Public Class C_Line

#Region " Line Properties"

#Region " Variables"

        Dim mvarColor As Color = Color.Black
        Dim mvarLineOption As LineOptions = LineOptions.loCustom
        Dim mvarLineWidth As WidthOptions = WidthOptions.woOnePoint
        Dim mvarLineStyle As StyleOptions = StyleOptions.soSolid

#End Region

        <DefaultValue(GetType(StyleOptions), "soSolid"),
         Description("Determines the style the line will be displayed with."),
         NotifyParentProperty(True)>
        Public Property LineStyle() As StyleOptions
            Get
                Return mvarLineStyle
            End Get
            Set(ByVal Value As StyleOptions)
                ' Accepts 1 through 5; an out-of-range value is reported and the previous style is
                ' kept.
                If Value < 1 Or Value > 5 Then
                    m_LogEvent.ErrLogging("C_Line.LineStyle", _
                        "Invalid input for LineStyle.", _
                        EventLogEntryType.Error)
                Else
                    mvarLineStyle = Value
                End If
            End Set
        End Property

        <DefaultValue(GetType(WidthOptions), "woOnePoint"),
         Description("Determines the width the line will be displayed with."),
         NotifyParentProperty(True)>
        Public Property LineWidth() As WidthOptions
            Get
                Return mvarLineWidth
            End Get
            Set(ByVal Value As WidthOptions)
                ' Same 1-to-5 check as LineStyle; rejected widths leave the old width.
                If Value < 1 Or Value > 5 Then
                    m_LogEvent.ErrLogging("C_Line.LineWidth", _
                        "Invalid input for LineWidth.", _
                        EventLogEntryType.Error)
                Else
                    mvarLineWidth = Value
                End If
            End Set
        End Property

        <DefaultValue(GetType(LineOptions), "loCustom"),
         Description("Determines whether or not a line is to be displayed."),
         NotifyParentProperty(True)>
        Public Property LineOption() As LineOptions
            Get
                Return mvarLineOption
            End Get
            Set(ByVal Value As LineOptions)
                ' Accepts only 0 or 1, a different range from LineStyle and LineWidth.
                If Value < 0 Or Value > 1 Then
                    m_LogEvent.ErrLogging("C_Line.LineOption", _
                        "Invalid input for LineOption.", _
                        EventLogEntryType.Error)
                Else
                    mvarLineOption = Value
                End If
            End Set
        End Property

        <DefaultValue(GetType(Color), "Black"),
         Description("Determines the color the line will be displayed in."),
         NotifyParentProperty(True)>
        Public Property LineColor() As Color
            Get
                Return mvarColor
            End Get
            Set(ByVal Value As Color)
                ' No check: any Color, including Color.Empty, is stored as given.
                mvarColor = Value
            End Set
        End Property

#End Region

    End Class

#End Region

#Region " Gradient Object Properties"

    Partial Public Class C_Gradient


#Region " Variables"

        Private mvarGradientOption As GradientOptions = GradientOptions.goNone
        Private mvarStartColor As Color = Color.Black
        Private mvarEndColor As Color = Color.White
        Private mvarOrientation As OrientationOptions = OrientationOptions.ooHorizontal

#End Region

        <DefaultValue(GetType(GradientOptions), "goNone"),
         NotifyParentProperty(True),
         Description("Determines whether or not gradients will be drawn.")>
        Public Property GradientOption() As GradientOptions
            Get
                Return mvarGradientOption
            End Get
            Set(ByVal Value As GradientOptions)
                ' Accepts only 0 or 1; other values are reported and the current option stays.
                If Value < 0 Or Value > 1 Then
                    m_LogEvent.ErrLogging("C_Gradient.GradientOption", _
                        "Invalid input for GradientOption.", _
                        EventLogEntryType.Error)
                Else
                    mvarGradientOption = Value
                End If
            End Set
        End Property

    End Class

#End Region

#Region " Scrolling Plot Routines"

    ''' <summary>
    ''' Index is the scrollbar's position in VScrollArray, which is a stack index when stacking is
    ''' on and a scale index otherwise. It recomputes MinY/MaxY for the affected scales and writes
    ''' every scale back.
    ''' </summary>
    Private Sub VScrollChange(ByVal Index As Integer)

        Try
            ' While bManualSetScrollValue is True the whole recomputation is skipped, so changes
            ' to a bar's Value in that state have no effect on the scales.
            If bManualSetScrollValue = False Then

                gstrErrLastAction = ""
                Dim n As Integer, i As Integer
                Dim StackModIndex As Integer
                Dim scaleRange As Double, delMinMax As Double
                Dim EndScale As Integer, StartScale As Integer
                Dim idxVScrollCurrentValue As Double
                Dim LogAbsScaleRange As Double
                ' n is the last scale index; every scale from 0 to n is copied in and written
                ' back, so scales outside the affected range keep their current limits.
                n = m_NumYScales - 1

                gstrErrLastAction = "Get current min/max"
                ' Starts each scale from its current results; the branches below overwrite only
                ' the scales in the range being scrolled.
                For i = 0 To n
                    MinY(i) = typYScale(i).Results.dAbsMin
                    MaxY(i) = typYScale(i).Results.dAbsMax
                    MinLogY(i) = typYScale(i).Results.dLogAbsMin
                    MaxLogY(i) = typYScale(i).Results.dLogAbsMax
                Next i

                'If stacking is on
                If m_YStacking Then
                    StartScale = ArrYStackYScaleStart(Index)
                    EndScale = StartScale + m_YStack(Index).NumYScales - 1
                    StackModIndex = StartScale
                Else
                    StartScale = Index
                    EndScale = n
                    StackModIndex = Index
                End If

                gstrErrLastAction = "Set min and max Y"
                ' Value 0 is the top of the bar. Each scale keeps its span but is pinned to
                ' AbsMax, or to AbsMin when inverted; for example a linear 20–60 scale with AbsMax
                ' 100 becomes 60–100.
                If VScrollArray(Index).Value = 0 Then
                    For i = StartScale To EndScale
                        gstrErrLastAction = "(At max) Set min and max Y for scale index " & i
                        If YLogScale(i) Then
                            ' For log scales the span is kept in Log10 units and converted back
                            ' with cLOGBASE, so the window keeps the same number of log units as
                            ' before.
                            scaleRange = MaxLogY(i) - MinLogY(i)
                            If YInvertScale(i) Then
                                MinY(i) = AbsMinY(i)
                                MaxY(i) = cLOGBASE ^ (System.Math.Log10(MinY(i)) + scaleRange)
                            Else
                                MaxY(i) = AbsMaxY(i)
                                MinY(i) = cLOGBASE ^ (System.Math.Log10(MaxY(i)) - scaleRange)
                            End If
                        Else
                            scaleRange = MaxY(i) - MinY(i)
                            If YInvertScale(i) = True Then
                                MinY(i) = AbsMinY(i)
                                MaxY(i) = MinY(i) + scaleRange
                            Else
                                MaxY(i) = AbsMaxY(i)
                                MinY(i) = MaxY(i) - scaleRange
                            End If
                        End If
                    Next
                    'At min
                ElseIf VScrollArray(Index).Value >= VScrollArray(Index).Maximum - VScrollArray(Index).LargeChange + 1 Then
                    ' At the bottom, Maximum - LargeChange + 1 (the most a drag reaches), the
                    ' pinning is reversed: scales go to their lower bound, or to their upper bound
                    ' when inverted.
                    For i = StartScale To EndScale
                        gstrErrLastAction = "(At min) Set min and max Y for scale index " & i
                        If YLogScale(i) Then
                            'log scaling
                            scaleRange = MaxLogY(i) - MinLogY(i)
                            If YInvertScale(i) = True Then
                                MaxY(i) = AbsMaxY(i)
                                MinY(i) = cLOGBASE ^ (System.Math.Log10(MaxY(i)) - scaleRange)
                            Else
                                MinY(i) = AbsMinY(i)
                                MaxY(i) = cLOGBASE ^ (System.Math.Log10(MinY(i)) + scaleRange)
                            End If
                        Else
                            scaleRange = MaxY(i) - MinY(i)
                            If YInvertScale(i) = True Then
                                MaxY(i) = AbsMaxY(i)
                                MinY(i) = MaxY(i) - scaleRange
                            Else
                                ' Bottom of the bar with a non-inverted linear scale: for example
                                ' AbsMin 0 and span 40 give 0–40.
                                MinY(i) = AbsMinY(i)
                                MaxY(i) = MinY(i) + scaleRange
                            End If
                        End If
                    Next

                Else
                    ' In the middle of the bar only one scale is driven directly by the bar, the
                    ' first of the stack or scale Index. Its position is Value / cSCROLLBARFACTOR
                    ' taken as a fraction of its whole absolute range.
                    gstrErrLastAction = "Set min and max Y for scale index " & StackModIndex
                    If YLogScale(StackModIndex) Then
                        ' Full absolute range in log units, used both to place the window and to
                        ' turn the clamped result back into a fraction.
                        LogAbsScaleRange = System.Math.Log10(AbsMaxY(StackModIndex)) - System.Math.Log10(AbsMinY(StackModIndex))
                        scaleRange = MaxLogY(StackModIndex) - MinLogY(StackModIndex)
                        If YInvertScale(StackModIndex) = True Then
                            MinY(StackModIndex) = cLOGBASE ^ (((VScrollArray(Index).Value / cSCROLLBARFACTOR) * _
                                                LogAbsScaleRange) + System.Math.Log10(AbsMinY(StackModIndex)))
                            MaxY(StackModIndex) = cLOGBASE ^ (System.Math.Log10(MinY(StackModIndex)) + scaleRange)
                        Else
                            MaxY(StackModIndex) = cLOGBASE ^ (System.Math.Log10(AbsMaxY(StackModIndex)) - _
                                         ((VScrollArray(Index).Value / cSCROLLBARFACTOR) * _
                                         LogAbsScaleRange))
                            MinY(StackModIndex) = cLOGBASE ^ (System.Math.Log10(MaxY(StackModIndex)) - scaleRange)
                        End If

                        ' The clamp keeps the window inside the absolute limits and keeps its log
                        ' span, moving the opposite edge along with it.
                        If MaxY(StackModIndex) > AbsMaxY(StackModIndex) Then
                            MaxY(StackModIndex) = AbsMaxY(StackModIndex)
                            MinY(StackModIndex) = cLOGBASE ^ (System.Math.Log10(MaxY(StackModIndex)) - scaleRange)
                        ElseIf MinY(StackModIndex) < AbsMinY(StackModIndex) Then
                            MinY(StackModIndex) = AbsMinY(StackModIndex)
                            MaxY(StackModIndex) = cLOGBASE ^ (System.Math.Log10(MinY(StackModIndex)) + scaleRange)
                        End If

                        ' The fraction is taken again from the clamped limits, so the other scales
                        ' follow where this scale actually ended up, not the raw bar value.
                        If YInvertScale(StackModIndex) Then
                            idxVScrollCurrentValue = (System.Math.Log10(MinY(StackModIndex)) - _
                                                System.Math.Log10(AbsMinY(StackModIndex))) / _
                                                LogAbsScaleRange
                        Else
                            idxVScrollCurrentValue = (System.Math.Log10(AbsMaxY(StackModIndex)) - _
                                        System.Math.Log10(MaxY(StackModIndex))) / _
                                        LogAbsScaleRange
                        End If
                    Else
                        ' In this linear branch scaleRange is the absolute range and delMinMax is
                        ' the visible span. For example, with Abs 0–100, span 20, not inverted,
                        ' and a bar fraction of 0.25: Max = 75 and Min = 55.
                        scaleRange = AbsMaxY(StackModIndex) - AbsMinY(StackModIndex)
                        delMinMax = MaxY(StackModIndex) - MinY(StackModIndex)
                        If YInvertScale(StackModIndex) Then
                            MinY(StackModIndex) = ((VScrollArray(Index).Value / cSCROLLBARFACTOR) * _
                            scaleRange) + AbsMinY(StackModIndex)
                            MaxY(StackModIndex) = MinY(StackModIndex) + delMinMax
                        Else
                            MaxY(StackModIndex) = AbsMaxY(StackModIndex) - _
                            ((VScrollArray(Index).Value / cSCROLLBARFACTOR) * scaleRange)
                            MinY(StackModIndex) = MaxY(StackModIndex) - delMinMax
                        End If

                        ' For example, a fraction of 0.9 gives Max 10 and Min -10; the clamp sets
                        ' Min 0 and Max 20, and the recomputed fraction becomes (100-20)/100 =
                        ' 0.8.
                        If MaxY(StackModIndex) > AbsMaxY(StackModIndex) Then
                            MaxY(StackModIndex) = AbsMaxY(StackModIndex)
                            MinY(StackModIndex) = MaxY(StackModIndex) - delMinMax
                        ElseIf MinY(StackModIndex) < AbsMinY(StackModIndex) Then
                            MinY(StackModIndex) = AbsMinY(StackModIndex)
                            MaxY(StackModIndex) = MinY(StackModIndex) + delMinMax
                        End If

                        If YInvertScale(StackModIndex) Then
                            idxVScrollCurrentValue = (MinY(StackModIndex) - AbsMinY(StackModIndex)) / _
                            scaleRange
                        Else
                            idxVScrollCurrentValue = (AbsMaxY(StackModIndex) - MaxY(StackModIndex)) / _
                            scaleRange
                        End If
                    End If

                    'set min/max for the rest of the scales in the group
                    For i = StartScale + 1 To EndScale
                        gstrErrLastAction = "Set min and max Y for scale index " & i
                        ' A scale whose absolute limits are both exactly 0.1 is skipped and keeps
                        ' the limits copied at the start.
                        If AbsMaxY(i) = AbsMinY(i) And AbsMinY(i) = 0.1 Then GoTo nextScale
                        If YLogScale(i) Then
                            'log scaling
                            scaleRange = MaxLogY(i) - MinLogY(i)
                            If YInvertScale(i) = True Then
                                ' MinY(i) holds a log value here for one step; the next line
                                ' raises cLOGBASE to it.
                                MinY(i) = idxVScrollCurrentValue * (System.Math.Log10(AbsMaxY(i)) - _
                                System.Math.Log10(AbsMinY(i))) + System.Math.Log10(AbsMinY(i))
                                MinY(i) = cLOGBASE ^ MinY(i)
                                MaxY(i) = cLOGBASE ^ (System.Math.Log10(MinY(i)) + scaleRange)
                            Else
                                MaxY(i) = cLOGBASE ^ (System.Math.Log10(AbsMaxY(i)) - _
                                idxVScrollCurrentValue * (System.Math.Log10(AbsMaxY(i)) - _
                                System.Math.Log10(AbsMinY(i))))
                                MinY(i) = cLOGBASE ^ (System.Math.Log10(MaxY(i)) - scaleRange)

                            End If
                            If MaxY(i) > AbsMaxY(i) Then
                                MaxY(i) = AbsMaxY(i)
                                MinY(i) = cLOGBASE ^ (System.Math.Log10(MaxY(i)) - scaleRange)
                            ElseIf MinY(i) < AbsMinY(i) Then
                                MinY(i) = AbsMinY(i)
                                MaxY(i) = cLOGBASE ^ (System.Math.Log10(MinY(i)) + scaleRange)
                            End If
                        Else
                            'linear scaling
                            scaleRange = MaxY(i) - MinY(i)
                            If YInvertScale(i) Then
                                MinY(i) = (idxVScrollCurrentValue * (AbsMaxY(i) - AbsMinY(i))) + AbsMinY(i)
                                MaxY(i) = MinY(i) + scaleRange
                            Else
                                MaxY(i) = AbsMaxY(i) - idxVScrollCurrentValue * (AbsMaxY(i) - AbsMinY(i))
                                MinY(i) = MaxY(i) - scaleRange
                            End If

                            If MaxY(i) > AbsMaxY(i) Then
                                MaxY(i) = AbsMaxY(i)
                                MinY(i) = MaxY(i) - scaleRange
                            ElseIf MinY(i) < AbsMinY(i) Then
                                MinY(i) = AbsMinY(i)
                                MaxY(i) = MinY(i) + scaleRange
                            End If
                        End If
nextScale:
                    Next
                End If
                gstrErrLastAction = "Update min/max"
                ' Every scale is written back, not only the scrolled ones. bFreezeScale stays True
                ' through GenerateYScale and the redraw and is cleared only afterwards.
                For i = 0 To n
                    typYScale(i).Properties.dMin = MinY(i)
                    typYScale(i).Properties.dMax = MaxY(i)
                    typYScale(i).Properties.bFreezeScale = True
                    GenerateYScale(i)
                Next i

                ' Only marks the plot as scrolled while crosshairs are selected; the flag is not
                ' cleared here.
                If CrosshairsSelect Then bPlotScrolled = True

                RedrawGridsNPlot(RedrawGridNPlotOptions.optVScroll)

                For i = 0 To n
                    typYScale(i).Properties.bFreezeScale = False
                Next

                ' Raised only after the redraw and the unfreeze, with the bar index, which is a
                ' stack index when stacking is on.
                RaiseEvent YScroll(Index)
            End If

        Catch ex As Exception
            ' gstrErrLastAction names the step that failed, such as the scale index being worked
            ' on.
            m_LogEvent.ErrHandling("VScrollChange", ex.Message, gstrErrLastAction, gbPrevErrEncountered)
            If gbPrevErrEncountered = False Then gbPrevErrEncountered = True
        End Try

    End Sub

    ''' <summary>
    ''' Only adds bars and never removes any: with 2 existing bars and m_NumYStacks = 4 the loop
    ''' runs for i = 3 to 4 and creates two, so a bar's list position matches its stack index.
    ''' </summary>
    Private Sub AddVScrollControlArray()

        Try
            ' Layout is suspended while several bars are added and resumed once after the loop.
            SuspendLayout()
            Dim n As Integer, i As Integer
            Dim VScroll As VScrollBar

            n = VScrollArray.Count

            For i = n + 1 To m_NumYStacks
                gstrErrLastAction = "Create scrollbar"
                VScroll = New VScrollBar
                VScroll.CausesValidation = False
                gstrErrLastAction = "Add scrollbar"

                ' From another thread, Controls.Add is queued with BeginInvoke and runs later on
                ' the UI thread. The bar is still added to VScrollArray and gets its handlers
                ' right away, possibly before it is in Controls.
                If InvokeRequired Then
                    ' Alternative non-anonymous delegate declaration 
                    Dim myControlsAdd As Controls_Add_Scrollbar_Delegate = New Controls_Add_Scrollbar_Delegate(AddressOf Controls.Add)

                    ' Create arguments for Method
                    Dim args(0) As Object
                    args(0) = VScroll

                    ' Invoke Controls.Add(VScroll)
                    BeginInvoke(myControlsAdd, args)
                Else
                    Controls.Add(VScroll)
                End If

                gstrErrLastAction = "Add scrollbar 2"
                ' VScrollArray order is what VScrollArrayClick's IndexOf relies on to turn a
                ' sender into an Index.
                VScrollArray.Add(VScroll)

                gstrErrLastAction = "Add Handler"
                ' ValueChanged also fires when code assigns Value, so such assignments reach
                ' VScrollChange unless bManualSetScrollValue is True.
                AddHandler VScroll.ValueChanged, AddressOf VScrollArrayClick
                AddHandler VScroll.MouseEnter, AddressOf VScrollArrayMouseEnter

            Next
            ResumeLayout()

        Catch ex As Exception
            m_LogEvent.ErrHandling("AddVScrollControlArray", ex.Message, gstrErrLastAction, gbPrevErrEncountered)
            If gbPrevErrEncountered = False Then gbPrevErrEncountered = True
        End Try
    End Sub

    Private Sub VScrollArrayClick(ByVal sender As Object, ByVal e As System.EventArgs)

        Try
            Dim indexScrollBar As Integer

            ' The bar's list position becomes the Index passed to VScrollChange.
            indexScrollBar = VScrollArray.IndexOf(sender)
            VScrollChange(indexScrollBar)


        Catch ex As Exception
            m_LogEvent.ErrHandling("VScrollArrayClick", ex.Message, gstrErrLastAction, gbPrevErrEncountered)
            If gbPrevErrEncountered = False Then gbPrevErrEncountered = True
        End Try
    End Sub

    Private Sub VScrollArrayMouseEnter(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Sets the default cursor while the pointer is over a scrollbar.
        Cursor = Cursors.Default
    End Sub
#End Region

#Region " Crosshairs Support Routines"

    ''' <summary>
    ''' Handles the hover timer and stops it first, so each start gives at most one pass.
    ''' </summary>
    Private Sub ToolbarHover(ByVal sender As Object, ByVal e As System.EventArgs)

        ToolbarHoverTimer.Stop()

        ' bInToolbarHover is set and the control repainted only when PrevToolbarButtonIndex equals
        ' ToolbarButtonIndex; otherwise the timer just stops.
        If PrevToolbarButtonIndex = ToolbarButtonIndex Then
            bInToolbarHover = True
            Invalidate()
        End If

    End Sub

#End Region

End Class
