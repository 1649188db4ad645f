Imports System.Runtime.InteropServices
Imports PCDLRN

Namespace Common.PCDWrapper

    ''' <summary>
    ''' A point data object of the host: one triple that serves as a point (X, Y, Z) or as a vector
    ''' (I, J, K). The wrapper writes both names of a component, so a triple put as a point reads back
    ''' as a vector and the other way round.
    ''' </summary>
    Partial Public Class ClsPCDPointDataWrapper

        Public Sub New()
            PointData = New PCDLRN.PointData()
        End Sub

        Public Sub New(_X As Double, _Y As Double, _Z As Double)
            Me.New()
            XYZ(_X, _Y, _Z)
        End Sub

        ''' <summary>Wraps the given point data object; reads and writes go to it.</summary>
        Public Sub New(_PointData As PCDLRN.PointData)
            PointData = If(_PointData, New PCDLRN.PointData())
        End Sub

        Public Property PointData As PCDLRN.PointData

        Public Shared Widening Operator CType(_Wrapper As ClsPCDPointDataWrapper) As PCDLRN.PointData
            Return _Wrapper?.PointData
        End Operator

        Public Shared Widening Operator CType(_PointData As PCDLRN.PointData) As ClsPCDPointDataWrapper
            If _PointData Is Nothing Then Return Nothing
            Return New ClsPCDPointDataWrapper(_PointData)
        End Operator

        Public Property X As Double
            Get
                Return PointData.X
            End Get
            Set(value As Double)
                PointData.X = value : PointData.I = value
            End Set
        End Property

        Public Property Y As Double
            Get
                Return PointData.Y
            End Get
            Set(value As Double)
                PointData.Y = value : PointData.J = value
            End Set
        End Property

        Public Property Z As Double
            Get
                Return PointData.Z
            End Get
            Set(value As Double)
                PointData.Z = value : PointData.K = value
            End Set
        End Property

        Public Property I As Double
            Get
                Return PointData.I
            End Get
            Set(value As Double)
                PointData.I = value : PointData.X = value
            End Set
        End Property

        Public Property J As Double
            Get
                Return PointData.J
            End Get
            Set(value As Double)
                PointData.J = value : PointData.Y = value
            End Set
        End Property

        Public Property K As Double
            Get
                Return PointData.K
            End Get
            Set(value As Double)
                PointData.K = value : PointData.Z = value
            End Set
        End Property

        Public Sub XYZ(_X As Double, _Y As Double, _Z As Double)
            X = _X : Y = _Y : Z = _Z
        End Sub

        ''' <summary>A single size (diameter, length) put into all three components, as the host reads it from any of them.</summary>
        Public Sub XYZ(_Value As Double)
            XYZ(_Value, _Value, _Value)
        End Sub

        Public Sub IJK(_I As Double, _J As Double, _K As Double)
            I = _I : J = _J : K = _K
        End Sub

        ''' <summary>Releases the host's point data object (a COM object of the host); the wrapper is unusable afterwards.</summary>
        Public Sub FinalReleasePointDataComObject()
            If PointData IsNot Nothing AndAlso Marshal.IsComObject(PointData) Then Marshal.FinalReleaseComObject(PointData)
            PointData = Nothing
        End Sub

        Public Overrides Function ToString() As String
            Return $"{X}, {Y}, {Z}"
        End Function

    End Class

End Namespace
