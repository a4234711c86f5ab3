<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormPlot
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormPlot))
        Me.XyChart = New XYChartNet.XYChartNETCtl()
        Me.BttnStartStop = New System.Windows.Forms.Button()
        Me.SavePlot = New System.Windows.Forms.SaveFileDialog()
        Me.SuspendLayout()
        '
        'XyChart
        '
        Me.XyChart.BackgroundImage = CType(resources.GetObject("XyChart.BackgroundImage"), System.Drawing.Image)
        Me.XyChart.Border.LineOption = XYChartNet.XYChartNETCtl.LineOptions.loNone
        Me.XyChart.CausesValidation = False
        Me.XyChart.Dock = System.Windows.Forms.DockStyle.Fill
        Me.XyChart.Location = New System.Drawing.Point(0, 0)
        Me.XyChart.LogEvent.CTRLInstName = "XYChartNETCtl1"
        Me.XyChart.LogEvent.FormName = "Form1"
        Me.XyChart.Name = "XyChart"
        Me.XyChart.Size = New System.Drawing.Size(661, 486)
        Me.XyChart.TabIndex = 0
        Me.XyChart.Title.Font = New System.Drawing.Font("Arial", 8.0!)
        '
        'BttnStartStop
        '
        Me.BttnStartStop.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BttnStartStop.BackColor = System.Drawing.Color.Red
        Me.BttnStartStop.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BttnStartStop.Location = New System.Drawing.Point(573, 0)
        Me.BttnStartStop.Name = "BttnStartStop"
        Me.BttnStartStop.Size = New System.Drawing.Size(88, 23)
        Me.BttnStartStop.TabIndex = 1
        Me.BttnStartStop.Text = My.Resources.Messages.START
        Me.BttnStartStop.UseVisualStyleBackColor = False
        '
        'FormPlot
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(661, 486)
        Me.Controls.Add(Me.BttnStartStop)
        Me.Controls.Add(Me.XyChart)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "FormPlot"
        Me.Text = "ATR121"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents XyChart As XYChartNet.XYChartNETCtl
    Friend WithEvents BttnStartStop As System.Windows.Forms.Button
    Friend WithEvents SavePlot As System.Windows.Forms.SaveFileDialog
End Class
