Imports System.ComponentModel

''' <summary>
''' XYChartNETCtl class
''' A component to display XY data sets.
''' </summary>
Partial Public Class XYChartNETCtl
    Inherits System.Windows.Forms.UserControl


    ''' <summary>
    ''' XScaleDoubleClick event - triggered when the user double-clicks the x scale strip at the
    ''' bottom of the plot
    ''' </summary>
    Public Event XScaleDoubleClick As XScaleDoubleClickEventHandler


    ''' <summary>
    ''' XScaleMouseDown event - triggered when the user presses the mouse down the
    ''' x scale strip at the bottom of the plot
    ''' </summary>
    Public Event XScaleMouseDown As XScaleMouseDownEventHandler


    ''' <summary>
    ''' XScaleMouseUp event - triggered when the mouse button is released
    ''' </summary>
    Public Event XScaleMouseUp As XScaleMouseUpEventHandler


    ''' <summary>
    ''' XScaleMouseMove event - triggered when the mouse is moving
    ''' </summary>
    Public Event XScaleMouseMove As XScaleMouseMoveEventHandler

#Region " Toolbar events "

    ''' <summary>
    ''' SaveImageButtonSelected event - triggered when the user clicks the toolbar save image button
    ''' </summary>
    Public Event SaveImageButtonSelected As SaveImageButtonSelectedEventHandler


    ''' <summary>
    ''' ExportDataButtonSelected event - triggered when the user clicks the toolbar export data button
    ''' </summary>
    Public Event ExportDataButtonSelected As ExportDataButtonSelectedEventHandler

    ''' <summary>
    ''' PageSetupButtonSelected event - triggered when the user clicks the toolbar page setup button
    ''' </summary>
    Public Event PageSetupButtonSelected As PageSetupButtonSelectedEventHandler

    ''' <summary>
    ''' PrintPreviewButtonSelected event - triggered when the user clicks the toolbar print preview button
    ''' </summary>
    Public Event PrintPreviewButtonSelected As PrintPreviewButtonSelectedEventHandler

    ''' <summary>
    ''' PrintButtonSelected event - triggered when the user clicks the toolbar print button
    ''' </summary>
    Public Event PrintButtonSelected As PrintButtonSelectedEventHandler

#End Region

#Region " Print events "

    ''' <summary>
    ''' DrawProfile event - this event is triggered when you draw each profile
    ''' </summary>
    Public Event DrawProfile As DrawProfileEventHandler

    ''' <summary>
    ''' DrawProfilesDone event - triggered when the profiles are finished drawing
    ''' </summary>
    Public Event DrawProfilesDone As DrawProfilesDoneEventHandler

    ''' <summary>
    ''' DrawGridLines event - triggered when the grid lines are drawn
    ''' </summary>
    Public Event DrawGridLines As DrawGridLinesEventHandler

#End Region



    ''' <summary>
    ''' Sentinel for "no value", just under Double.MaxValue. Test for it by comparing with this
    ''' constant, not with Double.MaxValue, because the two differ.
    ''' </summary>
    Private Const cNULLDATA As Double = 1.79E+308
    Private Const cLEGENDPROFILEPAD As Integer = 13

    'Y STACK VARIABLES FOLLOW:
    ' Stuff properties
    Private m_XAxis(99) As XSCALEPROP
    ''' <summary>
    ''' VB array bounds are upper bounds, so each of these per-axis arrays holds 100 entries,
    ''' indexed 0 to 99. The same holds for every (99) array below.
    ''' </summary>
    Private m_YAxis(99) As YSCALEPROP
    Private m_YStack(99) As C_YStack
    Private m_OldYStackVisible(99) As Boolean

    ''' <summary>
    ''' Handlers declared with Handles on these fields follow whatever object is assigned.
    ''' Assigning a new instance unhooks the old one and hooks the new one.
    ''' </summary>
    Private WithEvents m_Toolbar As C_Toolbar
    Private WithEvents m_Scrollbars As C_Scrollbar
    Private WithEvents m_Trend As C_Trend
    Private WithEvents m_PrintSettings As C_PrintSettings

    Private gScaleHeight(99) As Integer, gScaleTop(99) As Integer

    Private XScaleNLabel(99) As OBJPOSITION, YScaleNLabel(99) As OBJPOSITION, GraphPicture(99) As OBJPOSITION

    ''' <summary>
    ''' The bound of 8 gives nine entries, indexed 0 to 8.
    ''' </summary>
    Private ToolbarButtonVisible(TOOLBAR_UBOUND_INDEX) As Boolean
    Private ToolbarHoverTimer As New Timer

    ''' <summary>
    ''' Starts at cNULLDATA, meaning no crosshair X value has been set.
    ''' </summary>
    Private XCrossHairValue As Double = cNULLDATA
    Private ZoomRectangle As New Rectangle
    Private AbsMaxX(99) As Double, AbsMinX(99) As Double, AbsMaxY(99) As Double, AbsMinY(99) As Double
    Private MaxX(99) As Double, MinX(99) As Double, MaxY(99) As Double, MinY(99) As Double
    Private MinLogX(99) As Double, MaxLogX(99) As Double, MinLogY(99) As Double, MaxLogY(99) As Double
    Private XGridSpan(99) As Double, YGridSpan(99) As Double
    Private XGridFactor(99) As Double, YGridFactor(99) As Double
    Private NumDecimalsX(99) As Integer, NumDecimalsY(99) As Integer
    Private YLogScale(99) As Boolean, XLogScale(99) As Boolean
    Private YInvertScale(99) As Boolean, XInvertScale(99) As Boolean
    Private ArrYStacks(99) As Boolean
    Private ArrYScalesYStack(99) As Integer
    Private ArrYStackYScaleStart(99) As Integer
    Private ArrGapSpacing(99) As Integer
    Private VScrollArray As New ArrayList
    Private typYScale(99) As typSCALE
    Private typXScale(99) As typSCALE
    Private XValForProfile(99) As Double

    Dim dlgAboutForm As New dlgAbout, dlgAboutTrialForm As New dlgAboutTrial

    Private bInitDone As Boolean = False
    Private bInToolbarHover As Boolean = False
    Private bInToolbarHovered As Boolean = False
    Private bInToolbarMouseDown As Boolean = False

    Private OldXScaleMode(99) As ScaleModes
    Private OldXMin(99) As Double
    Private OldXMax(99) As Double
    Private OldYScaleMode(99) As ScaleModes
    Private OldYMin(99) As Double
    Private OldYMax(99) As Double


#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' LicenseManager.Validate throws a LicenseException when no valid license is granted, so
    ''' construction stops before the paint styles and InitProperties defaults are applied.
    ''' UserPaint, AllPaintingInWmPaint and DoubleBuffer together make all drawing go through
    ''' OnPaint into an off-screen buffer, with no separate background erase.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        ' Call the component designer.
        InitializeComponent()

        ' Retrieve the context of the license for the object
        ControlLicense = LicenseManager.Validate(GetType(XYChartNETCtl), Me)


        ' Add any initialization after the InitializeComponent() call

        Me.SetStyle(System.Windows.Forms.ControlStyles.UserPaint Or _
            System.Windows.Forms.ControlStyles.AllPaintingInWmPaint Or _
            System.Windows.Forms.ControlStyles.DoubleBuffer, True)


        ' Defaults.
        InitProperties()

        ' The hover timer shows the toolbar tooltips; shown or hidden toolbar buttons need a new
        ' layout (Buttons is no WithEvents field, so it is joined here).
        AddHandler ToolbarHoverTimer.Tick, AddressOf ToolbarHover
        AddHandler m_Toolbar.Buttons.ButtonStateChange, AddressOf ToolbarButtons_ButtonStateChange

    End Sub

    ' UserControl overrides dispose to clean up the component list.

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If

        ' Release the control license
        If Not (ControlLicense Is Nothing) Then
            ' This runs whether or not disposing is True, so the license is also released on
            ' the finalizer path.
            ControlLicense.Dispose()
            ' Clearing the field makes a second Dispose call skip the license instead of
            ' disposing it twice.
            ControlLicense = Nothing
        End If

        ' The base class is disposed last, after this control's own resources are released.
        MyBase.Dispose(disposing)
    End Sub

    ' Required by the Windows Form Designer


    ' NOTE: The following procedure is required by the Windows Form Designer
    ' It can be modified using the Windows Form Designer.  
    ' Do not modify it using the code editor.

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(XYChartNETCtl))
        Me.HScroll1 = New System.Windows.Forms.HScrollBar
        Me.SaveFileDialog = New System.Windows.Forms.SaveFileDialog
        Me.PrintDialog = New System.Windows.Forms.PrintDialog
        Me.PrintDocument = New System.Drawing.Printing.PrintDocument
        Me.PageSetupDialog = New System.Windows.Forms.PageSetupDialog
        Me.PrintPreviewDialog = New System.Windows.Forms.PrintPreviewDialog
        Me.LegendScrollbar = New System.Windows.Forms.VScrollBar
        Me.SuspendLayout()
        '
        'HScroll1
        '
        Me.HScroll1.CausesValidation = False
        Me.HScroll1.Location = New System.Drawing.Point(13, 46)
        Me.HScroll1.Name = "HScroll1"
        Me.HScroll1.Size = New System.Drawing.Size(80, 16)
        Me.HScroll1.TabIndex = 3
        Me.HScroll1.Visible = False
        '
        'PrintDialog
        '
        Me.PrintDialog.AllowPrintToFile = False
        Me.PrintDialog.Document = Me.PrintDocument
        '
        'PageSetupDialog
        '
        Me.PageSetupDialog.Document = Me.PrintDocument
        '
        'PrintPreviewDialog
        '
        Me.PrintPreviewDialog.AutoScrollMargin = New System.Drawing.Size(0, 0)
        Me.PrintPreviewDialog.AutoScrollMinSize = New System.Drawing.Size(0, 0)
        Me.PrintPreviewDialog.ClientSize = New System.Drawing.Size(400, 300)
        Me.PrintPreviewDialog.Document = Me.PrintDocument
        Me.PrintPreviewDialog.Enabled = True
        Me.PrintPreviewDialog.Icon = CType(resources.GetObject("PrintPreviewDialog.Icon"), System.Drawing.Icon)
        Me.PrintPreviewDialog.Location = New System.Drawing.Point(780, 17)
        Me.PrintPreviewDialog.MinimumSize = New System.Drawing.Size(375, 250)
        Me.PrintPreviewDialog.Name = "PrintPreviewDialog"
        Me.PrintPreviewDialog.TransparencyKey = System.Drawing.Color.Empty
        Me.PrintPreviewDialog.Visible = False
        '
        'LegendScrollbar
        '
        Me.LegendScrollbar.CausesValidation = False
        Me.LegendScrollbar.Location = New System.Drawing.Point(109, 13)
        Me.LegendScrollbar.Name = "LegendScrollbar"
        Me.LegendScrollbar.Size = New System.Drawing.Size(13, 50)
        Me.LegendScrollbar.TabIndex = 21
        Me.LegendScrollbar.Visible = False
        '
        'XYChartNETCtl
        '
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CausesValidation = False
        Me.Controls.Add(Me.LegendScrollbar)
        Me.Controls.Add(Me.HScroll1)
        Me.Name = "XYChartNETCtl"
        Me.Size = New System.Drawing.Size(139, 78)
        Me.ResumeLayout(False)

    End Sub

#End Region

#Region " DebugID tag methods for testing "

    Public Function GetVersionString() As String
        ' Returns the assembly version in the form Major.Minor followed by the edition name.
        Dim sTagString As String = ""

        sTagString = Me.GetType().Assembly.GetName.Version.Major.ToString + "." + Me.GetType().Assembly.GetName.Version.Minor.ToString

        sTagString = sTagString & " Professional"

        Return sTagString

    End Function

    Public Function GetVersionMajor() As Integer
        Return Me.GetType().Assembly.GetName.Version.Major

    End Function

    Public Function GetVersionMinor() As Integer
        Return Me.GetType().Assembly.GetName.Version.Minor

    End Function


#End Region

End Class ' XYChartNETCtl
