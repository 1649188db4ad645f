' Presents a group feature together with the features it references. The constructor takes the
' IppDMS feature and plan from the CSV feature. It then resolves each uuid in the group's IPE_ref
' list against the plan's geometric and group dictionaries and wraps every hit in a feature
' presenter. The resulting list is exposed through IppDMSFeaturesView, sorted ascending by Name.
' SystemID, Name and the two PCD uid values implement IMappenItem and raise change notifications.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Data
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.SerializableCommentClasses
Imports Common.SerializableCommentClasses.Interfaces
Imports Common.WpfCustomControlLib
Imports IppDMSServiceLibraryNS.IppDMSwh
Imports IppDMSServiceLibraryNS.IppDmsNS

Namespace ViewModel
Public Class ClsIppDMSGroupFeaturePresenter
    Inherits ClsIppBasePresenter
    Implements IMappenItem
    Const ConstClassName As String = "ClsIppDMSGroupFeaturePresenter"

    Public ReadOnly Property CSVFeaturesPresenter As ViewModel_CSVFeatures
    Private ReadOnly FeatureAndOperationView As ViewModel_FeatureAndOperation

    Public Sub New()
        IppDMSFeatureList = New List(Of ClsIppDMSFeaturePresenter)
        IppDMSGroupList = New List(Of ClsIppDMSGroupFeaturePresenter)
    End Sub
    ''' <summary>
    ''' FeatureAndOperationView must be assigned before CSVFeaturesPresenter, which is read from it.
    ''' The CSV feature is only read here, even though it is passed ByRef.
    ''' </summary>
    Public Sub New(ByRef _CSVFeature As ClsCSVFeature, _FeatureAndOperationView As ViewModel_FeatureAndOperation)
        IppDMSFeatureList = New List(Of ClsIppDMSFeaturePresenter)
        IppDMSGroupList = New List(Of ClsIppDMSGroupFeaturePresenter)


        Try
            FeatureAndOperationView = _FeatureAndOperationView
            CSVFeaturesPresenter = FeatureAndOperationView.VM_CSVFeatures
            CSVFeature = _CSVFeature
            IppDMSFeature = _CSVFeature.IppDmsFeature
            IppDMSPlan = _CSVFeature.IppDmsPlan
            IPEGroup = IppDMSFeature.IPEGroup
            SystemID = IppDMSFeature.SystemID.uuid
            Name = IppDMSFeature.name

            ' Without a group the feature list stays empty, but the sorted view is still created.
            If IPEGroup IsNot Nothing Then



                ' Each uuid is checked against both dictionaries independently. A uuid present in
                ' both yields two presenters, and one present in neither is skipped silently.
                For Each iper As ID4Referencing In IPEGroup.IPE_ref


                    ' Entries whose stored value is Nothing are skipped as well.
                    If IppDMSPlan.IPEGeometricDict.ContainsKey(iper.uuid) Then
                        Dim il_Group As IPE_Geometric = Nothing
                        IppDMSPlan.IPEGeometricDict.TryGetValue(iper.uuid, il_Group)
                        If il_Group IsNot Nothing Then
                            IppDMSFeatureList.Add(New ClsIppDMSFeaturePresenter(il_Group))
                        End If
                    End If

                    If IppDMSPlan.IPEGroupDict.ContainsKey(iper.uuid) Then
                        Dim il_Group As IPE_Group = Nothing
                        IppDMSPlan.IPEGroupDict.TryGetValue(iper.uuid, il_Group)
                        If il_Group IsNot Nothing Then
                            IppDMSFeatureList.Add(New ClsIppDMSFeaturePresenter(il_Group))
                        End If
                    End If


                Next
            End If

            ' The ObservableCollection copies the list, so items added to IppDMSFeatureList
            ' afterwards do not appear in the view.
            Dim OB As New ObservableCollection(Of ClsIppDMSFeaturePresenter)(Me.IppDMSFeatureList)
            ' If the default view is not a ListCollectionView, the TryCast yields Nothing and the
            ' next line throws into the Catch.
            _IppDMSFeaturesView = TryCast(CollectionViewSource.GetDefaultView(OB), ListCollectionView)

            IppDMSFeaturesView.SortDescriptions.Clear()

            ' The sort refers to the feature presenter's Name property by its string name.
            Dim SortPropName As String = "Name"
            IppDMSFeaturesView.SortDescriptions.Add(New SortDescription(SortPropName, ListSortDirection.Ascending))
        Catch ex As Exception
            Dim ObjectName As String = $"{ConstClassName} - Sub New()"
            ' Errors here are shown directly in a message box rather than sent through the
            ' messenger.
            CustomMessageBox.Show(ex.Message, ObjectName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub

    Public ReadOnly Property IppDMSFeaturesView As ListCollectionView
    Public Property IppDMSFeatureList As List(Of ClsIppDMSFeaturePresenter)
    Public Property IppDMSGroupList As List(Of ClsIppDMSGroupFeaturePresenter)
    Public Property IPEGroup As IPE_Group

    Public Property IPESurfacePoint As IPE_SurfacePoint

    Public Property IPEPoint As IPE_Point
    Public Property IPEGeometric As IPE_Geometric
    Public Property VM_IsChangeFeature As ViewModel_CSVFeature
    ''' <summary>
    ''' These public fields are set once in the constructor and stay Nothing when the parameterless
    ''' constructor is used.
    ''' </summary>
    Public CSVFeature As ClsCSVFeature
    Public IppDMSFeature As IppDMSServiceLibraryNS.IppDMSwh.IppDmsFeature
    Public IppDMSPlan As IPlan

    ''' <summary>
    ''' Holds the uuid string of the IppDMS feature's system ID.
    ''' </summary>
    Public Property SystemID As String Implements IMappenItem.SystemID
        Get
            Return _SystemID
        End Get
        Set(value As String)
            _SystemID = value
            OnPropertyChanged("SystemID")
        End Set
    End Property

    ''' <summary>
    ''' PCDUidLo and PCDUidHi are not set in this class and start at zero.
    ''' </summary>
    Public Property PCDUidLo As Integer Implements IMappenItem.PCDUidLo
        Get
            Return _PCDUidLo
        End Get
        Set(value As Integer)
            _PCDUidLo = value
            OnPropertyChanged("PCDUidLo")
        End Set
    End Property

    Public Property PCDUidHi As Integer Implements IMappenItem.PCDUidHi
        Get
            Return _PCDUidHi
        End Get
        Set(value As Integer)
            _PCDUidHi = value
            OnPropertyChanged("PCDUidHi")
        End Set
    End Property

    Public Property Name As String Implements IMappenItem.Name
        Get
            Return _Name
        End Get
        Set(value As String)
            _Name = value
            OnPropertyChanged("Name")
        End Set
    End Property

    Private _SystemID As String
    Private _PCDUidLo As Integer
    Private _PCDUidHi As Integer
    Private _Name As String

End Class
End Namespace
