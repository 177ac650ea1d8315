Imports System.ComponentModel
Imports System.ComponentModel.Design.Serialization
Imports System.Globalization

Public Class ConverterTests

    Private Shared ReadOnly Invariant As CultureInfo = CultureInfo.InvariantCulture

    <Fact>
    Public Sub PropertyGridShowsAndRebuildsTheElements()
        Dim hand As New Hand("HourHand", 100, 0.65F, 5, 0.2F, 30)
        hand.Style = HandStyle.Pointed
        ' The hand converter shows only the style, in parentheses.
        Assert.Equal("(Pointed)", TypeDescriptor.GetConverter(hand).ConvertToString(hand))

        Dim markersProperty As PropertyDescriptor = TypeDescriptor.GetProperties(GetType(Clock))("BigMarkers")
        ' The array converter shows the array's length: Marker(11) has 12 entries, so it reads
        ' "(12)".
        Assert.Equal("(12)", markersProperty.Converter.ConvertToString(New Marker(11) {}))

        Dim marker As New Marker("BigMarker30", 100, 0.9F, 30, Color.Blue, 3, 0.06F)
        marker.Style = MarkerStyle.Ring
        marker.PaintAttributes = New PaintAttributes(PaintObject.Pen, 2)
        marker.SmoothMode = SmoothMode.HighQuality
        marker.Tag = "tag"
        Dim converter As TypeConverter = TypeDescriptor.GetConverter(marker)
        Assert.Equal("Marker: {30}", converter.ConvertToString(marker))
        ' Invoking the InstanceDescriptor builds a new marker. The eleven listed properties must
        ' match, including those set after construction: style, paint attributes, smooth mode and
        ' tag.
        Dim copy As Marker = CType(CType(converter.ConvertTo(marker, GetType(InstanceDescriptor)), InstanceDescriptor).Invoke(), Marker)
        Assert.Equal({marker.Name, marker.Angle, marker.Color, marker.Style, marker.Visible, marker.Radius, marker.Width, marker.RelativeLength, marker.PaintAttributes, marker.SmoothMode, marker.Tag},
                     {copy.Name, copy.Angle, copy.Color, copy.Style, copy.Visible, copy.Radius, copy.Width, copy.RelativeLength, copy.PaintAttributes, copy.SmoothMode, copy.Tag})
    End Sub

    <Fact>
    Public Sub PaintAttributesShowTheirObjectAndPenWidth()
        Dim pen As New PaintAttributes(PaintObject.Pen, 2)
        Dim converter As TypeConverter = TypeDescriptor.GetConverter(pen)
        ' A brush shows only its paint object; a pen also shows its width.
        Assert.Equal("(Brush)", converter.ConvertTo(Nothing, Invariant, New PaintAttributes(PaintObject.Brush), GetType(String)))
        Assert.Equal("(Pen, 2)", converter.ConvertTo(Nothing, Invariant, pen, GetType(String)))
        Dim descriptor As InstanceDescriptor = CType(converter.ConvertTo(pen, GetType(InstanceDescriptor)), InstanceDescriptor)
        ' The rebuilt value must compare equal to the original, so PaintAttributes uses value
        ' equality.
        Assert.Equal(pen, descriptor.Invoke())
        Assert.False(pen.Equals(Nothing))
        ' Converting Nothing gives an empty string rather than throwing.
        Assert.Equal("", converter.ConvertTo(Nothing, Invariant, Nothing, GetType(String)))
    End Sub

    <Fact>
    Public Sub RelativeValuesShowAsPercentages()
        Dim converter As TypeConverter = TypeDescriptor.GetProperties(GetType(Marker))("RelativeLength").Converter
        Assert.Equal("80%", converter.ConvertTo(Nothing, Invariant, 0.8F, GetType(String)))
        ' The converter reads text with or without the % sign, so both strings give 0.8.
        Assert.Equal(0.8F, converter.ConvertFrom(Nothing, Invariant, "80%"))
        Assert.Equal(0.8F, converter.ConvertFrom(Nothing, Invariant, "80"))
    End Sub

End Class
