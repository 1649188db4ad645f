' Wraps one positioned part of an IppDMS product structure for a feature presenter and exposes the
' part's name, ID, assembly index, mirroring and part reference read-only. The constructor links
' to the feature presenter's CSV features and feature/operation view model. In a multi-part
' structure it looks up the part and assembly presenters in the structure's dictionaries and hands
' them to the feature presenter, then renames the feature when an assembly presenter is set. The
' final feature name is recorded against the feature's system ID, and any exception becomes a
' warning message box instead of propagating.
Imports System.Collections.Concurrent
Imports CommunityToolkit.Mvvm.Messaging
Imports CSVConverter.Viewmodel
Imports CSVToPCDConverter_NS.ViewModel
Imports IppDMSServiceLibraryNS.IppDmsNS
Imports CSVConverter.Common
Imports Common.BasisKlassen
Imports Common.BasisKlassen.Messages
Imports Common.ProcessINSFile.ProcessINSFile

Namespace ViewModel
Partial Public Class ClsIppDMSPositionedPartPresenter
    Inherits ClsIppBasePresenter

    ''' <summary>
    ''' Used both in the error caption and as the ToString result.
    ''' </summary>
    Private Const ConstClassName As String = "ClsIppDMSPositionedPartPresenter"

#Region "Constructors"
    ''' <summary>
    ''' Leaves PositionedPart and all presenters unset.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <param name="_PositionedPart"></param>
    ''' <param name="_IppDMSFeatureView"></param>
    Public Sub New(ByVal _PositionedPart As PositionedPart, ByVal _IppDMSFeatureView As ClsIppDMSFeaturePresenter)
        Try
            IppDMSFeatureView = _IppDMSFeatureView
            PositionedPart = _PositionedPart
            _CSVFeaturesPresenter = _IppDMSFeatureView.CSVFeaturesPresenter
            _CSVFeatures = CSVFeaturesPresenter.CSVFeatures
            ' A Part_ref that is not a SuperID, or is Nothing, throws here and ends in the Catch
            ' before anything is registered.
            Dim PartSystemID As String = DirectCast(PositionedPart.Part_ref, SuperID).uuid
            FeatureAndOperationView = _IppDMSFeatureView.FeatureAndOperationPresenter
            Dim ImportIppDms As ClsImportIppDms = FeatureAndOperationView.VM_CSVFeatures.ImportIppDms
            Dim NewFeaturename As String
            ' Single-part structures and parts without a reference uuid keep the feature's
            ' original name.
            If ImportIppDms.IppDMSProductStructure IsNot Nothing AndAlso
                                              ImportIppDms.IppDMSProductStructure.IsSinglePart = False And Not String.IsNullOrEmpty(PartSystemID) Then

                If ImportIppDms.IppDMSProductStructure.PartPresenterDictionary.TryGetValue(PartSystemID, Me.PartPresenter) Then
                    IppDMSFeatureView.PartPresenter = Me.PartPresenter
                End If

                ' Keyed by this positioned part's own uuid, not by the referenced part's uuid used
                ' above.
                If ImportIppDms.IppDMSProductStructure.PositionedPartAssemblyDictionary.TryGetValue(SystemID.uuid, Me.PartAssemblyPresenter) Then
                    IppDMSFeatureView.PartAssemblyPresenter = Me.PartAssemblyPresenter
                End If
                NewFeaturename = FeatureAndOperationView.ID
                ' Checks the feature presenter's property, so an assembly presenter set there
                ' earlier also triggers renaming; e.g. indicator "A1", ID "P5", index "2" gives
                ' "A1_P5_2".
                If IppDMSFeatureView.PartAssemblyPresenter IsNot Nothing Then
                    NewFeaturename = $"{IppDMSFeatureView.PartAssemblyPresenter.PDMstructureIndicator}_{FeatureAndOperationView.ID}_{AssemblyIndex}"
                End If
                ' Name, PCD name and view-model ID are kept identical.
                IppDMSFeatureView.Name = NewFeaturename
                IppDMSFeatureView.NamePCDFeature = NewFeaturename
                FeatureAndOperationView.ID = NewFeaturename
            End If
            ' Also runs when the block above is skipped, storing the unchanged ID.
            CSVFeatures.IPPDMSFeaturesDictionary.Add(IppDMSFeatureView.SystemID, FeatureAndOperationView.ID)
        Catch ex As Exception
            ' Builds the caption as "class - method".
            Dim Fullmethodenname As String = String.Format("{0} - {1}", ConstClassName, "Sub New()")
            WeakReferenceMessenger.Default.Send(New SentMessagboxMessage(ex.Message, Fullmethodenname, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning))
        End Try
    End Sub
#End Region

#Region "Properties"

    Private ReadOnly PositionedPart As PositionedPart
    Private FeatureAndOperationView As ViewModel_FeatureAndOperation
    Public ReadOnly Property PartPresenter As ClsIppDMSPartPresenter
    Public ReadOnly Property PartAssemblyPresenter As ClsIppDMSPartAssemblyPresenter
    Public ReadOnly Property CSVFeaturesPresenter As ViewModel_CSVFeatures
    Public ReadOnly Property CSVFeatures As ClsCSVFeatures

    ''' <summary>
    ''' These getters read PositionedPart on each call.
    ''' </summary>
    Public ReadOnly Property Name As String
        Get
            Return PositionedPart.name
        End Get
    End Property

    Public ReadOnly Property SystemID As ID4Objects
        Get
            Return PositionedPart.SystemID
        End Get
    End Property

    Public ReadOnly Property AssemblyIndex As String
        Get
            Return PositionedPart.AssemblyIndex
        End Get
    End Property

    Public ReadOnly Property IsMirrored As Boolean
        Get
            Return PositionedPart.IsMirrored
        End Get
    End Property

    Public ReadOnly Property PartRef As ID4Referencing
        Get
            Return PositionedPart.Part_ref
        End Get
    End Property

#End Region 'Properties

#Region "Methods"

#End Region ' Methods

#Region "Event-Handlers"
    ''' <summary>
    ''' Returns the class name, not part data.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return ConstClassName
    End Function

#End Region 'Event-Handlers


End Class
End Namespace
