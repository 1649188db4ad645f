' Holds a distance feature's IPE_Distance and shows its AxisDist_A value as text, with the same
' compare, update, reset and change-check methods as the other presenters. The constructor takes
' the feature from the given feature presenter and fills the text. IsChangeFeature always returns
' False, so UpdateMeasurementRoutine returns True without touching the command, and
' CompareWithMeasurementRoutine only resets and returns False.
Imports System.Windows
Imports CommunityToolkit.Mvvm.Messaging
Imports Common.BasisKlassen.Messages
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.ProcessThePPCommands.SharedProperties
Imports Common.WpfCustomControlLib
Imports CSVToPCDConverter.ViewModel
Imports IppDMSServiceLibraryNS.IppDmsNS
Imports IppDMSServiceLibraryNS.IppDMSwh

Namespace ViewModel
    Partial Public Class ClsIPEDistancePresenter
        Inherits ClsIppBasePresenter

#Region "Fields"

        ''' <summary>
        ''' instance of VM_Feature of CSVFeatureView (because it contains instances of other viewmodel)
        ''' </summary>
        Private FeatureAndOperationView As ViewModel_FeatureAndOperation

        ''' <summary>
        ''' Used only to name the method in the constructor's error message.
        ''' </summary>
        Private Const ConstClassName As String = "ClsIPEDistancePresenter"

        ''' <summary>
        ''' Assigned only by the constructor and exposed read-only; it stays Nothing when the
        ''' feature has no distance.
        ''' </summary>
        Private _IPEDistance As IPE_Distance

        Public IppDMSFeature As IppDmsFeature

        Private _AxisDist_A As String

#End Region

#Region "Properties"

        Public ReadOnly Property IPEDistance As IPE_Distance
            Get
                Return _IPEDistance
            End Get
        End Property

#End Region

#Region "Constructors"

        ''' <summary>
        ''' Leaves every field Nothing, including IppDMSFeatureView, which the other methods use in
        ''' their error messages.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' IppDMSFeatureView is set before the Try block so the Catch block can use it in its
        ''' message.
        ''' </summary>
        Public Sub New(ByVal _IppDMSFeatureView As ClsIppDMSFeaturePresenter)

            'the proper value has to be set
            IppDMSFeatureView = _IppDMSFeatureView

            Try

                'to use shorter names in the source code
                FeatureAndOperationView = _IppDMSFeatureView.FeatureAndOperationPresenter

                'to use shorter name for the Context (the class that contains all IPPDMS_... entities as list)
                IppDMSFeature = _IppDMSFeatureView.IppDMSFeature

                'check the existence of the needed object
                If IppDMSFeature.IPEDistance Is Nothing Then Return

                'to use shorter names in the source code
                _IPEDistance = IppDMSFeature.IPEDistance

                ' Converted to text once here; later changes to AxisDist_A on the distance do not
                ' update this property.
                AxisDist_A = IPEDistance.AxisDist_A.ToString


            Catch ex As Exception

                ' Errors are reported through the messenger rather than thrown, so a partly filled
                ' presenter is still returned.
                Dim Method As String = $"{ConstClassName} - Sub New()"

                Dim ErrorMessage As String = $"{ex.Message}{Environment.NewLine}{Environment.NewLine}{IppDMSFeatureView.SystemID} - {IppDMSFeatureView.CSVFeature.ToString}"

                Dim sMessagboxMessage As New SentMessagboxMessage(ErrorMessage, Method, MessageBoxButton.OK, MessageBoxImage.Warning)
                WeakReferenceMessenger.Default.Send(Of SentMessagboxMessage)(sMessagboxMessage)

            End Try

        End Sub

#End Region

#Region "Properties"

        ''' <summary>
        ''' Stays Nothing if the constructor returns early or fails before the text is assigned.
        ''' </summary>
        Public Property AxisDist_A As String
            Get
                Return _AxisDist_A
            End Get
            Set(value As String)
                _AxisDist_A = value
            End Set
        End Property

#End Region

#Region "Methods"

        ''' <summary>
        ''' Because IsChangeFeature is always False, this returns True at once and leaves the
        ''' command unchanged.
        ''' </summary>
        Public Function UpdateMeasurementRoutine(_VWFeature As ClsVWFeature) As Boolean

            Dim bReturn = False

            Try

                If IsChangeFeature() = False Then
                    bReturn = True
                    Return bReturn
                End If

            Catch ex As Exception
                ' The error is shown in a blocking message box.
                CustomMessageBox.Show(ex.Message & vbCrLf & vbCrLf & "UpdateMeasurementRoutine() - " & IppDMSFeatureView.Name, "ClsIPEGeometricPresenter" & IppDMSFeatureView.Name, MessageBoxButton.OK, MessageBoxImage.Warning)

            End Try

            Return bReturn

        End Function

        ''' <summary>
        ''' Always returns False; only the reset inside it has an effect.
        ''' </summary>
        Public Function CompareWithMeasurementRoutine(VWFeature As ClsVWFeature) As Boolean

            Dim bReturn = False

            Try
                ' The localized text is padded with spaces to 15 characters and is not cut if it
                ' is longer; for example, "Size" becomes "Size" followed by 11 spaces, then " = ".
                Dim sDimension As String = $"{IppDMSFeatureView.Localize.ToolTip.ChangeManager_Dimension.PadRight(15)} = "
                Dim sReportValueDim As String = String.Empty
                Dim sTheoValueDim As String = String.Empty
                Dim sTargValueDim As String = String.Empty

                ResetChangeStatus()


            Catch ex As Exception
                CustomMessageBox.Show(ex.Message & vbCrLf & vbCrLf & "ClsIPEHolePresenter - CompareWithMeasurementRoutine() - " & IppDMSFeatureView.Name, "IppDistanceView - " & IppDMSFeatureView.Name, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return bReturn

        End Function

        ''' <summary>
        ''' There are no change flags to clear here, so this returns True.
        ''' </summary>
        Public Function ResetChangeStatus() As Boolean

            Dim bReturn As Boolean = False

            Try

                bReturn = True

            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, "ClsIPEHolePresenter - ResetChangeStatus()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            Return bReturn

        End Function

        ''' <summary>
        ''' No change is ever reported for a distance.
        ''' </summary>
        Public Function IsChangeFeature() As Boolean

            Dim bReturn = False

            Return bReturn

        End Function

#End Region

    End Class
End Namespace
