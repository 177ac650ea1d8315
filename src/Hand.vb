' Models a clock hand whose outline is built as a GraphicsPath around the clock's center and then
' rotated to match the hand's current value. UpdateBasePath rebuilds the upright shape (a widened
' line, a four-point diamond, or a path supplied by CustomElementRequest handlers) and then calls
' RotateHand. RotateHand copies that shape and turns it by Angle, the step angle times the value.
' Changes to width, tail length, style, RelativeRadius or ClockRadius rebuild the shape, while a
' Value change only re-rotates it. Paint fills or outlines the rotated path, using a brush from
' ElementPainting handlers when one is set.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.ComponentModel

<DebuggerNonUserCode()> _
Public Class Hand
    Inherits Element

    Friend Event CustomElementRequest As EventHandler(Of CustomElementEventArgs)

    ''' <summary>
    ''' The upright outline, with the hand pointing up from the pivot; only UpdateBasePath and the
    ''' shape builders write it.
    ''' </summary>
    Private _basePath As GraphicsPath
    ''' <summary>
    ''' Because the field is WithEvents, assigning a new PaintAttributes also moves the
    ''' PropertyChanged handler to the new object.
    ''' </summary>
    Private WithEvents _paintAttributes As PaintAttributes
    Private _smoothMode As SmoothMode
    Private ReadOnly _stepAngle As Integer
    Private _tailRelativeRadius As Single
    Private _value As Double
    Private _width As Single
    Private _style As HandStyle
    ''' <summary>
    ''' One matrix is reused and reset before each rotation, so rotations never add up across calls.
    ''' </summary>
    Private _tMatrix As Matrix
    ''' <summary>
    ''' The rotated copy of _basePath; Path exposes it and Paint draws it.
    ''' </summary>
    Private _shiftPath As GraphicsPath
    Private _motion As HandMotion

#Region "Public properties"

    <Description("Indicates the paint attributes for the element."), Category("Appearance")> _
    Public Property PaintAttributes As PaintAttributes
        Get
            Return _paintAttributes
        End Get
        Set(ByVal paintAttributes As PaintAttributes)
            If _paintAttributes.Equals(paintAttributes) = False Then
                _paintAttributes = paintAttributes
                OnPropertyChanged(New PropertyChangedEventArgs("PaintAttributes"))
            End If
        End Set
    End Property

    <Description("Indicates the element's width.")> _
    Public Property Width As Single
        Get
            Return _width
        End Get
        Set(ByVal width As Single)
            ' A width of exactly 1 is allowed; Paint and ToRegular treat only widths above 1 as a
            ' thick, widened shape.
            If width < 1 Then
                Throw New ArgumentOutOfRangeException("width", width, "The value should be in the range 1 to " & Single.MaxValue)
            End If
            If _width <> width Then
                _width = width
                UpdateBasePath()
                OnPropertyChanged(New PropertyChangedEventArgs("Width"))
            End If
        End Set
    End Property

    <Description("Indicates the smoothing mode of the element."), DefaultValue(GetType(SmoothMode), "AntiAlias")> _
    Public Property SmoothMode As SmoothMode
        Get
            Return _smoothMode
        End Get
        Set(ByVal smoothMode As SmoothMode)
            ' Enum.IsDefined rejects numeric values that name no SmoothMode member, such as an
            ' arbitrary integer cast to the enum.
            If [Enum].IsDefined(GetType(SmoothMode), smoothMode) = False Then
                Throw New InvalidEnumArgumentException("smoothMode", smoothMode, GetType(SmoothMode))
            End If
            If _smoothMode <> smoothMode Then
                _smoothMode = smoothMode
                OnPropertyChanged(New PropertyChangedEventArgs("SmoothMode"))
            End If
        End Set
    End Property

    <Description("Indicates the element's tail relative length that is directly proportional to the element's prime length."), TypeConverter(GetType(PercentageConverter)), DefaultValue(0.2F)> _
    Public Property TailRelativeRadius As Single
        Get
            Return _tailRelativeRadius
        End Get
        Set(ByVal tailRelativeRadius As Single)
            If tailRelativeRadius < 0 OrElse tailRelativeRadius > 1 Then
                Throw New ArgumentOutOfRangeException("tailRelativeRadius", tailRelativeRadius, "The value should be in the range 0% to 100%.")
            End If
            If _tailRelativeRadius <> tailRelativeRadius Then
                _tailRelativeRadius = tailRelativeRadius
                ' Both shape builders use the tail length, so the outline is rebuilt before
                ' listeners hear of the change.
                UpdateBasePath()
                OnPropertyChanged(New PropertyChangedEventArgs("TailRelativeRadius"))
            End If
        End Set
    End Property

    <NotifyParentProperty(True), Description("Indicates the element's style. If the style is 'Custom', than related 'CustomElementRequest' event should be handled."), DefaultValue(GetType(HandStyle), "Regular")> _
    Public Property Style As HandStyle
        Get
            Return _style
        End Get
        Set(ByVal style As HandStyle)
            If [Enum].IsDefined(GetType(HandStyle), style) = False Then
                Throw New InvalidEnumArgumentException("style", style, GetType(HandStyle))
            End If
            If _style <> style Then
                _style = style
                ' Switching to Custom raises CustomElementRequest during this call; if no handler
                ' supplies a path, the hand becomes empty and draws nothing.
                UpdateBasePath()
                OnPropertyChanged(New PropertyChangedEventArgs("Style"))
            End If
        End Set
    End Property

    <Description("Indicates the element's value.")> _
    Protected Friend Property Value As Double
        Get
            Return _value
        End Get
        Set(ByVal value As Double)
            ' A new value only rotates the existing shape; the outline itself is not rebuilt.
            If _value <> value Then
                _value = value
                RotateHand()
                OnPropertyChanged(New PropertyChangedEventArgs("Value"))
            End If
        End Set
    End Property

    <Description("Indicates the element's move motion. If this property is 'Sweep' than the speed of the element can be controlled through the clock's 'UpdateFrequency' property."), DefaultValue(GetType(HandMotion), "Step")> _
    Public Property Motion As HandMotion
        Get
            Return _motion
        End Get
        Set(ByVal motion As HandMotion)
            If [Enum].IsDefined(GetType(HandMotion), motion) = False Then
                Throw New InvalidEnumArgumentException("motion", motion, GetType(HandMotion))
            End If
            If _motion <> motion Then
                _motion = motion
                OnPropertyChanged(New PropertyChangedEventArgs("Motion"))
            End If
        End Set
    End Property

#End Region

#Region "Read-only properties"

    <Browsable(False)> _
    Public Overrides ReadOnly Property Angle As Single
        Get
            ' Rotation in degrees: a step angle of 6 and a value of 15 give 90, a quarter turn
            ' from straight up.
            Return _stepAngle * _value
        End Get
    End Property

    <Browsable(False)> _
    Public ReadOnly Property Length As Single
        Get
            ' The total span through the pivot: with a clock radius of 100, a relative radius of
            ' 0.8 and a tail of 0.2, the prime length is 80, the tail 16 and the length 96.
            Return PrimeLength + TailLength
        End Get
    End Property

    <Browsable(False)> _
    Public ReadOnly Property PrimeLength As Single
        Get
            Return ClockRadius * RelativeRadius
        End Get
    End Property

    <Browsable(False)> _
    Public ReadOnly Property TailLength As Single
        Get
            ' The tail is a fraction of the prime length, not of the clock radius.
            Return PrimeLength * _tailRelativeRadius
        End Get
    End Property

    <Browsable(False)> _
    Public ReadOnly Property Path As GraphicsPath
        Get
            Return _shiftPath
        End Get
    End Property

#End Region

#Region "Constructors"

    Public Sub New(ByVal name As String, ByVal clockRadius As Single, ByVal relativePrimeLength As Single, ByVal width As Single, ByVal tailRelativeLength As Single, ByVal stepAngle As Integer)
        ' Defaults to a black, visible, filled, anti-aliased regular hand in step motion with no
        ' tag.
        Me.New(name, clockRadius, relativePrimeLength, Color.Black, True, New PaintAttributes(PaintObject.Brush), SmoothMode.AntiAlias, width, tailRelativeLength, stepAngle, HandStyle.Regular, HandMotion.Step, Nothing)
    End Sub

    Public Sub New(ByVal name As String, ByVal clockRadius As Single, ByVal relativeRadius As Single, ByVal col As Color, ByVal visible As Boolean, ByVal paintAttributes As PaintAttributes, ByVal smoothMode As SmoothMode, ByVal width As Single, ByVal tailRelativeRadius As Single, ByVal stepAngle As Integer, ByVal style As HandStyle, ByVal motion As HandMotion, ByVal tag As Object)
        ' The base angle is 0, because Angle is overridden here to derive the angle from the
        ' value.
        MyBase.New(name, 0, col, visible, relativeRadius, clockRadius, tag)
        _paintAttributes = paintAttributes
        _smoothMode = smoothMode
        _width = width
        _tailRelativeRadius = tailRelativeRadius
        _stepAngle = stepAngle
        _style = style
        _motion = motion
        ' The paths start empty, so nothing is drawn until UpdateBasePath runs, either directly or
        ' through a change to width, tail, style, relative radius or clock radius.
        _basePath = New GraphicsPath
        _tMatrix = New Matrix
        _shiftPath = New GraphicsPath
    End Sub

#End Region

#Region "Methods"

    Friend Overrides Sub Paint(ByVal e As System.Windows.Forms.PaintEventArgs)
        If Visible = True Then
            ' A fresh args object lets ElementPainting handlers set a Brush without touching the
            ' incoming arguments.
            Dim ev As New PaintEventArgs(e.Graphics, e.ClipRectangle)
            OnElementPainting(ev)
            ' The smoothing mode is converted by its numeric value into the GDI+ SmoothingMode.
            ev.Graphics.SmoothingMode = CType(_smoothMode, SmoothingMode)
            ' A width of 1 or less strokes the path with a default pen in the element's color,
            ' ignoring PaintAttributes and any handler brush.
            If _width > 1 Then
                If _paintAttributes.PaintObject = PaintObject.Brush Then
                    If ev.Brush Is Nothing = False Then
                        ev.Graphics.FillPath(ev.Brush, _shiftPath)
                    Else
                        ' Without a handler brush, the hand is filled with its Color, and the
                        ' brush is disposed right after use because it was created here.
                        Dim br As New SolidBrush(Color)
                        ev.Graphics.FillPath(br, _shiftPath)
                        br.Dispose()
                    End If
                Else
                    If ev.Brush Is Nothing = False Then
                        ' Outline mode draws the path's border at PaintAttributes.PenWidth, using
                        ' the handler's brush when one was set.
                        Dim p As New Pen(ev.Brush, _paintAttributes.PenWidth)
                        ev.Graphics.DrawPath(p, _shiftPath)
                        p.Dispose()
                    Else
                        Dim p As New Pen(Color, _paintAttributes.PenWidth)
                        ev.Graphics.DrawPath(p, _shiftPath)
                        p.Dispose()
                    End If
                End If
            Else
                Dim p As New Pen(Color)
                ev.Graphics.DrawPath(p, _shiftPath)
                p.Dispose()
            End If
            ev.Dispose()
            OnElementPainted(e)
        End If
    End Sub

    Protected Friend Sub UpdateBasePath()
        If _style = HandStyle.Regular Then
            ToRegular()
        ElseIf _style = HandStyle.Pointed Then
            ToPointed()
        ElseIf _style = HandStyle.Custom Then
            ' The handler-supplied path is appended to the cleared base path, and the args are
            ' disposed after its points are copied.
            _basePath.Reset()
            Dim ev As New CustomElementEventArgs
            OnCustomElementRequest(ev)
            If ev.CustomPath Is Nothing = False Then
                _basePath.AddPath(ev.CustomPath, False)
                ev.Dispose()
            End If
        End If
        ' Every rebuild ends by re-rotating, so Path shows the new shape at the current angle.
        RotateHand()
    End Sub

    Private Sub RotateHand()
        _shiftPath.Reset()
        If _basePath.PointCount > 0 Then
            _tMatrix.Reset()
            ' The rotation is about the clock's center, so the pivot stays fixed while the tip
            ' sweeps around it.
            _tMatrix.RotateAt(Angle, PivotalPoint)
            ' The base path is copied rather than transformed, so each call starts again from the
            ' upright shape.
            _shiftPath.AddPath(_basePath, False)
            _shiftPath.Transform(_tMatrix)
        End If
    End Sub

#Region "IDisposable Support"
    Private _disposedValue As Boolean
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If Not _disposedValue Then
            If disposing Then
                ' The hand releases its GDI+ objects first; the base class then disposes the tag.
                _basePath.Dispose()
                _tMatrix.Dispose()
                _shiftPath.Dispose()
            End If
        End If
        _disposedValue = True
        MyBase.Dispose(disposing)
    End Sub
#End Region

    Private Sub _paintAttributes_PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Handles _paintAttributes.PropertyChanged
        ' Nested paint-attribute changes are forwarded with their own property name, so listeners
        ' see them as changes to this hand.
        OnPropertyChanged(e)
    End Sub

    Protected Overrides Sub OnPropertyChanged(ByVal e As PropertyChangedEventArgs)
        ' The base setters call this override, so a radius change rebuilds the outline before any
        ' listener is told.
        If e.PropertyName = "RelativeRadius" OrElse e.PropertyName = "ClockRadius" Then UpdateBasePath()
        MyBase.OnPropertyChanged(e)
    End Sub

    Protected Overridable Sub OnCustomElementRequest(ByVal e As CustomElementEventArgs)
        RaiseEvent CustomElementRequest(Me, e)
    End Sub

    Private Sub ToRegular()
        _basePath.Reset()
        ' A zero width or zero prime length leaves the path empty; RotateHand then keeps the
        ' rotated path empty and Paint draws nothing.
        If _width <> 0 AndAlso PrimeLength <> 0 Then
            Dim prime As PointF = PivotalPoint
            ' The prime part runs upward (smaller Y) from the pivot and the tail runs downward: a
            ' clock radius of 100, a relative radius of 0.8 and a tail of 0.2 give a line from
            ' (99.5, 19.5) to (99.5, 115.5).
            Dim top As New PointF(prime.X, prime.Y - PrimeLength)
            Dim bottom As New PointF(prime.X, prime.Y + TailLength)
            _basePath.AddLine(top, bottom)
            If _width > 1 Then
                ' Widen turns the centerline into the outline of a stroke of the pen's width; the
                ' pen's color has no effect on the path.
                Dim p As New Pen(Color.Transparent, _width)
                _basePath.Widen(p)
                p.Dispose()
            End If
            _basePath.CloseAllFigures()
        End If
    End Sub

    Private Sub ToPointed()
        _basePath.Reset()
        If _width <> 0 AndAlso PrimeLength <> 0 Then
            ' The four points form a diamond of tip, right shoulder, tail end and left shoulder;
            ' with a width of 6, the shoulders sit 3 pixels either side of the pivot.
            Dim p(3) As PointF
            Dim primary As PointF = PivotalPoint
            p(0) = New PointF(primary.X, primary.Y - PrimeLength)
            p(1) = New PointF(primary.X + _width / 2, primary.Y)
            p(2) = New PointF(primary.X, primary.Y + TailLength)
            p(3) = New PointF(primary.X - _width / 2, primary.Y)
            _basePath.AddLines(p)
            _basePath.CloseAllFigures()
        End If
    End Sub

#End Region

End Class
