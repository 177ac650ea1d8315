' Implements a Windows Forms analog clock control whose face is built from separate drawable
' elements: three hands, a center point, 60 small markers, 12 big markers and 12 symbols. A timer
' tick, a UTC offset change or a Running change goes through UpdateTime. UpdateTime reads the
' current UTC time, shifts it by the offset and writes a value to each hand. Default markers and
' symbols are created in the Load handler, unless the array setters have already supplied them.
' Three Initalized flags record which arrays hold real elements, so that OnResize only walks
' filled arrays. OnPaint draws the elements in a fixed back-to-front order, and each element's
' events are forwarded as events of the clock.
Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.ComponentModel.Design
Imports System.Text
Imports System.Runtime.InteropServices

''' <summary>
''' In the designer, TimeChanged is the default event and UtcOffset is the default property for
''' simple data binding.
''' </summary>
<System.Diagnostics.DebuggerNonUserCode()> _
<DefaultProperty("Name"), _
DefaultEvent("TimeChanged"), _
[DebuggerDisplay]("DateTime = {DateTime}"), _
Description("Displays analog clock."), _
ToolboxBitmap(GetType(Clock), "clock.bmp"), _
DefaultBindingProperty("UtcOffset")> _
Public Class Clock

#Region " Component Code "

    ''' <summary>
    ''' The order of steps matters here. InitializeComponent gives the control its size,
    ''' SetClockRectangle turns that size into _radius, and only then are the hands and center
    ''' created, because each one receives _radius as a constructor argument. Markers and symbols
    ''' are not built here; that waits for Load, so that arrays assigned through the property
    ''' setters before then can take their place.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        SetClockRectangle()

        ' Initialize the clock's elements:
        _hourHand = New Hand("HourHand", _radius, 0.65, 5, 0.2, 30)
        _minuteHand = New Hand("MinuteHand", _radius, 0.8, 5, 0.2, 6)
        _secondHand = New Hand("SecondHand", _radius, 0.9, 1, 0.2, 6)
        _centerPoint = New Center(_radius, 0.03)

        ' Update the elements base-path:
        Me.HourHand.UpdateBasePath()
        ' UpdateBasePath runs after construction for each of the four fixed elements; markers get
        ' the same call when Load creates them or a setter assigns them.
        Me.MinuteHand.UpdateBasePath()
        Me.SecondHand.UpdateBasePath()
        Me.CenterPoint.UpdateBasePath()
    End Sub

#End Region

#Region " Custom Code "

#Region " Events "

    ''' <summary>
    ''' Events named for a single element (HourHandPainting, BigMarkerPainted and so on) are
    ''' forwarded from the elements' own events. The clock raises the remaining events itself, from
    ''' OnPaint and from the property setters.
    ''' </summary>
    <Category("Property Changed"), _
    Description("Occurs when the clock's time changed.")> _
    Public Event TimeChanged As EventHandler

    <Category("Property Changed"), _
    Description("Occurs when the clock's UTC changed.")> _
    Public Event UtcChanged As EventHandler

    <Category("Property Changed"), _
    Description("Occurs when the clock's update changed.")> _
    Public Event ClockRunningChanged As EventHandler

    <Category("Elements"), _
    Description("Occurs when an element property changed.")> _
    Public Event ElementPropertyChanged As PropertyChangedEventHandler

    <Category("Property Changed"), _
    Description("Occurs when the clock's frame color changed.")> _
    Public Event FrameColorChanged As EventHandler

    <Category("Property Changed"), _
    Description("Occurs when the clock's border style changed.")> _
    Public Event BorderStyleChanged As EventHandler

    <Category("Property Changed"), _
    Description("Occurs when the clock's update frequency changed.")> _
    Public Event UpdateFrequencyChanged As EventHandler

    <Category("Appearance"), _
    Description("Occurs when the clock's background needs repainting.")> _
    Public Event BackgroundPaint As PaintEventHandler

    <Category("Elements"), _
    Description("Occurs when a small-marker object needs repainting.")> _
    Public Event SmallMarkerPainting As EventHandler(Of PaintEventArgs)

    <Category("Elements"), _
    Description("Occurs when a small-marker objects had been painted.")> _
    Public Event SmallMarkerPainted As PaintEventHandler

    <Category("Elements"), _
    Description("Occurs when all small-marker objects had been painted.")> _
    Public Event SmallMarkersPainted As PaintEventHandler

    <Category("Elements"), _
    Description("Occurs when a big-marker object needs repainting.")> _
    Public Event BigMarkerPainting As EventHandler(Of PaintEventArgs)

    <Category("Elements"), _
    Description("Occurs when a big-marker objects had been painted.")> _
    Public Event BigMarkerPainted As PaintEventHandler

    <Category("Elements"), _
    Description("Occurs when all big-marker objects had been painted.")> _
    Public Event BigMarkersPainted As PaintEventHandler

    <Category("Appearance"), _
    Description("Occurs when the clock's frame needs repainting.")> _
    Public Event FramePainting As PaintEventHandler

    <Category("Appearance"), _
    Description("Occurs when the clock's frame had been painted.")> _
    Public Event FramePainted As PaintEventHandler

    <Category("Elements"), _
    Description("Occurs when a symbol object needs repainting.")> _
    Public Event SymbolPainting As EventHandler(Of PaintEventArgs)

    <Category("Elements"), _
    Description("Occurs when a symbol objects had been painted.")> _
    Public Event SymbolPainted As PaintEventHandler

    <Category("Elements"), _
    Description("Occurs when all symbol objects had been painted.")> _
    Public Event SymbolsPainted As PaintEventHandler

    <Category("Elements"), _
    Description("Occurs when a custom symbol painting is required.")> _
    Public Event CustomSymbolPainting As PaintEventHandler

    <Category("Elements"), _
    Description("Occurs when the hour-hand object needs repainting.")> _
    Public Event HourHandPainting As EventHandler(Of PaintEventArgs)

    <Category("Elements"), _
    Description("Occurs when the hour-hand object had been painted.")> _
    Public Event HourHandPainted As PaintEventHandler

    <Category("Elements"), _
    Description("Occurs when the minute-hand object needs repainting.")> _
    Public Event MinuteHandPainting As EventHandler(Of PaintEventArgs)

    <Category("Elements"), _
    Description("Occurs when the minute-hand object had been painted.")> _
    Public Event MinuteHandPainted As PaintEventHandler

    <Category("Elements"), _
    Description("Occurs when the second-hand object needs repainting.")> _
    Public Event SecondHandPainting As EventHandler(Of PaintEventArgs)

    <Category("Elements"), _
    Description("Occurs when the second-hand object had been painted.")> _
    Public Event SecondHandPainted As PaintEventHandler

    <Category("Elements"), _
    Description("Occurs when the center-point object needs repainting.")> _
    Public Event CenterPointPainting As EventHandler(Of PaintEventArgs)

    <Category("Elements"), _
    Description("Occurs when the center-point object had been painted.")> _
    Public Event CenterPointPainted As PaintEventHandler

    <Category("Elements"), _
    Description("Occurs when a custom element's GraphicsPath object is required.")> _
    Public Event CustomElementRequest As EventHandler(Of CustomElementEventArgs)

#End Region

    ''' <summary>
    ''' Declared WithEvents so that the Handles clauses below wire these four elements' events.
    ''' Their properties are ReadOnly, so these instances stay in place for the control's lifetime.
    ''' </summary>
    Private WithEvents _hourHand As Hand
    Private WithEvents _minuteHand As Hand
    Private WithEvents _secondHand As Hand
    Private WithEvents _centerPoint As Center

    ''' <summary>
    ''' The arrays have fixed sizes of 12, 60 and 12 slots. Every slot holds Nothing until
    ''' Clock_Load fills it or a property setter replaces the whole array.
    ''' </summary>
    Private _bigMarkers(11) As Marker
    Private _smallMarkers(59) As Marker
    Private _symbols(11) As Symbol

    ''' <summary>
    ''' A flag is set once its array holds real elements, whether those came from Load or from a
    ''' setter. Load skips creating defaults for any array whose flag is already set, and OnResize
    ''' only walks arrays whose flag is set.
    ''' </summary>
    Private _symbolsInitalized As Boolean
    Private _bigMarkersInitalized As Boolean
    Private _smallMarkersInitalized As Boolean

#Region " Properties "

#Region " Elements "

    ''' <summary>
    ''' Content serialization makes the designer write the hand's own properties onto the existing
    ''' instance, which fits a ReadOnly property with no setter.
    ''' </summary>
    <Category("Elements"), _
    Description("Represents clock's hour-hand object."), _
    DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
    Public ReadOnly Property HourHand() As Hand
        Get
            Return _hourHand
        End Get
    End Property

    <Category("Elements"), _
    Description("Represents clock's minute-hand object."), _
    DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
    Public ReadOnly Property MinuteHand() As Hand
        Get
            Return _minuteHand
        End Get
    End Property

    <Category("Elements"), _
    Description("Represents clock's second-hand object."), _
    DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
    Public ReadOnly Property SecondHand() As Hand
        Get
            Return _secondHand
        End Get
    End Property

    <Category("Elements"), _
    Description("Represents clock's center-point object."), _
    DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
    Public ReadOnly Property CenterPoint() As Center
        Get
            Return _centerPoint
        End Get
    End Property

    ''' <summary>
    ''' A replacement array must contain exactly 12 markers. Both checks run before any handler is
    ''' attached, so a rejected array leaves the old array and its flag untouched.
    ''' </summary>
    <Category("Elements"), _
    Description("Represents an array of clock's big-markers."), _
    DesignerSerializationVisibility(DesignerSerializationVisibility.Content), _
    TypeConverter(GetType(ElementArrayConverter)), _
    Editor(GetType(ElementArrayEditor), GetType(System.Drawing.Design.UITypeEditor))> _
    Public Property BigMarkers() As Marker()
        Get
            Return _bigMarkers
        End Get
        Set(ByVal value As Marker())
            ' Nothing is rejected before Length is read; reading Length on Nothing would otherwise
            ' throw a NullReferenceException.
            If value Is Nothing Then Throw New ArgumentNullException("bigMarkers")
            If value.Length <> 12 Then Throw New _
                ArgumentOutOfRangeException("bigMarkers", value, "The clock must have 12 big-markers!")
            ' Every element is subscribed, so a marker put into the array in place is taken up too.
            InitalizeBigMarkers(value)
            ' Setting the flag here means a later Load keeps these markers instead of overwriting
            ' them with defaults.
            _bigMarkersInitalized = True
            _bigMarkers = value
            ' Invalidate the clock's image:
            MyBase.Invalidate(False)
        End Set
    End Property

    <Category("Elements"), _
    Description("Represents an array of clock's small-markers."), _
    DesignerSerializationVisibility(DesignerSerializationVisibility.Content), _
    TypeConverter(GetType(ElementArrayConverter)), _
    Editor(GetType(ElementArrayEditor), GetType(System.Drawing.Design.UITypeEditor))> _
    Public Property SmallMarkers() As Marker()
        Get
            Return _smallMarkers
        End Get
        Set(ByVal value As Marker())
            ' The same checks as BigMarkers apply, but the required length is 60.
            If value Is Nothing Then Throw New ArgumentNullException("smallMarkers")
            If value.Length <> 60 Then _
                Throw New _
                    ArgumentOutOfRangeException("smallMarkers", value, "The clock must have 60 small-markers!")
            ' Same rule as BigMarkers: every element is subscribed and has its base path updated.
            InitalizeSmallMarkers(value)
            _smallMarkersInitalized = True
            _smallMarkers = value
            ' Invalidate the clock's image:
            MyBase.Invalidate(False)
        End Set
    End Property

    <Category("Elements"), _
    Description("Represents an array of clock's symbols."), _
    DesignerSerializationVisibility(DesignerSerializationVisibility.Content), _
    TypeConverter(GetType(ElementArrayConverter)), _
    Editor(GetType(ElementArrayEditor), GetType(System.Drawing.Design.UITypeEditor))> _
    Public Property Symbols() As Symbol()
        Get
            Return _symbols
        End Get
        Set(ByVal value As Symbol())
            If value Is Nothing Then Throw New ArgumentNullException("symbols")
            If value.Length <> 12 Then _
                Throw New _
                    ArgumentOutOfRangeException("symbols", value, "The clock must have 12 symbols!")
            InitalizeSymbols(value)
            ' As with the markers, setting this flag before Load stops the default symbols from
            ' being created.
            _symbolsInitalized = True
            _symbols = value
            MyBase.Invalidate(False)
        End Set
    End Property

#End Region

#Region " Behavior "

    <Category("Behavior"), _
    Description("Indicates the clock's Coordinated Universal Time (UTC) offset."), _
    RefreshProperties(RefreshProperties.Repaint), _
    DefaultValue(GetType(TimeSpan), "00:00:00"), _
    Bindable(True)> _
    Public Property UtcOffset() As TimeSpan
        Get
            Return _utcOffset
        End Get
        Set(ByVal value As TimeSpan)
            ' The range is checked before anything is stored, so 24:00:00 or -24:00:00 throws and
            ' leaves the offset as it was. An offset of 02:00:00 fails neither test and is
            ' accepted.
            If value < TimeSpan.Parse("-23:59:00") OrElse value > TimeSpan.Parse("23:59:00") Then _
                Throw New ArgumentOutOfRangeException("utcOffset", _
                    value, "The value must be in the range -23:59:00 to 23:59:00.")
            ' Assigning the current offset again does nothing: there is no recalculation and
            ' UtcChanged is not raised.
            If _utcOffset <> value Then
                _utcOffset = value
                UpdateTime()
                Me.OnUtcChanged(New EventArgs)
            End If
        End Set
    End Property

    <Category("Behavior"), _
    Description("Indicates whether the clock is running."), _
    DefaultValue(True), Bindable(True)> _
    Public Property Running() As Boolean
        Get
            ' The timer's Enabled flag is the only storage for this property.
            Return UpdateTimer.Enabled
        End Get
        Set(ByVal value As Boolean)
            ' When the state really changes, the time is recalculated at once, so Value and the
            ' hands are current even when the clock stops. ClockRunningChanged is raised after
            ' that.
            If UpdateTimer.Enabled <> value Then
                UpdateTimer.Enabled = value
                UpdateTime()
                Me.OnClockRunningChanged(New EventArgs)
            End If
        End Set
    End Property

    <Category("Behavior"), _
    Description("Indicates the clock's update frequency (in milliseconds)."), _
    DefaultValue(100), Bindable(True)> _
    Public Property UpdateFrequency() As Integer
        Get
            Return UpdateTimer.Interval
        End Get
        Set(ByVal value As Integer)
            ' OrElse short-circuits, so 0 and negative values are rejected by the range tests
            ' before 100 Mod value is evaluated, which keeps a zero divisor out of the Mod. For
            ' example, 30 passes both range tests, but 100 Mod 30 is 10, so it throws; 25 gives a
            ' remainder of 0 and is accepted.
            If value > 100 OrElse value < 1 OrElse 100 Mod value <> 0 Then
                Dim sb As New StringBuilder
                sb.AppendLine("The value should be in the range 1 to 100 and must divide 100 without a remainder.")
                sb.AppendLine("Example:")
                sb.AppendLine("1")
                sb.AppendLine("2")
                sb.AppendLine("4")
                sb.AppendLine("5")
                sb.AppendLine("10")
                sb.AppendLine("20")
                sb.AppendLine("25")
                sb.AppendLine("50")
                sb.AppendLine("100")
                Throw New _
                    ArgumentOutOfRangeException("updateFrequency", value, sb.ToString)
            End If
            ' There is no equality check here, unlike the other setters, so UpdateFrequencyChanged
            ' is raised even when the interval does not change.
            UpdateTimer.Interval = value
            Me.OnUpdateFrequencyChanged(New EventArgs)
        End Set
    End Property

    <Category("Behavior"), _
    Description("The clock's date and time.")> _
    Public ReadOnly Property Value() As Date
        Get
            ' _dateTime changes only inside UpdateTime. This is therefore the time of the last
            ' tick, Load, offset change or Running change, not a fresh reading of the system
            ' clock.
            Return _dateTime
        End Get
    End Property

#End Region

#Region " Appearance "

    <Category("Appearance"), _
    Description("Indicates the clock's frame color."), _
    DefaultValue(GetType(Color), "Black"), Bindable(True)> _
    Public Property FrameColor() As Color
        Get
            Return Me._frameColor
        End Get
        Set(ByVal value As Color)
            ' Invalidate(False) schedules a repaint of this control only, not of its child
            ' controls; the frame itself is redrawn in OnFramePainting.
            If _frameColor <> value Then
                _frameColor = value
                MyBase.Invalidate(False)
                Me.OnFrameColorChanged(New EventArgs)
            End If
        End Set
    End Property

    <Category("Appearance"), _
    Description("Indicates the clock's border style"), _
    DefaultValue(GetType(BorderStyles), "None"), _
    Bindable(True)> _
    Public Property BorderStyle() As BorderStyles
        Get
            Return _borderStyle
        End Get
        Set(ByVal value As BorderStyles)
            ' Enum.IsDefined accepts only values that are named members. A combination of flags
            ' without its own name is therefore rejected here, even though the rest of the code
            ' tests the style bit by bit.
            If Not [Enum].IsDefined(GetType(BorderStyles), value) Then _
                Throw New InvalidEnumArgumentException("borderStyle", CInt(value), _
                    GetType(BorderStyles))
            If _borderStyle <> value Then
                _borderStyle = value
                ' The clip region follows the new style at once. Refresh repaints synchronously,
                ' so the new frame shows immediately, rather than waiting like the deferred
                ' Invalidate used by the other setters.
                SetClockRegion()
                Refresh()
                Me.OnBorderStyleChanged(New EventArgs)
            End If
        End Set
    End Property

#End Region

#Region " Non-Browsable Properties "

    <Browsable(False)> _
    Public ReadOnly Property Rectangle() As RectangleF
        Get
            ' Rectangle and Radius return the values last computed by SetClockRectangle, either in
            ' the constructor or in OnResize.
            Return _rect
        End Get
    End Property

    <Browsable(False)> _
    Public ReadOnly Property Radius() As Single
        Get
            Return _radius
        End Get
    End Property

    <Browsable(False)> _
    Public ReadOnly Property Initialized() As Boolean
        Get
            ' And on Booleans evaluates all three flags, so the result is True only once the big
            ' markers, small markers and symbols are all set.
            Return Me._bigMarkersInitalized And Me._smallMarkersInitalized And Me._symbolsInitalized
        End Get
    End Property

#End Region

#End Region

#Region " Methods "

    ''' <summary>
    ''' Converts a polar position around startPoint into screen coordinates. The angle is in
    ''' radians, measured counterclockwise from the positive X axis, and Y is subtracted because
    ''' screen Y grows downward. Example: startPoint (50, 50), angle π/2 and radius 10 give x = 50 +
    ''' 0 = 50 and y = 50 − 10 = 40, the point straight above startPoint.
    ''' </summary>
    Public Shared Function GetPoint(ByVal startPoint As PointF, ByVal angle As Double, ByVal radius As Single) As PointF
        Dim y As Single = CSng(startPoint.Y - (Math.Sin(angle) * radius))
        Dim x As Single = CSng(startPoint.X + (Math.Cos(angle) * radius))
        Return New PointF(x, y)
    End Function

#End Region

#Region " Private Methods "

#Region " General "

    ''' <summary>
    ''' The displayed time is UtcNow plus the offset's ticks, so the machine's local time zone plays
    ''' no part. Each hand gets a value in its own unit (seconds, minutes or hours), and the Motion
    ''' setting chooses whole steps or a fractional sweep. UpdateTime does not call Invalidate
    ''' itself.
    ''' </summary>
    Private Sub UpdateTime()
        _dateTime = Date.UtcNow.AddTicks(_utcOffset.Ticks)
        ' A Static local keeps its value between calls on the same instance. Its start value of -1
        ' can never equal a Second value, so the first call always raises TimeChanged.
        Static lastTick As Integer = -1
        If _secondHand.Motion = HandMotion.Step Then
            _secondHand.Value = _dateTime.Second
        Else
            ' The / operator yields a Double, so the milliseconds are kept as a fraction: 12 s and
            ' 345 ms gives 12.345.
            _secondHand.Value = _dateTime.Second + (_dateTime.Millisecond / 1000)
        End If
        If Me.MinuteHand.Motion = HandMotion.Step Then
            _minuteHand.Value = _dateTime.Minute
        Else
            ' For a sweeping minute hand, 30 min 15 s gives 30 + 15/60 = 30.25.
            _minuteHand.Value = _dateTime.Minute + (_dateTime.Second / 60)
        End If
        ' The hour hand ignores its Motion setting and always sweeps. It receives the hour of the
        ' day (0 to 23) plus the minute fraction, so 14:30 gives 14.5.
        _hourHand.Value = (_dateTime.Hour + (_dateTime.Minute / 60))

        ' TimeChanged fires once for each new Second value, not on every timer tick. With a 100 ms
        ' interval, about ten ticks pass between events.
        If lastTick <> _dateTime.Second Then
            lastTick = _dateTime.Second
            Me.OnTimeChanged(New EventArgs)
        End If
    End Sub

    ''' <summary>
    ''' The face is a square anchored at the top-left corner, with a side equal to the smaller of
    ''' width and height. Example: a 200×150 control gives a 150×150 rectangle and a radius of 75,
    ''' and the remaining 50 pixels on the right lie outside the face.
    ''' </summary>
    Private Sub SetClockRectangle()
        If Me.Width < Me.Height Then
            _rect = New RectangleF(0, 0, Me.Width, Me.Width)
        ElseIf Me.Width > Me.Height Then
            _rect = New RectangleF(0, 0, Me.Height, Me.Height)
        Else
            _rect = New RectangleF(0, 0, Me.Width, Me.Width)
        End If
        _radius = _rect.Width / 2
    End Sub

    Private Sub SetClockRegion()
        ' BorderStyles is tested as bit flags. When the Round bit is set, the control is clipped
        ' to an ellipse that starts one pixel above and to the left of the face. Otherwise it is
        ' clipped to the square, which also hides the leftover strip on the longer side.
        If (_borderStyle And BorderStyles.Round) <> 0 Then
            Dim g As New System.Drawing.Drawing2D.GraphicsPath
            g.AddEllipse(_rect.X - 1, _rect.Y - 1, _rect.Width + 1, _rect.Height + 1)
            g.CloseAllFigures()
            Me.Region = New Region(g)
            g.Dispose()
        Else
            Dim gp As New System.Drawing.Drawing2D.GraphicsPath
            gp.AddRectangle(_rect)
            gp.CloseAllFigures()
            Me.Region = New Region(gp)
            gp.Dispose()
        End If
    End Sub

#End Region

#Region " Initalize "

    ''' <summary>
    ''' Each element's handlers are removed before they are added, so an element is subscribed once.
    ''' Elements of an earlier array keep theirs; only the Dispose path removes them.
    ''' </summary>
    Private Sub InitalizeBigMarkers(ByVal markerArray As Marker())
        ' Subscribe to the marker's events:
        For Each m As Marker In markerArray
            ' RemoveHandler ignores a delegate that was never added, so removing first does no
            ' harm for a brand-new marker.
            RemoveHandler m.PropertyChanged, AddressOf Element_PropertyChanged
            RemoveHandler m.CustomElementRequest, AddressOf Elements_CustomElementRequest
            RemoveHandler m.ElementPainting, AddressOf Me.BigMarkers_ElementPainting
            RemoveHandler m.ElementPainted, AddressOf Me.BigMarkers_ElementPainted
            AddHandler m.PropertyChanged, AddressOf Element_PropertyChanged
            AddHandler m.CustomElementRequest, AddressOf Elements_CustomElementRequest
            AddHandler m.ElementPainting, AddressOf Me.BigMarkers_ElementPainting
            AddHandler m.ElementPainted, AddressOf Me.BigMarkers_ElementPainted
            m.UpdateBasePath()
        Next
    End Sub

    ''' <summary>
    ''' Follows the same pattern as InitalizeBigMarkers, but routes painting to the small-marker
    ''' events.
    ''' </summary>
    Private Sub InitalizeSmallMarkers(ByVal markerArray As Marker())
        ' Subscribe to the marker's events:
        For Each m As Marker In markerArray
            RemoveHandler m.PropertyChanged, AddressOf Element_PropertyChanged
            RemoveHandler m.CustomElementRequest, AddressOf Elements_CustomElementRequest
            RemoveHandler m.ElementPainting, AddressOf Me.SmallMarkers_ElementPainting
            RemoveHandler m.ElementPainted, AddressOf Me.SmallMarkers_ElementPainted
            AddHandler m.PropertyChanged, AddressOf Element_PropertyChanged
            AddHandler m.CustomElementRequest, AddressOf Elements_CustomElementRequest
            AddHandler m.ElementPainting, AddressOf Me.SmallMarkers_ElementPainting
            AddHandler m.ElementPainted, AddressOf Me.SmallMarkers_ElementPainted
            m.UpdateBasePath()
        Next
    End Sub

    ''' <summary>
    ''' Symbols get the same remove-then-add treatment, with CustomSymbolPainting in place of
    ''' CustomElementRequest. Unlike the markers, no base-path update is made for them here.
    ''' </summary>
    Private Sub InitalizeSymbols(ByVal symbolArray As Symbol())
        ' Subscribe to the symbol's events:
        For Each s As Symbol In symbolArray
            RemoveHandler s.PropertyChanged, AddressOf Element_PropertyChanged
            RemoveHandler s.CustomSymbolPainting, AddressOf Symbols_ElementCustomPainting
            RemoveHandler s.ElementPainting, AddressOf Me.Symbols_ElementPainting
            RemoveHandler s.ElementPainted, AddressOf Me.Symbols_ElementPainted
            AddHandler s.PropertyChanged, AddressOf Element_PropertyChanged
            AddHandler s.CustomSymbolPainting, AddressOf Symbols_ElementCustomPainting
            AddHandler s.ElementPainting, AddressOf Me.Symbols_ElementPainting
            AddHandler s.ElementPainted, AddressOf Me.Symbols_ElementPainted
        Next
    End Sub

#End Region

#End Region

#Region " Event Handlers "

    ''' <summary>
    ''' Fills each array that no setter has filled yet, then reads the time once so the hands are
    ''' correct before the first tick. An array assigned earlier keeps its own elements.
    ''' </summary>
    Private Sub Clock_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Check if the elements have been initalized.
        If Not _smallMarkersInitalized Then
            ' If not, create new small-markers:
            For i As Integer = 0 To 59
                ' Calculate the marker's angle:
                Dim angle As Integer = 90 - (i * 6)
                ' Angles start at 90 and drop by 6 per index, and negative results wrap into 0 to
                ' 359. For example, i = 15 gives 0, and i = 16 gives -6, stored as 354. The names
                ' therefore run SmallMarker90, SmallMarker84, and so on.
                If angle < 0 Then
                    angle += 360
                End If
                ' Create a small marker:
                Dim sm As New Marker("SmallMarker" & angle, _radius, 1, angle, Color.Black, 1, 0.03, True)
                _smallMarkers(i) = sm

                ' Subscribe to the marker's events:
                AddHandler sm.PropertyChanged, AddressOf Element_PropertyChanged
                ' Handlers are added directly, with no RemoveHandler first, because each marker in
                ' this loop was just created.
                AddHandler sm.CustomElementRequest, AddressOf Elements_CustomElementRequest
                AddHandler sm.ElementPainting, AddressOf Me.SmallMarkers_ElementPainting
                AddHandler sm.ElementPainted, AddressOf Me.SmallMarkers_ElementPainted
                ' Update the marker's base-path:
                sm.UpdateBasePath()
            Next
            ' Indicate that the small markers had been initalized.
            _smallMarkersInitalized = True
        End If

        ' Check if the elements have been initalized.
        If Not _bigMarkersInitalized Then
            ' If not, create a new big-marker:
            For i As Integer = 0 To 11
                ' Calculate the marker's angle:
                Dim angle As Integer = 90 - (i * 30)
                ' The same wrap applies with 30-degree steps: i = 3 gives 0, i = 4 gives -30,
                ' stored as 330, and i = 11 gives 120, hence the name BigMarker120.
                If angle < 0 Then
                    angle += 360
                End If
                ' Create a big-marker:
                Dim bm As New Marker("BigMarker" & angle, _radius, 1, angle, Color.Black, 1, 0.06)
                _bigMarkers(i) = bm

                ' Subscribe to the marker's events:
                AddHandler bm.PropertyChanged, AddressOf Element_PropertyChanged
                AddHandler bm.CustomElementRequest, AddressOf Elements_CustomElementRequest
                AddHandler bm.ElementPainting, AddressOf Me.BigMarkers_ElementPainting
                AddHandler bm.ElementPainted, AddressOf Me.BigMarkers_ElementPainted
                ' Update the marker's base-path:
                bm.UpdateBasePath()
            Next
            ' Indicate that the big markers had been initalized.
            _bigMarkersInitalized = True
        End If

        ' Symbols use the same twelve angles as the big markers, and the loop index i is also
        ' passed to each new symbol.
        If Not _symbolsInitalized Then
            ' If not, create a new symbol:
            For i As Integer = 0 To 11
                ' Calculate the symbol's angle:
                Dim angle As Integer = 90 - (i * 30)
                If angle < 0 Then
                    angle += 360
                End If
                ' Create a symbol:
                Dim s As New Symbol("Symbol" & angle, _radius, 0.82, angle, i, New Point(1, 1))
                _symbols(i) = s
                ' Subscribe to the symbol's events:
                AddHandler s.PropertyChanged, AddressOf Element_PropertyChanged
                AddHandler s.CustomSymbolPainting, AddressOf Me.Symbols_ElementCustomPainting
                AddHandler s.ElementPainting, AddressOf Me.Symbols_ElementPainting
                AddHandler s.ElementPainted, AddressOf Me.Symbols_ElementPainted
            Next
            ' Indicate that the symbols had been initalized.
            _symbolsInitalized = True
        End If

        ' Invoke the UpdateTime method to update the clock's hands:
        UpdateTime()
    End Sub

    ''' <summary>
    ''' Each tick recomputes the time; the interval comes from UpdateFrequency.
    ''' </summary>
    Private Sub UpdateTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles UpdateTimer.Tick
        UpdateTime()
    End Sub

    Private Sub Clock_EnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.EnabledChanged
        ' Disabling the control stops the timer through the Running setter, which also raises
        ' ClockRunningChanged; enabling the control starts the timer again.
        Me.Running = Me.Enabled
    End Sub

    'Optimization purposes:
    Private Sub Elements_CustomElementRequest(ByVal sender As Object, ByVal e As CustomElementEventArgs) _
            Handles _hourHand.CustomElementRequest, _minuteHand.CustomElementRequest, _
            _secondHand.CustomElementRequest, _centerPoint.CustomElementRequest
        ' The requesting element is passed on as sender, so a single handler can tell the requests
        ' apart. Markers reach this method through AddHandler, not through the Handles clause.
        RaiseEvent CustomElementRequest(sender, e)
    End Sub

#Region " Hour Hand Event Handlers "

    ''' <summary>
    ''' Forwarded element events keep the element as sender; only the events the clock raises from
    ''' OnPaint and its own setters pass Me.
    ''' </summary>
    Private Sub _hourHand_ElementPainted(ByVal sender As Object, _
            ByVal e As System.Windows.Forms.PaintEventArgs) Handles _hourHand.ElementPainted
        RaiseEvent HourHandPainted(sender, e)
    End Sub

    Private Sub _hourHand_ElementPainting(ByVal sender As Object, _
            ByVal e As PaintEventArgs) Handles _hourHand.ElementPainting
        RaiseEvent HourHandPainting(sender, e)
    End Sub

#End Region

#Region " Minute Hand Event Handlers "

    Private Sub _minuteHand_ElementPainted(ByVal sender As Object, _
            ByVal e As System.Windows.Forms.PaintEventArgs) Handles _minuteHand.ElementPainted
        RaiseEvent MinuteHandPainted(sender, e)
    End Sub

    Private Sub _minuteHand_ElementPainting(ByVal sender As Object, _
            ByVal e As PaintEventArgs) Handles _minuteHand.ElementPainting
        RaiseEvent MinuteHandPainting(sender, e)
    End Sub

#End Region

#Region " Second Hand Event Handlers "

    Private Sub _secondHand_ElementPainted(ByVal sender As Object, _
            ByVal e As System.Windows.Forms.PaintEventArgs) Handles _secondHand.ElementPainted
        RaiseEvent SecondHandPainted(sender, e)
    End Sub

    Private Sub _secondHand_ElementPainting(ByVal sender As Object, _
            ByVal e As PaintEventArgs) Handles _secondHand.ElementPainting
        RaiseEvent SecondHandPainting(sender, e)
    End Sub

#End Region

#Region " Center Point Event Handlers "

    Private Sub _centerPoint_ElementPainted(ByVal sender As Object, _
            ByVal e As System.Windows.Forms.PaintEventArgs) Handles _centerPoint.ElementPainted
        RaiseEvent CenterPointPainted(sender, e)
    End Sub

    Private Sub _centerPoint_ElementPainting(ByVal sender As Object, _
            ByVal e As PaintEventArgs) Handles _centerPoint.ElementPainting
        RaiseEvent CenterPointPainting(sender, e)
    End Sub


#End Region

#Region " BigMarkers "

    'Optimization purposes:
    Private Sub BigMarkers_ElementPainting(ByVal sender As Object, _
            ByVal e As PaintEventArgs)
        ' All 12 big markers share this handler, so sender is the only way to tell which marker is
        ' painting.
        RaiseEvent BigMarkerPainting(sender, e)
    End Sub

    'Optimization purposes:
    Private Sub BigMarkers_ElementPainted(ByVal sender As Object, _
            ByVal e As System.Windows.Forms.PaintEventArgs)
        RaiseEvent BigMarkerPainted(sender, e)
    End Sub

#End Region

#Region " SmallMarkers "

    'Optimization purposes:
    Private Sub SmallMarkers_ElementPainting(ByVal sender As Object, _
            ByVal e As PaintEventArgs)
        ' All 60 small markers share this handler, and sender identifies the individual marker.
        RaiseEvent SmallMarkerPainting(sender, e)
    End Sub

    'Optimization purposes:
    Private Sub SmallMarkers_ElementPainted(ByVal sender As Object, _
            ByVal e As System.Windows.Forms.PaintEventArgs)
        RaiseEvent SmallMarkerPainted(sender, e)
    End Sub

#End Region

#Region " Symbols "

    'Optimization purposes:
    Private Sub Symbols_ElementPainting(ByVal sender As Object, _
            ByVal e As PaintEventArgs)
        RaiseEvent SymbolPainting(sender, e)
    End Sub

    'Optimization purposes:
    Private Sub Symbols_ElementPainted(ByVal sender As Object, _
            ByVal e As System.Windows.Forms.PaintEventArgs)
        RaiseEvent SymbolPainted(sender, e)
    End Sub

    'Optimization purposes:
    Private Sub Symbols_ElementCustomPainting(ByVal sender As Object, _
            ByVal e As System.Windows.Forms.PaintEventArgs)
        ' Forwards a symbol's request for custom painting, passing the same PaintEventArgs so the
        ' handler draws on the clock's Graphics.
        RaiseEvent CustomSymbolPainting(sender, e)
    End Sub

#End Region

    'Optimization purposes:
    Private Sub Element_PropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs) _
            Handles _hourHand.PropertyChanged, _minuteHand.PropertyChanged, _
            _secondHand.PropertyChanged, _centerPoint.PropertyChanged
        ' Any element property change repaints the whole control, with False leaving child
        ' controls alone, before listeners are told about the change.
        MyBase.Invalidate(False)
        RaiseEvent ElementPropertyChanged(sender, e)
    End Sub

#End Region

#Region " Overriden Methods "

    ''' <summary>
    ''' Draws back to front in this order: background handlers, small markers, big markers, symbols,
    ''' the hour, minute and second hands, the center point, and finally the frame. Each later layer
    ''' covers the earlier ones, so the second hand lies over the minute hand and the center point
    ''' over all three. MyBase.OnPaint runs last, so handlers of the control's Paint event draw on
    ''' top of the finished clock.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)

        Me.OnBackgroundPaint(e)

        For Each m As Marker In _smallMarkers
            m.Paint(e)
        Next
        ' Raised once after all 60 small markers are drawn, in addition to any events raised for
        ' individual markers.
        Me.OnSmallMarkersPainted(e)

        For Each m As Marker In _bigMarkers
            m.Paint(e)
        Next
        Me.OnBigMarkersPainted(e)

        For Each s As Symbol In _symbols
            s.Paint(e)
        Next
        Me.OnSymbolsPainted(e)

        _hourHand.Paint(e)
        _minuteHand.Paint(e)
        _secondHand.Paint(e)

        _centerPoint.Paint(e)

        ' Frame drawing goes through an Overridable method, so a derived class can replace it.
        Me.OnFramePainting(e)

        MyBase.OnPaint(e)
    End Sub

    ''' <summary>
    ''' The clock paints no background of its own in this method; anything behind the markers comes
    ''' from BackgroundPaint handlers or a derived override.
    ''' </summary>
    Protected Overridable Sub OnBackgroundPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        RaiseEvent BackgroundPaint(Me, e)
    End Sub

    Protected Overridable Sub OnSmallMarkersPainted(ByVal e As System.Windows.Forms.PaintEventArgs)
        RaiseEvent SmallMarkersPainted(Me, e)
    End Sub

    Protected Overridable Sub OnBigMarkersPainted(ByVal e As System.Windows.Forms.PaintEventArgs)
        RaiseEvent BigMarkersPainted(Me, e)
    End Sub

    Protected Overridable Sub OnSymbolsPainted(ByVal e As System.Windows.Forms.PaintEventArgs)
        RaiseEvent SymbolsPainted(Me, e)
    End Sub

    ''' <summary>
    ''' FramePainting is raised before the frame lines are drawn, so anything a handler draws ends
    ''' up under them; FramePainted follows the drawing.
    ''' </summary>
    Protected Overridable Sub OnFramePainting(ByVal e As System.Windows.Forms.PaintEventArgs)
        RaiseEvent FramePainting(Me, e)

        Dim p As New Pen(_frameColor)
        ' The two bits are tested separately, so a style that carries both draws the circle and
        ' the square. The -1 on width and height keeps the right and bottom lines inside the face,
        ' because an outline drawn with a one-pixel pen covers Width + 1 pixels.
        If (_borderStyle And BorderStyles.RoundFrame) <> 0 Then
            e.Graphics.DrawEllipse(p, _rect.X, _rect.Y, _rect.Width - 1, _rect.Height - 1)
        End If
        If (_borderStyle And BorderStyles.FixedSingle) <> 0 Then
            e.Graphics.DrawRectangle(p, _rect.X, _rect.Y, _rect.Width - 1, _rect.Height - 1)
        End If
        p.Dispose()

        OnFramePainted(e)
    End Sub

    Protected Overridable Sub OnFramePainted(ByVal e As System.Windows.Forms.PaintEventArgs)
        RaiseEvent FramePainted(Me, e)
    End Sub

    ''' <summary>
    ''' Recomputes the square and the clip region from the new size, then passes the new radius to
    ''' every element. Marker and symbol arrays are walked only once their flags are set, because
    ''' before that their slots hold Nothing.
    ''' </summary>
    Protected Overrides Sub OnResize(ByVal e As System.EventArgs)
        SetClockRectangle()
        SetClockRegion()
        _centerPoint.ClockRadius = _radius
        _hourHand.ClockRadius = _radius
        _minuteHand.ClockRadius = _radius
        _secondHand.ClockRadius = _radius
        If _bigMarkersInitalized Then
            For Each m As Marker In _bigMarkers
                m.ClockRadius = _radius
            Next
        End If
        If _smallMarkersInitalized Then
            For Each s As Marker In _smallMarkers
                s.ClockRadius = _radius
            Next
        End If
        If _symbolsInitalized Then
            For Each s As Symbol In _symbols
                s.ClockRadius = _radius
            Next
        End If
    End Sub

#Region " OnPropertyChanged "

    ''' <summary>
    ''' Each On method only raises its event, so a derived class can override one to add work before
    ''' or after raising it, or to suppress it.
    ''' </summary>
    Protected Overridable Sub OnTimeChanged(ByVal e As EventArgs)
        RaiseEvent TimeChanged(Me, e)
    End Sub

    Protected Overridable Sub OnUtcChanged(ByVal e As EventArgs)
        RaiseEvent UtcChanged(Me, e)
    End Sub

    Protected Overridable Sub OnFrameColorChanged(ByVal e As EventArgs)
        RaiseEvent FrameColorChanged(Me, e)
    End Sub

    Protected Overridable Sub OnBorderStyleChanged(ByVal e As EventArgs)
        RaiseEvent BorderStyleChanged(Me, e)
    End Sub

    Protected Overridable Sub OnUpdateFrequencyChanged(ByVal e As EventArgs)
        RaiseEvent UpdateFrequencyChanged(Me, e)
    End Sub

    Protected Overridable Sub OnClockRunningChanged(ByVal e As EventArgs)
        RaiseEvent ClockRunningChanged(Me, e)
    End Sub

#End Region

#End Region

#Region " Private Propertirs "

    ''' <summary>
    ''' _rect and _radius are written only by SetClockRectangle, and _dateTime only by UpdateTime.
    ''' </summary>
    Private _rect As RectangleF
    Private _borderStyle As BorderStyles
    Private _dateTime As Date
    ''' <summary>
    ''' Black matches the DefaultValue attribute on FrameColor, so the designer does not serialize a
    ''' color left unchanged.
    ''' </summary>
    Private _frameColor As Color = Color.Black
    Private _radius As Single
    ''' <summary>
    ''' Starts at zero, which matches the 00:00:00 DefaultValue declared on UtcOffset.
    ''' </summary>
    Private _utcOffset As TimeSpan

#End Region

#End Region

End Class
