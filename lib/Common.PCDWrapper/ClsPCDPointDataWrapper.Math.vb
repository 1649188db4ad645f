Imports Common.Math.WAI

Namespace Common.PCDWrapper

    Partial Public Class ClsPCDPointDataWrapper

        ''' <summary>
        ''' Creates a new host point data object, then writes the point into it; the X, Y and Z
        ''' setters also fill I, J and K, so it reads back as a vector too.
        ''' </summary>
        Public Sub New(_Point As Point)
            Me.New()
            XYZ(_Point)
        End Sub

        Public Sub XYZ(_Point As Point)
            XYZ(_Point.X, _Point.Y, _Point.Z)
        End Sub

        ''' <summary>
        ''' Each I, J and K setter also writes X, Y and Z, so ToPoint afterwards returns this
        ''' vector's components.
        ''' </summary>
        Public Sub IJK(_Vector As Vektor3)
            IJK(_Vector.I, _Vector.J, _Vector.K)
        End Sub

        ''' <summary>The triple as a point.</summary>
        Public ReadOnly Property ToPoint As Point
            Get
                Return New Point(X, Y, Z)
            End Get
        End Property

    End Class

End Namespace
