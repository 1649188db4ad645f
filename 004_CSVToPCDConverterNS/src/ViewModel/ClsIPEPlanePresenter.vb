' Wraps the main axis of an IPE plane from the DMS data in a vector presenter and reconciles it
' with the measurement-routine feature it belongs to. After the constructor builds the presenter
' and a padded report-vector label, CompareWithMeasurementRoutine resets the axis state and flags
' the axis when the routine's report vector differs from it. UpdateMeasurementRoutine then writes
' the axis into the routine's feature command, but only if that flag is set. The compare step must
' come first, and a plane without a main axis is never reported as changed.
Imports AvalonDock.Properties
Imports Controller
Imports Common.BasisKlassen.Messages
Imports Common.Localization
Imports Common.Localization.CSVConverterView.ViewModel
Imports suCAD3DWAIApi = Common.CADAccessLibrary.suCAD3DWAIApi
Imports Common.Math
Imports System.ComponentModel
Imports System.Runtime.ExceptionServices
Imports System.Windows
Imports Common.WpfCustomControlLib
Imports ClassTreeView
Imports Common.WriteToPCD

Imports System.Xml.Serialization.XmlSerializer
Imports CommunityToolkit
Imports CommunityToolkit.Mvvm.Messaging
Imports Common.ProcessINSFile
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.SerializableCommentClasses
Imports Common.BMWExportIpp.ExportToBMWIpp
Imports Common.MeasuredFeatures.View
Imports System.Collections.Concurrent
Imports IppDMSServiceLibraryNS
Imports IppDMSServiceLibraryNS.IppDmsNS
Imports IppDMSServiceLibraryNS.IppDMSwh
Imports PCDLRN
Imports System.Net.Sockets
Imports CSVToPCDConverter_NS.ViewModel

Imports System.Runtime.CompilerServices

Namespace ViewModel

    Public Class ClsIPEPlanePresenter
        Inherits ClsIppBasePresenter

        ''' <summary>
        ''' Gives access to the localized labels, and to the ID and CSV feature quoted when the
        ''' constructor fails.
        ''' </summary>
        Private ReadOnly FeatureAndOperationView As ViewModel_FeatureAndOperation
        ''' <summary>
        ''' Padded report-vector label: 15 characters of localized text followed by " = ". It stays
        ''' Nothing if the constructor returns early or fails before this point.
        ''' </summary>
        Private sReportVector As String

        Const ConstClassName = "ClsIPEPlanePresenter"

        Private _IPEPlane As IppDmsNS.IPE_Plane
        Private _MainAxisView As ClsIppVectorPresenter

        Public IppDMSFeature As IppDmsFeature

        ''' <summary>
        ''' Builds a presenter with no plane and no axis presenter, which every method below treats
        ''' as unchanged.
        ''' </summary>
        Sub New()


        End Sub
        Sub New(_IppDMSFeatureView As ClsIppDMSFeaturePresenter)


            ' Set ahead of the Try so the feature presenter is kept even when a later step fails.
            IppDMSFeatureView = _IppDMSFeatureView
            Try

                FeatureAndOperationView = _IppDMSFeatureView.FeatureAndOperationPresenter
                IppDMSFeature = _IppDMSFeatureView.IppDMSFeature

                ' When the DMS feature carries no plane, construction stops here, leaving
                ' MainAxisView Nothing.
                If IppDMSFeature.IPEPlane Is Nothing Then Exit Sub

                IPEPlane = IppDMSFeature.IPEPlane
                ' MainAxisView is only created when the plane actually has a main axis.
                If IPEPlane.MainAxis IsNot Nothing Then
                    MainAxisView = New ClsIppVectorPresenter(IPEPlane.MainAxis, "MainAxis", True)
                End If

                sReportVector = $"{FeatureAndOperationView.Localize.ToolTip.ChangeManager_ReportVector.PadRight(15)} = "


            Catch ex As Exception

                ' The caption and text are wrapped in a SentMessagboxMessage and sent on the
                ' weak-reference messenger rather than shown here. The text holds the exception
                ' message, an empty line, and then the feature ID and CSV feature.
                Dim sCaption As String = String.Format("{0} - Sub New()", ConstClassName)
                Dim sMsg As String = String.Format("{0}{1}{2}{3} - {4}", ex.Message, Environment.NewLine, Environment.NewLine, FeatureAndOperationView.ID, FeatureAndOperationView.CSVFeature.ToString)
                Dim msg = New SentMessagboxMessage(sMsg, sCaption, MessageBoxButton.OK, MessageBoxImage.Exclamation)
                CommunityToolkit.Mvvm.Messaging.WeakReferenceMessenger.Default.Send(msg)

            End Try



        End Sub

        Property IPEPlane As IppDmsNS.IPE_Plane
            Get
                Return _IPEPlane
            End Get
            Set(value As IppDmsNS.IPE_Plane)
                _IPEPlane = value
            End Set
        End Property


        Property MainAxisView As ClsIppVectorPresenter
            Get
                Return _MainAxisView
            End Get
            Set(value As ClsIppVectorPresenter)
                _MainAxisView = value
            End Set
        End Property

        ''' <summary>
        ''' Copies a changed main axis into the routine's PCD feature command. The result is True
        ''' when nothing needed writing or all writes succeeded; it stays False when an error was
        ''' shown.
        ''' </summary>
        Public Function UpdateMeasurementRoutine(_VWFeature As ClsVWFeature) As Boolean

            UpdateMeasurementRoutine = False

            Try
                ' A missing axis presenter makes IsChangeFeature False, so this early return keeps
                ' MainAxisView from being dereferenced while Nothing.
                If Not IsChangeFeature() Then
                    Return True
                End If


                If MainAxisView.IsChangeFeature Then
                    ' The axis is stored as both IJK and vector, and each of these in the
                    ' programmed-values and the result dataset, in work coordinates. After the
                    ' four calls none of them still holds the former axis.
                    Dim Punkt As PointData = MainAxisView.ToPointData
                    _VWFeature.PCDFeatCmd.PutData(Punkt, FDATA_TYPES.FD_IJK, FDATA_DATASET.SP_PROG_VALS_RESMODE, FDATA_COORDSYS.CS_WORK, , ENUM_PLANE_TYPE.PT_NONE)
                    _VWFeature.PCDFeatCmd.PutData(Punkt, FDATA_TYPES.FD_IJK, FDATA_DATASET.FD_DATASET_RESULT, FDATA_COORDSYS.CS_WORK, , ENUM_PLANE_TYPE.PT_NONE)

                    _VWFeature.PCDFeatCmd.PutData(Punkt, FDATA_TYPES.FD_VECTOR, FDATA_DATASET.SP_PROG_VALS_RESMODE, FDATA_COORDSYS.CS_WORK, , ENUM_PLANE_TYPE.PT_NONE)
                    _VWFeature.PCDFeatCmd.PutData(Punkt, FDATA_TYPES.FD_VECTOR, FDATA_DATASET.FD_DATASET_RESULT, FDATA_COORDSYS.CS_WORK, , ENUM_PLANE_TYPE.PT_NONE)

                End If

                UpdateMeasurementRoutine = True

            Catch ex As Exception

                CustomMessageBox.Show($"{ex.Message}{vbCrLf}{vbCrLf}UpdateMeasurementRoutine() - {IppDMSFeatureView.Name}",
                                        $"ClsIPEHolePresenter{IppDMSFeatureView.Name}",,
                                         MessageBoxImage.Exclamation)

            End Try


        End Function

        ''' <summary>
        ''' Sets the axis change flag that UpdateMeasurementRoutine later reads, so this must run
        ''' before it.
        ''' </summary>
        Public Function CompareWithMeasurementRoutine(VWFeature As ClsVWFeature) As Boolean

            CompareWithMeasurementRoutine = False

            Try

                ' Because the flag is cleared up front, a routine feature without a command, or
                ' one that is neither DCC nor laser, leaves the plane unflagged.
                Me.ResetChangeStatus()

                Dim Holeview As Localize_ToolTip = Me.IppDMSFeatureView.Localize.ToolTip


                If VWFeature.PCDCmd IsNot Nothing AndAlso Me.MainAxisView IsNot Nothing Then
                    If VWFeature.PCDCmd.IsDCCFeature OrElse ProcessINSFile.VerifyIf.IsLaserFeature(VWFeature.PCDCmd) Then

                        Dim ptImportedMainAxis As New WAI.Point(VWFeature.THEO.I, VWFeature.THEO.J, VWFeature.THEO.K)
                        Dim ptVector As WAI.Point = CType(VWFeature.ReportVector, WAI.Vektor3).ToPoint
                        Dim ptMainAxis As WAI.Point = Me.MainAxisView.ToPoint

                        ' The base-class CompareTwoPoints receives the routine's report vector,
                        ' the DMS main axis, the axis presenter and the padded label.
                        Me.CompareTwoPoints(ptVector, ptMainAxis, MainAxisView, sReportVector, True)

                    End If
                End If

            Catch ex As Exception
                CustomMessageBox.Show($"{ex.Message}{vbCrLf}{vbCrLf}CompareWithMeasurementRoutine() - {IppDMSFeatureView.Name}",
                                     $"ClsIPEHolePresenter{IppDMSFeatureView.Name}",,
                                         MessageBoxImage.Exclamation)
            End Try

        End Function

        ''' <summary>
        ''' Resets the axis presenter if there is one. True is returned even when MainAxisView is
        ''' Nothing; False only follows a shown error.
        ''' </summary>
        Public Function ResetChangeStatus() As Boolean

            ResetChangeStatus = False

            Try

                If MainAxisView IsNot Nothing Then
                    MainAxisView.ResetChangeStatus()
                End If

                Return True

            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, "ClsIPEHolePresenter - ResetChangeStatus()",, MessageBoxImage.Exclamation)
            End Try

        End Function
        ''' <summary>
        ''' Reports a change only when MainAxisView exists and itself reports one. A missing
        ''' presenter or an error (shown in a message box) gives False.
        ''' </summary>
        Public Function IsChangeFeature() As Boolean

            IsChangeFeature = False
            Try
                If MainAxisView IsNot Nothing Then
                    If MainAxisView.IsChangeFeature Then Return True
                End If

            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, "ClsIPEHolePresenter - IsChangeFeature()",, MessageBoxImage.Exclamation)
            End Try

        End Function

    End Class
End Namespace
