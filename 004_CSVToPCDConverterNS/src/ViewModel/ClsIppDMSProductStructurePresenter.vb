' Shows an I++ DMS product structure as a dockable pane. The constructor starts a BackgroundWorker
' that turns each single part and each assembly into a presenter object, and the completion
' handler wraps those presenters in ListCollectionViews for binding. The constructor pumps UI
' events until the worker is no longer busy, so it returns only once the build is done. While the
' build runs, the status bar shows indeterminate progress and the cursor is a wait cursor, and the
' completion handler's Finally block restores both. Dictionaries keyed by SystemID uuid let other
' code find presenters by part, by first feature, or by positioned part. Grid selection goes
' through Command_SelectionChanged, which refreshes a filtered view of the selected parts and
' passes it out through the shared SelectedItemsChangedEvent.
Imports System.ComponentModel
Imports System.Collections.ObjectModel

Imports AvalonDock.Layout
Imports AvalonDock.Layout.Serialization
Imports Xceed.Wpf.AvalonDock
Imports Common.BasisKlassen
Imports System.Collections.Concurrent

Imports Common.Helper.nRelayCommand
Imports CSVToPCDConverter_NS.ViewModel.Services
Imports System.Collections.Generic
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Media.Imaging
Imports CommunityToolkit.Mvvm.Messaging
Imports IppDMSServiceLibraryNS.IppDMSwh

Namespace ViewModel

    ''' <summary>
    ''' Title, IconSource, CanClose and OnPropertyChanged are not declared here and come from the
    ''' PaneViewModel base; the pane is built by the three-argument constructor.
    ''' </summary>
    Public Class ClsIppDMSProductStructurePresenter
        Inherits AvalonDock.Presentation.ViewModel.PaneViewModel

        Private Const ConstClassName As String = "ClsIppDMSProductStructurePresenter"

        Public Enum ENUM_PARTTYPE As Integer
            PART_SINGLE = 0
            PART_ASSEMBLY = 1
        End Enum

        ''' <summary>
        ''' Handlers receive the live filtered view of selected parts, not a list copied from it.
        ''' </summary>
        Public Delegate Sub SelectedItemsChangedDelegate(ByVal _LCVSelectedItems As ListCollectionView)

#Region " private variables "
        ''' <summary>
        ''' Read-only fields are assigned only in the three-argument constructor, so after the
        ''' parameterless constructor every one of them is Nothing.
        ''' </summary>
        Private ReadOnly ProductStructure As IppDMSServiceLibraryNS.IppDmsNS.ProductStructure
        Private ReadOnly CSVFeaturesPresenter As ViewModel_CSVFeatures
        Private ReadOnly WorkspacePresenter As ViewModel_Workspace
        Private ReadOnly ImportIppDms As ClsImportIppDms
        ''' <summary>
        ''' Created and started once per instance inside the constructor; its three handlers do the
        ''' work in two stages.
        ''' </summary>
        Private ReadOnly AsyncWorker As BackgroundWorker
        Private ReadOnly MainWindowPresenter As ViewModel_MainWindow
        Private ReadOnly StatusBarPresenter As Common.Presentation.StatusBarViewModel.ClsStatusBarPresenter
        ''' <summary>
        ''' Construction time; the completion handler subtracts its ticks from the current time to
        ''' measure how long the build took.
        ''' </summary>
        Private ReadOnly Date1 As Date
#End Region

        ''' <summary>
        ''' Shared, so handlers attach to the class rather than to one pane and receive the
        ''' selection view raised by any instance.
        ''' </summary>
        Public Shared Event SelectedItemsChangedEvent As SelectedItemsChangedDelegate

        Public ReadOnly Property FileInfoPresenter As ViewModel_FileInfo

        ''' <summary>
        ''' Maps each part's SystemID uuid to its presenter, for both single parts and assemblies;
        ''' TryAdd keeps the first presenter when a uuid repeats.
        ''' </summary>
        Public Property PartPresenterDictionary As ConcurrentDictionary(Of String, ClsIppDMSPartPresenter)

        ''' <summary>
        ''' Keyed only by the uuid of each single part's first feature, so assemblies and single
        ''' parts without features are absent.
        ''' </summary>
        Public Property PartPresenterByFeatureSystemIdDictionary As ConcurrentDictionary(Of String, ClsIppDMSPartPresenter)

        ''' <summary>
        ''' Uses the same keys as PositionedPartAssemblyDictionary, so one positioned-part uuid
        ''' looks up both the positioned part and the assembly presenter that contains it.
        ''' </summary>
        Public Property PositionedPartDictionary As ConcurrentDictionary(Of String, IppDMSServiceLibraryNS.IppDmsNS.PositionedPart)
        Public Property PositionedPartAssemblyDictionary As ConcurrentDictionary(Of String, ClsIppDMSPartAssemblyPresenter)
        Public IppDMSFeature As IppDMSServiceLibraryNS.IppDMSwh.IppDmsFeature
#Region " Observerable lists "
        Private _LCVPart As ListCollectionView

        ''' <summary>
        ''' Stays Nothing until RunWorkerCompleted builds it, and is then grouped by each
        ''' presenter's PartType.
        ''' </summary>
        Public Property LCVPart As ListCollectionView
            Get
                Return _LCVPart
            End Get
            Set(value As ListCollectionView)
                _LCVPart = value
                OnPropertyChanged("LCVPart")
            End Set
        End Property

        Private _LCVSelectedItems As ListCollectionView

        ''' <summary>
        ''' Its filter keeps presenters whose IsSelected is True, but a ListCollectionView applies
        ''' the filter only on refresh, so IsSelected changes show up only after
        ''' Command_SelectionChanged calls Refresh.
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

        Private _LCVPartSingle As ListCollectionView

        Public Property LCVPartSingle As ListCollectionView
            Get
                Return _LCVPartSingle
            End Get
            Set(value As ListCollectionView)
                _LCVPartSingle = value
                OnPropertyChanged("LCVPartSingle")
            End Set
        End Property

        Private _LCVPartAssembly As ListCollectionView

        Public Property LCVPartAssembly As ListCollectionView
            Get
                Return _LCVPartAssembly
            End Get
            Set(value As ListCollectionView)
                _LCVPartAssembly = value
                OnPropertyChanged("LCVPartAssembly")
            End Set
        End Property

        ''' <summary>
        ''' The combined collection holds every single and assembly presenter in
        ''' ProductStructure.Part order; the two typed collections hold the same instances split by
        ''' kind.
        ''' </summary>
        Private ObserverablePartPresenters As ObservableCollection(Of ClsIppDMSPartPresenter)
        Private ObserverablePartSinglePresenters As ObservableCollection(Of ClsIppDMSPartSinglePresenter)
        Private ObserverablePartAssemblyPresenters As ObservableCollection(Of ClsIppDMSPartAssemblyPresenter)

        Private _Version As String
        Public Property Version As String
            Get
                Return _Version
            End Get
            Set(value As String)
                _Version = value
                OnPropertyChanged("Version")
            End Set
        End Property

        Private _IsSinglePart As Boolean = False
        ''' <summary>
        ''' DoWork sets this to True only when the structure has exactly one part, and nothing shown
        ''' sets it back to False.
        ''' </summary>
        Public Property IsSinglePart As Boolean
            Get
                Return _IsSinglePart
            End Get
            Set(value As Boolean)
                _IsSinglePart = value
                OnPropertyChanged("IsSinglePart")
            End Set
        End Property

        Private _SelectedPart As ClsIppDMSPartPresenter
        Public Property SelectedPart As ClsIppDMSPartPresenter
            Get
                Return _SelectedPart
            End Get
            Set(value As ClsIppDMSPartPresenter)
                _SelectedPart = value
                OnPropertyChanged("SelectedPart")
            End Set
        End Property

        Private _SelectedIndex As Integer
        Public Property SelectedIndex As Integer
            Get
                Return _SelectedIndex
            End Get
            Set(value As Integer)
                _SelectedIndex = value
                OnPropertyChanged("SelectedIndex")
            End Set
        End Property

#End Region

#Region "Dialogs"

        Protected _Command_SelectionChanged As RelayCommand(Of System.Windows.Controls.SelectionChangedEventArgs)
        Public ReadOnly Property Command_SelectionChanged() As RelayCommand(Of System.Windows.Controls.SelectionChangedEventArgs)
            Get
                ' The command is created on first read and cached, so every binding shares one
                ' instance; its CanExecute always returns True.
                If _Command_SelectionChanged Is Nothing Then
                    _Command_SelectionChanged = New RelayCommand(Of System.Windows.Controls.SelectionChangedEventArgs)(Sub(e As Windows.Controls.SelectionChangedEventArgs)
                                                                                                                           Dim MyMethodName As String = String.Format("{0} - {1}", ConstClassName, "Command_SelectionChanged")
                                                                                                                           Try
                                                                                                                               ' Re-evaluates the IsSelected filter so the view
                                                                                                                               ' matches the grid's current selection before it is
                                                                                                                               ' handed out.
                                                                                                                               LCVSelectedItems.Refresh()
                                                                                                                               Dim Dummy = LCVSelectedItems.Count
                                                                                                                               ' Passes the view object itself, so subscribers that
                                                                                                                               ' keep it see later refreshes too.
                                                                                                                               RaiseEvent SelectedItemsChangedEvent(LCVSelectedItems)

                                                                                                                           Catch ex As Exception
                                                                                                                               Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, MyMethodName, MessageBoxButton.OK, MessageBoxImage.Warning)
                                                                                                                           End Try
                                                                                                                       End Sub, Function() True)
                End If
                Return _Command_SelectionChanged
            End Get
        End Property

        Protected _Command_Loaded As RelayCommand(Of System.Windows.RoutedEventArgs)
        Public ReadOnly Property Command_Loaded() As RelayCommand(Of System.Windows.RoutedEventArgs)
            Get
                If _Command_Loaded Is Nothing Then
                    _Command_Loaded = New RelayCommand(Of System.Windows.RoutedEventArgs)(Sub(e As Windows.RoutedEventArgs)
                                                                                              Dim MyMethodName As String = String.Format("{0} - {1}", ConstClassName, "_Command_Loaded")
                                                                                              Try
                                                                                                  Dim TempDatagrid As DataGrid = TryCast(e.Source, DataGrid)
                                                                                                  ' Auto-selection happens only when nothing is
                                                                                                  ' selected yet, so an existing selection is kept;
                                                                                                  ' item 0 is the first row in the grid's own order,
                                                                                                  ' which may differ from the source order.
                                                                                                  If SelectedPart Is Nothing AndAlso TempDatagrid IsNot Nothing AndAlso TempDatagrid.Items.Count > 0 Then
                                                                                                      Dim item = TryCast(TempDatagrid.Items(0), ClsIppDMSPartPresenter)
                                                                                                      If item IsNot Nothing Then
                                                                                                          ' Set, clear, set raises three SelectedPart
                                                                                                          ' notifications, so bindings always see a change
                                                                                                          ' from Nothing to the item, even if they already
                                                                                                          ' held it.
                                                                                                          SelectedPart = item
                                                                                                          SelectedPart = Nothing
                                                                                                          SelectedPart = item
                                                                                                      End If
                                                                                                  End If

                                                                                              Catch ex As Exception
                                                                                                  Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, MyMethodName, MessageBoxButton.OK, MessageBoxImage.Warning)
                                                                                              End Try
                                                                                          End Sub, Function() True)
                End If
                Return _Command_Loaded
            End Get
        End Property

        Protected _Command_CloseDocument As RelayCommand
        Public ReadOnly Property Command_CloseDocument() As RelayCommand
            Get
                ' The name is rebuilt on every read of the property, but only the lambda created
                ' on the first read keeps it.
                Dim MyMethodName As String = String.Format("{0}- {1}", ConstClassName, "Command_CloseDocument")
                If _Command_CloseDocument Is Nothing Then
                    _Command_CloseDocument = New RelayCommand(Sub()
                                                                  Try
                                                                      ' Removes this pane from the workspace's file list;
                                                                      ' after the parameterless constructor
                                                                      ' WorkspacePresenter is Nothing, so the
                                                                      ' null-conditional call does nothing.
                                                                      WorkspacePresenter?._files.Remove(Me)
                                                                  Catch ex As Exception
                                                                      Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, MyMethodName, MessageBoxButton.OK, MessageBoxImage.Warning)
                                                                  End Try
                                                              End Sub, Function() True)
                End If
                Return _Command_CloseDocument
            End Get
        End Property


#End Region 'Dialogs

        ''' <summary>
        ''' Starts no worker and leaves every read-only field, collection and dictionary as Nothing.
        ''' </summary>
        Public Sub New()

        End Sub

        ''' <summary>
        ''' The steps run in this order: store the model and its presenters, set up the pane and
        ''' status bar, start the worker, then block while pumping events until the worker is done.
        ''' </summary>
        Public Sub New(ByVal _ProductStructure As IppDMSServiceLibraryNS.IppDmsNS.ProductStructure, ByVal _FileName As String, _ImportIppDms As ClsImportIppDms)
            Try
                ProductStructure = _ProductStructure
                ImportIppDms = _ImportIppDms
                ' Each presenter is reached through the one before it, so a Nothing anywhere in
                ' the chain throws, skips the rest of the setup, and is reported in the Catch
                ' block.
                CSVFeaturesPresenter = ImportIppDms.CSVFeaturesPresenter
                WorkspacePresenter = CSVFeaturesPresenter.VM_AvalonWorkspace
                _FileInfoPresenter = New ViewModel_FileInfo(_FileName, CSVFeaturesPresenter)
                MainWindowPresenter = CSVFeaturesPresenter.VM_MainWindow
                StatusBarPresenter = MainWindowPresenter.VM_StatusBar

                AsyncWorker = New BackgroundWorker
                Date1 = DateTime.Now

                Title = "I++DMS ProductStructure"

                IconSource = New BitmapImage(New Uri("pack://application:,,,/CSVToPCDConverter;component/Images/ProductStructure.png"))
                CanClose = True

                ' The status bar stays indeterminate and visible until the Finally block in
                ' BwAsync_RunWorkerCompleted resets it.
                StatusBarPresenter.ProgressBar.IsIndeterminate = True
                StatusBarPresenter.ProgressBar.Maximum = 100
                StatusBarPresenter.ProgressBar.Visibility = Visibility.Visible
                StatusBarPresenter.Hauptaktivität.Text = CSVFeaturesPresenter.Localize.Activity.Activity_Ready
                MainWindowPresenter.Cursor = Cursors.Wait


                ' The handlers are attached before RunWorkerAsync so no event is missed, and
                ' WorkerReportsProgress must be True or ReportProgress throws.
                AddHandler AsyncWorker.ProgressChanged, AddressOf BwAsync_ProgressChanged
                AddHandler AsyncWorker.RunWorkerCompleted, AddressOf BwAsync_RunWorkerCompleted
                AddHandler AsyncWorker.DoWork, AddressOf BwAsync_DoWork
                AsyncWorker.WorkerReportsProgress = True
                ' The worker was created a few lines earlier and is not busy yet, so the Else
                ' branch is the one that starts it.
                If AsyncWorker.IsBusy Then
                    AsyncWorker.CancelAsync()
                Else
                    MainWindowPresenter.Cursor = Cursors.Wait
                    AsyncWorker.RunWorkerAsync()
                End If

                ' loop to keep the UI responsive, when the BackGroundWOrker is doing his things
                If AsyncWorker IsNot Nothing Then
                    ' The constructor does not return while the worker reports itself busy, so
                    ' callers get a pane whose build has finished.
                    Do While AsyncWorker.IsBusy
                        PresenterServices.PumpEvents()
                    Loop
                End If

            Catch ex As Exception
                Dim MyMethodName As String
                MyMethodName = String.Format("{0} - Sub New(2)", ConstClassName)
                Dim errormessage As String = ex.Message
                Dim msg As Common.BasisKlassen.Messages.SentMessagboxMessage = New Common.BasisKlassen.Messages.SentMessagboxMessage(errormessage, MyMethodName, MessageBoxButton.OK, MessageBoxImage.Warning)
                ' Constructor errors are sent as a message through WeakReferenceMessenger for a
                ' registered recipient to show, rather than being shown here.
                WeakReferenceMessenger.Default.Send(Of Common.BasisKlassen.Messages.SentMessagboxMessage)(msg)
            End Try
        End Sub

        ''' <summary>
        ''' Runs on a worker thread and rebuilds every collection and dictionary from scratch before
        ''' filling them from ProductStructure.Part.
        ''' </summary>
        Private Sub BwAsync_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs)
            Dim MyMethodName As String = String.Format("{0} - {1}", "ClsImportIppDms", "BwAsync_DoWork")
            Try

                Version = ProductStructure.Version
                If ProductStructure.Part.Count = 1 Then
                    IsSinglePart = True
                End If
                ObserverablePartPresenters = New ObservableCollection(Of ClsIppDMSPartPresenter)
                ObserverablePartSinglePresenters = New ObservableCollection(Of ClsIppDMSPartSinglePresenter)
                ObserverablePartAssemblyPresenters = New ObservableCollection(Of ClsIppDMSPartAssemblyPresenter)
                PartPresenterDictionary = New ConcurrentDictionary(Of String, ClsIppDMSPartPresenter)
                PartPresenterByFeatureSystemIdDictionary = New ConcurrentDictionary(Of String, ClsIppDMSPartPresenter)
                PositionedPartDictionary = New ConcurrentDictionary(Of String, IppDMSServiceLibraryNS.IppDmsNS.PositionedPart)
                PositionedPartAssemblyDictionary = New ConcurrentDictionary(Of String, ClsIppDMSPartAssemblyPresenter)

                ' Each part is tried as Part_Single and as Part_Assembly in turn; a part that is
                ' neither produces no presenter and is skipped.
                For Each part In ProductStructure.Part
                    Dim Part1 = TryCast(part, IppDMSServiceLibraryNS.IppDmsNS.Part_Single)
                    If Part1 IsNot Nothing Then
                        Dim ppart = New ClsIppDMSPartSinglePresenter(Part1)

                        ObserverablePartSinglePresenters.Add(ppart)
                        ObserverablePartPresenters.Add(ppart)
                        ' A duplicate uuid still appears in both lists, but the dictionary keeps
                        ' pointing at the earlier presenter; with two parts both keyed "A", a
                        ' lookup of "A" returns the first.
                        PartPresenterDictionary.TryAdd(ppart.SystemID.uuid, ppart)
                        ' A part without features is listed but not indexed by feature.
                        Dim Feature1 = ppart.Feature?.FirstOrDefault()
                        If Feature1 IsNot Nothing Then PartPresenterByFeatureSystemIdDictionary.TryAdd(Feature1.SystemID.uuid, ppart)
                    End If

                    Dim part2 = TryCast(part, IppDMSServiceLibraryNS.IppDmsNS.Part_Assembly)
                    If part2 IsNot Nothing Then
                        Dim ppart = New ClsIppDMSPartAssemblyPresenter(part2)
                        ObserverablePartAssemblyPresenters.Add(ppart)
                        ObserverablePartPresenters.Add(ppart)
                        PartPresenterDictionary.TryAdd(ppart.SystemID.uuid, ppart)

                        ' Each positioned part of this assembly is indexed twice under its own
                        ' uuid, once to itself and once to this assembly presenter.
                        For Each pp In ppart.PositionedPart
                            PositionedPartDictionary.TryAdd(pp.SystemID.uuid, pp)
                            PositionedPartAssemblyDictionary.TryAdd(pp.SystemID.uuid, ppart)
                        Next
                    End If

                Next

            Catch ex As Exception
                ' The exception is caught here, so RunWorkerCompleted sees no Error and builds its
                ' views from whatever collections exist at that point.
                Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, MyMethodName, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

        ''' <summary>
        ''' Raised through the context that was captured when RunWorkerAsync was called; it turns
        ''' the collections filled by DoWork into bindable views.
        ''' </summary>
        Private Sub BwAsync_RunWorkerCompleted(ByVal sender As System.Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)
            Dim MyMethodName As String = String.Format("{0} - {1}", "ClsImportIppDms", "BwAsync_RunWorkerCompleted")

            Try
                ' e.Error is set only for exceptions that escape DoWork, and DoWork catches its
                ' own; a cancelled run falls through to the Finally block and builds no views.
                If e.Error IsNot Nothing Then
                    Common.WpfCustomControlLib.CustomMessageBox.Show(e.Error.Message)
                    Exit Try
                ElseIf e.Cancelled Then
                Else
                    ' The elapsed time is the current time minus the ticks stored in Date1 by the
                    ' constructor.
                    Dim TimeElapsed As TimeSpan = New TimeSpan(DateTime.Now.Ticks - Date1.Ticks)
                    Dim TimeElapsedString As String = "Time for creating the productstructure view:"
                    Dim TimeElapsedString2 As String = String.Empty
                    TimeElapsedString2 += TimeElapsedString & vbCrLf
                    TimeElapsedString2 += vbCrLf
                    ' Builds hh:mm:ss with zero padding; 3725 seconds gives "01:02:05", and
                    ' because TimeSpan.Hours runs from 0 to 23, whole days are dropped.
                    TimeElapsedString2 += "      " + TimeElapsed.Hours.ToString.PadLeft(2, "0"c) + ":" + TimeElapsed.Minutes.ToString.PadLeft(2, "0"c) + ":" + TimeElapsed.Seconds.ToString.PadLeft(2, "0"c)

                    ' The views are built only here, after the worker has finished, so bindings
                    ' never see collections that are still being filled.
                    LCVPart = New ListCollectionView(ObserverablePartPresenters)
                    LCVPartSingle = New ListCollectionView(ObserverablePartSinglePresenters)
                    LCVPartAssembly = New ListCollectionView(ObserverablePartAssemblyPresenters)
                    ' Groups rows by the PartType property of each presenter, separating single
                    ' parts from assemblies in LCVPart.
                    Dim pgdPartType = New PropertyGroupDescription("PartType")
                    LCVPart.GroupDescriptions.Add(pgdPartType)

                    ' Shares its source collection with LCVPart, so both views hold the same
                    ' presenter instances and IsSelected on one shows in the other after a
                    ' refresh.
                    LCVSelectedItems = New ListCollectionView(ObserverablePartPresenters) With {
                        .Filter = Function(de As ClsIppDMSPartPresenter) de.IsSelected
                    }

                    StatusBarPresenter.Hauptaktivität.Text = CSVFeaturesPresenter.Localize.Activity.Ready
                End If
            Catch ex As Exception
                Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, MyMethodName, MessageBoxButton.OK, MessageBoxImage.Error)
            Finally
                ' The Finally block runs after an error, a cancellation or success, so the cursor
                ' and status bar are always restored.
                StatusBarPresenter.ProgressBar.IsIndeterminate = False
                StatusBarPresenter.Hauptaktivität.Text = CSVFeaturesPresenter.Localize.Activity.Ready
                MainWindowPresenter.Cursor = Cursors.Arrow
                StatusBarPresenter.ProgressBar.Visibility = Visibility.Hidden
                StatusBarPresenter.Progress.Text = String.Empty
            End Try
        End Sub

        ''' <summary>
        ''' Stores the reported percentage in a local variable, which is used only in the error
        ''' message; no UI is updated.
        ''' </summary>
        Private Sub BwAsync_ProgressChanged(ByVal sender As System.Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs)
            Dim MyMethodName As String = String.Format("{0} - {1}", "ClsImportIppDms", "BwAsync_ProgressChanged")
            Dim percentage As Integer
            Try
                percentage = e.ProgressPercentage

            Catch ex As Exception
                Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message & vbCrLf & vbCrLf & CStr(percentage), MyMethodName, MessageBoxButton.OK, MessageBoxImage.Error)
            End Try
        End Sub

        Private Sub ImportProductStructureFromBackgroundWorker()
            Dim MyMethodName As String = String.Format("{0} - {1}", ConstClassName, "ImportProductStructureFromBackgroundWorker")
        End Sub


#Region "Helper"

        ''' <summary>
        ''' Returns the class name constant instead of the pane title, so anything that displays
        ''' this object as text shows the class name.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return ConstClassName
        End Function

#End Region


    End Class

End Namespace
