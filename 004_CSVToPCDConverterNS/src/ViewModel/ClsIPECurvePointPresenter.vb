' Shows a curve point's second main axis, compares it with a measurement routine command, and
' writes it back to that command. The constructor takes the feature from the given feature
' presenter, wraps MainAxis2 in a vector presenter and builds the localized label strings once.
' CompareWithMeasurementRoutine clears the old flags through ResetChangeStatus, then sets per-axis
' change flags and reason texts on the MainAxis2 presenter. IsChangeFeature reads those flags, and
' UpdateMeasurementRoutine writes the axis into the command only when a flag is set, so a
' comparison has to run before an update can write anything. The cut point presenter derives from
' this class and reuses all of it unchanged.
Imports System.Windows
Imports CommunityToolkit.Mvvm.Messaging
Imports Common.BasisKlassen.Messages
Imports Common.Math.WAI
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.ProcessThePPCommands.SharedProperties
Imports Common.WpfCustomControlLib
Imports CSVToPCDConverter.ViewModel
Imports IppDMSServiceLibraryNS.IppDmsNS
Imports IppDMSServiceLibraryNS.IppDMSwh

Namespace ViewModel
    Partial Public Class ClsIPECurvePointPresenter
        Inherits ClsIppBasePresenter

#Region "Fields"
        ''' <summary>
        ''' instance of VM_Feature of CSVFeatureView (because it contains instances of other viewmodel)
        ''' </summary>
        Private FeatureAndOperationView As ViewModel_FeatureAndOperation

        ''' <summary>
        ''' Label prefixes in the form "label = ", built once in the constructor and placed in front
        ''' of the value in every reason text; they stay Nothing if the constructor returns early.
        ''' </summary>
        Private sReportVector As String
        Private sTheoVector As String
        Private sTargVector As String
        Private sSurfacVector As String
        ''' <summary>
        ''' Suffixes have no " = " and go after the formatted value, to mark a theoretical or a
        ''' target surface vector.
        ''' </summary>
        Private sTheoSuffix As String
        Private sTargSuffix As String

        ''' <summary>
        ''' Used only to name the method in the constructor's error message.
        ''' </summary>
        Private Const ConstClassName As String = "ClsIPECurvePointPresenter"

        Private _IPECurvePoint As IPE_CurvePoint

        Private _OrientationView As ClsIppVectorPresenter
        ''' <summary>
        ''' Stays Nothing when the curve point has no MainAxis2. Each method here checks for that
        ''' before use, either directly or through IsChangeFeature.
        ''' </summary>
        Private _MainAxis2View As ClsIppVectorPresenter

        ''' <summary>
        ''' Set from the feature presenter in the constructor, before the check for a curve point,
        ''' so it is filled even when IPECurvePoint stays Nothing.
        ''' </summary>
        Public IppDMSFeature As IppDmsFeature

#End Region

#Region "Constructor"
        ''' <summary>
        ''' IppDMSFeatureView is assigned before the Try block so the Catch block can use it to
        ''' build its message.
        ''' </summary>
        Public Sub New(ByVal _IppDMSFeatureView As ClsIppDMSFeaturePresenter)

            MyBase.New()

            'the proper value has to be set
            IppDMSFeatureView = _IppDMSFeatureView

            ' A failure here does not throw to the caller: it is reported as a message box
            ' request, and the object is still created with whatever fields were set before the
            ' failure.
            Try
                'to use shorter names in the source code
                FeatureAndOperationView = _IppDMSFeatureView.FeatureAndOperationPresenter

                'to use shorter names in the source code
                IppDMSFeature = _IppDMSFeatureView.IppDMSFeature

                'check the existence of the needed object
                If IppDMSFeature.IPECurvePoint Is Nothing Then Return

                'to use shorter names in the source code
                IPECurvePoint = IppDMSFeature.IPECurvePoint

                ' MainAxis2 is optional; without it no vector presenter is made and no comparison
                ' or write can take place.
                If IPECurvePoint.MainAxis2 IsNot Nothing Then
                    MainAxis2View = New ClsIppVectorPresenter(IPECurvePoint.MainAxis2, "MainAxis2", True)
                End If

                ' Each label is the localized tooltip text put through FORMAT_1, with " = " added
                ' so a value can follow it directly.
                sReportVector = $"{String.Format(FORMAT_1, FeatureAndOperationView.Localize.ToolTip.ChangeManager_ReportVector)} = "
                sTheoVector = $"{String.Format(FORMAT_1, FeatureAndOperationView.Localize.ToolTip.ChangeManager_TheoVector)} = "
                sTargVector = $"{String.Format(FORMAT_1, FeatureAndOperationView.Localize.ToolTip.ChangeManager_TargVector)} = "
                sSurfacVector = $"{String.Format(FORMAT_1, FeatureAndOperationView.Localize.ToolTip.ChangeManager_SurfaceVector)} = "
                sTheoSuffix = $"{String.Format(FORMAT_1, FeatureAndOperationView.Localize.ToolTip.ChangeManager_TheoSuffix)}"
                sTargSuffix = $"{String.Format(FORMAT_1, FeatureAndOperationView.Localize.ToolTip.ChangeManager_TargSuffix)}"

            Catch ex As Exception

                Dim Method As String = $"{ConstClassName} - Sub New()"

                ' The message joins the exception text, a blank line, the system ID and the CSV
                ' feature, so the feature that failed can be identified.
                Dim ErrorMessage As String = $"{ex.Message}{Environment.NewLine}{Environment.NewLine}{IppDMSFeatureView.SystemID} - {IppDMSFeatureView.CSVFeature.ToString}"

                Dim sMessagboxMessage As New SentMessagboxMessage(ErrorMessage, Method, MessageBoxButton.OK, MessageBoxImage.Warning)
                ' Goes to every recipient registered for SentMessagboxMessage; the messenger holds
                ' recipients only weakly.
                WeakReferenceMessenger.Default.Send(Of SentMessagboxMessage)(sMessagboxMessage)

            End Try

        End Sub

#End Region

#Region "Properties"

        Public Property IPECurvePoint As IPE_CurvePoint
            Get
                Return _IPECurvePoint
            End Get
            Set(value As IPE_CurvePoint)
                _IPECurvePoint = value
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

        Public Property MainAxis2View As ClsIppVectorPresenter
            Get
                Return _MainAxis2View
            End Get
            Set(value As ClsIppVectorPresenter)
                _MainAxis2View = value
            End Set
        End Property

#End Region

#Region "Public Methods"

        ''' <summary>
        ''' Returns True when there is nothing to write or after both writes succeed; it returns
        ''' False only when an exception occurs.
        ''' </summary>
        Public Function UpdateMeasurementRoutine(_VWFeature As ClsVWFeature) As Boolean

            Dim bReturn = False

            Try

                ' With nothing flagged the routine is left untouched and True is returned. The
                ' write path below sets the result True once the writes are done.
                If IsChangeFeature() = False Then
                    bReturn = True
                    Return bReturn
                End If

                ' This is reached only when IsChangeFeature returned True, which already ensures
                ' MainAxis2View is not Nothing.
                If MainAxis2View.IsChangeFeature = True Then

                    Dim DccPointDataIPE As PCDLRN.PointData
                    ' The vector is built from the values in the presenter, so any edits to x, y,
                    ' z are what get written, not the stored MainAxis2.
                    Dim Vektor3 = DirectCast(New Vektor3(MainAxis2View.x, MainAxis2View.y, MainAxis2View.z), Vektor3)

                    DccPointDataIPE = Vektor3.ToPCDPointData()

                    ' One point data built from MainAxis2's x, y, z goes into the original vector,
                    ' and then into the nominal vector.
                    _VWFeature.PCDFeatCmd.PutData(DccPointDataIPE, PCDLRN.FDATA_TYPES.FDATA_VECTOR, PCDLRN.FDATA_DATASET.FD_ORIGINAL, PCDLRN.FDATA_COORDSYS.FD_CURRENT_SYSTEM)
                    'to correct the Translation behaviour of PC-DMIS
                    _VWFeature.PCDFeatCmd.PutData(DccPointDataIPE, PCDLRN.FDATA_TYPES.FDATA_VECTOR, PCDLRN.FDATA_DATASET.FD_NOMINAL, PCDLRN.FDATA_COORDSYS.FD_CURRENT_SYSTEM)

                    bReturn = True

                End If

            Catch ex As Exception
                ' The error is shown in a blocking message box, and the result stays False.
                CustomMessageBox.Show(ex.Message & vbCrLf & vbCrLf & "UpdateMeasurementRoutine() - " & IppDMSFeatureView.Name, "IppPointView - " & IppDMSFeatureView.Name, MessageBoxButton.OK, MessageBoxImage.Warning)

            End Try

            Return bReturn

        End Function

        ''' <summary>
        ''' The return value stays False on every path; the result of the comparison is carried only
        ''' by the flags and reason texts on MainAxis2View.
        ''' </summary>
        Public Function CompareWithMeasurementRoutine(VWFeature As ClsVWFeature) As Boolean

            Dim bReturn = False

            Try
                ' The reset runs first so the flags show only this comparison and not an earlier
                ' one.
                ResetChangeStatus()

                Dim sPosition As String = ""

                sPosition = $"{String.Format(FORMAT_VECTOR, DirectCast(VWFeature.SurfaceReportVector, Vektor3).I)}"

                ' Comparisons run only for DCC or laser commands with a MainAxis2. For any other
                ' command, or none, all flags stay cleared by the reset above.
                If VWFeature.PCDCmd IsNot Nothing AndAlso MainAxis2View IsNot Nothing Then

                    ' Only DCC features and features that VerifyIf identifies as laser features
                    ' are compared.
                    If DirectCast(VWFeature.PCDCmd, PCDLRN.ICommand).IsDCCFeature OrElse (VerifyIf.IsLaserFeature(DirectCast(VWFeature.PCDCmd, PCDLRN.ICommand)) = True) Then

                        If Math.Round(Math.Abs(DirectCast(VWFeature.SurfaceReportVector, Vektor3).I - MainAxis2View.x), 6) >= TRESH_VECTOR Then
                            MainAxis2View.IsChangeOnXReason = sReportVector & $"{String.Format(FORMAT_VECTOR, DirectCast(VWFeature.SurfaceReportVector, Vektor3).I)}"
                            MainAxis2View.IsChangeOnX = True
                        End If
                        If Math.Round(Math.Abs(DirectCast(VWFeature.SurfaceReportVector, Vektor3).J - MainAxis2View.y), 6) >= TRESH_VECTOR Then
                            MainAxis2View.IsChangeOnYReason = sReportVector & $"{String.Format(FORMAT_VECTOR, DirectCast(VWFeature.SurfaceReportVector, Vektor3).J)}"
                            MainAxis2View.IsChangeOnY = True
                        End If
                        If Math.Round(Math.Abs(DirectCast(VWFeature.SurfaceReportVector, Vektor3).K - MainAxis2View.z), 6) >= TRESH_VECTOR Then
                            MainAxis2View.IsChangeOnZReason = sReportVector & $"{String.Format(FORMAT_VECTOR, DirectCast(VWFeature.SurfaceReportVector, Vektor3).K)}"
                            MainAxis2View.IsChangeOnZ = True
                        End If

                        ' The theoretical checks come after the report checks and use the same
                        ' flags. A later difference overwrites the reason text, so the text names
                        ' the last source that differed, with target above theoretical above
                        ' report; the flag itself stays True.
                        If Math.Round(Math.Abs(DirectCast(VWFeature.SurfaceVectorTheo, Vektor3).I - MainAxis2View.x), 6) >= TRESH_VECTOR Then
                            MainAxis2View.IsChangeOnXReason = sSurfacVector & $"{String.Format(FORMAT_VECTOR, DirectCast(VWFeature.SurfaceVectorTheo, Vektor3).I)} {sTheoSuffix}"
                            MainAxis2View.IsChangeOnX = True
                        End If
                        If Math.Round(Math.Abs(DirectCast(VWFeature.SurfaceVectorTheo, Vektor3).J - MainAxis2View.y), 6) >= TRESH_VECTOR Then
                            MainAxis2View.IsChangeOnYReason = sSurfacVector & $"{String.Format(FORMAT_VECTOR, DirectCast(VWFeature.SurfaceVectorTheo, Vektor3).J)} {sTheoSuffix}"
                            MainAxis2View.IsChangeOnY = True
                        End If
                        If Math.Round(Math.Abs(DirectCast(VWFeature.SurfaceVectorTheo, Vektor3).K - MainAxis2View.z), 6) >= TRESH_VECTOR Then
                            MainAxis2View.IsChangeOnZReason = sSurfacVector & $"{String.Format(FORMAT_VECTOR, DirectCast(VWFeature.SurfaceVectorTheo, Vektor3).K)} {sTheoSuffix}"
                            MainAxis2View.IsChangeOnZ = True
                        End If

                        ' The target vector is checked last, so its reason text wins whenever it
                        ' differs.
                        If Math.Round(Math.Abs(DirectCast(VWFeature.SurfaceVectorTarg, Vektor3).I - MainAxis2View.x), 6) >= TRESH_VECTOR Then
                            MainAxis2View.IsChangeOnXReason = sSurfacVector & $"{String.Format(FORMAT_VECTOR, DirectCast(VWFeature.SurfaceVectorTarg, Vektor3).I)} {sTargSuffix}"
                            MainAxis2View.IsChangeOnX = True
                        End If
                        If Math.Round(Math.Abs(DirectCast(VWFeature.SurfaceVectorTarg, Vektor3).J - MainAxis2View.y), 6) >= TRESH_VECTOR Then
                            MainAxis2View.IsChangeOnYReason = sSurfacVector & $"{String.Format(FORMAT_VECTOR, DirectCast(VWFeature.SurfaceVectorTarg, Vektor3).J)} {sTargSuffix}"
                            MainAxis2View.IsChangeOnY = True
                        End If
                        If Math.Round(Math.Abs(DirectCast(VWFeature.SurfaceVectorTarg, Vektor3).K - MainAxis2View.z), 6) >= TRESH_VECTOR Then
                            MainAxis2View.IsChangeOnZReason = sSurfacVector & $"{String.Format(FORMAT_VECTOR, DirectCast(VWFeature.SurfaceVectorTarg, Vektor3).K)} {sTargSuffix}"
                            MainAxis2View.IsChangeOnZ = True
                        End If

                    End If
                End If

            Catch ex As Exception
                CustomMessageBox.Show(ex.Message & vbCrLf & vbCrLf & "ClsIPECurvePointPresenter - CompareWithMeasurementRoutine() - " & IppDMSFeatureView.Name, "IppPointView - " & IppDMSFeatureView.Name, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return bReturn

        End Function

        ''' <summary>
        ''' Returns True when there is no axis presenter or after its flags are cleared, and False
        ''' only on an exception.
        ''' </summary>
        Public Function ResetChangeStatus() As Boolean

            Dim bReturn As Boolean = False

            Try

                If MainAxis2View IsNot Nothing Then MainAxis2View.ResetChangeStatus()

                bReturn = True

            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, "ClsIPECurvePointPresenter - ResetChangeStatus()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            Return bReturn

        End Function

        ''' <summary>
        ''' False when there is no axis presenter; otherwise it passes on that presenter's own
        ''' change state.
        ''' </summary>
        Public Function IsChangeFeature() As Boolean

            Dim bReturn = False

            Try

                If MainAxis2View IsNot Nothing AndAlso MainAxis2View.IsChangeFeature Then
                    bReturn = True
                End If

            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, "ClsIPECurvePointPresenter - IsChangeFeature()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            Return bReturn

        End Function

#End Region

    End Class

    ''' <summary>
    ''' Adds no behaviour of its own: a cut point is handled exactly like a curve point, through its
    ''' MainAxis2.
    ''' </summary>
    Public Class ClsIPECutPointPresenter
        Inherits ClsIPECurvePointPresenter

#Region "Fields"

        ''' <summary>
        ''' This constant is private, so the base constructor's error messages still show the base
        ''' class name.
        ''' </summary>
        Private Const ConstClassName As String = "ClsIPECutPointPresenter"

#End Region

#Region "Constructor"

        ''' <summary>
        ''' The base constructor does all the set-up; the assignment after it stores the same
        ''' presenter again.
        ''' </summary>
        Public Sub New(ByVal _IppDMSFeatureView As ClsIppDMSFeaturePresenter)

            'the proper value has to be set
            MyBase.New(_IppDMSFeatureView)

            'the proper value has to be set
            IppDMSFeatureView = _IppDMSFeatureView

        End Sub

#End Region

    End Class

End Namespace
