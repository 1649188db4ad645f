' Presents a single part. The base constructor builds the features view and subscribes to
' selection changes, and then PartType is set to single part, which is also the base default.
Imports System.Windows
Imports CommunityToolkit.Mvvm.Messaging
Imports Common.BasisKlassen.Messages
Imports IppDMSServiceLibraryNS.IppDmsNS

Namespace ViewModel
Public Class ClsIppDMSPartSinglePresenter
    Inherits ClsIppDMSPartPresenter

    Const ConstClassName As String = "ClsIppDMSPartSinglePresenter"

    Private ReadOnly PartSingle As Part_Single

    Sub New()

    End Sub
    Sub New(_PartSingle As Part_Single)
        MyBase.New(_PartSingle)
        Try
            PartSingle = _PartSingle
            Me.PartType = ClsIppDMSProductStructurePresenter.ENUM_PARTTYPE.PART_SINGLE

        Catch ex As Exception
            Dim strObjektName As String = $"{ConstClassName} - Sub New()"
            Dim str As String = ex.Message
            Dim Msg As SentMessagboxMessage = New SentMessagboxMessage(str, strObjektName, MessageBoxButton.OK, MessageBoxImage.Warning)
            WeakReferenceMessenger.Default.Send(Msg)
        End Try

    End Sub

    ''' <summary>
    ''' Returns the first feature, or Nothing when the array is empty; a Nothing array makes
    ''' FirstOrDefault throw.
    ''' </summary>
    Public ReadOnly Property FirstFeature As Feature
        Get
            Return Feature.FirstOrDefault()
        End Get
    End Property
End Class
End Namespace
