' Stand-in for the DevExpress gauges, a commercial suite that no package registry here serves: only
' the members that DigitalClock uses. GaugeControl paints each DigitalGauge's Text in its Bounds.
Imports System.ComponentModel

Namespace DevExpress.XtraEditors.Controls
    Public Enum BorderStyles
        NoBorder
    End Enum
End Namespace

Namespace DevExpress.XtraGauges.Base
    Public Interface IGauge
        WriteOnly Property Owner As Control
        Sub Draw(graphics As Graphics)
    End Interface
End Namespace

Namespace DevExpress.XtraGauges.Core.Base
    Public Structure PointF2D
        Public ReadOnly X, Y As Single

        Public Sub New(x As Single, y As Single)
            Me.X = x
            Me.Y = y
        End Sub
    End Structure
End Namespace

Namespace DevExpress.XtraGauges.Core.Model
    Public Enum DigitalBackgroundShapeSetType
        BarStyle1_18
    End Enum
End Namespace

Namespace DevExpress.XtraGauges.Core.Drawing
    ''' <summary>
    ''' A solid colour given as "Color:Name" or "Color:#AARRGGBB".
    ''' </summary>
    Public Class SolidBrushObject
        Public ReadOnly Color As Color

        Public Sub New(value As String)
            Dim name As String = value.Substring(value.IndexOf(":"c) + 1)
            Color = If(name.StartsWith("#"), Color.FromArgb(Convert.ToInt32(name.Substring(1), 16)), Color.FromName(name))
        End Sub
    End Class
End Namespace

Namespace DevExpress.XtraGauges.Win
    Public Class GaugeControl
        Inherits Control

        Public Property BorderStyle As XtraEditors.Controls.BorderStyles
        Public ReadOnly Property Gauges As GaugeCollection

        Public Sub New()
            Gauges = New GaugeCollection(Me)
            DoubleBuffered = True
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            For Each gauge As Base.IGauge In Gauges
                gauge.Draw(e.Graphics)
            Next
        End Sub
    End Class

    Public Class GaugeCollection
        Inherits List(Of Base.IGauge)

        Private ReadOnly _owner As Control

        Public Sub New(owner As Control)
            _owner = owner
        End Sub

        Public Shadows Sub AddRange(gauges As Base.IGauge())
            For Each gauge As Base.IGauge In gauges
                gauge.Owner = _owner
            Next
            MyBase.AddRange(gauges)
            _owner.Invalidate()
        End Sub
    End Class
End Namespace

Namespace DevExpress.XtraGauges.Win.Gauges.Digital
    Public Class DigitalGaugeAppearance
        Public Property ContentBrush As Core.Drawing.SolidBrushObject
    End Class

    Public Class DigitalGauge
        Implements Base.IGauge, ISupportInitialize

        Private _owner As Control
        Private _text As String = ""

        Public ReadOnly Property AppearanceOff As New DigitalGaugeAppearance
        Public ReadOnly Property AppearanceOn As New DigitalGaugeAppearance
        Public ReadOnly Property BackgroundLayers As New List(Of DigitalBackgroundLayerComponent)
        Public Property Bounds As Rectangle
        Public Property DigitCount As Integer
        Public Property Name As String

        Public Property Text As String
            Get
                Return _text
            End Get
            Set(value As String)
                _text = value
                _owner?.Invalidate()
            End Set
        End Property

        Public WriteOnly Property Owner As Control Implements Base.IGauge.Owner
            Set(value As Control)
                _owner = value
            End Set
        End Property

        ''' <summary>
        ''' A dark bar with the text centred in the lit colour, sized so DigitCount digits fit.
        ''' </summary>
        Public Sub Draw(graphics As Graphics) Implements Base.IGauge.Draw
            ' Only a black box and the text in a monospace font are drawn, and BackgroundLayers
            ' and AppearanceOff are ignored. DevExpress, by contrast, draws the background shape
            ' and the unlit segments.
            graphics.FillRectangle(Brushes.Black, Bounds)
            Dim emSize As Single = Math.Max(1.0F, Math.Min(Bounds.Height * 0.6F, Bounds.Width * 1.2F / Math.Max(1, DigitCount)))
            Using font As New Font(FontFamily.GenericMonospace, emSize, GraphicsUnit.Pixel),
                  brush As New SolidBrush(AppearanceOn.ContentBrush.Color),
                  format As New StringFormat With {.Alignment = StringAlignment.Center, .LineAlignment = StringAlignment.Center}
                graphics.DrawString(Text, font, brush, Bounds, format)
            End Using
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class DigitalBackgroundLayerComponent
        Implements ISupportInitialize

        Public Property TopLeft As Core.Base.PointF2D
        Public Property BottomRight As Core.Base.PointF2D
        Public Property Name As String
        Public Property ShapeType As Core.Model.DigitalBackgroundShapeSetType
        Public Property ZOrder As Integer

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class
End Namespace
