' Provides the abstract base for clock parts. It stores a part's name, fixed angle, color,
' visibility, radius relative to the clock, the clock's own radius and a free tag. Each setter
' raises PropertyChanged only when the value actually changes. Derived types must implement Paint
' and can raise the painting events around it. Radius combines the two radius values into an
' absolute reach. Disposing releases the tag when it implements IDisposable, and derived types
' chain their own cleanup into Dispose(Boolean).
Imports System.ComponentModel

<DebuggerNonUserCode(), TypeConverter(GetType(ElementConverter)), DefaultProperty("Color")> _
Public MustInherit Class Element

    Implements IDisposable
    ''' <summary>
    ''' These events are Friend, so only code in this assembly can subscribe to them.
    ''' </summary>
    Friend Event PropertyChanged As PropertyChangedEventHandler
    Friend Event ElementPainting As EventHandler(Of PaintEventArgs)
    Friend Event ElementPainted As System.Windows.Forms.PaintEventHandler

    Private _name As String
    ''' <summary>
    ''' Set once by the constructor and returned by the overridable Angle property; derived types
    ''' may compute their angle instead.
    ''' </summary>
    Private ReadOnly _angle As Single
    Private _color As Color
    Private _visible As Boolean
    Private _relativeRadius As Single
    Private _clockRadius As Single
    Private _tag As Object

#Region "Public properties"

    <Browsable(False)> _
    Public ReadOnly Property Radius As Single
        Get
            ' Absolute reach in pixels: a clock radius of 100 and a relative radius of 0.8 give
            ' 80.
            Return _clockRadius * _relativeRadius
        End Get
    End Property

    <Browsable(False)> _
    Public ReadOnly Property Name As String
        Get
            Return _name
        End Get
    End Property

    <Browsable(False)> _
    Public ReadOnly Property PivotalPoint As PointF
        Get
            ' The clock's center, measured from the top-left of its bounds, less half a pixel: a
            ' clock radius of 100 gives (99.5, 99.5).
            Return New PointF(_clockRadius - 0.5F, _clockRadius - 0.5F)
        End Get
    End Property

#End Region

#Region "Protected and friend properties"

    <Browsable(False)> _
    Protected Friend Property ClockRadius As Single
        Get
            Return _clockRadius
        End Get
        Set(ByVal clockRadius As Single)
            ' An equal value returns early, so no event fires; zero is accepted and only negative
            ' values throw.
            If _clockRadius <> clockRadius Then
                If clockRadius < 0 Then
                    Throw New ArgumentOutOfRangeException("clockRadius", clockRadius, "The clock's radius must be a positive number.")
                End If
                _clockRadius = clockRadius
                OnPropertyChanged(New PropertyChangedEventArgs("ClockRadius"))
            End If
        End Set
    End Property

    <Browsable(False)> _
    Public Overridable ReadOnly Property Angle As Single
        Get
            Return _angle
        End Get
    End Property

#End Region

#Region "Public properties that appear on the Properties pane"

    <Description("Indicates either the element's relative radius (from the center point to the element) or relative prime length (starting from the center to the end of the element) that is directly proportional to the clock's radius."), Category("Layout"), TypeConverter(GetType(PercentageConverter)), DefaultValue(1.0F)> _
    Public Property RelativeRadius As Single
        Get
            Return _relativeRadius
        End Get
        Set(ByVal relativeRadius As Single)
            If _relativeRadius <> relativeRadius Then
                ' The relative radius is a fraction of the clock radius, so 0 and 1 are both
                ' allowed, and anything outside throws before the field changes.
                If relativeRadius < 0 OrElse relativeRadius > 1 Then
                    Throw New ArgumentOutOfRangeException("relativeRadius", relativeRadius, "The value should be in the range 0% to 100%.")
                End If
                _relativeRadius = relativeRadius
                OnPropertyChanged(New PropertyChangedEventArgs("RelativeRadius"))
            End If
        End Set
    End Property

    <Description("Indicates whether the element is visible."), Category("Appearance"), DefaultValue(True)> _
    Public Property Visible As Boolean
        Get
            Return _visible
        End Get
        Set(ByVal visible As Boolean)
            If _visible <> visible Then
                _visible = visible
                OnPropertyChanged(New PropertyChangedEventArgs("Visible"))
            End If
        End Set
    End Property

    <Description("Indicates the element's color."), Category("Appearance"), DefaultValue(GetType(Color), "Black")> _
    Public Property Color As Color
        Get
            Return _color
        End Get
        Set(ByVal col As Color)
            If _color <> col Then
                _color = col
                OnPropertyChanged(New PropertyChangedEventArgs("Color"))
            End If
        End Set
    End Property

    <Description("User-defined data associated with the object."), Category("Data"), TypeConverter(GetType(StringConverter)), DefaultValue("")> _
    Public Property Tag As Object
        Get
            Return _tag
        End Get
        Set(ByVal t As Object)
            ' Assigning the tag raises no PropertyChanged event; whatever IDisposable tag is held
            ' at disposal time is disposed with the element.
            _tag = t
        End Set
    End Property

#End Region

#Region "Constructor"

    ''' <summary>
    ''' Fields are assigned directly rather than through the setters, so construction neither checks
    ''' ranges nor raises PropertyChanged.
    ''' </summary>
    Protected Sub New(ByVal name As String, ByVal angle As Single, ByVal col As Color, ByVal visible As Boolean, ByVal relativeRadius As Single, ByVal clockRadius As Single, ByVal tag As Object)
        _name = name
        _angle = angle
        _color = col
        _visible = visible
        _relativeRadius = relativeRadius
        _clockRadius = clockRadius
        _tag = tag
    End Sub

#End Region

#Region "Methods"
    Protected Overridable Sub OnPropertyChanged(ByVal e As PropertyChangedEventArgs)
        RaiseEvent PropertyChanged(Me, e)
    End Sub

    Protected Overridable Sub OnElementPainting(ByVal e As PaintEventArgs)
        RaiseEvent ElementPainting(Me, e)
    End Sub

    Protected Overridable Sub OnElementPainted(ByVal e As System.Windows.Forms.PaintEventArgs)
        RaiseEvent ElementPainted(Me, e)
    End Sub

    ''' <summary>
    ''' Friend, so painting can only be started from inside this assembly; each derived type draws
    ''' its own shape onto the supplied Graphics.
    ''' </summary>
    Friend MustOverride Sub Paint(ByVal e As System.Windows.Forms.PaintEventArgs)
#End Region

#Region " IDisposable Support "
    Private disposedValue As Boolean
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not disposedValue Then
            If disposing Then
                ' Disposes the tag through IDisposable, only when the tag's runtime type implements it.
                If TypeOf _tag Is IDisposable Then
                    DirectCast(_tag, IDisposable).Dispose()
                End If
            End If
        End If
        ' The flag is set even when disposing is False, so any later call does nothing.
        disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        ' Once disposed, the object needs no finalization.
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
