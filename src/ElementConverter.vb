''' <summary>
''' Lets the property grid expand an element into its own properties while showing a one-line
''' summary; for Hand and Center values that summary is the Style name in parentheses. Conversions
''' to any other type, and values of other element types, go to ExpandableObjectConverter.
''' </summary>
<DebuggerNonUserCode()> _
Public Class ElementConverter
    Inherits ComponentModel.ExpandableObjectConverter

    Public Sub New()
    End Sub

    Public Overrides Function CanConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal destinationType As System.Type) As Boolean
        Return destinationType Is GetType(String)
    End Function

    Public Overrides Function ConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As System.Type) As Object
        If destinationType Is Nothing Then
            Throw New ArgumentNullException("destinationType")
        End If

        If destinationType Is GetType(String) Then
            If value.GetType Is GetType(Hand) Then
                Dim s As Hand = CType(value, Hand)
                ' A hand whose Style is Pointed displays as "(Pointed)".
                Return "(" & s.Style.ToString & ")"
            ElseIf value.GetType Is GetType(Center) Then
                Dim s As Center = CType(value, Center)
                Return "(" & s.Style.ToString & ")"
            End If
        End If
        Return MyBase.ConvertTo(context, culture, value, destinationType)
    End Function

End Class
