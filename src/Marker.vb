Imports System
Imports System.Security.Permissions
Imports System.ComponentModel
Imports System.ComponentModel.Design.Serialization
Imports System.Reflection
Imports System.Globalization
Imports System.Drawing
Imports System.Drawing.Drawing2D

''' <summary>
''' Represents a clock marker.
''' </summary>
''' <remarks>
''' Inherited from <see cref="Element"/>. Defines the base class for all clock marker types and also provides custom markers.
''' </remarks>
<TypeConverter(GetType(MarkerConverter))> _
<DebuggerNonUserCodeAttribute()> _
Public Class Marker
    Inherits Element

#Region "Fields"

    ' The transform matrix that is used for rotation
    Private _tMatrix As Matrix

    ' The element's graphic path
    Private _basePath As GraphicsPath

    Private WithEvents _paintAttributes As PaintAttributes
    Private _smoothMode As SmoothMode
    Private _width As Single
    Private _relativeLength As Single
    Private _style As MarkerStyle

    ' Detects dubble dispose
    Private _disposedValue As Boolean = False

#End Region

#Region "Events"

    ''' <summary>
    ''' Occurs when the element's path updating routine requests for a custom path.
    ''' </summary>
    ''' <remarks>
    ''' Current event is related to 'Custom' type markers and occurs when the element's path updating routine requests for a custom path.
    ''' </remarks>
    Friend Event CustomElementRequest As EventHandler(Of CustomElementEventArgs)

#End Region

#Region "Properties"

    <Category("Appearance"), Description("Indicates the paint attributes for the element.")> _
    Public Property PaintAttributes() As PaintAttributes
        Get
            Return _paintAttributes
        End Get
        Set(ByVal value As PaintAttributes)
            ' Equality is decided by PaintAttributes.Equals, so assigning an equal instance
            ' raises no change.
            If Not _paintAttributes.Equals(value) Then
                _paintAttributes = value

                ' Update the graphic output
                OnPropertyChanged(New PropertyChangedEventArgs("PaintAttributes"))
            End If
        End Set
    End Property

    <Category("Appearance"), DefaultValue(GetType(SmoothMode), "AntiAlias"), Description("Indicates the smoothing mode of the element.")> _
    Public Property SmoothMode() As SmoothMode
        Get
            Return _smoothMode
        End Get
        Set(ByVal value As SmoothMode)
            If Not [Enum].IsDefined(GetType(SmoothMode), value) Then
                Throw New InvalidEnumArgumentException("smoothMode", CInt(value), GetType(SmoothMode))
            End If

            If _smoothMode <> value Then
                _smoothMode = value

                ' Update the graphic output
                OnPropertyChanged(New PropertyChangedEventArgs("SmoothMode"))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the marker's relative length. 
    ''' </summary>
    ''' <value>
    ''' Indicates the marker's relative length. From 0 % to 100 %.
    ''' </value>
    ''' <remarks>
    ''' Current property defines the ratio of marker's length to clock's radius. The current property is type of the <see cref="PercentageConverter"/> class.
    ''' </remarks>
    <Category("Layout"), TypeConverter(GetType(PercentageConverter)), Description("Indicates the element's relative length that is directly proportional to its radius.")> _
    Public Property RelativeLength() As Single
        Get
            Return _relativeLength
        End Get
        Set(ByVal value As Single)
            ' The range is 0 to 1 inclusive. For example, 0.25 means a quarter of Radius.
            If value < 0F OrElse value > 1.0F Then
                Throw New ArgumentOutOfRangeException("relativeLength", value, "The value should be in the range 0% to 100%.")
            End If

            ' Assigning the current value does nothing, so there is no rebuild and no event.
            If _relativeLength <> value Then
                _relativeLength = value

                ' Update the graphic path
                UpdateBasePath()

                ' Update the graphic output
                OnPropertyChanged(New PropertyChangedEventArgs("RelativeLength"))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the marker's width. 
    ''' </summary>
    ''' <value>
    ''' Indicates the marker's width. From 0 pix. to "MaxValue" pix.
    ''' </value>
    <DefaultValue(1.0F), Category("Layout"), Description("Indicates the element's width.")> _
    Public Property Width() As Single
        Get
            Return _width
        End Get
        Set(ByVal value As Single)
            ' Widths below one pixel are rejected. There is no upper limit other than
            ' Single.MaxValue.
            If value < 1.0F Then
                Throw New ArgumentOutOfRangeException("width", value, "The value should be in the range 1 to " & Single.MaxValue)
            End If

            If _width <> value Then
                _width = value

                ' Update the graphic path
                UpdateBasePath()

                ' Update the graphic output
                OnPropertyChanged(New PropertyChangedEventArgs("Width"))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the marker's style.
    ''' </summary>
    ''' <value>
    ''' Indicates the marker's style. By default equals to 'Regular'.
    ''' </value>
    ''' <remarks>
    ''' If the style is 'Custom', than related <see cref="CustomElementRequest"/> event should be handled and the paths property set.
    ''' </remarks>
    ''' <seealso cref="MarkerStyle"/>
    ''' <seealso cref="CustomElementRequest"/>
    <DefaultValue(GetType(MarkerStyle), "Regular"), Category("Appearance"), Description("Indicates the element's style. If the style is 'Custom', than related 'CustomElementRequest' event should be handled.")> _
    Public Property Style() As MarkerStyle
        Get
            Return _style
        End Get
        Set(ByVal value As MarkerStyle)
            If Not [Enum].IsDefined(GetType(MarkerStyle), value) Then
                Throw New InvalidEnumArgumentException("style", CInt(value), GetType(MarkerStyle))
            End If

            If _style <> value Then
                ' The path is rebuilt right after the assignment, so the new style takes
                ' effect at once.
                _style = value

                ' Update the graphic path
                UpdateBasePath()

                ' Update the graphic output
                OnPropertyChanged(New PropertyChangedEventArgs("Style"))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets the marker's length. 
    ''' </summary>
    ''' <value>
    ''' Indicates the marker's length that is directly proportional to its radius.
    ''' </value>
    <Browsable(False)> _
    Public ReadOnly Property Length() As Single
        Get
            ' For example, a Radius of 80 with RelativeLength 0.25 gives a Length of 20.
            Return (Radius * _relativeLength)
        End Get
    End Property

    ''' <summary>
    ''' Gets the markers graphic path.
    ''' </summary>
    <Browsable(False)> _
    Public ReadOnly Property Path() As GraphicsPath
        Get
            Return _basePath
        End Get
    End Property

#End Region

#Region "Ctor"

    ''' <summary>
    ''' Initializes a new instance of the <see cref="Marker"/> class with predefined coordinates, name, color and width parameters.
    ''' </summary>
    ''' <param name="name">
    ''' The value, indicating the name of the marker.
    ''' </param>
    ''' <param name="clockRadius">
    ''' The value, representing the clock's face radius.
    ''' </param>
    ''' <param name="relativeRadius">
    ''' The value, representing the marker's relative radius.
    ''' </param>
    ''' <param name="angle">
    ''' The value, representing the marker's initial angle.
    ''' </param>
    ''' <param name="col">
    ''' The value, indicating the color of the marker.
    ''' </param>
    ''' <param name="width">
    ''' The value, indicating the marker's width.
    ''' </param>
    ''' <param name="relativeLength">
    ''' The value, indicating the marker's relative length.
    ''' </param>
    ''' <remarks>
    ''' Current constructor defines element with frequently used parameters, those is not included are set as default. The graphic object swith predefined settings is created.
    ''' </remarks>
    ''' <exception cref="ArgumentOutOfRangeException"><paramref name="relativeLength"/> does not in the interval 0 % to 100 %.</exception>
    ''' <exception cref="ArgumentOutOfRangeException"><paramref name="relativeRadius"/> does not in the interval 0 % to 100 %.</exception>
    ''' <exception cref="ArgumentOutOfRangeException"><paramref name="clockRadius"/> is less than zero.</exception>
    ''' <exception cref="ArgumentOutOfRangeException"><paramref name="width"/> is less than 1.</exception>
    Public Sub New(ByVal name As String, ByVal clockRadius As Single, ByVal relativeRadius As Single, ByVal angle As Single, ByVal col As Color, ByVal width As Single, ByVal relativeLength As Single)
        ' This overload creates a visible marker.
        Me.New(name, clockRadius, relativeRadius, angle, col, width, relativeLength, True)
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the <see cref="Marker"/> class with predefined coordinates, name, color and width parameters.
    ''' </summary>
    ''' <param name="name">
    ''' The value, indicating the name of the marker.
    ''' </param>
    ''' <param name="clockRadius">
    ''' The value, representing the clock's face radius.
    ''' </param>
    ''' <param name="relativeRadius">
    ''' The value, representing the marker's relative radius.
    ''' </param>
    ''' <param name="angle">
    ''' The value, representing the marker's initial angle.
    ''' </param>
    ''' <param name="col">
    ''' The value, indicating the color of the marker.
    ''' </param>
    ''' <param name="width">
    ''' The value, indicating the marker's width.
    ''' </param>
    ''' <param name="relativeLength">
    ''' The value, indicating the marker's relative length.
    ''' </param>
    ''' <param name="visible">
    ''' The value, indicating the marker's visible state.
    ''' </param>
    ''' <remarks>
    ''' Current constructor defines element with frequently used parameters, those is not included are set as default. The graphic object swith predefined settings is created.
    ''' </remarks>
    ''' <exception cref="ArgumentOutOfRangeException"><paramref name="relativeLength"/> does not in the interval 0 % to 100 %.</exception>
    ''' <exception cref="ArgumentOutOfRangeException"><paramref name="relativeRadius"/> does not in the interval 0 % to 100 %.</exception>
    ''' <exception cref="ArgumentOutOfRangeException"><paramref name="clockRadius"/> is less than zero.</exception>
    ''' <exception cref="ArgumentOutOfRangeException"><paramref name="width"/> is less than 1.</exception>
    Public Sub New(ByVal name As String, ByVal clockRadius As Single, ByVal relativeRadius As Single, ByVal angle As Single, ByVal col As Color, ByVal width As Single, ByVal relativeLength As Single, ByVal visible As Boolean)
        ' The shorter overloads end up here with Regular style, brush painting, AntiAlias
        ' smoothing and no tag.
        Me.New(name, angle, col, MarkerStyle.Regular, visible, clockRadius, width, relativeLength, relativeRadius, New PaintAttributes(PaintObject.Brush), AnalogClock.SmoothMode.AntiAlias, Nothing)
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the <see cref="Marker"/> class with predefined properties.
    ''' </summary>
    ''' <param name="name">
    ''' The value, indicating the name of the marker.
    ''' </param>
    ''' <param name="angle">
    ''' The value, representing the marker's initial angle.
    ''' </param>
    ''' <param name="col">
    ''' The value, indicating the color of the marker.
    ''' </param>
    ''' <param name="style">
    ''' The value, indicating the marker's style.
    ''' </param>
    ''' <param name="visible">
    ''' The value, indicating the marker's visible state.
    ''' </param>
    ''' <param name="clockRadius">
    ''' The value, representing the clock's face radius.
    ''' </param>
    ''' <param name="width">
    ''' The value, indicating the marker's width.
    ''' </param>
    ''' <param name="relativeLength">
    ''' The value, indicating the marker's relative length.
    ''' </param>
    ''' <param name="relativeRadius">
    ''' The value, representing the marker's relative radius.
    ''' </param>
    ''' <param name="paintAttributes">
    ''' Indicates the paint attributes of the marker.
    ''' </param>
    ''' <param name="smoothMode">
    ''' Indicates the smoothing mode of the marker.
    ''' </param>
    ''' <param name="tag">
    ''' Marker's data object.
    ''' </param>
    ''' <remarks>
    ''' The predefined graphic path is created, its width can be 1 or more.
    ''' </remarks>
    ''' <exception cref="InvalidEnumArgumentException"><paramref name="style"/> is not a member of <see cref="MarkerStyle"/>.</exception>
    ''' <exception cref="InvalidEnumArgumentException"><paramref name="smoothMode"/> is not a member of <see cref="SmoothMode"/>.</exception>
    ''' <exception cref="ArgumentOutOfRangeException"><paramref name="relativeLength"/> does not in the interval 0 % to 100 %.</exception>
    ''' <exception cref="ArgumentOutOfRangeException"><paramref name="relativeRadius"/> does not in the interval 0 % to 100 %.</exception>
    ''' <exception cref="ArgumentOutOfRangeException"><paramref name="clockRadius"/> is less than zero.</exception>
    ''' <exception cref="ArgumentOutOfRangeException"><paramref name="width"/> is less than 1.</exception>
    Public Sub New(ByVal name As String, ByVal angle As Single, ByVal col As Color, ByVal style As MarkerStyle, ByVal visible As Boolean, ByVal clockRadius As Single, ByVal width As Single, ByVal relativeLength As Single, ByVal relativeRadius As Single, ByVal paintAttributes As PaintAttributes, ByVal smoothMode As SmoothMode, ByVal tag As Object)
        MyBase.New(name, angle, col, visible, relativeRadius, clockRadius, tag)
        _style = style
        _width = width
        _relativeLength = relativeLength
        _paintAttributes = paintAttributes
        _smoothMode = smoothMode
        _tMatrix = New Matrix
        ' The path starts empty and is only built when UpdateBasePath runs. The matrix and
        ' path belong to this marker and are released in Dispose.
        _basePath = New GraphicsPath
    End Sub

#End Region

#Region "Methods"

    ''' <summary>
    ''' Draws a marker.
    ''' </summary>
    ''' <param name="e">
    ''' The <see cref="System.Windows.Forms.PaintEventArgs"/> object, containing graphic objects for drawing.
    ''' </param>
    Friend Overrides Sub Paint(ByVal e As System.Windows.Forms.PaintEventArgs)
        ' If the marker is visible the drawing can be performed.
        If Visible Then
            ' Handlers of ElementPainting get this wrapper rather than e. It is disposed once
            ' drawing ends.
            Dim paintArgs As New PaintEventArgs(e.Graphics, e.ClipRectangle)

            ' Raise element painting event
            OnElementPainting(paintArgs)

            ' Set the graphic smoothing mode
            paintArgs.Graphics.SmoothingMode = CType(_smoothMode, System.Drawing.Drawing2D.SmoothingMode)

            ' Draw the marker
            If _width > 1.0F Then
                If _paintAttributes.PaintObject = PaintObject.Brush Then
                    ' A brush supplied through the ElementPainting event takes precedence over
                    ' the marker's own Color.
                    If paintArgs.Brush IsNot Nothing Then
                        paintArgs.Graphics.FillPath(paintArgs.Brush, _basePath)
                    Else
                        Dim brush As New SolidBrush(Color)
                        paintArgs.Graphics.FillPath(brush, _basePath)
                        brush.Dispose()
                    End If
                Else
                    If paintArgs.Brush IsNot Nothing Then
                        Dim pen As New Pen(paintArgs.Brush, _paintAttributes.PenWidth)
                        paintArgs.Graphics.DrawPath(pen, _basePath)
                        pen.Dispose()
                    Else
                        Dim pen As New Pen(Color, _paintAttributes.PenWidth)
                        paintArgs.Graphics.DrawPath(pen, _basePath)
                        pen.Dispose()
                    End If
                End If
            Else
                ' At width 1 the marker is always stroked with a one-pixel pen in Color.
                ' PaintAttributes and any brush set by a painting handler are ignored.
                Dim pen As New Pen(Color)
                paintArgs.Graphics.DrawPath(pen, _basePath)
                pen.Dispose()
            End If

            paintArgs.Dispose()

            ' Raise element painted event
            OnElementPainted(e)
        End If
    End Sub

    ''' <summary>
    ''' Updates the graphic path of the marker according to its properties.
    ''' </summary>  
    ''' <remarks>
    ''' Updates the graphic path of the marker according to its width, relative radius, relative length, clock's face radius and style properties. After the path is updated transform matrix is applied to it producing the actual path representing the marker.
    ''' </remarks>
    Protected Friend Sub UpdateBasePath()
        If _style = MarkerStyle.Regular Then
            ToRegular()
        ElseIf _style = MarkerStyle.Ring Then
            ToRing()
        ElseIf _style = MarkerStyle.Triangle Then
            ToTriangle()
        ElseIf _style = MarkerStyle.Custom Then
            ' The path is cleared first. If no handler supplies a path, the marker stays empty
            ' and draws nothing.
            _basePath.Reset()

            ' Requests for a custom element's path
            Dim e As New CustomElementEventArgs
            OnCustomElementRequest(e)

            ' Adds the custom element's path to the marker's path
            If e.CustomPath IsNot Nothing Then
                ' Passing False keeps the custom figures separate from anything else in the
                ' path instead of joining them with a line. The event data is disposed only
                ' when a path was supplied.
                _basePath.AddPath(e.CustomPath, False)

                e.Dispose()
            End If
        End If

        ' Every builder lays the shape out vertically on PivotalPoint.X and leaves the turning
        ' to this call. An Angle of 90 leaves the path as built. An Angle of 0 turns it 90
        ' degrees clockwise on screen, and 180 turns it 90 degrees the other way.
        RotateMarker()
    End Sub

    Private Sub RotateMarker()
        ' An empty path has nothing to rotate. This happens for zero length, or for a Custom
        ' style whose handler gave no path.
        If _basePath.PointCount > 0 Then
            ' Reset the whether matrix
            _tMatrix.Reset()

            ' Rotate the matrix
            _tMatrix.RotateAt(90.0F - Angle, PivotalPoint)

            ' Rotate the element's graphic path
            _basePath.Transform(_tMatrix)
        End If
    End Sub

    ''' <summary>
    ''' Releases the resources allocated for the <see cref="Marker"/> object.
    ''' </summary>
    ''' <param name="disposing">
    ''' The value, that disposes specified objects if is <value>True</value>.
    ''' </param>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The flag stops the matrix and path from being disposed twice. The base class Dispose
        ' is still called on every call.
        If Not Me._disposedValue Then
            If disposing Then
                ' Release the memory allocated for the matrix
                _tMatrix.Dispose()

                ' Release the memory allocated for the graphic path
                _basePath.Dispose()
            End If
        End If

        Me._disposedValue = True

        ' Release resources allocated for the base class
        MyBase.Dispose(disposing)
    End Sub

    'Throws the paint attributes propertychanged event.
    Private Sub _paintAttributes_PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Handles _paintAttributes.PropertyChanged
        ' This passes changes made inside PaintAttributes, such as PenWidth, on as this
        ' marker's own change so the clock redraws. Because the field is WithEvents, assigning
        ' a new instance in the setter moves the handler to it.
        OnPropertyChanged(e)
    End Sub

    ''' <summary>
    ''' Raises the <see cref="Element.PropertyChanged"/> event.
    ''' </summary>
    ''' <param name="e">
    ''' A <see cref="System.ComponentModel.PropertyChangedEventArgs"/> object that contains information about a specific property.
    ''' </param>    
    ''' <remarks>
    ''' Updates element path if a marker's radius was changed.
    ''' </remarks>
    Protected Overrides Sub OnPropertyChanged(ByVal e As PropertyChangedEventArgs)
        ' Update the marker's graphic path if the marker's distance or clock radius was changed
        If e.PropertyName = "RelativeRadius" OrElse e.PropertyName = "ClockRadius" Then
            ' The outer end of the marker depends on Radius and ClockRadius, so a change to
            ' either must rebuild the path before listeners redraw.
            UpdateBasePath()
        End If

        ' Called after the rebuild, so handlers always see the updated path.
        MyBase.OnPropertyChanged(e)
    End Sub

    ''' <summary>
    ''' Raises the <see cref="CustomElementRequest"/> event.
    ''' </summary>
    ''' <param name="e">
    ''' A <see cref="CustomElementEventArgs"/> containing the event data.
    ''' </param>
    ''' <remarks>
    ''' Requests a path for a custom element. Raises an CustomElementRequest event.
    ''' </remarks>
    Protected Overridable Sub OnCustomElementRequest(ByVal e As CustomElementEventArgs)
        RaiseEvent CustomElementRequest(Me, e)
    End Sub

    'Transforms the element's path to the regular type.
    Private Sub ToRegular()
        _basePath.Reset()

        ' A zero length leaves the path empty, so nothing is drawn or rotated.
        If (_width <> 0 AndAlso Length <> 0) Then
            ' The outer end sits at y = ClockRadius - Radius and the inner end lies Length
            ' further down. With ClockRadius 100, Radius 90 and Length 20, the line runs from
            ' y 10 to y 30.
            Dim offset As PointF = New PointF(PivotalPoint.X, (ClockRadius - Radius))
            Dim offsetForBig As PointF = New PointF(PivotalPoint.X, (ClockRadius - (Radius - Length)))
            _basePath.AddLine(offset, offsetForBig)

            If (_width > 1.0F) Then
                ' Widen only uses the pen's width, so its colour doesn't matter. It turns the
                ' one-pixel centre line into an outline _width thick, which Paint then fills
                ' when the width is above 1.
                Dim pen As Pen = New Pen(Color.Transparent, _width)
                _basePath.Widen(pen)
                pen.Dispose()
            End If

            ' The widened outline is closed so it fills as one solid shape.
            _basePath.CloseAllFigures()
        End If
    End Sub

    'Transforms the element's path to the triangle type.
    Private Sub ToTriangle()
        _basePath.Reset()

        If (_width <> 0 AndAlso Length <> 0) Then
            Dim offset As PointF
            Dim offsetForBig As PointF
            Dim points() As PointF = New PointF(2) {}
            offset = New PointF(PivotalPoint.X, (ClockRadius - Radius))
            offsetForBig = New PointF(PivotalPoint.X, (ClockRadius - (Radius - Length)))
            ' The base is _width wide at the outer end and centred on the pivot X. With X 100
            ' and width 6 it spans 97 to 103, and the apex sits at the inner end.
            points(0) = New PointF((offset.X - (_width / 2.0F)), offset.Y)
            points(1) = New PointF((offset.X + (_width / 2.0F)), offset.Y)
            points(2) = offsetForBig
            _basePath.AddLines(points)
            _basePath.CloseAllFigures()
        End If
    End Sub

    'Transforms the element's path to the ring type.
    Private Sub ToRing()
        _basePath.Reset()

        If (_width <> 0 AndAlso Length <> 0) Then
            Dim offset As PointF = New PointF(PivotalPoint.X, (ClockRadius - Radius))
            Dim offsetForBig As PointF = New PointF(PivotalPoint.X, (ClockRadius - (Radius - Length)))
            ' The ellipse is _width across and Length tall, and its top touches the outer end.
            ' With width 6 and Length 20 it becomes an oval 6 by 20.
            Dim bounds As RectangleF = New RectangleF((offset.X - (_width / 2.0F)), offset.Y, _width, Length)
            _basePath.AddEllipse(bounds)
            _basePath.CloseAllFigures()
        End If
    End Sub

#End Region

End Class

#Region "Marker Converter"

''' <summary>
''' Provides the converting operations to and from Marker type.
''' </summary>
<DebuggerNonUserCodeAttribute()> _
Public Class MarkerConverter
    Inherits ExpandableObjectConverter

    ''' <summary>
    ''' Determines whether current <see cref="MarkerConverter"/> cam convert an object to the destination type.
    ''' </summary>
    ''' <param name="context">
    ''' The ITypeDescriptorContext object.
    ''' </param>
    ''' <param name="destinationType">
    ''' The destination type to which to convert the value.
    ''' </param>
    ''' <returns>
    ''' True if the converter can convert to the destination type; otherwise, False.
    ''' </returns>
    Public Overloads Overrides Function CanConvertTo(ByVal context As ITypeDescriptorContext, ByVal destinationType As Type) As Boolean
        ' Supporting InstanceDescriptor lets the forms designer write a marker into generated
        ' code as a constructor call.
        Return (destinationType Is GetType(InstanceDescriptor)) OrElse MyBase.CanConvertTo(context, destinationType)
    End Function

    ''' <summary>
    ''' Converts an object of the <see cref="Marker"/> type to a different Type.
    ''' </summary>
    ''' <param name="context">
    ''' The ITypeDescriptorContext object.
    ''' </param>
    ''' <param name="culture">
    ''' Represents culture-specific information.
    ''' </param>
    ''' <param name="value">
    ''' The object to convert.
    ''' </param>
    ''' <param name="destinationType">
    ''' The destination type to which to convert the value.
    ''' </param>      
    ''' <returns>
    ''' The converted object. Either instance of <see cref="InstanceDescriptor"/> or string.
    ''' </returns>        
    Public Overloads Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As CultureInfo, ByVal value As Object, ByVal destinationType As Type) As Object
        ' A missing destination type is rejected before any conversion is tried.
        If destinationType Is Nothing Then
            Throw New ArgumentNullException("destinationType")
        End If

        ' This is an exact type match. An object of a type derived from Marker is handed to
        ' the base converter instead.
        If value.GetType Is GetType(Marker) Then
            Dim mrk As Marker = CType(value, Marker)

            If destinationType Is GetType(InstanceDescriptor) Then
                Dim rtValue As InstanceDescriptor = Nothing
                ' The type list must match the twelve-argument constructor exactly, in the
                ' same order. If it differs, GetConstructor returns Nothing and conversion
                ' falls through to the base converter, so the designer no longer writes the
                ' marker as a constructor call.
                Dim constructorMember As ConstructorInfo = GetType(Marker).GetConstructor(New Type() {GetType(String), GetType(Single), GetType(Color), GetType(MarkerStyle), GetType(Boolean), GetType(Single), GetType(Single), GetType(Single), GetType(Single), GetType(PaintAttributes), GetType(SmoothMode), GetType(Object)})

                If constructorMember IsNot Nothing Then
                    ' The arguments follow that constructor's parameter order. Passing True
                    ' marks the descriptor as complete, so the designer emits no extra
                    ' property assignments after the constructor call.
                    rtValue = New InstanceDescriptor(constructorMember, New Object() {mrk.Name, mrk.Angle, mrk.Color, mrk.Style, mrk.Visible, mrk.ClockRadius, mrk.Width, mrk.RelativeLength, mrk.RelativeRadius, mrk.PaintAttributes, mrk.SmoothMode, mrk.Tag}, True)
                End If

                If rtValue IsNot Nothing Then
                    Return rtValue
                End If
            End If

            If destinationType Is GetType(String) Then
                ' Only the angle is shown, formatted with the current culture. An Angle of 30
                ' gives "Marker: {30}".
                Return "Marker: {" & mrk.Angle & "}"
            End If
        End If

        Return MyBase.ConvertTo(context, culture, value, destinationType)
    End Function

End Class

#End Region
