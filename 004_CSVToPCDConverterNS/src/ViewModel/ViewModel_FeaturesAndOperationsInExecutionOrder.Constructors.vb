Option Explicit On
#Region "Imports directives"
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Threading
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Input
Imports System.Windows.Media
Imports Common.BasisKlassen
Imports Common.BasisKlassen.Helper_AlnoTro
Imports Common.CADAccessLib
Imports Common.CommonEnumerations
Imports Common.Helper
Imports Common.Helper.AlnoTro
Imports Common.PCDWrapper
Imports Common.PCDWrapper.ClsCommandsWrapper
Imports Common.PCDWrapper.ClsCPFCommandPresenter
Imports Common.PCDWrapper.ClsOPRCommandPresenter
Imports Common.PCDWrapper.ClsPCDPresenter
Imports Common.PCDWrapper.ClsReadArea
Imports Common.ProcessINSFile
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.ProcessThePPCommands
Imports Common.ProcessThePPCommands.ProcessThePPCommands
Imports Common.ProcessThePPCommands.SharedPattern
#End Region
Namespace ViewModel

    Partial Public Class ViewModel_FeaturesAndOperationsInExecutionOrder
        Inherits Common.MTObservableCollection.MTObservableCollection(Of ViewModel_FeatureAndOperation)
        Implements IDisposable
        Implements AvalonDock.Presentation.ViewModel.IAvalonPane
        Implements INotifyPropertyChanged


#Region "Constructors"

        ' _FeaturesAndOperations: READ DATA FROM CSV-file Enthält das Original des CSV-Files
        ' CSVFeatures wird im Konstruktor von CSVFeatures erstellt.
        ' Hier wird "assigned" die erste Stufe der Ausgabegröße ViewModel_FeaturesAndOperationsInExecutionOrder festgelegt 
        ' Wird bei CSV-Import aufgerufen: 
        Public Sub New(ByRef VM_FeaturesAndOperations As Common.MTObservableCollection.MTObservableCollection(Of ViewModel_FeatureAndOperation), ByRef _CSVFeaturePresenter As ViewModel_CSVFeatures)
            MyBase.New()
            Dim strFunctionName As String = $"ConstClassName - Sub New(2)"
            Try
                AddHandler _refreshTimer.Tick, AddressOf OnRefreshTick
                VM_CSVFeatures = _CSVFeaturePresenter

                ' Ab jetz wird das Singelton self.VM_ChangeManagerCompare in derm Konstruktor des ViewModel_CSVFeatures erstellt 
                ' und muss also verwendet werden
                ChangeManagerCompare = VM_CSVFeatures.ChangeManagerCompare
                For Each featureAndOperation In VM_FeaturesAndOperations
                    Add(featureAndOperation)
                Next
                ' The view is created after the items are added.
                _CollectionView_FeatureAndOperation = New ListCollectionView(Me)
                SubscribeLocalization()
            Catch ex As Exception
                Dim strErrorMessage As String = ex.Message
                s_dialogService.ShowError(strErrorMessage, strFunctionName)
            End Try
        End Sub

        ''' <summary>
        ''' Erstellt eine Liste:
        ''' hier durch Konstruktor
        ''' von einer Einträgen
        ''' ViewModel_FeatureAndOperation(ByRef _CSVFeature.... ()
        ''' die in der jeweiligen ViewModel_FeatureAndOperationList1 als Items eingetrogen werden
        ''' </summary>
        ''' <param name="_FeaturesAndOperations"></param>
        ''' <param name="_CSVFeaturePresenter"></param>
        Public Sub New(ByRef _FeaturesAndOperations As ICSVFeatures, ByRef _CSVFeaturePresenter As ViewModel_CSVFeatures, Optional ByVal _enumOperation As ENUM_OPERATION = ENUM_OPERATION.NONE,
                       Optional ByVal _updateStatusbar As Boolean = False)
            MyBase.New()
            Dim strFunctionName As String = $"ConstClassName - Sub New(3)"
            Dim cts As CancellationTokenSource = Nothing
            Dim token As CancellationToken = CancellationToken.None
            Try
                AddHandler _refreshTimer.Tick, AddressOf OnRefreshTick
                Dim strMessage As String = String.Empty
                Try
                    StatusFeatures = _CSVFeaturePresenter.CSVFeatures.StatusFeatures
                    Dim StartTime As DateTime = System.DateTime.Now
                    strMessage = $"Line 81 - ok"

                    FeaturesAndOperationsInExecutionOrder = _FeaturesAndOperations
                    VM_CSVFeatures = _CSVFeaturePresenter
                    ' The shared dictionary is emptied before any presenters are built, so no
                    ' entries from an earlier import remain.
                    CSVFeaturesPresenter.FeatureAndOprPresenterDictionary.Clear()
                    MainWindowPresenter = VM_CSVFeatures.VM_MainWindow
                    StatusBarPresenter = MainWindowPresenter.VM_StatusBar
                    enumOperation = _enumOperation
                    updateStatusbar = _updateStatusbar

                    ' Ab jetz wird das Singelton self.VM_ChangeManagerCompare in derm Konstruktor des ViewModel_CSVFeatures erstellt 
                    ' und muss also verwendet werden
                    ChangeManagerCompare = VM_CSVFeatures.ChangeManagerCompare
                    ' The alignment and Einstellpunkte view models are not created when this
                    ' instance is built for an ALIGNMENT operation.
                    If _enumOperation <> ENUM_OPERATION.ALIGNMENT Then
                        _VM_AlignmentFeatures = New ViewModel_AlignmentFeatures(VM_CSVFeatures, Nothing)

                        _VM_Einstellpunkte = New ViewModel_Einstellpunkte(VM_CSVFeatures)
                    End If
                    _MarkedItems = New ViewModel_MarkedItems(VM_CSVFeatures)
                    _PO_VectorPointList = New ViewModel_PO_Punkte(Me)
                    _PO_WrittenEinstellpunkteList = New ViewModel_WrittenPOEinstellPunkte(Me)
                    VM_CSVFeatures.VM_FunktionsmasseMTA?.Clear()
                    strMessage = $"Line 122 - ok"

                    ' Ab jetzt VM_CSVFeatures.regexVWFunktionsmassCSV einmalig im Konstruktor (NEW)
                    ' von ViewModel_FeaturesAndOperationsInExecutionOrderm initialisiert
                    ' dann pro File nur einmal in jeweiliger Selctcase OPR.VW_Funktionsmass updatet.
                    regexVWFunktionsmassCSV = New Text.RegularExpressions.Regex(SharedPattern.RegexPattern.PatternVWFunktionsMassCSV)

                    'Begin multoithreading
                    AsyncWorker = New System.ComponentModel.BackgroundWorker
                    'This event is fired, when you call RunWorkerAsync.
                    'This is the method, the BackgroundWorker will execute in on different thread.

                    'This is the event, that will ocour when you report your progress
                    'This event runs in the context of the UI-Thread, so you can update your UI here.
                    'Handles AsyncWorker.ProgressChanged

                    'This event is fired, when your "worker method" has completed.
                    'This event runs in the UI thread and it knows how to handle the result value.
                    'The RunWorkerCompletedEventArgs can hold an exception (if anything went wrong)
                    'or a result value, so its up to us to check if everything went fine.
                    ' e.Error and e.Cancelled need to be checked 
                    ' and finally handeled by showing user a message of a logging error message
                    ' only then the e.Result should be retrieved. This is the result value defined in DoWork using e.Result = Value
                    'Handles AsyncWorker.RunWorkerCompleted

                    IsMultiThreadingEnabled =
                        IIf(Application.Current.TryFindResource("IsMultiThreadingEnabled") IsNot Nothing,
                        Application.Current.Resources("IsMultiThreadingEnabled"),
                        False)
                    ' Iterate through ICSVFeatures
                    'NumberOfThreads :
                    '(1)->Es wird kein Thread verwendet.
                    '(>1)->SubsFiller wird in der Methode FeaturesAndOperationsInExecutionOrder.ICsvFeature.UpDateICSVFe... abgefeuert,
                    'ist dort noch nicht verwendet
                    NumThreads = IIf(Application.Current.TryFindResource("NumberOfThreads") IsNot Nothing,
                            Application.Current.Resources("NumberOfThreads"),
                            1
                    )
                    ' A resource value of 0 is treated as 1, so CreateReadAreas always gets at
                    ' least one area to split the entries into.
                    If NumThreads = 0 Then
                        NumThreads = 1
                    End If

                    Dim Threads As New List(Of System.Threading.Thread)
                    ' Aufteilung des lesenden READ-Bereichs in gleich grosse Bereiche
                    ' Note: Aufteilung des  WRITE Bereicchs solgt später (dynamisch) in OPR_ClassICSVFeatures

                    Dim lstReadAreas As List(Of ClsReadArea) = ClsReadArea.CreateReadAreas(_FeaturesAndOperations.Count, NumThreads)

                    Dim _txtImportFromCSVText As String = s_localizationService.GetString("Activity_ErstellenDerAnsicht")
                    'Statusbar Progressbar initialisieren

                    StatusBarInfo.PGBMaximum = _FeaturesAndOperations.Count
                    ' Above 200 entries, the update interval becomes one hundredth of the count.
                    ' For example, 1000 entries give an interval of 10.
                    If StatusBarInfo.PGBMaximum > 200 Then
                        UpdateIntervalValue = StatusBarInfo.PGBMaximum / 100
                    End If
                    If _updateStatusbar Then
                        StatusBarPresenter.ProgressBar.Visibility = Visibility.Visible
                    End If
                    ' The source is handed to the status bar so that the user can cancel there.
                    ' The token is checked before each entry.
                    cts = New CancellationTokenSource
                    token = cts.Token
                    StatusBarPresenter.CancellationTokenSource = cts

                    StatusBarPresenter.StatusBarItem1Visibility = Visibility.Visible
                    ' This makes WPF re-query CanExecute, so commands can see the new cancellation
                    ' source.
                    CommandManager.InvalidateRequerySuggested()
                    ' This overrides the resource value read above, so the loop below always takes
                    ' the sequential branch and the thread branch never runs.
                    IsMultiThreadingEnabled = False
                    ' The counter is 1-based and passed to each presenter as the entry's position
                    ' in execution order.
                    iCntICSVFeature = 0
                    If IsMultiThreadingEnabled Then
                        '  Create and start the threads
                        For i = 1 To lstReadAreas.Count
                            token.ThrowIfCancellationRequested()
                            Dim worker As System.Threading.Thread = New System.Threading.Thread(AddressOf ThreadWorkCreateICSVFeaturePresenter)
                            'The simplest way to pass parametervalue(s) to a thread, that starts from "Start" Sub
                            'of a "Thread object"  encupsulates most parameter and stores them as fields in
                            'an instance of a specific class, herr ClsThreadWorkObject
                            Dim twObject As ClsThreadWorkObject = New ClsThreadWorkObject(worker, i, lstReadAreas(i - 1), Nothing, Nothing)

                            'add all thread to one list for retrieving the progress status and checking after completion
                            Threads.Add(worker)
                            worker.Start((twObject))
                        Next i
                        System.Console.WriteLine("Main thread: Call Join(), to wait until all ThreadProc ends.")
                        For Each th In Threads
                            ' Join blocks until every worker has finished, so the dependent
                            ' presenters below are built only after all entries are processed.
                            th.Join()
                        Next
                        GoTo alignfeatures
                    Else
                        ' Iterate through ICSVFeatures
                        For Each csvFeature In FeaturesAndOperationsInExecutionOrder
                            ' A cancel stops the loop at the next entry. The
                            ' OperationCanceledException is caught below, logged and rethrown.
                            token.ThrowIfCancellationRequested()
                            iCntICSVFeature += 1
                            CreateICSVFeaturePresenter(csvFeature, FeaturesAndOperationsInExecutionOrder, iCntICSVFeature)
                        Next
                    End If
alignfeatures:
                    ' This runs after all entries have been handled by either branch.
                    CreateAllDependentPresenters()
                    'if settings change raies event any update shall be aktivated here
                    AddHandler VM_CSVFeatures.VM_CSVSettings.SettingsPropertyHasChanged, AddressOf SettingsPropertyHasChanged

                    SubscribeLocalization()
                    Trace.WriteLine($"Time for ViewModel_FeaturesAndOperationsInExecutionOrder() - Sub New(ByRef _FeaturesAndOperations As List(Of ICSVFeature)) : {DateHelper.GetFormattedTimeSpan(StartTime)} TotalSeconds")
                Catch ex As OperationCanceledException
                    Trace.WriteLine($"{strFunctionName} - Erstellen der Ansicht durch Benutzer abgebrochen.")
                    If StatusBarPresenter IsNot Nothing Then
                        StatusBarPresenter.Hauptaktivität.Text = s_localizationService.GetString("Activity_DerVorgangWurdeBeendet")
                    End If
                    Throw
                Catch ex As Exception
                    ' strMessage holds the last checkpoint reached, so the error dialog shows how
                    ' far construction got.
                    Dim strExceptionMessage As String = $"{ex.Message}{System.Environment.NewLine}{System.Environment.NewLine}{strMessage}"
                    s_dialogService.ShowError(strExceptionMessage, strFunctionName)
                Finally

                    If _updateStatusbar Then
                        StatusBarPresenter.ProgressBar.Value = 0
                        StatusBarPresenter.ProgressBar.Visibility = Visibility.Collapsed
                        StatusBarPresenter.Progress.Text = String.Empty
                    End If
                    ' The status bar's reference is cleared before the source is disposed, so the
                    ' status bar is never left holding a disposed source. The null check covers a
                    ' failure before StatusBarPresenter was assigned.
                    If StatusBarPresenter IsNot Nothing Then StatusBarPresenter.CancellationTokenSource = Nothing
                    If cts IsNot Nothing Then
                        cts.Dispose()
                        cts = Nothing
                    End If
                    ' This makes WPF re-query CanExecute, so commands bound to the cancellation
                    ' source update now that it is gone.
                    CommandManager.InvalidateRequerySuggested()
                End Try
            Catch oce As OperationCanceledException
                Throw
            Catch ex As Exception
                Dim strErrorMessage As String = ex.Message
                s_dialogService.ShowError(strErrorMessage, strFunctionName)
            End Try
        End Sub

        Public Sub New(ByRef FeaturesAndOperations As ICSVFeatures)
            MyBase.New()
            Dim strFunctionName As String = $"{NameOf(ViewModel_FeaturesAndOperationsInExecutionOrder)} - Sub New(5)"
            Try
                AddHandler _refreshTimer.Tick, AddressOf OnRefreshTick
                Dim dtStart As DateTime = Date.Now()
                FeaturesAndOperationsInExecutionOrder = FeaturesAndOperations
                _PO_VectorPointList = New ViewModel_PO_Punkte(Me)
                _PO_WrittenEinstellpunkteList = New ViewModel_WrittenPOEinstellPunkte(Me)
                Dim i As Integer = 0
                For Each csvFeature In FeaturesAndOperations
                    i = i + 1
                    ' Measured features are skipped. i still counts them, so each entry keeps its
                    ' position in the full list.
                    If Not csvFeature.IsMeasuredFeature Then

                        ' Both casts are tried on every entry. An entry that matches both types is
                        ' added twice.
                        Dim _CSV_OPR As CSV_OPR = TryCast(csvFeature, CSV_OPR)
                        If Not IsNothing(_CSV_OPR) Then
                            Dim VM_FeautureAndOPR As New ViewModel_FeatureAndOperation(_CSV_OPR, Me, i, False)
                            Add(VM_FeautureAndOPR)
                            VM_FeautureAndOPR.IsIncompletlyDefined = _CSV_OPR.IsIncompletelyDefined
                        End If
                        Dim _ClsCSVFeature As ClsCSVFeature = TryCast(csvFeature, ClsCSVFeature)
                        If Not IsNothing(_ClsCSVFeature) Then
                            ' For point entries, the same ClsCSVFeature is also stored as
                            ' CSVFeaturePOPunkt.
                            Dim VM_FeautureAndPO As New ViewModel_FeatureAndOperation(_ClsCSVFeature, Me, i, False) With {.CSVFeaturePOPunkt = _ClsCSVFeature}
                            Add(VM_FeautureAndPO)
                        End If
                    End If
                Next

                SubscribeLocalization()
            Catch ex As Exception
                Dim strErrorMessage As String = ex.Message
                s_dialogService.ShowError(strErrorMessage, strFunctionName)
            End Try
        End Sub

#End Region

#Region "Properties"

        Public Property ContentId() As String Implements AvalonDock.Presentation.ViewModel.IAvalonPane.ContentId
            Get
                Return _ContentId
            End Get
            Set(ByVal value As String)
                _ContentId = value
                OnPropertyChanged("ContentId")
            End Set
        End Property
        Private _IconSource As ImageSource
        Public Property IconSource() As ImageSource Implements AvalonDock.Presentation.ViewModel.IAvalonPane.IconSource
            Get
                Return _IconSource
            End Get
            Set(ByVal value As ImageSource)
                _IconSource = value
                OnPropertyChanged("IconSource")
            End Set
        End Property
        Private _IsSelected As Boolean = False

        Public Property IsSelected As Boolean Implements AvalonDock.Presentation.ViewModel.IAvalonPane.IsSelected
            Get
                Return _IsSelected
            End Get
            Set(ByVal value As Boolean)
                _IsSelected = value
                ' On selection, saved sort descriptions are restored only if the view has none, so
                ' any sorting the view already has is neither duplicated nor replaced.
                If value Then
                    ' Prüfen, ob die Standard-View für die Sortierung zuständig ist.
                    Dim view As ICollectionView = CollectionViewSource.GetDefaultView(CollectionView_FeatureAndOperation)
                    If view.SortDescriptions.Count = 0 Then
                        ' Templist anlegen und ggf. gemerkte Sortierungen herstellen
                        Dim TempList As List(Of SortDescription) = Nothing
                        ' On the first selection there is no saved entry, and the view is left
                        ' unsorted.
                        If m_SortDescriptions.TryGetValue(CollectionView_FeatureAndOperation, TempList) Then
                            For Each sd In TempList
                                view.SortDescriptions.Add(sd)
                            Next
                        End If
                    End If
                End If
                ' On deselection, the current sort descriptions are copied into
                ' m_SortDescriptions, keyed by the collection view, so they can be restored on the
                ' next selection.
                If Not value Then

                    Dim view As ICollectionView = CollectionViewSource.GetDefaultView(CollectionView_FeatureAndOperation)
                    m_SortDescriptions(CollectionView_FeatureAndOperation) = New List(Of SortDescription)(view.SortDescriptions)
                End If

                OnPropertyChanged("IsSelected")
            End Set
        End Property

        Private _IsActive As Boolean
        Public Property IsActive() As Boolean Implements AvalonDock.Presentation.ViewModel.IAvalonPane.IsActive
            Get
                Return _IsActive
            End Get
            Set(ByVal value As Boolean)
                _IsActive = value
                OnPropertyChanged("IsActive")
            End Set
        End Property
        Private _Title As String = "Prüfplan"
        Public Property Title() As String Implements AvalonDock.Presentation.ViewModel.IAvalonPane.Title
            Get
                Return _Title
            End Get
            Set(ByVal value As String)
                _Title = value
                OnPropertyChanged("Title")
            End Set
        End Property
        Private _CanClose As Boolean = False
        Public Property CanClose() As Boolean Implements AvalonDock.Presentation.ViewModel.IAvalonPane.CanClose
            Get
                Return _CanClose
            End Get
            Set(ByVal value As Boolean)
                _CanClose = value
                OnPropertyChanged("CanClose")
            End Set
        End Property

        Private _IsVisible As Boolean = False
        Public Property IsVisible() As Boolean Implements AvalonDock.Presentation.ViewModel.IAvalonPane.IsVisible
            Get
                Return _IsVisible
            End Get
            Set(ByVal value As Boolean)
                _IsVisible = value
                OnPropertyChanged("IsVisible")
            End Set
        End Property

#Region "Events"
#End Region

#End Region
    End Class
End Namespace
