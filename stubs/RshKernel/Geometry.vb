' Stand-in for the RshKernel metrology SDK (CsvRsh.dll): nominal geometries (MF*) of the features.
Imports RshKernel.Point

Namespace RshKernel.Math

    ''' <summary>Common view of a nominal geometry: centre, normal and in-plane direction.</summary>
    Public Interface IMGFeature
        Function GetCenter() As MGPointT(Of Double)
        Function GetNormalDir() As MGVectorT(Of Double)?
        Function GetXDir() As MGVectorT(Of Double)?
    End Interface

End Namespace

Namespace RshKernel.Feature

    ''' <summary>
    ''' Base of the nominal geometries: centre, optional directions and the size values given to
    ''' Init, in the order each class names them.
    ''' </summary>
    Public MustInherit Class MFGeometry
        Implements RshKernel.Math.IMGFeature

        Friend Center As MGPointT(Of Double)
        Friend NormalDir As MGVectorT(Of Double)?
        Friend XDir As MGVectorT(Of Double)?
        Friend Values As Double() = {}

        Protected Sub SetGeometry(_Center As MGPointT(Of Double), _Normal As MGVectorT(Of Double)?, _XDir As MGVectorT(Of Double)?, ParamArray _Values As Double())
            Center = _Center : NormalDir = _Normal : XDir = _XDir : Values = _Values
        End Sub

        Public Function GetCenter() As MGPointT(Of Double) Implements RshKernel.Math.IMGFeature.GetCenter
            Return Center
        End Function
        Public Function GetNormalDir() As MGVectorT(Of Double)? Implements RshKernel.Math.IMGFeature.GetNormalDir
            Return NormalDir
        End Function
        Public Function GetXDir() As MGVectorT(Of Double)? Implements RshKernel.Math.IMGFeature.GetXDir
            Return XDir
        End Function
    End Class

    Public Class MFSurfacePoint : Inherits MFGeometry
        Public Sub Init(_Point As MGPointT(Of Double), _Normal As MGVectorT(Of Double), dOffset As Double)
            SetGeometry(_Point, _Normal, Nothing, dOffset)
        End Sub
    End Class

    Public Class MFCircle : Inherits MFGeometry
        Public Sub Init(_Center As MGPointT(Of Double), _Normal As MGVectorT(Of Double), dRadius As Double)
            SetGeometry(_Center, _Normal, Nothing, dRadius)
        End Sub
        Public Function GetRadius() As Double
            Return Values(0)
        End Function
    End Class

    Public Class MFSphere : Inherits MFGeometry
        Public Sub Init(_Center As MGPointT(Of Double), dRadius As Double)
            SetGeometry(_Center, Nothing, Nothing, dRadius)
        End Sub
        Public Sub SetNormalDir(_Normal As MGVectorT(Of Double))
            NormalDir = _Normal
        End Sub
        Public Function GetRadius() As Double
            Return Values(0)
        End Function
    End Class

    Public Class MFCylinder : Inherits MFGeometry
        Public Sub Init(_Center As MGPointT(Of Double), _Axis As MGVectorT(Of Double), dRadius As Double, dLength As Double)
            SetGeometry(_Center, _Axis, Nothing, dRadius, dLength)
        End Sub
        Public Function GetRadius() As Double
            Return Values(0)
        End Function
        Public Function GetLength() As Double
            Return Values(1)
        End Function
    End Class

    ''' <summary>Cone given by its full opening angle in degrees, base radius and length.</summary>
    Public Class MFCone : Inherits MFGeometry
        Public Sub Init(_Center As MGPointT(Of Double), _Axis As MGVectorT(Of Double), dAngle As Double, dBaseRadius As Double, dLength As Double)
            SetGeometry(_Center, _Axis, Nothing, dAngle, dBaseRadius, dLength)
        End Sub
        Public Function GetAngle() As Double
            Return Values(0)
        End Function
        Public Function GetBaseRadius() As Double
            Return Values(1)
        End Function
        Public Function GetLength() As Double
            Return Values(2)
        End Function
        Public Function GetTopRadius() As Double
            Return GetBaseRadius() - GetLength() * System.Math.Tan(GetAngle() * System.Math.PI / 360.0)
        End Function
    End Class

    Public Class MFRoundSlot : Inherits MFGeometry
        Public Sub Init(_Center As MGPointT(Of Double), _Normal As MGVectorT(Of Double), _XDir As MGVectorT(Of Double), dLength As Double, dWidth As Double)
            SetGeometry(_Center, _Normal, _XDir, dLength, dWidth)
        End Sub
        Public Function GetLength() As Double
            Return Values(0)
        End Function
        Public Function GetWidth() As Double
            Return Values(1)
        End Function
    End Class

    Public Class MFSquareSlot : Inherits MFGeometry
        Public Sub Init(_Center As MGPointT(Of Double), _Normal As MGVectorT(Of Double), _XDir As MGVectorT(Of Double), dLength As Double, dWidth As Double)
            SetGeometry(_Center, _Normal, _XDir, dLength, dWidth)
        End Sub
        Public Function GetLength() As Double
            Return Values(0)
        End Function
        Public Function GetWidth() As Double
            Return Values(1)
        End Function
    End Class

    ''' <summary>Regular polygon given by its number of sides and its size across flats.</summary>
    Public Class MFRegularPolygon : Inherits MFGeometry
        Public Sub Init(_Center As MGPointT(Of Double), _Normal As MGVectorT(Of Double), _XDir As MGVectorT(Of Double), iSides As Integer, dAcrossFlats As Double)
            SetGeometry(_Center, _Normal, _XDir, iSides, dAcrossFlats)
        End Sub
        Public Function GetMainDimension() As Double
            Return Values(1)
        End Function
        ''' <summary>Diameter of the inscribed circle, which is the size across flats.</summary>
        Public Function GetInnerDiameter() As Double
            Return Values(1)
        End Function
    End Class

End Namespace
