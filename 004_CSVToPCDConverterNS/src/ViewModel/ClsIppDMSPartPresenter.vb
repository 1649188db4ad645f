' Wraps an IppDMS Part for display. The constructor builds a collection view over the part's
' features and subscribes to the product structure presenter's shared selection event. That
' event's handler copies the selected-items view into LCVSelectedItems. Most properties read
' straight through to the wrapped part, PartType defaults to a single part, and derived presenters
' overwrite it. A relay command for a loaded event is created lazily.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Forms
Imports CommunityToolkit.Mvvm.Messaging
Imports Common.BasisKlassen.Messages
Imports Common.Helper
Imports Common.WpfCustomControlLib
Imports IppDMSServiceLibraryNS.IppDmsNS

Namespace ViewModel
Public Class ClsIppDMSPartPresenter
    Inherits ClsIppBasePresenter

    Const ConstClassName As String = "ClsIppDMSPartPresenter"

    Private ReadOnly Part As Part
    Sub New()

    End Sub
    ''' <summary>
    ''' If Part.Feature is Nothing, the collection constructor throws and the Catch reports it. The
    ''' AddHandler below is then skipped, so that presenter never receives selection changes.
    ''' </summary>
    Sub New(_Part As Part)
        Try
            Part = _Part
            Dim oc As ObservableCollection(Of Feature) = New ObservableCollection(Of Feature)(Part.Feature)

            ' With no features, LCVFeatures stays Nothing instead of becoming an empty view.
            If oc.Count > 0 Then
                _LCVFeatures = New ListCollectionView(oc)
            End If
            ' Breaks into an attached debugger when a part has more than one feature; without a
            ' debugger this has no effect.
            If oc.Count > 1 Then
                If Debugger.IsAttached Then Stop
            End If

            ' The event is shared, so every part presenter built through this constructor receives
            ' the same selected-items view. The subscription keeps this instance referenced for as
            ' long as it stays registered.
            AddHandler ClsIppDMSProductStructurePresenter.SelectedItemsChangedEvent, AddressOf SelectedItemsHasChanged

        Catch ex As Exception
            Dim strObjektName As String = $"{ConstClassName} - Sub New()"
            Dim str As String = ex.Message
            Dim Msg As SentMessagboxMessage = New SentMessagboxMessage(str, strObjektName, MessageBoxButton.OK, MessageBoxImage.Warning)
            WeakReferenceMessenger.Default.Send(Msg)
        End Try

    End Sub

    Public ReadOnly Property LCVFeatures As ListCollectionView
    Public Property IsSelected As Boolean
        Get
            Return _IsSelected
        End Get
        Set(value As Boolean)
            _IsSelected = value
            OnPropertyChanged("IsSelected")
        End Set
    End Property
    ''' <summary>
    ''' Assigned by SelectedItemsHasChanged; raises a change notification so bindings pick up the
    ''' new selection.
    ''' </summary>
    Public Property LCVSelectedItems As ListCollectionView
        Get
            Return _LCVSelectedItems
        End Get
        Set(value As ListCollectionView)
            _LCVSelectedItems = value
            OnPropertyChanged("LCVSelectedItems")
        End Set
    End Property

    Public Property PartType As ClsIppDMSProductStructurePresenter.ENUM_PARTTYPE
        Get
            Return _PartType
        End Get
        Set(value As ClsIppDMSProductStructurePresenter.ENUM_PARTTYPE)
            _PartType = value
            OnPropertyChanged("PartType")
        End Set
    End Property

    ''' <summary>
    ''' These pass-through getters require the wrapped Part and throw for an instance built with the
    ''' parameterless constructor.
    ''' </summary>
    Public ReadOnly Property Name As String
        Get
            Return Part.name
        End Get
    End Property


    Public ReadOnly Property Description As String
        Get
            Return Part.Description
        End Get
    End Property


    Public ReadOnly Property PDMversion As String
        Get
            Return Part.PDMversion
        End Get
    End Property


    Public ReadOnly Property PartAdaptor As Boolean
        Get
            Return Part.PartAdaptor
        End Get
    End Property


    Public ReadOnly Property PDMstructureIndicator As String
        Get
            Return Part.PDMstructureIndicator
        End Get
    End Property


    ''' <summary>
    ''' Returns the whole ID4Objects value, not its uuid string.
    ''' </summary>
    Public ReadOnly Property SystemID As ID4Objects
        Get
            Return Part.SystemID
        End Get
    End Property


    Public ReadOnly Property Symmetry As String
        Get
            Return Part.Symmetry
        End Get
    End Property


    Public ReadOnly Property Feature As Feature()
        Get
            Return Part.Feature
        End Get
    End Property

    Public ReadOnly Property Command_LoadedEvent As nRelayCommand.RelayCommand
        Get

            ' The command is created on first read, and the same instance is returned afterwards.
            ' Its action breaks into the debugger, and its can-execute function always returns
            ' True.
            _Command_LoadedEvent = If(_Command_LoadedEvent, New nRelayCommand.RelayCommand(Sub()
                                                                                               Dim strObjektName As String = $"{ConstClassName} - {NameOf(Command_LoadedEvent)}"
                                                                                               Try
                                                                                                   Debugger.Break()
                                                                                               Catch ex As Exception
                                                                                                   CustomMessageBox.Show(ex.Message, strObjektName, MessageBoxButton.OK, MessageBoxImage.Warning)
                                                                                               End Try

                                                                                           End Sub,
                                             Function()
                                                 Return True
                                             End Function))
            Return _Command_LoadedEvent
        End Get
    End Property

    ''' <summary>
    ''' Protected so that derived presenters can reach the cached command.
    ''' </summary>
    Protected _Command_LoadedEvent As nRelayCommand.RelayCommand

    ''' <summary>
    ''' Handler for the shared selection event; it only stores the view it is passed.
    ''' </summary>
    Private Sub SelectedItemsHasChanged(_LCVSelectedItems As ListCollectionView)
        Me.LCVSelectedItems = _LCVSelectedItems
    End Sub

    Public Overrides Function ToString() As String
        Return ConstClassName
    End Function

    Private _IsSelected As Boolean
    Private _LCVSelectedItems As ListCollectionView
    ''' <summary>
    ''' Single part is the default until a derived constructor sets another type.
    ''' </summary>
    Private _PartType As ClsIppDMSProductStructurePresenter.ENUM_PARTTYPE = ClsIppDMSProductStructurePresenter.ENUM_PARTTYPE.PART_SINGLE
End Class
End Namespace
