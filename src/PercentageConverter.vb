Imports System.ComponentModel
Imports System.Globalization

''' <summary>
''' Shows a relative value as a percentage in the property grid: 0.8 as "80%". Text is read back
''' with or without the % sign, so "80%" and "80" both give 0.8.
''' </summary>
<DebuggerNonUserCode()> _
Public Class PercentageConverter
    Inherits TypeConverter

    ''' <summary>
    ''' Text is the only source type this converter adds; any other source type is decided by the
    ''' base TypeConverter.
    ''' </summary>
    Public Overrides Function CanConvertFrom(ByVal context As ITypeDescriptorContext, ByVal sourceType As Type) As Boolean
        Return sourceType Is GetType(String) OrElse MyBase.CanConvertFrom(context, sourceType)
    End Function

    Public Overrides Function CanConvertTo(ByVal context As ITypeDescriptorContext, ByVal destinationType As Type) As Boolean
        Return destinationType Is GetType(String) OrElse MyBase.CanConvertTo(context, destinationType)
    End Function

    Public Overrides Function ConvertFrom(ByVal context As ITypeDescriptorContext, ByVal culture As CultureInfo, ByVal value As Object) As Object
        If TypeOf value Is String Then
            ' The text is trimmed both before and after the % signs are removed, so " 80 % " reads
            ' like "80%". TrimEnd removes every trailing % sign, not just one.
            Dim text As String = CStr(value).Trim().TrimEnd("%"c).Trim()
            ' Parsing follows the given culture, so in a culture with a decimal comma "12,5" gives
            ' 0.125. Text that is not a number makes Single.Parse throw.
            Return Single.Parse(text, culture) / 100.0F
        End If
        Return MyBase.ConvertFrom(context, culture, value)
    End Function

    Public Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As CultureInfo, ByVal value As Object, ByVal destinationType As Type) As Object
        ' Only a Single is written as a percentage; any other value type falls through to the base
        ' converter.
        If destinationType Is GetType(String) AndAlso TypeOf value Is Single Then
            ' The value is scaled by 100 and formatted in the given culture, so 0.8 becomes "80%".
            Return (CSng(value) * 100.0F).ToString(culture) & "%"
        End If
        Return MyBase.ConvertTo(context, culture, value, destinationType)
    End Function

End Class
