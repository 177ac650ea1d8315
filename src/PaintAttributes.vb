' Holds how an element is painted, as a paint object choice plus a pen width, and reports changes
' through PropertyChanged only when a setter stores a different value. Equality and hashing are
' based on those two field values. The converter lets a property grid expand the object and show a
' short summary. It also lets designer code serialization recreate the object through the
' two-argument constructor by means of an InstanceDescriptor.
Imports System.ComponentModel
Imports System.Reflection

#Region "PaintAttributes"

<TypeConverter(GetType(PaintAttributesConverter)), DebuggerNonUserCode()> Public Class PaintAttributes

    ''' <summary>
    ''' Raised with the property name after a setter stores a new value; Center relays it as its own
    ''' change.
    ''' </summary>
    Public Event PropertyChanged As PropertyChangedEventHandler

#Region "Member Variables"

    Dim _paintObject As PaintObject
    Dim _penWidth As Single

#End Region  ' Member Variables

#Region "Properties"

    <NotifyParentProperty(True), Description("Indicates the paint object (Pen or Brush) for the element."), DefaultValue(GetType(PaintObject), "Brush")> Public Property PaintObject() As PaintObject
        Get
            Return _paintObject
        End Get
        Set(ByVal value As PaintObject)
            ' An undefined numeric value throws before anything is stored or raised.
            If Not [Enum].IsDefined(GetType(PaintObject), value) Then
                Throw New InvalidEnumArgumentException("paintObject", CInt(value), GetType(PaintObject))
            End If
            If _paintObject = value Then Return
            _paintObject = value
            OnPropertyChanged(New PropertyChangedEventArgs("PaintObject"))
        End Set
    End Property

    <NotifyParentProperty(True), Description("Indicates the paint pen's width for the element."), DefaultValue(1.0!)> Public Property PenWidth() As Single
        Get
            Return _penWidth
        End Get
        Set(ByVal value As Single)
            ' There is no range check, so any Single, including zero or a negative value, is
            ' stored and reported.
            If _penWidth = value Then Return
            _penWidth = value
            OnPropertyChanged(New PropertyChangedEventArgs("PenWidth"))
        End Set
    End Property

#End Region  ' Properties

#Region "Methods"

    Public Sub New(ByVal obj As PaintObject)
        ' Pen width defaults to 1, which matches the DefaultValue on PenWidth.
        MyClass.New(obj, 1.0!)
    End Sub

    ''' <summary>
    ''' Fields are assigned directly, so construction raises no PropertyChanged and does not
    ''' validate obj. The converter looks up this exact (PaintObject, Single) signature for code
    ''' serialization.
    ''' </summary>
    Public Sub New(ByVal obj As PaintObject, ByVal penWidth As Single)
        _paintObject = obj
        _penWidth = penWidth
    End Sub

    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        ' Only the exact PaintAttributes type can compare equal. A subclass instance never
        ' equals a base instance, and Nothing equals no instance.
        If obj IsNot Nothing AndAlso obj.GetType Is GetType(PaintAttributes) Then
            Dim instance As PaintAttributes = DirectCast(obj, PaintAttributes)
            ' Pen width is compared even for Brush, so two brush settings with different widths
            ' are unequal.
            Return instance.PaintObject = _paintObject And instance.PenWidth = _penWidth
        End If
        Return False
    End Function

    Public Overrides Function GetHashCode() As Integer
        ' Combines the PaintObject value shifted left 25 and right 7, then XORs the width's hash.
        ' Equal instances share both inputs, so they hash alike. For an underlying value of 1, 1
        ' << 25 = 33554432 and 1 >> 7 = 0.
        Return ((CInt(_paintObject) << 25) Or (CInt(_paintObject) >> 7)) Xor _penWidth.GetHashCode
    End Function

    Protected Overridable Sub OnPropertyChanged(ByVal e As PropertyChangedEventArgs)
        RaiseEvent PropertyChanged(Me, e)
    End Sub

#End Region  'Methods

End Class  ' PaintAttributes
#End Region  'PaintAttributes

#Region "PaintAttributesConverter"

<DebuggerNonUserCode()> Public Class PaintAttributesConverter
    Inherits ExpandableObjectConverter

#Region "Methods"
    ''' <summary>
    ''' Advertising InstanceDescriptor lets designer code serialization request one from ConvertTo.
    ''' </summary>
    Public Overloads Overrides Function CanConvertTo(ByVal context As ITypeDescriptorContext, ByVal destinationType As Type) As Boolean
        If destinationType Is GetType(System.ComponentModel.Design.Serialization.InstanceDescriptor) Then Return True
        Return MyBase.CanConvertTo(context, destinationType)
    End Function

    Public Overloads Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As Type) As Object
        If destinationType Is Nothing Then
            ' This check runs before the value test, so a null destination type throws even for
            ' values the base converter would otherwise handle.
            Throw New ArgumentNullException("destinationType")
        End If

        ' Only the exact PaintAttributes type is handled here. Other values and Nothing fall
        ' through to the base converter.
        If value IsNot Nothing AndAlso value.GetType Is GetType(PaintAttributes) Then
            Dim attributes As PaintAttributes = DirectCast(value, PaintAttributes)
            If destinationType Is GetType(String) Then
                Dim paintObjectConverter As TypeConverter
                Dim penWidthConverter As TypeConverter
                Dim args() As String

                ' Checking argument
                If culture Is Nothing Then culture = System.Globalization.CultureInfo.CurrentCulture
                ' The culture's list separator plus a space gives ", " under a culture whose
                ' separator is a comma.
                Dim sep As String = culture.TextInfo.ListSeparator + " "

                paintObjectConverter = TypeDescriptor.GetConverter(GetType(PaintObject))
                penWidthConverter = TypeDescriptor.GetConverter(GetType(Single))

                ReDim args(1)

                ' Load the arguments
                args(0) = paintObjectConverter.ConvertToString(context, culture, attributes.PaintObject)
                args(1) = penWidthConverter.ConvertToString(context, culture, attributes.PenWidth)

                ' Brush shows only the paint object, as "(Brush)". Otherwise the width follows,
                ' giving the member name and 2 joined as "(name, 2)", because Center uses the
                ' width only when stroking.
                Return If(attributes.PaintObject = PaintObject.Brush, "(" & args(0) & ")", "(" & String.Join(sep, args) & ")")
            End If

            If destinationType Is GetType(System.ComponentModel.Design.Serialization.InstanceDescriptor) Then
                Dim ci As ConstructorInfo
                ' Finds the two-argument constructor by signature, and the descriptor replays the
                ' current values as its arguments. If the lookup fails, the call falls through to
                ' the base converter.
                ci = GetType(PaintAttributes).GetConstructor(New Type() {GetType(PaintObject), GetType(Single)})
                If Not ci Is Nothing Then
                    Return New System.ComponentModel.Design.Serialization.InstanceDescriptor(ci, New Object() {attributes.PaintObject, attributes.PenWidth})
                End If
            End If
        End If
        Return MyBase.ConvertTo(context, culture, value, destinationType)
    End Function
#End Region  'Methods

End Class  ' PaintAttributesConverter
#End Region  'PaintAttributesConverter
