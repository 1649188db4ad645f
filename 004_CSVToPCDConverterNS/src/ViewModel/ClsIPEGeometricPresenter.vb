' Presents the geometric part (IPE_Geometric) of a feature and keeps it in step with the program's
' feature command. The constructor wraps the origin, orientation and touch direction in vector
' presenters. It also wraps the material thickness in a property presenter.
' CompareWithMeasurementRoutine clears all change flags, then sets a flag and reason on each child
' presenter or location dimension command that differs from the program. IsChangeFeature reports
' whether any child presenter is flagged, and UpdateMeasurementRoutine writes back only the
' flagged values. The flip-vector mark of the feature-and-operation presenter decides both which
' thickness construct method is written and which one a comparison expects.
Imports System.Windows
Imports Common.LambdaExpressionBuilder
Imports Common.Localization.CSVConverterView.ViewModel
Imports Common.Math.WAI
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.ProcessThePPCommands
Imports Common.WpfCustomControlLib
Imports CSVConverter.Viewmodel
Imports IppDMSServiceLibraryNS.IppDmsNS
Imports IppDMSServiceLibraryNS.IppDMSwh

Namespace ViewModel

    Public Class ClsIPEGeometricPresenter
        Inherits ClsIppBasePresenter

        ''' <summary>
        ''' Taken from the feature presenter in the constructor; its flip-vector mark chooses the
        ''' construct method toggle written in UpdateMeasurementRoutine and the one accepted in
        ''' CompareWithMeasurementRoutine.
        ''' </summary>
        Private FeatureAndOperationView As ViewModel_FeatureAndOperation
        Private sReportVector As String
        ''' <summary>
        ''' Title prefix for the error boxes of the constructor and GetTouchDirectionFromVector.
        ''' </summary>
        Private ReadOnly ConstClassName As Object = "ClsIPEGeometricPresenter"

#Region "Properties"

        Private _IPEGeometric As IPE_Geometric

        ''' <summary>
        ''' Each child presenter stays Nothing when the model lacks the matching value, which is why
        ''' every method null-checks them before use.
        ''' </summary>
        Private _OriginView As ClsIppVectorPresenter
        Private _OrientationView As ClsIppVectorPresenter
        Private _TouchDirectionView As ClsIppVectorPresenter
        Private _MaterialThicknessView As ClsIppPropertyPresenter

        Private _MoveByMaterialThickness As Boolean
        Private _MoveByMaterialThicknessSpecified As Boolean
#End Region

        ''' <summary>
        ''' Feature record taken from the feature presenter; its IPEGeometric part is the model this
        ''' presenter wraps.
        ''' </summary>
        Public IppDMSFeature As IppDmsFeature

        Public Sub New()

        End Sub

        ''' <summary>
        ''' Stores the parent references, then builds child presenters from the feature's geometric
        ''' data. When that data is Nothing it leaves early, so every child presenter stays Nothing.
        ''' Exceptions are shown in a message box rather than thrown, so the presenter can end up
        ''' only partly built.
        ''' </summary>
        Public Sub New(_IppDMSFeatureView As ClsIppDMSFeaturePresenter)

            Try
                IppDMSFeatureView = _IppDMSFeatureView
                FeatureAndOperationView = _IppDMSFeatureView.FeatureAndOperationPresenter
                IppDMSFeature = _IppDMSFeatureView.IppDMSFeature

                If IppDMSFeature.IPEGeometric Is Nothing Then Exit Sub
                IPEGeometric = IppDMSFeature.IPEGeometric

                If IPEGeometric.Origin IsNot Nothing Then
                    OriginView = New ClsIppVectorPresenter(IPEGeometric.Origin, "Origin", False)
                End If

                ' Orientation is wrapped only when VerifyIf accepts it as a valid 3D vector;
                ' otherwise OrientationView stays Nothing and orientation is neither compared nor
                ' written.
                If IPEGeometric.Orientation IsNot Nothing AndAlso VerifyIf.IsValidVector3D(IPEGeometric.Orientation) Then
                    OrientationView = New ClsIppVectorPresenter(IPEGeometric.Orientation, "Orientation", True)
                End If

                If IPEGeometric.TouchDirection IsNot Nothing Then
                    TouchDirectionView = New ClsIppVectorPresenter(IPEGeometric.TouchDirection, "Touch", True)
                    ' Pushes the axis label of the touch direction, such as "+Z", onto the parent
                    ' presenter; an empty label means no axis matched. GetTouchDirectionFromVector
                    ' reads IPEGeometric, so it depends on the assignment above.
                    _IppDMSFeatureView.TouchDirection = GetTouchDirectionFromVector()
                End If

                ' Thickness is wrapped whenever geometric data exists, even when no vector is
                ' present, and is formatted with two decimals.
                MaterialThicknessView = New ClsIppPropertyPresenter(IPEGeometric.MaterialThickness, "{0:F2}")

                MoveByMaterialThickness = IPEGeometric.MoveByMaterialThickness
                MoveByMaterialThicknessSpecified = IPEGeometric.MoveByMaterialThicknessSpecified

            Catch ex As Exception
                Dim sProcedureName As String = String.Format("{0} - Sub New()", ConstClassName)
                CustomMessageBox.Show(ex.Message, sProcedureName, MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try
        End Sub

        Public Property IPEGeometric As IPE_Geometric
            Get
                Return _IPEGeometric
            End Get
            Set(value As IPE_Geometric)
                _IPEGeometric = value
            End Set
        End Property

        Public Property OriginView As ClsIppVectorPresenter
            Get
                Return _OriginView
            End Get
            Set(value As ClsIppVectorPresenter)
                _OriginView = value
            End Set
        End Property

        Public Property OrientationView As ClsIppVectorPresenter
            Get
                Return _OrientationView
            End Get
            Set(value As ClsIppVectorPresenter)
                _OrientationView = value
            End Set
        End Property

        Public Property TouchDirectionView As ClsIppVectorPresenter
            Get
                Return _TouchDirectionView
            End Get
            Set(value As ClsIppVectorPresenter)
                _TouchDirectionView = value
            End Set
        End Property

        Public Property MaterialThicknessView As ClsIppPropertyPresenter
            Get
                Return _MaterialThicknessView
            End Get
            Set(value As ClsIppPropertyPresenter)
                _MaterialThicknessView = value
            End Set
        End Property

        Public Property MoveByMaterialThickness As Boolean
            Get
                Return _MoveByMaterialThickness
            End Get
            Set(value As Boolean)
                _MoveByMaterialThickness = value
            End Set
        End Property

        Public Property MoveByMaterialThicknessSpecified As Boolean
            Get
                Return _MoveByMaterialThicknessSpecified
            End Get
            Set(value As Boolean)
                _MoveByMaterialThicknessSpecified = value
            End Set
        End Property

        ''' <summary>
        ''' Maps the touch direction to the label of the first axis whose angle to it, from
        ''' Vektor3.WinkelZwischen, has a magnitude below 1. The axes are tried in the order +X, -X,
        ''' +Y, -Y, +Z, -Z. With no match, or on an exception, the result stays empty. Example: (0,
        ''' 0, 1) is 90 degrees, or about 1.57 radians, from each X and Y axis, so only +Z matches.
        ''' </summary>
        Private Function GetTouchDirectionFromVector() As String
            GetTouchDirectionFromVector = String.Empty
            Try
                Dim v3X As New Vektor3(1, 0, 0)
                Dim v3Xm As New Vektor3(-1, 0, 0)
                Dim v3Y As New Vektor3(0, 1, 0)
                Dim v3Ym As New Vektor3(0, -1, 0)
                Dim v3Z As New Vektor3(0, 0, 1)
                Dim v3Zm As New Vektor3(0, 0, -1)

                Dim v3Facette As New Vektor3(IPEGeometric.TouchDirection.x, IPEGeometric.TouchDirection.y, IPEGeometric.TouchDirection.z)

                If Math.Abs(Vektor3.WinkelZwischen(v3X, v3Facette)) < 1 Then
                    GetTouchDirectionFromVector = "+X"
                ElseIf Math.Abs(Vektor3.WinkelZwischen(v3Xm, v3Facette)) < 1 Then
                    GetTouchDirectionFromVector = "-X"
                ElseIf Math.Abs(Vektor3.WinkelZwischen(v3Y, v3Facette)) < 1 Then
                    GetTouchDirectionFromVector = "+Y"
                ElseIf Math.Abs(Vektor3.WinkelZwischen(v3Ym, v3Facette)) < 1 Then
                    GetTouchDirectionFromVector = "-Y"
                ElseIf Math.Abs(Vektor3.WinkelZwischen(v3Z, v3Facette)) < 1 Then
                    GetTouchDirectionFromVector = "+Z"
                ElseIf Math.Abs(Vektor3.WinkelZwischen(v3Zm, v3Facette)) < 1 Then
                    GetTouchDirectionFromVector = "-Z"
                End If
            Catch ex As Exception
                Dim sProcedure = String.Format("{0} - {1}", ConstClassName, "GetTouchDirectionFromVector")
                CustomMessageBox.Show(ex.Message, sProcedure, MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try
        End Function

        ''' <summary>
        ''' Writes the flagged parts into the program's feature command. The result is False only
        ''' when a write fails.
        ''' </summary>
        Public Function UpdateMeasurementRoutine(_VWFeature As ClsVWFeature) As Boolean
            UpdateMeasurementRoutine = False
            Try
                ' When no child presenter is flagged, nothing is written and the call still counts
                ' as success. This also covers a presenter built without geometric data, whose
                ' child presenters are all Nothing.
                If Not IsChangeFeature() Then Return True

                If TouchDirectionView IsNot Nothing AndAlso TouchDirectionView.IsChangeFeature Then
                    ' Touch direction goes only to the actual set, as position plus vector labels,
                    ' unlike origin and orientation below.
                    _VWFeature.PCDFeatCmd.PutData(TouchDirectionView.ToPointData(),
                                                      EnFeatCmd_DataTyp.XYZIJKLabels, EnFeatCmd_DataSet.ACTL,
                                                      EnFeatCmd_CoordSys.AUTO, "", EnFeatCmd_PlaneType.CONSTR_PLANE)
                End If

                If OriginView IsNot Nothing AndAlso OriginView.IsChangeFeature Then
                    Dim _outPointData As PCDLRN.PointData = Nothing
                    _outPointData = OriginView.ToPointData
                    ' The same point data goes to both the actual and the nominal set, so both
                    ' carry the edited origin, written as XYZ labels.
                    _VWFeature.PCDFeatCmd.PutData(_outPointData, EnFeatCmd_DataTyp.XYZLabels, EnFeatCmd_DataSet.ACTL, EnFeatCmd_CoordSys.AUTO, "", EnFeatCmd_PlaneType.CONSTR_PLANE)
                    _VWFeature.PCDFeatCmd.PutData(_outPointData, EnFeatCmd_DataTyp.XYZLabels, EnFeatCmd_DataSet.NOM, EnFeatCmd_CoordSys.AUTO, "", EnFeatCmd_PlaneType.CONSTR_PLANE)
                End If

                If OrientationView IsNot Nothing AndAlso OrientationView.IsChangeFeature Then
                    Dim _outPointData As PCDLRN.PointData = OrientationView.ToPointData
                    ' Orientation is written as IJK labels, again into both the actual and the
                    ' nominal set.
                    _VWFeature.PCDFeatCmd.PutData(_outPointData, EnFeatCmd_DataTyp.IJKLabels, EnFeatCmd_DataSet.ACTL, EnFeatCmd_CoordSys.AUTO, "", EnFeatCmd_PlaneType.CONSTR_PLANE)
                    _VWFeature.PCDFeatCmd.PutData(_outPointData, EnFeatCmd_DataTyp.IJKLabels, EnFeatCmd_DataSet.NOM, EnFeatCmd_CoordSys.AUTO, "", EnFeatCmd_PlaneType.CONSTR_PLANE)
                End If

                If MaterialThicknessView.IsChangeFeature Then
                    ' The thickness written is the model's value from IPEGeometric.
                    _VWFeature.PCDFeatCmd.Thickness = IPEGeometric.MaterialThickness

                    ' Sets the construct method toggle to ACTL for features marked to flip the
                    ' vector and to NOMI otherwise. CompareWithMeasurementRoutine flags JOIN and
                    ' the opposite value as a change, so the two methods must stay in step.
                    If FeatureAndOperationView.IsMarkedForFlipVector Then
                        _VWFeature.PCDCmd.SetToggleString(PCDLRN.EnCmdToggleString_DSNO.ACTL, PCDLRN.ENUM_FIELD_TYPES.FI_CONSTRUCT_METHOD, 0)
                    Else
                        _VWFeature.PCDCmd.SetToggleString(PCDLRN.EnCmdToggleString_DSNO.NOMI, PCDLRN.ENUM_FIELD_TYPES.FI_CONSTRUCT_METHOD, 0)
                    End If
                End If
                UpdateMeasurementRoutine = True
            Catch ex As Exception
                CustomMessageBox.Show(String.Concat(ex.Message, vbCrLf, vbCrLf, "UpdateMeasurementRoutine() - ", Me.IppDMSFeatureView.Name), String.Concat("ClsIPEGeometricPresenter - ", Me.IppDMSFeatureView.Name), MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try
        End Function

        ''' <summary>
        ''' Compares the program's feature with this presenter's data and records each difference as
        ''' a change flag with a reason on the matching child presenter or location dimension
        ''' command. The return value stays False; the outcome is carried by those flags.
        ''' </summary>
        Public Function CompareWithMeasurementRoutine(VWFeature As ClsVWFeature) As Boolean
            CompareWithMeasurementRoutine = False
            Try
                Dim sPrefix As String = Nothing

                Dim sPrefix_target As String = Nothing

                ' Localized labels feed the reason prefixes; each is padded to 15 characters and
                ' followed by " = " so reasons line up in columns.
                Dim tooltip = IppDMSFeatureView.Localize.ToolTip

                Dim sReportChars As String = tooltip.ChangeManager_Dimension.PadRight(15) + " = "

                Dim sReportVector As String = String.Empty
                Dim SReportOrigin As String = String.Empty
                Dim sReportOrientation As String = String.Empty

                ' Clears flags from any earlier comparison first, so only differences found in
                ' this call remain.
                ResetChangeStatus()
                If VWFeature.PCDCmd IsNot Nothing Then
                    ' Origin, orientation and thickness are compared only for DCC or laser
                    ' features; the location dimension loop below runs for any feature that has a
                    ' command.
                    If VWFeature.PCDCmd.IsDCCFeature OrElse VerifyIf.IsLaserFeature(VWFeature.PCDCmd) Then
                        sPrefix = tooltip.ChangeManager_Feature.PadRight(15) + " = "
                        If OriginView IsNot Nothing Then
                            ' Compares the program's theoretical point with the origin presenter's
                            ' nominal point. The trailing False marks a point comparison; the
                            ' vector checks below pass True.
                            CompareTwoPoints(VWFeature.THEO.Point, OriginView.NominalPoint, OriginView, sPrefix, False)

                            Dim v3PointTarget As New Common.Math.WAI.Point(IPEGeometric.Origin.x, IPEGeometric.Origin.y, IPEGeometric.Origin.z)

                            sPrefix_target = tooltip.ChangeManager_TargCoord.PadRight(15) + " = "
                            ' For a feature marked to flip, the expected target is the origin
                            ' moved back along the main axis by the material thickness. Example:
                            ' origin z = 10, main axis (0, 0, 1) and thickness 2 give target z =
                            ' 8. Without a main axis or a flip mark, the target equals the origin.
                            If IppDMSFeatureView.MainAxis IsNot Nothing AndAlso VWFeature.CSVFeature.IsMarkedForFlipVector Then
                                v3PointTarget.X = IPEGeometric.Origin.x - IppDMSFeatureView.MainAxis.x * IPEGeometric.MaterialThickness
                                v3PointTarget.Y = IPEGeometric.Origin.y - IppDMSFeatureView.MainAxis.y * IPEGeometric.MaterialThickness
                                v3PointTarget.Z = IPEGeometric.Origin.z - IppDMSFeatureView.MainAxis.z * IPEGeometric.MaterialThickness
                            End If

                            CompareTwoPoints(VWFeature.TARG.Point, v3PointTarget, OriginView, sPrefix_target, False)
                        End If

                        If OrientationView IsNot Nothing Then
                            sPrefix = tooltip.ChangeManager_TheoVector.PadRight(15) + " = "
                            ' Both the theoretical and the target slot vector are compared with
                            ' the same orientation nominal, each under its own reason prefix.
                            CompareTwoPoints((VWFeature.SlotVectorTheo.ToPoint), OrientationView.NominalPoint, OrientationView, sPrefix, True)

                            sPrefix_target = tooltip.ChangeManager_TargVector.PadRight(15) + " = "
                            CompareTwoPoints((VWFeature.SlotVectorTarg.ToPoint), OrientationView.NominalPoint, OrientationView, sPrefix_target, True)
                        End If

                        ' Thickness is flagged when the actual and model values differ by at least
                        ' TRESH_OTHERS after rounding to four decimals. Example: an actual 2.00
                        ' against a model 1.80 differs by 0.2, and the reason shows the actual
                        ' value as 2.00.
                        If Math.Round(Math.Abs(VWFeature.ActlThickness - IPEGeometric.MaterialThickness), 4) >= SharedProperties.TRESH_OTHERS Then
                            Dim sThickness As String = tooltip.ChangeManager_Thickness.PadRight(15) + " = "
                            sThickness += String.Format("{0:F2}", VWFeature.ActlThickness)
                            MaterialThicknessView.IsChangeOnPropertyReason = sThickness
                            MaterialThicknessView.IsChangeOnProperty = True
                        End If

                        ' Reads field 0 of the construct method toggle, the same field
                        ' UpdateMeasurementRoutine sets. A flagged type replaces any
                        ' thickness-value reason set above, since both use the one reason
                        ' property.
                        Dim iThicknessType As Integer = VWFeature.PCDCmd.GetToggleValue(PCDLRN.ENUM_FIELD_TYPES.FI_CONSTRUCT_METHOD, 0)
                        Dim sThicknessType As String = tooltip.ChangeManager_ThicknessType.PadRight(15) + " = "

                        ' The accepted value is the one UpdateMeasurementRoutine writes: ACTL when
                        ' the feature is marked for flip, NOMI otherwise. JOIN and the other of
                        ' those two values are flagged, and any remaining value passes without a
                        ' flag.
                        If FeatureAndOperationView.IsMarkedForFlipVector Then
                            Select Case iThicknessType
                                Case PCDLRN.EnCmdToggleString_DSNO.JOIN '1 'MP_
                                    MaterialThicknessView.IsChangeOnPropertyReason = sThicknessType + "TheoCenter"
                                    MaterialThicknessView.IsChangeOnProperty = True

                                Case PCDLRN.EnCmdToggleString_DSNO.NOMI '3 
                                    MaterialThicknessView.IsChangeOnPropertyReason = sThicknessType + "NONE"
                                    MaterialThicknessView.IsChangeOnProperty = True
                                Case Else

                            End Select
                        Else
                            Select Case iThicknessType
                                Case PCDLRN.EnCmdToggleString_DSNO.JOIN '1 'MP
                                    MaterialThicknessView.IsChangeOnPropertyReason = sThicknessType + "TheoCenter"
                                    MaterialThicknessView.IsChangeOnProperty = True

                                Case PCDLRN.EnCmdToggleString_DSNO.ACTL '2 
                                    MaterialThicknessView.IsChangeOnPropertyReason = sThicknessType + "ACTL"
                                    MaterialThicknessView.IsChangeOnProperty = True

                                Case Else

                            End Select
                        End If
                    End If

                    ' For each location dimension, an axis is flagged when the origin coordinate
                    ' times that axis's reporting multiplier differs from the dimension nominal by
                    ' at least TRESH_COORD after rounding to four decimals. Example: x = 100,
                    ' multiplier -1 and nominal -100 give no flag. The reason shows the nominal to
                    ' three decimals and the start location ID. Without an origin there is nothing
                    ' to compare them with.
                    For Each oChangeManager_LocationDimensionCommand As ChangeManager_LocationDimensionCommand In VWFeature.ChangeManagerLocationDimensionCommands
                        If OriginView Is Nothing Then Exit For
                        With oChangeManager_LocationDimensionCommand
                            If oChangeManager_LocationDimensionCommand.DIMENSION_X_LOCATION IsNot Nothing Then
                                ' Clears this command's X flag before comparing, so a flag from an
                                ' earlier call cannot survive a match. Y and Z below follow the
                                ' same pattern.
                                oChangeManager_LocationDimensionCommand.IsChangeOn_DIMENSION_X_LOCATION = False
                                Dim tmpNominal As Double = CType(oChangeManager_LocationDimensionCommand.DIMENSION_X_LOCATION.NOMINAL, Double)

                                If Math.Round(Math.Abs(OriginView.x * oChangeManager_LocationDimensionCommand.MultiplierPosReporting_X - tmpNominal), 4) >= SharedProperties.TRESH_COORD Then
                                    Dim sNominal As String = String.Concat(sReportChars, String.Format("{0:0.000}", tmpNominal), " (", oChangeManager_LocationDimensionCommand.DIMENSION_START_LOCATION.ID, ")")
                                    OriginView.IsChangeOnXReason = sNominal
                                    OriginView.IsChangeOnX = True
                                    oChangeManager_LocationDimensionCommand.IsChangeOn_DIMENSION_X_LOCATION = True
                                End If
                            End If

                            If oChangeManager_LocationDimensionCommand.DIMENSION_Y_LOCATION IsNot Nothing Then
                                oChangeManager_LocationDimensionCommand.IsChangeOn_DIMENSION_Y_LOCATION = False
                                Dim tmpNominal As Double = CType(oChangeManager_LocationDimensionCommand.DIMENSION_Y_LOCATION.NOMINAL, Double)

                                If Math.Round(Math.Abs(OriginView.y * oChangeManager_LocationDimensionCommand.MultiplierPosReporting_Y - tmpNominal), 4) >= SharedProperties.TRESH_COORD Then
                                    Dim sNominal As String = String.Concat(sReportChars, String.Format("{0:0.000}", tmpNominal), " (", oChangeManager_LocationDimensionCommand.DIMENSION_START_LOCATION.ID, ")")
                                    OriginView.IsChangeOnYReason = sNominal
                                    OriginView.IsChangeOnY = True
                                    oChangeManager_LocationDimensionCommand.IsChangeOn_DIMENSION_Y_LOCATION = True
                                End If
                            End If

                            If oChangeManager_LocationDimensionCommand.DIMENSION_Z_LOCATION IsNot Nothing Then
                                oChangeManager_LocationDimensionCommand.IsChangeOn_DIMENSION_Z_LOCATION = False
                                Dim tmpNominal As Double = CType(oChangeManager_LocationDimensionCommand.DIMENSION_Z_LOCATION.NOMINAL, Double)

                                If Math.Round(Math.Abs(OriginView.z * oChangeManager_LocationDimensionCommand.MultiplierPosReporting_Z - tmpNominal), 4) >= SharedProperties.TRESH_COORD Then
                                    Dim sNominal As String = String.Concat(sReportChars, String.Format("{0:0.000}", tmpNominal), " (", oChangeManager_LocationDimensionCommand.DIMENSION_START_LOCATION.ID, ")")
                                    OriginView.IsChangeOnZReason = sNominal
                                    OriginView.IsChangeOnZ = True
                                    oChangeManager_LocationDimensionCommand.IsChangeOn_DIMENSION_Z_LOCATION = True
                                End If
                            End If
                        End With
                    Next
                End If
            Catch ex As Exception
                CustomMessageBox.Show(String.Concat(ex.Message, vbCrLf, vbCrLf, "ClsIPEHolePresenter - CompareWithMeasurementRoutine() - ", Me.IppDMSFeatureView.Name), String.Concat("IppGeometricView - ", Me.IppDMSFeatureView.Name), MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try
        End Function

        ''' <summary>
        ''' Clears the change status of every child presenter that exists. It returns True unless a
        ''' reset throws; in that case the error is shown and the result stays False.
        ''' </summary>
        Public Function ResetChangeStatus() As Boolean
            ResetChangeStatus = False
            Try
                If OriginView IsNot Nothing Then OriginView.ResetChangeStatus()
                If TouchDirectionView IsNot Nothing Then TouchDirectionView.ResetChangeStatus()
                If OrientationView IsNot Nothing Then OrientationView.ResetChangeStatus()
                If MaterialThicknessView IsNot Nothing Then MaterialThicknessView.ResetChangeStatus()

                Return True
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, "ClsIPEHolePresenter - ResetChangeStatus()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try
        End Function

        ''' <summary>
        ''' Returns True as soon as one existing child presenter reports a change, checked in the
        ''' order origin, touch direction, orientation, thickness. It returns False when none does,
        ''' or on an exception.
        ''' </summary>
        Public Function IsChangeFeature() As Boolean
            IsChangeFeature = False
            Try
                If OriginView IsNot Nothing AndAlso OriginView.IsChangeFeature() Then Return True
                If TouchDirectionView IsNot Nothing AndAlso TouchDirectionView.IsChangeFeature() Then Return True
                If OrientationView IsNot Nothing AndAlso OrientationView.IsChangeFeature() Then Return True
                If MaterialThicknessView IsNot Nothing AndAlso MaterialThicknessView.IsChangeFeature() Then Return True
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, "ClsIPEHolePresenter - IsChangeFeature()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try
        End Function
    End Class
End Namespace
