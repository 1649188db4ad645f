' Adds a surface-point element to the point presenter. The base constructor runs first with the
' same feature presenter. This constructor then sets the inherited feature presenter and feature
' record again and takes the surface point from that record. Constructor errors are sent as a
' messenger message instead of being shown directly.
Imports System.Windows
Imports CSVToPCDConverter_NS.ViewModel
Imports Common.BasisKlassen
Imports CommunityToolkit.Mvvm.Messaging

Imports IppDMSServiceLibraryNS.IppDMSwh
Imports IppDMSServiceLibraryNS.IppDmsNS
Imports Common.Localization.TranslationManager
Imports Common

Namespace ViewModel
Public Class ClsIPESurfacePointPresenter
    Inherits ClsIPEPointPresenter


    Dim FeatureAndOperationView As ViewModel_FeatureAndOperation
    Public Property IPESurfacePoint As IPE_SurfacePoint
    Dim sReportVector As String
    Dim sTheoVector As String
    Dim sTargVector As String
    ''' <summary>
    ''' Error titles therefore show "ClsIPEPointPresenter", not this class's name.
    ''' </summary>
    Const ConstClassName As String = "ClsIPEPointPresenter"

    ''' <summary>
    ''' Calls the base parameterless constructor and leaves IPESurfacePoint Nothing.
    ''' </summary>
    Public Sub New()

    End Sub

    Public Sub New(ByVal _IppDMSFeatureView As ClsIppDMSFeaturePresenter)
        MyBase.New(_IppDMSFeatureView)
        Try
            IppDMSFeatureView = _IppDMSFeatureView
            IppDMSFeature = IppDMSFeatureView.IppDMSFeature
            ' There is no Nothing check; a feature without a surface point leaves this property
            ' Nothing.
            IPESurfacePoint = Me.IppDMSFeature.IPESurfacePoint

        Catch ex As Exception
            Dim sTitle = String.Format("{0} - Sub New()", ConstClassName)
            ' Reads SystemID and CSVFeature from the feature presenter assigned above.
            Dim sMessage = String.Format("{0}{1}{2}{3} - {4}", ex.Message, Environment.NewLine, Environment.NewLine, Me.IppDMSFeatureView.SystemID, Me.IppDMSFeatureView.CSVFeature.ToString)
            Dim ScrMessagboxMessage = New Common.BasisKlassen.Messages.SentMessagboxMessage(sMessage, sTitle, MessageBoxButton.OK, MessageBoxImage.Exclamation)
            CommunityToolkit.Mvvm.Messaging.WeakReferenceMessenger.Default.Send(ScrMessagboxMessage)

        End Try
    End Sub

End Class
End Namespace
