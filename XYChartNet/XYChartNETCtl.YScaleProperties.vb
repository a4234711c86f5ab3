' Fills the Y scale drawing records from the user's Y axis settings and sets default values for
' every X and Y scale record. SetYScaleProperties copies each configured axis's title, fonts,
' colours, format, log and invert choices into typYScale, YLogScale and YInvertScale. It then
' works out how many pixels each scale needs for its tick labels and title. When stacking is on,
' that space is set per stack; otherwise all scales share one maximum. ScalesInit gives all 100 Y
' and 100 X records default ranges, offsets and fonts, and creates the shared gScaleGraphics
' surface; both methods assume at most 100 scales and stacks.
Option Strict Off
Option Explicit On

Imports System
Imports System.Drawing
Imports System.Drawing.Printing
Imports System.Drawing.Text
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports System.ComponentModel

Partial Public Class XYChartNETCtl
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Default pixel offset that ScalesInit writes into the xScaleOffset of every X and Y scale
    ''' record; here it is used only as a pixel count.
    ''' </summary>
    Private Const cLOGBASE As Integer = 10

    Private Sub SetYScaleProperties()
        ''*******1*********2*********3*********4*********5*********6*********7**
        ''Procedure                   SetYscaleProperties
        ''Input Arguments             None
        ''Return values               None
        ''Description:                This method initializes variables used for drawing scales.

        Dim i As Integer, index As Integer, xScaleOffset As Integer
        Dim xMaxScaleOffset As Integer, xMaxLabelOffset As Integer, xLabelSize As Integer
        Dim stackedTickOffset() As Integer
        Dim stackedLabelOffset() As Integer
        ' Per-stack working maxima, indexed by the stack number from ArrYScalesYStack; the 100
        ' slots match the 0 to 99 range used for scales.
        ReDim stackedTickOffset(99)
        ReDim stackedLabelOffset(99)

        Try
            gstrErrLastAction = ""

            Dim NUMYSCALES As Integer, NUMYSTACKS As Integer
            ' Upper loop bounds; with zero scales or stacks these are -1 and the loops do not run.
            NUMYSCALES = m_NumYScales - 1
            NUMYSTACKS = m_NumYStacks - 1

            ' Cleared first so a scale's log and invert flags never carry over from an earlier
            ' call; the loop below sets them again from the axis settings.
            For i = 0 To NUMYSCALES
                YLogScale(i) = False : YInvertScale(i) = False
            Next i

            For i = 0 To NUMYSTACKS
                stackedTickOffset(i) = 0 : stackedLabelOffset(i) = 0
            Next i

            xMaxScaleOffset = 0 : xMaxLabelOffset = 0
            For i = 0 To NUMYSCALES
                With m_YAxis(i).Scale
                    ' A font whose ToString equals the cFONT marker is replaced by gDefaultFont in
                    ' the axis settings themselves, so the copy below and later calls see a real
                    ' font.
                    If .LabelFont.ToString = cFONT Then .LabelFont = gDefaultFont
                    If .LabelVerticalFont.ToString = cFONT Then .LabelVerticalFont = gDefaultFont
                    If .TicksFont.ToString = cFONT Then .TicksFont = gDefaultFont
                End With
                Dim bDate As Boolean, strDateFormat As String, strNumFormat As String
                Dim varLabel As String, varLabelColor As System.Drawing.Color, varLabelFont As Font
                Dim varLabelVertical As String, varLabelVerticalColor As System.Drawing.Color
                Dim varLabelVerticalFont As Font, varTicksColor As System.Drawing.Color, varTicksFont As Font
                Dim varTickLabelSpacing As Double
                Dim varPos As ScalePositionOptions, varXScaleWidthHeight As Integer
                Dim varScaleInterval As Double, varVisible As Boolean
                Dim numLinesLabel As Integer, xScaleWidthHeight As Integer

                bDate = False : strDateFormat = ""
                strNumFormat = ""

                With m_YAxis(i).Scale
                    varVisible = .Visible

                    varLabel = .Label : varLabelColor = .LabelColor : varLabelFont = .LabelFont
                    varLabelVertical = .LabelVertical : varLabelVerticalColor = .LabelVerticalColor
                    varLabelVerticalFont = .LabelVerticalFont

                    varTicksColor = .TicksColor : varTicksFont = .TicksFont : varTickLabelSpacing = .TickLabelSpacing
                    varPos = .Position : varXScaleWidthHeight = .ScaleWidthHeight
                    varScaleInterval = .ScaleInterval
                    ' Date/time formatting forces a linear scale even when ScaleType is stLog, so
                    ' only numeric scales can be logarithmic; only one of the two format strings
                    ' is filled.
                    If .FormatStyle = FormatStyles.fsDateTime Then
                        bDate = True : strDateFormat = .DateTimeFormat
                        YLogScale(i) = False
                    Else
                        strNumFormat = .NumericFormat
                        If .ScaleType = ScaleTypes.stLog Then
                            YLogScale(i) = True
                        Else
                            YLogScale(i) = False
                        End If
                    End If
                    YInvertScale(i) = .Invert
                End With

                With typYScale(i)
                    .Properties.Label.LabelText = varLabel : .Properties.Label.LabelColor = varLabelColor : .Properties.Label.LabelFont = varLabelFont
                    .Properties.LabelVertical.LabelText = varLabelVertical : .Properties.LabelVertical.LabelColor = varLabelVerticalColor : .Properties.LabelVertical.LabelFont = varLabelVerticalFont
                    .Properties.ScaleFont = varTicksFont : .Properties.ScaleColor = varTicksColor
                    .Properties.bVisible = varVisible
                    If varPos = ScalePositionOptions.spLeftOrBottom Then
                        .Properties.bAlignRightTop = True
                    Else 'spRightOrTop
                        .Properties.bAlignRightTop = False
                    End If
                    .Properties.bLog = YLogScale(i)
                    .Properties.bDateTime = bDate : .Properties.tDateTimeFormat = strDateFormat : .Properties.tNumericFormat = strNumFormat
                    .Properties.dTickLabelSpacing = varTickLabelSpacing : .Properties.dScaleInterval = varScaleInterval
                    .Properties.dScaleWidth = varXScaleWidthHeight
                End With

                '''''''This code is to set maxoffsets
                '''''''for STACK scales.

                ''''Set the default max offsets for this Y Scale
                ''''Need to account for the label and the scale
                xScaleOffset = 1.05 * varTicksFont.Height / 2
                ' Tick space is 1.05 times half the tick font height, stored as an Integer; for a
                ' 16-pixel tick font, 8.4 becomes 8. The label size stays 0 when the scale has no
                ' title.
                xLabelSize = 0

                If varLabel <> "" Then
                    numLinesLabel = 1
                    ' Any CR/LF in the title counts as two lines, and further lines are not
                    ' measured. Example: a 20-pixel label font with a two-line title gives
                    ' CInt(21)*2 = 42, so with the 8 above the scale needs 50 pixels.
                    If InStr(varLabel, vbCrLf) > 0 Then numLinesLabel = 2
                    xLabelSize = CInt(1.05 * varLabelFont.Height) * numLinesLabel
                    xScaleOffset = xScaleOffset + xLabelSize
                End If
                ' The label offset comes from the scale with the largest total offset, not from a
                ' separate maximum, so both values always describe the same scale.
                If xScaleOffset > xMaxScaleOffset Then
                    xMaxScaleOffset = xScaleOffset
                    xMaxLabelOffset = xLabelSize
                End If


                '''Next set the stacked offsets if this Y Scale is stacked
                index = ArrYScalesYStack(i)
                ' And, unlike AndAlso, evaluates m_YStack(index).Visible even when stacking is
                ' off, so each scale's stack index must be a valid slot. Scales in hidden stacks
                ' add nothing, and such a stack keeps offsets of 0.
                If m_YStacking And m_YStack(index).Visible Then
                    If stackedTickOffset(index) < xScaleOffset Then
                        stackedTickOffset(index) = xScaleOffset
                        stackedLabelOffset(index) = xLabelSize
                    End If
                End If

            Next i

            ' Slots past the configured count are marked invisible, so only the first m_NumYScales
            ' records keep the visibility copied in the loop above.
            For i = m_NumYScales To 99
                typYScale(i).Properties.bVisible = False
            Next i

            ' With stacking on, each scale takes the offsets of its own stack, so scales in
            ' different stacks can get different space; the early exit skips the shared assignment
            ' below.
            If m_YStacking Then
                For i = 0 To NUMYSCALES
                    index = ArrYScalesYStack(i)
                    With typYScale(i).Properties
                        .xScaleOffset = stackedTickOffset(index)
                        .xLabelOffset = stackedLabelOffset(index)
                    End With
                Next i
                Exit Sub
            End If

            ' Without stacking, every configured scale receives the single largest offset pair
            ' found in the loop, so none gets less room than the widest scale needs.
            For i = 0 To NUMYSCALES
                With typYScale(i).Properties
                    .xScaleOffset = xMaxScaleOffset
                    .xLabelOffset = xMaxLabelOffset
                End With
            Next i

            '''YOU MAY WISH TO MAKE THIS A PUBLIC FUNCTION
            Exit Sub

        Catch err As Exception
            ' The error is logged with the last recorded action and the previous-error flag, and
            ' the flag is then set, so only the first error is logged with it False. typYScale may
            ' be left only partly updated.
            m_LogEvent.ErrHandling("SetYScaleProperties", err.Message, _
                gstrErrLastAction, gbPrevErrEncountered)
            If gbPrevErrEncountered = False Then
                gbPrevErrEncountered = True
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Resets all 100 Y and 100 X scale records: value and scroll ranges of 1 to 1000, right/top
    ''' alignment, unfrozen scale and default fonts. Only Y records get a vertical-label font here.
    ''' </summary>
    Private Sub ScalesInit()

        Dim Scale As Integer

        '''WHAT IS THIS SCALE OFFSET PIXEL VALUE?
        '''THIS VALUE IS AN EXTRA INDENTATION FOR THE MAXIMUM AND MINIMUM TICK LABELS
        '''SO THAT THEY DO NOT CONCIDE WITH THE EXISTING GRID AND AXIS'.
        ''' IT IS ADDED TO THE SCALEFONT HEIGHT/2
        '''EVAULUATED TO 10 PIXELS.

        For Scale = 0 To 99
            With typYScale(Scale).Properties
                .dMaxScroll = 1000
                .dMax = 1000
                .dMin = 1
                .dMinScroll = 1
                .bAlignRightTop = True
                .bFreezeScale = False
                .xScaleOffset = cLOGBASE
                .ScaleFont = gDefaultFont
                .Label.LabelFont = gDefaultFont
                .LabelVertical.LabelFont = gDefaultFont
            End With
        Next Scale

        For Scale = 0 To 99
            With typXScale(Scale).Properties
                .dMaxScroll = 1000
                .dMax = 1000
                .dMin = 1
                .dMinScroll = 1
                .bAlignRightTop = True
                .bFreezeScale = False
                .xScaleOffset = cLOGBASE
                .ScaleFont = gDefaultFont
                .Label.LabelFont = gDefaultFont
            End With
        Next Scale

        ' The Graphics comes from this control and is kept in the shared gScaleGraphics field;
        ' each call replaces that reference.
        gScaleGraphics = Me.CreateGraphics()

    End Sub


End Class
