' Two presenters link the IPE data of a DMS feature (a point's axis vectors, or a rectangular
' hole's width and length) to a feature in the measurement routine. Each constructor reads the IPE
' object from the feature presenter and wraps its parts in vector or property sub-presenters.
' CompareWithMeasurementRoutine marks the parts whose routine values differ and stores a reason
' text for each. IsChangeFeature reports whether any part is marked. UpdateMeasurementRoutine
' writes only the marked values back into the feature command through a COM point-data wrapper, so
' compare must run before update.
Option Explicit On
Option Infer Off

Imports System.Windows
Imports CSVToPCDConverter_NS.ViewModel
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.Math.WAI
Imports IppDMSServiceLibraryNS.IppDmsNS
Imports Common.Math
Imports Common.WpfCustomControlLib
Imports Common.ProcessThePPCommands.SharedProperties
Imports CommunityToolkit.Mvvm.Messaging

Namespace ViewModel

    Partial Public Class ClsIPEPointPresenter
        Inherits ClsIppBasePresenter

        ''' <summary>
        ''' Supplies the localized tooltip labels that the constructor turns into reason prefixes.
        ''' </summary>
        Private FeatureAndOperationView As ViewModel_FeatureAndOperation
        ''' <summary>
        ''' The three prefixes are built once in the constructor. Each comparison prepends one to
        ''' the differing value, so the reason text shows whether it came from the report,
        ''' theoretical or target vector.
        ''' </summary>
        Private sReportVector As String
        Private sTheoVector As String
        Private sTargVector As String
        Private Const ConstClassName As String = "ClsIPEPointPresenter"
        ''' <summary>
        ''' Stays Nothing when the DMS feature carries no IPE point, because the constructor exits
        ''' early in that case.
        ''' </summary>
        Public Property IPEPoint As IPE_Point
        Public IppDMSFeature As IppDMSServiceLibraryNS.IppDMSwh.IppDmsFeature

        ''' <summary>
        ''' Each vector presenter is created only when the matching vector exists on the IPE point;
        ''' otherwise it stays Nothing.
        ''' </summary>
        Public Property MainAxisView As ClsIppVectorPresenter
        Public Property OrientationView As ClsIppVectorPresenter
        Public Property MainAxis2View As ClsIppVectorPresenter
        Public Sub New()
        End Sub
        ''' <summary>
        ''' IppDMSFeatureView is assigned before the Try so the Catch block can still use its
        ''' SystemID and CSV feature in the warning text. An early exit when there is no IPE point
        ''' leaves the vector presenters and reason prefixes unset.
        ''' </summary>
        Public Sub New(ByVal _IppDMSFeatureView As ClsIppDMSFeaturePresenter)

            Me.IppDMSFeatureView = _IppDMSFeatureView

            Try
                FeatureAndOperationView = _IppDMSFeatureView.FeatureAndOperationPresenter
                IppDMSFeature = _IppDMSFeatureView.IppDMSFeature
                If IppDMSFeature.IPEPoint Is Nothing Then Exit Sub
                IPEPoint = IppDMSFeature.IPEPoint
                If IPEPoint.MainAxis IsNot Nothing Then
                    MainAxisView = New ClsIppVectorPresenter(IPEPoint.MainAxis, NameOf(IPEPoint.MainAxis), True)
                End If

                If IPEPoint.Orientation IsNot Nothing Then
                    OrientationView = New ClsIppVectorPresenter(IPEPoint.Orientation, NameOf(IPEPoint.Orientation), True)
                End If

                ' Each prefix is the localized label formatted with FORMAT_1 and followed by " =
                ' ". A comparison then appends the routine value formatted with FORMAT_VECTOR.
                sReportVector = String.Format(FORMAT_1, FeatureAndOperationView.Localize.ToolTip.ChangeManager_ReportVector) & " = "
                sTheoVector = String.Format(FORMAT_1, FeatureAndOperationView.Localize.ToolTip.ChangeManager_TheoVector) & " = "
                sTargVector = String.Format(FORMAT_1, FeatureAndOperationView.Localize.ToolTip.ChangeManager_TargVector) & " = "

            Catch ex As Exception
                Dim sCaption As String = $"{ConstClassName} - Sub New()"
                Dim sMessageBoxText As String = $"{ex.Message}{Environment.NewLine}{Environment.NewLine}{IppDMSFeatureView.SystemID} - {IppDMSFeatureView.CSVFeature.ToString}"
                ' Errors are not shown directly here. The warning is packed into a message object
                ' and sent through the weak-reference messenger, and whichever recipient is
                ' registered displays it.
                Dim msg As Common.BasisKlassen.Messages.SentMessagboxMessage = New Common.BasisKlassen.Messages.SentMessagboxMessage(sMessageBoxText, sCaption, MessageBoxButton.OK, MessageBoxImage.Warning)
                WeakReferenceMessenger.Default.Send(msg)
            End Try
        End Sub

        ''' <summary>
        ''' Returns True both when nothing is marked and after a successful write, and False only
        ''' when an exception was caught. Only the main axis is written back.
        ''' </summary>
        Public Function UpdateMeasurementRoutine(_VWFeature As ClsVWFeature) As Boolean
            UpdateMeasurementRoutine = False
            Try
                ' When no sub-presenter is marked there is nothing to write, and that counts as
                ' success.
                If Not IsChangeFeature() Then Return True

                'MainAxis
                If MainAxisView.IsChangeFeature Then
                    ' The wrapper carries the presenter's X, Y and Z as the I, J and K components
                    ' of a direction.
                    Dim objClsPCDPointDataWrapper As Common.PCDWrapper.ClsPCDPointDataWrapper = New Common.PCDWrapper.ClsPCDPointDataWrapper
                    objClsPCDPointDataWrapper.I = MainAxisView.X
                    objClsPCDPointDataWrapper.J = MainAxisView.Y
                    objClsPCDPointDataWrapper.K = MainAxisView.Z
                    ' The same I, J, K direction is written three times: as vector data, as the
                    ' nominal of the main dataset, and as the nominal of the center-location
                    ' dataset, so all three stay consistent.
                    _VWFeature.PCDFeatCmd.PutData(objClsPCDPointDataWrapper, PCDLRN.FDATA_TYPES.eVectorData, PCDLRN.FDATA_DATASET.eDataset,
                                                                                    PCDLRN.FDATA_COORDSYS.ePartCoordSys, String.Empty, PCDLRN.ENUM_PLANE_TYPE.PLANE_UNDEF)

                    _VWFeature.PCDFeatCmd.PutData(objClsPCDPointDataWrapper, PCDLRN.FDATA_TYPES.eNominal, PCDLRN.FDATA_DATASET.eDataset,
                                                                                    PCDLRN.FDATA_COORDSYS.ePartCoordSys, String.Empty, PCDLRN.ENUM_PLANE_TYPE.PLANE_UNDEF)
                    _VWFeature.PCDFeatCmd.PutData(objClsPCDPointDataWrapper, PCDLRN.FDATA_TYPES.eNominal, PCDLRN.FDATA_DATASET.eCenterLocDataset,
                                                                                    PCDLRN.FDATA_COORDSYS.ePartCoordSys, String.Empty, PCDLRN.ENUM_PLANE_TYPE.PLANE_UNDEF)

                    ' The COM point-data object is released explicitly once all PutData calls are
                    ' done, rather than being left for garbage collection.
                    objClsPCDPointDataWrapper.FinalReleasePointDataComObject()
                    objClsPCDPointDataWrapper = Nothing
                End If
                UpdateMeasurementRoutine = True

            Catch ex As Exception
                CustomMessageBox.Show($"{ex.Message}{vbCrLf}{vbCrLf}UpdateMeasurementRoutine() - {IppDMSFeatureView.Name}", $"IppPointView - {IppDMSFeatureView.Name}", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Function

        ''' <summary>
        ''' Runs only for DCC or laser commands; without a PCD command it returns at once. Each
        ''' main-axis component is compared with the same component of the report, THEO and TARG
        ''' vectors. Flags are only ever set here, never cleared, so earlier marks stay until
        ''' ResetChangeStatus runs.
        ''' </summary>
        Public Function CompareWithMeasurementRoutine(VWFeature As ClsVWFeature) As Boolean
            CompareWithMeasurementRoutine = False

            Try
                If VWFeature.PCDCmd Is Nothing Then Exit Function

                If VWFeature.PCDCmd.IsDCCFeature() OrElse VerifyIf.IsLaserFeature(VWFeature.PCDCmd) Then

                    If Math.Round(Math.Abs(VWFeature.ReportVector.I - MainAxisView.X), 6) >= TRESH_VECTOR Then
                        MainAxisView.IsChangeOnXReason = $"{sReportVector}" & String.Format(FORMAT_VECTOR, VWFeature.ReportVector.I)
                        MainAxisView.IsChangeOnX = True
                    End If

                    If Math.Round(Math.Abs(VWFeature.ReportVector.J - MainAxisView.Y), 6) >= TRESH_VECTOR Then
                        MainAxisView.IsChangeOnYReason = $"{sReportVector}" & String.Format(FORMAT_VECTOR, VWFeature.ReportVector.J)
                        MainAxisView.IsChangeOnY = True
                    End If

                    If Math.Round(Math.Abs(VWFeature.ReportVector.K - MainAxisView.Z), 6) >= TRESH_VECTOR Then
                        MainAxisView.IsChangeOnZReason = $"{sReportVector}" & String.Format(FORMAT_VECTOR, VWFeature.ReportVector.K)
                        MainAxisView.IsChangeOnZ = True
                    End If

                    ' The THEO checks run after the report checks and overwrite the reason for the
                    ' same axis. When several sources differ, the reason shows the last one
                    ' checked, with TARG taking precedence.
                    If Math.Round(Math.Abs(VWFeature.THEO.I - MainAxisView.X), 6) >= TRESH_VECTOR Then
                        MainAxisView.IsChangeOnXReason = $"{sTheoVector}" & String.Format(FORMAT_VECTOR, VWFeature.THEO.I)
                        MainAxisView.IsChangeOnX = True
                    End If

                    If Math.Round(Math.Abs(VWFeature.THEO.J - MainAxisView.Y), 6) >= TRESH_VECTOR Then
                        MainAxisView.IsChangeOnYReason = $"{sTheoVector}" & String.Format(FORMAT_VECTOR, VWFeature.THEO.J)
                        MainAxisView.IsChangeOnY = True
                    End If

                    If Math.Round(Math.Abs(VWFeature.THEO.K - MainAxisView.Z), 6) >= TRESH_VECTOR Then
                        MainAxisView.IsChangeOnZReason = $"{sTheoVector}" & String.Format(FORMAT_VECTOR, VWFeature.THEO.K)
                        MainAxisView.IsChangeOnZ = True
                    End If

                    ' TARG is checked last, so its value replaces any earlier reason on the same
                    ' axis.
                    If Math.Round(Math.Abs(VWFeature.TARG.I - MainAxisView.X), 6) >= TRESH_VECTOR Then
                        MainAxisView.IsChangeOnXReason = $"{sTargVector}" & String.Format(FORMAT_VECTOR, VWFeature.TARG.I)
                        MainAxisView.IsChangeOnX = True
                    End If

                    If Math.Round(Math.Abs(VWFeature.TARG.J - MainAxisView.Y), 6) >= TRESH_VECTOR Then
                        MainAxisView.IsChangeOnYReason = $"{sTargVector}" & String.Format(FORMAT_VECTOR, VWFeature.TARG.J)
                        MainAxisView.IsChangeOnY = True
                    End If

                    If Math.Round(Math.Abs(VWFeature.TARG.K - MainAxisView.Z), 6) >= TRESH_VECTOR Then
                        MainAxisView.IsChangeOnZReason = $"{sTargVector}" & String.Format(FORMAT_VECTOR, VWFeature.TARG.K)
                        MainAxisView.IsChangeOnZ = True
                    End If
                End If

            Catch ex As Exception
                CustomMessageBox.Show($"{ex.Message}{vbCrLf}{vbCrLf}ClsIPEPointPresenter - CompareWithMeasurementRoutine() - {IppDMSFeatureView.Name}", $"IppPointView - {IppDMSFeatureView.Name}", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Function

        ''' <summary>
        ''' Clears the flags of whichever axis presenters exist. OrientationView is not touched.
        ''' Returns True unless an exception was caught.
        ''' </summary>
        Public Function ResetChangeStatus() As Boolean
            ResetChangeStatus = False

            Try
                If MainAxisView IsNot Nothing Then MainAxisView.ResetChangeStatus()

                If MainAxis2View IsNot Nothing Then MainAxis2View.ResetChangeStatus()

                ResetChangeStatus = True
            Catch ex As Exception
                CustomMessageBox.Show($"{ex.Message}", $"ClsIPEHolePresenter - ResetChangeStatus()")
            End Try
        End Function

        ''' <summary>
        ''' Returns True as soon as an existing axis presenter reports a change. Missing presenters
        ''' are skipped, and OrientationView is not consulted.
        ''' </summary>
        Public Function IsChangeFeature() As Boolean
            IsChangeFeature = False

            Try
                If MainAxisView IsNot Nothing Then
                    If MainAxisView.IsChangeFeature() Then
                        Return True
                    End If
                End If

                If MainAxis2View IsNot Nothing Then
                    If MainAxis2View.IsChangeFeature() Then
                        Return True
                    End If
                End If

            Catch ex As Exception
                CustomMessageBox.Show($"{ex.Message}", $"ClsIPEHolePresenter - IsChangeFeature()")

            End Try
        End Function
    End Class

    Partial Public Class ClsIPERectangularHolePresenter
        Inherits ClsIppBasePresenter

        Private FeatureAndOperationView As ViewModel_FeatureAndOperation
        Private sReportVector As String

        ''' <summary>
        ''' Both property presenters format their values with STRING_FORMAT_3. They stay Nothing
        ''' when the feature has no rectangular hole.
        ''' </summary>
        Public Property LengthView As ClsIppPropertyPresenter
        Public Property WidthView As ClsIppPropertyPresenter
        Public Property IPERectangularHole As IPE_RectangularHole

        Public Property MainAxisView As ClsIppVectorPresenter
        Public Property MainAxis2View As ClsIppVectorPresenter
        Public IppDMSFeature As IppDMSServiceLibraryNS.IppDMSwh.IppDmsFeature

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Unlike the point presenter, errors here are shown directly in a custom message box. An
        ''' early exit when there is no rectangular hole leaves the width and length presenters
        ''' unset.
        ''' </summary>
        Public Sub New(ByVal _IppDMSFeatureView As ClsIppDMSFeaturePresenter)

            Try
                IppDMSFeatureView = _IppDMSFeatureView
                FeatureAndOperationView = _IppDMSFeatureView.FeatureAndOperationPresenter
                IppDMSFeature = _IppDMSFeatureView.IppDMSFeature
                If IppDMSFeature.IPERectangularHole Is Nothing Then Exit Sub

                IPERectangularHole = IppDMSFeature.IPERectangularHole

                LengthView = New ClsIppPropertyPresenter(IPERectangularHole.Length, STRING_FORMAT_3)
                WidthView = New ClsIppPropertyPresenter(IPERectangularHole.Width, STRING_FORMAT_3)
                ' PadRight(15) pads the label to 15 characters so the " = " lines up across
                ' tooltip lines; a 5-character label gets 10 trailing spaces.
                sReportVector = FeatureAndOperationView.Localize.ToolTip.ChangeManager_ReportVector.PadRight(15) & " = "

            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, "ClsIPERectangularHolePresenter - Sub New()")
            End Try
        End Sub

        ''' <summary>
        ''' Writes the width as length data and the length as a nominal, each packed into the X slot
        ''' of one shared wrapper. It then copies width or length into every location dimension that
        ''' the comparison flagged.
        ''' </summary>
        Public Function UpdateMeasurementRoutine(_VWFeature As ClsVWFeature) As Boolean
            UpdateMeasurementRoutine = False
            Try

                If Not IsChangeFeature() Then Return True

                Dim objClsPCDPointDataWrapper As Common.PCDWrapper.ClsPCDPointDataWrapper = New Common.PCDWrapper.ClsPCDPointDataWrapper()

                If WidthView.IsChangeFeature() Then
                    ' XYZ overwrites the previous contents of the wrapper, so reusing it for the
                    ' length below is fine, since each PutData happens before the next overwrite.
                    objClsPCDPointDataWrapper.XYZ(IPERectangularHole.Width, 0, 0)
                    _VWFeature.PCDFeatCmd.PutData(objClsPCDPointDataWrapper, PCDLRN.FDATA_TYPES.eLengthData, PCDLRN.FDATA_DATASET.eDataset,
                                                PCDLRN.FDATA_COORDSYS.ePartCoordSys, String.Empty, PCDLRN.ENUM_PLANE_TYPE.PLANE_UNDEF)
                End If

                If LengthView.IsChangeFeature() Then
                    objClsPCDPointDataWrapper.XYZ(IPERectangularHole.Length, 0, 0)
                    _VWFeature.PCDFeatCmd.PutData(objClsPCDPointDataWrapper, PCDLRN.FDATA_TYPES.eNominal, PCDLRN.FDATA_DATASET.eDataset,
                                                    PCDLRN.FDATA_COORDSYS.ePartCoordSys, String.Empty, PCDLRN.ENUM_PLANE_TYPE.PLANE_UNDEF)
                End If

                ' Only dimension commands flagged by CompareWithMeasurementRoutine get new
                ' nominals: D takes the width and L takes the length. If compare has not run, no
                ' dimension is changed.
                For Each objChangeManager_LocationDimensionCommand As ChangeManager_LocationDimensionCommand In _VWFeature.ChangeManagerLocationDimensionCommands
                    If objChangeManager_LocationDimensionCommand.DIMENSION_D_LOCATION IsNot Nothing Then
                        If objChangeManager_LocationDimensionCommand.IsChangeOn_DIMENSION_D_LOCATION Then
                            objChangeManager_LocationDimensionCommand.DIMENSION_D_LOCATION.NOMINAL = IPERectangularHole.Width
                        End If
                    End If
                    If objChangeManager_LocationDimensionCommand.DIMENSION_L_LOCATION IsNot Nothing Then
                        If objChangeManager_LocationDimensionCommand.IsChangeOn_DIMENSION_L_LOCATION Then
                            objChangeManager_LocationDimensionCommand.DIMENSION_L_LOCATION.NOMINAL = IPERectangularHole.Length
                        End If
                    End If
                Next
                ' The COM point-data object is released here only on the success path, after all
                ' PutData calls.
                objClsPCDPointDataWrapper.FinalReleasePointDataComObject()
                objClsPCDPointDataWrapper = Nothing
                UpdateMeasurementRoutine = True

            Catch ex As Exception
                CustomMessageBox.Show($"{ex.Message}{vbCrLf}{vbCrLf}UpdateMeasurementRoutine() - {IppDMSFeatureView.Name}", $"ClsIPERectangularHolePresenter{IppDMSFeatureView.Name}", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Function

        ''' <summary>
        ''' Starts by clearing both property flags, so marks from an earlier comparison do not carry
        ''' over. That reset happens even when the function then exits for a missing PCD command.
        ''' </summary>
        Public Function CompareWithMeasurementRoutine(ByVal VWFeature As ClsVWFeature) As Boolean
            CompareWithMeasurementRoutine = False

            Try
                ResetChangeStatus()
                With IppDMSFeatureView.Localize.ToolTip
                    ' Both labels are padded to 15 characters like the constructor's prefix; they
                    ' tell whether a reason came from the feature values or from a dimension
                    ' nominal.
                    Dim sReportDimension As String = .ChangeManager_Dimension.PadRight(15) & " = "
                    Dim sReportFeature As String = .ChangeManager_Feature.PadRight(15) & " = "

                    If VWFeature.PCDCmd Is Nothing Then Exit Function

                    If (VWFeature.PCDCmd.IsDCCFeature OrElse VerifyIf.IsLaserFeature(VWFeature.PCDCmd)) Then
                        ' Var1 is compared with the width and Var2 with the length. Differences
                        ' are rounded to six decimals and tested against TRESH_OTHERS.
                        If (Math.Round(Math.Abs(VWFeature.Var1 - IPERectangularHole.Width), 6) >= TRESH_OTHERS) Then
                            WidthView.IsChangeOnPropertyReason = $"{sReportFeature}" & String.Format("{0:0.000}", VWFeature.Var1)
                            WidthView.IsChangeOnProperty = True
                        End If

                        If (Math.Round(Math.Abs(VWFeature.Var2 - IPERectangularHole.Length), 6) >= TRESH_OTHERS) Then
                            LengthView.IsChangeOnPropertyReason = $"{sReportFeature}" & String.Format("{0:0.000}", VWFeature.Var2)
                            LengthView.IsChangeOnProperty = True
                        End If

                        ' Dimension checks run after the feature checks, so a differing dimension
                        ' nominal overwrites the feature reason for the same property.
                        For Each objChangeManager_LocationDimensionCommand As ChangeManager_LocationDimensionCommand In VWFeature.ChangeManagerLocationDimensionCommands

                            If objChangeManager_LocationDimensionCommand.DIMENSION_D_LOCATION IsNot Nothing Then
                                ' Each dimension's flag is cleared first and set again only if its
                                ' nominal differs. This is the flag that UpdateMeasurementRoutine
                                ' later reads.
                                objChangeManager_LocationDimensionCommand.IsChangeOn_DIMENSION_D_LOCATION = False
                                Dim NewDimensionD As Double = objChangeManager_LocationDimensionCommand.DIMENSION_D_LOCATION.NOMINAL

                                ' Dimension differences are rounded to four decimals, not six. For
                                ' example, a width of 10.0 against a nominal of 10.00004 rounds to
                                ' 0.0000, so it is ignored unless TRESH_OTHERS is zero or less.
                                ' The reason ends with the start location ID in parentheses.
                                If Math.Round(Math.Abs(IPERectangularHole.Width - NewDimensionD), 4) >= TRESH_OTHERS Then
                                    WidthView.IsChangeOnPropertyReason = $"{sReportDimension}" & String.Format("{0:0.000}", NewDimensionD) & $" ({objChangeManager_LocationDimensionCommand.DIMENSION_START_LOCATION.ID})"
                                    WidthView.IsChangeOnProperty = True
                                    objChangeManager_LocationDimensionCommand.IsChangeOn_DIMENSION_D_LOCATION = True
                                End If
                            End If
                            If objChangeManager_LocationDimensionCommand.DIMENSION_L_LOCATION IsNot Nothing Then
                                objChangeManager_LocationDimensionCommand.IsChangeOn_DIMENSION_L_LOCATION = False
                                Dim NewDimensionL As Double = objChangeManager_LocationDimensionCommand.DIMENSION_L_LOCATION.NOMINAL
                                If Math.Round(Math.Abs(IPERectangularHole.Length - NewDimensionL), 4) >= TRESH_OTHERS Then
                                    LengthView.IsChangeOnPropertyReason = $"{sReportDimension}" & String.Format("{0:0.000}", NewDimensionL) & $" ({objChangeManager_LocationDimensionCommand.DIMENSION_START_LOCATION.ID})"
                                    LengthView.IsChangeOnProperty = True
                                    objChangeManager_LocationDimensionCommand.IsChangeOn_DIMENSION_L_LOCATION = True
                                End If
                            End If
                        Next

                    End If
                End With

            Catch ex As Exception
                CustomMessageBox.Show($"{ex.Message}{vbCrLf}{vbCrLf}ClsIPERectangularHolePresenter - CompareWithMeasurementRoutine() - {IppDMSFeatureView.Name}", $"ClsIPERectangularHolePresenter - {IppDMSFeatureView.Name}", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Function

        ''' <summary>
        ''' Clears the reason text and the flag of both property presenters. It is also called at
        ''' the start of every comparison.
        ''' </summary>
        Public Function ResetChangeStatus() As Boolean
            ResetChangeStatus = False

            Try
                WidthView.IsChangeOnPropertyReason = String.Empty
                WidthView.IsChangeOnProperty = False

                LengthView.IsChangeOnPropertyReason = String.Empty
                LengthView.IsChangeOnProperty = False

                ResetChangeStatus = True
            Catch ex As Exception
                CustomMessageBox.Show($"{ex.Message}", "ClsIPERectangularHolePresenter - ResetChangeStatus()")
            End Try
        End Function

        ''' <summary>
        ''' Returns True if either property is marked. The length is examined only when the width is
        ''' unmarked, since one change is enough.
        ''' </summary>
        Public Function IsChangeFeature() As Boolean
            IsChangeFeature = False

            Try
                If WidthView.IsChangeFeature() Then
                    Return True
                ElseIf LengthView.IsChangeFeature() Then
                    Return True
                End If

            Catch ex As Exception
                CustomMessageBox.Show($"{ex.Message}", "ClsIPERectangularHolePresenter - IsChangeFeature()")

            End Try
        End Function
    End Class
End Namespace
