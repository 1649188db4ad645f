' Generic WPF value converter that maps a Boolean onto one of two configurable values of type T,
' and maps a T back to a Boolean. Derived classes fix the pair through the constructor. Both
' methods are Overridable, so a subclass can change either mapping.
Imports System.Globalization
Imports System.Windows.Data

Namespace Converter.Boolean

    Public Class BooleanConverter(Of T)
        Implements IValueConverter

        Public Sub New(trueValue As T, falseValue As T)
            Me.True = trueValue
            Me.False = falseValue
        End Sub


        Public Property [True]() As T
            Get
                Return _True
            End Get
            Set
                _True = Value
            End Set
        End Property
        Private _True As T


        Public Property [False]() As T
            Get
                Return _False
            End Get
            Set
                _False = Value
            End Set
        End Property
        Private _False As T


        Public Overridable Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
            ' Any non-Boolean input, including Nothing, yields the False value instead of failing;
            ' for example, True gives Me.True and the string "yes" gives Me.False.
            Return If(TypeOf value Is Boolean AndAlso CBool(value), Me.True, Me.False)
        End Function


        Public Overridable Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
            ' Returns True only when value is a T equal to the True value under the default
            ' comparer; the False value or a value of another type gives False.
            Return TypeOf value Is T AndAlso EqualityComparer(Of T).[Default].[Equals](CType(value, T), Me.True)
        End Function

    End Class

End Namespace
