Imports System.ComponentModel

''' <summary>
''' A numeral of the clock face. It has no path: the number is drawn centred on the point at Radius
''' from the pivotal point in the direction of Angle, then moved by Offset.
''' </summary>
<DebuggerNonUserCode()> _
Public Class Symbol
    Inherits Element

    ''' <summary>
    ''' Raised from Paint instead of drawing the number while the style is Custom, so the clock's
    ''' handler draws the symbol.
    ''' </summary>
    Friend Event CustomSymbolPainting As System.Windows.Forms.PaintEventHandler

    Private ReadOnly _index As Integer
    Private _offset As Point
    Private _style As SymbolStyle

#Region "Public properties"

    <Category("Appearance"), Description("Indicates the element's style. If the style is 'Custom', than the clock's 'CustomSymbolPainting' event should be handled."), DefaultValue(GetType(SymbolStyle), "Regular")> _
    Public Property Style As SymbolStyle
        Get
            Return _style
        End Get
        Set(ByVal style As SymbolStyle)
            If [Enum].IsDefined(GetType(SymbolStyle), style) = False Then
                Throw New InvalidEnumArgumentException("style", style, GetType(SymbolStyle))
            End If
            If _style <> style Then
                _style = style
                OnPropertyChanged(New PropertyChangedEventArgs("Style"))
            End If
        End Set
    End Property

    <Category("Layout"), Description("Indicates the offset in pixels by which the symbol is moved from its place.")> _
    Public Property Offset As Point
        Get
            Return _offset
        End Get
        Set(ByVal offset As Point)
            If _offset <> offset Then
                _offset = offset
                OnPropertyChanged(New PropertyChangedEventArgs("Offset"))
            End If
        End Set
    End Property

#End Region

#Region "Constructor"

    ''' <summary>
    ''' Angle is in degrees counter-clockwise from three o'clock. Index 0 is the twelve o'clock
    ''' symbol and shows "12"; any other index k shows k.
    ''' </summary>
    Public Sub New(ByVal name As String, ByVal clockRadius As Single, ByVal relativeRadius As Single, ByVal angle As Single, ByVal index As Integer, ByVal offset As Point)
        MyBase.New(name, angle, Color.Black, True, relativeRadius, clockRadius, Nothing)
        _index = index
        _offset = offset
        _style = SymbolStyle.Regular
    End Sub

#End Region

#Region "Methods"

    Friend Overrides Sub Paint(ByVal e As System.Windows.Forms.PaintEventArgs)
        If Visible = True Then
            Dim ev As New PaintEventArgs(e.Graphics, e.ClipRectangle)
            OnElementPainting(ev)
            If _style = SymbolStyle.Custom Then
                OnCustomSymbolPainting(e)
            Else
                Dim text As String = If(_index = 0, "12", _index.ToString)
                Dim center As PointF = Clock.GetPoint(PivotalPoint, Angle * Math.PI / 180, Radius)
                Dim format As New StringFormat
                format.Alignment = StringAlignment.Center
                format.LineAlignment = StringAlignment.Center
                center.X += _offset.X
                center.Y += _offset.Y
                ' A brush supplied by an ElementPainting handler takes precedence over Color.
                If ev.Brush Is Nothing = False Then
                    ev.Graphics.DrawString(text, Control.DefaultFont, ev.Brush, center, format)
                Else
                    Dim br As New SolidBrush(Color)
                    ev.Graphics.DrawString(text, Control.DefaultFont, br, center, format)
                    br.Dispose()
                End If
                format.Dispose()
            End If
            ev.Dispose()
            OnElementPainted(e)
        End If
    End Sub

    Protected Overridable Sub OnCustomSymbolPainting(ByVal e As System.Windows.Forms.PaintEventArgs)
        RaiseEvent CustomSymbolPainting(Me, e)
    End Sub

#End Region

End Class
