' Supplies, for each IPE feature class, the list of names of its ancestor classes. Each shared
' property builds its list on first read and caches it in a shared field. To build it, the
' property creates an instance of the feature class only to obtain its runtime type and passes
' that type to GetBaseTypes. GetBaseTypes walks the inheritance chain upward and stops before
' System.Object. Later reads return the same cached list object, so all callers share it.
Option Explicit On
Option Strict On
Imports System.Windows
Imports IppDMSServiceLibraryNS.IppDmsNS
Imports Common.WpfCustomControlLib

Namespace ViewModel
Public Class ClsIPEBaseTypePresenter
    Private Const ConstClassName As String = "ClsIPEBaseTypePresenter"

    ''' <summary>
    ''' Every cache field starts as Nothing and is filled on the first read of its property. The
    ''' stored list is handed out directly, so adding to or removing from it changes what every
    ''' later caller sees.
    ''' </summary>
    Private Shared _IPESurfacePointBaseTypes As List(Of String)
    ''' <summary>
    ''' Names are short type names without namespaces, so two ancestors with the same name in
    ''' different namespaces cannot be told apart in these lists.
    ''' </summary>
    Public Shared ReadOnly Property IPESurfacePointBaseTypes As List(Of String)
        Get
            If _IPESurfacePointBaseTypes Is Nothing Then
                ' An instance is created only to read its runtime type, so each feature class
                ' needs a public parameterless constructor and its construction must not fail.
                _IPESurfacePointBaseTypes = GetBaseTypes(New IPE_SurfacePoint().GetType())
            End If
            Return _IPESurfacePointBaseTypes
        End Get
    End Property

    Private Shared _IPEDistanceBaseTypes As List(Of String)
    Public Shared ReadOnly Property IPEDistanceBaseTypes As List(Of String)
        Get
            If _IPEDistanceBaseTypes Is Nothing Then
                _IPEDistanceBaseTypes = GetBaseTypes(New IPE_Distance().GetType())
            End If
            Return _IPEDistanceBaseTypes
        End Get
    End Property

    Private Shared _IPELineBaseTypes As List(Of String)
    Public Shared ReadOnly Property IPELineBaseTypes As List(Of String)
        Get
            If _IPELineBaseTypes Is Nothing Then
                _IPELineBaseTypes = GetBaseTypes(New IPE_Line().GetType())
            End If
            Return _IPELineBaseTypes
        End Get
    End Property


    Private Shared _IPEPlaneBaseTypes As List(Of String)
    Public Shared ReadOnly Property IPEPlaneBaseTypes As List(Of String)
        Get
            If _IPEPlaneBaseTypes Is Nothing Then
                _IPEPlaneBaseTypes = GetBaseTypes(New IPE_Plane().GetType())
            End If
            Return _IPEPlaneBaseTypes
        End Get
    End Property

    Private Shared _IPESymmetricPointBaseTypes As List(Of String)
    Public Shared ReadOnly Property IPESymmetricPointBaseTypes As List(Of String)
        Get
            If _IPESymmetricPointBaseTypes Is Nothing Then
                _IPESymmetricPointBaseTypes = GetBaseTypes(New IPE_SymmetricPoint().GetType())
            End If
            Return _IPESymmetricPointBaseTypes
        End Get
    End Property


    Private Shared _IPEAngleBaseTypes As List(Of String)
    Public Shared ReadOnly Property IPEAngleBaseTypes As List(Of String)
        Get
            If _IPEAngleBaseTypes Is Nothing Then
                _IPEAngleBaseTypes = GetBaseTypes(New IPE_Angle().GetType())
            End If
            Return _IPEAngleBaseTypes
        End Get
    End Property


    Private Shared _IPECurvePointBaseTypes As List(Of String)
    Public Shared ReadOnly Property IPECurvePointBaseTypes As List(Of String)
        Get
            If _IPECurvePointBaseTypes Is Nothing Then
                _IPECurvePointBaseTypes = GetBaseTypes(New IPE_CurvePoint().GetType())
            End If
            Return _IPECurvePointBaseTypes
        End Get
    End Property

    Private Shared _IPECutPointBaseTypes As List(Of String)
    Public Shared ReadOnly Property IPECutPointBaseTypes As List(Of String)
        Get
            If _IPECutPointBaseTypes Is Nothing Then
                _IPECutPointBaseTypes = GetBaseTypes(New IPE_CutPoint().GetType())
            End If
            Return _IPECutPointBaseTypes
        End Get
    End Property


    Private Shared _IPEOblongHoleBaseTypes As List(Of String)
    Public Shared ReadOnly Property IPEOblongHoleBaseTypes As List(Of String)
        Get
            If _IPEOblongHoleBaseTypes Is Nothing Then
                _IPEOblongHoleBaseTypes = GetBaseTypes(New IPE_OblongHole().GetType())
            End If
            Return _IPEOblongHoleBaseTypes
        End Get
    End Property


    Private Shared _IPERoundHoleBaseTypes As List(Of String)
    Public Shared ReadOnly Property IPERoundHoleBaseTypes As List(Of String)
        Get
            If _IPERoundHoleBaseTypes Is Nothing Then
                _IPERoundHoleBaseTypes = GetBaseTypes(New IPE_RoundHole().GetType())
            End If
            Return _IPERoundHoleBaseTypes
        End Get
    End Property

    Private Shared _IPERectangularHoleBaseTypes As List(Of String)
    Public Shared ReadOnly Property IPERectangularHoleBaseTypes As List(Of String)
        Get
            If _IPERectangularHoleBaseTypes Is Nothing Then
                _IPERectangularHoleBaseTypes = GetBaseTypes(New IPE_RectangularHole().GetType())
            End If
            Return _IPERectangularHoleBaseTypes
        End Get
    End Property

    Private Shared _IPEHoleBaseTypes As List(Of String)
    Public Shared ReadOnly Property IPEHoleBaseTypes As List(Of String)
        Get
            If _IPEHoleBaseTypes Is Nothing Then
                _IPEHoleBaseTypes = GetBaseTypes(New IPE_Hole().GetType())
            End If
            Return _IPEHoleBaseTypes
        End Get
    End Property

    Private Shared _IPEPointBaseTypes As List(Of String)
    Public Shared ReadOnly Property IPEPointBaseTypes As List(Of String)
        Get
            If _IPEPointBaseTypes Is Nothing Then
                _IPEPointBaseTypes = GetBaseTypes(New IPE_Point().GetType())
            End If
            Return _IPEPointBaseTypes
        End Get
    End Property

    Public Sub New()

    End Sub

    Public Sub New(ByVal _IPESingle As IPE_Single)

    End Sub


    ''' <summary>
    ''' Returns the ancestors nearest first and leaves out both the type itself and System.Object. A
    ''' type that derives directly from Object yields an empty list.
    ''' </summary>
    Public Shared Function GetBaseTypes(ByVal _FeatureType As Type) As List(Of String)
        Dim BaseTypeList As New List(Of String)
        Try
            ' Worked example: for C inheriting B inheriting A inheriting Object, the first pass
            ' sees B, moves to it and adds "B". The next pass adds "A". Then A.BaseType is Object,
            ' so the loop stops and the result is ["B", "A"].
            While Not _FeatureType.BaseType.FullName = "System.Object"
                _FeatureType = _FeatureType.BaseType
                BaseTypeList.Add(_FeatureType.Name)
            End While
            Return BaseTypeList
        Catch ex As Exception
            Dim ProcedureName As String = String.Format("{0} - {1}", ConstClassName, "GetBaseTypes")
            CustomMessageBox.Show(ex.Message, ProcedureName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return BaseTypeList
    End Function

End Class
End Namespace
