' Builds a dockable pane that lists the section cut planes used by the feature and operation
' entries of an ESF view. The constructor takes the ESF view and the entry list, then reaches the
' workspace, the features view and the localization through the ESF view. UpdateSectionCutView
' runs once at construction and again each time the pane becomes selected. Each run gives every
' plane the entries that reference it and a SetID built from those entries' groups. It then drops
' duplicate planes by ID, renumbers the remaining IDs, publishes a collection view grouped by
' SetID and refreshes the ESF view's grid.
Option Strict On
Option Explicit On
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Media.Media3D
Imports AvalonDock.Layout
Imports Common
Imports Common.Localization.CSVConverterView.ViewModel
Imports Common.WpfCustomControlLib.CustomMessageBox
Imports CSVToPCDConverter_NS.Commands
Imports CSVToPCDConverter_NS.ViewModel
Imports PropertyDefinitions
Imports System.Windows.Data
Imports Common.MTObservableCollection
Imports CSVConverter.Viewmodel
Imports System.Windows.Media.Imaging

Namespace ViewModel
   Public Class SectionCutPlanesESFView
#Region "Implements Interface IAvalonPane"
      Implements AvalonDock.Presentation.ViewModel.IAvalonPane
      Implements INotifyPropertyChanged

      Public Property ContentId As String Implements AvalonDock.Presentation.ViewModel.IAvalonPane.ContentId

      <Browsable(False)>
      Public Overridable Property IconSource As System.Windows.Media.ImageSource Implements AvalonDock.Presentation.ViewModel.IAvalonPane.IconSource
         Get
            Return _IconSource
         End Get
         Set(value As System.Windows.Media.ImageSource)
            _IconSource = value
            OnPropertyChanged("IconSource")
         End Set
      End Property
      Protected _IconSource As System.Windows.Media.ImageSource

      <Browsable(False)>
      Public Overridable Property IsSelected As Boolean Implements AvalonDock.Presentation.ViewModel.IAvalonPane.IsSelected
         Get
            Return _IsSelected
         End Get
         Set(value As Boolean)
            _IsSelected = value

            ' Selecting the pane rebuilds the plane list, so the grid reflects the current entry
            ' list each time the tab is chosen.
            If value Then
               UpdateSectionCutView()
            End If

            OnPropertyChanged("IsSelected")
         End Set
      End Property
      Protected _IsSelected As Boolean

      <Browsable(False)>
      Public Overridable Property IsActive As Boolean Implements AvalonDock.Presentation.ViewModel.IAvalonPane.IsActive
         Get
            Return _IsActive
         End Get
         Set(value As Boolean)
            _IsActive = value
            OnPropertyChanged("IsActive")
         End Set
      End Property
      Protected _IsActive As Boolean

      <Browsable(False)>
      Public Overridable Property Title As String Implements AvalonDock.Presentation.ViewModel.IAvalonPane.Title
         Get
            Return _Title
         End Get
         Set(value As String)
            _Title = value
            OnPropertyChanged("Title")
         End Set
      End Property
      ''' <summary>
      ''' Default caption only; the constructor replaces it with a localized title.
      ''' </summary>
      Protected _Title As String = "Prüfplan"

      Public Property CanClose As Boolean Implements AvalonDock.Presentation.ViewModel.IAvalonPane.CanClose
         Get
            Return _CanClose
         End Get
         Set(value As Boolean)
            _CanClose = value
            OnPropertyChanged("CanClose")
         End Set
      End Property
      ''' <summary>
      ''' Closing is off by default; the constructor turns it on for this pane.
      ''' </summary>
      Private _CanClose As Boolean = False

      <Browsable(False)>
      Public Overridable Property IsVisible As Boolean Implements AvalonDock.Presentation.ViewModel.IAvalonPane.IsVisible
         Get
            Return _IsVisible
         End Get
         Set(value As Boolean)
            _IsVisible = value
            OnPropertyChanged("IsVisible")
         End Set
      End Property
      Protected _IsVisible As Boolean = False


      Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

      ''' <summary>
      ''' Bindings match on the name string, so callers must pass the exact property name.
      ''' </summary>
      Protected Overridable Sub OnPropertyChanged(ByVal propertyName As String)
         RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
      End Sub
#End Region ' Implements Interface IAvalonPane
      Private VM_CSVSettings As ViewModel_Settings

      ''' <summary>
      ''' Needs _ESFView.WorkspaceView and its VM_CSVFeatures to be set. Any exception is shown in a
      ''' message box instead of thrown, which can leave later properties unset.
      ''' </summary>
      Public Sub New(ByVal _ESFView As ViewModel_ESF, _FeatureAndOperationWithSectionCutPlaneList As List(Of ViewModel_FeatureAndOperation))
         Dim MEthod As String = $"{ NameOf(SectionCutPlanesESFView)} - Sub New()"

         Try

            Me.FeatureAndOperationWithSectionCutPlaneList = _FeatureAndOperationWithSectionCutPlaneList
            Me.ESFView = _ESFView
            Me.WorkspaceView = Me.ESFView.WorkspaceView
            Me.CSVFeaturesView = Me.WorkspaceView.VM_CSVFeatures
            Me.Localize = Me.CSVFeaturesView.Localize
            ' Pack URI loading the icon from the CSVToPCDConverter assembly's resources.
            Me.IconSource = New BitmapImage(New Uri("pack://application:,,,/CSVToPCDConverter;component/Images/Section_Cut_Planes.png"))
            Me.Title = $"{Localize.MenuItems.MenuItem_SectionCutPlanes} ESF"
            Me.CanClose = True

            UpdateSectionCutView()

         Catch ex As Exception
            Show(ex.Message, MEthod, MessageBoxButton.OK, MessageBoxImage.Warning)
         End Try

      End Sub

      Public Property ESFView As ViewModel_ESF
      Public Property WorkspaceView As ViewModel_Workspace
      Public Property CSVFeaturesView As ViewModel_CSVFeatures
      Public Property CollectionView_SectionCutPlanes As ListCollectionView
      Public Property FeatureAndOperationWithSectionCutPlaneList As List(Of ViewModel_FeatureAndOperation)

      Private _SelectedItem As ViewModel_CSVFeature
      Public Property SelectedItem As ViewModel_CSVFeature
         Get
            Return _SelectedItem
         End Get
         Set(value As ViewModel_CSVFeature)
            _SelectedItem = value
            OnPropertyChanged("SelectedItem")
         End Set
      End Property
      ''' <summary>
      ''' Passes the settings through from the features view, so it depends on CSVFeaturesView being
      ''' set.
      ''' </summary>
      Public ReadOnly Property DatagridSettingsView As DatagridSettingsView
         Get
            Return CSVFeaturesView.DatagridSettingsView
         End Get
      End Property
      Public Property Localize As LocalizeCSV

      ''' <summary>
      ''' Returns True when all steps complete and False after any exception, which is shown to the
      ''' user rather than thrown.
      ''' </summary>
      Public Function UpdateSectionCutView() As Boolean
         Dim Method As String = $"{NameOf(SectionCutPlanesESFView)} - {NameOf(UpdateSectionCutView)}"
         Dim RetVal As Boolean = False

         Try

            ' One description instance groups both the per-plane reference views and the final
            ' plane view by SetID.
            Dim PrGrDescription_SetID As New PropertyGroupDescription("SetID")
            ' Holds one item per entry, so a plane shared by three entries appears three times
            ' here; duplicates are removed further down.
            Dim AllSectionCutPlanes As List(Of ViewModel_CSVFeature) = (From x As ViewModel_FeatureAndOperation In Me.FeatureAndOperationWithSectionCutPlaneList Select x.VM_SectionCutPlane).ToList
            For Each SectionCutPlane As ViewModel_CSVFeature In AllSectionCutPlanes
               ' Entries are matched by plane ID, not by object, so separate plane objects with
               ' equal IDs share one reference list.
               Dim SectionCutPlaneIsReferencedByList As List(Of ViewModel_FeatureAndOperation) = (From x As ViewModel_FeatureAndOperation In Me.FeatureAndOperationWithSectionCutPlaneList Where String.Equals(x.VM_SectionCutPlane.ID, SectionCutPlane.ID)).ToList
               SectionCutPlane.SectionCutPlaneIsReferencedByList = SectionCutPlaneIsReferencedByList
               SectionCutPlane.LCVSectionCutPlaneIsReferencedBy = New ListCollectionView(SectionCutPlaneIsReferencedByList)
               SectionCutPlane.LCVSectionCutPlaneIsReferencedBy.GroupDescriptions.Add(PrGrDescription_SetID)

               ' Example: entries with SetIDs "A" and "B" form two groups and give "PLN_PLANE".
               ' Entries all with "A" give "PLN_PLANE_A". With no groups, SetID stays unchanged.
               If SectionCutPlane.LCVSectionCutPlaneIsReferencedBy.Groups.Count > 1 Then
                  SectionCutPlane.SetID = "PLN_PLANE"
               ElseIf SectionCutPlane.LCVSectionCutPlaneIsReferencedBy.Groups.Count = 1 Then
                  Dim CollectionViewGroup = CType(SectionCutPlane.LCVSectionCutPlaneIsReferencedBy.Groups.Item(0), CollectionViewGroup)
                  ' An empty or missing SetID on the referencing entries yields the plain
                  ' "PLN_PLANE" instead of a trailing underscore.
                  If String.IsNullOrEmpty(CStr(CollectionViewGroup.Name)) Then
                     SectionCutPlane.SetID = "PLN_PLANE"
                  Else
                     SectionCutPlane.SetID = $"PLN_PLANE_{CollectionViewGroup.Name}"
                  End If
               End If
            Next

            ' Die doppelt vorhandenen Sectionplanes löschen
            Dim AllDistinctSectionCutPlanes As List(Of ViewModel_CSVFeature) = (From y In AllSectionCutPlanes Group By y.ID Into Group Select Group.First).ToList
            ' Group By keeps the first plane object per ID in list order. The first of those
            ' becomes the selected item.
            If AllDistinctSectionCutPlanes.Count > 0 Then
               Me.SelectedItem = AllDistinctSectionCutPlanes.First
            End If

            For Each SectionCutPlane As ViewModel_CSVFeature In AllDistinctSectionCutPlanes
               ' Numbering follows list position starting at 1. Example: the third plane with ID
               ' "PLN01xyz" gives "0003", and its left five characters give "PLN01", so the new ID
               ' is "PLN010003_____".
               Dim k As Integer = AllDistinctSectionCutPlanes.IndexOf(SectionCutPlane) + 1
               Dim SPID_number As String = k.ToString("D4")
               Dim leftText As String = Left(SectionCutPlane.ID, 5)
               ' Renaming happens after duplicates are removed and changes the shared plane
               ' objects themselves, so entries pointing at them show the new ID.
               SectionCutPlane.ID = $"{leftText}{SPID_number}_____"
            Next
            ' A new view replaces the previous one on every run. An auto-property raises no change
            ' event, which is why the notification below is sent by hand.
            Me.CollectionView_SectionCutPlanes = New ListCollectionView(AllDistinctSectionCutPlanes)
            Me.CollectionView_SectionCutPlanes.GroupDescriptions.Add(PrGrDescription_SetID)
            OnPropertyChanged("CollectionView_SectionCutPlanes")
            ' Re-reads the ESF grid so the new IDs and SetIDs set above become visible there.
            Me.ESFView.CollectionView_FeatureAndOperation.Refresh()

            RetVal = True
         Catch ex As Exception
            Show(ex.Message, Method, MessageBoxButton.OK, MessageBoxImage.Warning)
         End Try

         Return RetVal
      End Function

   End Class
End Namespace
