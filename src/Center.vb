' Draws a shape centred on the element's PivotalPoint and keeps its outline in a cached
' GraphicsPath that Paint only fills or strokes. Style picks the builder: a circle, an
' eight-pointed star, an octagon, or, for Custom, whatever figure a CustomElementRequest handler
' returns through CustomElementEventArgs. The path is rebuilt when Style changes and when a
' RelativeRadius or ClockRadius notification passes through OnPropertyChanged. Changes inside the
' attached PaintAttributes come back out as this element's own PropertyChanged notifications. The
' constructor creates the path empty, and it stays empty until UpdateBasePath first runs.
Imports System.ComponentModel

#Region "Center"
<DebuggerNonUserCode()> Public Class Center
    Inherits Element

#Region "Custom Events"

    ''' <summary>
    ''' Raised only from UpdateBasePath when Style is Custom. A handler supplies the figure by
    ''' setting CustomPath on the args; if it leaves CustomPath unset, the path stays empty.
    ''' </summary>
    Friend Event CustomElementRequest As EventHandler(Of CustomElementEventArgs)

#End Region  'Custom Events

#Region "Member Variables"

    ''' <summary>
    ''' WithEvents lets the handler further down receive this object's PropertyChanged, and
    ''' assigning a new instance moves that hookup to the new object automatically.
    ''' </summary>
    Dim WithEvents _paintAttributes As PaintAttributes
    Dim _smoothMode As SmoothMode
    Dim _style As CenterStyle

    ''' <summary>
    ''' Cached outline owned by this element: the shape methods reset and refill it in place, Path
    ''' exposes it, and Dispose releases it.
    ''' </summary>
    Dim _basePath As Drawing2D.GraphicsPath

#End Region  ' Member Variables

#Region "Properties"

    <Category("Appearance")> <Description("Indicates the paint attributes for the element.")> Public Property PaintAttributes() As PaintAttributes
        Get
            Return _paintAttributes
        End Get
        Set(ByVal value As PaintAttributes)
            ' Equals compares values, so assigning a different instance with the same paint object
            ' and pen width is ignored and the current instance stays attached.
            If Not _paintAttributes.Equals(value) Then
                _paintAttributes = value
                OnPropertyChanged(New PropertyChangedEventArgs("PaintAttributes"))
            End If
        End Set
    End Property

    <Category("Appearance"), Description("Indicates the smoothing mode for the element."), DefaultValue(GetType(SmoothMode), "AntiAlias")> Public Property SmoothMode() As SmoothMode
        Get
            Return _smoothMode
        End Get
        Set(ByVal value As SmoothMode)
            ' Undefined numeric values throw InvalidEnumArgumentException here, but the
            ' constructor stores its smoothMode argument without this check.
            If Not [Enum].IsDefined(GetType(SmoothMode), value) Then
                Throw New InvalidEnumArgumentException("smoothMode", CInt(value), GetType(SmoothMode))
            End If
            If _smoothMode = value Then Return
            _smoothMode = value
            OnPropertyChanged(New PropertyChangedEventArgs("SmoothMode"))
        End Set
    End Property

    <Category("Appearance"), Description("Indicates the element's style. If the style is 'Custom', than the 'CustomElementRequest' event should be handled."), DefaultValue(GetType(CenterStyle), "Regular"), NotifyParentProperty(True)> Public Property Style() As CenterStyle
        Get
            Return _style
        End Get
        Set(ByVal value As CenterStyle)
            If Not [Enum].IsDefined(GetType(CenterStyle), value) Then
                Throw New InvalidEnumArgumentException("style", CInt(value), GetType(CenterStyle))
            End If
            If _style = value Then Return
            _style = value
            ' The path is rebuilt before the notification, so listeners that read Path already see
            ' the new shape.
            UpdateBasePath()
            OnPropertyChanged(New PropertyChangedEventArgs("Style"))
        End Set
    End Property

    ''' <summary>
    ''' Returns the cached path object itself, so its contents change whenever the shape is rebuilt.
    ''' </summary>
    <Browsable(False)> Public ReadOnly Property Path() As Drawing2D.GraphicsPath
        Get
            Return _basePath
        End Get
    End Property

#End Region  ' Properties

#Region "Methods"

    Public Sub New(ByVal clockRadius As Single, ByVal relativeRadius As Single)

        ' Defaults are black, Regular style, visible, a brush fill with pen width 1, antialiasing
        ' and no tag.
        Me.New(Color.Black, CenterStyle.Regular, True, clockRadius, relativeRadius, _
        New PaintAttributes(PaintObject.Brush), SmoothMode.AntiAlias, Nothing)

    End Sub  ' New

    Public Sub New(ByVal col As Color, ByVal style As CenterStyle, ByVal visible As Boolean, ByVal clockRadius As Single, ByVal relativeRadius As Single, ByVal paintAttributes As PaintAttributes, ByVal smoothMode As SmoothMode, ByVal tag As Object)

        MyBase.New("Center", 0, col, visible, relativeRadius, clockRadius, tag)

        _style = style
        _paintAttributes = paintAttributes
        _smoothMode = smoothMode

        ' Nothing here calls UpdateBasePath, so Paint draws an empty path until a Style or radius
        ' change triggers a rebuild.
        _basePath = New Drawing2D.GraphicsPath
    End Sub  ' New

    Friend Overrides Sub Paint(ByVal e As System.Windows.Forms.PaintEventArgs)

        If Me.Visible = False Then Return

        ' A separate args object goes to ElementPainting so that handlers can set a Brush on it;
        ' ElementPainted later receives the original args.
        Dim ex As New PaintEventArgs(e.Graphics, e.ClipRectangle)

        OnElementPainting(ex)

        ' CType between enums converts by underlying value, so this relies on SmoothMode members
        ' having the same numbers as Drawing2D.SmoothingMode.
        ex.Graphics.SmoothingMode = CType(_smoothMode, Drawing2D.SmoothingMode)

        ' Brush fills the outline, and any other PaintObject strokes it with a pen of PenWidth. In
        ' both branches, a Brush set by a painting handler takes precedence over the element's
        ' Color.
        If _paintAttributes.PaintObject = PaintObject.Brush Then

            If Not ex.Brush Is Nothing Then
                ex.Graphics.FillPath(ex.Brush, _basePath)
            Else
                Dim br As New SolidBrush(Me.Color)
                ex.Graphics.FillPath(br, _basePath)
                br.Dispose()
            End If
        Else
            If Not ex.Brush Is Nothing Then
                ' The pen is built from the handler's brush, so that brush's fill pattern is
                ' applied along the stroke.
                Dim pn As New Pen(ex.Brush, _paintAttributes.PenWidth)
                ex.Graphics.DrawPath(pn, _basePath)
                pn.Dispose()
            Else
                Dim pn As New Pen(Me.Color, _paintAttributes.PenWidth)
                ex.Graphics.DrawPath(pn, _basePath)
                pn.Dispose()
            End If
        End If

        ex.Dispose()

        ' Gets the original args rather than ex, which has been disposed by this point.
        OnElementPainted(e)
    End Sub

    Protected Friend Sub UpdateBasePath()
        Select Case _style
            Case CenterStyle.Regular
                ToRegular()
            Case CenterStyle.Star8
                ToStar8()
            Case CenterStyle.Octagon
                ToOctagon()
            Case CenterStyle.Custom

                ' The path is cleared first, so a request that returns no CustomPath leaves it
                ' empty instead of keeping the previous shape.
                _basePath.Reset()

                Dim e As New CustomElementEventArgs

                OnCustomElementRequest(e)

                If Not e.CustomPath Is Nothing Then
                    ' The custom figures are appended unconnected. Disposing the args then also
                    ' disposes the handler's CustomPath, so the handler must not keep using that
                    ' object.
                    _basePath.AddPath(e.CustomPath, False)
                    e.Dispose()
                End If
        End Select
    End Sub

    ' Flag: Has Dispose already been called?
    Dim _disposedValue As Boolean = False

    ' IDisposable
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The flag keeps _basePath from being disposed twice, while the base Dispose still runs on
        ' every call.
        If Not Me._disposedValue Then
            If disposing Then
                _basePath.Dispose()
            End If
        End If
        Me._disposedValue = True
        MyBase.Dispose(disposing)
    End Sub

    ''' <summary>
    ''' Forwards changes such as PenWidth under their own names through this class's override, which
    ''' does not rebuild the path for them.
    ''' </summary>
    Private Sub _paintAttributes_PropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs) Handles _paintAttributes.PropertyChanged
        OnPropertyChanged(e)
    End Sub

    Protected Overrides Sub OnPropertyChanged(ByVal e As PropertyChangedEventArgs)
        ' The shapes are sized from Radius and placed at PivotalPoint, so a change to either
        ' radius name rebuilds the path before the base raises the notification.
        If e.PropertyName = "RelativeRadius" OrElse e.PropertyName = "ClockRadius" Then
            UpdateBasePath()
        End If
        MyBase.OnPropertyChanged(e)
    End Sub

    Protected Overridable Sub OnCustomElementRequest(ByVal e As CustomElementEventArgs)
        RaiseEvent CustomElementRequest(Me, e)
    End Sub

#Region "Shapes"

    Private Sub ToRegular()
        _basePath.Reset()

        Dim r As Single = Me.Radius

        ' A zero radius returns after the Reset above and leaves the path empty.
        If r = 0.0! Then Return

        ' Uses a bounding square of side 2r around the pivot: r = 10 at (50, 50) gives a rectangle
        ' at (40, 40) that is 20 by 20.
        _basePath.AddEllipse(New RectangleF(PivotalPoint.X - r, PivotalPoint.Y - r, r * 2.0!, r * 2.0!))
        _basePath.CloseAllFigures()
    End Sub

    Private Sub ToStar8()
        _basePath.Reset()

        Dim r As Single = Me.Radius

        If r = 0.0! Then Return

        Dim dx As Single
        Dim dy As Single
        Dim sin45 As Single

        ' Sixteen vertices alternate between tips on the radius-r circle at even indices, every 45
        ' degrees, and inner notches at odd indices, going clockwise on screen from the top tip.
        Dim pts(15) As PointF

        Dim pv As PointF = PivotalPoint

        ' Each notch lies at an offset of r/2 and dx = r/2 times tan(22.5 degrees), which puts it
        ' 22.5 degrees from its neighbouring tips at about 0.54r. dy places the diagonal tips. For
        ' r = 10, sin45 = 5, dx ≈ 2.07 and dy ≈ 7.07, so pts(1) = (pv.X + 2.07, pv.Y - 5).
        sin45 = r / 2.0!
        dx = CSng(sin45 * Math.Tan(Math.PI / 8))
        dy = CSng(r * Math.Sin(Math.PI / 4))

        pts(0) = New PointF(pv.X, pv.Y - r)
        pts(1) = New PointF(pv.X + dx, pv.Y - sin45)
        pts(2) = New PointF(pv.X + dy, pv.Y - dy)
        pts(3) = New PointF(pv.X + sin45, pv.Y - dx)
        pts(4) = New PointF(pv.X + r, pv.Y)
        pts(5) = New PointF(pv.X + sin45, pv.Y + dx)
        pts(6) = New PointF(pv.X + dy, pv.Y + dy)
        pts(7) = New PointF(pv.X + dx, pv.Y + sin45)
        pts(8) = New PointF(pv.X, pv.Y + r)
        pts(9) = New PointF(pv.X - dx, pv.Y + sin45)
        pts(10) = New PointF(pv.X - dy, pv.Y + dy)
        pts(11) = New PointF(pv.X - sin45, pv.Y + dx)
        pts(12) = New PointF(pv.X - r, pv.Y)
        pts(13) = New PointF(pv.X - sin45, pv.Y - dx)
        pts(14) = New PointF(pv.X - dy, pv.Y - dy)
        pts(15) = New PointF(pv.X - dx, pv.Y - sin45)

        ' AddLines joins the points in order, and CloseAllFigures adds the edge from pts(15) back
        ' to pts(0).
        _basePath.AddLines(pts)
        _basePath.CloseAllFigures()
    End Sub

    Private Sub ToOctagon()
        _basePath.Reset()

        Dim r As Single = Me.Radius
        Dim d As Single

        Dim pts(7) As PointF

        Dim pv As PointF = PivotalPoint

        ' d ≈ 0.7071r puts the diagonal vertices on the same radius-r circle as the axis vertices;
        ' for r = 10, d ≈ 7.07. There is no zero check, so at r = 0 all eight points equal the
        ' pivot.
        d = CSng(r * Math.Sin(Math.PI / 4))

        pts(0) = New PointF(pv.X, pv.Y - r)
        pts(1) = New PointF(pv.X + d, pv.Y - d)
        pts(2) = New PointF(pv.X + r, pv.Y)
        pts(3) = New PointF(pv.X + d, pv.Y + d)
        pts(4) = New PointF(pv.X, pv.Y + r)
        pts(5) = New PointF(pv.X - d, pv.Y + d)
        pts(6) = New PointF(pv.X - r, pv.Y)
        pts(7) = New PointF(pv.X - d, pv.Y - d)

        _basePath.AddLines(pts)
        _basePath.CloseAllFigures()
    End Sub

#End Region  'Shapes

#End Region  'Methods

End Class  ' Center
#End Region  'Center

#Region "CustomElementEventArgs"

''' <summary>
''' Carries the figure a CustomElementRequest handler hands back; the args dispose that path when
''' they themselves are disposed.
''' </summary>
<DebuggerNonUserCode()> Public Class CustomElementEventArgs
    Inherits EventArgs
    Implements IDisposable

#Region "Member Variables"

    Dim _customPath As Drawing2D.GraphicsPath

#End Region  ' Member Variables

#Region "Properties"

    Public Property CustomPath() As Drawing2D.GraphicsPath
        Get
            Return _customPath
        End Get
        Set(ByVal value As Drawing2D.GraphicsPath)
            _customPath = value
        End Set
    End Property

#End Region  ' Properties

#Region " IDisposable Support "
    ' Put cleanup code in Dispose(ByVal disposing As Boolean).
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' CustomPath is disposed only on the first Dispose(True) call, and later calls only set
        ' the flag again.
        If Not Me.disposedValue Then
            If disposing Then
                If Not _customPath Is Nothing Then
                    _customPath.Dispose()
                End If
            End If
        End If
        Me.disposedValue = True
    End Sub

    ' Do not change or add Overridable to this method.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region
    Private disposedValue As Boolean = False        ' To detect redundant calls
End Class
#End Region  'CustomElementEventArgs
