' Presents the main axis of an IPE line feature taken from the DMS data and keeps it in step with
' the matching measurement-routine feature. The constructor wraps the line's MainAxis in a vector
' presenter and builds a padded report-vector label. CompareWithMeasurementRoutine clears old
' flags and then compares the routine's report vector against that axis. UpdateMeasurementRoutine
' writes the axis back into the routine's feature command only when the axis presenter is flagged
' as changed. Compare must therefore run before Update, and every method treats a missing axis
' presenter as no change.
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

    Public Class ClsIPELinePresenter
        Inherits ClsIppBasePresenter

        ''' <summary>
        ''' Supplies the localized tooltip labels, and the ID and CSV feature named in the error
        ''' text when construction fails.
        ''' </summary>
        Private ReadOnly FeatureAndOperationView As ViewModel_FeatureAndOperation
        ''' <summary>
        ''' The localized report-vector label is padded to 15 characters and followed by " = ", so a
        ''' 6-character label gets 9 trailing spaces. Because the field is ReadOnly, only the
        ''' constructor sets it, and it stays Nothing when the constructor exits early.
        ''' </summary>
        Private ReadOnly sReportVector As String

        Const ConstClassName = "ClsIPELinePresenter"

        Private _IPELine As IppDmsNS.IPE_Line
        Private _MainAxisView As ClsIppVectorPresenter

        Public IppDMSFeature As IppDmsFeature

        ''' <summary>
        ''' Leaves every field unset, so IsChangeFeature reports no change and ResetChangeStatus has
        ''' nothing to clear.
        ''' </summary>
        Sub New()


        End Sub

        Sub New(_IppDMSFeatureView As ClsIppDMSFeaturePresenter)


            ' Assigned before the Try, so it is already set even if a later step throws.
            IppDMSFeatureView = _IppDMSFeatureView
            Try

                FeatureAndOperationView = _IppDMSFeatureView.FeatureAndOperationPresenter
                IppDMSFeature = _IppDMSFeatureView.IppDMSFeature

                ' Without an IPE line nothing more is built: MainAxisView stays Nothing and the
                ' other methods treat the feature as unchanged.
                If IppDMSFeature.IPELine Is Nothing Then Exit Sub

                IPELine = IppDMSFeature.IPELine
                ' A line without a main axis also leaves MainAxisView Nothing.
                If IPELine.MainAxis IsNot Nothing Then
                    MainAxisView = New ClsIppVectorPresenter(IPELine.MainAxis, "MainAxis", True)
                End If

                sReportVector = $"{FeatureAndOperationView.Localize.ToolTip.ChangeManager_ReportVector.PadRight(15)} = "


            Catch ex As Exception

                ' The error is not shown here. It is sent as a SentMessagboxMessage through the
                ' weak-reference messenger, and whichever recipient is registered for that message
                ' displays it. The text is the exception message, a blank line, then the feature
                ' ID and the CSV feature.
                Dim sCaption As String = String.Format("{0} - Sub New()", ConstClassName)
                Dim sMsg As String = String.Format("{0}{1}{2}{3} - {4}", ex.Message, Environment.NewLine, Environment.NewLine, FeatureAndOperationView.ID, FeatureAndOperationView.CSVFeature.ToString)
                Dim msg = New SentMessagboxMessage(sMsg, sCaption, MessageBoxButton.OK, MessageBoxImage.Exclamation)
                CommunityToolkit.Mvvm.Messaging.WeakReferenceMessenger.Default.Send(msg)

            End Try



        End Sub

        Property IPELine As IppDmsNS.IPE_Line
            Get
                Return _IPELine
            End Get
            Set(value As IppDmsNS.IPE_Line)
                _IPELine = value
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
        ''' Writes the edited main axis into the PCD feature command of the given routine feature.
        ''' It returns True when there is nothing to write or the writes succeed, and False after an
        ''' error has been shown.
        ''' </summary>
        Public Function UpdateMeasurementRoutine(_VWFeature As ClsVWFeature) As Boolean

            UpdateMeasurementRoutine = False

            Try
                ' IsChangeFeature is False when MainAxisView is Nothing, so the dereference below
                ' is only reached with an axis presenter present.
                If Not IsChangeFeature() Then
                    Return True
                End If


                If MainAxisView.IsChangeFeature Then
                    ' One point-data object is written four times: into the IJK and the vector
                    ' fields, each in both the programmed-values and the result datasets, all in
                    ' work coordinates. This way no stored copy keeps the old axis.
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
        ''' Recomputes the axis change flag from the routine feature. UpdateMeasurementRoutine reads
        ''' that flag, so call this first.
        ''' </summary>
        Public Function CompareWithMeasurementRoutine(VWFeature As ClsVWFeature) As Boolean
            CompareWithMeasurementRoutine = False

            Try

                ' Clearing first means a feature skipped below (no command, no axis, or neither
                ' DCC nor laser) ends with no change flagged.
                Me.ResetChangeStatus()

                Dim Holeview As Localize_ToolTip = Me.IppDMSFeatureView.Localize.ToolTip


                If VWFeature.PCDCmd IsNot Nothing AndAlso MainAxisView IsNot Nothing Then
                    If VWFeature.PCDCmd.IsDCCFeature OrElse ProcessINSFile.VerifyIf.IsLaserFeature(VWFeature.PCDCmd) Then

                        Dim ptImportedMainAxis As New WAI.Point(VWFeature.THEO.I, VWFeature.THEO.J, VWFeature.THEO.K)
                        Dim ptVector As WAI.Point = CType(VWFeature.ReportVector, WAI.Vektor3).ToPoint
                        Dim ptMainAxis As WAI.Point = Me.MainAxisView.ToPoint

                        ' Hands the routine's report vector, the presenter's main axis, the axis
                        ' presenter itself and the padded label to the base-class
                        ' CompareTwoPoints.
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
        ''' Clears the axis presenter's change state. Returns True also when there is no axis
        ''' presenter, and False only after a shown error.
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
        ''' True only when an axis presenter exists and reports a change. In every other case it is
        ''' False, including after an error shown in a message box.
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
