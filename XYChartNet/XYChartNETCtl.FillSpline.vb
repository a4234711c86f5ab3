Option Strict Off
Option Explicit On

Imports Microsoft
Imports System
Imports System.Math
Imports Microsoft.Win32
Imports System.Drawing.Printing
Imports SD = System.Drawing
Imports SDD = System.Drawing.Drawing2D
Imports SDText = System.Drawing.Text
Imports SDImaging = System.Drawing.Imaging

Partial Public Class XYChartNETCtl
    Inherits UserControl

#Region "     Constants"
    ''' <summary>
    ''' Loops run from 0 to this value, so each spline segment yields 30 samples.
    ''' </summary>
    Private Const cCARDINALSPLINESTEPS As Integer = 29
#End Region

#Region "     Module Level Variables"
#Disable Warning IDE0044 ' Add readonly modifier
#Enable Warning IDE0044 ' Add readonly modifier
#End Region

#Region "     Implementation"
    ''' <summary>
    ''' Returns the number of decimals for a tick label at dValue, or 0 if an error is caught. On a
    ''' log axis the tick increment grows by 10^dLogScale for each log division above dLogMin.
    ''' </summary>
    Private Function CalcNumDec(ByVal dValue As Double, ByRef typScale As typSCALE) As Integer

        'Purpose: Calculate the number of significant figures to the right of the 
        '         decimal point for the position specified by the value of dValue
        Dim dTickInc As Double
        Dim iLogDiv As Integer
        Dim iLogValue As Integer

        Try
            If typScale.Properties.bLog = True Then
                ' Number of whole log divisions between the axis minimum and dValue; Fix truncates
                ' toward zero.
                iLogDiv = Fix((System.Math.Log10(dValue) - typScale.Results.dLogMin) / typScale.Results.dLogScale)
                If typScale.Results.xNumMajorTicks <= 2 And iLogDiv >= 1 Then
                    dTickInc = typScale.Results.dScale
                Else
                    dTickInc = typScale.Results.dScale * (10 ^ (iLogDiv * typScale.Results.dLogScale))
                End If

                ' "E-" is tested before the separator, so text such as "1E-07" or "2.5E-07" is
                ' counted by its exponent, 7 + 1 = 8. Separator case: "0.25" gives 4 - 2 + 1 = 3.
                If InStr(CStr(dTickInc), "E-") > 0 Then
                    CalcNumDec = CDbl(Mid(CStr(dTickInc), InStr(CStr(dTickInc), "E-") + 2)) + 1
                ElseIf InStr(CStr(dTickInc), strDecimalSeparator) > 0 Then
                    CalcNumDec = Len(CStr(dTickInc)) - (InStr(CStr(dTickInc), strDecimalSeparator)) + 1
                ElseIf dTickInc <= 10 Then
                    CalcNumDec = 1
                Else
                    CalcNumDec = 0
                End If
            Else
                ' The Double logarithm is rounded on assignment to Integer. For example, dScale 5
                ' gives 0.7, which rounds to 1; dScale 0.2 gives -0.7, which rounds to -1.
                iLogValue = System.Math.Log10(typScale.Results.dScale)
                If iLogValue >= -6 And InStr(CStr(typScale.Results.dScale), "E-") = 0 Then
                    If InStr(CStr(typScale.Results.dScale), strDecimalSeparator) = 0 Then
                        ' A scale with no separator gets no decimals once the rounded exponent
                        ' exceeds 1. For example, 100 gives 0 decimals and 5 gives 1.
                        If iLogValue > 1 Then
                            CalcNumDec = 0
                        Else
                            CalcNumDec = 1
                        End If
                    Else
                        CalcNumDec = Len(CStr(typScale.Results.dScale)) - (InStr(CStr(typScale.Results.dScale), strDecimalSeparator)) + 1
                    End If
                Else
                    ' When the rounded exponent is below -6, or the text is in exponent form (CStr
                    ' writes 1E-05 and smaller so), the count is 1 minus the exponent, so dScale
                    ' 1E-07 gives 8 and 1E-05 gives 6, plus the mantissa's decimals (1.25E-05 gives 8).
                    CalcNumDec = 1 - iLogValue
                    If InStr(CStr(typScale.Results.dScale), strDecimalSeparator) > 0 Then CalcNumDec = CalcNumDec + InStr(CStr(typScale.Results.dScale), "E") - InStr(CStr(typScale.Results.dScale), strDecimalSeparator) - 1
                End If
            End If
        Catch ex As Exception
            m_LogEvent.ErrHandling("CalcNumDec", ex.Message, gstrErrLastAction, gbPrevErrEncountered)
            If gbPrevErrEncountered = False Then gbPrevErrEncountered = True
        End Try
    End Function

    ''' <summary>
    ''' Returns y at sXValue as a string in the current culture. Returns "" when x is outside the
    ''' data, when either bracketing sample is cNULLDATA, or when an error is caught. xData must be
    ''' ascending: the range test uses only the first and last samples, and the search stops at the
    ''' first sample not less than sXValue.
    ''' </summary>
    Private Function ProfileYValue(ByVal profNum As Integer, ByVal sXValue As Double) As String
        'Purpose: Get y-value given profile number and x-value

        Dim iLeftIdx As Integer 'left-most index
        Dim iRightIdx As Integer    'right-most index
        Dim iNumSamples As Integer 'Number of samples in log record
        Dim bStairMode As Boolean   'flag to indicate if profile have stair style
        Dim dProfXValue As Double   'profile x-value
        Dim dProfSlope As Double 'profile slope
        Dim dProfYIntercept As Double  'profile y-intercept
        Dim dProfy1 As Double ' profile x1, y1 values
        Dim dProfx1 As Double 'profile x1, y1 values
        Dim dProfx2 As Double 'profile x1, y1 values
        Dim dProfy2 As Double 'profile x1, y1 values
        Dim sProfYValue As Double   'profile y-value

        '======= For spline function
        Dim pt0 As SD.PointF
        Dim pt1 As SD.PointF
        Dim pt2 As SD.PointF
        Dim pt3 As SD.PointF
        Dim bEnoughValues As Boolean
        Dim lXSclFctr As Double     'x scale factor
        Dim lYSclFctr As Double     'y scale factor
        Dim iXScale As Integer  'x scale 
        Dim iYScale As Integer  'y scale
        Dim sSplineTension As Single


        Try
            gstrErrLastAction = ""

            With m_Profile(profNum)
                iXScale = .XScale
                iYScale = .YScale
                iNumSamples = .NumSamples
                bStairMode = .StairMode
                sSplineTension = .SplineTension
            End With

            lXSclFctr = m_XAxis(iXScale).Scale.ScaleFactor
            lYSclFctr = m_YAxis(iYScale).Scale.ScaleFactor

            With m_ChartData(profNum)
                'determine error conditions
                If sXValue < (.xData(0) * lXSclFctr) Or sXValue > .xData((iNumSamples - 1)) * lXSclFctr Then
                    'Error; point outside x range
                    gstrErrLastAction = "X outside min/max limits"
                    ProfileYValue = ""
                    Exit Function
                Else
                    gstrErrLastAction = "Find x-value"
                    'determine left index of x-value pair
                    For iLeftIdx = 0 To (iNumSamples - 1)
                        dProfXValue = (.xData(iLeftIdx) * lXSclFctr)
                        If sXValue <= dProfXValue Then
                            Exit For
                        End If
                    Next iLeftIdx
                    gstrErrLastAction = "Found at idx=" & iLeftIdx

                    If sXValue = dProfXValue Then
                        gstrErrLastAction = "x values match"
                        'x-value match
                        sProfYValue = .yData(iLeftIdx) * lYSclFctr
                        ProfileYValue = CStr(sProfYValue)
                    Else
                        'x-value does not match the x values in the log array
                        '   determine x-value pair to interpolate between
                        If iLeftIdx = 0 Then
                            iLeftIdx = 1
                            iRightIdx = 0
                        Else
                            iRightIdx = iLeftIdx - 1
                        End If

                        'Test for NULL data points
                        If .yData(iLeftIdx) = cNULLDATA Or .yData(iRightIdx) = cNULLDATA Then
                            'one or both of these y-values missing; can't interpolate
                            gstrErrLastAction = "NULL data points"
                            ProfileYValue = ""
                        Else
                            gstrErrLastAction = "Calculate y-value"
                            'now interpolate between these x-values to find the y-value
                            'Calculate slope of profile curve
                            If XLogScale(iXScale) = True Then
                                dProfx1 = System.Math.Log10(.xData(iLeftIdx) * lXSclFctr)
                                dProfx2 = System.Math.Log10(.xData(iRightIdx) * lXSclFctr)
                                dProfXValue = System.Math.Log10(sXValue)
                            Else
                                dProfx1 = (.xData(iLeftIdx) * lXSclFctr)
                                dProfx2 = (.xData(iRightIdx) * lXSclFctr)
                                dProfXValue = sXValue
                            End If

                            If YLogScale(iYScale) = True Then
                                dProfy1 = System.Math.Log10(.yData(iLeftIdx) * lYSclFctr)
                                dProfy2 = System.Math.Log10(.yData(iRightIdx) * lYSclFctr)
                            Else
                                dProfy1 = .yData(iLeftIdx) * lYSclFctr
                                dProfy2 = .yData(iRightIdx) * lYSclFctr
                            End If

                            ' Duplicate x-values give zero slope, so the result is dProfy1 instead
                            ' of a division by zero.
                            If (dProfx1 - dProfx2) = 0 Then
                                dProfSlope = 0
                            Else
                                dProfSlope = (dProfy1 - dProfy2) / (dProfx1 - dProfx2)
                            End If

                            dProfYIntercept = dProfy1 - (dProfSlope * dProfx1)
                            sProfYValue = dProfSlope * dProfXValue + dProfYIntercept

                            'test if y-value axis is logarithmic or time/date stamp log
                            If m_YAxis(iYScale).Scale.FormatStyle = FormatStyles.fsNumeric And _
                               (m_YAxis(iYScale).Scale.NumericFormat = "Yes/No" Or _
                                m_YAxis(iYScale).Scale.NumericFormat = "On/Off" Or _
                                m_YAxis(iYScale).Scale.NumericFormat = "True/False") Then
                                If dProfx1 <= dProfx2 Then
                                    sProfYValue = dProfy1
                                Else
                                    sProfYValue = dProfy2
                                End If
                            End If

                            'test if x-value axis is logarithmic or time/date stamp log
                            If m_XAxis(iXScale).Scale.FormatStyle = FormatStyles.fsNumeric And _
                               (m_XAxis(iXScale).Scale.NumericFormat = "Yes/No" Or _
                                m_XAxis(iXScale).Scale.NumericFormat = "On/Off" Or _
                                m_XAxis(iXScale).Scale.NumericFormat = "True/False") Then
                                If dProfx1 <= dProfx2 Then
                                    sProfYValue = dProfy2
                                Else
                                    sProfYValue = dProfy1
                                End If

                            End If
                            ' Stair mode runs after the two-state tests, so it overrides them and
                            ' holds the y of the earlier sample.
                            If bStairMode = True Then
                                If (dProfx2 <= dProfx1) Then
                                    sProfYValue = dProfy2
                                Else
                                    sProfYValue = dProfy1
                                End If
                            End If 'stair mode data

                            ' On a log y-axis the dProfy values are in log space, so the result is
                            ' raised back with 10^.
                            If YLogScale(iYScale) = True Then
                                ProfileYValue = CStr(10 ^ sProfYValue)
                            Else
                                ProfileYValue = sProfYValue
                            End If


                            ' When the tension is positive and the needed neighbours exist and are
                            ' not cNULLDATA, the spline value below replaces the value set above.
                            ' Otherwise the straight-line or stepped result stands.
                            If sSplineTension > 0 Then
                                bEnoughValues = False
                                'Set pt1 and pt2

                                pt1.X = CSng(dProfx2)
                                pt1.Y = CSng(dProfy2)
                                pt2.X = CSng(dProfx1)
                                pt2.Y = CSng(dProfy1)

                                ' First interval: pt0 mirrors pt2 through pt1 at pt1's height. For
                                ' example, x2 = 4 and x1 = 6 give pt0.X = 2.
                                If (iRightIdx <= 0) Then
                                    'We are before the beginning of the array so want to add a point


                                    pt0.X = CSng(dProfx2 - (dProfx1 - dProfx2))
                                    pt0.Y = CSng(dProfy2)
                                    ' pt3 must be a real sample. With only two samples, or a null
                                    ' next sample, no spline is used.
                                    If (iLeftIdx + 1 <= iNumSamples - 1) Then
                                        'if pt3 is NULL then do not use spline function, 
                                        'pt3 is used just to avoid spline functions amplifying signal
                                        If m_ChartData(profNum).yData(iLeftIdx + 1) <> cNULLDATA Then
                                            If XLogScale(iXScale) = True Then
                                                pt3.X = CSng(System.Math.Log10(m_ChartData(profNum).xData(iLeftIdx + 1) * lXSclFctr))
                                            Else
                                                pt3.X = CSng(m_ChartData(profNum).xData(iLeftIdx + 1) * lXSclFctr)
                                            End If
                                            If YLogScale(iYScale) = True Then
                                                pt3.Y = CSng(System.Math.Log10(m_ChartData(profNum).yData(iLeftIdx + 1) * lYSclFctr))
                                            Else
                                                pt3.Y = CSng(m_ChartData(profNum).yData(iLeftIdx + 1) * lYSclFctr)
                                            End If
                                            bEnoughValues = True
                                        End If
                                    End If

                                ElseIf (iLeftIdx >= iNumSamples - 1) Then
                                    'We are at the end of the array so want to extend the data


                                    pt3.X = CSng(dProfx1 + (dProfx1 - dProfx2))
                                    pt3.Y = CSng(dProfy1)
                                    If (iRightIdx - 1 >= 0) Then
                                        'if pt0 is NULL then do not use spline function, 
                                        'pt0 is used just to avoid spline functions amplifying signal
                                        If (m_ChartData(profNum).yData(iRightIdx - 1) <> cNULLDATA) Then
                                            If XLogScale(iXScale) = True Then
                                                pt0.X = CSng(System.Math.Log10(m_ChartData(profNum).xData(iRightIdx - 1) * lXSclFctr))
                                            Else
                                                pt0.X = CSng(m_ChartData(profNum).xData(iRightIdx - 1) * lXSclFctr)
                                            End If
                                            If YLogScale(iYScale) = True Then
                                                pt0.Y = CSng(System.Math.Log10(m_ChartData(profNum).yData(iRightIdx - 1) * lYSclFctr))
                                            Else
                                                pt0.Y = CSng(m_ChartData(profNum).yData(iRightIdx - 1) * lYSclFctr)
                                            End If
                                            bEnoughValues = True
                                        End If
                                    End If

                                Else
                                    If ((iRightIdx - 1 >= 0) And (iLeftIdx + 1 <= iNumSamples - 1)) Then
                                        'if pt0 or pt3 is NULL then do not use spline function, pt0 is used just to avoid spline functions amplifying signal
                                        If (m_ChartData(profNum).yData(iRightIdx - 1) = cNULLDATA Or m_ChartData(profNum).yData(iLeftIdx + 1) = cNULLDATA) Then
                                            ' Jumping to the label with bEnoughValues still False
                                            ' keeps the straight-line result.
                                            GoTo EndInterpolate
                                        End If
                                        If XLogScale(iXScale) = True Then
                                            pt0.X = CSng(System.Math.Log10(m_ChartData(profNum).xData(iRightIdx - 1) * lXSclFctr))
                                            pt3.X = CSng(System.Math.Log10(m_ChartData(profNum).xData(iLeftIdx + 1) * lXSclFctr))
                                        Else
                                            pt0.X = CSng(m_ChartData(profNum).xData(iRightIdx - 1) * lXSclFctr)
                                            pt3.X = CSng(m_ChartData(profNum).xData(iLeftIdx + 1) * lXSclFctr)
                                        End If
                                        If YLogScale(iYScale) = True Then
                                            pt0.Y = CSng(System.Math.Log10(m_ChartData(profNum).yData(iRightIdx - 1) * lYSclFctr))
                                            pt3.Y = CSng(System.Math.Log10(m_ChartData(profNum).yData(iLeftIdx + 1) * lYSclFctr))
                                        Else
                                            pt0.Y = CSng(m_ChartData(profNum).yData(iRightIdx - 1) * lYSclFctr)
                                            pt3.Y = CSng(m_ChartData(profNum).yData(iLeftIdx + 1) * lYSclFctr)
                                        End If
                                        bEnoughValues = True
                                    End If
                                End If

EndInterpolate:                                 'exit point
                                If bEnoughValues Then
                                    ' On a log x-axis dProfXValue is already log10 of sXValue,
                                    ' matching the point coordinates; all values pass through
                                    ' Single here.
                                    sProfYValue = InterpolateCardinalSpline(sSplineTension, pt0, pt1, pt2, pt3, CSng(dProfXValue))
                                    If YLogScale(iYScale) = True Then
                                        ProfileYValue = CStr(10 ^ sProfYValue)
                                    Else
                                        ProfileYValue = sProfYValue
                                    End If

                                End If
                            End If 'using splines
                        End If  'NULL data points
                    End If  'x-value matches
                End If  'determine error conditions
            End With
        Catch ex As Exception
            m_LogEvent.ErrHandling("ProfileYValue", ex.Message, gstrErrLastAction, gbPrevErrEncountered)
            If gbPrevErrEncountered = False Then gbPrevErrEncountered = True
            ProfileYValue = ""
        End Try
    End Function

    ''' <summary>
    ''' Builds one closed polygon from the curve's fill points plus one vertex at each end on the
    ''' reference line: FillXRefPoint for horizontal fill, FillYRefPoint for vertical fill.
    ''' </summary>
    Private Sub DrawFill(ByRef myProfile As C_Profile)
        'Purpose: Fill area bounded by profile, min x-value, and time=0 line (horizontal bar chart)
        '       fill area bounded by profile, max y-value, and max x-value(vertical bar chart) 
        Dim bFillHorizontal As Boolean  'flag to indicate if fill is horizontal
        Dim myColor As New SolidBrush(myProfile.FillColor)
        Dim ptIdx As Integer    'point data index
        Dim iMinPenError As Integer 'pen width error removed
        Dim iMyLeftBound As Integer
        Dim iMylastPtIdx As Integer
        Dim iMyLastPolyPtIdx As Integer
        ' The polygon has two more vertices than FillPoints. Index 0 and the last index lie on the
        ' reference line, index 1 holds FillPoints(0), and index k + 1 holds FillPoints(k).
        Dim myFillPts((UBound(myProfile.FillPoints) + 2)) As SD.PointF
        With myProfile
            If .FillEnabled = True Then
                iMyLastPolyPtIdx = UBound(myFillPts)
                iMylastPtIdx = UBound(.FillPoints)
                bFillHorizontal = .FillHorizontal
                ' Half the line width, rounded up. For example, width 3 gives 1 + 1 = 2 and width
                ' 4 gives 2 + 0 = 2.
                iMinPenError = CInt(.LineWidth) \ 2 + CInt(.LineWidth) Mod 2
                If bFillHorizontal = True Then

                    'horizontal line
                    myFillPts(0).Y = CInt(.FillPoints(0).Y) - iMinPenError 'new location, first vertice
                    myFillPts(1).Y = CInt(.FillPoints(0).Y) - iMinPenError  'new location, second vertice
                    myFillPts(0).X = CInt(.FillXRefPoint)

                    ' Horizontal fill reads FillPoints(1), so it needs at least two fill points.
                    ' When the reference x lies between the first two points, the second vertex
                    ' starts on the reference line instead of at the first point.
                    If ((CInt(.FillPoints(0).X) <= (CInt(.FillXRefPoint)) And CInt(.FillXRefPoint) <= CInt(.FillPoints(1).X)) _
                    Or (CInt(.FillPoints(0).X) >= (CInt(.FillXRefPoint)) And CInt(.FillXRefPoint) >= CInt(.FillPoints(1).X))) Then
                        myFillPts(1).X = CInt(.FillXRefPoint)
                    Else
                        myFillPts(1).X = CInt(.FillPoints(0).X)
                    End If

                Else 'veritcal line

                    'veritcal line
                    If (.VerticalLine2 = True) Then
                        myFillPts(0).X = CInt(.FillPoints(0).X) + iMinPenError 'new location, first vertice
                        myFillPts(1).X = CInt(.FillPoints(0).X) + iMinPenError 'new location, second vertice
                        .VerticalLine2 = False
                    Else
                        myFillPts(0).X = CInt(.FillPoints(0).X)
                        myFillPts(1).X = CInt(.FillPoints(0).X)
                    End If
                    myFillPts(0).Y = CInt(.FillYRefPoint)
                    myFillPts(1).Y = CInt(.FillPoints(0).Y)
                End If

                For ptIdx = 1 To iMylastPtIdx
                    myFillPts(ptIdx + 1).X = CInt(.FillPoints(ptIdx).X)
                    myFillPts(ptIdx + 1).Y = CInt(.FillPoints(ptIdx).Y)
                Next ptIdx

                If bFillHorizontal = True Then
                    myFillPts(iMyLastPolyPtIdx).Y = CInt(.FillPoints(iMylastPtIdx).Y)
                    myFillPts(iMyLastPolyPtIdx).X = CInt(.FillXRefPoint)
                Else
                    ' Shifts both closing vertices right by the pen offset and passes the shift on
                    ' to the next call through VerticalLine2.
                    If .VerticalLine1 = True Then
                        myFillPts(iMyLastPolyPtIdx - 1).X = CInt(.FillPoints(iMylastPtIdx).X) + iMinPenError
                        myFillPts(iMyLastPolyPtIdx).X = CInt(.FillPoints(iMylastPtIdx).X) + iMinPenError
                        .VerticalLine1 = False
                        .VerticalLine2 = True
                    Else
                        myFillPts(iMyLastPolyPtIdx).X = CInt(.FillPoints(iMylastPtIdx).X)
                    End If
                    myFillPts(iMyLastPolyPtIdx).Y = CInt(.FillYRefPoint)
                End If
                ' gGraphics must be set before any drawing method runs.
                gGraphics.FillPolygon(myColor, myFillPts)
            End If


        End With
        myColor.Dispose()
    End Sub

    ''' <summary>
    ''' Builds the same polygon as DrawFill, but replaces the curve vertices with cardinal-spline
    ''' samples before filling. It reads and updates VerticalLine1 and VerticalLine2 the same way.
    ''' </summary>
    Private Sub DrawCardinalSplineFill(ByRef myProfile As C_Profile, ByVal mySplineTension As Single)
        'Purpose: Fill area bounded by profile, min x-value, and time=0 line (horizontal bar chart)
        '       fill area bounded by profile, max y-value, and max x-value(vertical bar chart) 
        Dim bFillHorizontal As Boolean  'flag to indicate if fill is horizontal
        Dim myColor As New SolidBrush(myProfile.FillColor)
        Dim ptIdx As Integer    'point data index
        Dim iMinPenError As Integer 'pen width error removed
        Dim iMyLeftBound As Integer
        Dim iMylastPtIdx As Integer
        Dim iMyLastPolyPtIdx As Integer
        Dim sngX1 As Single
        Dim sngX2 As Single
        Dim stepIdx As Integer
        Dim ptIdx2 As Integer
        Dim fillPts((UBound(myProfile.FillPoints) + 2)) As SD.PointF
        Dim myFillPts2() As SD.PointF
        Dim iSplineStep As Integer
        Dim ptIdx3 As Integer
        Dim myTplSpln() As SD.PointF
        Dim ptIdx4 As Integer
        Dim SplineStepCnt As Integer = 0
        Dim SplineStepCnt2 As Integer = 0
        Dim Coeff1 As Single
        Dim Coeff2 As Single
        Dim Coeff3 As Single
        Dim Coeff4 As Single
        Dim DoubleTempVect As SD.PointF
        Dim tempS As Single
        Dim tempSS As Single
        Dim tempSSS As Single
        Dim XSplineValue As Single
        Dim XSplineValue2 As Single
        Dim XSplineValue3 As Single
        Dim SplInpPts(UBound(fillPts)) As SD.PointF
        Dim XPts As SD.PointF
        Dim XPts1 As SD.PointF
        Dim XPts2 As SD.PointF
        Dim XPts3 As SD.PointF
        Dim TempVect As SD.PointF
        Dim TempVect2 As SD.PointF
        Dim Slope As Double
        Dim Slope2 As Double
        Dim YIntercept As Double
        Dim ScProfXVal As Single
        Dim lclip As Integer
        Dim rclip As Integer
        Dim tclip As Integer
        Dim bclip As Integer
        Dim ptIdx5 As Integer
        Dim ptIdx6 As Integer
        Dim M As Integer
        Dim limit As Integer
        Dim ptIdx7 As Integer

        With myProfile
            If .FillEnabled = True Then
                gstrErrLastAction = "Set Fill endpoints"
                iMyLastPolyPtIdx = UBound(fillPts)
                iMylastPtIdx = UBound(.FillPoints)
                bFillHorizontal = .FillHorizontal
                iMinPenError = CInt(.LineWidth) \ 2 + CInt(.LineWidth) Mod 2
                If bFillHorizontal = True Then

                    'horizontal line
                    fillPts(0).Y = CInt(.FillPoints(0).Y) - iMinPenError 'new location, first vertice
                    fillPts(1).Y = CInt(.FillPoints(0).Y) - iMinPenError  'new location, second vertice
                    fillPts(0).X = CInt(.FillXRefPoint)

                    If ((CInt(.FillPoints(0).X) <= (CInt(.FillXRefPoint)) And CInt(.FillXRefPoint) <= CInt(.FillPoints(1).X)) _
                        Or (CInt(.FillPoints(0).X) >= (CInt(.FillXRefPoint)) And CInt(.FillXRefPoint) >= CInt(.FillPoints(1).X))) Then
                        fillPts(1).X = CInt(.FillXRefPoint)
                    Else
                        fillPts(1).X = CInt(.FillPoints(0).X)
                    End If

                Else 'veritcal line

                    'veritcal line
                    If (.VerticalLine2 = True) Then
                        fillPts(0).X = CInt(.FillPoints(0).X) + iMinPenError 'new location, first vertice
                        fillPts(1).X = CInt(.FillPoints(0).X) + iMinPenError 'new location, second vertice
                        .VerticalLine2 = False
                    Else
                        fillPts(0).X = CInt(.FillPoints(0).X)
                        fillPts(1).X = CInt(.FillPoints(0).X)
                    End If
                    fillPts(0).Y = CInt(.FillYRefPoint)
                    fillPts(1).Y = CInt(.FillPoints(0).Y)
                End If

                For ptIdx = 1 To iMylastPtIdx
                    fillPts(ptIdx + 1).X = CInt(.FillPoints(ptIdx).X)
                    fillPts(ptIdx + 1).Y = CInt(.FillPoints(ptIdx).Y)
                Next ptIdx

                If bFillHorizontal = True Then
                    fillPts(iMyLastPolyPtIdx).Y = CInt(.FillPoints(iMylastPtIdx).Y)
                    fillPts(iMyLastPolyPtIdx).X = CInt(.FillXRefPoint)
                Else
                    If .VerticalLine1 = True Then
                        fillPts(iMyLastPolyPtIdx - 1).X = CInt(.FillPoints(iMylastPtIdx).X) + iMinPenError
                        fillPts(iMyLastPolyPtIdx).X = CInt(.FillPoints(iMylastPtIdx).X) + iMinPenError
                        .VerticalLine1 = False
                        .VerticalLine2 = True
                    Else
                        fillPts(iMyLastPolyPtIdx).X = CInt(.FillPoints(iMylastPtIdx).X)
                    End If
                    fillPts(iMyLastPolyPtIdx).Y = CInt(.FillYRefPoint)
                End If

                '********Cardinal Spline algorithm**********
                lclip = gMyClipRegion.X - gMyClipRegion.Width
                rclip = gMyClipRegion.X + (gMyClipRegion.Width * 2)
                tclip = gMyClipRegion.Y - gMyClipRegion.Height
                bclip = gMyClipRegion.Y + (gMyClipRegion.Height * 2)
                gstrErrLastAction = "Set spline endpoints"
                ptIdx5 = 0
                ' In the spline input, the two reference-line vertices are replaced by phantom
                ' points mirrored from the first and last curve vertices, so the spline reaches
                ' both ends. For example, a first x of 10 and second x of 14 give 6.
                SplInpPts(ptIdx5).X = fillPts(1).X - (fillPts(2).X - fillPts(1).X)
                SplInpPts(ptIdx5).Y = fillPts(1).Y
                ptIdx6 = UBound(SplInpPts)
                SplInpPts(ptIdx6).X = fillPts(UBound(fillPts) - 1).X + (fillPts(UBound(fillPts) - 1).X - fillPts(UBound(fillPts) - 2).X)
                SplInpPts(ptIdx6).Y = fillPts(UBound(fillPts) - 1).Y

                SplineStepCnt2 = UBound(SplInpPts) - 1

                For ptIdx = 1 To UBound(fillPts) - 1
                    SplInpPts(ptIdx).X = fillPts(ptIdx).X
                    SplInpPts(ptIdx).Y = fillPts(ptIdx).Y
                Next

                gstrErrLastAction = "Hermite Curve Interpolation"
                ' M stops at UBound - 2, so M + 2 stays in range. There is one segment per pair of
                ' adjacent curve vertices, each with 30 samples.
                For M = 1 To SplineStepCnt2 - 1
                    XPts = SplInpPts(M - 1)
                    XPts1 = SplInpPts(M)
                    XPts2 = SplInpPts(M + 1)
                    XPts3 = SplInpPts(M + 2)

                    TempVect.X = mySplineTension * (XPts2.X - XPts.X)
                    TempVect.Y = mySplineTension * (XPts2.Y - XPts.Y)
                    TempVect2.X = mySplineTension * (XPts3.X - XPts1.X)
                    TempVect2.Y = mySplineTension * (XPts3.Y - XPts1.Y)

                    For stepIdx = 0 To cCARDINALSPLINESTEPS
                        tempS = CSng(stepIdx / cCARDINALSPLINESTEPS)
                        tempSS = tempS * tempS
                        tempSSS = tempS * tempSS
                        Coeff1 = (2 * tempSSS) - (3 * tempSS) + 1
                        Coeff2 = (-2 * tempSSS) + (3 * tempSS)
                        Coeff3 = tempSSS - (2 * tempSS) + tempS
                        Coeff4 = tempSSS - tempSS
                        DoubleTempVect.X = Coeff1 * XPts1.X + Coeff2 * XPts2.X + Coeff3 * TempVect.X + Coeff4 * TempVect2.X
                        DoubleTempVect.Y = Coeff1 * XPts1.Y + Coeff2 * XPts2.Y + Coeff3 * TempVect.Y + Coeff4 * TempVect2.Y

                        ' Samples are clamped rather than dropped, so the polygon keeps every
                        ' vertex and stays closed.
                        If DoubleTempVect.X < lclip Then DoubleTempVect.X = CSng(lclip)
                        If DoubleTempVect.X > rclip Then DoubleTempVect.X = CSng(rclip)
                        If DoubleTempVect.Y < tclip Then DoubleTempVect.Y = CSng(tclip)
                        If DoubleTempVect.Y > bclip Then DoubleTempVect.Y = CSng(bclip)

                        ReDim Preserve myTplSpln(SplineStepCnt)
                        With myTplSpln(SplineStepCnt)
                            .X = DoubleTempVect.X
                            .Y = DoubleTempVect.Y
                        End With
                        SplineStepCnt = SplineStepCnt + 1
                    Next stepIdx
                Next M

                gstrErrLastAction = "Set spline fill points"
                ' Two extra slots: index 0 for the start reference vertex and the last index for
                ' the end one. Samples occupy 1 to SplineStepCnt.
                ReDim Preserve myFillPts2(SplineStepCnt + 1)

                If SplineStepCnt > 0 Then
                    For ptIdx4 = 0 To UBound(myTplSpln)
                        iSplineStep = ptIdx4 + 1
                        myFillPts2(iSplineStep).X = myTplSpln(ptIdx4).X
                        myFillPts2(iSplineStep).Y = myTplSpln(ptIdx4).Y
                    Next
                End If

                gstrErrLastAction = "Set spline fill points - endpoints"
                ' The outer vertices are rewritten from fillPts, so the ends keep their exact and
                ' pen-shifted positions even when a sample was clamped.
                myFillPts2(0).X = fillPts(0).X
                myFillPts2(0).Y = fillPts(0).Y
                myFillPts2(1).X = fillPts(1).X
                myFillPts2(1).Y = fillPts(1).Y
                limit = UBound(myFillPts2) - 1
                myFillPts2(limit).X = fillPts(UBound(fillPts) - 1).X
                myFillPts2(limit).Y = fillPts(UBound(fillPts) - 1).Y
                limit = UBound(myFillPts2)
                myFillPts2(limit).X = fillPts(UBound(fillPts)).X
                myFillPts2(limit).Y = fillPts(UBound(fillPts)).Y
                gGraphics.FillPolygon(myColor, myFillPts2)
            End If


        End With
        myColor.Dispose()
    End Sub

    ''' <summary>
    ''' Needs at least one point. An empty array throws and nothing here handles it; a single point
    ''' draws nothing.
    ''' </summary>
    Private Sub DrawStraightLines(ByVal myPen As Pen, ByRef myPts() As SD.PointF)
        'Purpose: Draw straight line segments between all points
        Dim ptIdx As Integer
        Dim newPt As SD.PointF
        Dim Pt As SD.PointF

        newPt = myPts(0)
        For ptIdx = 1 To UBound(myPts)
            Pt = myPts(ptIdx)
            gGraphics.DrawLine(myPen, newPt, Pt)
            newPt = Pt
        Next ptIdx
    End Sub

    ''' <summary>
    ''' Uses only the first myNumPts entries, and myNumPts must be at least 2; with fewer, the code
    ''' throws and the handler logs it.
    ''' </summary>
    Private Sub DrawCardinalSpline(ByVal myPen As Pen, ByRef myPts() As SD.PointF, ByVal myNumPts As Integer, ByVal mySplineTension As Single)
        'Purpose: Draw a cardinal spline interpolated curve approximating
        '         a curve through all of the specified points
        Dim Coeff1 As Single    'cardinal spline coefficient
        Dim Coeff2 As Single    'cardinal spline coefficient
        Dim Coeff3 As Single    'cardinal spline coefficient
        Dim Coeff4 As Single    'cardinal spline coefficient
        Dim ptIdx As Integer    'pts temp index
        Dim SplineStepCnt As Integer = 0    'spline step count index
        Dim DoubleTempVect As SD.PointF ' interp points
        Dim tempV() As SD.PointF    'smoothed points
        Dim tempS As Single 'temp variable in spline interpolation
        Dim tempSS As Single    'temp variable in spline interpolation
        Dim tempSSS As Single   'temp variable in spline interpolation
        Dim stepIdx As Integer  'step delineator between nodes
        Dim Pt((myNumPts + 1)) As SD.PointF   'interp points array with 2 additional points
        Dim XPts As SD.PointF   'X point
        Dim XPts1 As SD.PointF  'X+1point
        Dim XPts2 As SD.PointF  'X+2 point
        Dim XPts3 As SD.PointF  'X+3 point
        Dim TempVect As SD.PointF   'temporary storage vector
        Dim TempVect2 As SD.PointF  'temporary storage vector
        Dim ptIdx2 As Integer   'loop counter
        Dim lclip As Integer    'clipping boundary
        Dim rclip As Integer    'clipping boundary
        Dim tclip As Integer    'clipping boundaly
        Dim bclip As Integer    'clipping boundaly

        Try
            lclip = gMyClipRegion.X - gMyClipRegion.Width   'set left side of clipping region
            rclip = gMyClipRegion.X + (gMyClipRegion.Width * 2) 'set right side of clipping region
            tclip = gMyClipRegion.Y - gMyClipRegion.Height  'set top side of clipping region
            bclip = gMyClipRegion.Y + (gMyClipRegion.Height * 2)    'set bottom side of clipping region


            'Cycle through initial data points and store in Pt()
            '2 extra points are needed because Cardinal spline data points dont pass 
            'through the first and last data points, but rather runs from pt2 to ptN-1

            'set extra left side point
            Pt(0).X = myPts(0).X - (myPts(1).X - myPts(0).X)
            Pt(0).Y = myPts(0).Y

            'append array of data points
            Pt((myNumPts + 1)).X = myPts((myNumPts - 1)).X + ((myPts((myNumPts - 1)).X - myPts((myNumPts - 2)).X))
            Pt((myNumPts + 1)).Y = myPts((myNumPts - 1)).Y

            For ptIdx = 0 To (myNumPts - 1)
                With Pt((ptIdx + 1))
                    .X = myPts(ptIdx).X 'transfer data points into Pt structure
                    .Y = myPts(ptIdx).Y
                End With
            Next ptIdx
            ' There are myNumPts - 1 segments of 30 samples each, so 4 points give up to 90
            ' samples.
            For ptIdx2 = 1 To (myNumPts - 1)
                XPts = Pt((ptIdx2 - 1))
                XPts1 = Pt(ptIdx2)
                XPts2 = Pt((ptIdx2 + 1))
                XPts3 = Pt((ptIdx2 + 2))

                TempVect.X = mySplineTension * (XPts2.X - XPts.X)
                TempVect.Y = mySplineTension * (XPts2.Y - XPts.Y)
                TempVect2.X = mySplineTension * (XPts3.X - XPts1.X)
                TempVect2.Y = mySplineTension * (XPts3.Y - XPts1.Y)

                For stepIdx = 0 To cCARDINALSPLINESTEPS
                    tempS = CSng(stepIdx / cCARDINALSPLINESTEPS)
                    tempSS = tempS * tempS
                    tempSSS = tempS * tempSS
                    Coeff1 = (2 * tempSSS) - (3 * tempSS) + 1
                    Coeff2 = (-2 * tempSSS) + (3 * tempSS)
                    Coeff3 = tempSSS - (2 * tempSS) + tempS
                    Coeff4 = tempSSS - tempSS
                    DoubleTempVect.X = Coeff1 * XPts1.X + Coeff2 * XPts2.X + Coeff3 * TempVect.X + Coeff4 * TempVect2.X
                    DoubleTempVect.Y = Coeff1 * XPts1.Y + Coeff2 * XPts2.Y + Coeff3 * TempVect.Y + Coeff4 * TempVect2.Y

                    ' Unlike the fill, samples outside the widened clip are dropped, so a curve
                    ' that leaves that area is joined by a straight line between the kept samples.
                    If DoubleTempVect.X >= lclip And DoubleTempVect.X <= rclip _
                    And DoubleTempVect.Y >= tclip And DoubleTempVect.Y <= bclip Then
                        ReDim Preserve tempV(SplineStepCnt)
                        With tempV(SplineStepCnt)
                            .X = DoubleTempVect.X
                            .Y = DoubleTempVect.Y
                        End With
                        SplineStepCnt = SplineStepCnt + 1
                    End If
                Next stepIdx
            Next ptIdx2

            ' DrawLines needs at least two points.
            If SplineStepCnt > 1 Then
                gGraphics.DrawLines(myPen, tempV)
            End If
        Catch ex As Exception
            m_LogEvent.ErrHandling("DrawCardinalSpline", ex.Message, gstrErrLastAction, gbPrevErrEncountered)
            If gbPrevErrEncountered = False Then gbPrevErrEncountered = True
        End Try
    End Sub

    ''' <summary>
    ''' Evaluates the Hermite segment between pt1 and pt2, using pt0 and pt3 only for the tangents,
    ''' and reads y at x = scale. The segment is sampled at 30 points. y is taken on the straight
    ''' chord between the two samples that bracket scale, so within a segment the result is
    ''' piecewise linear. Returns 0 when no sample reaches scale.
    ''' </summary>
    Private Function InterpolateCardinalSpline(ByVal splineTension As Single, ByVal pt0 As SD.PointF, ByVal pt1 As SD.PointF, ByVal pt2 As SD.PointF, ByVal pt3 As SD.PointF, ByVal scale As Single) As Single
        'Purpose: Perform cardinal spline interpolation on the four points provided
        '         calculating the cardinal spline y-value for the x-value provided as scale
        '         this is done for Log files and using profileyvalue
        Dim Coeff1 As Single    'hermite curve coefficient
        Dim Coeff2 As Single    'hermite curve coefficient
        Dim Coeff3 As Single    'hermite curve coefficient
        Dim Coeff4 As Single    'hermite curve coefficient
        Dim stepIdx As Integer  'index variable
        Dim prevPt As SD.PointF 'previous Point
        Dim newPt As SD.PointF  'new point
        Dim tempS As Single 'temp variable in hermite curve interpolation
        Dim tempSS As Single    'temp variable in hermite curve interpolation
        Dim tempSSS As Single   'temp variable in hermite curve interpolation
        Dim XPts As SD.PointF   'slope points
        Dim XPts1 As SD.PointF  'slope points
        Dim XPts2 As SD.PointF  'slope points
        Dim XPts3 As SD.PointF  'slope points
        Dim TempVect As SD.PointF   'spline function data points
        Dim TempVect2 As SD.PointF  'spline function data points
        Dim DeltaX As Single    'delta x between points
        Dim DeltaY As Single    'delta y between points
        Dim Slope As Single     'slope between points
        Dim YVal As Single      'y-value

        XPts1.X = pt1.X
        XPts1.Y = pt1.Y
        XPts2.X = pt2.X
        XPts2.Y = pt2.Y

        ' Each tangent is the tension times the chord across the neighbours. A tension of 0.5
        ' gives the Catmull-Rom tangent (p2 - p0) / 2, and a tension of 0 gives flat tangents.
        TempVect.X = splineTension * (pt2.X - pt0.X)
        TempVect.Y = splineTension * (pt2.Y - pt0.Y)
        TempVect2.X = splineTension * (pt3.X - pt1.X)
        TempVect2.Y = splineTension * (pt3.Y - pt1.Y)


        'Loop through intermediate nodes
        InterpolateCardinalSpline = 0
        ' Steps 0 to 29 inclusive give 30 samples with t = 0, 1/29, ..., 1.
        For stepIdx = 0 To cCARDINALSPLINESTEPS
            tempS = CSng(stepIdx / cCARDINALSPLINESTEPS)
            tempSS = tempS * tempS
            tempSSS = tempS * tempSS
            ' Hermite basis: Coeff1 + Coeff2 is 1 for every t. At t = 0 the curve is at XPts1 and
            ' at t = 1 it is at XPts2, so each segment starts and ends exactly on its two data
            ' points.
            Coeff1 = (2 * tempSSS) - (3 * tempSS) + 1
            Coeff2 = (-2 * tempSSS) + (3 * tempSS)
            Coeff3 = tempSSS - (2 * tempSS) + tempS
            Coeff4 = tempSSS - tempSS
            XPts.X = Coeff1 * XPts1.X + Coeff2 * XPts2.X + Coeff3 * TempVect.X + Coeff4 * TempVect2.X
            XPts.Y = Coeff1 * XPts1.Y + Coeff2 * XPts2.Y + Coeff3 * TempVect.Y + Coeff4 * TempVect2.Y

            If scale <= XPts.X Then
                DeltaX = XPts.X - newPt.X
                If DeltaX = 0 Then
                    Slope = 0
                Else
                    Slope = (XPts.Y - newPt.Y) / DeltaX
                End If
                YVal = XPts.Y - (Slope * XPts.X)
                InterpolateCardinalSpline = (Slope * scale) + YVal
                Exit For
            Else
                newPt.X = XPts.X
                newPt.Y = XPts.Y
            End If
        Next stepIdx
    End Function

#End Region
End Class
