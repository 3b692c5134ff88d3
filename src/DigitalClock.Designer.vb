<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DigitalClock
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.clockTimer = New System.Windows.Forms.Timer()
        Me.gaugeControl1 = New DevExpress.XtraGauges.Win.GaugeControl()
        Me.digitalGauge2 = New DevExpress.XtraGauges.Win.Gauges.Digital.DigitalGauge()
        Me.digitalBackgroundLayerComponent1 = New DevExpress.XtraGauges.Win.Gauges.Digital.DigitalBackgroundLayerComponent()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.LabelDate = New System.Windows.Forms.Label()
        CType(Me.digitalGauge2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.digitalBackgroundLayerComponent1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'clockTimer
        '
        Me.clockTimer.Interval = 500
        '
        'gaugeControl1
        '
        Me.gaugeControl1.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.gaugeControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gaugeControl1.Gauges.AddRange(New DevExpress.XtraGauges.Base.IGauge() {Me.digitalGauge2})
        Me.gaugeControl1.Location = New System.Drawing.Point(3, 33)
        Me.gaugeControl1.Name = "gaugeControl1"
        Me.gaugeControl1.Size = New System.Drawing.Size(393, 86)
        Me.gaugeControl1.TabIndex = 0
        '
        'digitalGauge2
        '
        Me.digitalGauge2.AppearanceOff.ContentBrush = New DevExpress.XtraGauges.Core.Drawing.SolidBrushObject("Color:#00FFFFFF")
        Me.digitalGauge2.AppearanceOn.ContentBrush = New DevExpress.XtraGauges.Core.Drawing.SolidBrushObject("Color:WhiteSmoke")
        Me.digitalGauge2.BackgroundLayers.AddRange(New DevExpress.XtraGauges.Win.Gauges.Digital.DigitalBackgroundLayerComponent() {Me.digitalBackgroundLayerComponent1})
        Me.digitalGauge2.Bounds = New System.Drawing.Rectangle(6, 6, 381, 74)
        Me.digitalGauge2.DigitCount = 6
        Me.digitalGauge2.Name = "digitalGauge2"
        Me.digitalGauge2.Text = "00,000"
        '
        'digitalBackgroundLayerComponent1
        '
        Me.digitalBackgroundLayerComponent1.BottomRight = New DevExpress.XtraGauges.Core.Base.PointF2D(307.775!, 99.9625!)
        Me.digitalBackgroundLayerComponent1.Name = "digitalBackgroundLayerComponent1"
        Me.digitalBackgroundLayerComponent1.ShapeType = DevExpress.XtraGauges.Core.Model.DigitalBackgroundShapeSetType.BarStyle1_18
        Me.digitalBackgroundLayerComponent1.TopLeft = New DevExpress.XtraGauges.Core.Base.PointF2D(20.0!, 0.0!)
        Me.digitalBackgroundLayerComponent1.ZOrder = 1000
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 1
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.gaugeControl1, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.LabelDate, 0, 0)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 2
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(399, 122)
        Me.TableLayoutPanel1.TabIndex = 1
        '
        'LabelDate
        '
        Me.LabelDate.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.LabelDate.AutoSize = True
        Me.LabelDate.Font = New System.Drawing.Font("Tahoma", 13.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelDate.Location = New System.Drawing.Point(145, 4)
        Me.LabelDate.Name = "LabelDate"
        Me.LabelDate.Size = New System.Drawing.Size(108, 22)
        Me.LabelDate.TabIndex = 1
        Me.LabelDate.Text = "Date Display"
        Me.LabelDate.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'DigitalClock
        '
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Name = "DigitalClock"
        Me.Size = New System.Drawing.Size(399, 122)
        CType(Me.digitalGauge2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.digitalBackgroundLayerComponent1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents clockTimer As Timer
    Private digitalGauge2 As DevExpress.XtraGauges.Win.Gauges.Digital.DigitalGauge
    Private digitalBackgroundLayerComponent1 As DevExpress.XtraGauges.Win.Gauges.Digital.DigitalBackgroundLayerComponent
    Friend WithEvents gaugeControl1 As DevExpress.XtraGauges.Win.GaugeControl
    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents LabelDate As Label
End Class
