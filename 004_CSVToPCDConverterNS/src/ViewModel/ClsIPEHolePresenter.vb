' Presents the hole part (IPE_Hole) of a feature. The constructor wraps its main axis and second
' main axis in vector presenters and prepares two localized reason prefixes.
' CompareWithMeasurementRoutine clears the flags, then checks the program's report vector and
' theoretical IJK against the main axis, leaving any difference as a flag and reason on
' MainAxisView. IsChangeFeature reads the flags of both axis presenters, and
' UpdateMeasurementRoutine writes the main axis back only when one is set. The second main axis
' takes part only in reset and change detection.
Imports System.Windows
Imports Common.Localization.CSVConverterView.ViewModel
Imports Common.Math.WAI
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.WpfCustomControlLib
Imports CommunityToolkit.Mvvm.Messaging
Imports IppDMSServiceLibraryNS.IppDmsNS
Imports IppDMSServiceLibraryNS.IppDMSwh

Namespace ViewModel

    Public Class ClsIPEHolePresenter
        Inherits ClsIppBasePresenter

        ''' <summary>
        ''' Source of the localized tooltip labels used to build the reason prefixes.
        ''' </summary>
        Private FeatureAndOperationView As ViewModel_FeatureAndOperation

        ''' <summary>
        ''' Reason prefixes built once in the constructor: sReportVector for the report-vector check
        ''' and sSurfaceVector for the theoretical-vector check. Both stay Nothing when the
        ''' constructor leaves early.
        ''' </summary>
        Private sReportVector As String
        Private sSurfaceVector As String

        Private Const ConstClassName As String = "ClsIPEHolePresenter"


#Region "Properties"
        Private _IPEHole As IPE_Hole

        Private _MainAxisView As ClsIppVectorPresenter
        Private _MainAxis2View As ClsIppVectorPresenter

#End Region

        Public IppDMSFeature As IppDMSServiceLibraryNS.IppDMSwh.IppDmsFeature

        Public Sub New()

        End Sub

        ''' <summary>
        ''' Stores the parent presenter before the Try, so the Catch can read its SystemID and
        ''' CSVFeature for the message. Without hole data it leaves with no axis presenters built
        ''' and the prefixes unset.
        ''' </summary>
        Public Sub New(_IppDMSFeatureView As ClsIppDMSFeaturePresenter)
            IppDMSFeatureView = _IppDMSFeatureView
            Try
                FeatureAndOperationView = _IppDMSFeatureView.FeatureAndOperationPresenter
                IppDMSFeature = _IppDMSFeatureView.IppDMSFeature


                If IppDMSFeature.IPEHole Is Nothing Then Exit Sub
                IPEHole = IppDMSFeature.IPEHole

                If IPEHole.MainAxis IsNot Nothing Then
                    MainAxisView = New ClsIppVectorPresenter(IPEHole.MainAxis, "MainAxis", True)
                End If

                If IPEHole.MainAxis2 IsNot Nothing Then
                    MainAxis2View = New ClsIppVectorPresenter(IPEHole.MainAxis2, "MainAxis2", True)
                End If

                Dim sChars As String = FeatureAndOperationView.Localize.ToolTip.ChangeManager_ReportVector.PadRight(15) + " = "
                sReportVector = sChars
                Dim sChars2 As String = FeatureAndOperationView.Localize.ToolTip.ChangeManager_TheoVector.PadRight(15) + " = "
                sSurfaceVector = sChars2

            Catch ex As Exception
                Dim sProcedureName As String = String.Format("{0} - Sub New()", ConstClassName)
                Dim sMessage As String = String.Format("{0}{1}{2}{3} - {4}", ex.Message, Environment.NewLine, Environment.NewLine, IppDMSFeatureView.SystemID, IppDMSFeatureView.CSVFeature.ToString)
                Dim msg As New Common.BasisKlassen.Messages.SentMessagboxMessage(sMessage, sProcedureName, MessageBoxButton.OK, MessageBoxImage.Exclamation)
                ' Errors go through the default weak-reference messenger instead of a message box,
                ' so showing them is left to whichever recipient is registered.
                CommunityToolkit.Mvvm.Messaging.WeakReferenceMessenger.Default.Send(msg)
            End Try
        End Sub

        Public Property IPEHole As IPE_Hole
            Get
                Return _IPEHole
            End Get
            Set(value As IPE_Hole)
                _IPEHole = value
            End Set
        End Property


        Public Property MainAxisView As ClsIppVectorPresenter
            Get
                Return _MainAxisView
            End Get
            Set(value As ClsIppVectorPresenter)
                _MainAxisView = value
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

        ''' <summary>
        ''' Writes the main axis into both the actual and the nominal set, as MAIN_AXIS data and as
        ''' XYZ/IJK labels. The result is False only when a write fails.
        ''' </summary>
        Public Function UpdateMeasurementRoutine(_VWFeature As ClsVWFeature) As Boolean
            UpdateMeasurementRoutine = False
            Try
                ' Nothing is written when no axis is flagged, and that still counts as success.
                If Not IsChangeFeature() Then Return True

                If MainAxisView.IsChangeFeature Then
                    Dim _outPointData As PCDLRN.PointData = MainAxisView.ToPointData
                    _VWFeature.PCDFeatCmd.PutData(_outPointData, EnFeatCmd_DataTyp.MAIN_AXIS, EnFeatCmd_DataSet.ACTL, EnFeatCmd_CoordSys.AUTO, "", EnFeatCmd_PlaneType.CONSTR_PLANE)
                    _VWFeature.PCDFeatCmd.PutData(_outPointData, EnFeatCmd_DataTyp.MAIN_AXIS, EnFeatCmd_DataSet.NOM, EnFeatCmd_CoordSys.AUTO, "", EnFeatCmd_PlaneType.CONSTR_PLANE)
                    _VWFeature.PCDFeatCmd.PutData(_outPointData, EnFeatCmd_DataTyp.XYZIJKLabels, EnFeatCmd_DataSet.ACTL, EnFeatCmd_CoordSys.AUTO, "", EnFeatCmd_PlaneType.CONSTR_PLANE)
                    _VWFeature.PCDFeatCmd.PutData(_outPointData, EnFeatCmd_DataTyp.XYZIJKLabels, EnFeatCmd_DataSet.NOM, EnFeatCmd_CoordSys.AUTO, "", EnFeatCmd_PlaneType.CONSTR_PLANE)
                End If
                UpdateMeasurementRoutine = True
            Catch ex As Exception
                CustomMessageBox.Show(String.Concat(ex.Message, vbCrLf, vbCrLf, "UpdateMeasurementRoutine() - ", Me.IppDMSFeatureView.Name), String.Concat(ConstClassName, Me.IppDMSFeatureView.Name), MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try
        End Function

        ''' <summary>
        ''' Both comparisons target MainAxisView, so their flags and reasons collect there. The
        ''' return value stays False; the result lives in those flags.
        ''' </summary>
        Public Function CompareWithMeasurementRoutine(VWFeature As ClsVWFeature) As Boolean
            CompareWithMeasurementRoutine = False
            Try
                ResetChangeStatus()

                Dim tooltip = IppDMSFeatureView.Localize.ToolTip

                ' Needs both a program command and a main axis; otherwise nothing is compared and
                ' the flags stay as the reset left them.
                If VWFeature.PCDCmd IsNot Nothing AndAlso MainAxisView IsNot Nothing Then

                    If VWFeature.PCDCmd.IsDCCFeature OrElse VerifyIf.IsLaserFeature(VWFeature.PCDCmd) Then

                        ' The theoretical IJK direction is put into a Point so it can go through
                        ' the same comparison as the report vector.
                        Dim v3OriginTheo As New Common.Math.WAI.Point(VWFeature.THEO.I, VWFeature.THEO.J, VWFeature.THEO.K)

                        Dim v3ReportVector As Common.Math.WAI.Point = VWFeature.ReportVector.ToPoint
                        Dim v3MainAxisView As Common.Math.WAI.Point = MainAxisView.ToPoint

                        ' The trailing True marks both calls as vector comparisons, each with the
                        ' prefix prepared in the constructor.
                        CompareTwoPoints(v3ReportVector, v3MainAxisView, MainAxisView, sReportVector, True)
                        CompareTwoPoints(v3OriginTheo, v3MainAxisView, MainAxisView, sSurfaceVector, True)

                    End If
                End If

            Catch ex As Exception
                CustomMessageBox.Show(String.Concat(ex.Message, vbCrLf, vbCrLf, "CompareWithMeasurementRoutine() - ", Me.IppDMSFeatureView.Name), String.Concat(ConstClassName, Me.IppDMSFeatureView.Name), MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try
        End Function

        ''' <summary>
        ''' Clears whichever axis presenters exist; returns True unless a reset throws.
        ''' </summary>
        Public Function ResetChangeStatus() As Boolean
            ResetChangeStatus = False
            Try
                If MainAxisView IsNot Nothing Then MainAxisView.ResetChangeStatus()
                If MainAxis2View IsNot Nothing Then MainAxis2View.ResetChangeStatus()

                Return True
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, "ClsIPEHolePresenter - ResetChangeStatus()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try
        End Function

        ''' <summary>
        ''' Returns True when either existing axis presenter reports a change; returns False
        ''' otherwise, or on an exception.
        ''' </summary>
        Public Function IsChangeFeature() As Boolean
            IsChangeFeature = False
            Try
                If MainAxisView IsNot Nothing AndAlso MainAxisView.IsChangeFeature() Then Return True
                If MainAxis2View IsNot Nothing AndAlso MainAxis2View.IsChangeFeature() Then Return True
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, "ClsIPEHolePresenter - IsChangeFeature()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try
        End Function
    End Class
End Namespace
