' Computes the displayed minimum and maximum of every X and Y axis from the profiles' sample data,
' handles toolbar button presses, repaints the chart background bitmap, and sizes axis label
' areas. CalculateAbsXY runs the X axes and then the Y axes through the same sequence of steps.
' First it seeds each auto scale's limits from one sample and widens them over all samples. It
' then pads or takes manual limits, writes them into typXScale/typYScale and generates each scale.
' The final limits are copied back into AbsMinX/AbsMaxX and AbsMinY/AbsMaxY for later drawing
' code. Errors in each routine are logged through m_LogEvent, using gstrErrLastAction as a
' breadcrumb of the step that failed.
Imports System.Math

Partial Public Class XYChartNETCtl
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Limits are kept per scale index, not per profile, so several profiles mapped to one scale
    ''' share one min/max pair. Null samples (cNULLDATA) are skipped everywhere, and every data
    ''' value is multiplied by its axis ScaleFactor before it is compared. A scale with no usable
    ''' samples keeps the zero limits set at the start, and EnsureValidMinMax is then left to repair
    ''' an equal min and max.
    ''' </summary>
    Private Sub CalculateAbsXY()
        Dim bTwoYAxes As Boolean
        Dim i As Integer, dObs As Double, lTempScaleIndex As Integer
        Dim lNumObservations As Integer
        Dim dScaleFactor As Double 'Multiplication Factor used to Convert Data to Display Units
        Dim p As Integer, xInd As Integer, yInd As Integer
        Dim xVal As Double, yVal As Double
        Dim dMaxVal As Double, dMinVal As Double
        Dim xInitialized() As Boolean
        Dim yInitialized() As Boolean

        Try
            ' xInd and yInd hold the highest scale index only until the profile loops reuse them
            ' for each profile's own scale index. The initialization loops below rely on them
            ' still holding that upper bound.
            xInd = m_NumXScales - 1
            yInd = m_NumYScales - 1
            p = m_NumProfiles - 1
            bTwoYAxes = False

            ReDim xInitialized(xInd)
            ReDim yInitialized(yInd)

            ' Resets every X limit to zero and records whether the axis is logarithmic. XLogScale
            ' is later copied into each scale's bLog property.
            For i = 0 To xInd
                AbsMinX(i) = 0
                AbsMaxX(i) = 0
                If m_XAxis(i).Scale.ScaleType = ScaleTypes.stLog Then XLogScale(i) = True Else XLogScale(i) = False
            Next i

            For i = 0 To yInd
                AbsMinY(i) = 0
                AbsMaxY(i) = 0
                If m_YAxis(i).Scale.ScaleType = ScaleTypes.stLog Then YLogScale(i) = True Else YLogScale(i) = False
            Next i

            ' Resizes each profile's X and Y arrays to NumSamples while keeping existing values,
            ' so the index loops below stay within bounds. The changed flag is cleared so the
            ' resize happens only once per change.
            For i = 0 To p
                'This is required in the case that the number of samples
                'changes.
                lNumObservations = m_Profile(i).NumSamples
                If m_Profile(i).GetNumSamplesChanged Then
                    ReDim Preserve m_ChartData(i).xData(lNumObservations - 1)
                    ReDim Preserve m_ChartData(i).yData(lNumObservations - 1)
                    m_Profile(i).ClearNumSamplesChanged()
                End If
            Next i

            gstrErrLastAction = "Initialize AbsMinX and AbsMaxX"

            ' xInd still equals m_NumXScales - 1 here, because the profile loop below has not yet
            ' overwritten it.
            For i = 0 To xInd
                xInitialized(i) = False
            Next i
            ' Seeds each auto X scale with the first non-null scaled sample of the first profile
            ' that uses that scale and has one. Later profiles on an already seeded scale exit at
            ' their first non-null sample without changing anything. Seeding from real data,
            ' rather than from the zero reset, keeps a range such as 100 to 200 from being
            ' stretched down to 0.
            For i = 0 To p
                With m_Profile(i)
                    xInd = .XScale
                    lNumObservations = .NumSamples
                End With

                With m_XAxis(xInd).Scale
                    dScaleFactor = .ScaleFactor
                    If .ScaleMode = ScaleModes.smAuto Then
                        For lTempScaleIndex = 0 To lNumObservations - 1
                            dObs = m_ChartData(i).xData(lTempScaleIndex)
                            If dObs <> cNULLDATA Then
                                dObs = dObs * dScaleFactor
                            End If
                            ' dObs is only scaled when it is not null, so this check skips the raw
                            ' null marker. Without it the marker would be taken as a real value.
                            If dObs = cNULLDATA Then Continue For
                            If xInitialized(xInd) Then
                                Exit For
                            Else
                                AbsMinX(xInd) = dObs
                                AbsMaxX(xInd) = dObs
                                xInitialized(xInd) = True
                                Exit For
                            End If
                        Next  'lTempScaleIndex
                    Else 'the scale is manual and initialized in either window resize or when
                        'setting the properties in the interface
                        xInitialized(xInd) = True
                    End If
                End With
            Next 'Profile Index i

            gstrErrLastAction = "Determine X Min and Max"

            ' Widens each auto X scale's seeded limits over its profiles' samples. Manual scales
            ' are left untouched here and get their limits from ScaleManualMin/ScaleManualMax
            ' further down.
            For i = 0 To p
                Dim bXValuesAlwaysIncreasing As Boolean

                With m_Profile(i)
                    xInd = .XScale
                    lNumObservations = .NumSamples
                    bXValuesAlwaysIncreasing = .XValuesAlwaysIncreasing
                End With
                With m_XAxis(xInd).Scale
                    dScaleFactor = .ScaleFactor

                    If .ScaleMode = ScaleModes.smAuto Then 'X min/max must be set by code
                        ' For data flagged as always increasing, only the first non-null sample
                        ' can lower the minimum and only the last non-null sample can raise the
                        ' maximum. Each scan therefore stops after one comparison. Example: xData
                        ' {null, 2, 5, 9, null} with factor 1 compares 2 against the minimum and 9
                        ' against the maximum.
                        If bXValuesAlwaysIncreasing Then 'minimize the number of compare statements
                            For lTempScaleIndex = 0 To lNumObservations - 1
                                dObs = m_ChartData(i).xData(lTempScaleIndex)
                                If dObs = cNULLDATA Then
                                    Continue For
                                Else
                                    dObs = dObs * dScaleFactor
                                End If

                                If dObs < AbsMinX(xInd) Then
                                    AbsMinX(xInd) = dObs
                                    Exit For
                                Else
                                    Exit For
                                End If
                            Next  'lIndex

                            ' Scans backward from the last sample so that trailing nulls are
                            ' skipped before the single maximum comparison.
                            For lTempScaleIndex = lNumObservations - 1 To 0 Step -1
                                dObs = m_ChartData(i).xData(lTempScaleIndex)
                                If dObs = cNULLDATA Then
                                    Continue For
                                Else
                                    dObs = dObs * dScaleFactor
                                End If

                                If dObs > AbsMaxX(xInd) Then
                                    AbsMaxX(xInd) = dObs
                                    Exit For
                                Else
                                    Exit For
                                End If
                            Next  'lIndex
                        Else 'X values are not guarenteed to be always increasing
                            ' General case: every non-null scaled sample is compared against both
                            ' limits.
                            For lTempScaleIndex = 0 To lNumObservations - 1
                                dObs = m_ChartData(i).xData(lTempScaleIndex)
                                If dObs <> cNULLDATA Then
                                    dObs = dObs * dScaleFactor
                                End If
                                If dObs = cNULLDATA Then Continue For
                                xVal = dObs

                                If xVal < AbsMinX(xInd) Then
                                    AbsMinX(xInd) = xVal
                                End If
                                If xVal > AbsMaxX(xInd) Then
                                    AbsMaxX(xInd) = xVal
                                End If
                            Next  'lIndex
                        End If

                        ' On a linear axis with ForceZeroDisplay, a range lying wholly on one side
                        ' of zero is stretched to include zero. Example: 3..8 becomes 0..8, and
                        ' -8..-3 becomes -8..0. A range that already spans zero is unchanged. Log
                        ' axes are excluded, since a log axis cannot show zero.
                        If .ForceZeroDisplay And .ScaleType = ScaleTypes.stLinear Then
                            If AbsMaxX(xInd) > 0 And AbsMinX(xInd) > 0 Then
                                AbsMinX(xInd) = 0
                            ElseIf AbsMaxX(xInd) < 0 And AbsMinX(xInd) < 0 Then
                                AbsMaxX(xInd) = 0
                            End If
                        End If
                    End If
                End With 'Scale
            Next 'Profile Index i

            ' Turns each X scale's data limits into its display limits, then validates them and
            ' generates the scale.
            For i = 0 To m_NumXScales - 1
                If m_XAxis(i).Scale.ScaleMode = ScaleModes.smAuto Then
                    lTempScaleIndex = i
                    'Display time type of data relative to the time of
                    'the first sample in the data.  
                    If m_Trend.Enable = True Or m_XAxis(i).Scale.FormatStyle = FormatStyles.fsDateTime Then
                        typXScale(lTempScaleIndex).Properties.dMin = AbsMinX(i)
                        typXScale(lTempScaleIndex).Properties.dMax = AbsMaxX(i)
                        If m_Trend.Enable Then ApplyTrendWindow(typXScale(lTempScaleIndex).Properties)
                    Else
                        'Expand the limits of all axes other than the time axis by 5% to avoid having
                        'any of the data plotted on the absolute axes min and max.
                        If AbsMinX(i) > 0 Then
                            typXScale(lTempScaleIndex).Properties.dMin = AbsMinX(i) * 0.95
                        Else
                            typXScale(lTempScaleIndex).Properties.dMin = AbsMinX(i) * 1.05
                        End If
                        If AbsMaxX(i) > 0 Then
                            typXScale(lTempScaleIndex).Properties.dMax = AbsMaxX(i) * 1.05
                        Else
                            typXScale(lTempScaleIndex).Properties.dMax = AbsMaxX(i) * 0.95
                        End If
                    End If
                    ' The scroll limits start equal to the display limits, so the whole data range
                    ' is the scrollable range.
                    typXScale(lTempScaleIndex).Properties.dMinScroll = typXScale(lTempScaleIndex).Properties.dMin
                    typXScale(lTempScaleIndex).Properties.dMaxScroll = typXScale(lTempScaleIndex).Properties.dMax
                    typXScale(lTempScaleIndex).Properties.bLog = XLogScale(i)
                Else
                    gstrErrLastAction = "Set manual abs min and max"
                    With m_XAxis(i).Scale
                        ' Manual limits are stored in data units, so they get the same ScaleFactor
                        ' as the samples. Example: manual 0..2 with factor 1000 gives 0..2000.
                        dMinVal = .ScaleManualMin
                        dMaxVal = .ScaleManualMax
                        dScaleFactor = .ScaleFactor
                    End With
                    lTempScaleIndex = i

                    'Update the AbsMinX and AbsMaxX values to the X axis scale to trigger the reinitialization of the
                    'CurSectionX values.
                    typXScale(lTempScaleIndex).Properties.dMin = dMinVal * dScaleFactor
                    typXScale(lTempScaleIndex).Properties.dMax = dMaxVal * dScaleFactor
                    typXScale(lTempScaleIndex).Properties.dMinScroll = typXScale(lTempScaleIndex).Properties.dMin
                    typXScale(lTempScaleIndex).Properties.dMaxScroll = typXScale(lTempScaleIndex).Properties.dMax
                    typXScale(lTempScaleIndex).Properties.bLog = XLogScale(i)
                End If

                gstrErrLastAction = "GenerateXScale " & i
                'Verify that xmin is less than xmax and xmin is not equal to xmax
                EnsureValidMinMax(typXScale(i).Properties)
                GenerateXScale(i)
            Next i

            ' Copies back whatever typXScale holds after validation and generation, so that
            ' AbsMinX/AbsMaxX end up as the padded display limits rather than the raw data
            ' extremes.
            For i = 0 To m_NumXScales - 1
                lTempScaleIndex = i

                'Update the X Axis Limits
                AbsMinX(i) = typXScale(lTempScaleIndex).Properties.dMin
                AbsMaxX(i) = typXScale(lTempScaleIndex).Properties.dMax
            Next i
            gstrErrLastAction = "Initialize AbsMinY and AbsMaxY"
            ' yInd still holds m_NumYScales - 1 here, because no Y profile loop has reassigned it
            ' yet.
            For i = 0 To yInd
                yInitialized(i) = False
            Next i
            ' Same seeding as for X: the first non-null scaled Y sample of the first profile on
            ' each auto Y scale becomes both limits.
            For i = 0 To p
                With m_Profile(i)
                    yInd = .YScale
                    lNumObservations = .NumSamples
                End With

                With m_YAxis(yInd).Scale
                    dScaleFactor = .ScaleFactor
                    If .ScaleMode = ScaleModes.smAuto Then
                        For lTempScaleIndex = 0 To lNumObservations - 1
                            dObs = m_ChartData(i).yData(lTempScaleIndex)
                            If dObs <> cNULLDATA Then
                                dObs = dObs * dScaleFactor
                            End If
                            If dObs = cNULLDATA Then Continue For
                            If yInitialized(yInd) Then
                                Exit For
                            Else
                                AbsMinY(yInd) = dObs
                                AbsMaxY(yInd) = dObs
                                yInitialized(yInd) = True
                                Exit For
                            End If
                        Next  'lTempScaleIndex
                    Else 'the scale is manual and initialized in either window resize or when
                        'setting the properties in the interface
                        yInitialized(yInd) = True
                    End If
                End With
            Next  'Profile Index i

            gstrErrLastAction = "Determine Y Min and Max"

            ' Same widening as for X, using YValuesAlwaysIncreasing to limit the check to the
            ' first and last non-null samples.
            For i = 0 To p
                Dim bYValuesAlwaysIncreasing As Boolean

                With m_Profile(i)
                    yInd = .YScale
                    lNumObservations = .NumSamples
                    bYValuesAlwaysIncreasing = .YValuesAlwaysIncreasing
                End With
                With m_YAxis(yInd).Scale
                    dScaleFactor = .ScaleFactor

                    If .ScaleMode = ScaleModes.smAuto Then 'Y min/max must be set by code
                        If bYValuesAlwaysIncreasing Then 'minimize the number of compare statements
                            For lTempScaleIndex = 0 To lNumObservations - 1
                                dObs = m_ChartData(i).yData(lTempScaleIndex)
                                If dObs = cNULLDATA Then
                                    Continue For
                                Else
                                    dObs = dObs * dScaleFactor
                                End If

                                If dObs < AbsMinY(yInd) Then
                                    AbsMinY(yInd) = dObs
                                    Exit For
                                Else
                                    Exit For
                                End If
                            Next  'lIndex

                            For lTempScaleIndex = lNumObservations - 1 To 0 Step -1
                                dObs = m_ChartData(i).yData(lTempScaleIndex)
                                If dObs = cNULLDATA Then
                                    Continue For
                                Else
                                    dObs = dObs * dScaleFactor
                                End If

                                If dObs > AbsMaxY(yInd) Then
                                    AbsMaxY(yInd) = dObs
                                    Exit For
                                Else
                                    Exit For
                                End If
                            Next  'lIndex
                        Else 'Y values are not guarenteed to be always increasing
                            For lTempScaleIndex = 0 To lNumObservations - 1
                                dObs = m_ChartData(i).yData(lTempScaleIndex)
                                If dObs <> cNULLDATA Then
                                    dObs = dObs * dScaleFactor
                                End If
                                If dObs = cNULLDATA Then Continue For
                                yVal = dObs

                                If yVal < AbsMinY(yInd) Then
                                    AbsMinY(yInd) = yVal
                                End If
                                If yVal > AbsMaxY(yInd) Then
                                    AbsMaxY(yInd) = yVal
                                End If
                            Next  'lIndex
                        End If

                        ' Same zero-inclusion rule as for X. Example: Y 5..40 on a linear axis
                        ' with ForceZeroDisplay becomes 0..40.
                        If .ForceZeroDisplay And .ScaleType = ScaleTypes.stLinear Then
                            If AbsMaxY(yInd) > 0 And AbsMinY(yInd) > 0 Then
                                AbsMinY(yInd) = 0
                            ElseIf AbsMaxY(yInd) < 0 And AbsMinY(yInd) < 0 Then
                                AbsMaxY(yInd) = 0
                            End If
                        End If
                    End If
                End With 'Scale
            Next 'Profile Index i

            ' Unlike the X axes, trending does not affect Y axes: only the date/time format skips
            ' the 5% padding.
            For i = 0 To m_NumYScales - 1
                If m_YAxis(i).Scale.ScaleMode = ScaleModes.smAuto Then
                    gstrErrLastAction = "Set auto abs min and max"

                    lTempScaleIndex = i

                    'Display time type of data relative to the time of
                    'the first sample in the data.  
                    If m_YAxis(i).Scale.FormatStyle = FormatStyles.fsDateTime Then
                        typYScale(lTempScaleIndex).Properties.dMin = AbsMinY(i)
                        typYScale(lTempScaleIndex).Properties.dMax = AbsMaxY(i)
                    Else
                        'Expand the limits of all axes other than the time axis by 5% to avoid having
                        'any of the data plotted on the absolute axes min and max.
                        If AbsMinY(i) > 0 Then
                            typYScale(lTempScaleIndex).Properties.dMin = AbsMinY(i) * 0.95
                        Else
                            typYScale(lTempScaleIndex).Properties.dMin = AbsMinY(i) * 1.05
                        End If
                        If AbsMaxY(i) > 0 Then
                            typYScale(lTempScaleIndex).Properties.dMax = AbsMaxY(i) * 1.05
                        Else
                            typYScale(lTempScaleIndex).Properties.dMax = AbsMaxY(i) * 0.95
                        End If
                    End If
                    typYScale(lTempScaleIndex).Properties.dMinScroll = typYScale(lTempScaleIndex).Properties.dMin
                    typYScale(lTempScaleIndex).Properties.dMaxScroll = typYScale(lTempScaleIndex).Properties.dMax
                    typYScale(lTempScaleIndex).Properties.bLog = YLogScale(i)
                Else
                    gstrErrLastAction = "Set manual abs min and max"
                    With m_YAxis(i).Scale
                        dMinVal = .ScaleManualMin
                        dMaxVal = .ScaleManualMax
                        dScaleFactor = .ScaleFactor
                    End With
                    lTempScaleIndex = i

                    'Update the AbsMinY and AbsMaxY values to the Y axis scale to trigger the reinitialization of the
                    'CurSectionY values.
                    typYScale(lTempScaleIndex).Properties.dMin = dMinVal * dScaleFactor
                    typYScale(lTempScaleIndex).Properties.dMax = dMaxVal * dScaleFactor
                    typYScale(lTempScaleIndex).Properties.dMinScroll = typYScale(lTempScaleIndex).Properties.dMin
                    typYScale(lTempScaleIndex).Properties.dMaxScroll = typYScale(lTempScaleIndex).Properties.dMax
                    typYScale(lTempScaleIndex).Properties.bLog = YLogScale(i)
                End If

                gstrErrLastAction = "GenerateYScale " & i
                'Verify that ymin is less than ymax and ymin is not equal to ymax
                EnsureValidMinMax(typYScale(i).Properties)

                GenerateYScale(i)
            Next i

            ' AbsMinY/AbsMaxY end up holding the final display limits of each Y scale.
            For i = 0 To m_NumYScales - 1
                lTempScaleIndex = i

                'Update the Y Axis Limits
                AbsMinY(i) = typYScale(lTempScaleIndex).Properties.dMin
                AbsMaxY(i) = typYScale(lTempScaleIndex).Properties.dMax
            Next i
        Catch myException As Exception
            ' Reports the method name, the message and the last recorded step. The flag is then
            ' raised so that later reports in the same pass carry it. ToolBarButtonClick clears it
            ' again at its start.
            m_LogEvent.ErrHandling("CalculateAbsXY", myException.Message, gstrErrLastAction, gbPrevErrEncountered)
            If Not gbPrevErrEncountered Then gbPrevErrEncountered = True
        End Try
    End Sub
#Region "Button Click Methods"

    ''' <summary>
    ''' Dispatches a toolbar index to its action. Crosshairs, zoom and pan are modes: choosing one
    ''' clears the others and toggles its own state. Each mode branch ends by syncing the toolbar's
    ''' pressed states, redrawing the toolbar image and invalidating the control so that it
    ''' repaints. Indices that match no Case do nothing beyond setting bToolbarButtonClicked.
    ''' </summary>
    Private Sub ToolBarButtonClick(ByVal toolbarButtonIdx As Integer)
        Dim iGraphIndex As Integer
        Try
            ' Resets the error breadcrumb and flag so that a failure during this click is reported
            ' as a fresh error.
            gstrErrLastAction = ""
            gbPrevErrEncountered = False

            bToolbarButtonClicked = True

            Select Case toolbarButtonIdx
                Case TOOLBAR_CROSSHAIRS_INDEX
                    ZoomSelect = False
                    ZoomOutAllSelect = False
                    PanSelect = False
                    'Select the crosshairs
                    If CrosshairsSelect Then
                        gstrErrLastAction = "Crosshairs unselect"
                        CrosshairsSelect = False
                        bCrosshairsUnSelected = True
                        ' Gives back the room selecting took for the Y value in the legend.
                        DisableCrosshairsNCoords(True)
                        RaiseEvent CrossHairsNotSelected()
                    Else
                        gstrErrLastAction = "CrosshairsSelect"
                        CrosshairsSelect = True
                        bCrosshairsSelected = True
                        ' The grids and plot are redrawn only when the crosshair Y value is shown
                        ' in a visible legend alongside the vertical line, because that display
                        ' changes the legend's layout.
                        If m_CrossHairs.YCoordInLegend And m_CrossHairs.VerticalVisible And m_Legend.Visible Then
                            gstrErrLastAction = "RedrawGridsNPlot"
                            RedrawGridsNPlot(RedrawGridNPlotOptions.optCrossHairsSelect)
                        End If
                        ' Places the new crosshair at the centre of the plot area of graph 0, or
                        ' of the first stacked graph when Y stacking is on. Example: gScaleLeft 50
                        ' and gScaleWidth 400 give XCrossHair 250.
                        iGraphIndex = 0
                        If m_YStacking Then iGraphIndex = FirstYStackIndex
                        XCrossHair = gScaleLeft + gScaleWidth / 2
                        YCrossHair = gScaleTop(iGraphIndex) + gScaleHeight(iGraphIndex) / 2
                        LastYIndex = iGraphIndex
                        RaiseEvent CrossHairsSelected()
                    End If
                    'Set the toolbar and chart button states.  Redraw the toolbar
                    m_Toolbar.Buttons.SetButtonPressedState(CrosshairsSelect, ZoomSelect, ZoomOutAllSelect, PanSelect)
                    UpdateToolbarImage()
                    Me.Invalidate()
                Case TOOLBAR_ZOOMINOUT_INDEX
                    PanSelect = False
                    ZoomOutAllSelect = False
                    'Select the zoom button
                    If ZoomSelect Then
                        ZoomSelect = False
                    Else
                        ZoomSelect = True
                    End If

                    ' Choosing zoom while crosshairs are on switches the crosshairs off. This
                    ' raises bZoomInSelected rather than bCrosshairsUnSelected, so downstream code
                    ' can tell the two transitions apart.
                    If CrosshairsSelect Then
                        CrosshairsSelect = False
                        bZoomInSelected = True
                        DisableCrosshairsNCoords(True)
                        RaiseEvent CrossHairsNotSelected()
                    End If

                    'Set the toolbar and chart button states.  Redraw the toolbar
                    m_Toolbar.Buttons.SetButtonPressedState(CrosshairsSelect, ZoomSelect, ZoomOutAllSelect, PanSelect)
                    UpdateToolbarImage()
                    Me.Invalidate()
                ' Zoom-out-all is handled entirely by SetToolbarZoomOutAll, without the toggle and
                ' state sync used by the other modes.
                Case TOOLBAR_ZOOMOUTALL_INDEX
                    SetToolbarZoomOutAll()
                Case TOOLBAR_PAN_INDEX
                    'Select the pan button
                    If m_Toolbar.Buttons.PanEnabled Then
                        ZoomSelect = False
                        ZoomOutAllSelect = False
                        If PanSelect Then
                            PanSelect = False
                        Else
                            PanSelect = True
                        End If
                        If CrosshairsSelect Then
                            CrosshairsSelect = False
                            bCrosshairsUnSelected = True
                            DisableCrosshairsNCoords(True)
                            RaiseEvent CrossHairsNotSelected()
                        End If
                        'Set the toolbar and chart button states.  Redraw the toolbar
                        m_Toolbar.Buttons.SetButtonPressedState(CrosshairsSelect, ZoomSelect, ZoomOutAllSelect, PanSelect)
                        UpdateToolbarImage()
                        Me.Invalidate()
                    End If
                ' The event is raised first so that the host can act. The built-in save runs only
                ' when m_OverrideSaveImageButton is off. Export and print follow the same pattern
                ' with their own override flags.
                Case TOOLBAR_SAVEIMAGE_INDEX
                    RaiseEvent SaveImageButtonSelected()
                    If Not (m_OverrideSaveImageButton) Then SaveImageSelected()
                Case TOOLBAR_EXPORTDATA_INDEX
                    RaiseEvent ExportDataButtonSelected()
                    If Not (m_OverrideExportDataButton) Then
                        ExportChartData()
                    End If
                ' Page setup and print preview have no override flag, so the built-in dialog
                ' always runs after the event.
                Case TOOLBAR_PAGESETUP_INDEX
                    RaiseEvent PageSetupButtonSelected()
                    PageSetup()
                Case TOOLBAR_PRINTPREVIEW_INDEX
                    RaiseEvent PrintPreviewButtonSelected()
                    PrintPreview()
                Case TOOLBAR_PRINTCHART_INDEX
                    RaiseEvent PrintButtonSelected()
                    If Not (m_OverridePrintButton) Then
                        PrintChart()
                    End If
            End Select

        Catch myException As Exception
            m_LogEvent.ErrHandling("ToolBarButtonClick", myException.Message, gstrErrLastAction, gbPrevErrEncountered)
            If Not gbPrevErrEncountered Then gbPrevErrEncountered = True
        End Try
    End Sub
#End Region
#Region "Draw Methods"
    ''' <summary>
    ''' Rebuilds the off-screen bitmaps at the current client size and paints the chart background
    ''' into gBitmap. The area taken by a visible toolbar is excluded from the painted rectangle.
    ''' gGraphics is rebound to the new gBitmap, so drawing code that runs afterwards draws onto the
    ''' fresh image.
    ''' </summary>
    Private Sub ClearChartImage()
        Dim XLoc As Integer, YLoc As Integer
        Dim rWidth As Integer, rHeight As Integer
        Dim myLinBrush As System.Drawing.Drawing2D.LinearGradientBrush
        Dim myLinGradientMode As System.Drawing.Drawing2D.LinearGradientMode
        Dim myPathGradientBrush As System.Drawing.Drawing2D.PathGradientBrush
        Dim colors() As Color
        Dim points() As PointF
        Dim myColor() As Color
        Dim path As System.Drawing.Drawing2D.GraphicsPath
        Dim pthGrBrush As System.Drawing.Drawing2D.PathGradientBrush

        Try
            gstrErrLastAction = "Dispose"

            ' The old bitmaps are disposed before being replaced, so their resources are released
            ' on every call. Both must already exist when this runs.
            gBitmap.Dispose()
            gZoomWindowBitmap.Dispose()

            gstrErrLastAction = "Create Bitmaps"
            gBitmap = New Bitmap(Me.ClientRectangle.Width, Me.ClientRectangle.Height)
            gZoomWindowBitmap = New Bitmap(Me.ClientRectangle.Width, Me.ClientRectangle.Height)

            gGraphics = Graphics.FromImage(gBitmap)

            gMyRectangle.X = 0
            gMyRectangle.Y = 0
            gMyRectangle.Width = Me.ClientRectangle.Width
            gMyRectangle.Height = Me.ClientRectangle.Height

            ' Shrinks the paint rectangle away from a docked toolbar. For top and left docking it
            ' starts one pixel inside the toolbar and is one pixel larger. Example: a client
            ' height of 300 and a top toolbar 25 high give Y 24 and Height 276, so the rectangle
            ' still ends at 300. For right and bottom docking only the size is reduced.
            With m_Toolbar
                If .Visible Then
                    Select Case .Dock
                        Case PositionOptions.poTop
                            gMyRectangle.Y = .Height - 1
                            gMyRectangle.Height = Me.ClientRectangle.Height - .Height + 1

                        Case PositionOptions.poLeft
                            gMyRectangle.X = .Width - 1
                            gMyRectangle.Width = Me.ClientRectangle.Width - .Width + 1

                        Case PositionOptions.poRight
                            gMyRectangle.Width = Me.ClientRectangle.Width - .Width

                        Case PositionOptions.poBottom
                            gMyRectangle.Height = Me.ClientRectangle.Height - .Height

                    End Select
                End If
            End With

            XLoc = gMyRectangle.X
            YLoc = gMyRectangle.Y
            rWidth = gMyRectangle.Width
            rHeight = gMyRectangle.Height

            'Don't paint the entire bitmap if the rectangle width or height is zero
            If (rWidth = 0) Or (rHeight = 0) Then Exit Sub

            If m_Gradient.GradientOption = GradientOptions.goCustom Then
                gstrErrLastAction = "Draw Gradient"
                With m_Gradient
                    Select Case .Orientation
                        ' Builds a closed five-point outline of the rectangle for a path gradient.
                        ' EndColor sits at the centre and the single StartColor surround colour is
                        ' applied to every edge point, giving a gradient that fades from the
                        ' centre outward to the edges.
                        Case OrientationOptions.ooRectangular
                            ReDim colors(0)
                            colors(0) = .StartColor

                            ReDim points(4)
                            points(0) = New PointF(XLoc, YLoc)
                            points(1) = New PointF(XLoc, YLoc + rHeight)
                            points(2) = New PointF(XLoc + rWidth, YLoc + rHeight)
                            points(3) = New PointF(XLoc + rWidth, YLoc)
                            points(4) = New PointF(XLoc, YLoc)

                            myPathGradientBrush = New Drawing2D.PathGradientBrush(points)
                            myPathGradientBrush.CenterColor = .EndColor

                            myPathGradientBrush.CenterPoint = New PointF(XLoc + rWidth / 2, YLoc + rHeight / 2)
                            myPathGradientBrush.SurroundColors = colors
                            gGraphics.FillRectangle(myPathGradientBrush, gMyRectangle)
                            myPathGradientBrush.Dispose()

                        Case OrientationOptions.ooCircular
                            ' The ellipse extends 100 pixels beyond the control on every side so
                            ' that the radial gradient covers most of the rectangle. A path
                            ' gradient paints nothing outside its path, so the solid StartColor
                            ' fill first covers the corners the ellipse misses.
                            path = New System.Drawing.Drawing2D.GraphicsPath()
                            path.AddEllipse(-100, -100, Me.ClientRectangle.Width + 200, Me.ClientRectangle.Height + 200)

                            pthGrBrush = New System.Drawing.Drawing2D.PathGradientBrush(path)

                            ReDim myColor(0)
                            myColor(0) = .StartColor
                            pthGrBrush.CenterColor = .EndColor
                            pthGrBrush.SurroundColors = myColor

                            gMySolidBrush.Color = .StartColor
                            gGraphics.FillRectangle(gMySolidBrush, gMyRectangle)

                            gGraphics.FillRectangle(pthGrBrush, gMyRectangle)

                            pthGrBrush.Dispose()
                            path.Dispose()
                        Case Else
                            ' The Orientation value is cast directly to LinearGradientMode, so the
                            ' remaining orientation options are read as that enum's values.
                            myLinGradientMode = CType(.Orientation, System.Drawing.Drawing2D.LinearGradientMode)
                            myLinBrush = New Drawing2D.LinearGradientBrush(gMyRectangle, .StartColor, .EndColor, myLinGradientMode)
                            gGraphics.FillRectangle(myLinBrush, gMyRectangle)
                            myLinBrush.Dispose()
                    End Select
                End With
            Else
                gstrErrLastAction = "Draw BackColor"
                ' Without a custom gradient, the whole bitmap is cleared to m_BackColor, including
                ' the area behind the toolbar.
                gGraphics.Clear(m_BackColor)
            End If
        Catch myException As Exception
            m_LogEvent.ErrHandling("ClearChartImage", myException.Message, gstrErrLastAction, gbPrevErrEncountered)
            If Not gbPrevErrEncountered Then gbPrevErrEncountered = True
        End Try
    End Sub
#End Region
    ''' <summary>
    ''' Sets the height of an X scale's label area. A stored dScaleWidth of zero marks a new scale
    ''' whose height is computed from its fonts. Otherwise the stored size is reused, converted by
    ''' CInt, which rounds.
    ''' </summary>
    Private Sub CalcXScaleHeight(ByVal iScale As Integer)
        Dim i As Integer, lLabelLines As Integer

        If typXScale(iScale).Properties.dScaleWidth = 0 Then 'this is a new scale so calculate its size
            ' The height is 8 pixels plus one line of the scale font, plus one label-font line per
            ' label line: none when there is no label text, and two when the text contains vbCrLf.
            ' More than one line break still counts as two lines. Example: scale font 13, label
            ' font 15 and a two-line label give 8 + 13 + 30 = 51.
            i = 8 + typXScale(iScale).Properties.ScaleFont.Height

            lLabelLines = 0
            If typXScale(iScale).Properties.Label.LabelText <> "" Then
                lLabelLines = 1
                If InStr(typXScale(iScale).Properties.Label.LabelText, vbCrLf) > 0 Then lLabelLines = 2
            End If

            i = i + typXScale(iScale).Properties.Label.LabelFont.Height * lLabelLines
            XScaleNLabel(iScale).Height = i
        Else
            XScaleNLabel(iScale).Height = CInt(typXScale(iScale).Properties.dScaleWidth)
        End If
    End Sub
    ''' <summary>
    ''' Chooses the log or linear width calculation from the scale's bLog property, which
    ''' CalculateAbsXY copies from YLogScale.
    ''' </summary>
    Private Sub CalcYScaleWidth(ByVal iScale As Integer)
        If typYScale(iScale).Properties.bLog = True Then
            CalcYScaleWidthLog(iScale)
        Else
            CalcYScaleWidthLinear(iScale)
        End If
    End Sub

End Class
