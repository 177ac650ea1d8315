''' <summary>
''' Summarizes Marker and Symbol arrays as their element count in parentheses when a designer shows
''' them as text. Only conversion to String is offered, and every other value type falls back to the
''' base converter.
''' </summary>
<DebuggerNonUserCode()> _
Public Class ElementArrayConverter
    Inherits ComponentModel.TypeConverter

    Public Sub New()
    End Sub

    Public Overrides Function CanConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal destinationType As System.Type) As Boolean
        Return destinationType Is GetType(String)
    End Function

    Public Overrides Function ConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As System.Type) As Object
        ' A missing destination type throws at once instead of reaching the base converter.
        If destinationType Is Nothing Then
            Throw New ArgumentNullException("destinationType")
        End If

        If destinationType Is GetType(String) Then
            If value.GetType Is GetType(Marker()) Then
                Dim s As Marker() = CType(value, Marker())
                ' An array of 12 markers displays as "(12)", and an empty array as "(0)".
                Return "(" & s.Length & ")"
            ElseIf value.GetType Is GetType(Symbol()) Then
                Dim s As Symbol() = CType(value, Symbol())
                Return "(" & s.Length & ")"
            End If
        End If
        Return MyBase.ConvertTo(context, culture, value, destinationType)
    End Function

End Class
