' Presents the width and length of an IPE oblong hole from the DMS data and reconciles them with a
' measurement-routine feature and the location dimensions that reference it.
' CompareWithMeasurementRoutine clears the flags first. It then flags width and length where the
' routine's Var1 and Var2, or a dimension's nominal, differ from the DMS values, and it marks each
' dimension command that differs. UpdateMeasurementRoutine later reads those flags: it writes
' flagged sizes into the feature command and copies the DMS values into the marked dimension
' nominals. The width and length presenters carry state between the calls, so Compare must run
' first.
Imports AvalonDock.Properties
Imports Controller
Imports Common.BasisKlassen.Messages
Imports Common.Localization
Imports Common.Localization.CSVConverterView.ViewModel
Imports Common.WpfCustomControlLib
Imports Common.WriteToPCD
Imports Common.PCDWrapper
Imports Common.ProcessINSFile
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.ProcessThePPCommands.SharedProperties
Imports Common.SerializableCommentClasses
Imports Common.BMWExportIpp
Imports Common.MeasuredFeatures.View
Imports IppDMSServiceLibraryNS
Imports IppDMSServiceLibraryNS.IppDMSwh
Imports PCDLRN
Imports System.Windows

Namespace ViewModel

    Public Class ClsIPEOblongHolePresenter
        Inherits ClsIppBasePresenter

        Private FeatureAndOperationView As ViewModel_FeatureAndOperation
        Private sReportVector As String


        Sub New(_IppDMSFeatureView As ClsIppDMSFeaturePresenter)
            Try

                IppDMSFeatureView = _IppDMSFeatureView
                FeatureAndOperationView = _IppDMSFeatureView.FeatureAndOperationPresenter

                IppDMSFeature = _IppDMSFeatureView.IppDMSFeature
                ' With no oblong hole the constructor returns here, and LengthView and WidthView
                ' stay Nothing.
                If IppDMSFeature.IPEOblongHole Is Nothing Then Exit Sub

                IPEOblongHole = IppDMSFeature.IPEOblongHole

                ' Each presenter wraps its DMS value with the base class's STRING_FORMAT_3.
                LengthView = New ClsIppPropertyPresenter(IPEOblongHole.Length, ClsIppBasePresenter.STRING_FORMAT_3)
                WidthView = New ClsIppPropertyPresenter(IPEOblongHole.Width, ClsIppBasePresenter.STRING_FORMAT_3)

                sReportVector = FeatureAndOperationView.Localize.ToolTip.ChangeManager_ReportVector.PadRight(15) & " = "


            Catch ex As Exception
                ' Unlike the line and plane presenters, this constructor shows its error directly
                ' in a message box instead of sending a message.
                CustomMessageBox.Show(ex.Message, "ClsIPERectangularHolePresenter - Sub New()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try

        End Sub

        Public Property LengthView As ClsIppPropertyPresenter
        Public Property WidthView As ClsIppPropertyPresenter

        Public Property IPEOblongHole As IppDmsNS.IPE_OblongHole
        Public Property MainAxisView As ClsIppVectorPresenter
        Public Property MainAxis2View As ClsIppVectorPresenter

        Public IppDMSFeature As IppDmsFeature

        ''' <summary>
        ''' Pushes flagged width and length into the routine feature command and the marked location
        ''' dimensions. It returns True when nothing changed or every write succeeded. On an error
        ''' the message is shown, and the Finally still releases the point data.
        ''' </summary>
        Public Function UpdateMeasurementRoutine(_VWFeature As ClsVWFeature) As Boolean

            UpdateMeasurementRoutine = False
            Dim Size As ClsPCDPointDataWrapper = Nothing
            Try
                If Not IsChangeFeature() Then
                    Return True
                End If


                ' The wrapper is created only after the no-change check, so on that path the
                ' Finally has nothing to release. One wrapper serves both writes; each XYZ call
                ' overwrites its X value.
                Size = New ClsPCDPointDataWrapper

                If WidthView.IsChangeFeature Then

                    ' Width travels in X, with Y and Z set to zero, and goes into the FD_RADIUS
                    ' field of the programmed-values dataset. Length below goes into FD_DIA the
                    ' same way. Neither value is written to the result dataset.
                    Size.XYZ(IPEOblongHole.Width, 0, 0)
                    _VWFeature.PCDFeatCmd.PutData(Size, FDATA_TYPES.FD_RADIUS, FDATA_DATASET.SP_PROG_VALS_RESMODE, FDATA_COORDSYS.CS_WORK, , ENUM_PLANE_TYPE.PT_NONE)

                End If

                If LengthView.IsChangeFeature Then
                    Size.XYZ(IPEOblongHole.Length, 0, 0)
                    _VWFeature.PCDFeatCmd.PutData(Size, FDATA_TYPES.FD_DIA, FDATA_DATASET.SP_PROG_VALS_RESMODE, FDATA_COORDSYS.CS_WORK, , ENUM_PLANE_TYPE.PT_NONE)
                End If

                ' Every location dimension attached to the feature is visited, but a nominal is
                ' only overwritten where CompareWithMeasurementRoutine marked it. D locations take
                ' the DMS width and L locations take the DMS length.
                For Each ChangeManagerLocationDimensionCommand In _VWFeature.ChangeManagerLocationDimensionCommands

                    If ChangeManagerLocationDimensionCommand.DIMENSION_D_LOCATION IsNot Nothing Then
                        If ChangeManagerLocationDimensionCommand.IsChangeOn_DIMENSION_D_LOCATION Then
                            ChangeManagerLocationDimensionCommand.DIMENSION_D_LOCATION.NOMINAL = IPEOblongHole.Width
                        End If

                    End If

                    If ChangeManagerLocationDimensionCommand.DIMENSION_L_LOCATION IsNot Nothing Then
                        If ChangeManagerLocationDimensionCommand.IsChangeOn_DIMENSION_L_LOCATION Then
                            ChangeManagerLocationDimensionCommand.DIMENSION_L_LOCATION.NOMINAL = IPEOblongHole.Length
                        End If

                    End If

                Next

                Return True
            Catch ex As Exception

                CustomMessageBox.Show($"{ex.Message}{vbCrLf}{vbCrLf}UpdateMeasurementRoutine() - {IppDMSFeatureView.Name}",
                                        $"ClsIPERectangularHolePresenter{IppDMSFeatureView.Name}",,
                                         MessageBoxImage.Exclamation)

            Finally
                ' Runs on success, on the early return after creation and on error alike, so the
                ' wrapper's COM point data is always released once created.
                If Size IsNot Nothing Then Size.FinalReleasePointDataComObject()
            End Try

        End Function

        ''' <summary>
        ''' Compares the DMS width and length with the routine feature and its location dimensions.
        ''' It sets a reason text and a change flag on the matching property presenter and marks the
        ''' dimension commands that differ.
        ''' </summary>
        Public Function CompareWithMeasurementRoutine(VWFeature As ClsVWFeature) As Boolean

            CompareWithMeasurementRoutine = False
            Dim sDimension As String
            Dim sFeature As String

            Try

                Me.ResetChangeStatus()

                Dim RectRectRectangularHole As Localize_ToolTip = Me.IppDMSFeatureView.Localize.ToolTip
                ' Both labels are padded to 15 characters plus " = ", so the reason texts line up
                ' whatever the label length.
                sDimension = RectRectRectangularHole.ChangeManager_Dimension.PadRight(15) & " = "
                sFeature = RectRectRectangularHole.ChangeManager_Feature.PadRight(15) & " = "

                If VWFeature.PCDCmd IsNot Nothing Then
                    If VWFeature.PCDCmd.IsDCCFeature OrElse ProcessINSFile.VerifyIf.IsLaserFeature(VWFeature.PCDCmd) Then

                        ' Width is checked against Var1 and length against Var2. The absolute
                        ' difference is rounded to 6 decimals before the TRESH_OTHERS test: Var1 =
                        ' 10.0004 against a width of 10 gives 0.0004.
                        If Math.Round(Math.Abs(VWFeature.Var1 - IPEOblongHole.Width), 6) >= TRESH_OTHERS Then
                            WidthView.IsChangeOnPropertyReason = sFeature & String.Format("{0:0.000}", VWFeature.Var1)
                            WidthView.IsChangeOnProperty = True

                        End If

                        If Math.Round(Math.Abs(VWFeature.Var2 - IPEOblongHole.Length), 6) >= TRESH_OTHERS Then
                            LengthView.IsChangeOnPropertyReason = sFeature & String.Format("{0:0.000}", VWFeature.Var2)
                            LengthView.IsChangeOnProperty = True
                        End If

                        ' Each command's flag is reset before its test, so a dimension that now
                        ' matches is left alone by UpdateMeasurementRoutine. A differing dimension
                        ' overwrites any reason set from Var1 or Var2. When several dimensions
                        ' differ, the last one's text remains.
                        For Each ChangeManagerLocationDimensionCommand In VWFeature.ChangeManagerLocationDimensionCommands

                            If ChangeManagerLocationDimensionCommand.DIMENSION_D_LOCATION IsNot Nothing Then
                                ChangeManagerLocationDimensionCommand.IsChangeOn_DIMENSION_D_LOCATION = False
                                Dim value As Double = ChangeManagerLocationDimensionCommand.DIMENSION_D_LOCATION.NOMINAL
                                ' Here the difference is rounded to 4 decimals instead of 6. A
                                ' width of 10 against a nominal of 10.00004 becomes 0.0000, where
                                ' 6 decimals would keep 0.00004.
                                If Math.Round(Math.Abs(IPEOblongHole.Width - value), 4) >= TRESH_OTHERS Then
                                    ' The reason appends, in parentheses, the ID of the
                                    ' dimension's start location.
                                    WidthView.IsChangeOnPropertyReason = $"{sDimension}{String.Format("{0:0.000}", value)} ({ChangeManagerLocationDimensionCommand.DIMENSION_START_LOCATION.ID})"
                                    WidthView.IsChangeOnProperty = True
                                    ChangeManagerLocationDimensionCommand.IsChangeOn_DIMENSION_D_LOCATION = True
                                End If
                            End If


                            If ChangeManagerLocationDimensionCommand.DIMENSION_L_LOCATION IsNot Nothing Then
                                ChangeManagerLocationDimensionCommand.IsChangeOn_DIMENSION_L_LOCATION = False
                                Dim value As Double = ChangeManagerLocationDimensionCommand.DIMENSION_L_LOCATION.NOMINAL
                                If Math.Round(Math.Abs(IPEOblongHole.Length - value), 4) >= TRESH_OTHERS Then
                                    LengthView.IsChangeOnPropertyReason = $"{sDimension}{String.Format("{0:0.000}", value)} ({ChangeManagerLocationDimensionCommand.DIMENSION_START_LOCATION.ID})"
                                    LengthView.IsChangeOnProperty = True
                                    ChangeManagerLocationDimensionCommand.IsChangeOn_DIMENSION_L_LOCATION = True
                                End If


                            End If

                        Next

                    End If
                End If

            Catch ex As Exception
                CustomMessageBox.Show($"{ex.Message}{vbCrLf}{vbCrLf}ClsIPERectangularHolePresenter - CompareWithMeasurementRoutine() - {IppDMSFeatureView.Name}",
                                     $"ClsIPERectangularHolePresenter - {IppDMSFeatureView.Name}",,
                                         MessageBoxImage.Exclamation)
            End Try

        End Function

        ''' <summary>
        ''' Clears reason and flag on both property presenters. Dimension-command flags are not
        ''' touched here; CompareWithMeasurementRoutine resets them per command.
        ''' </summary>
        Public Function ResetChangeStatus() As Boolean

            ResetChangeStatus = False

            Try


                WidthView.IsChangeOnPropertyReason = String.Empty
                WidthView.IsChangeOnProperty = False

                LengthView.IsChangeOnPropertyReason = String.Empty
                LengthView.IsChangeOnProperty = False


                Return True

            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, "ClsIPERectangularHolePresenter - ResetChangeStatus()",, MessageBoxImage.Exclamation)
            End Try

        End Function

        ''' <summary>
        ''' True as soon as the width or the length presenter reports a change, with width checked
        ''' first. Otherwise, or after an error shown in a message box, the result stays False.
        ''' </summary>
        Public Function IsChangeFeature() As Boolean

            IsChangeFeature = False
            Try

                If WidthView.IsChangeFeature Then Return True
                If LengthView.IsChangeFeature Then Return True
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, "ClsIPERectangularHolePresenter - IsChangeFeature()",, MessageBoxImage.Exclamation)
            End Try

        End Function


    End Class
End Namespace
