' Finds the part or positioned part that a single geometric feature belongs to and attaches the
' matching presenter to its feature presenter. The constructor splits the uuid of the feature's
' geometric object reference into Assembly and Part. It then uses Assembly as a key into the
' imported product structure: a positioned-part lookup when the structure holds several parts, or
' a part-presenter lookup by feature system ID when it holds one. When no product structure is
' loaded or no Assembly was parsed, the feature's system ID is recorded against the
' feature-and-operation ID instead.
Imports System.Collections.Concurrent
Imports System.Windows
Imports CommunityToolkit.Mvvm.Messaging
Imports Common.BasisKlassen.Messages
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.SerializableCommentClasses
Imports IppDMSServiceLibraryNS.IppDMSwh
Imports IppDMSServiceLibraryNS.IppDmsNS

Namespace ViewModel
Partial Public Class ClsIppDMSGeometricObjectPresenter
    Inherits ClsIppBasePresenter

    Const ConstClassName As String = "ClsIppDMSGeometricObjectPresenter"


    Private FeatureAndOperationView As ViewModel_FeatureAndOperation
    Private CSVFeaturesPresenter As ViewModel_CSVFeatures


    Sub New()


    End Sub
    ''' <summary>
    ''' Expects a fully built feature presenter. Its CSV features presenter, feature-and-operation
    ''' presenter and IPESingle are read here, and its SystemID and CSVFeature are read for the
    ''' error text.
    ''' </summary>
    Sub New(_IppDMSFeatureView As ClsIppDMSFeaturePresenter)
        IppDMSFeatureView = _IppDMSFeatureView
        Try
            CSVFeaturesPresenter = _IppDMSFeatureView.CSVFeaturesPresenter
            FeatureAndOperationView = _IppDMSFeatureView.FeatureAndOperationPresenter
            Dim ImportIppDms As ClsImportIppDms = FeatureAndOperationView.VM_CSVFeatures.ImportIppDms
            With IppDMSFeatureView.IPESingle
                If .GeometricObject_ref IsNot Nothing Then
                    Dim uuid As String = .GeometricObject_ref.uuid
                    ' Splitting on both delimiters with empty entries removed turns, for example,
                    ' "Asm12,Part34" into {"12", "34"}. Any other number of pieces leaves Assembly
                    ' and Part unset.
                    Dim stringArray() As String = uuid.Split(New String() {"Asm", ",Part"}, StringSplitOptions.RemoveEmptyEntries)
                    If stringArray.Length = 2 Then
                        Assembly = stringArray(0)
                        Part = stringArray(1)
                    End If
                End If
            End With

            ' An unset or empty Assembly sends control to the Else branch, the same as a missing
            ' product structure.
            If ImportIppDms.IppDMSProductStructure IsNot Nothing AndAlso
                Not String.IsNullOrEmpty(Me.Assembly) Then

                Dim PartPresenterDictionary As ConcurrentDictionary(Of String, ClsIppDMSPartPresenter) = ImportIppDms.IppDMSProductStructure.PartPresenterDictionary
                Dim PartPresenterBySystemIdDictionary As ConcurrentDictionary(Of String, ClsIppDMSPartPresenter) = ImportIppDms.IppDMSProductStructure.PartPresenterByFeatureSystemIdDictionary
                Dim PositionedPartDictionary As ConcurrentDictionary(Of String, PositionedPart) = ImportIppDms.IppDMSProductStructure.PositionedPartDictionary
                Dim PositionedPartAssemblyDictionary As ConcurrentDictionary(Of String, ClsIppDMSPartAssemblyPresenter) = ImportIppDms.IppDMSProductStructure.PositionedPartAssemblyDictionary

                Dim PartPresenter As ClsIppDMSPartPresenter = Nothing
                Dim PositionedPart As PositionedPart = Nothing
                ' In a multi-part structure Assembly names a positioned part, which is wrapped in
                ' a new positioned-part presenter. In a single-part structure Assembly is looked
                ' up among part presenters keyed by feature system ID. A failed lookup leaves the
                ' feature presenter unchanged.
                If Not ImportIppDms.IppDMSProductStructure.IsSinglePart Then
                    If PositionedPartDictionary.TryGetValue(Me.Assembly, PositionedPart) Then
                        IppDMSFeatureView.PositionedPartView = New ClsIppDMSPositionedPartPresenter(PositionedPart, IppDMSFeatureView)
                    End If
                Else
                    If PartPresenterBySystemIdDictionary.TryGetValue(Me.Assembly, PartPresenter) Then
                        IppDMSFeatureView.PartPresenter = PartPresenter
                    End If
                End If


            Else
                ' Any exception from this Add, like anything else in the constructor, ends in the
                ' Catch below and is reported through the weak-reference messenger.
                CSVFeaturesPresenter.CSVFeatures.IPPDMSFeaturesDictionary.Add(IppDMSFeatureView.SystemID, FeatureAndOperationView.ID)
            End If

        Catch ex As Exception
            Dim strObjectName As String = $"{ConstClassName} - Sub New()"
            ' The warning text adds the feature's system ID and CSV feature so that the failing
            ' feature can be identified.
            Dim str As String = $"{ex.Message}{Environment.NewLine}{Environment.NewLine}{IppDMSFeatureView.SystemID} - {IppDMSFeatureView.CSVFeature.ToString()}"
            Dim Msg As SentMessagboxMessage = New SentMessagboxMessage(str, strObjectName, MessageBoxButton.OK, MessageBoxImage.Warning)
            WeakReferenceMessenger.Default.Send(Msg)
        End Try

    End Sub

    ''' <summary>
    ''' Set only from the parsed uuid; raises a change notification for bindings.
    ''' </summary>
    Public Property Assembly As String
        Get
            Return _Assembly
        End Get
        Set(value As String)
            _Assembly = value
            OnPropertyChanged("Assembly")
        End Set
    End Property
    Public Property Part As String
        Get
            Return _Part
        End Get
        Set(value As String)
            _Part = value
            OnPropertyChanged("Part")
        End Set
    End Property
    ''' <summary>
    ''' Returns the class name, not any feature data.
    ''' </summary>
    Public Overrides Function Tostring() As String
        Return ConstClassName
    End Function


    Dim _Assembly As String
    Dim _Part As String


End Class
End Namespace
