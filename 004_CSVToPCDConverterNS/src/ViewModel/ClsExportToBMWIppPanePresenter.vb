' Presents a measurement routine's wrapped commands as a docked pane and links the grid selection
' to the active part program's cursor and execution block. Setting Messprogramm or calling Update
' runs CreateView, which copies WrappedCommands into a fresh ListCollectionView. Grid selections
' reach OnSelectedItemChanged, which updates SelectedItem and the status bar. It can then
' reposition the part program through keystrokes and the PCDLRN Commands object. Three toggle
' properties raise Shared events, so every subscriber hears a change made on any instance. Most
' derived properties read through CSVFeaturesPresenter with null propagation, so they yield
' Nothing until that presenter and its children exist.
Imports System.Collections.ObjectModel
Imports System.Runtime.CompilerServices
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Controls
Imports System.Windows.Input
Imports PCDLRN
Imports AvalonDock.Presentation.ViewModel
Imports Common.BasisKlassen
Imports Common.WpfCustomControlLib
Imports Common.PCDWrapper
Imports Common.Presentation.StatusBarViewModel
Imports Common.BMWExportIpp
Imports Common.Helper.nRelayCommand
Imports System.ComponentModel
Imports System.Windows.Threading

Namespace ViewModel
    ''' <summary>
    ''' Inherits PaneViewModel so the workspace can host it as a document. Command_CloseDocument
    ''' removes it from that workspace's _files collection.
    ''' </summary>
    Public Class ClsExportToBMWIppPanePresenter
        Inherits PaneViewModel

        Dim Date1 As DateTime = Nothing

        ''' <summary>
        ''' Set to Now each time Command_EventInitialized runs, so it holds the time of the latest
        ''' grid initialization rather than the first.
        ''' </summary>
        Public Property DateTimeAtStart As DateTime = Nothing

        Dim AsyncWorker As BackgroundWorker

        ''' <summary>
        ''' The three delegates give the Shared events below their signatures. Each passes only the
        ''' new value, so a handler cannot tell which instance raised it.
        ''' </summary>
        Public Delegate Sub SelectionModeDelegate(_SelectionMode As DataGridSelectionMode)
        Public Delegate Sub IsInSyncWithCursorInMeasurementRoutineDelegate(_IsInSyncWithCursorInMeasurementRoutine As Boolean)
        Public Delegate Sub IsSentKeysPathLinesFromCursorDelegate(_IsSentKeysPathLinesFromCursor As Boolean)

        ''' <summary>
        ''' Shared events hold their handlers' delegates for the life of the type, so a subscriber
        ''' stays reachable until it removes its handler.
        ''' </summary>
        Public Shared Event SelectionModeChanged As SelectionModeDelegate

        Public Shared Event IsInSyncWithCursorInMeasurementRoutineChanged As IsInSyncWithCursorInMeasurementRoutineDelegate

        Public Shared Event IsSentKeysPathLinesFromCursorChanged As IsSentKeysPathLinesFromCursorDelegate

        ''' <summary>
        ''' Prefix for every trace line and message-box title written by the methods of this class.
        ''' </summary>
        Private Const ConstClassName As String = "ClsAktivesMessprogrammPresenter"

        ''' <summary>
        ''' Supplies the IsPathLinesFromCursorEnabled flag that TurnPathLinesFromCursorOn waits on.
        ''' It also supplies VM_PCD, the route to the running application and its active part
        ''' program. Being ReadOnly, it can only be assigned in a constructor or initializer.
        ''' </summary>
        Private ReadOnly WorkspacePresenter As ViewModel_Workspace
        Private _CSVFeaturesPresenter As ViewModel_CSVFeatures
        ''' <summary>
        ''' Root of most read-only properties below. Because they use ?., each returns Nothing while
        ''' this presenter is Nothing instead of throwing.
        ''' </summary>
        Public ReadOnly Property CSVFeaturesPresenter As ViewModel_CSVFeatures
            Get
                Return _CSVFeaturesPresenter
            End Get
        End Property

        Private _CommandsPresenter As ViewModel_Commands
        Public ReadOnly Property CommandsPresenter As ViewModel_Commands
            Get
                Return _CommandsPresenter
            End Get
        End Property
        Public Sub New()

        End Sub

        Private _SettingsPresenter As ClsAktivesMessprogrammSettingsPresenter
        Public ReadOnly Property SettingsPresenter As ClsAktivesMessprogrammSettingsPresenter
            Get
                Return _SettingsPresenter
            End Get
        End Property

        Private _ObservableCollectionWrappedCommandPresenter As ObservableCollection(Of ClsWrappedCommandPresenter)
        ''' <summary>
        ''' CreateView replaces this with a new, empty collection on every run, so any items added
        ''' earlier are dropped when the view is rebuilt.
        ''' </summary>
        Public Property ObservableCollectionWrappedCommandPresenter As ObservableCollection(Of ClsWrappedCommandPresenter)
            Get
                Return _ObservableCollectionWrappedCommandPresenter
            End Get
            Set(ByVal value As ObservableCollection(Of ClsWrappedCommandPresenter))
                _ObservableCollectionWrappedCommandPresenter = value
            End Set
        End Property

        Private _LCVMessprogramm As ListCollectionView
        ''' <summary>
        ''' Rebuilt by CreateView around a copied ObservableCollection. Later changes to
        ''' WrappedCommands do not appear here until CreateView runs again.
        ''' </summary>
        Public Property LCVMessprogramm As ListCollectionView
            Get
                Return _LCVMessprogramm
            End Get
            Set(value As ListCollectionView)
                _LCVMessprogramm = value
                OnPropertyChanged("LCVMessprogramm")
            End Set
        End Property

        Private _LCVMessprogrammShort As ListCollectionView
        Public Property LCVMessprogrammShort As ListCollectionView
            Get
                Return _LCVMessprogrammShort
            End Get
            Set(value As ListCollectionView)
                _LCVMessprogrammShort = value
                OnPropertyChanged("LCVMessprogrammShort")
            End Set
        End Property

        ''' <summary>
        ''' This and the following ClsListCollectionViewPresenter properties each raise
        ''' PropertyChanged on every assignment, even when the same instance is set again.
        ''' </summary>
        Private _LCVCommandPresenter As ClsListCollectionViewPresenter
        Public Property LCVCommandPresenter As ClsListCollectionViewPresenter
            Get
                Return _LCVCommandPresenter
            End Get
            Set(value As ClsListCollectionViewPresenter)
                _LCVCommandPresenter = value
                OnPropertyChanged("LCVCommandPresenter")
            End Set
        End Property

        Private _FeatureCommandPresenter As ClsListCollectionViewPresenter
        Public Property FeatureCommandPresenter As ClsListCollectionViewPresenter
            Get
                Return _FeatureCommandPresenter
            End Get
            Set(value As ClsListCollectionViewPresenter)
                _FeatureCommandPresenter = value
                OnPropertyChanged("FeatureCommandPresenter")
            End Set
        End Property

        Private _DimensionCommandPresenter As ClsListCollectionViewPresenter
        Public Property DimensionCommandPresenter As ClsListCollectionViewPresenter
            Get
                Return _DimensionCommandPresenter
            End Get
            Set(value As ClsListCollectionViewPresenter)
                _DimensionCommandPresenter = value
                OnPropertyChanged("DimensionCommandPresenter")
            End Set
        End Property
        Private _LabelCommandPresenter As ClsListCollectionViewPresenter
        Public Property LabelCommandPresenter As ClsListCollectionViewPresenter
            Get
                Return _LabelCommandPresenter
            End Get
            Set(value As ClsListCollectionViewPresenter)
                _LabelCommandPresenter = value
                OnPropertyChanged("LabelCommandPresenter")
            End Set
        End Property

        Private _FidesCommentCommandPresenter As ClsListCollectionViewPresenter
        Public Property FidesCommentCommandPresenter As ClsListCollectionViewPresenter
            Get
                Return _FidesCommentCommandPresenter
            End Get
            Set(value As ClsListCollectionViewPresenter)
                _FidesCommentCommandPresenter = value
                OnPropertyChanged("FidesCommentCommandPresenter")
            End Set
        End Property

        Private _CommentCommandPresenter As ClsListCollectionViewPresenter
        Public Property CommentCommandPresenter As ClsListCollectionViewPresenter
            Get
                Return _CommentCommandPresenter
            End Get
            Set(value As ClsListCollectionViewPresenter)
                _CommentCommandPresenter = value
                OnPropertyChanged("CommentCommandPresenter")
            End Set
        End Property

        Private _ObjectAboutToExecuteCommandPresenter As ClsListCollectionViewPresenter
        Public Property ObjectAboutToExecuteCommandPresenter As ClsListCollectionViewPresenter
            Get
                Return _ObjectAboutToExecuteCommandPresenter
            End Get
            Set(value As ClsListCollectionViewPresenter)
                _ObjectAboutToExecuteCommandPresenter = value
                OnPropertyChanged("ObjectAboutToExecuteCommandPresenter")
            End Set
        End Property

        Private _Messprogramm As ClsMessprogramm
        ''' <summary>
        ''' CreateView runs before the notification, so code reacting to "Messprogramm" already
        ''' finds LCVMessprogramm rebuilt. Assigning the same instance still forces a rebuild.
        ''' </summary>
        Public Property Messprogramm As ClsMessprogramm
            Get
                Return _Messprogramm
            End Get
            Set(ByVal value As ClsMessprogramm)
                _Messprogramm = value
                CreateView()
                OnPropertyChanged("Messprogramm")
            End Set
        End Property

        ''' <summary>
        ''' Has no backing field and raises no notification; it re-reads on every get. Unlike its
        ''' neighbours it dereferences CSVFeaturesPresenter with a plain dot, so that presenter must
        ''' be set. It returns Nothing only when WrappedPPs is Nothing.
        ''' </summary>
        Public ReadOnly Property LCVWrappedCommands As ListCollectionView
            Get
                Return If(CSVFeaturesPresenter.WrappedPPs IsNot Nothing, CSVFeaturesPresenter.WrappedPPs.LCVWrappedCommands, Nothing)
            End Get
        End Property

        Private _LCVFeatureOfInterestsCommands As ListCollectionView
        Public Property LCVFeatureOfInterestsCommands As ListCollectionView
            Get
                Return _LCVFeatureOfInterestsCommands
            End Get
            Set(value As ListCollectionView)
                _LCVFeatureOfInterestsCommands = value
                OnPropertyChanged("LCVFeatureOfInterestsCommands")
            End Set
        End Property
        Private _LCVFeatureOfInterestsNotPresentInPPCommands As ListCollectionView
        Public Property LCVFeatureOfInterestsNotPresentInPPCommands As ListCollectionView
            Get
                Return _LCVFeatureOfInterestsNotPresentInPPCommands
            End Get
            Set(value As ListCollectionView)
                _LCVFeatureOfInterestsNotPresentInPPCommands = value
                OnPropertyChanged("LCVFeatureOfInterestsNotPresentInPPCommands")
            End Set
        End Property
        ''' <summary>
        ''' Used by CreateView for the "Ready" status text. Nothing here when CSVFeaturesPresenter
        ''' is Nothing, which the Finally block in CreateView checks before use.
        ''' </summary>
        Public ReadOnly Property Localize As Common.Localization.CSVConverterView.ViewModel.LocalizeCSV
            Get
                Return CSVFeaturesPresenter?.Localize
            End Get
        End Property

        Public ReadOnly Property WorkspaceView As ViewModel_Workspace
            Get
                Return CSVFeaturesPresenter?.VM_AvalonWorkspace
            End Get
        End Property
        Public ReadOnly Property MainWindowView As ViewModel_MainWindow
            Get
                Return CSVFeaturesPresenter?.VM_MainWindow
            End Get
        End Property
        ''' <summary>
        ''' Two null-propagating hops: Nothing if either CSVFeaturesPresenter or its VM_MainWindow
        ''' is Nothing.
        ''' </summary>
        Public ReadOnly Property StatusBarView As ClsStatusBarPresenter
            Get
                Return MainWindowView?.VM_StatusBar
            End Get
        End Property

        Public ReadOnly Property WrappedCommands As ClsCommandsWrapper
            Get
                Return CSVFeaturesPresenter?.WrappedCommands
            End Get
        End Property
        Public ReadOnly Property DatagridSettingsView As DatagridSettingsView
            Get
                Return CSVFeaturesPresenter?.DatagridSettingsView
            End Get
        End Property

        Private _DataGridSelectionMode As DataGridSelectionMode = Nothing
        ''' <summary>
        ''' The setter has no equality check, so assigning the current value still raises both the
        ''' Shared event and PropertyChanged. The Shared event fires first.
        ''' </summary>
        Public Property DataGridSelectionMode As DataGridSelectionMode
            Get
                Return _DataGridSelectionMode
            End Get
            Set(value As DataGridSelectionMode)
                _DataGridSelectionMode = value
                RaiseEvent SelectionModeChanged(value)
                OnPropertyChanged("DataGridSelectionMode")
            End Set
        End Property

        Private _IsInSyncWithCursorInMeasurementRoutine As Boolean
        ''' <summary>
        ''' Switching this on immediately applies the current SelectedItem as the execution block; a
        ''' Nothing selection changes only the flag. Switching it off does not undo a block already
        ''' set. From then on, OnSelectedItemChanged applies each new selection.
        ''' </summary>
        Public Property IsInSyncWithCursorInMeasurementRoutine As Boolean
            Get
                Return _IsInSyncWithCursorInMeasurementRoutine
            End Get
            Set(value As Boolean)
                _IsInSyncWithCursorInMeasurementRoutine = value
                RaiseEvent IsInSyncWithCursorInMeasurementRoutineChanged(value)
                If value Then SetExecutionBlockToSelectedCommand(SelectedItem)
                OnPropertyChanged("IsInSyncWithCursorInMeasurementRoutine")
            End Set
        End Property

        Private _IsSentKeysPathLinesFromCursor As Boolean
        ''' <summary>
        ''' Only stores and broadcasts the value. OnSelectedItemChanged checks it on each selection
        ''' to decide whether to send the path-lines keystrokes.
        ''' </summary>
        Public Property IsSentKeysPathLinesFromCursor As Boolean
            Get
                Return _IsSentKeysPathLinesFromCursor
            End Get
            Set(value As Boolean)
                _IsSentKeysPathLinesFromCursor = value
                RaiseEvent IsSentKeysPathLinesFromCursorChanged(value)
                OnPropertyChanged("IsSentKeysPathLinesFromCursor")
            End Set
        End Property

        Private _IsGetAlignmentID As Boolean
        Public Property IsGetAlignmentID As Boolean
            Get
                Return _IsGetAlignmentID
            End Get
            Set(ByVal value As Boolean)
                _IsGetAlignmentID = value
                OnPropertyChanged("IsGetAlignmentID")
            End Set
        End Property

        ''' <summary>
        ''' No field of its own: the getter is the workspace flag. Setting False only clears that
        ''' flag and sends no keystrokes. Either way, the setter dereferences the active part
        ''' program's Commands first, so a part program must be open.
        ''' </summary>
        Public Property IsPathLinesFromCursorRequested As Boolean
            Get
                Return WorkspacePresenter.IsPathLinesFromCursorEnabled
            End Get
            Set(value As Boolean)
                WorkspacePresenter.IsPathLinesFromCursorEnabled = value
                ' When value is True, TurnPathLinesFromCursorOn clears the workspace flag before
                ' retrying, so after this call the getter reports the state that call reached, not
                ' the value just assigned.
                Dim _Cmds As Commands = WorkspacePresenter.VM_PCD.ActivePartProgramm.Commands
                ' The current command is captured once here. The keystroke loop then puts the
                ' cursor back behind this same command on every retry.
                Dim _Cmd As Command = _Cmds.CurrentCommand
                Dim _WCmd As New ClsCommandWrapper(_Cmd, Nothing)

                ' The trace runs only when TurnPathLinesFromCursorOn returns True. Its
                ' interpolation calls the getter again and so logs the live workspace flag.
                If value AndAlso TurnPathLinesFromCursorOn(_Cmds, _WCmd) Then Trace.WriteLine($"IsPathLinesFromCursorRequested = {IsPathLinesFromCursorRequested}")
                OnPropertyChanged("IsPathLinesFromCursorRequested")
            End Set
        End Property

        ''' <summary>
        ''' Stored on Messprogramm, not here, so Messprogramm must be set before either accessor is
        ''' used. Replacing Messprogramm changes what the getter returns, but no notification for
        ''' this property is raised then.
        ''' </summary>
        Public Property IsAttachedWrappedPPsHaveBeenVerified As Boolean
            Get
                Return Messprogramm.IsAttachedWrappedPPsHaveBeenVerified
            End Get
            Set(ByVal value As Boolean)
                Messprogramm.IsAttachedWrappedPPsHaveBeenVerified = value
                OnPropertyChanged("IsAttachedWrappedPPsHaveBeenVerified")
            End Set
        End Property

        ''' <summary>
        ''' Milliseconds passed to Thread.Sleep twice per retry in TurnPathLinesFromCursorOn. With
        ''' the default 1000, one attempt blocks the calling thread for at least 100 + 1000 + 1000 =
        ''' 2100 ms.
        ''' </summary>
        Private _IntervalSleepThread As Integer = 1000
        Public Property IntervalSleepThread As Integer
            Get
                Return _IntervalSleepThread
            End Get
            Set(value As Integer)
                _IntervalSleepThread = value
                OnPropertyChanged("IntervalSleepThread")
            End Set
        End Property

        Private _SelectedItem As ClsWrappedCommandPresenter
        ''' <summary>
        ''' A non-Nothing value is stored only when value.Equals reports a difference, so the
        ''' equality defined by ClsWrappedCommandPresenter decides. Nothing is always stored and
        ''' notified, even when the field is already Nothing.
        ''' </summary>
        Public Property SelectedItem As ClsWrappedCommandPresenter
            Get
                Return _SelectedItem
            End Get
            Set(value As ClsWrappedCommandPresenter)
                If value Is Nothing OrElse Not value.Equals(_SelectedItem) Then
                    _SelectedItem = value
                    OnPropertyChanged("SelectedItem")
                End If
            End Set
        End Property
        Private _IsCommandDetailsVisible As Boolean = True
        ''' <summary>
        ''' Defaults to True and notifies only on an actual change, unlike most setters in this
        ''' class.
        ''' </summary>
        Public Property IsCommandDetailsVisible As Boolean
            Get
                Return _IsCommandDetailsVisible
            End Get
            Set(value As Boolean)
                If _IsCommandDetailsVisible <> value Then
                    _IsCommandDetailsVisible = value
                    OnPropertyChanged("IsCommandDetailsVisible")
                End If
            End Set
        End Property
        ''' <summary>
        ''' A public auto-property serving as the store behind BMWIppExport. Writing it directly
        ''' skips the PropertyChanged raised by the wrapper below.
        ''' </summary>
        Public Property _BMWIppExport As BMWIppExport
        Public Property BMWIppExport As BMWIppExport
            Get
                Return _BMWIppExport
            End Get
            Set(value As BMWIppExport)
                _BMWIppExport = value
                OnPropertyChanged("BMWIppExport")
            End Set
        End Property

        ''' <summary>
        ''' Rebuilds the view, then runs CreateSortedLCVsByFilter. Both catch their own exceptions
        ''' and show them as warnings, so this catch only sees errors that escape them, such as one
        ''' thrown from CreateView's Finally block.
        ''' </summary>
        Public Sub Update()
            Const ConstMethodName As String = NameOf(Update)
            Dim ConstClassAndMethodName As String = $"{ConstClassName} - {ConstMethodName}"
            Try
                Dim start As Date = Now

                Trace.WriteLine($"{ConstClassAndMethodName} Started at = {DateHelper.GetFormattedTime()}")

                CreateView()
                CreateSortedLCVsByFilter()
                Trace.WriteLine($"{ConstClassAndMethodName} Time to complete {ConstMethodName} = {DateHelper.GetFormattedTimeSpan(start)}")
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, ConstClassAndMethodName, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

        Public Sub CreateSortedLCVsByFilter()
            Const ConstMethod As String = NameOf(CreateSortedLCVsByFilter)
            Dim ConstMethodName As String = String.Format("{0} - {1}", ConstClassName, ConstMethod)
            Try
                Dim StartDate As Date = Now

                Trace.WriteLine($"{ConstMethodName} Started at = {DateHelper.GetFormattedTime()}")
                Dim ProgramStartTime As Date = Now

                Trace.WriteLine($"Time to create {NameOf(FidesCommentCommandPresenter)} = {DateHelper.GetFormattedTimeSpan(ProgramStartTime)}")
                Trace.WriteLine($"{ConstMethodName} Time to complete {ConstMethod} = {DateHelper.GetFormattedTimeSpan(StartDate)}")
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, ConstMethodName, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

        ''' <summary>
        ''' These predicates take a ClsWrappedCommandPresenter and read de.WrappedCommand without a
        ''' Nothing check, so every item tested must carry a wrapped command.
        ''' </summary>
        Public Function FeatureFilter(ByVal de As ClsWrappedCommandPresenter) As Boolean
            Return de.WrappedCommand.IsFeature OrElse de.WrappedCommand.IsESF
        End Function

        Public Function DimensionFilter(ByVal de As ClsWrappedCommandPresenter) As Boolean
            ' Besides IsDimension, it accepts any command whose Type, converted to its integer
            ' value, equals 1001.
            Return de.WrappedCommand.IsDimension OrElse CInt(de.WrappedCommand.Type) = 1001
        End Function

        Public Function CommentFilter(ByVal de As ClsWrappedCommandPresenter) As Boolean
            Return de.WrappedCommand.IsComment
        End Function
        Public Function FidesCommentFilter(ByVal de As ClsWrappedCommandPresenter) As Boolean
            ' If() evaluates only the chosen branch, so WComment is read only for comments, and
            ' every non-comment returns False without touching it.
            Return If(de.WrappedCommand.IsComment, de.WrappedCommand.WComment.IsFidesComment, False)
        End Function

        Public Function LabelFilter(ByVal de As ClsWrappedCommandPresenter) As Boolean
            ' Compares Type with the OBTYPE value whose underlying integer is 72.
            Return de.WrappedCommand.Type = CType(72, OBTYPE)
        End Function

        ''' <summary>
        ''' Takes the sender and new selection from a ClsListCollectionViewPresenter. Steps run in
        ''' order: status text, SelectedItem, optional path-lines keystrokes, then the optional
        ''' execution block. With both toggles on, the keystroke loop repositions the cursor before
        ''' the insertion point and execution block are set.
        ''' </summary>
        Private Sub OnSelectedItemChanged(ByVal sender As ClsListCollectionViewPresenter, ByVal selected As ClsWrappedCommandPresenter)
            Const ConstMethod As String = NameOf(OnSelectedItemChanged)
            Dim ConstMethodName As String = $"{ConstClassName} - {ConstMethod}"
            Try
                If selected IsNot Nothing AndAlso selected.WrappedCommand IsNot Nothing Then
                    Trace.WriteLine($"SelectedItemChanged: {selected.WrappedCommand.ID}")
                    If StatusBarView IsNot Nothing Then StatusBarView.Hauptaktivität.Text = $"Selektiert: {selected.WrappedCommand.ID}"
                Else
                    Trace.WriteLine($"SelectedItemChanged: Nothing selected")
                End If
                ' Assigned even when selected is Nothing, so clearing the grid selection also
                ' clears SelectedItem.
                SelectedItem = selected

                If IsSentKeysPathLinesFromCursor AndAlso selected IsNot Nothing AndAlso selected.WrappedCommand IsNot Nothing Then
                    ' Starts False; only move, DCC-feature and active-tip commands set it. Any
                    ' other command kind skips the keystrokes entirely.
                    Dim IsStartAtCurrentCommandEnabled As Boolean
                    If selected.WrappedCommand.IsMove Then
                        IsStartAtCurrentCommandEnabled = True
                    ElseIf selected.WrappedCommand.IsDCCFeature Then
                        IsStartAtCurrentCommandEnabled = True
                    ElseIf selected.WrappedCommand.IsActiveTip Then
                        IsStartAtCurrentCommandEnabled = True
                    End If
                    ' The Boolean result is ignored here; a failed attempt shows only through the
                    ' workspace flag.
                    If IsStartAtCurrentCommandEnabled Then TurnPathLinesFromCursorOn(selected.WrappedCommand.Commands, selected.WrappedCommand)
                End If
                If selected IsNot Nothing AndAlso IsInSyncWithCursorInMeasurementRoutine Then
                    SetExecutionBlockToSelectedCommand(selected)
                End If
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, ConstMethodName, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

        ''' <summary>
        ''' Moves the part program's insertion point behind the selected command and makes it
        ''' current. The redraw runs only if SetCurrentCommand returned True. The command's
        ''' Commands.Parent then receives the same command as both bounds of SetExecutionBlock. A
        ''' Nothing argument does nothing.
        ''' </summary>
        Private Sub SetExecutionBlockToSelectedCommand(_SelectedCommand As ClsWrappedCommandPresenter)
            Const ConstMethod As String = NameOf(SetExecutionBlockToSelectedCommand)
            Dim ConstMethodName As String = $"{ConstClassName} - {ConstMethod}"
            Try
                If _SelectedCommand IsNot Nothing Then
                    Dim _WCmd As ClsCommandWrapper = _SelectedCommand.WrappedCommand
                    _WCmd.Commands.InsertionPointAfter(_WCmd.Command)
                    If _WCmd.Commands.SetCurrentCommand(_WCmd.Command) Then
                        _WCmd.Commands.CurrentCommand.ReDraw()
                    End If
                    If _WCmd Is Nothing Then Debugger.Break()
                    _WCmd.Commands.Parent.SetExecutionBlock(_WCmd.Command, _WCmd.Command)
                End If
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, ConstMethodName, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

        ''' <summary>
        ''' Clears the workspace flag first, so the loop body runs at least once. Each pass
        ''' activates the application, sends the keystroke, repositions the cursor and waits. The
        ''' loop ends only when the flag becomes True, which nothing in this method sets. The result
        ''' is that flag, or False if an exception ends the loop.
        ''' </summary>
        Private Function TurnPathLinesFromCursorOn(_Cmds As Commands, _WCurrentCommand As ClsCommandWrapper) As Boolean
            Const ConstMethod As String = NameOf(TurnPathLinesFromCursorOn)
            Dim ConstMethodName As String = $"{ConstClassName} - {ConstMethod}"
            Dim IsSuccess As Boolean = False
            Try
                WorkspacePresenter.IsPathLinesFromCursorEnabled = False
                While Not WorkspacePresenter.IsPathLinesFromCursorEnabled
                    WorkspacePresenter.VM_PCD.PCD.SetActive()
                    System.Threading.Thread.Sleep(100)
                    ' In SendKeys syntax, % is Alt and + is Shift, and the parentheses apply both
                    ' to P. SendWait returns only after the keys have been processed.
                    System.Windows.Forms.SendKeys.SendWait("(%+P)")
                    System.Threading.Thread.Sleep(IntervalSleepThread)
                    ' The cursor goes behind the command found by its Uid. A False result only
                    ' means the next pass tries again.
                    Dim IsCurrentCommandSet As Boolean = _Cmds.SetCurrentCommand(_WCurrentCommand.Uid.FindCommandAndPositionCursorBehindIt())
                    System.Threading.Thread.Sleep(IntervalSleepThread)
                    If IsCurrentCommandSet Then
                        Dim _Cmd As Command = _Cmds.CurrentCommand
                    End If
                End While
                IsSuccess = WorkspacePresenter.IsPathLinesFromCursorEnabled
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, ConstMethodName, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return IsSuccess
        End Function

        Private Sub OnObjectAboutToExecute(_PartProg As PartProgram, _Cmd As Command)
            Const ConstMethod As String = NameOf(OnObjectAboutToExecute)
            Dim ConstMethodName As String = $"{ConstClassName} - {ConstMethod}"
            Try
                Trace.WriteLine($"{ConstMethodName}")
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, ConstMethodName, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

        ''' <summary>
        ''' Shows a wait cursor and status text, copies WrappedCommands into a new collection behind
        ''' LCVMessprogramm, and resets the presenter collection. If WrappedCommands is Nothing, the
        ''' collection constructor throws ArgumentNullException, which is shown as a warning.
        ''' </summary>
        Private Sub CreateView()
            Const ConstMethodNameShort As String = NameOf(CreateView)
            Dim ConstMethodName As String = String.Format("{0} - {1}", ConstClassName, ConstMethodNameShort)
            Try
                Dim StartDate As Date = Now
                ' Both MainWindowView and StatusBarView are dereferenced without checks here. If
                ' either is Nothing, the rest of the Try is skipped and the Finally block still
                ' runs.
                MainWindowView.Cursor = Cursors.Wait
                StatusBarView.Hauptaktivität.Text = "Loading view"
                Services.PresenterServices.PumpEvents()

                Dim StepStart As Date = Now
                ' The ObservableCollection constructor copies the current elements, so the view
                ' holds a snapshot of WrappedCommands at this moment.
                Dim _WrappedCommands As New ObservableCollection(Of ClsCommandWrapper)(WrappedCommands)
                LCVMessprogramm = New ListCollectionView(_WrappedCommands)
                Trace.WriteLine($"{ConstMethodName} Time to create ObservableCollectionWrappedCommand = {DateHelper.GetFormattedTimeSpan(StepStart)}")

                StatusBarView.Hauptaktivität.Text = Localize.Activity.Ready
                MainWindowView.Cursor = Cursors.Arrow
                Services.PresenterServices.PumpEvents()

                StepStart = Now
                ' Replaced with an empty collection; nothing in this method fills it.
                ObservableCollectionWrappedCommandPresenter = New ObservableCollection(Of ClsWrappedCommandPresenter)

                Trace.WriteLine($"{ConstMethodName} Time to create {NameOf(ObservableCollectionWrappedCommandPresenter)} = {DateHelper.GetFormattedTimeSpan(StepStart)}")
                Trace.WriteLine($"{ConstMethodName} Time to complete {ConstMethodNameShort} = {DateHelper.GetFormattedTimeSpan(StartDate)}")
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, ConstMethodName, MessageBoxButton.OK, MessageBoxImage.Warning)
            Finally
                ' The Finally block restores the arrow cursor and the Ready text after success or
                ' failure, checking for Nothing this time. The last line is unguarded, so
                ' CSVFeaturesPresenter must exist even when the Try failed.
                If MainWindowView IsNot Nothing Then MainWindowView.Cursor = Cursors.Arrow
                If StatusBarView IsNot Nothing AndAlso Localize IsNot Nothing Then StatusBarView.Hauptaktivität.Text = Localize.Activity.Ready
                CSVFeaturesPresenter.VM_PCD.IsPCDVisible = True
            End Try
        End Sub

        ''' <summary>
        ''' Captures the active part program's current command before anything changes. If the edit
        ''' window is hidden, it is shown for the keystroke loop and hidden again afterwards. A
        ''' window the user already had open stays open.
        ''' </summary>
        Private Sub IsSentKeysFromCodeHasChanged(_IsSentKeysForPathLinesFromCursor As Boolean, _WCmd As ClsCommandWrapper)
            Const ConstMethodNameShort As String = NameOf(IsSentKeysFromCodeHasChanged)
            Dim ConstMethodName As String = $"{NameOf(ClsListCollectionViewPresenter)} - {NameOf(IsSentKeysFromCodeHasChanged)}"
            Try
                Dim ActivePartProg As PartProgram = WorkspacePresenter.VM_PCD.PCD.ActivePartProgram
                Dim IsActivePartProgVisible As Boolean = ActivePartProg.EditWindow.Visible
                Dim _Cmds As Commands = ActivePartProg.Commands
                Dim _WCurrentCommand As New ClsCommandWrapper(_Cmds.CurrentCommand, Nothing)

                Dim IsEditWindowOpened As Boolean = False
                If Not IsActivePartProgVisible Then
                    IsEditWindowOpened = True
                    WorkspacePresenter.VM_PCD.PCD.ActivePartProgram.EditWindow.Visible = True
                End If

                If Not TurnPathLinesFromCursorOn(_Cmds, _WCurrentCommand) Then
                    Debugger.Break()
                End If
                If IsEditWindowOpened Then
                    WorkspacePresenter.VM_PCD.PCD.ActivePartProgram.EditWindow.Visible = False
                End If
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, ConstMethodName, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

#Region "Commands"
        ''' <summary>
        ''' Created on the first get and cached, so every later binding shares one instance.
        ''' CanExecute always returns True. A DataGrid parameter adds a trace of its name; any other
        ''' parameter only updates DateTimeAtStart.
        ''' </summary>
        Protected _Command_EventInitialized As RelayCommand
        Public ReadOnly Property Command_EventInitialized As RelayCommand
            Get
                Dim _OwnerClassName As String = $"{ConstClassName} - {NameOf(Command_EventInitialized)}"
                If _Command_EventInitialized Is Nothing Then
                    _Command_EventInitialized = New RelayCommand(Sub(obj)
                                                                     Try

                                                                         Dim dataGrid = TryCast(obj, DataGrid)
                                                                         DateTimeAtStart = Now
                                                                         If dataGrid IsNot Nothing Then
                                                                             Trace.WriteLine($"{_OwnerClassName} {ConstClassName} {dataGrid.Name}")
                                                                         End If
                                                                     Catch ex As Exception
                                                                         CustomMessageBox.Show(ex.Message, _OwnerClassName, MessageBoxButton.OK, MessageBoxImage.Error)
                                                                     End Try
                                                                 End Sub, Function() True)
                End If
                Return _Command_EventInitialized
            End Get
        End Property

        Protected _Command_CloseDocument As RelayCommand

        ''' <summary>
        ''' Lazily created and cached like Command_EventInitialized. Executing it removes this
        ''' presenter from the workspace's _files collection. It does nothing when WorkspaceView is
        ''' Nothing, and Remove simply returns False when the presenter is not in the collection.
        ''' </summary>
        Public ReadOnly Property Command_CloseDocument As RelayCommand
            Get
                Const _MethodName As String = NameOf(Command_CloseDocument)
                Dim _OwnerClassName As String = $"{ConstClassName}- {_MethodName}"
                If _Command_CloseDocument Is Nothing Then
                    _Command_CloseDocument = New RelayCommand(Sub()
                                                                  Try
                                                                      Trace.WriteLine($"{_OwnerClassName} - {ConstClassName}")
                                                                      WorkspaceView?._files.Remove(Me)
                                                                  Catch ex As Exception
                                                                      CustomMessageBox.Show(ex.Message, _OwnerClassName, MessageBoxButton.OK, MessageBoxImage.Error)
                                                                  End Try
                                                              End Sub, Function() True)
                End If
                Return _Command_CloseDocument
            End Get
        End Property
#End Region
    End Class
End Namespace
