' Stand-in for the RshKernel metrology SDK (CsvRsh.dll): point and vector primitives.
Imports System.Globalization

Namespace RshKernel.Point

    ''' <summary>A point of three coordinates. Arithmetic goes through Double.</summary>
    Public Structure MGPointT(Of T)
        Public Property X As T
        Public Property Y As T
        Public Property Z As T

        Public Sub New(_X As T, _Y As T, _Z As T)
            X = _X : Y = _Y : Z = _Z
        End Sub

        Public Shared Operator +(p As MGPointT(Of T), v As MGVectorT(Of T)) As MGPointT(Of T)
            Return New MGPointT(Of T)(MG.ToT(Of T)(MG.D(p.X) + MG.D(v.X)), MG.ToT(Of T)(MG.D(p.Y) + MG.D(v.Y)), MG.ToT(Of T)(MG.D(p.Z) + MG.D(v.Z)))
        End Operator

        Public Overrides Function ToString() As String
            Return MG.Format(X, Y, Z)
        End Function
    End Structure

    ''' <summary>A direction of three components.</summary>
    Public Structure MGVectorT(Of T)
        Public Property X As T
        Public Property Y As T
        Public Property Z As T

        Public Sub New(_X As T, _Y As T, _Z As T)
            X = _X : Y = _Y : Z = _Z
        End Sub

        Public Shared Operator -(v As MGVectorT(Of T)) As MGVectorT(Of T)
            Return v * -1.0
        End Operator

        Public Shared Operator *(v As MGVectorT(Of T), d As Double) As MGVectorT(Of T)
            Return New MGVectorT(Of T)(MG.ToT(Of T)(MG.D(v.X) * d), MG.ToT(Of T)(MG.D(v.Y) * d), MG.ToT(Of T)(MG.D(v.Z) * d))
        End Operator

        ''' <summary>Takes the coordinates of a point as components (position vector).</summary>
        Public Shared Narrowing Operator CType(p As MGPointT(Of T)) As MGVectorT(Of T)
            Return New MGVectorT(Of T)(p.X, p.Y, p.Z)
        End Operator

        Public Overrides Function ToString() As String
            Return MG.Format(X, Y, Z)
        End Function
    End Structure

    Friend Module MG
        Friend Function D(Of T)(value As T) As Double
            Return Convert.ToDouble(value, CultureInfo.InvariantCulture)
        End Function
        Friend Function ToT(Of T)(value As Double) As T
            Return CType(Convert.ChangeType(value, GetType(T), CultureInfo.InvariantCulture), T)
        End Function
        Friend Function Format(Of T)(x As T, y As T, z As T) As String
            Return String.Format(CultureInfo.InvariantCulture, "{0}, {1}, {2}", x, y, z)
        End Function
    End Module

End Namespace
