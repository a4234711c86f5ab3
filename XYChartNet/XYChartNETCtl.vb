' Declares the public events, fixed constants and private fields of a Windows Forms chart user
' control. The constants set the toolbar's button order and size, array size limits, and tick and
' spacing sizes in pixels. The fields hold the chart's settings objects, the GDI+ drawing objects,
' and the mouse, toolbar, zoom, pan and legend state. The class is partial, so every declaration
' here is visible to all other parts of the same class. Nothing here runs: each field holds its
' type's default (Nothing, zero or False) until some method assigns it.
#Region "Imports statements"

Imports System
Imports System.Windows.Forms
Imports System.Collections
Imports System.Drawing
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.Drawing.Printing
Imports Microsoft.Win32
Imports System.Resources

#End Region

#Disable Warning BC42105 ' Function doesn't return a value on all code paths
#Disable Warning BC42106 ' Not all code paths return a value

<ToolboxBitmap(GetType(XYChartNETCtl), "XY Chart NET Logo 16x16.bmp"), LicenseProviderAttribute(GetType(RegistryLicenseProvider))> _
Partial Public Class XYChartNETCtl
    Inherits System.Windows.Forms.UserControl

#Region "Events"

    ''' <summary>
    ''' Each event uses its own delegate type, so the signature a handler must match is set by that
    ''' delegate, not by the standard EventHandler.
    ''' </summary>
    Public Event CrossHairsSelected As CrossHairsSelectedEventHandler
    Public Event CrossHairsNotSelected As CrossHairsNotSelectedEventHandler
    Public Event CrossHairsMove As CrossHairsMoveEventHandler
    Public Event CrossHairsLeave As CrossHairsLeaveEventHandler
    Public Event ZoomInSelected As ZoomInSelectedEventHandler
    Public Event ZoomInComplete As ZoomInCompleteEventHandler
    Public Event ZoomOutSelected As ZoomOutSelectedEventHandler
    Public Event ZoomOutComplete As ZoomOutCompleteEventHandler
    Public Event ZoomOutAllSelected As ZoomOutAllSelectedEventHandler
    Public Event ZoomOutAllComplete As ZoomOutAllCompleteEventHandler
    Public Event XScroll As XScrollEventHandler
    Public Event YScroll As YScrollEventHandler
    ''' <summary>
    ''' Resize, Click and DoubleClick reuse names of events inherited from Control; a same-named
    ''' declaration hides the inherited one by name, so handlers bound through this class's type
    ''' attach to these events and not the base ones.
    ''' </summary>
    Public Event Resize As ResizeEventHandler
    Public Event Click As ClickEventHandler
    Public Event DoubleClick As DoubleClickEventHandler
    Public Event LegendClick As LegendClickEventHandler
    Public Event LegendDoubleClick As LegendDoubleClickEventHandler
    Public Event LegendMouseDown As LegendMouseDownEventHandler
    Public Event LegendMouseUp As LegendMouseUpEventHandler
    Public Event LegendMouseMove As LegendMouseMoveEventHandler
    Public Event PlotClick As PlotClickEventHandler
    Public Event PlotDoubleClick As PlotDoubleClickEventHandler
    Public Event PlotMouseDown As PlotMouseDownEventHandler
    Public Event PlotMouseUp As PlotMouseUpEventHandler
    Public Event PlotMouseMove As PlotMouseMoveEventHandler
    Public Event YScaleClick As YScaleClickEventHandler
    Public Event YScaleDoubleClick As YScaleDoubleClickEventHandler
    Public Event YScaleMouseDown As YScaleMouseDownEventHandler
    Public Event YScaleMouseUp As YScaleMouseUpEventHandler
    Public Event YScaleMouseMove As YScaleMouseMoveEventHandler
    Public Event XScaleClick As XScaleClickEventHandler

#End Region

#Region "Constants"

    'Trial
    Const VERSION_REGULAR As Integer = 0
    Const VERSION_5MIN_TRIAL As Integer = 4
    ''' <summary>
    ''' VERSION_TYPE equals VERSION_REGULAR (both 0), so any test of VERSION_TYPE against
    ''' VERSION_5MIN_TRIAL (4) is false as these constants stand.
    ''' </summary>
    Const VERSION_TYPE As Integer = 0
    ''' <summary>
    ''' Three distinct result codes, 0 to 2; callers compare against these names, so the values must
    ''' stay distinct.
    ''' </summary>
    Const VALIDATION_SUCCESS As Integer = 0
    Const VALIDATION_EXPIRED As Integer = 1
    Const VALIDATION_ERROR As Integer = 2
    Const TRIALNET_VERSION_DATA_VALUE As String = "Version Data"
    Const TRIALNET_EXP_MSG As String = "5 minute trial limit exceeded."

    'Error Logging
    Const LOGEVENT_REGKEY As String = "SYSTEM\CurrentControlSet\Services\Eventlog\XYChartNET"
    Const LOGEVENT_MAXSIZE_VALUE As String = "MaxSize"
    Const LOGEVENT_RETENTION_VALUE As String = "Retention"

    'Toolbar
    Const TOOLBAR_CROSSHAIRS_INDEX As Integer = 0
    Const TOOLBAR_ZOOMINOUT_INDEX As Integer = 1
    Const TOOLBAR_ZOOMOUTALL_INDEX As Integer = 2
    Const TOOLBAR_PAN_INDEX As Integer = 3
    Const TOOLBAR_SAVEIMAGE_INDEX As Integer = 4
    Const TOOLBAR_EXPORTDATA_INDEX As Integer = 5
    Const TOOLBAR_PAGESETUP_INDEX As Integer = 6
    Const TOOLBAR_PRINTPREVIEW_INDEX As Integer = 7
    Const TOOLBAR_PRINTCHART_INDEX As Integer = 8
    ''' <summary>
    ''' Button positions run 0 to 8 in this fixed order, and the upper bound is tied to the last
    ''' one, so a button added after PRINTCHART needs this constant moved to it.
    ''' </summary>
    Const TOOLBAR_UBOUND_INDEX As Integer = TOOLBAR_PRINTCHART_INDEX
    ''' <summary>
    ''' Buttons are 24 by 24 pixels with a 4-pixel pad.
    ''' </summary>
    Const TOOLBAR_BUTTON_WIDTH As Integer = 24
    Const TOOLBAR_BUTTON_HEIGHT As Integer = 24
    Const TOOLBAR_BUTTON_PAD As Integer = 4

    Const cMAX_NUMPROFILES As Integer = 250000
    Const cMAX_NUMSAMPLES As Integer = 1000000
    Const cMAX_AXISYSCALE As Integer = 100
    Const cMAX_AXISXSCALE As Integer = 100

    'Subtract 1 since the arrays are zero based.
    Const cUB_NUMPROFILES As Integer = cMAX_NUMPROFILES - 1
    ''' <summary>
    ''' Worked values: cUB_NUMPROFILES is 249999, cUB_NUMSAMPLES is 999999, and both axis bounds are
    ''' 99, so an array dimensioned with cUB_AXISYSCALE has 100 elements, indexes 0 to 99.
    ''' </summary>
    Const cUB_NUMSAMPLES As Integer = cMAX_NUMSAMPLES - 1
    Const cUB_AXISYSCALE As Integer = cMAX_AXISYSCALE - 1
    Const cUB_AXISXSCALE As Integer = cMAX_AXISXSCALE - 1

    Const cCONTROLSPADDING As Integer = 3 '3 pixels padding around all controls
    ''' <summary>
    ''' Major ticks (6 pixels) are drawn longer than minor ticks (4 pixels), so the two can be told
    ''' apart.
    ''' </summary>
    Const cXMAJORTICKLENGTH As Integer = 6
    Const cXMINORTICKLENGTH As Integer = 4
    Const cMAJORTICKTEXTGAP As Integer = 2 '2 pixels between tick and number label.
    Const cXSCALEVERTSPACING As Integer = 6 'Space between x-axis and x-axis numbers
    Const cYSCALEVERTSPACING As Integer = 6 'Space between y-axis major tick labels.
    Const cYSCALEHORIZSPACING As Integer = 6
    Const cLEGENDIMAGEWIDTH As Integer = 25

    Const cDATETIMEMAXALLOWEDVALUE As Double = 999999.99999
    Const cAUTOSCALEFACTOR As Double = 0.05
    Const cZOOMOUTALLFACTOR As Integer = 1
    ''' <summary>
    ''' &amp;H7FFFFFFF is 2147483647, the largest Integer, the same as Integer.MaxValue.
    ''' </summary>
    Const cINTEGER As Integer = &H7FFFFFFF

    ''' <summary>
    ''' &amp;HCC0020 is the GDI raster-operation code for a straight source-to-destination copy, as
    ''' passed to BitBlt.
    ''' </summary>
    Const SRCCOPY As Integer = &HCC0020

#End Region

#Region "XYChartNETCtl Property Member Data"

    ''' <summary>
    ''' Backing fields for the control's public settings; the object-typed ones are Nothing until
    ''' assigned, so reads before setup must allow for Nothing.
    ''' </summary>
    Private m_BackColor As System.Drawing.Color
    Private m_ZoomWindowColor As System.Drawing.Color
    Private m_OverrideSaveImageButton As Boolean
    Private m_OverrideExportDataButton As Boolean
    Private m_OverridePrintButton As Boolean
    Private m_Title As C_Title
    Private m_NumProfiles As Integer
    Private m_NumYStacks As Integer
    Private m_Border As C_Line
    Private m_Gradient As C_Gradient
    Private m_Plot As C_Plot
    Private m_CrossHairs As C_Crosshairs
    Private m_Legend As C_Legend
    ''' <summary>
    ''' Declared with no bounds, so m_Profile stays Nothing until it is ReDim'd; reading an element
    ''' before that raises a NullReferenceException.
    ''' </summary>
    Private m_Profile() As C_Profile

    ''' <summary>
    ''' Like m_Profile, this array has no bounds and is Nothing until ReDim'd.
    ''' </summary>
    Private m_ChartData() As PROFILEXYDATA
    Private m_Row As Integer
    Private m_Column As Integer
    Private m_Data As Double

#End Region

#Region "XYChartNETCtl Private Member Data"

    'Local variables within draw routines
    Private gCCWidth As Integer 'ChartControl Width
    Private gCCHeight As Integer 'ChartControl Height
    Private gPlotBorderThickness As Integer
    Private gChartBorderThickness As Integer
    Private gScaleWidth As Integer
    Private gScaleLeft As Integer

    ''' <summary>
    ''' These bitmaps, Graphics objects, pens and brushes are IDisposable GDI+ objects kept across
    ''' calls; replacing one without calling Dispose on the old one holds its native handle until
    ''' finalization.
    ''' </summary>
    Private gBitmap As System.Drawing.Bitmap
    Private gZoomWindowBitmap As System.Drawing.Bitmap
    Private gScaleGraphics As System.Drawing.Graphics
    Private gGraphics As System.Drawing.Graphics
    Private gMyStringFormat As System.Drawing.StringFormat
    Private gMyPen As System.Drawing.Pen
    Private gMyRectangle As System.Drawing.Rectangle
    Private gMyClipRegion As System.Drawing.RectangleF
    Private gMySolidBrush As System.Drawing.SolidBrush
    Private gMyTrialSolidBrush As System.Drawing.SolidBrush

    Private gMemImage As System.Drawing.Bitmap
    Private gDefaultFont, gTooltipFont As System.Drawing.Font
    Private gZoomInCursor, gZoomInBlackBackgroundCursor, gPanCursor As System.Windows.Forms.Cursor
    ''' <summary>
    ''' Ten Image fields declared in one statement, all Nothing until loaded.
    ''' </summary>
    Private gCrosshairs, gZoom, gZoomOutAll, gPan, gPanDisabled, gSaveImage, gExportData, gPageSetup, gPrintPreview, gPrintChart As System.Drawing.Image


    'Error handling
    Private gstrErrMsg As String

    Private TitleLabel As OBJPOSITION
    Private LegendView As OBJPOSITION
    Private LegendProfValWidth As Integer

    ''' <summary>
    ''' DateTime fields start at DateTime.MinValue, so an elapsed-time check made before one is set
    ''' measures from that value.
    ''' </summary>
    Private ToolbarHoverTime As DateTime

    Private XPosInUC As Integer
    Private YPosInUC As Integer
    Private XIndex As Integer
    Private YIndex As Integer
    ''' <summary>
    ''' Starts as MouseButtons.None (0) until a button is recorded.
    ''' </summary>
    Private MouseButtonIndex As MouseButtons
    Private ClickedProfileNum As Integer
    Private ClickedYScaleNum As Integer
    Private ToolbarPosIndex As Integer
    Private ToolbarButtonIndex As Integer
    Private PrevToolbarButtonIndex As Integer
    Private PreviousTime As DateTime
    Private CrossHairsLeftGraph As Boolean
    ''' <summary>
    ''' Integer counters and indexes here start at 0, which is also a valid index, so 0 alone does
    ''' not mean unset.
    ''' </summary>
    Private NumVisibleYScales As Integer
    Private LastYIndex As Integer

    Private XCrossHair As Double
    Private YCrossHair As Double
    Private YCrossHairValue As Double

    Private bPlotScrolled As Boolean
    ''' <summary>
    ''' Pan and zoom start positions are Integer while XPan and YPan are Double.
    ''' </summary>
    Private XPanStart As Integer
    Private XPan As Double
    Private YPanStart As Integer
    Private YPan As Double

    Private PanStarted As Boolean

    Private ZoomStartX As Integer
    Private ZoomStartY As Integer
    Private ZoomStarted As Boolean

    Private TrendStarted As Boolean

    'Arrays, defaulted by each axis to store the axis Scale Mode
    'and type of Scale it is to read.

    Private XScaleLargestOffset As Integer

    Private FirstYStackIndex As Integer
    Private LastYStackIndex As Integer

    Private LegendFont As System.Drawing.Font
    ''' <summary>
    ''' LegendDisplay and LegendRow have no bounds and are Nothing until ReDim'd, like m_Profile.
    ''' </summary>
    Private LegendDisplay() As YSCALEAXIS
    Private LegendRow() As LEGENDROWCONTENT
    Private TopRowIndex As Integer
    Private NumLegendRows As Integer
    Private NumLegendRowsPerPage As Integer

    'Trial

    Private ControlLicense As License
    ''' <summary>
    ''' Starts False, so the control is treated as non-trial until something sets it.
    ''' </summary>
    Private bTrialVersion As Boolean

    ''' <summary>
    ''' Every Boolean flag in this group starts False.
    ''' </summary>
    Private bRefresh As Boolean
    Private bRedraw As Boolean
    Private bToolbarButtonClicked As Boolean
    Private bCrosshairsSelected As Boolean
    Private bCrosshairsUnSelected As Boolean
    Private bZoomInSelected As Boolean
    Private bZoomOutAllSelected As Boolean
    Private bZoomOutAllRemCH As Boolean
    Private bScrollbarChanged As Boolean
    Private bHorizScrollbarEnabled As Boolean
    Private bVertScrollbarEnabled As Boolean
    Private bInPlotArea As Boolean
    Private bInYScaleArea As Boolean
    Private bInXScaleArea As Boolean
    Private bInLegendArea As Boolean
    Private bInToolbarArea As Boolean

    Private CrosshairsSelect As Boolean
    Private ZoomSelect As Boolean 'zoom in/out button
    Private ZoomOutAllSelect As Boolean
    Private PanSelect As Boolean

    Private DrawPlotPoints As Boolean
    Private CalcAbsXY As Boolean

    Private strDecimalSeparator As String

#End Region

#Region "XYChartNETCtl Component Objects"

    ''' <summary>
    ''' Declared WithEvents so Handles clauses in the class bind to these objects' events; assigning
    ''' a new object to one of these fields moves those handlers to the new object.
    ''' </summary>
    Friend WithEvents PrintDialog As System.Windows.Forms.PrintDialog
    Friend WithEvents SaveFileDialog As System.Windows.Forms.SaveFileDialog
    Friend WithEvents PrintDocument As System.Drawing.Printing.PrintDocument
    Friend WithEvents PageSetupDialog As System.Windows.Forms.PageSetupDialog
    Friend WithEvents PrintPreviewDialog As System.Windows.Forms.PrintPreviewDialog
    Friend WithEvents LegendScrollbar As System.Windows.Forms.VScrollBar
    ''' <summary>
    ''' Nothing until assigned; any code that disposes it has to check for Nothing first.
    ''' </summary>
    Private components As IContainer

#End Region


End Class

#Enable Warning BC42105 ' Function doesn't return a value on all code paths
#Enable Warning BC42106 ' Not all code paths return a value
