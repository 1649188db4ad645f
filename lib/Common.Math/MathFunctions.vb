Namespace Common.Math

    ''' <summary>
    ''' Files that import "Common" see this namespace under the name Math, in place of System.Math. The members
    ''' of this module stand in the namespace itself, so Math.Max and Math.Floor keep working there.
    ''' </summary>
    Public Module MathFunctions
        Public Function Max(a As Integer, b As Integer) As Integer
            Return System.Math.Max(a, b)
        End Function
        Public Function Max(a As Long, b As Long) As Long
            Return System.Math.Max(a, b)
        End Function
        Public Function Max(a As Double, b As Double) As Double
            Return System.Math.Max(a, b)
        End Function
        Public Function Floor(d As Double) As Double
            Return System.Math.Floor(d)
        End Function
        Public Function Floor(d As Decimal) As Decimal
            Return System.Math.Floor(d)
        End Function
        ''' <summary>The magnitude; a threshold kept as text converts to its number here.</summary>
        Public Function Abs(d As Double) As Double
            Return System.Math.Abs(d)
        End Function
    End Module

End Namespace
