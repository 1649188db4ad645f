' Exposes the command list of the active PCDLRN part program to a docked WPF pane as bindable
' collections and filtered views, and pushes list selections back into the part program.
' InitializeAsync creates the wrapped command list if it is missing; it and Update then call
' CreateView, which wraps each command in a ClsWrappedCommandPresenter, and then
' CreateSortedLCVsByFilter, which layers feature, dimension, label, comment and FIDES-comment
' views over that one collection. All context (workspace, main window, status bar, localization,
' wrapped commands) is reached through Messprogramm.CSVFeaturesPresenter, so Messprogramm must be
' set before anything is built. On a selection, OnSelectedItemChanged can move the part program's
' execution block and can send a keystroke to the measurement window that turns on path lines from
' the cursor. Three shared events broadcast changes of the selection mode and of the two sync
' flags to subscribers of every instance.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Threading
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data

Imports AvalonDock.Presentation.ViewModel

Imports Common.Localization.CSVConverterView.ViewModel
Imports Common.PCDConnect.ViewModel
Imports Common.PCDWrapper


Imports CSVToPCDConverter_NS.ViewModel.Services
Imports CSVConverter.Viewmodel
Imports Common.BasisKlassen
Imports Common.Helper.nRelayCommand
Imports Common.PCDInfo
Imports Common.Presentation.StatusBarViewModel
Imports Common.WpfCustomControlLib

Namespace ViewModel
    ''' <summary>
    ''' Acts as an AvalonDock pane view model through IAvalonPane and as a binding source through
    ''' INotifyPropertyChanged. The parameterless constructor does no setup, so the collections and
    ''' views stay Nothing until InitializeAsync or Update builds them.
    ''' </summary>
    Public Class ClsAktivesMessprogrammPresenter
        Implements IAvalonPane
        Implements INotifyPropertyChanged

        Private Date1 As Date = Date.MinValue

        ''' <summary>
        ''' Stamped with Now each time Command_EventInitialized executes, whatever parameter the
        ''' view passes to it.
        ''' </summary>
        Public Property DateTimeAtStart As DateTime = DateTime.MinValue


        Private AsyncWorker As BackgroundWorker


        ''' <summary>
        ''' Shared, so a handler attached here receives changes from every presenter instance. It
        ''' stays attached, and its target stays reachable, until the handler is removed explicitly.
        ''' </summary>
        Public Shared Event SelectionModeChanged As SelectionModeDelegate


        ''' <summary>
        ''' Raised from the IsInSyncWithCursorInMeasurementRoutine setter with the new value. It
        ''' fires before the execution block is moved and before PropertyChanged.
        ''' </summary>
        Public Shared Event IsInSyncWithCursorInMeasurementRoutineChanged As IsInSyncWithCursorInMeasurementRoutineDelegate



        ''' <summary>
        ''' Raised from the IsSentKeysPathLinesFromCursor setter with the new value. The flag itself
        ''' is read in OnSelectedItemChanged to decide whether keystrokes are sent.
        ''' </summary>
        Public Shared Event IsSentKeysPathLinesFromCursorChanged As IsSentKeysPathLinesFromCursorDelegate

        ''' <summary>
        ''' Prefix for the MethodeName strings used in trace lines and message box captions, for
        ''' example "ClsAktivesMessprogrammPresenter - Update".
        ''' </summary>
        Private Const ConstClassName As String = NameOf(ClsAktivesMessprogrammPresenter)

        ''' <summary>
        ''' Handed to each new ClsMessprogramm in Command_EinlesenMessprogramm and tested in that
        ''' command's CanExecute predicate. It is a separate reference from CSVFeaturesView, which
        ''' is reached through Messprogramm instead.
        ''' </summary>
        Private ReadOnly CSVFeaturesPresenter As ViewModel_CSVFeatures

#Region "Properties"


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
        ''' Source collection for LCVCommandPresenter and for all five filtered views. The setter
        ''' raises no PropertyChanged, so the UI sees replacements only through views that are
        ''' rebuilt afterwards.
        ''' </summary>
        Public Property ObservableCollectionWrappedCommandPresenter As ObservableCollection(Of ClsWrappedCommandPresenter)
            Get
                Return _ObservableCollectionWrappedCommandPresenter
            End Get
            Set(value As ObservableCollection(Of ClsWrappedCommandPresenter))
                _ObservableCollectionWrappedCommandPresenter = value
            End Set
        End Property

        Private _LCVMessprogramm As Windows.Data.ListCollectionView
        ''' <summary>
        ''' View over a copy of the ClsCommandWrapper list made in CreateView. It therefore lists
        ''' raw wrappers, while the command presenter views list ClsWrappedCommandPresenter items.
        ''' </summary>
        Public Property LCVMessprogramm As Windows.Data.ListCollectionView
            Get
                Return _LCVMessprogramm
            End Get
            Set(value As Windows.Data.ListCollectionView)
                _LCVMessprogramm = value
                OnPropertyChanged(NameOf(LCVMessprogramm))
            End Set
        End Property

        Private _LCVMessprogrammShort As Windows.Data.ListCollectionView
        Public Property LCVMessprogrammShort As Windows.Data.ListCollectionView
            Get
                Return _LCVMessprogrammShort
            End Get
            Set(value As Windows.Data.ListCollectionView)
                _LCVMessprogrammShort = value
                OnPropertyChanged(NameOf(LCVMessprogrammShort))
            End Set
        End Property

        Private _LCVCommandPresenter As ClsListCollectionViewPresenter
        ''' <summary>
        ''' Unfiltered view over every presenter, built in CreateView with
        ''' ENUM_COMMAND_TYPES.Commands.
        ''' </summary>
        Public Property LCVCommandPresenter As ClsListCollectionViewPresenter
            Get
                Return _LCVCommandPresenter
            End Get
            Set(value As ClsListCollectionViewPresenter)
                _LCVCommandPresenter = value
                ' The property name is passed here and in the next setters as a string literal, so
                ' renaming a property also means editing this string or bindings stop refreshing.
                OnPropertyChanged("LCVCommandPresenter")
            End Set
        End Property

        Private _FeatureCommandPresenter As ClsListCollectionViewPresenter
        ''' <summary>
        ''' Filtered view of features and ESF commands. CreateSortedLCVsByFilter replaces it each
        ''' time it runs.
        ''' </summary>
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
        ''' <summary>
        ''' Filtered view of dimensions plus commands whose Type is 1001.
        ''' </summary>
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
        ''' <summary>
        ''' Filtered view of commands with Type 72, selected by LabelFilter.
        ''' </summary>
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
        ''' <summary>
        ''' Subset of comments whose WComment.IsFidesComment is True. Each of these commands also
        ''' appears in CommentCommandPresenter.
        ''' </summary>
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
        ''' Root of every derived property below. The setter announces only Messprogramm itself, so
        ''' bindings to CSVFeaturesView, Localize, StatusBarView and the rest are not told that
        ''' their values changed with it.
        ''' </summary>
        Public Property Messprogramm As ClsMessprogramm
            Get
                Return _Messprogramm
            End Get
            Set(value As ClsMessprogramm)
                _Messprogramm = value
                OnPropertyChanged("Messprogramm")
            End Set
        End Property

        Public ReadOnly Property CSVFeaturesView As ViewModel_CSVFeatures
            Get
                ' Each derived property walks the chain with ?. and yields Nothing as soon as any
                ' link is missing. The If(..., Nothing) wrapper returns the same value it is
                ' given.
                Return If(Messprogramm?.CSVFeaturesPresenter, Nothing)
            End Get
        End Property

        Public ReadOnly Property Localize As LocalizeCSV
            Get
                Return If(CSVFeaturesView?.Localize, Nothing)
            End Get
        End Property

        Public ReadOnly Property WorkspacePresenter As ViewModel_Workspace
            Get
                Return If(CSVFeaturesView?.VM_AvalonWorkspace, Nothing)
            End Get
        End Property

        Public ReadOnly Property MainWindowView As ViewModel_MainWindow
            Get
                Return If(CSVFeaturesView?.VM_MainWindow, Nothing)
            End Get
        End Property

        Public ReadOnly Property StatusBarView As ClsStatusBarPresenter
            Get
                ' Evaluates the whole chain twice, once for the test and once for the result,
                ' because MainWindowView is computed on every read.
                Return If(MainWindowView IsNot Nothing, MainWindowView.VM_StatusBar, Nothing)
            End Get
        End Property
        Public ReadOnly Property WrappedCommands As ClsCommandsWrapper
            Get
                Return If(CSVFeaturesView?.WrappedCommands, Nothing)
            End Get
        End Property

        Public ReadOnly Property DatagridSettingsView As DatagridSettingsView
            Get
                Return If(CSVFeaturesView?.DatagridSettingsView, Nothing)
            End Get
        End Property


        Private _DataGridSelectionMode As DataGridSelectionMode = DataGridSelectionMode.Single
        ''' <summary>
        ''' Defaults to Single. Every assignment raises the shared SelectionModeChanged and then
        ''' PropertyChanged, even when the value is unchanged.
        ''' </summary>
        Public Property DataGridSelectionMode As DataGridSelectionMode
            Get
                Return _DataGridSelectionMode
            End Get
            Set(value As DataGridSelectionMode)
                _DataGridSelectionMode = value
                RaiseEvent SelectionModeChanged(_DataGridSelectionMode)
                OnPropertyChanged(NameOf(DataGridSelectionMode))
            End Set
        End Property


        Private _IsInSyncWithCursorInMeasurementRoutine As Boolean
        Public Property IsInSyncWithCursorInMeasurementRoutine As Boolean
            Get
                Return _IsInSyncWithCursorInMeasurementRoutine
            End Get
            Set(value As Boolean)
                ' There is no equality check, so assigning the current value still raises both
                ' events and, when True, moves the execution block again.
                _IsInSyncWithCursorInMeasurementRoutine = value
                RaiseEvent IsInSyncWithCursorInMeasurementRoutineChanged(_IsInSyncWithCursorInMeasurementRoutine)
                If value Then
                    ' Turning sync on applies it at once to the current selection. When
                    ' SelectedItem is Nothing, SetExecutionBlockToSelectedCommand does nothing.
                    SetExecutionBlockToSelectedCommand(SelectedItem)
                End If
                OnPropertyChanged(NameOf(IsInSyncWithCursorInMeasurementRoutine))
            End Set
        End Property

        Private _IsSentKeysPathLinesFromCursor As Boolean
        Public Property IsSentKeysPathLinesFromCursor As Boolean
            Get
                Return _IsSentKeysPathLinesFromCursor
            End Get
            Set(value As Boolean)
                ' Only stored and broadcast here. Its effect is in OnSelectedItemChanged, which
                ' sends the path-line keystroke for move, DCC feature and active tip commands
                ' while the flag is True.
                _IsSentKeysPathLinesFromCursor = value
                RaiseEvent IsSentKeysPathLinesFromCursorChanged(_IsSentKeysPathLinesFromCursor)
                OnPropertyChanged(NameOf(IsSentKeysPathLinesFromCursor))
            End Set
        End Property

        Private _IsGetAlignmentID As Boolean
        Public Property IsGetAlignmentID As Boolean
            Get
                Return _IsGetAlignmentID
            End Get
            Set(value As Boolean)
                _IsGetAlignmentID = value
                OnPropertyChanged(NameOf(IsGetAlignmentID))
            End Set
        End Property

        ''' <summary>
        ''' Has no backing field of its own; it reads and writes the workspace flag. Assigning True
        ''' also runs the key sequence through TurnPathLinesFromCursorOn, which blocks until the
        ''' workspace reports path lines as enabled. Requires WorkspacePresenter and an active part
        ''' program.
        ''' </summary>
        Public Property IsPathLinesFromCursorRequested As Boolean
            Get
                Return WorkspacePresenter.IsPathLinesFromCursorEnabled
            End Get
            Set(value As Boolean)
                WorkspacePresenter.IsPathLinesFromCursorEnabled = value
                ' The cursor command is fetched through VM_PCD.ActivePartProgramm and wrapped.
                ' TurnPathLinesFromCursorOn uses that wrapper to put the cursor back behind this
                ' command after each keystroke.
                Dim _Cmds As PCDLRN.Commands = WorkspacePresenter.VM_PCD.ActivePartProgramm.Commands
                Dim _currentCommand = _Cmds.CurrentCommand
                Dim _WCurrentCommand = New ClsCommandWrapper(_currentCommand, Nothing)
                ' With value False the keystroke loop is skipped and only the workspace flag
                ' changes. The trace line is written only when the loop reports the flag True.
                If value AndAlso TurnPathLinesFromCursorOn(_Cmds, _WCurrentCommand) Then
                    Trace.WriteLine(String.Format("IsPathLinesFromCursorRequested = {0}", IsPathLinesFromCursorRequested))
                End If
                OnPropertyChanged(NameOf(IsPathLinesFromCursorRequested))
            End Set
        End Property

        ''' <summary>
        ''' Pass-through to Messprogramm with no null check, so reading or writing it before
        ''' Messprogramm is set throws.
        ''' </summary>
        Public Property IsAttachedWrappedPPsHaveBeenVerified As Boolean
            Get
                Return Messprogramm.IsAttachedWrappedPPsHaveBeenVerified
            End Get
            Set(value As Boolean)
                Messprogramm.IsAttachedWrappedPPsHaveBeenVerified = value
                OnPropertyChanged(NameOf(IsAttachedWrappedPPsHaveBeenVerified))
            End Set
        End Property


        Private _IntervalSleepThread As Integer = 1000
        ''' <summary>
        ''' Milliseconds slept twice in each pass of the TurnPathLinesFromCursorOn loop, once after
        ''' the keystroke and once after the cursor reset. With the default 1000 plus the fixed 100
        ''' ms, each pass takes at least 2100 ms.
        ''' </summary>
        Public Property IntervalSleepThread As Integer
            Get
                Return _IntervalSleepThread
            End Get
            Set(value As Integer)
                _IntervalSleepThread = value
                OnPropertyChanged(NameOf(IntervalSleepThread))
            End Set
        End Property

        Private _SelectedItem As ClsWrappedCommandPresenter
        Public Property SelectedItem As ClsWrappedCommandPresenter
            Get
                Return _SelectedItem
            End Get
            Set(value As ClsWrappedCommandPresenter)

                ' Nothing is always stored and announced, even when the selection was already
                ' Nothing. A non-Nothing value is stored and announced only when Equals returns
                ' False against the current item, so reselecting the same presenter raises no
                ' PropertyChanged.
                If value Is Nothing OrElse Not value.Equals(_SelectedItem) Then
                    _SelectedItem = value
                    OnPropertyChanged(NameOf(SelectedItem))
                End If


            End Set
        End Property


#End Region

        ''' <summary>
        ''' Rebuilds in a fixed order: CreateView first replaces the presenter collection, then
        ''' CreateSortedLCVsByFilter builds the filtered views over that new collection. In the
        ''' reverse order the views would wrap the previous collection. Unlike InitializeAsync, it
        ''' neither creates WrappedCommands nor skips when views already exist.
        ''' </summary>
        Public Sub Update()
            Dim MethodeName As String = $"{ConstClassName} - {NameOf(Update)}"
            ' Failures are reported in a warning CustomMessageBox and then swallowed. The caller
            ' carries on without learning that the rebuild failed.
            Try
                Dim dt As DateTime = Now()
                Trace.WriteLine($"{MethodeName} Started at = {DateHelper.GetFormattedTime()}")

                CreateView()
                CreateSortedLCVsByFilter()
                Trace.WriteLine($"{MethodeName} Time to complete {NameOf(Update)} = {DateHelper.GetFormattedTimeSpan(dt)}")
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, MethodeName, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

        ''' <summary>
        ''' Sorts the presenters into per-kind collections with an If/ElseIf chain, so each command
        ''' lands in at most one collection and the first matching test wins. A command flagged as
        ''' both feature and dimension counts only as a feature, unlike the filter-based views,
        ''' where each filter tests independently.
        ''' </summary>
        Public Sub CreateSortedLCVs()
            Dim MethodeName As String = $"{ConstClassName} - {NameOf(CreateSortedLCVs)}"
            Try
                Dim dt As DateTime = Now()
                Trace.WriteLine($"{MethodeName} Started at = {DateHelper.GetFormattedTime()}")

                Dim FeatureCommandPresenters As New ObservableCollection(Of ClsWrappedCommandPresenter)()
                Dim DimensionCommandPresenters As New ObservableCollection(Of ClsWrappedCommandPresenter)()
                Dim CommentCommandPresenters As New ObservableCollection(Of ClsWrappedCommandPresenter)()
                Dim LabelCommandPresenters As New ObservableCollection(Of ClsWrappedCommandPresenter)()
                Dim FidesCommentCommandPresenters As New ObservableCollection(Of ClsWrappedCommandPresenter)()

                ' Requires CreateView to have filled ObservableCollectionWrappedCommandPresenter.
                ' Iterating Nothing throws, and the Catch below shows the error.
                For Each CmdP In ObservableCollectionWrappedCommandPresenter

                    If CmdP.WrappedCommand.IsFeature OrElse CmdP.WrappedCommand.IsESF Then
                        FeatureCommandPresenters.Add(CmdP)
                    ElseIf CmdP.WrappedCommand.IsDimension Then
                        DimensionCommandPresenters.Add(CmdP)
                    ElseIf CmdP.WrappedCommand.IsComment Then
                        CommentCommandPresenters.Add(CmdP)
                        ' The text must start with "FIDES" under String.StartsWith's
                        ' case-sensitive, culture-sensitive comparison. For example, "FIDES 12"
                        ' matches, while "fides 12" and "Note FIDES" do not. A failed DirectCast
                        ' or a Nothing Comment aborts the whole loop into the Catch.
                        If DirectCast(CmdP.WrappedCommand.CommentCommand, PCDLRN.IComment).Comment.StartsWith("FIDES") Then
                            FidesCommentCommandPresenters.Add(CmdP)
                        End If
                    ElseIf CmdP.WrappedCommand.Type = CType(72, PCDLRN.OBTYPE) Then
                        LabelCommandPresenters.Add(CmdP)
                    End If

                Next
                Trace.WriteLine($"{MethodeName} Time to create all ObservableCollections = {DateHelper.GetFormattedTimeSpan(dt)}")
                Dim dtLCV As DateTime = Now()

                Trace.WriteLine($"{MethodeName} Time to create all ListCollectionView = {DateHelper.GetFormattedTimeSpan(dtLCV)}")
                Trace.WriteLine($"{MethodeName} Time to complete {NameOf(CreateSortedLCVs)} = {DateHelper.GetFormattedTimeSpan(dt)}")

            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, MethodeName, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

        ''' <summary>
        ''' Every view shares the one presenter collection and differs only by its Filter predicate,
        ''' so a command can show in several views. For example, a comment with IsFidesComment True
        ''' appears in both the comment view and the FIDES-comment view.
        ''' </summary>
        Public Sub CreateSortedLCVsByFilter()
            Dim MethodeName As String = $"{ConstClassName} - {NameOf(CreateSortedLCVsByFilter)}"
            Try
                Dim startTime As DateTime = Now()
                Trace.WriteLine($"{MethodeName} Started at = {DateHelper.GetFormattedTime()}")

                '
                ' Nur die ObservableCollection wird angelegt, die anderen werden per Filter gefilterter Teilmenge gewonnen
                ' Die Filter müssen dazu die CommentCommandPresenter-Eigenschaft, die CommandType-Eigenschaft,...
                ' verwenden, um zu sehen, ob das bestimmte Callout angezeigt werden kann oder nicht
                ' welche Kriterien es gibt, nachschauen im ClsWrapperCommand

                Dim dt As DateTime = Now()
                ' Each presenter receives whatever collection
                ' ObservableCollectionWrappedCommandPresenter holds at this moment, so this method
                ' must run after CreateView. Setting Filter on the ListCollectionView re-evaluates
                ' every item against the predicate.
                FeatureCommandPresenter = New ClsListCollectionViewPresenter(Me, ObservableCollectionWrappedCommandPresenter, ENUM_COMMAND_TYPES.Features)
                FeatureCommandPresenter.LCV.Filter = AddressOf FeatureFilter
                Trace.WriteLine($"Time to create {NameOf(FeatureCommandPresenter)} = {DateHelper.GetFormattedTimeSpan(dt)}")

                dt = Now()
                DimensionCommandPresenter = New ClsListCollectionViewPresenter(Me, ObservableCollectionWrappedCommandPresenter, ENUM_COMMAND_TYPES.Dimensions)
                DimensionCommandPresenter.LCV.Filter = AddressOf DimensionFilter
                Trace.WriteLine($"Time to create {NameOf(DimensionCommandPresenter)} = {DateHelper.GetFormattedTimeSpan(dt)}")

                dt = Now()
                LabelCommandPresenter = New ClsListCollectionViewPresenter(Me, ObservableCollectionWrappedCommandPresenter, ENUM_COMMAND_TYPES.Labels)
                LabelCommandPresenter.LCV.Filter = AddressOf LabelFilter
                Trace.WriteLine($"Time to create {NameOf(LabelCommandPresenter)} = {DateHelper.GetFormattedTimeSpan(dt)}")

                dt = Now()
                CommentCommandPresenter = New ClsListCollectionViewPresenter(Me, ObservableCollectionWrappedCommandPresenter, ENUM_COMMAND_TYPES.Comments)
                CommentCommandPresenter.LCV.Filter = AddressOf CommentFilter
                Trace.WriteLine($"Time to create {NameOf(CommentCommandPresenter)} = {DateHelper.GetFormattedTimeSpan(dt)}")

                dt = Now()
                FidesCommentCommandPresenter = New ClsListCollectionViewPresenter(Me, ObservableCollectionWrappedCommandPresenter, ENUM_COMMAND_TYPES.FidesComments)
                FidesCommentCommandPresenter.LCV.Filter = AddressOf FidesCommentFilter
                Trace.WriteLine($"Time to create {NameOf(FidesCommentCommandPresenter)} = {DateHelper.GetFormattedTimeSpan(dt)}")

                Trace.WriteLine($"{MethodeName} Time to complete {NameOf(CreateSortedLCVsByFilter)} = {DateHelper.GetFormattedTimeSpan(startTime)}")

            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, MethodeName, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

        ''' <summary>
        ''' Predicate for the feature view. It returns True for measured features and for ESF
        ''' commands alike.
        ''' </summary>
        Public Function FeatureFilter(de As ClsWrappedCommandPresenter) As Boolean
            Return de.WrappedCommand.IsFeature OrElse de.WrappedCommand.IsESF
        End Function

        Public Function DimensionFilter(de As ClsWrappedCommandPresenter) As Boolean
            ' Besides real dimensions, this admits commands whose Type equals 1001, the only other
            ' value the dimension view accepts.
            Return de.WrappedCommand.IsDimension OrElse de.WrappedCommand.Type = 1001 ' syncPCD funktioniert, sofern ein Feature oder eine Dimension, welche zum Feature gehören, angefahren wird
        End Function

        Public Function CommentFilter(de As ClsWrappedCommandPresenter) As Boolean
            Return de.WrappedCommand.IsComment
        End Function

        Public Function FidesCommentFilter(de As ClsWrappedCommandPresenter) As Boolean
            ' The three-argument If evaluates only the chosen branch, so WComment is read only
            ' when IsComment is True. Non-comments give False without touching WComment.
            Return If(de.WrappedCommand.IsComment, de.WrappedCommand.WComment.IsFidesComment, False)
        End Function

        Public Function LabelFilter(de As ClsWrappedCommandPresenter) As Boolean
            ' Same numeric type test as the label branch in CreateSortedLCVs.
            Return de.WrappedCommand.Type = CType(72, PCDLRN.OBTYPE)
        End Function


#Region "Functions"

        ''' <summary>
        ''' Runs in a fixed order: status bar text, then SelectedItem, then the optional path-line
        ''' keystroke, then the optional execution block move. Because the keystroke loop blocks
        ''' until path lines are on, the execution block is moved only after that loop ends.
        ''' </summary>
        Private Sub OnSelectedItemChanged(sender As ClsListCollectionViewPresenter, selected As ClsWrappedCommandPresenter)
            Dim MethodeName As String = $"{ConstClassName} - {NameOf(OnSelectedItemChanged)}"
            Try

                If selected IsNot Nothing AndAlso selected.WrappedCommand IsNot Nothing Then
                    Trace.WriteLine($"SelectedItemChanged: {selected.WrappedCommand.ID}")
                    If StatusBarView IsNot Nothing Then
                        ' Shows "Selektiert: " followed by the command ID. This step is skipped
                        ' when no status bar is reachable through Messprogramm.
                        StatusBarView.Hauptaktivität.Text = "Selektiert: " & selected.WrappedCommand.ID
                    End If
                Else
                    Trace.WriteLine("SelectedItemChanged: Nothing selected")
                End If

                ' Assigned even for Nothing, which clears the selection and raises PropertyChanged
                ' through the SelectedItem setter.
                SelectedItem = selected
                If IsSentKeysPathLinesFromCursor AndAlso selected IsNot Nothing Then
                    ' Only move commands, DCC features and active tip commands trigger the
                    ' keystroke. Every other kind leaves DoSent False.
                    Dim DoSent As Boolean
                    If selected.WrappedCommand.IsMove Then
                        DoSent = True
                    ElseIf selected.WrappedCommand.IsDCCFeature Then
                        DoSent = True
                    ElseIf selected.WrappedCommand.IsActiveTip Then
                        DoSent = True
                    End If

                    If DoSent Then
                        ' Passes the selected command's own Commands collection and wrapper, so
                        ' after each keystroke the cursor returns behind the selected command
                        ' rather than the earlier cursor command.
                        TurnPathLinesFromCursorOn(selected.WrappedCommand.Commands, selected.WrappedCommand)
                    End If
                End If
                If selected IsNot Nothing Then
                    ' The flag is read at selection time. Switching sync on later is handled by
                    ' the setter, which applies it to whatever SelectedItem is at that point.
                    If IsInSyncWithCursorInMeasurementRoutine Then
                        SetExecutionBlockToSelectedCommand(selected)
                    End If

                End If

            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, MethodeName, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

        ''' <summary>
        ''' Moves the part program's cursor to the selected command and sets an execution block on
        ''' it. Input of Nothing does nothing, and errors go to the warning box.
        ''' </summary>
        Private Sub SetExecutionBlockToSelectedCommand(_SelectedCommand As ClsWrappedCommandPresenter)
            Dim MethodeName As String = $"{ConstClassName} - {NameOf(SetExecutionBlockToSelectedCommand)}"
            Try
                If _SelectedCommand IsNot Nothing Then
                    With _SelectedCommand.WrappedCommand
                        .Commands.InsertionPointAfter(.Command)

                        ' ReDraw runs only when SetCurrentCommand returns True. The execution
                        ' block below is set either way.
                        If .Commands.SetCurrentCommand(.Command) Then
                            .Commands.CurrentCommand.ReDraw()
                        End If

                        If _SelectedCommand.WrappedCommand Is Nothing Then
                            System.Diagnostics.Debugger.Break()
                        End If
                        ' The same command is passed as both bounds, so the block begins and ends
                        ' at the selection.
                        .Commands.Parent.SetExecutionBlock(.Command, .Command)
                    End With
                End If
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, MethodeName, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub


        ''' <summary>
        ''' Turns path lines from the cursor on by keystroke. The loop ends only when
        ''' IsPathLinesFromCursorEnabled reads True again, a change this method never makes itself.
        ''' Each pass reactivates the measurement window, sends the key and returns the cursor to
        ''' the given command. Everything runs on the calling thread, which is blocked during every
        ''' Sleep.
        ''' </summary>
        Private Function TurnPathLinesFromCursorOn(_Cmds As PCDLRN.Commands, _WCurrentCommand As ClsCommandWrapper) As Boolean
            Dim MethodeName As String = $"{ConstClassName} - {NameOf(TurnPathLinesFromCursorOn)}"
            Dim _Result As Boolean = False

            Try
                ' Clearing the flag first makes the loop wait for a fresh confirmation instead of
                ' relying on an earlier True.
                WorkspacePresenter.IsPathLinesFromCursorEnabled = False

                While Not WorkspacePresenter.IsPathLinesFromCursorEnabled

                    ' SendKeys sends to whatever window has focus, so the measurement window is
                    ' activated and given 100 ms before each keystroke.
                    WorkspacePresenter.VM_PCD.PCD.SetActive()

                    Thread.Sleep(100)

                    ' In SendKeys notation % stands for Alt and + for Shift, here applied together
                    ' with P.
                    System.Windows.Forms.SendKeys.SendWait("(%+P)") 'aktiviert Pfadlinie ab Cursor-Position
                    Thread.Sleep(IntervalSleepThread)
                    ' The command is located again through its Uid, and the cursor is placed
                    ' behind it. The Boolean result does not influence the loop, whose exit
                    ' depends only on the workspace flag.
                    Dim b = _Cmds.SetCurrentCommand(_WCurrentCommand.Uid.FindCommandAndPositionCursorBehindIt()) 'Cursor zurücksetzen auf ursprungs Command
                    Thread.Sleep(IntervalSleepThread)
                    If b Then
                        Dim _OldCurrentCommand = _Cmds.CurrentCommand()
                    End If

                End While

                ' The flag is read once more after the loop. False is returned when an exception
                ' ended the attempt.
                _Result = WorkspacePresenter.IsPathLinesFromCursorEnabled

            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, MethodeName, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            Return _Result

        End Function

        ''' <summary>
        ''' Writes only its own method name to the trace.
        ''' </summary>
        Private Sub OnObjectAboutToExecute(_PartProg As PCDLRN.PartProgram, _Cmd As PCDLRN.Command)
            Dim MethodeName As String = $"{ConstClassName} - {NameOf(OnObjectAboutToExecute)}"
            Try

                Trace.WriteLine($"{MethodeName}")

            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, MethodeName, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

        ''' <summary>
        ''' Creates ObservableCollectionWrappedCommand and LCVMessprogramm
        ''' </summary>

        Private Sub CreateView()
            Dim MethodeName As String = $"{ConstClassName} - {NameOf(CreateView)}"

            Try

                Dim startTime = Now()

                ' Needs MainWindowView, StatusBarView, Localize and WrappedCommands reachable
                ' through Messprogramm. A missing link throws here and the Catch shows it, while
                ' Finally still restores the cursor and status text where it can.
                MainWindowView.Cursor = System.Windows.Input.Cursors.Wait

                StatusBarView.Hauptaktivität.Text = "Loading view"
                PresenterServices.PumpEvents()

                Dim dt = Now()
                ' The ObservableCollection constructor copies the wrappers, so LCVMessprogramm
                ' does not follow later changes to WrappedCommands.
                Dim ObservableCollectionWrappedCommand As New ObservableCollection(Of ClsCommandWrapper)(WrappedCommands)

                LCVMessprogramm = New ListCollectionView(ObservableCollectionWrappedCommand)
                Trace.WriteLine($"{MethodeName} Time to create {NameOf(ObservableCollectionWrappedCommand)} = {DateHelper.GetFormattedTimeSpan(dt)}")

                ' Cursor and status are reset before the presenter loop, so that loop runs under
                ' the normal arrow cursor.
                StatusBarView.Hauptaktivität.Text = Localize.Activity.Ready
                MainWindowView.Cursor = System.Windows.Input.Cursors.Arrow
                PresenterServices.PumpEvents()


                dt = Now()
                ' A new collection replaces the old one without PropertyChanged. Views built on
                ' the old collection must be rebuilt, which is why Update and InitializeAsync call
                ' CreateSortedLCVsByFilter right after this method.
                ObservableCollectionWrappedCommandPresenter = New ObservableCollection(Of ClsWrappedCommandPresenter)

                For Each _command In WrappedCommands
                    ' Creates one presenter per wrapper, in WrappedCommands order, each
                    ' constructed with this instance.
                    Dim _CommandPresenter = New ClsWrappedCommandPresenter(_command, Me)
                    ObservableCollectionWrappedCommandPresenter.Add(_CommandPresenter)
                Next

                LCVCommandPresenter = New ClsListCollectionViewPresenter(Me, ObservableCollectionWrappedCommandPresenter, ENUM_COMMAND_TYPES.Commands)

                Trace.WriteLine($"{MethodeName} Time to create {NameOf(ObservableCollectionWrappedCommandPresenter)} = {DateHelper.GetFormattedTimeSpan(dt)}")

                Trace.WriteLine($"{MethodeName} Time to complete {NameOf(CreateView)} = {DateHelper.GetFormattedTimeSpan(startTime)}")
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, MethodeName, MessageBoxButton.OK, MessageBoxImage.Warning)
            Finally
                ' Runs even after a failure, with null checks because the failure may have been
                ' the missing chain itself. After that, the PCD view is marked visible.
                If MainWindowView IsNot Nothing Then MainWindowView.Cursor = System.Windows.Input.Cursors.Arrow
                If StatusBarView IsNot Nothing AndAlso Localize IsNot Nothing Then StatusBarView.Hauptaktivität.Text = Localize.Activity.Ready
                CSVFeaturesView.VM_PCD.IsPCDVisible = True
            End Try
        End Sub


        ''' <summary>
        ''' Shows the edit window if it was hidden, runs the keystroke loop, and hides the window
        ''' again only when it had been hidden before. This preserves the user's visibility setting.
        ''' </summary>
        Private Sub IsSentKeysFromCodeHasChanged(_IsSentKeysForPathLinesFromCursor As Boolean, _WCmd As ClsCommandWrapper)
            Dim MethodeName As String = $"{NameOf(ClsListCollectionViewPresenter)} - {NameOf(IsSentKeysFromCodeHasChanged)}"

            Try
                Dim _actPrtPrg = WorkspacePresenter.VM_PCD.PCD.ActivePartProgram
                Dim _savEditWindowVisibility As Boolean = _actPrtPrg.EditWindow.Visible
                Dim _Cmds As PCDLRN.Commands = _actPrtPrg.Commands
                ' Wraps the current cursor command so the loop can return the cursor to it after
                ' each keystroke.
                Dim _WCurrentCommand = New ClsCommandWrapper(_Cmds.CurrentCommand, Nothing)

                Dim _BrowseEditWin As Boolean = False
                If Not _savEditWindowVisibility Then
                    _BrowseEditWin = True
                    WorkspacePresenter.VM_PCD.PCD.ActivePartProgram.EditWindow.Visible = True
                End If

                If Not TurnPathLinesFromCursorOn(_Cmds, _WCurrentCommand) Then
                    Debugger.Break()
                End If

                If _BrowseEditWin Then
                    WorkspacePresenter.VM_PCD.PCD.ActivePartProgram.EditWindow.Visible = False
                End If
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, MethodeName, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub


#End Region

#Region "Command Execute"

#End Region

#Region "Command RelayCommand"

#End Region


#Region "INotifyPropertyChanged"


        ''' <summary>
        ''' Raises PropertyChanged with the given name. Callers pass either NameOf or a literal, and
        ''' either way the text must equal the property name. The method is Overridable so a
        ''' subclass can add work.
        ''' </summary>
        Protected Overridable Sub OnPropertyChanged(propertyName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

#End Region

#Region "IDockingPane"
        ''' <summary>
        ''' Auto-property, so changing ContentId raises no PropertyChanged, unlike the other pane
        ''' properties.
        ''' </summary>
        Public Property ContentId As String Implements IAvalonPane.ContentId

        <Browsable(False)>
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _IconSource As Windows.Media.ImageSource
        Public Property IconSource As Windows.Media.ImageSource Implements IAvalonPane.IconSource
            Get
                Return _IconSource
            End Get
            Set(value As Windows.Media.ImageSource)
                _IconSource = value
                OnPropertyChanged(NameOf(IconSource))
            End Set
        End Property

        <Browsable(False)>
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _IsSelected As Boolean
        Public Property IsSelected As Boolean Implements IAvalonPane.IsSelected
            Get
                Return _IsSelected
            End Get
            Set(value As Boolean)
                _IsSelected = value
                OnPropertyChanged(NameOf(IsSelected))
            End Set
        End Property

        <Browsable(False)>
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _IsActive As Boolean
        Public Property IsActive As Boolean Implements IAvalonPane.IsActive
            Get
                Return _IsActive
            End Get
            Set(value As Boolean)
                _IsActive = value
                OnPropertyChanged(NameOf(IsActive))
            End Set
        End Property

        <Browsable(False)>
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _Title As String = "Messprogramm Debug"
        ''' <summary>
        ''' Defaults to "Messprogramm Debug" until a caller assigns another title.
        ''' </summary>
        Public Property Title As String Implements IAvalonPane.Title
            Get
                Return _Title
            End Get
            Set(value As String)
                _Title = value
                OnPropertyChanged(NameOf(Title))
            End Set
        End Property

        <Browsable(False)>
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _CanClose As Boolean = True
        ''' <summary>
        ''' The pane can be closed by default. IsVisible below starts as False.
        ''' </summary>
        Public Property CanClose As Boolean Implements IAvalonPane.CanClose
            Get
                Return _CanClose
            End Get
            Set(value As Boolean)
                _CanClose = value
                OnPropertyChanged(NameOf(CanClose))
            End Set
        End Property

        <Browsable(False)>
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _IsVisible As Boolean = False
        Public Property IsVisible As Boolean Implements IAvalonPane.IsVisible
            Get
                Return _IsVisible
            End Get
            Set(value As Boolean)
                _IsVisible = value
                OnPropertyChanged(NameOf(IsVisible))
            End Set
        End Property


#End Region 'IDockingPane


#Region "Constructors"


#End Region

#Region "RelayCommand"

        Protected _Command_EventInitialized As RelayCommand
        ''' <summary>
        ''' Created lazily on first read and reused afterwards. Its CanExecute always returns True.
        ''' </summary>
        Public ReadOnly Property Command_EventInitialized As RelayCommand
            Get
                Dim MethodeName As String = $"{ConstClassName} - {NameOf(Command_EventInitialized)}"
                'Gets called when "Loaded"
                If _Command_EventInitialized Is Nothing Then _Command_EventInitialized = New RelayCommand(Sub(obj)
                                                                                                              'Action
                                                                                                              Try
                                                                                                                  ' The parameter may be anything: only a DataGrid
                                                                                                                  ' gets its Name traced, while the start time is
                                                                                                                  ' stamped on every call.
                                                                                                                  Dim DG = TryCast(obj, DataGrid)

                                                                                                                  DateTimeAtStart = Now()

                                                                                                                  If DG IsNot Nothing Then
                                                                                                                      Trace.WriteLine($"{NameOf(Command_EventInitialized)} - {ConstClassName} {DG.Name}")
                                                                                                                  End If

                                                                                                              Catch ex As Exception
                                                                                                                  CustomMessageBox.Show(ex.Message, MethodeName, MessageBoxButton.OK, MessageBoxImage.Warning)
                                                                                                              End Try

                                                                                                          End Sub,
                                                                                 Function() True) 'predicate

                Return _Command_EventInitialized
            End Get

        End Property


        Protected _Command_CloseDocument As RelayCommand
        ''' <summary>
        ''' Created lazily like the other commands. PumpEvents runs before the pane removes itself
        ''' from the workspace's _files list; when no workspace is reachable, nothing is removed.
        ''' </summary>
        Public ReadOnly Property Command_CloseDocument As RelayCommand
            Get
                Dim MethodeName As String = $"{ConstClassName}- {NameOf(Command_CloseDocument)}"
                If _Command_CloseDocument Is Nothing Then _Command_CloseDocument = New RelayCommand(Sub()

                                                                                                        Try

                                                                                                            'Action
                                                                                                            Trace.WriteLine(MethodeName)
                                                                                                            PresenterServices.PumpEvents()

                                                                                                            If WorkspacePresenter IsNot Nothing Then
                                                                                                                WorkspacePresenter._files.Remove(Me)
                                                                                                            End If

                                                                                                        Catch ex As Exception
                                                                                                            CustomMessageBox.Show(ex.Message, MethodeName, MessageBoxButton.OK, MessageBoxImage.Warning)
                                                                                                        End Try

                                                                                                    End Sub,
                                                                           Function() True) 'predicate

                Return _Command_CloseDocument
            End Get

        End Property

        Private _ActiveMessprogammView As ClsMessprogrammView
        ''' <summary>
        ''' Set as a side effect of the Command_EinlesenMessprogramm CanExecute predicate, without
        ''' raising PropertyChanged.
        ''' </summary>
        Public Property ActiveMessprogammView As ClsMessprogrammView
            Get
                Return _ActiveMessprogammView
            End Get
            Set(value As ClsMessprogrammView)
                _ActiveMessprogammView = value
            End Set
        End Property

        Private _Command_EinlesenMessprogramm As RelayCommand
        Public ReadOnly Property Command_EinlesenMessprogramm As RelayCommand
            Get
                ' The execute action is an Async Sub lambda, so the command returns to its caller
                ' at the first Await while the read continues.
                If _Command_EinlesenMessprogramm Is Nothing Then _Command_EinlesenMessprogramm = New RelayCommand(Async Sub()

                                                                                                                       Trace.WriteLine($"{NameOf(Command_EinlesenMessprogramm)} : {DateHelper.GetFormattedTime()}")

                                                                                                                       Dim _Messprogramm = New ClsMessprogramm(CSVFeaturesPresenter)
                                                                                                                       ' Awaited, not waited on: the read resumes on the UI
                                                                                                                       ' thread, which a blocking Wait would hold. Messprogramm
                                                                                                                       ' is replaced only after the read, so the old routine
                                                                                                                       ' stays assigned while reading.
                                                                                                                       Await _Messprogramm.LeseMessprogrammAsync(True, False, CancellationToken.None)
                                                                                                                       Me.Messprogramm = _Messprogramm

                                                                                                                       Trace.WriteLine($"{NameOf(Command_EinlesenMessprogramm)} Done at : {DateHelper.GetFormattedTime()}")

                                                                                                                   End Sub,
                                                                                            Function()

                                                                                                ' CanExecute is True only when the whole chain down
                                                                                                ' to ActivePartProgram exists and the first view in
                                                                                                ' VM_PCD.MessprogrammeView reports HasChange. An
                                                                                                ' empty list or an unchanged routine disables
                                                                                                ' reading. Each evaluation also stores that first
                                                                                                ' view in ActiveMessprogammView.
                                                                                                Dim retvat As Boolean

                                                                                                If CSVFeaturesPresenter Is Nothing OrElse
                                                                                                CSVFeaturesPresenter.VM_PCD Is Nothing OrElse
                                                                                                CSVFeaturesPresenter.VM_PCD.PCD Is Nothing OrElse
                                                                                                CSVFeaturesPresenter.VM_PCD.PCD.ActivePartProgram Is Nothing Then
                                                                                                    retvat = False
                                                                                                Else
                                                                                                    ActiveMessprogammView = CSVFeaturesPresenter.VM_PCD.MessprogrammeView.FirstOrDefault
                                                                                                    If ActiveMessprogammView Is Nothing Then
                                                                                                        retvat = False
                                                                                                    ElseIf ActiveMessprogammView.HasChange Then
                                                                                                        retvat = True
                                                                                                    Else
                                                                                                        retvat = False
                                                                                                    End If
                                                                                                End If

                                                                                                Return retvat

                                                                                            End Function)

                Return _Command_EinlesenMessprogramm
            End Get

        End Property

#End Region

#Region "Task"

        ''' <summary>
        ''' Creates ClsWrappedCommandPresenter for each WrappedCommand and
        ''' ListCollectionViewPresenter for ObservableCollectionWrappedCommandPresenter
        ''' </summary>
        Public Async Function InitializeAsync(Optional ct As CancellationToken = Nothing) As Task
            ' Each step runs only when needed. The wrapped commands are created only when missing,
            ' and the views are built only while ObservableCollectionWrappedCommandPresenter is
            ' Nothing, so repeated calls after a success do nothing. Update forces a rebuild.
            Dim MethodeName As String = $"{ConstClassName} - {NameOf(InitializeAsync)}"
            Try

                'Await _wrappedCommands creates WrappedCommands
                If CSVFeaturesView?.WrappedCommands Is Nothing Then
                    ' Progress captures the synchronization context of the calling thread. When
                    ' InitializeAsync is called from the UI thread, each report therefore updates
                    ' the status bar on that thread.
                    Dim progress As IProgress(Of ClsStatusBarInfo) = New Progress(Of ClsStatusBarInfo)(Sub(info)
                                                                                                           If StatusBarView IsNot Nothing Then
                                                                                                               StatusBarView.Hauptaktivität.Text = info.Message
                                                                                                           End If
                                                                                                       End Sub)

                    ' Requires Messprogramm with its CSVFeaturesPresenter and VM_PCD. The token ct
                    ' is passed on, so a cancellation arrives as OperationCanceledException in the
                    ' first Catch.
                    CSVFeaturesView.WrappedCommands = Await ClsCommandsWrapper.CreateAsync(CSVFeaturesView.VM_PCD.ActivePartProgramm, progress, ct)
                End If


                If ObservableCollectionWrappedCommandPresenter Is Nothing Then
                    ' Same order as in Update, for the same reason: the filtered views must wrap
                    ' the collection that CreateView has just created.
                    CreateView()
                    CreateSortedLCVsByFilter()
                End If
            Catch ex As OperationCanceledException
                ' Cancellation ends the initialization silently
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, MethodeName, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try


        End Function


#End Region

        ''' <summary>
        ''' Signatures of the three shared events. Each handler receives only the new value, not the
        ''' presenter instance that changed.
        ''' </summary>
        Public Delegate Sub IsInSyncWithCursorInMeasurementRoutineDelegate(_IsInSyncWithCursorInMeasurementRoutine As Boolean)
        Public Delegate Sub IsSentKeysPathLinesFromCursorDelegate(_IsSentKeysPathLinesFromCursor As Boolean)
        Public Delegate Sub SelectionModeDelegate(_SelectionMode As DataGridSelectionMode)

    End Class

End Namespace
