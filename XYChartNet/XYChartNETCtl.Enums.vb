' Declares the types shared by the partial XYChartNETCtl user control: delegate signatures for its
' events, option enums for its public settings, and structures that group grid, scale and label
' settings with their scale results. Option Strict Off lets this file use implicit narrowing and
' late-bound conversions. Most enums number from zero, but StyleOptions, WidthOptions,
' PrintOrientationOptions and UserControlEvents start at 1, so their default zero value matches no
' named member.
Option Strict Off
Imports System.Drawing.Imaging
Imports System.ComponentModel.Design.Serialization
Imports System.CodeDom
Imports System.Drawing.Printing
Imports System.Drawing.Drawing2D
Imports System.ComponentModel.Design
Imports System

Partial Public Class XYChartNETCtl
    Inherits System.Windows.Forms.UserControl


    ''' <summary>
    ''' The zoom, button, resize and XScroll delegates take no arguments, so handlers must query the
    ''' control for any state they need.
    ''' </summary>
    Public Delegate Sub ZoomInSelectedEventHandler()
    Public Delegate Sub ZoomInCompleteEventHandler()
    Public Delegate Sub ZoomOutSelectedEventHandler()
    Public Delegate Sub ZoomOutCompleteEventHandler()
    Public Delegate Sub ZoomOutAllSelectedEventHandler()
    Public Delegate Sub ZoomOutAllCompleteEventHandler()

    Public Delegate Sub PrintButtonSelectedEventHandler()
    Public Delegate Sub PrintPreviewButtonSelectedEventHandler()
    Public Delegate Sub SaveImageButtonSelectedEventHandler()

    Public Delegate Sub ResizeEventHandler()
    Public Delegate Sub XScrollEventHandler()
    ''' <summary>
    ''' Unlike XScroll, the vertical scroll event passes an Integer index.
    ''' </summary>
    Public Delegate Sub YScrollEventHandler(ByVal Index As Integer)

    ''' <summary>
    ''' Click and double-click handlers on scales receive an index plus the xPos and yPos values.
    ''' </summary>
    Public Delegate Sub YScaleClickEventHandler(ByVal Index As Integer, ByVal xPos As Integer, ByVal yPos As Integer)
    Public Delegate Sub YScaleDoubleClickEventHandler(ByVal Index As Integer, ByVal xPos As Integer, ByVal yPos As Integer)
    ''' <summary>
    ''' The mouse-down, mouse-up and mouse-move variants add the MouseButtons value ahead of the
    ''' same index and position arguments.
    ''' </summary>
    Public Delegate Sub YScaleMouseDownEventHandler(ByVal Button As MouseButtons, ByVal Index As Integer, ByVal xPos As Integer, ByVal yPos As Integer)
    Public Delegate Sub YScaleMouseUpEventHandler(ByVal Button As MouseButtons, ByVal Index As Integer, ByVal xPos As Integer, ByVal yPos As Integer)
    Public Delegate Sub YScaleMouseMoveEventHandler(ByVal Button As MouseButtons, ByVal Index As Integer, ByVal xPos As Integer, ByVal yPos As Integer)

    Public Delegate Sub XScaleClickEventHandler(ByVal Index As Integer, ByVal xPos As Integer, ByVal yPos As Integer)
    Public Delegate Sub XScaleDoubleClickEventHandler(ByVal Index As Integer, ByVal xPos As Integer, ByVal yPos As Integer)
    Public Delegate Sub XScaleMouseDownEventHandler(ByVal Button As MouseButtons, ByVal Index As Integer, ByVal xPos As Integer, ByVal yPos As Integer)
    Public Delegate Sub XScaleMouseUpEventHandler(ByVal Button As MouseButtons, ByVal Index As Integer, ByVal xPos As Integer, ByVal yPos As Integer)
    Public Delegate Sub XScaleMouseMoveEventHandler(ByVal Button As MouseButtons, ByVal Index As Integer, ByVal xPos As Integer, ByVal yPos As Integer)

    ''' <summary>
    ''' Same argument shape as the scale mouse handlers, for mouse-up over the plot.
    ''' </summary>
    Public Delegate Sub PlotMouseUpEventHandler(ByVal Button As MouseButtons, ByVal Index As Integer, ByVal xPos As Integer, ByVal yPos As Integer)

    Public Enum ScaleModes
        smAuto
        smManual
    End Enum

    Public Enum TrendStartOptions
        tsoRight
        tsoLeft
    End Enum


    ''' <summary>
    ''' soSolid is 1 and soDashDotDot is 5; a value of 0 names no style.
    ''' </summary>
    Public Enum StyleOptions
        soSolid = 1
        soDash
        soDot
        soDashDot
        soDashDotDot
    End Enum


    Public Enum RLPositionOptions
        rlRight
        rlLeft
    End Enum



    ''' <summary>
    ''' Numbered from 1, so each member's value equals the point count in its name, e.g.
    ''' woThreePoint is 3.
    ''' </summary>
    Public Enum WidthOptions
        woOnePoint = 1
        woTwoPoint
        woThreePoint
        woFourPoint
        woFivePoint
    End Enum


    ''' <summary>
    ''' Values run poTop 0, poLeft 1, poRight 2, poBottom 3.
    ''' </summary>
    Public Enum PositionOptions
        poTop
        poLeft
        poRight
        poBottom
    End Enum

    Public Enum ScalePositionOptions
        spLeftOrBottom
        spRightOrTop
    End Enum

    Public Enum ScaleTypes
        stLinear
        stLog
    End Enum

    ''' <summary>
    ''' Numbered 1 and 2, so an uninitialised value of 0 is neither orientation.
    ''' </summary>
    Public Enum PrintOrientationOptions
        poPortrait = 1
        poLandscape
    End Enum


    Public Structure XSCALEPROP
        Dim Grid As C_Line
        Dim Scale As C_Scale
    End Structure

    ''' <summary>
    ''' Identical to XSCALEPROP except that Scale is a C_YScale rather than a C_Scale.
    ''' </summary>
    Public Structure YSCALEPROP
        Dim Grid As C_Line
        Dim Scale As C_YScale
    End Structure

    ''' <summary>
    ''' NumProfile is kept alongside Profile, which starts as Nothing until it is dimensioned.
    ''' </summary>
    Private Structure YSCALEAXIS
        Dim NumProfile As Integer
        Dim Profile() As PROFILEPROP
    End Structure

    Friend Structure typLABEL
        Dim LabelText As String
        Dim LabelFont As Font
        Dim LabelColor As Color
    End Structure

    ''' <summary>
    ''' Being a Structure, assigning it copies every field, but the Font members still refer to the
    ''' same Font objects.
    ''' </summary>
    Friend Structure typSCALEPROPERTIES
        Dim bVisible As Boolean
        Dim bLog As Boolean
        Dim bDateTime As Boolean
        Dim tDateTimeFormat As String
        Dim tNumericFormat As String
        Dim bFreezeScale As Boolean
        Dim dTickLabelSpacing As Double
        Dim dScaleInterval As Double
        Dim dScaleWidth As Double
        Dim dMax As Double
        Dim dMin As Double
        Dim dMaxScroll As Double
        Dim dMinScroll As Double
        Dim bAlignRightTop As Boolean
        Dim Label As typLABEL
        Dim LabelVertical As typLABEL
        Dim ScaleFont As Font
        Dim ScaleColor As Color
        Dim xScaleOffset As Integer
        Dim xLabelOffset As Integer
    End Structure

    ''' <summary>
    ''' Linear and log fields sit side by side, so one value can hold both forms of a scale's
    ''' results.
    ''' </summary>
    Friend Structure typSCALERESULTS
        Dim dMin As Double
        Dim dMax As Double
        Dim dAbsMin As Double
        Dim dAbsMax As Double
        Dim xNumMajorTicks As Integer
        Dim dScale As Double
        Dim dScalePixels As Double
        Dim dMinPosPixels As Double
        Dim dMaxPosPixels As Double

        Dim dLogMin As Double
        Dim dLogMax As Double
        Dim dLogAbsMin As Double
        Dim dLogAbsMax As Double
        Dim dLogScale As Double

    End Structure

    ''' <summary>
    ''' Modifying a typSCALE obtained from a property or function changes only the copy, so changes
    ''' must be written back.
    ''' </summary>
    Private Structure typSCALE
        Dim Properties As typSCALEPROPERTIES
        Dim Results As typSCALERESULTS
    End Structure

    Private Enum UserControlEvents
        ucClick = 1
        ucDoubleClick
        ucMouseDown
        ucMouseUp
        ucMouseMove
    End Enum

    ''' <summary>
    ''' Values run from optVScroll 0 to optPan 6 in declaration order.
    ''' </summary>
    Private Enum RedrawGridNPlotOptions
        optVScroll
        optHScroll
        optZoomIn
        optZoomOutAll
        optCrossHairsSelect
        optCrossHairsUnSelect
        optPan
    End Enum

End Class
