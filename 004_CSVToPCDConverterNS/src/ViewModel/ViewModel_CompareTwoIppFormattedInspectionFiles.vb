Imports System.ComponentModel
Imports System.Globalization
Imports System.Threading
Imports System.Windows.Data
Imports System.Windows.Media
Imports Common.CommonEnumerations
Imports Common.Localization.CSVConverterView.ViewModel
Imports Common.Presentation.StatusBarViewModel
Imports CSVToPCDConverter_NS.ViewModel.Services

Namespace ViewModel

    Partial Public Class ViewModel_CompareTwoIppFormattedInspectionFiles
        Implements INotifyPropertyChanged, AvalonDock.Presentation.ViewModel.IAvalonAnchorable, IDisposable

#Region "Service references"

        ''' <summary>
        ''' The user dialog service. Defaults to <see cref="MessageBoxUserDialogService"/> for WPF.
        ''' Replace by setting to your own implementation if using a different UI framework.
        ''' </summary>
        Private Shared s_dialogService As IUserDialogService = New MessageBoxUserDialogService()

        ''' <summary>
        ''' The file dialog service. Defaults to <see cref="CommonFileDialogService"/> (Windows API Code Pack).
        ''' Replace by setting to your own implementation if using a different UI framework.
        ''' </summary>
        Private Shared s_fileDialogService As IFileDialogService = New CommonFileDialogService()

        ''' <summary>
        ''' The localization service. Defaults to <see cref="ResxLocalizationService"/> for WPF.
        ''' Replace by setting to your own implementation if using a different UI framework.
        ''' </summary>
        Private Shared s_localizationService As ILocalizationService = New ResxLocalizationService()

        ''' <summary>
        ''' The UI dispatcher service. Defaults to <see cref="WpfUIDispatcherService"/> for WPF.
        ''' Replace by setting to your own implementation if using a different UI framework.
        ''' </summary>
        Private Shared s_uiDispatcherService As IUIDispatcherService = New WpfUIDispatcherService()

        ''' <summary>
        ''' Sets the user dialog service used for error/information/confirmation dialogs.
        ''' Call this before any ViewModel is instantiated.
        ''' </summary>
        Public Shared Sub SetDialogService(ByVal dialogService As IUserDialogService)
            ' Passing Nothing throws ArgumentNullException and leaves the current service in
            ' place, so the shared field is never set to Nothing through this setter.
            ArgumentNullException.ThrowIfNull(dialogService, NameOf(dialogService))
            ' The field is shared by every instance, so the new service applies to all of them at
            ' once. Culture subscriptions made earlier stay on the service that was captured when
            ' they were made.
            s_dialogService = dialogService
        End Sub

        ''' <summary>
        ''' Sets the file dialog service used for folder/file selection.
        ''' Call this before any ViewModel is instantiated.
        ''' </summary>
        Public Shared Sub SetFileDialogService(ByVal fileDialogService As IFileDialogService)
            ArgumentNullException.ThrowIfNull(fileDialogService, NameOf(fileDialogService))
            s_fileDialogService = fileDialogService
        End Sub

        ''' <summary>
        ''' Sets the localization service used for dynamic title/status text updates.
        ''' Call this before any ViewModel is instantiated.
        ''' </summary>
        Public Shared Sub SetLocalizationService(ByVal localizationService As ILocalizationService)
            ArgumentNullException.ThrowIfNull(localizationService, NameOf(localizationService))
            s_localizationService = localizationService
        End Sub

        ''' <summary>
        ''' Sets the UI dispatcher service used for thread-safe UI updates.
        ''' Call this before any ViewModel is instantiated.
        ''' </summary>
        Public Shared Sub SetUIDispatcherService(ByVal uiDispatcherService As IUIDispatcherService)
            ArgumentNullException.ThrowIfNull(uiDispatcherService, NameOf(uiDispatcherService))
            s_uiDispatcherService = uiDispatcherService
        End Sub

#End Region

#Region "Locale changed support"

        ''' <summary>
        ''' This holds the service this instance actually subscribed to. Dispose unsubscribes from
        ''' it, so replacing the shared service later cannot leave the handler attached to the old
        ''' one.
        ''' </summary>
        Private _localizationService As ILocalizationService
        Private _localizationSubscribed As Boolean

        ' Guards against double-disposal
        Private _disposed As Boolean

        ''' <summary>
        ''' Stores the operation type for use during localization updates.
        ''' </summary>
        Private _operation As ENUM_OPERATION = ENUM_OPERATION.NONE

        ''' <summary>
        ''' Subscribes to the <see cref="ILocalizationService.CultureChanged"/> event so that
        ''' <see cref="RefreshLocalizedStrings"/> is called automatically on every language change.
        ''' Call this once after <see cref="s_localizationService"/> is set.
        ''' </summary>
        Private Sub SubscribeLocalization()
            ' Repeated calls attach the handler only once. A second AddHandler would run
            ' RefreshLocalizedStrings twice on every culture change.
            If _localizationSubscribed Then Return
            _localizationService = s_localizationService
            If _localizationService IsNot Nothing Then
                AddHandler _localizationService.CultureChanged, AddressOf OnCultureChanged
                _localizationSubscribed = True
            End If
        End Sub

        ''' <summary>
        ''' Raised on the UI thread by <see cref="ILocalizationService.CultureChanged"/>.
        ''' Delegates to <see cref="RefreshLocalizedStrings"/>.
        ''' </summary>
        Private Sub OnCultureChanged(ByVal sender As Object, ByVal e As EventArgs)
            RefreshLocalizedStrings()
        End Sub

        ''' <summary>
        ''' Re-resolves all Title using the current UI culture.
        ''' Called automatically on every <see cref="ILocalizationService.CultureChanged"/> event.
        ''' </summary>
        Private Sub RefreshLocalizedStrings()
            ' For an instance built with the parameterless constructor, _operation is still NONE.
            ' BuildLocalizedTitle then returns the current Title unchanged.
            Title = BuildLocalizedTitle(_operation)
            OnPropertyChanged(NameOf(Title))
        End Sub

        ''' <summary>
        ''' Returns the localised Title for the given file-comparison operation.
        ''' </summary>
        Friend Function BuildLocalizedTitle(ByVal operation As ENUM_OPERATION) As String

            Dim compareFilesText As String = s_localizationService.GetString("CompareFiles_Text")

            Select Case operation

                Case ENUM_OPERATION.S_COMPAREIPPTWOFILES

                    ' Every "..." in the menu header is removed. For example, "Compare Files" and
                    ' "Compare two files..." give "Compare Files (Compare two files)".
                    Return String.Format(CultureInfo.CurrentCulture, "{0} ({1})", compareFilesText, s_localizationService.GetString("MenuItem_CompareTwoExternalFiles_Header").Replace("...", ""))

                Case ENUM_OPERATION.S_COMPAREIPPEXTINT

                    Return String.Format(CultureInfo.CurrentCulture, "{0} ({1})", compareFilesText, s_localizationService.GetString("MenuItem_CompareExternalWithInternalFiles_Header").Replace("...", ""))

                Case Else
                    ' NONE and any other operation keep whatever Title is set, which is Nothing if
                    ' none was ever set.
                    Return Title

            End Select

        End Function

#End Region

#Region "Constructor"

        ''' <summary>
        ''' Releases all resources held by this ViewModel, including the localization service subscription.
        ''' Call when this ViewModel is removed from the AvalonDock layout.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            ' A second call returns at once, because _disposed is set before the handler is
            ' removed.
            If _disposed Then Return
            _disposed = True
            If _localizationSubscribed AndAlso _localizationService IsNot Nothing Then
                ' The shared service outlives this instance. While the handler stays attached, the
                ' service keeps this ViewModel reachable and keeps rewriting its Title.
                RemoveHandler _localizationService.CultureChanged, AddressOf OnCultureChanged
                _localizationSubscribed = False
            End If
            GC.SuppressFinalize(Me)
        End Sub

        ''' <summary>
        ''' Initialisiert die Instanz der ViewModel_CompareTwoIppFormattedInspectionFiles - Klasse.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Initialisiert die Instanz der ViewModel_CompareTwoIppFormattedInspectionFiles - Klasse.
        ''' </summary>
        Public Sub New(ByRef _VM_CSVFeatures As ViewModel_CSVFeatures, ByVal Operation As ENUM_OPERATION)

            ' This text is used as the caption of the error dialog.
            Dim asSender As String = String.Format(CultureInfo.CurrentCulture, "{0} - {1}",
                                                       NameOf(ViewModel_CompareTwoIppFormattedInspectionFiles), "Sub New()")

            Try
                '--> Spezifisches ParameterMapping
                Me.CSVFeaturesPresenter = _VM_CSVFeatures

                ' _VM_CSVFeatures and its VM_MainWindow must not be Nothing. Otherwise the
                ' exception is only shown, and i_VM_MainWindow and i_VM_StatusBar stay Nothing for
                ' the rest of the instance's life.
                Me.i_VM_MainWindow = Me.CSVFeaturesPresenter.VM_MainWindow
                Me.i_VM_StatusBar = Me.i_VM_MainWindow.VM_StatusBar

                '--> Subscribe to live locale changes
                SubscribeLocalization()

                ' The operation is stored so that later culture changes rebuild the title for the
                ' same operation.
                _operation = Operation

                Select Case Operation

                    Case ENUM_OPERATION.S_COMPAREIPPTWOFILES, ENUM_OPERATION.S_COMPAREIPPEXTINT
                        Title = BuildLocalizedTitle(Operation)

                    Case Else
                        ' An unsupported operation ends here after the instance has already
                        ' subscribed to culture changes. It still needs Dispose.
                        Throw New Exception("Not yet supported operation type: " & Operation.ToString)
                End Select

                '--> Alle Instanzen vom Typ AvalonDock.Presentation.ViewModel.IAvalonAnchorable, die ich in AvalonDock anzeigen möchte, müssen
                '    auf 'IsSelected = True'  gesetzt werden.
                Me.IsSelected = True

                '--> Wird als ViewModel-Verweis auf ein Icon in AvalonDock bzw. anderen Fenstertools anzeigt.
                Dim SourceConverter As New ImageSourceConverter()
                ' TryCast gives Nothing if the converter returns anything that is not an
                ' ImageSource.
                Me.IconSource = TryCast(SourceConverter.ConvertFromInvariantString("pack://application:,,,/Images/Compare.png"), ImageSource)
                ' Frozen, because the CSV import builds this view model on a pool thread and the
                ' pane shows the icon on the UI thread.
                Me.IconSource?.Freeze()

            Catch exc As Exception
                ' Constructor errors are only shown, never rethrown, so the caller always receives
                ' an instance.
                s_dialogService.ShowError(exc.Message, asSender)
            End Try

        End Sub

#End Region

#Region "Properties"

        Private _FilterString As String
        ''' <summary>
        ''' Gets/sets the filter string and refreshes both views.
        ''' </summary>
        Public Property FilterString As String
            Get
                Return _FilterString
            End Get
            Set(ByVal value As String)
                ' Refresh re-runs the current Filter and CustomSort on both views. Both views
                ' exist only after CompareFilesAsync has finished; before that the setter throws.
                _FilterString = value
                OnPropertyChanged(NameOf(FilterString))
                CType(InspectionFileOneView.PropertiesForCompareListCollectionView, CollectionView).Refresh()
                CType(InspectionFileTwoView.PropertiesForCompareListCollectionView, CollectionView).Refresh()
            End Set
        End Property

        ''' <summary>
        ''' Starts empty. CompareFilesAsync needs exactly two entries: entry 0 becomes the left list
        ''' and entry 1 the right list.
        ''' </summary>
        Private _InspectionFilesToCompareList As List(Of ViewModel_InspectionFileToCompare) = New List(Of ViewModel_InspectionFileToCompare)
        ''' <summary>
        ''' Gets/sets the file paths to the inspection files to compare.
        ''' </summary>
        Public Property InspectionFilesToCompareList As List(Of ViewModel_InspectionFileToCompare)
            Get
                Return _InspectionFilesToCompareList
            End Get
            Set(ByVal value As List(Of ViewModel_InspectionFileToCompare))
                _InspectionFilesToCompareList = value
            End Set
        End Property

        Private _InspectionFileOneView As ViewModel_InspectionFileToCompare
        ''' <summary>
        ''' Gets/sets the first instance of the ViewModel_InspectionFileToCompare class.
        ''' </summary>
        Public Property InspectionFileOneView As ViewModel_InspectionFileToCompare
            Get
                Return _InspectionFileOneView
            End Get
            Set(ByVal value As ViewModel_InspectionFileToCompare)
                _InspectionFileOneView = value
            End Set
        End Property

        Private _InspectionFileTwoView As ViewModel_InspectionFileToCompare
        ''' <summary>
        ''' Gets/sets the second instance of the ViewModel_InspectionFileToCompare class.
        ''' </summary>
        Public Property InspectionFileTwoView As ViewModel_InspectionFileToCompare
            Get
                Return _InspectionFileTwoView
            End Get
            Set(ByVal value As ViewModel_InspectionFileToCompare)
                _InspectionFileTwoView = value
            End Set
        End Property

        Private _CSVFeaturesPresenter As ViewModel_CSVFeatures
        ''' <summary>
        ''' Gets/sets the parent ViewModel_CSVFeatures instance.
        ''' </summary>
        Public Property CSVFeaturesPresenter As ViewModel_CSVFeatures
            Get
                Return _CSVFeaturesPresenter
            End Get
            Set(value As ViewModel_CSVFeatures)
                _CSVFeaturesPresenter = value
            End Set
        End Property

        Public ReadOnly Property VM_Commands As ViewModel_Commands
            Get
                ' CSVFeaturesPresenter must be set, otherwise this getter throws.
                Return Me.CSVFeaturesPresenter.VM_Commands
            End Get
        End Property

        Public ReadOnly Property Localize As LocalizeCSV
            Get
                Return Me.CSVFeaturesPresenter.Localize
            End Get
        End Property

        Private _SelectedIndex As Integer
        ''' <summary>
        ''' Gets/sets the sync property which is needed to sync correctly the scroll offset of the two listviews.
        ''' </summary>
        Public Property SelectedIndex As Integer
            Get
                Return _SelectedIndex
            End Get
            Set(ByVal value As Integer)
                ' value indexes the underlying collections in insertion order, not the sorted or
                ' filtered views. Both collections hold a pair at the same position, so one index
                ' selects matching features. If the index is out of range for either collection,
                ' this throws and _SelectedIndex keeps its old value.
                Me.InspectionFileOneView.SelectedItem = Me.InspectionFileOneView.PropertiesForCompareObservableCollectionView.Item(value)
                Me.InspectionFileTwoView.SelectedItem = Me.InspectionFileTwoView.PropertiesForCompareObservableCollectionView.Item(value)
                _SelectedIndex = value
                OnPropertyChanged(NameOf(SelectedIndex))
            End Set
        End Property

        Private _SelectedInspectionFeaturesSortBy As ENUM_INSPECTIONFEATURES_SORTBY = ENUM_INSPECTIONFEATURES_SORTBY.INDEX_IN_FILE
        Public Property SelectedInspectionFeaturesSortBy As ENUM_INSPECTIONFEATURES_SORTBY
            Get
                Return _SelectedInspectionFeaturesSortBy
            End Get
            Set(value As ENUM_INSPECTIONFEATURES_SORTBY)
                _SelectedInspectionFeaturesSortBy = value
                ' UpdateView runs before the notification, so listeners see views that are already
                ' re-sorted.
                Me.UpdateView()
                OnPropertyChanged(NameOf(SelectedInspectionFeaturesSortBy))
            End Set
        End Property

        Private _SelectedInspectionFeaturesFilter As ENUM_INSPECTIONFEATURES_FILTER = ENUM_INSPECTIONFEATURES_FILTER.ALL
        Public Property SelectedInspectionFeaturesFilter As ENUM_INSPECTIONFEATURES_FILTER
            Get
                Return _SelectedInspectionFeaturesFilter
            End Get
            Set(value As ENUM_INSPECTIONFEATURES_FILTER)
                _SelectedInspectionFeaturesFilter = value
                Me.UpdateView()
                OnPropertyChanged(NameOf(SelectedInspectionFeaturesFilter))
            End Set
        End Property

#End Region

#Region "INotifyPropertyChanged"

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Protected Overridable Sub OnPropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub

#End Region

#Region "IAvalonAnchorable"

        Public Property ContentId As String Implements AvalonDock.Presentation.ViewModel.IAvalonAnchorable.ContentId

        Public Property IconSource As ImageSource Implements AvalonDock.Presentation.ViewModel.IAvalonAnchorable.IconSource

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _IsSelected As Boolean
        Public Property IsSelected As Boolean Implements AvalonDock.Presentation.ViewModel.IAvalonAnchorable.IsSelected
            Get
                Return _IsSelected
            End Get
            Set(value As Boolean)
                _IsSelected = value
                OnPropertyChanged(NameOf(IsSelected))
            End Set
        End Property

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _IsActive As Boolean
        Public Property IsActive As Boolean Implements AvalonDock.Presentation.ViewModel.IAvalonAnchorable.IsActive
            Get
                Return _IsActive
            End Get
            Set(value As Boolean)
                _IsActive = value
                OnPropertyChanged(NameOf(IsActive))
            End Set
        End Property

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _Title As String
        Public Property Title As String Implements AvalonDock.Presentation.ViewModel.IAvalonAnchorable.Title
            Get
                Return _Title
            End Get
            Set(value As String)
                _Title = value
                OnPropertyChanged(NameOf(Title))
            End Set
        End Property

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _CanClose As Boolean = True
        Public Property CanClose As Boolean Implements AvalonDock.Presentation.ViewModel.IAvalonAnchorable.CanClose
            Get
                Return _CanClose
            End Get
            Set(value As Boolean)
                _CanClose = value
                OnPropertyChanged(NameOf(CanClose))
            End Set
        End Property

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _IsVisible As Boolean = False
        Public Property IsVisible As Boolean Implements AvalonDock.Presentation.ViewModel.IAvalonAnchorable.IsVisible
            Get
                Return _IsVisible
            End Get
            Set(value As Boolean)
                _IsVisible = value
                OnPropertyChanged(NameOf(IsVisible))
            End Set
        End Property

        Public Property CanHide As Boolean = True Implements AvalonDock.Presentation.ViewModel.IAvalonAnchorable.CanHide
        Public Property AutoHideMinWidth As Double Implements AvalonDock.Presentation.ViewModel.IAvalonAnchorable.AutoHideMinWidth
        Public Property AutoHideMinHeight As Double Implements AvalonDock.Presentation.ViewModel.IAvalonAnchorable.AutoHideMinHeight

#End Region

#Region "Methods"

        ''' <summary>
        ''' Applies the same sort and filter rules to both views, so row i of one list still pairs
        ''' with row i of the other. Until CompareFilesAsync has created the views, this shows an
        ''' error and returns False.
        ''' </summary>
        Public Function UpdateView() As Boolean
            Dim isOK As Boolean = False
            Dim asSender As String = String.Format(CultureInfo.CurrentCulture, "{0} - {1}",
                                             NameOf(ViewModel_CompareTwoIppFormattedInspectionFiles), NameOf(UpdateView))
            Try
                Select Case Me.SelectedInspectionFeaturesSortBy
                    Case ENUM_INSPECTIONFEATURES_SORTBY.INDEX_IN_FILE
                        ' Both sides sort by IndexInFileOneOrder. The two items of a pair share
                        ' that value, so both lists come out in the same order.
                        Me.InspectionFileOneView.PropertiesForCompareListCollectionView.CustomSort = New FeatureByIndexInFileOneSorter()
                        Me.InspectionFileTwoView.PropertiesForCompareListCollectionView.CustomSort = New FeatureByIndexInFileOneSorter()
                    Case ENUM_INSPECTIONFEATURES_SORTBY.FEATURE_ID
                        ' The two items of a pair share their Name, because a placeholder takes
                        ' the name of the present item. Sorting by name therefore keeps pairs
                        ' aligned as well.
                        Me.InspectionFileOneView.PropertiesForCompareListCollectionView.CustomSort = New FeatureByNameSorter()
                        Me.InspectionFileTwoView.PropertiesForCompareListCollectionView.CustomSort = New FeatureByNameSorter()
                End Select

                Select Case Me.SelectedInspectionFeaturesFilter
                    Case ENUM_INSPECTIONFEATURES_FILTER.ALL
                        ' ResetFilter accepts every item, so ALL shows every row.
                        Me.InspectionFileOneView.PropertiesForCompareListCollectionView.Filter = AddressOf ResetFilter
                        Me.InspectionFileTwoView.PropertiesForCompareListCollectionView.Filter = AddressOf ResetFilter
                    Case ENUM_INSPECTIONFEATURES_FILTER.CHANGES
                        ' The flags this filter reads are set equally on both items of a pair, so
                        ' both views keep the same rows.
                        Me.InspectionFileOneView.PropertiesForCompareListCollectionView.Filter = AddressOf Me.ChangeFeatureFilter
                        Me.InspectionFileTwoView.PropertiesForCompareListCollectionView.Filter = AddressOf Me.ChangeFeatureFilter
                End Select

                isOK = True

            Catch exc As Exception
                s_dialogService.ShowError(exc.Message, asSender)
            End Try

            Return isOK
        End Function

        ''' <summary>
        ''' Vergleicht zwei Propertywerte miteinander und setzt das Flag 'IsChangeGeoObjectDetail' bei Differenz auf 'True'.
        ''' </summary>
        ''' <param name="FeatureInListOne">Das erste (H1) der beiden zu vergleichenden Feature.</param>
        ''' <param name="FeatureInListTwo">Das zweite (H2) der beiden zu vergleichenden Feature.</param>
        Private Sub CompareTwoProperties(ByVal FeatureInListOne As ViewModel_PropertiesForCompare, ByVal FeatureInListTwo As ViewModel_PropertiesForCompare)

            Dim asSender As String = String.Format(CultureInfo.CurrentCulture, "{0} - {1}",
                                             NameOf(ViewModel_CompareTwoIppFormattedInspectionFiles), NameOf(CompareTwoProperties))
            Try
                '--> GeoObjectDetail-Attribut vergleichen!
                If Not String.Equals(FeatureInListOne.GeoObjectDetail.Trim.ToUpper, FeatureInListTwo.GeoObjectDetail.Trim.ToUpper) Then
                    ' Only GeoObjectDetail is compared. The comparison ignores leading and
                    ' trailing whitespace and case (current-culture ToUpper), so " abc" and "ABC "
                    ' count as equal. The flags are only ever set to True here, never cleared.
                    FeatureInListOne.IsChangeGeoObjectDetail = True
                    FeatureInListTwo.IsChangeGeoObjectDetail = True

                    FeatureInListOne.CompareStatus = ENUM_STATUS_COMPARE_INSPECTIONFILES.IS_PRESENT_BUT_DIFFERENCE_DETECTED
                    FeatureInListTwo.CompareStatus = ENUM_STATUS_COMPARE_INSPECTIONFILES.IS_PRESENT_BUT_DIFFERENCE_DETECTED
                End If

            Catch exc As Exception
                s_dialogService.ShowError(exc.Message, asSender)
            End Try

        End Sub

        Private Function ChangeFeatureFilter(ByVal item As Object) As Boolean
            Dim isOK As Boolean = False
            Dim asSender As String = String.Format(CultureInfo.CurrentCulture, "{0} - {1}",
                                             NameOf(ViewModel_CompareTwoIppFormattedInspectionFiles), NameOf(ChangeFeatureFilter))
            Try
                Dim Feature As ViewModel_PropertiesForCompare = TryCast(item, ViewModel_PropertiesForCompare)
                ' Keeps a row if it exists on one side only or if its detail differs. Or evaluates
                ' both operands. On any exception the error is shown and the item is hidden,
                ' because isOK stays False.
                isOK = (Feature.IsPresentOnlyInOneOfTheTwoLists = True) Or (Feature.CompareStatus = ENUM_STATUS_COMPARE_INSPECTIONFILES.IS_PRESENT_BUT_DIFFERENCE_DETECTED)

            Catch exc As Exception
                s_dialogService.ShowError(exc.Message, asSender)
            End Try
            Return isOK
        End Function

        Private Function ResetFilter(ByVal item As Object) As Boolean
            Dim isOK As Boolean = False
            Dim asSender As String = String.Format(CultureInfo.CurrentCulture, "{0} - {1}",
                                            NameOf(ViewModel_CompareTwoIppFormattedInspectionFiles), NameOf(ResetFilter))
            Try
                ' Accepts every item without inspecting it.
                isOK = True

            Catch exc As Exception
                s_dialogService.ShowError(exc.Message, asSender)
            End Try

            Return isOK
        End Function

#End Region

#Region "Classes"

        Public Class FeatureByNameSorter
            Implements IComparer

            Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
                Dim FeatureX As ViewModel_PropertiesForCompare = TryCast(x, ViewModel_PropertiesForCompare)
                Dim FeatureY As ViewModel_PropertiesForCompare = TryCast(y, ViewModel_PropertiesForCompare)

                ' String.CompareTo is culture-sensitive, so the order follows the current
                ' culture's rules rather than ordinal character codes.
                Return FeatureX.Name.CompareTo(FeatureY.Name)
            End Function
        End Class

        Public Class FeatureByIndexInFileOneSorter
            Implements IComparer

            Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
                Dim FeatureX As ViewModel_PropertiesForCompare = TryCast(x, ViewModel_PropertiesForCompare)
                Dim FeatureY As ViewModel_PropertiesForCompare = TryCast(y, ViewModel_PropertiesForCompare)

                ' IndexInFileOneOrder runs 1, 2, 3 … in merged-list order, one value per pair, so
                ' one ordering serves both lists.
                Return FeatureX.IndexInFileOneOrder.CompareTo(FeatureY.IndexInFileOneOrder)
            End Function
        End Class

#End Region

    End Class

End Namespace
