' Shows the diameter of a round-hole element from a feature record, compares it with a measurement
' routine and writes changed values back into that routine. The constructor takes the round-hole
' element from the feature presenter and wraps its diameter in a property presenter.
' CompareWithMeasurementRoutine clears the change flags and then sets them where the routine's
' values differ. UpdateMeasurementRoutine reads those flags, so it must run after a comparison.
' Each method catches its own errors and shows them in a message box instead of passing them on.
Imports System.Windows
Imports CSVToPCDConverter_NS.Model
Imports Common.BasisKlassen
Imports Common.ProcessINSFile
Imports Common.ProcessINSFile.ProcessINSFile
Imports PCDLRN
Imports Common.PCDWrapper
Imports Common.WpfCustomControlLib
Imports IppDMSServiceLibraryNS.IppDmsNS
Imports IppDMSServiceLibraryNS.IppDMSwh
Imports CSVToPCDConverter_NS.ViewModel
Imports Common.ProcessThePPCommands.SharedProperties

Namespace ViewModel
Public Class ClsIPERoundHolePresenter
    Inherits ClsIppBasePresenter

    Dim FeatureAndOperationView As ViewModel_FeatureAndOperation
    Dim sReportVector As String

    ''' <summary>
    ''' Feature record that supplies the round-hole element; the constructor copies it from the
    ''' feature presenter.
    ''' </summary>
    Public IppDMSFeature As IppDMSServiceLibraryNS.IppDMSwh.IppDmsFeature

    ''' <summary>
    ''' Leaves every member unset, so DiameterView and IPERoundHole stay Nothing.
    ''' </summary>
    Sub New()

    End Sub

    Public Sub New(ByVal _IppDMSFeatureView As ClsIppDMSFeaturePresenter)

        Try
            IppDMSFeatureView = _IppDMSFeatureView
            FeatureAndOperationView = _IppDMSFeatureView.FeatureAndOperationPresenter
            IppDMSFeature = _IppDMSFeatureView.IppDMSFeature

            ' A feature without a round hole leaves DiameterView and sReportVector Nothing.
            If IppDMSFeature.IPERoundHole Is Nothing Then Exit Sub

            IPERoundHole = IppDMSFeature.IPERoundHole

            ' The presenter keeps the diameter value and the change flags that the compare, update
            ' and reset methods read and write.
            DiameterView = New ClsIppPropertyPresenter(IPERoundHole.Diameter, STRING_FORMAT_3)


            ' Label taken from the localized tooltip text, padded to 15 characters and followed by
            ' " = ", like the reason texts built in CompareWithMeasurementRoutine.
            sReportVector = FeatureAndOperationView.Localize.ToolTip.ChangeManager_ReportVector.PadRight(15) & " = "


        Catch ex As Exception
            ' The error is swallowed, so the object can be left partly initialized.
            CustomMessageBox.Show(ex.Message, "ClsIPERoundHolePresenter - Sub New()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try

    End Sub

    Private _DiameterView As ClsIppPropertyPresenter
    Public Property DiameterView() As ClsIppPropertyPresenter
        Get
            Return _DiameterView
        End Get
        Set(ByVal value As ClsIppPropertyPresenter)
            _DiameterView = value
        End Set
    End Property

    Private _IPERoundHole As IppDMSServiceLibraryNS.IppDmsNS.IPE_RoundHole
    Public Property IPERoundHole() As IppDMSServiceLibraryNS.IppDmsNS.IPE_RoundHole
        Get
            Return _IPERoundHole
        End Get
        Set(ByVal value As IppDMSServiceLibraryNS.IppDmsNS.IPE_RoundHole)
            _IPERoundHole = value
        End Set
    End Property

    ''' <summary>
    ''' Returns True when nothing is flagged or after writing the changes, and False only when an
    ''' exception is caught.
    ''' </summary>
    Public Function UpdateMeasurementRoutine(ByVal _VWFeature As ClsVWFeature) As Boolean
        UpdateMeasurementRoutine = False
        Dim IppDMS_PointDataWrapper As ClsPCDPointDataWrapper = Nothing
        Try

            ' With no flagged change, it returns before any COM point-data object is created, so
            ' nothing needs releasing.
            If IsChangeFeature() = False Then Return True

            IppDMS_PointDataWrapper = New ClsPCDPointDataWrapper

            If Me.DiameterView.IsChangeFeature = True Then
                ' Writes the diameter into the feature command as curve data of the nominal/actual
                ' dataset, in the rotated and translated coordinate system.
                IppDMS_PointDataWrapper.XYZ(IPERoundHole.Diameter)
                _VWFeature.PCDFeatCmd.PutData(CType(IppDMS_PointDataWrapper, PointData), FDATA_TYPES.FD_CURVE, FDATA_DATASET.FD_NOM_ACT, FDATA_COORDSYS.FD_CS_ROT_TRANS)

                IppDMS_PointDataWrapper = CType(IppDMS_PointDataWrapper, ClsPCDPointDataWrapper)
            End If

            ' Overwrites a dimension's nominal only where CompareWithMeasurementRoutine flagged
            ' that dimension.
            For Each chLDC In _VWFeature.ChangeManagerLocationDimensionCommands
                If Not chLDC.DIMENSION_D_LOCATION Is Nothing Then
                    If chLDC.IsChangeOn_DIMENSION_D_LOCATION = True Then chLDC.DIMENSION_D_LOCATION.NOMINAL = IPERoundHole.Diameter
                End If
            Next

            ' Releases the COM point data on the success path; the catch block releases it on the
            ' error path.
            IppDMS_PointDataWrapper.FinalReleasePointDataComObject()

            Return True
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message & vbCrLf & vbCrLf & "UpdateMeasurementRoutine() - " & Me.IppDMSFeatureView.Name, "ClsIPERoundHolePresenter" & Me.IppDMSFeatureView.Name, MessageBoxButton.OK, MessageBoxImage.Exclamation)
            If IppDMS_PointDataWrapper IsNot Nothing Then IppDMS_PointDataWrapper.FinalReleasePointDataComObject()
        End Try

    End Function


    ''' <summary>
    ''' Results are carried by the change flags on DiameterView and on each dimension command; the
    ''' Boolean return value stays False on every path.
    ''' </summary>
    Public Function CompareWithMeasurementRoutine(ByVal VWFeature As ClsVWFeature) As Boolean
        CompareWithMeasurementRoutine = False

        Try
            ' Clears the earlier flags first, so the flags reflect only this comparison.
            ResetChangeStatus()

            With IppDMSFeatureView.Localize.ToolTip
                Dim FormatTextDimension = .ChangeManager_Dimension.PadRight(15) & " = "
                Dim FormatTextFeature = .ChangeManager_Feature.PadRight(15) & " = "

                ' Without a PCD command, or for a command that is neither DCC nor laser, no flag
                ' is set.
                If VWFeature.PCDCmd Is Nothing = False Then

                    If VWFeature.PCDCmd.IsDCCFeature = True OrElse VerifyIf.IsLaserFeature(VWFeature.PCDCmd) = True Then

                        'Feature Diameter
                        If Math.Round(Math.Abs(VWFeature.Var1 - IPERoundHole.Diameter), 6) >= TRESH_OTHERS Then 'OK, wenn DIMENSION_D_NOMINAL übereinstimmt
                            ' For example, Var1 = 10.05 and a diameter of 10.00 give a difference
                            ' of 0.05 (rounded to 6 places), which is checked against
                            ' TRESH_OTHERS; the reason then reads "<feature label> = 10.050".
                            Me.DiameterView.IsChangeOnPropertyReason = FormatTextFeature & String.Format("{0:0.000}", VWFeature.Var1)
                            Me.DiameterView.IsChangeOnProperty = True
                        End If

                        'Dimension Diameter
                        For Each chLDC In VWFeature.ChangeManagerLocationDimensionCommands
                            ' Each dimension's own flag is cleared before it is checked, so
                            ' UpdateMeasurementRoutine later touches only the dimensions that
                            ' differ now.
                            If Not chLDC.DIMENSION_D_LOCATION Is Nothing Then
                                chLDC.IsChangeOn_DIMENSION_D_LOCATION = False
                                Dim dblDMS_Diameter As Double = chLDC.DIMENSION_D_LOCATION.NOMINAL
                                ' This comparison rounds to 4 places, where the feature comparison
                                ' above rounds to 6.
                                If Math.Round(Math.Abs(IPERoundHole.Diameter - dblDMS_Diameter), 4) >= TRESH_OTHERS Then 'OK, wenn DIMENSION_D_NOMINAL übereinstimmt
                                    ' Each match overwrites the reason text, so the text from the
                                    ' last differing dimension replaces any earlier feature or
                                    ' dimension reason.
                                    Me.DiameterView.IsChangeOnPropertyReason = FormatTextDimension & String.Format("{0:0.000}", dblDMS_Diameter) & " (" & chLDC.DIMENSION_START_LOCATION.ID & ")"
                                    Me.DiameterView.IsChangeOnProperty = True
                                    chLDC.IsChangeOn_DIMENSION_D_LOCATION = True
                                End If
                            End If
                        Next

                    End If
                End If

            End With

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message & vbCrLf & vbCrLf & "ClsIPERoundHolePresenter - CompareWithMeasurementRoutine() - " & Me.IppDMSFeatureView.Name, "ClsIPERoundHolePresenter - " & Me.IppDMSFeatureView.Name, MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try

    End Function

    ''' <summary>
    ''' Returns True once the diameter flag and its reason text are cleared.
    ''' </summary>
    Public Function ResetChangeStatus() As Boolean

        ResetChangeStatus = False

        Try
            Me.DiameterView.IsChangeOnPropertyReason = String.Empty
            Me.DiameterView.IsChangeOnProperty = False
            ResetChangeStatus = True
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, "ClsIPEHolePresenter - ResetChangeStatus()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try

    End Function

    ''' <summary>
    ''' Returns True only when the diameter flag is set; returns False on an exception.
    ''' </summary>
    Public Function IsChangeFeature() As Boolean

        IsChangeFeature = False

        Try
            If Me.DiameterView.IsChangeOnProperty = True Then Return True

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, "ClsIPEHolePresenter - IsChangeFeature()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try

    End Function


End Class
End Namespace
