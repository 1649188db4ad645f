' Holds the angle data of one DMS feature for the presenter layer. The constructor takes the
' feature and the feature-and-operation presenter from the parent feature presenter and keeps the
' feature's angle object. The change-tracking methods share their shape with the other presenters
' in this folder, but no change is ever detected for an angle. IsChangeFeature returns False, so
' UpdateMeasurementRoutine reports success and CompareWithMeasurementRoutine only resets the
' status. Constructor errors go out as messenger messages, while the other methods show a dialog
' directly.
Option Explicit On
Option Strict On
Imports System.Windows
Imports CommunityToolkit.Mvvm.Messaging
Imports Common.BasisKlassen.Messages
Imports Common.ProcessINSFile.ProcessINSFile
Imports IppDMSServiceLibraryNS.IppDmsNS
Imports Common.WpfCustomControlLib

Namespace ViewModel
Public Class ClsIPEAnglePresenter
    Inherits ClsIppBasePresenter
    Private FeatureAndOperationView As ViewModel_FeatureAndOperation
    Private _IPEAngle As IPE_Angle
    Public ReadOnly Property IPEAngle() As IPE_Angle
        Get
            Return _IPEAngle
        End Get
    End Property

    Private Const ConstClassName As String = "ClsIPEAnglePresenter"

    Public IppDMSFeature As IppDMSServiceLibraryNS.IppDMSwh.IppDmsFeature
    Public Sub New()

    End Sub


    Public Sub New(ByVal _IppDMSFeatureView As ClsIppDMSFeaturePresenter)
        Try

            IppDMSFeatureView = _IppDMSFeatureView
            FeatureAndOperationView = IppDMSFeatureView.FeatureAndOperationPresenter
            IppDMSFeature = IppDMSFeatureView.IppDMSFeature

            ' A feature without an angle ends construction here, so IPEAngle stays Nothing and
            ' bindings or callers must allow for that.
            If IppDMSFeature.IPEAngle Is Nothing Then Return

            _IPEAngle = IppDMSFeature.IPEAngle

        Catch ex As Exception
            Dim ProcedureName As String = String.Format("{0} - Sub New()", ConstClassName)
            Dim ErrMsg As String = String.Format("{0}{1}{2}{3} - {4}", ex.Message, Environment.NewLine, Environment.NewLine, IppDMSFeatureView.SystemID, IppDMSFeatureView.CSVFeature.ToString)
            Dim MsgBoxMsg As New SentMessagboxMessage(ErrMsg, ProcedureName, MessageBoxButton.OK, MessageBoxImage.Warning)
            ' The warning is sent as a SentMessagboxMessage through the weak-reference messenger
            ' instead of opening a dialog, so whichever recipient is registered for that message
            ' type decides how it is shown.
            WeakReferenceMessenger.Default.Send(Of SentMessagboxMessage)(MsgBoxMsg)
        End Try
    End Sub


    Private _AxisDist_A As String
    Public Property AxisDist_A() As String
        Get
            Return _AxisDist_A
        End Get
        Set
            _AxisDist_A = Value
        End Set
    End Property

    ''' <summary>
    ''' Succeeds without writing anything because IsChangeFeature always returns False; the feature
    ''' argument is not read.
    ''' </summary>
    Public Function UpdateMeasurementRoutine(ByVal _VWFeature As ClsVWFeature) As Boolean
        Dim Success As Boolean = False
        Try
            If Not IsChangeFeature() Then
                Success = True
            End If
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message & vbNewLine & vbNewLine & "UpdateMeasurementRoutine() - " & Me.IppDMSFeatureView.Name, "ClsIPEGeometricPresenter" & Me.IppDMSFeatureView.Name, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return Success
    End Function


    ''' <summary>
    ''' The only effective step is ResetChangeStatus, and Success is never set in the Try block, so
    ''' the caller receives False even when no exception occurs.
    ''' </summary>
    Public Function CompareWithMeasurementRoutine(ByVal VWFeature As ClsVWFeature) As Boolean
        Dim Success As Boolean = False

        Try

            Dim ToolTipPart1 As String = IppDMSFeatureView.Localize.ToolTip.ChangeManager_Dimension.PadRight(15) & " = "
            Dim ToolTipField1 As String = String.Empty
            Dim CalculatedValue1 As String = String.Empty
            Dim NewValue1 As String = String.Empty


            ResetChangeStatus()

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message & vbNewLine & vbNewLine & "ClsIPEHolePresenter - CompareWithMeasurementRoutine() - " & Me.IppDMSFeatureView.Name, "IppDistanceView - " & Me.IppDMSFeatureView.Name, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return Success
    End Function


    ''' <summary>
    ''' Returns True unless an exception is raised inside the Try block, in which case a warning is
    ''' shown and False is returned.
    ''' </summary>
    Public Function ResetChangeStatus() As Boolean
        Dim Success As Boolean = False
        Try


            Success = True
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, "ClsIPEHolePresenter - ResetChangeStatus()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return Success
    End Function

    ''' <summary>
    ''' Fixed at False, which is what lets UpdateMeasurementRoutine report success for every angle
    ''' feature.
    ''' </summary>
    Public Function IsChangeFeature() As Boolean
        Return False
    End Function
End Class
End Namespace
