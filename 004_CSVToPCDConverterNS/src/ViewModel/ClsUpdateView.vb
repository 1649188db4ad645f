' Refreshes, on a background worker, the part-program state of each item shown in the
' feature-and-operation execution-order view. Refresh copies the view into a list, attaches the
' BackgroundWorker handlers once and starts a run. DoWork splits the item count into read areas,
' starts one thread per area and joins them all. Each thread claims list positions through a
' shared Interlocked counter. For each claimed item it looks up the vector-point command and the
' feature command in the part programs, then updates or clears the item's presence flags. A normal
' finish sets the status bar to the localized Ready text.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Data
Imports Threading = System.Threading
Imports Common.PCDWrapper
Imports Common.WpfCustomControlLib
Imports CommunityToolkit.Mvvm
Imports Common.PCDCommandsMVVM
Imports Common.PCDmis.ProbeData

Namespace ViewModel

    Public Class ClsUpdateView
        Inherits Common.Presentation.ViewModel.ViewModelBaseCommon

        Private Const ConstClassName As String = "ClsUpdateView"

#Region "Fields und Objects"
        ''' <summary>
        ''' Snapshot of the view, rebuilt on each Refresh that starts a run. Worker threads read it by
        ''' position, so its order must match the view while they run.
        ''' </summary>
        Private FeaturesAndOperationList As List(Of ViewModel_FeatureAndOperation)
        ''' <summary>
        ''' Read once from the application resource IsMultiThreadingEnabled. When it is False,
        ''' NumberOfThreads stays at 1, so one thread handles every item.
        ''' </summary>
        Private ReadOnly IsMultiThreadingEnabled As Boolean
        Private NumberOfThreads As Integer = 1
        ''' <summary>
        ''' Thread count used when multithreading is enabled. The constructor replaces this default
        ''' of 32 with the NumberOfThreads application resource when that resource exists.
        ''' </summary>
        Private ReadOnly NumThreads As Integer = 32

        Private ReadOnly CSVFeaturesPresenter As ViewModel_CSVFeatures
        Private ReadOnly StatusBarPresenter As Common.Presentation.StatusBarViewModel.ClsStatusBarPresenter
        Private ReadOnly FeaturesAndOprPresenter As ViewModel_FeaturesAndOperationsInExecutionOrder
        Private ReadOnly AsyncWorker As BackgroundWorker
        ''' <summary>
        ''' Commands of the part program that is active at construction time. The vector-point
        ''' lookup searches this collection, and its Application is used to search the attached part
        ''' programs.
        ''' </summary>
        Private ReadOnly Cmds As PCDLRN.Commands

        ''' <summary>
        ''' iCount is the shared claim counter. Refresh resets it to 0 before a run, and each worker
        ''' thread takes the next position with Interlocked.Increment, so no two threads claim the
        ''' same item.
        ''' </summary>
        Private iCount, iUpdateIntervalValue As Integer

#End Region

#Region "Constructor"
        Public Sub New(_FeaturesAndOprPresenter As ViewModel_FeaturesAndOperationsInExecutionOrder)
            iUpdateIntervalValue = 1

            Dim conMethodeNamePat As String = String.Format("{0} - {1}", ConstClassName, "Sub New()")

            Try
                ' Instanziieren
                Me.FeaturesAndOprPresenter = _FeaturesAndOprPresenter
                CSVFeaturesPresenter = Me.FeaturesAndOprPresenter.VM_CSVFeatures
                Me.StatusBarPresenter = CSVFeaturesPresenter.VM_MainWindow.VM_StatusBar
                Me.Cmds = CSVFeaturesPresenter.VM_PCD.ActivePartProgramm.Commands
                ' Both settings fall back to False and 32 when the resource key is not found. If a
                ' resource value cannot be converted, the exception is shown in a message box and
                ' the constructor stops before AsyncWorker is created.
                Me.IsMultiThreadingEnabled = CType(IIf(Application.Current.TryFindResource("IsMultiThreadingEnabled") IsNot Nothing, Application.Current.Resources("IsMultiThreadingEnabled"), False), Boolean)
                Me.NumThreads = CType(IIf(Application.Current.TryFindResource("NumberOfThreads") IsNot Nothing, Application.Current.Resources("NumberOfThreads"), 32), Integer)

                Me.AsyncWorker = New BackgroundWorker

            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, conMethodeNamePat, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

#End Region

#Region " Sub's und functions "

        ''' <summary>
        ''' Starts a background refresh, or requests cancellation when a run is already going. The
        ''' snapshot is rebuilt only while the worker is idle, so a running refresh keeps reading
        ''' the list it started with. Returns False on every path; results show up on the items and
        ''' in the status bar.
        ''' </summary>
        Public Function Refresh() As Boolean
            ' Rückgabewert
            Dim isWritten As Boolean = False
            ' Variable für die Fehlerbenachrichtigung. Enthält IMMER den Klassen- und Methodennamen, in der sich die aufgerufene Methode befindet
            Dim conMethodeName As String = $"{ConstClassName} - {NameOf(Refresh)}"
            Dim columnsView As ListCollectionView


            Try
                If Not AsyncWorker.IsBusy Then
                    Me.FeaturesAndOperationList = New List(Of ViewModel_FeatureAndOperation)

                    ' The default view of a ListCollectionView is the view itself, so the snapshot
                    ' follows the view's current order. Worker threads index this list by claimed
                    ' position.
                    columnsView = TryCast(CollectionViewSource.GetDefaultView(FeaturesAndOprPresenter.CollectionView_FeatureAndOperation), ListCollectionView)
                    For Each col In columnsView
                        Me.FeaturesAndOperationList.Add(DirectCast(col, ViewModel_FeatureAndOperation))
                    Next
                End If

                ' Das neue Programm "Asynchron" ausführen, in einem extra Thread, 
                ' Voraussetzung ist, die zugeordneten Funktions & Ereignisbehandler wurden bereits instanziiert. Wichtig beim updaten von UI Elementen
                RemoveHandler AsyncWorker.ProgressChanged, AddressOf BwAsync_UpdateViewProgressChanged
                RemoveHandler AsyncWorker.RunWorkerCompleted, AddressOf BwAsync_UpdateViewRunWorkerCompleted
                RemoveHandler AsyncWorker.DoWork, AddressOf BwAsync_UpdateViewDoWork
                ' Each handler is removed before it is added, so repeated Refresh calls leave
                ' exactly one subscription per event. Removing a handler that is not attached does
                ' nothing.
                AddHandler AsyncWorker.ProgressChanged, AddressOf BwAsync_UpdateViewProgressChanged
                AddHandler AsyncWorker.RunWorkerCompleted, AddressOf BwAsync_UpdateViewRunWorkerCompleted
                AddHandler AsyncWorker.DoWork, AddressOf BwAsync_UpdateViewDoWork
                AsyncWorker.WorkerReportsProgress = True
                AsyncWorker.WorkerSupportsCancellation = True

                ' If a run is in progress, the call only requests cancellation and starts nothing.
                ' Otherwise the claim counter is reset, so the first claim of the new run is
                ' position 1.
                If AsyncWorker.IsBusy Then
                    AsyncWorker.CancelAsync()
                Else
                    Me.iCount = 0
                    AsyncWorker.RunWorkerAsync()
                End If

            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, conMethodeName, MessageBoxButton.OK, MessageBoxImage.Warning)

            End Try

            Return isWritten
        End Function

        ''' <summary>
        ''' Body of each worker thread. The loop makes one pass per index in the thread's read area,
        ''' but each pass works on the next shared claim rather than on iIndex. Example: with 10
        ''' items and areas totalling 10 passes, the claims run from 1 to 10, each handled by
        ''' whichever thread took it.
        ''' </summary>
        Public Sub ThreadWorkUpdateFeaturePresenter(ByVal _ThreadWorkObject As ClsCommandsWrapper.ClsThreadWorkObject)
            Dim readArea As ClsReadArea = _ThreadWorkObject.ReadArea
            Dim threadAsyncWorker As BackgroundWorker = _ThreadWorkObject.AsyncWorker
            Dim threadWorkEventArgs As DoWorkEventArgs = _ThreadWorkObject.DoWorkEventArgs
            Dim searchCommand As PCDLRN.Command

            For iIndex As Integer = readArea.StartIndex To readArea.EndIndex
                Dim iClaimed As Integer = Threading.Interlocked.Increment(Me.iCount)
                ' A claim above the snapshot's count is skipped, which keeps the list access in
                ' range if the read areas allow more passes than there are items.
                If iClaimed <= Me.FeaturesAndOperationList.Count Then
                    Dim iPercentage As Integer
                    Dim feature As ViewModel_FeatureAndOperation

                    iPercentage = CInt(iClaimed / Me.FeaturesAndOprPresenter.CollectionView_FeatureAndOperation.Count * 100)

                    ' Claims are 1-based, so claim 1 is list index 0.
                    feature = Me.FeaturesAndOperationList(iClaimed - 1)
                    ' IndexInPP is reset to the sentinel defined on ViewModel_FeatureAndOperation
                    ' before either lookup, so every claimed item starts the run from the same
                    ' value.
                    feature.IndexInPP = ViewModel_FeatureAndOperation.INDEX_Int32MaxValue

                    '******************************************************************************
                    ' VectorPointfrom PP holen und bei Bedarf  überschreiben
                    '******************************************************************************
                    searchCommand = DirectCast(ClsGiveMe.VectorPointCommandFromPP(Me.Cmds, feature), PCDLRN.Command)
                    ' If no vector-point command is found, the item is flagged as not present.
                    ' Otherwise the item is updated from the found command as a PO_POINT.
                    If searchCommand Is Nothing Then
                        feature.IsVectorPointAlreadyPresentInPP = False
                    Else
                        ViewModel_FeatureAndOperation.UpdateExistingItemPresenter(feature, searchCommand, ViewModel_FeatureAndOperation.ENUM_FEATURE_TYPE.PO_POINT)
                    End If

                    '******************************************************************************
                    ' ReadFeature from PP holen und feature bei Bedarf  überschreiben
                    '******************************************************************************
                    searchCommand = ClsGiveMe.FeatureCmdFromAnyAttachedPP(feature, feature.ID, CType(Me.Cmds, PCDLRN.ICommands).Application)
                    ' The feature lookup searches every attached part program through the
                    ' application, not only Cmds. No match clears both presence flags; a match
                    ' updates the item as a REAL_FEATURE.
                    If searchCommand Is Nothing Then
                        feature.IsAlreadyPresentPartially = False
                        feature.IsAlreadyPresentInPP = False
                    Else
                        ViewModel_FeatureAndOperation.UpdateExistingItemPresenter(feature, searchCommand, ViewModel_FeatureAndOperation.ENUM_FEATURE_TYPE.REAL_FEATURE)
                    End If
                End If
            Next
        End Sub


#Region "multithreading"

        ''' <summary>
        ''' Runs on the BackgroundWorker thread and blocks it until every area thread has ended, so
        ''' RunWorkerCompleted follows the last thread's work. The thread count is 1 unless
        ''' multithreading is enabled.
        ''' </summary>
        Private Sub BwAsync_UpdateViewDoWork(ByVal sender As Object, ByVal e As DoWorkEventArgs)
            Dim conMethodeName As String = $"{ConstClassName} - {NameOf(BwAsync_UpdateViewDoWork)}"

            Dim threadList As List(Of Threading.Thread)
            Dim readAreas As List(Of ClsReadArea)
            Dim numAreas As Integer
            Dim newThread As Threading.Thread
            Dim threadWorkObject As ClsCommandsWrapper.ClsThreadWorkObject

            Try
                '******************* Multi threading *********************************
                threadList = New List(Of Threading.Thread)

                ' Falls Multiprocessing aktiviert ist, die im code eigestellten Einstellungen verwenden.
                If Me.IsMultiThreadingEnabled = True Then
                    Me.NumberOfThreads = Me.NumThreads
                End If
                ' Lesebereiche erzeugen, jeder Thread ist für eine Lesebereich verantwortlich
                readAreas = ClsReadArea.CreateReadAreas(Me.FeaturesAndOprPresenter.CollectionView_FeatureAndOperation.Count, Me.NumberOfThreads)

                For numAreas = 1 To readAreas.Count
                    ' Each thread receives a work object through Thread.Start, holding its 1-based
                    ' area number, its read area, the worker and the DoWork arguments. The lambda
                    ' casts that object back.
                    newThread = New Threading.Thread(Sub(a) ThreadWorkUpdateFeaturePresenter(DirectCast(a, ClsCommandsWrapper.ClsThreadWorkObject)))
                    threadWorkObject = New ClsCommandsWrapper.ClsThreadWorkObject(newThread, numAreas, readAreas(numAreas - 1), CType(sender, BackgroundWorker), e)

                    threadList.Add(newThread)

                    'Starten des Threads und übergabe des Arbeitspakets , in diesem Fall die zugewiesenen read-Bereiche
                    newThread.Start(threadWorkObject)
                Next
                ' warten, auf das Beenden aller Threads
                Console.WriteLine("Main thread: Call Join(), to wait until all ThreadProc ends.")
                For Each oneThread As Threading.Thread In threadList
                    oneThread.Join()
                Next

            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, conMethodeName, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

        Public Sub BwAsync_UpdateViewProgressChanged(ByVal sender As Object, ByVal e As ProgressChangedEventArgs)
            Dim conMethodeName As String = $"{ConstClassName} - {NameOf(BwAsync_UpdateViewProgressChanged)}"

            Try
                Debugger.Break()

            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, conMethodeName, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

        ''' <summary>
        ''' Raised after DoWork returns. An error is shown in a message box, and a normal finish
        ''' sets the main activity text of the status bar to the localized Ready value.
        ''' </summary>
        Private Sub BwAsync_UpdateViewRunWorkerCompleted(ByVal sender As Object, ByVal e As RunWorkerCompletedEventArgs)
            Dim conMethodeName As String = $"{ConstClassName} - {NameOf(BwAsync_UpdateViewRunWorkerCompleted)}()"

            Try
                If Not e.Error Is Nothing Then
                    CustomMessageBox.Show(e.Error.Message)
                Else
                    If e.Cancelled Then
                        Debugger.Break()
                    Else
                        Me.StatusBarPresenter.Hauptaktivität.Text = CSVFeaturesPresenter.Localize.Activity.Ready
                    End If
                End If
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, conMethodeName, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

#End Region

#End Region


    End Class

End Namespace
