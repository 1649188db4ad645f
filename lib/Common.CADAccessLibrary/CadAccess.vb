Imports System.ComponentModel
Imports System.Windows.Data
Imports Common.BasisKlassen.RelayCommand
Imports Common.CADAccessLibrary.Enumerations
Imports Common.Math.WAI
Imports PCDLRN

Namespace Common.CADAccessLibrary.Enumerations

    ''' <summary>How a feature of the part program (ESF) compares with the CAD model.</summary>
    Public Enum ENUM_UPDATE_STATUS As Integer
        NOT_SPECIFIED = 0
        UPDATE_EMPTY
        UPDATE_OK
        ''' <summary>The feature's line meets no CAD geometry within the search length.</summary>
        CAD_NOT_FOUND
        CAD_IS_GEPLANT_LEVEL_NEEDS_REPLACE
        ESF_WAS_NOT_FOLLOWED_NO_SPECIFICATION_GIVEN
        ''' <summary>CAD found farther away than allowed; the nominal values were not changed.</summary>
        NOK_MATCHED_NOT_UPDATED_NOMINAL_VALUES
        ''' <summary>CAD found farther away than allowed; the nominal values were set to CAD.</summary>
        NOK_MATCHED_UPDATED_NOMINAL_VALUES
        PROPERIES_CAN_UPDATE
        PROPERIES_CANNOT_UPDATE
        PROPERIES_UPDATE_PLANNED
        ''' <summary>CAD found within the allowed distance; the nominal values can be set to CAD.</summary>
        UpdateStatus_NeedsUpdateToleracingOK
        ''' <summary>The nominal values are those of CAD.</summary>
        UpdateStatus_TotalMatch
    End Enum

    ''' <summary>Where the zero point of a runout point was taken from.</summary>
    Public Enum ENUM_STATUS_RUNOUTPOINT As Integer
        ''' <summary>The centre of the scanned point cloud.</summary>
        ZeroPointCloudCenter
        ''' <summary>The partner scan of the other runout side.</summary>
        ZeroPointPartnerScan
    End Enum

End Namespace

Namespace Common.CADAccessLibrary

    ''' <summary>A feature of the part program as the CAD access sees it: ID, nominal point and vector.</summary>
    Public Class ClsPCDFeature
        Public Property ID As String
        Public Property Point As Point
        Public Property Vector As Vektor3

        Public Sub New(_ID As String, _Point As Point, _Vector As Vektor3)
            ID = _ID : Point = _Point : Vector = _Vector
        End Sub
    End Class

    Public Class ClsCADAccessSettings
        Public Property PCDFeature As ClsPCDFeature
        Public Property NumberOfHits As Integer
        ''' <summary>CAD farther from the nominal point than this counts as not found (0: no limit).</summary>
        Public Property MaxSearchLength As Double
        ''' <summary>CAD up to this distance from the nominal point may replace the nominal values.</summary>
        Public Property MaxDistanceESFToCAD As Double
        Public Property OpenESFDialog As Boolean
    End Class

End Namespace

Namespace Common.CADAccessLibrary.ViewModel

    Public Class CadAccessSettingsViewModel
        Public Property CadAccessSettings As New ClsCADAccessSettings

        Public Sub New()
        End Sub

        Public Sub New(_NumberOfHits As Integer, _MaxSearchLength As Double, _MaxDistanceESFToCAD As Double, _OpenESFDialog As Boolean)
            CadAccessSettings = New ClsCADAccessSettings With {.NumberOfHits = _NumberOfHits, .MaxSearchLength = _MaxSearchLength,
                                                               .MaxDistanceESFToCAD = _MaxDistanceESFToCAD, .OpenESFDialog = _OpenESFDialog}
        End Sub
    End Class

    ''' <summary>The feature whose line is intersected with CAD.</summary>
    Public Class PCDFeatureView
        Public ReadOnly Property Settings As CadAccessSettingsViewModel
        Public ReadOnly Property PP As PartProgram
        Public ReadOnly Property Feature As ClsPCDFeature

        Public Sub New(_Settings As CadAccessSettingsViewModel, _PP As PartProgram, _Feature As ClsPCDFeature)
            Settings = _Settings : PP = _PP : Feature = _Feature
        End Sub
    End Class

    ''' <summary>What the CAD model returned for the feature's line.</summary>
    Public Class ProjectedPointView
        Public Property CADResult As ENUM_CAD_RESULT = ENUM_CAD_RESULT.cadNoGeometry
        Public Property VektorPunkt As VectorPoint
    End Class

    ''' <summary>A runout point of a sliced feature, as read from the feature command.</summary>
    Public Class RunoutPointView
        Public Property VektorPunkt As VectorPoint

        ''' <summary>The host gave the point as 0, 0, 0.</summary>
        Public ReadOnly Property IsReadFromAutomationReturnsZero As Boolean
            Get
                Return VektorPunkt IsNot Nothing AndAlso VektorPunkt.Point.X = 0 AndAlso VektorPunkt.Point.Y = 0 AndAlso VektorPunkt.Point.Z = 0
            End Get
        End Property
    End Class

    Public Class RunoutView
        Public Property RunoutPointFromFeatureView As RunoutPointView
    End Class

    ''' <summary>A CAD section through a feature with its two runout sides.</summary>
    Public Class CADSliceView
        Public Property R1 As RunoutView
        Public Property R2 As RunoutView
    End Class

    ''' <summary>
    ''' Compares features of a part program with the CAD model: the line through the nominal point
    ''' along the nominal vector is intersected with CAD, and the distance to the CAD point decides
    ''' UpdateStatus. UpdateFeature sets the nominal values to those of CAD.
    ''' </summary>
    Public Class CadAccessViewModel
        Implements INotifyPropertyChanged

        ''' <summary>Distance up to which nominal point and CAD point count as the same.</summary>
        Public Const MatchTolerance As Double = 0.001

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Private _UpdateStatus As ENUM_UPDATE_STATUS
        Private _LCV_AllCADPoints As ListCollectionView
        Private _PCDFeatureView As PCDFeatureView
        Private _ProjectedPointView As New ProjectedPointView

        Public ReadOnly Property Settings As CadAccessSettingsViewModel
        Public ReadOnly Property PP As PartProgram
        Public Property PCDFeatureView As PCDFeatureView
            Get
                Return _PCDFeatureView
            End Get
            Set(value As PCDFeatureView)
                _PCDFeatureView = value
                RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(NameOf(PCDFeatureView)))
            End Set
        End Property
        Public Property ProjectedPointView As ProjectedPointView
            Get
                Return _ProjectedPointView
            End Get
            Set(value As ProjectedPointView)
                _ProjectedPointView = value
                RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(NameOf(ProjectedPointView)))
            End Set
        End Property
        Public Property CADSliceView As CADSliceView
        ''' <summary>The CAD points found for the features read so far.</summary>
        Public ReadOnly Property CADPointsListForAllFeaturePoints As New List(Of VectorPoint)
        Public Property SelectedGeometryFilter As ENUM_CAD_GEOMETRY_FILTER_FLAGS
        Public Property SelectedCadVectorOption As ENUM_CAD_VECTOR_OPTION
        Public Property SelectedCadSurfaceBoundaryOption As ENUM_CAD_SURFACE_BOUNDARY_OPTION
        Public Property SelectedCadLineIntersectFlag As ENUM_CAD_LINE_INTERSECT_FLAGS
        Public Property IsShowMessage As Boolean = True

        Public ReadOnly Property Command_ReadESFFeature As New RelayCommand(AddressOf ReadESFFeature)
        Public ReadOnly Property Command_UpdateFeature As New RelayCommand(Sub(o) UpdateFeature())
        Public ReadOnly Property Command_CADIntersectLine As New RelayCommand(Sub(o) CADIntersectLine())
        Public ReadOnly Property Command_ResetCADPointsListForAllFeaturePoints As New RelayCommand(Sub(o) CADPointsListForAllFeaturePoints.Clear())
        ''' <summary>Drops the CAD contour data (the section points and the slice).</summary>
        Public ReadOnly Property Command_ResetContourPointsList As New RelayCommand(Sub(o)
                                                                                        LCV_AllCADPoints = Nothing
                                                                                        CADSliceView = Nothing
                                                                                    End Sub)

        Public Sub New(_Settings As CadAccessSettingsViewModel, _PP As PartProgram)
            Settings = _Settings
            PP = _PP
        End Sub

        Public Property UpdateStatus As ENUM_UPDATE_STATUS
            Get
                Return _UpdateStatus
            End Get
            Set(value As ENUM_UPDATE_STATUS)
                _UpdateStatus = value
                RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(NameOf(UpdateStatus)))
            End Set
        End Property

        Public Property LCV_AllCADPoints As ListCollectionView
            Get
                Return _LCV_AllCADPoints
            End Get
            Set(value As ListCollectionView)
                _LCV_AllCADPoints = value
                RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(NameOf(LCV_AllCADPoints)))
            End Set
        End Property

        ''' <summary>Intersects the line of PCDFeatureView's feature with CAD and fills ProjectedPointView.</summary>
        Public Sub CADIntersectLine()
            Dim f = PCDFeatureView?.Feature
            Dim result As New ProjectedPointView
            If f IsNot Nothing AndAlso PP IsNot Nothing Then
                Dim x, y, z, i, j, k As Double
                Dim handle = PP.CadModel.GetEmptyCadHandle()
                result.CADResult = PP.CadModel.CADIntersectLine(f.Point.X, f.Point.Y, f.Point.Z, f.Vector.I, f.Vector.J, f.Vector.K,
                                                                SelectedGeometryFilter, SelectedCadVectorOption, SelectedCadSurfaceBoundaryOption,
                                                                SelectedCadLineIntersectFlag, x, y, z, i, j, k, handle)
                If result.CADResult <> ENUM_CAD_RESULT.cadNoGeometry Then result.VektorPunkt = New VectorPoint(x, y, z, i, j, k)
            End If
            ProjectedPointView = result
        End Sub

        ''' <summary>Reads the feature with the ID (the command parameter) and compares it with CAD.</summary>
        Private Sub ReadESFFeature(_ID As Object)
            UpdateStatus = ENUM_UPDATE_STATUS.NOT_SPECIFIED
            Dim cmd = PP?.Commands.Item(CStr(_ID))
            If cmd Is Nothing OrElse cmd.FeatureCommand Is Nothing Then Return
            Dim nominalPoint As New PointData, nominalVector As New PointData
            cmd.FeatureCommand.GetData(nominalPoint, FDATA_TYPES.FDATA_CENTROID, FDATA_DATASET.FDATA_THEO, FDATA_COORDSYS.FDATA_PART)
            cmd.FeatureCommand.GetData(nominalVector, FDATA_TYPES.FDATA_VECTOR, FDATA_DATASET.FDATA_THEO, FDATA_COORDSYS.FDATA_PART)
            Dim feature As New ClsPCDFeature(cmd.ID, New Point(nominalPoint.X, nominalPoint.Y, nominalPoint.Z), New Vektor3(nominalVector.I, nominalVector.J, nominalVector.K))
            PCDFeatureView = New PCDFeatureView(Settings, PP, feature)
            CADIntersectLine()
            UpdateStatus = Classify(feature, ProjectedPointView, Settings?.CadAccessSettings)
            If ProjectedPointView.VektorPunkt IsNot Nothing Then CADPointsListForAllFeaturePoints.Add(ProjectedPointView.VektorPunkt)
        End Sub

        ''' <summary>The status of a feature given what CAD returned for its line.</summary>
        Public Shared Function Classify(_Feature As ClsPCDFeature, _Projected As ProjectedPointView, _Settings As ClsCADAccessSettings) As ENUM_UPDATE_STATUS
            If _Projected Is Nothing OrElse _Projected.VektorPunkt Is Nothing Then Return ENUM_UPDATE_STATUS.CAD_NOT_FOUND
            Dim cad = _Projected.VektorPunkt
            Dim distance = (cad.Point - _Feature.Point).Lenght
            Dim maxSearch = If(_Settings?.MaxSearchLength, 0)
            If maxSearch > 0 AndAlso distance > maxSearch Then Return ENUM_UPDATE_STATUS.CAD_NOT_FOUND
            Dim sameVector = (cad.Vector - _Feature.Vector).Lenght <= MatchTolerance
            If distance <= MatchTolerance AndAlso sameVector Then Return ENUM_UPDATE_STATUS.UpdateStatus_TotalMatch
            If distance <= If(_Settings?.MaxDistanceESFToCAD, 0) Then Return ENUM_UPDATE_STATUS.UpdateStatus_NeedsUpdateToleracingOK
            Return ENUM_UPDATE_STATUS.NOK_MATCHED_NOT_UPDATED_NOMINAL_VALUES
        End Function

        ''' <summary>Sets the nominal point and vector of the feature read last to the CAD point found for it.</summary>
        Private Sub UpdateFeature()
            Dim cad = ProjectedPointView?.VektorPunkt
            Dim f = PCDFeatureView?.Feature
            If cad Is Nothing OrElse f Is Nothing Then Return
            Dim cmd = PP.Commands.Item(f.ID)
            If cmd Is Nothing OrElse cmd.FeatureCommand Is Nothing Then Return
            cmd.FeatureCommand.PutData(New PointData With {.X = cad.Point.X, .Y = cad.Point.Y, .Z = cad.Point.Z}, FDATA_TYPES.FDATA_CENTROID, FDATA_DATASET.FDATA_THEO, FDATA_COORDSYS.FDATA_PART)
            cmd.FeatureCommand.PutData(New PointData With {.I = cad.Vector.I, .J = cad.Vector.J, .K = cad.Vector.K}, FDATA_TYPES.FDATA_VECTOR, FDATA_DATASET.FDATA_THEO, FDATA_COORDSYS.FDATA_PART)
            UpdateStatus = If(UpdateStatus = ENUM_UPDATE_STATUS.NOK_MATCHED_NOT_UPDATED_NOMINAL_VALUES,
                              ENUM_UPDATE_STATUS.NOK_MATCHED_UPDATED_NOMINAL_VALUES, ENUM_UPDATE_STATUS.UPDATE_OK)
        End Sub
    End Class

    ''' <summary>The CAD access of a plunged hole (a hole with a drawn collar).</summary>
    Public Class CadAccessPlungedHoleViewModel
        Inherits CadAccessViewModel

        Public Sub New(_Settings As CadAccessSettingsViewModel, _PP As PartProgram)
            MyBase.New(_Settings, _PP)
        End Sub
    End Class

End Namespace
