' Extends the part presenter for an assembly part. The same Part_Assembly is passed to the base
' constructor, which builds the feature view and subscribes to selection changes. This constructor
' then marks the part type as an assembly and builds a view over the assembly's positioned parts.
' The other read-only properties pass straight through to the wrapped assembly, while Version is
' stored separately and raises change notifications.
Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Data
Imports CommunityToolkit.Mvvm.Messaging
Imports Common.BasisKlassen.Messages
Imports IppDMSServiceLibraryNS.IppDmsNS

Namespace ViewModel
Public Class ClsIppDMSPartAssemblyPresenter
    Inherits ClsIppDMSPartPresenter

    Const ConstClassName As String = "ClsIppDMSPartAssemblyPresenter"

    Private ReadOnly PartAssembly As Part_Assembly

    Private ReadOnly Date1 As DateTime


    Sub New()

    End Sub
    Sub New(_PartAssembly As Part_Assembly)
        ' The base constructor runs first, so PartType holds the base default until it is
        ' overwritten here.
        MyBase.New(_PartAssembly)
        Try
            PartAssembly = _PartAssembly
            Me.PartType = ClsIppDMSProductStructurePresenter.ENUM_PARTTYPE.PART_ASSEMBLY
            ' A Nothing PositionedPart array makes the collection constructor throw. The Catch
            ' then reports it, and LCVPositionedParts stays Nothing.
            Dim oc As New ObservableCollection(Of PositionedPart)(PartAssembly.PositionedPart)
            _LCVPositionedParts = New ListCollectionView(oc)

        Catch ex As Exception
            Dim strObjektName As String = $"{ConstClassName} - Sub New()"
            Dim str As String = ex.Message
            Dim Msg As SentMessagboxMessage = New SentMessagboxMessage(str, strObjektName, MessageBoxButton.OK, MessageBoxImage.Warning)
            WeakReferenceMessenger.Default.Send(Msg)
        End Try

    End Sub


#Region "Neu"

    Public ReadOnly Property LCVPositionedParts As ListCollectionView
    ''' <summary>
    ''' These getters read the wrapped assembly on every call, so they throw for an instance built
    ''' with the parameterless constructor.
    ''' </summary>
    Public ReadOnly Property QAversionBaseInstance As ID4Referencing
        Get
            Return PartAssembly.QAversionBaseInstance
        End Get

    End Property

    Public ReadOnly Property QAversion As String
        Get
            Return PartAssembly.QAversion
        End Get
    End Property


    Public ReadOnly Property QAmaturity As String
        Get
            Return PartAssembly.QAmaturity
        End Get
    End Property


    Public ReadOnly Property PositionedPart As PositionedPart()
        Get
            Return PartAssembly.PositionedPart
        End Get
    End Property


    Public ReadOnly Property PDMvariant As String()
        Get
            Return PartAssembly.PDMvariant
        End Get
    End Property


    Public ReadOnly Property PDMmaturity As String
        Get
            Return PartAssembly.PDMmaturity
        End Get
    End Property


    Public ReadOnly Property Location As String
        Get
            Return PartAssembly.Location
        End Get
    End Property


    Public ReadOnly Property InspectionTask_ref As ID4Referencing()
        Get
            Return PartAssembly.InspectionTask_ref
        End Get
    End Property


    Public ReadOnly Property History As History()
        Get
            Return PartAssembly.History
        End Get
    End Property


    Public ReadOnly Property Extension As Extension()
        Get
            Return PartAssembly.Extension
        End Get
    End Property


    Public ReadOnly Property DisplayID As DisplayID()
        Get
            Return PartAssembly.DisplayID
        End Get
    End Property


    Public ReadOnly Property AllComponents As Boolean
        Get
            Return PartAssembly.AllComponents
        End Get
    End Property


    Public ReadOnly Property Comment_ref As ID4Referencing()
        Get
            Return PartAssembly.Comment_ref
        End Get
    End Property
#End Region
    ''' <summary>
    ''' Version is not taken from the assembly; it holds only what is assigned to it.
    ''' </summary>
    Public Property Version As String
        Get
            Return _Version
        End Get
        Set(value As String)
            _Version = value
            OnPropertyChanged("Version")
        End Set
    End Property

    Public Overrides Function Tostring() As String
        Return ConstClassName
    End Function

    Dim _Version As String

End Class
End Namespace
