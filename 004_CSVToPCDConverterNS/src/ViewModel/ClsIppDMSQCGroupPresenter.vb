' Builds the list of geometric features that a group feature references and exposes them as a
' sorted WPF collection view for binding. The constructor reads the feature and the plan from the
' passed CSV feature. It resolves each group reference through the plan's geometric dictionary and
' wraps each hit in a feature presenter. It then copies the list into an observable collection
' whose default view is sorted by CSVFeatureName. Failures along the way are not thrown: they are
' sent as a message box request over the weak reference messenger.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Data
Imports CSVConverter.Common
Imports CSVConverter.ViewModel
Imports Common.BasisKlassen
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.WpfCustomControlLib
Imports Common.ProcessINSFile.ProcessIPDFile
Imports CommunityToolkit.Mvvm.Messaging
Imports IppDMSServiceLibraryNS.IppDMSwh
Imports IppDMSServiceLibraryNS.IppDmsNS

Namespace ViewModel

Public Class ClsIppDMSQCGroupPresenter

   ''' <summary>
   ''' Owning feature-and-operation view model; this class reads it only to add its ID and CSV
   ''' feature to the error text.
   ''' </summary>
   Private FeatureAndOperationView As ViewModel_FeatureAndOperation
   Private Const ConstClassName As String = "ClsIppDMSQCGroupPresenter"

   'Group Feature
   Private _IppDMSFeaturesView As ListCollectionView
   ''' <summary>
   ''' Backing list of presenters for the group's referenced geometric features, filled once by the
   ''' constructor.
   ''' </summary>
   Private _IppDMSFeatureList As List(Of ClsIppDMSFeaturePresenter)
   ''' <summary>
   ''' Created empty by the constructor; the constructor adds nothing to it.
   ''' </summary>
   Private _IppDMSGroupList As List(Of ClsIppDMSGroupFeaturePresenter)

   ''' <summary>
   ''' Plain public fields copied from the CSV feature in the constructor; IppDMSPlan supplies the
   ''' dictionary used to resolve group references.
   ''' </summary>
   Public IppDMSFeature As IppDMSServiceLibraryNS.IppDmsNS.IPE
   Public IppDMSPlan As IPlan
   Public CSVFeature As ClsCSVFeature

   Private _IPEGroup As IppDMSServiceLibraryNS.IppDmsNS.IPE_Group
   Private _IPESurfacePoint As IppDMSServiceLibraryNS.IppDmsNS.IPE_SurfacePoint
   Private _IPEPoint As IppDMSServiceLibraryNS.IppDmsNS.IPE_Point
   Private _IPEGeometric As IppDMSServiceLibraryNS.IppDmsNS.IPE_Geometric

   Private _VM_IsChangeFeature As ViewModel_CSVFeature

   ''' <summary>
   ''' Both lists are created before the Try, so they are non-null even when the rest of
   ''' construction fails. A feature that is not a group yields an empty list but still gets a
   ''' sorted view.
   ''' </summary>
   Public Sub New(ByRef _CSVFeature As ClsCSVFeature, _FeatureAndOperationView As ViewModel_FeatureAndOperation)

      IppDMSFeatureList = New List(Of ClsIppDMSFeaturePresenter)
      IppDMSGroupList = New List(Of ClsIppDMSGroupFeaturePresenter)
      ' Set before the Try because the Catch block reads it to build the message text.
      FeatureAndOperationView = _FeatureAndOperationView
      Try
         CSVFeature = _CSVFeature
         IppDMSFeature = _CSVFeature.IppDmsFeature
         IppDMSPlan = _CSVFeature.IppDmsPlan

         ' TryCast gives Nothing for any feature that is not an IPE_Group, which skips the
         ' reference loop entirely.
         IPEGroup = TryCast(IppDMSFeature, IPE_Group)
         Dim _IppDMSFeatureListView As ObservableCollection(Of ClsIppDMSFeaturePresenter)
         If IPEGroup IsNot Nothing Then
            For Each oIPEReferencing In IPEGroup.IPE_ref
               ' A reference is skipped silently if its uuid is not in the plan dictionary or its
               ' entry is not an IPE_Geometric. A uuid listed twice adds two presenters, one per
               ' reference.
               If IppDMSPlan.IPEGeometricDict.ContainsKey(oIPEReferencing.uuid) Then
                  If TypeOf IppDMSPlan.IPEGeometricDict(oIPEReferencing.uuid) Is IPE_Geometric Then
                     IppDMSFeatureList.Add(New ClsIppDMSFeaturePresenter(IppDMSPlan.IPEGeometricDict(oIPEReferencing.uuid)))
                  End If
               End If
            Next
         End If
         ' The ObservableCollection constructor copies the list, so presenters added to
         ' IppDMSFeatureList after construction do not appear in IppDMSFeaturesView.
         _IppDMSFeatureListView = New ObservableCollection(Of ClsIppDMSFeaturePresenter)(IppDMSFeatureList)
         ' The default view of a list source is a ListCollectionView, which supports
         ' SortDescriptions. Items are ordered ascending by the CSVFeatureName property of each
         ' presenter.
         _IppDMSFeaturesView = TryCast(CollectionViewSource.GetDefaultView(_IppDMSFeatureListView), ListCollectionView)
         IppDMSFeaturesView.SortDescriptions.Clear()
         IppDMSFeaturesView.SortDescriptions.Add(New SortDescription("CSVFeatureName", ListSortDirection.Ascending))
      Catch ex As Exception
         ' The exception is not rethrown: the message box request goes through the messenger, and
         ' the object keeps whatever fields were set before the failure.
         Dim sTitel As String = $"{ConstClassName} - Sub New()"
         Dim sMsg As String = $"{ex.Message}{Environment.NewLine}{Environment.NewLine}{FeatureAndOperationView.ID} - {FeatureAndOperationView.CSVFeature.ToString}"
         Dim VMMessage = New Common.BasisKlassen.Messages.SentMessagboxMessage(sMsg, sTitel, MessageBoxButton.OK, MessageBoxImage.Warning)
         WeakReferenceMessenger.Default.Send(VMMessage)
      End Try

   End Sub

   ''' <summary>
   ''' Read-only; assigned only in the constructor and Nothing if construction failed before that
   ''' point.
   ''' </summary>
   Public ReadOnly Property IppDMSFeaturesView As ListCollectionView
      Get
         Return _IppDMSFeaturesView
      End Get
   End Property

   Public Property IppDMSFeatureList As List(Of ClsIppDMSFeaturePresenter)
      Get
         Return _IppDMSFeatureList
      End Get
      Set(ByVal Value As List(Of ClsIppDMSFeaturePresenter))

         _IppDMSFeatureList = Value
      End Set
   End Property

   Public Property IppDMSGroupList As List(Of ClsIppDMSGroupFeaturePresenter)
      Get
         Return _IppDMSGroupList
      End Get
      Set(ByVal Value As List(Of ClsIppDMSGroupFeaturePresenter))

         _IppDMSGroupList = Value
      End Set
   End Property

   Public Property IPEGroup As IppDMSServiceLibraryNS.IppDmsNS.IPE_Group
      Get
         Return _IPEGroup
      End Get
      Set(ByVal Value As IppDMSServiceLibraryNS.IppDmsNS.IPE_Group)

         _IPEGroup = Value
      End Set
   End Property

   Public Property IPESurfacePoint As IppDMSServiceLibraryNS.IppDmsNS.IPE_SurfacePoint
      Get
         Return _IPESurfacePoint
      End Get
      Set(ByVal Value As IppDMSServiceLibraryNS.IppDmsNS.IPE_SurfacePoint)

         _IPESurfacePoint = Value
      End Set
   End Property

   Public Property IPEPoint As IppDMSServiceLibraryNS.IppDmsNS.IPE_Point
      Get
         Return _IPEPoint
      End Get
      Set(ByVal Value As IppDMSServiceLibraryNS.IppDmsNS.IPE_Point)

         _IPEPoint = Value
      End Set
   End Property

   Public Property IPEGeometric As IppDMSServiceLibraryNS.IppDmsNS.IPE_Geometric
      Get
         Return _IPEGeometric
      End Get
      Set(ByVal Value As IppDMSServiceLibraryNS.IppDmsNS.IPE_Geometric)

         _IPEGeometric = Value
      End Set
   End Property

   Public Property VM_IsChangeFeature As ViewModel_CSVFeature
      Get
         Return _VM_IsChangeFeature
      End Get
      Set(ByVal Value As ViewModel_CSVFeature)

         _VM_IsChangeFeature = Value
      End Set
   End Property

End Class
End Namespace
