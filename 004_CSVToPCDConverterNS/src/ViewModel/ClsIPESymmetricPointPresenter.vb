' Adds a symmetric-point element to the point presenter. The base constructor runs first. This
' constructor then sets the inherited feature presenter and feature record and reads the symmetric
' point from that record. Constructor errors go out as a messenger message.
Imports System.Windows
Imports CSVToPCDConverter_NS.ViewModel
Imports Common.BasisKlassen
Imports CommunityToolkit.Mvvm.Messaging
Imports IppDMSServiceLibraryNS.IppDMSwh
Imports IppDMSServiceLibraryNS.IppDmsNS
Imports Common.Localization.TranslationManager
Imports Common

Namespace ViewModel
Public Class ClsIPESymmetricPointPresenter
    Inherits ClsIPEPointPresenter

    ''' <summary>
    ''' ReadOnly, so it can be assigned only in the constructor.
    ''' </summary>
    ReadOnly IPESymmetricPoint As IPE_SymmetricPoint

    Const ConstClassName As String = "ClsIPESymmetricPointPresenter"

    Public Sub New(ByVal _IppDMSFeatureView As ClsIppDMSFeaturePresenter)
        MyBase.New(_IppDMSFeatureView)
        Try
            IppDMSFeatureView = _IppDMSFeatureView
            IppDMSFeature = IppDMSFeatureView.IppDMSFeature
            ' Not checked for Nothing; a feature without a symmetric point leaves it Nothing.
            IPESymmetricPoint = IppDMSFeature.IPESymmetricPoint

        Catch ex As Exception
            Dim sTitle = String.Format("{0} - Sub New()", ConstClassName)
            ' Needs IppDMSFeatureView to be set, which happens before any step that can fail.
            Dim sMessage = String.Format("{0}{1}{2}{3} - {4}", ex.Message, Environment.NewLine, Environment.NewLine, Me.IppDMSFeatureView.SystemID, Me.IppDMSFeatureView.CSVFeature.ToString)
            Dim ScrMessagboxMessage = New Common.BasisKlassen.Messages.SentMessagboxMessage(sMessage, sTitle, MessageBoxButton.OK, MessageBoxImage.Exclamation)
            CommunityToolkit.Mvvm.Messaging.WeakReferenceMessenger.Default.Send(ScrMessagboxMessage)

        End Try
    End Sub


End Class
End Namespace
