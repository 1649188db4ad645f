' Reads the active PCDLRN part program and its attached programs into command wrappers, then runs
' a progress-reporting analysis pass over the active program's commands, driving the WPF status
' bar, cursor and PCD visibility while it works. LeseMessprogrammAsync and
' AnalysiereMessprogrammAsync are the public entry points. Each one prepares the UI, creates a
' cancellation source and a Progress reporter, awaits its private worker and restores the UI in
' Finally. Reading stores WrappedPPs, AllVisibleWrappedCommands and ActiveMessprogammView, and the
' analysis reads WrappedPPs.ActiveWrappedPP, so reading must run first. All view access goes
' through CSVFeaturesPresenter, and the two methods share one cancellation source field, so they
' must not overlap.
Imports CSVToPCDConverter_NS.ViewModel
Imports CSVToPCDConverter_NS.ViewModel.Services
Imports Common.BasisKlassen
Imports System.Windows
Imports System.Windows.Threading
Imports System.Threading
Imports Common.Localization.CSVConverterView.ViewModel
Imports Common.Presentation.StatusBarViewModel
Imports System.Windows.Input
Imports Common.PCDConnect
Imports Common.PCDConnect.ViewModel
Imports Common.Presentation
Imports Common.WpfCustomControlLib
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.PCDWrapper
Imports Common.ProcessThePPCommands

Public Class ClsMessprogramm
    ''' <summary>
    ''' Filled by the read worker with the commands of every non-null wrapped program whose edit
    ''' window is visible, in WrappedPPs order.
    ''' </summary>
    Public Property AllVisibleWrappedCommands As List(Of ClsCommandWrapper)
    ''' <summary>
    ''' Shared by both public methods and disposed and set to Nothing in each Finally, so a second
    ''' operation started while one runs would dispose the first one's source.
    ''' </summary>
    Private _cancellationTokenSource As CancellationTokenSource
    Dim Date1 As Date = Nothing
#Region "Private Methods"
    ''' <summary>
    ''' Adds a view model for a feature command to VM_PCDCommands. Non-features and types 104 and
    ''' 214 are dropped. When ToolKitID is given, the command ID must also match RegexVW and be at
    ''' most 14 characters. The view model is built before that ID filter, so a rejected command is
    ''' constructed but never added. Errors are shown in a message box instead of being thrown.
    ''' </summary>
    Private Sub Collect_AllPCDFeatureCommands(cmd As PCDLRN.Command, ByRef VM_AttachPP As ViewModel_AttachPP, Optional ToolKitID As String = Nothing)
        Dim MethodName As String = $"{ConstClassName} - {NameOf(Collect_AllPCDFeatureCommands)}"
        Try
            If CType(cmd, PCDLRN.ICommand).IsFeature Then
                Dim VM_PCDCommand As ViewModel_PCDCommand

                Select Case CType(cmd, PCDLRN.ICommand).Type
                    Case 104, 214
                        'skip pre- and post-run-commands
                        Exit Sub
                    Case Else
                        VM_PCDCommand = New ViewModel_PCDCommand(cmd, VM_AttachPP, CSVFeaturesPresenter)
                End Select

                'filtering tool-change-options from elements of CommandOption (only the ones with feature are displayed)
                If ToolKitID IsNot Nothing Then
                    VM_PCDCommand.ToolKitID = ToolKitID
                    'skip options which do not have the format of ToolKitID + Number
                    If Not SharedRegex.SharedCompiledRegex.RegexVW.Match(CType(cmd, PCDLRN.ICommand).ID).Success Then Exit Sub
                    If CType(cmd, PCDLRN.ICommand).ID.Length > 14 Then Exit Sub
                End If

                'take the opportunity to fill VM_PCDCommands
                CSVFeaturesPresenter.VM_PCDCommands.Add(VM_PCDCommand)
            End If

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, MethodName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub

#End Region
#Region "Constructor"
#Region "Custom Constructors"
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Every view property below dereferences CSVFeaturesPresenter, so after the parameterless
    ''' constructor it must be assigned before either public method is called.
    ''' </summary>
    Public Sub New(_CSVFeaturesPresenter As ViewModel_CSVFeatures)
        Dim MethodName As String = $"{ConstClassName} - Sub New()"
        Try
            CSVFeaturesPresenter = _CSVFeaturesPresenter
            IsEinlesenWasCancelled = False
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, MethodName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub


#End Region
#Region "Properties"
    Const ConstClassName As String = "ClsMessprogramm"
    Private _CSVFeaturesPresenter As ViewModel_CSVFeatures
    Public Property CSVFeaturesPresenter As ViewModel_CSVFeatures
        Get
            Return _CSVFeaturesPresenter
        End Get
        Set(value As ViewModel_CSVFeatures)
            _CSVFeaturesPresenter = value
        End Set
    End Property
    Private _WrappedPPs As ClsPPsWrapper
    Public Property WrappedPPs As ClsPPsWrapper
        Get
            Return _WrappedPPs
        End Get
        Set(value As ClsPPsWrapper)
            _WrappedPPs = value
        End Set
    End Property
    ''' <summary>
    ''' Cleared only here; both read and analysis set it to True on cancellation and nothing in this
    ''' class resets it afterwards.
    ''' </summary>
    Private _IsEinlesenWasCancelled As Boolean
    Public Property IsEinlesenWasCancelled As Boolean
        Get
            Return _IsEinlesenWasCancelled
        End Get
        Set(value As Boolean)
            _IsEinlesenWasCancelled = value
        End Set
    End Property
#Region "Workspace Properties"
    ''' <summary>
    ''' Pass-through accessors into the presenter; StatusbarView goes one step further through
    ''' MainWindowView, so both must be non-null whenever progress is shown.
    ''' </summary>
    Public ReadOnly Property WorkspaceView As ViewModel_Workspace
        Get
            Return CSVFeaturesPresenter.VM_AvalonWorkspace
        End Get
    End Property
    Public ReadOnly Property MainWindowView As ViewModel_MainWindow
        Get
            Return CSVFeaturesPresenter.VM_MainWindow
        End Get
    End Property
    Public ReadOnly Property StatusbarView As ClsStatusBarPresenter
        Get
            Return MainWindowView.VM_StatusBar
        End Get
    End Property
    Public ReadOnly Property PCDConnectView As ViewModel_PCDConnect
        Get
            Return CSVFeaturesPresenter.VM_PCD
        End Get
    End Property

#End Region
#End Region
#Region "Public Methods"
    ''' <summary>
    ''' Reset at the start of both public methods; the analysis trace measures its duration from
    ''' this value.
    ''' </summary>
    Private DateTimeAtStart As Date = Nothing
    Private AsyncWorker As System.ComponentModel.BackgroundWorker
    ''' <summary>
    ''' Stored only by LeseMessprogrammAsync but read by both Finally blocks, so an analysis run
    ''' reuses the value from the last read.
    ''' </summary>
    Private IsDoNotChangePCDVisibleStatus As Boolean
    Private DoWorkEventArgs As System.ComponentModel.DoWorkEventArgs = Nothing
    ''' <summary>
    ''' Raised only by the IsAttachedWrappedPPsHaveBeenVerified setter, on every assignment, even
    ''' when the value does not change.
    ''' </summary>
    Public Event PropertyChangedInClsMessprogramm As PropertyChangedInClsMessprogrammDelegate
    Private IsCreateWrappedCommands As Boolean

    Public Delegate Sub PropertyChangedInClsMessprogrammDelegate(_Messprogramm As ClsMessprogramm, _propertyName As String)

    ''' <summary>
    ''' Returns True when reading finished or when nothing needed re-reading, and False on
    ''' cancellation, on failure, or when the worker returned False. In every case the Finally block
    ''' hides the progress display and restores the PCD visibility.
    ''' </summary>
    Public Async Function LeseMessprogrammAsync(_IsCreateWrappedCommands As Boolean,
                                                Optional _IsDoNotChangePCDVisibleStatus As Boolean = False,
                                                Optional externalCancellationToken As CancellationToken = Nothing) As Task(Of Boolean)
        ' Includes the flag value, so message box captions and the timing record show which mode
        ' failed or ran.
        Dim MethodName As String = $"{ConstClassName} - {NameOf(LeseMessprogrammAsync)} IsCreateWrappedCommands = {_IsCreateWrappedCommands}"
        Dim time1 As Date = Now
        Dim ClsTimeItTakesTheMessProgrammReading As New ClsTimeItTakes
        With ClsTimeItTakesTheMessProgrammReading
            .Operation = MethodName
            .StartAt = DateHelper.GetFormattedTime
        End With
        ' VB's Nothing for a CancellationToken is its default value, which equals
        ' CancellationToken.None, so only a token actually supplied by the caller counts as the
        ' caller's.
        Dim isCallerToken As Boolean = (externalCancellationToken <> Nothing _
                               AndAlso externalCancellationToken <> CancellationToken.None)

        Try
            Trace.WriteLine(DateHelper.GetFormattedTime)

            IsCreateWrappedCommands = _IsCreateWrappedCommands
            DateTimeAtStart = Date.Now
            IsDoNotChangePCDVisibleStatus = _IsDoNotChangePCDVisibleStatus

            CSVFeaturesPresenter.Remove_DeletionCandidatesFromVM()

            ' Hides the PCD window for the run when the settings ask for it; Finally shows it
            ' again unless the caller passed _IsDoNotChangePCDVisibleStatus = True.
            If CSVFeaturesPresenter.VM_CSVSettings.IsPCDVisible = False Then
                PCDConnectView.IsPCDVisible = False
            End If

            MainWindowView.Cursor = Cursors.Wait
            StatusbarView.Hauptaktivität.Text = $"{CSVFeaturesPresenter.Localize.Activity.Activity_LeseMessprogramme}..."
            StatusbarView.ProgressBar.IsIndeterminate = False
            StatusbarView.ProgressBar.Maximum = 100.0
            StatusbarView.Progress.Visibility = Visibility.Visible
            StatusbarView.ProgressBar.Visibility = Visibility.Visible

            ' Gives control back to the dispatcher once, so the wait cursor and status bar changes
            ' can render before the long work starts.
            Await Task.Yield()

            ' Progress captures the UI synchronization context here, so reports raised from the
            ' workers update the status bar on the UI thread. A report marked indeterminate only
            ' switches the bar to indeterminate mode, and a negative Value changes the text but
            ' leaves the percentage as it is.
            Dim sbReporter = New Progress(Of ClsStatusBarInfo)(
                Sub(info As ClsStatusBarInfo)
                    StatusbarView.Hauptaktivität.Text = info.Message
                    If info.IsIndeterminate Then
                        StatusbarView.ProgressBar.IsIndeterminate = True
                        Exit Sub
                    End If
                    If info.Value >= 0 Then
                        StatusbarView.Progress.Text = info.Value & "%"
                        StatusbarView.ProgressBar.Value = info.Value
                    End If
                End Sub)

            ' A linked source lets the caller's token cancel this run. Only a source this method
            ' owns is handed to the status bar, and Finally clears it there only in that case.
            If isCallerToken Then
                _cancellationTokenSource = CancellationTokenSource.CreateLinkedTokenSource(externalCancellationToken)
            Else
                _cancellationTokenSource = New CancellationTokenSource
                StatusbarView.CancellationTokenSource = _cancellationTokenSource
            End If
            Dim ct As CancellationToken = _cancellationTokenSource.Token
            ' A False from the worker returns at once, skipping the ready text, the timing record
            ' and the Lanromex setting, though Finally still runs.
            If Await EinlesenMessprogrammInternalAsync(sbReporter, _IsCreateWrappedCommands, ct) = False Then Return False
            ' ActiveMessprogammView is set inside the worker, even when it returns early, so
            ' HasChange can be cleared here once the wrappers reflect the current program.
            If _IsCreateWrappedCommands Then
                If WrappedPPs IsNot Nothing Then
                    ActiveMessprogammView.HasChange = False
                End If
            End If
            If WrappedPPs IsNot Nothing Then
                If WrappedPPs.Count = 1 Then
                    ActiveMessprogammView.HasChange = False
                End If
            End If
            ' Lets progress reports already posted to the UI thread run first, so none of them
            ' overwrites the ready text.
            Await Task.Yield()
            StatusbarView.Hauptaktivität.Text = CSVFeaturesPresenter.Localize.Activity.Ready


            ' Rebuilt after reading, whether or not the worker re-read the program.
            CSVFeaturesPresenter.VM_PCDCommands.Create_CollectionView

            ' IsRTInApproachDirection becomes the inverse of LanromexIsOldAssembly, and only when
            ' Lanromex settings exist.
            If CSVFeaturesPresenter.VM_CSVSettingsLanromex IsNot Nothing Then
                If CSVFeaturesPresenter.CSVFeatures.CSVFileHeader.LanromexIsOldAssembly = True Then
                    CSVFeaturesPresenter.VM_CSVSettingsLanromex.IsRTInApproachDirection = False
                Else
                    CSVFeaturesPresenter.VM_CSVSettingsLanromex.IsRTInApproachDirection = True
                End If
            End If

            ' Timing is recorded only on success; cancelled or failed runs add nothing to
            ' TimeItTakesList.
            With ClsTimeItTakesTheMessProgrammReading
                .EndAt = DateHelper.GetFormattedTime
                .TimeItTake = DateHelper.GetFormattedTimeSpan(time1)
                CSVFeaturesPresenter.TimeItTakesList.Add(ClsTimeItTakesTheMessProgrammReading)
            End With

            Return True
        Catch ex As OperationCanceledException
            IsEinlesenWasCancelled = True
            WorkspaceView.IsCloseDialogOperationWillCancel = True
            StatusbarView.Hauptaktivität.Text = MiscViewModelLocalization.GetString("Activity_OperationWasCancelled")
            Return False
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, MethodName, MessageBoxButton.OK, MessageBoxImage.Warning)
            Return False
        Finally
            _cancellationTokenSource?.Dispose()
            _cancellationTokenSource = Nothing
            If isCallerToken = False Then StatusbarView.CancellationTokenSource = Nothing

            StatusbarView.Progress.Text = String.Empty
            StatusbarView.Progress.Visibility = Visibility.Hidden
            StatusbarView.ProgressBar.Visibility = Visibility.Hidden

            ' The arrow cursor is restored only when the presenter is not busy, so an outer busy
            ' operation keeps its wait cursor.
            If CSVFeaturesPresenter.IsBusy = False Then
                MainWindowView.Cursor = Cursors.Arrow
            End If
            If IsDoNotChangePCDVisibleStatus = False Then
                If PCDConnectView IsNot Nothing Then PCDConnectView.IsPCDVisible = True
            End If

            Trace.WriteLine($"{ConstClassName} - The time to process {NameOf(LeseMessprogrammAsync)} = {DateHelper.GetFormattedTimeSpan(time1)}")
            Trace.WriteLine(DateHelper.GetFormattedTime)
        End Try
    End Function
    ''' <summary>
    ''' Set to True after the attached programs of the active program were rebuilt from its wrapped
    ''' commands; the setter notifies listeners through PropertyChangedInClsMessprogramm.
    ''' </summary>
    Private _IsAttachedWrappedPPsHaveBeenVerified As Boolean = False
    Public Property IsAttachedWrappedPPsHaveBeenVerified As Boolean
        Get
            Return _IsAttachedWrappedPPsHaveBeenVerified
        End Get
        Set(value As Boolean)
            _IsAttachedWrappedPPsHaveBeenVerified = value
            RaiseEvent PropertyChangedInClsMessprogramm(Me, NameOf(IsAttachedWrappedPPsHaveBeenVerified))
        End Set
    End Property
    ''' <summary>
    ''' First entry of MessprogrammeView, taken during reading and used afterwards to clear
    ''' HasChange.
    ''' </summary>
    Private ActiveMessprogammView As ClsMessprogrammView
    ''' <summary>
    ''' Rebuilds the attach list, then decides whether re-reading is needed, creates the wrappers,
    ''' resolves sub-programs of the active program and collects commands of visible programs.
    ''' Cancellation is flagged and rethrown to the caller; other errors show a message box and
    ''' return False.
    ''' </summary>
    Private Async Function EinlesenMessprogrammInternalAsync(
        progress As IProgress(Of ClsStatusBarInfo),
        isCreateWrappedCmds As Boolean, ct As CancellationToken) As Task(Of Boolean)
        Dim MethodName As String = $"{ConstClassName} - {NameOf(EinlesenMessprogrammInternalAsync)}"
        Dim PCDCommand As PCDLRN.Command = Nothing
        Dim CommandIndex As Integer = 0
        Try
            ct.ThrowIfCancellationRequested()
            ' The old collection is emptied before it is replaced, so anything still holding it
            ' sees it empty.
            CSVFeaturesPresenter.VM_Funktionsmasse.VM_AttachPPs.Clear()

            Dim pAttachPPs = PCDConnectView.PCD.PartPrograms
            CSVFeaturesPresenter.VM_Funktionsmasse.VM_AttachPPs = New ViewModel_AttachPPs(pAttachPPs)

            CSVFeaturesPresenter.VM_PCDCommands.Clear()

            Dim pApplication As PCDLRN.Application = CSVFeaturesPresenter.VM_PCD.PCD

            Dim pPartProgram As PCDLRN.PartProgram = pApplication.ActivePartProgram

            ' Finds the active program by exact full name. SingleOrDefault throws if two entries
            ' share that name, which ends in the catch below. With no match, an entry with an
            ' empty first argument is added.
            Dim VM_AttachPP As ViewModel_AttachPP = CSVFeaturesPresenter.VM_Funktionsmasse.VM_AttachPPs.Where(Function(x) String.Equals(x.FileName, pPartProgram.FullName)).SingleOrDefault
            If VM_AttachPP Is Nothing Then
                Dim AttachPP As New AttachPP("", pPartProgram.FullName, pPartProgram.Name)
                VM_AttachPP = New ViewModel_AttachPP(AttachPP)
                CSVFeaturesPresenter.VM_Funktionsmasse.VM_AttachPPs.Add(VM_AttachPP)
            End If

            Dim pCommands As PCDLRN.Commands = pPartProgram.Commands
            ' PCDLRN collections are 1-based. PCDCommand is read only by the error handler, which
            ' appends its type and description to the message.
            PCDCommand = pCommands.Item(1)
            ActiveMessprogammView = CSVFeaturesPresenter.VM_PCD.MessprogrammeView.FirstOrDefault
            ' Requires at least one entry in MessprogrammeView; with none, this access throws and
            ' the method returns False through its catch.
            Trace.WriteLine($"{MethodName} {NameOf(ActiveMessprogammView)}.{NameOf(ActiveMessprogammView.HasChange)}={ActiveMessprogammView.HasChange}")
            ' Re-reading happens when the program has changes, or when wrapping is requested and
            ' either no wrappers exist or the active wrapper has no commands. With HasChange False
            ' and no wrapping requested, it returns True and keeps the previous wrappers.
            Dim IsOkToContinue As Boolean = False
            If ActiveMessprogammView.HasChange Then IsOkToContinue = True
            If isCreateWrappedCmds Then
                If WrappedPPs Is Nothing Then
                    IsOkToContinue = True
                ElseIf WrappedPPs.ActiveWrappedPP.WrappedCommands Is Nothing Then
                    IsOkToContinue = True
                End If
            End If
            If IsOkToContinue = False Then Return True
            progress.Report(New ClsStatusBarInfo With {.Message = CSVFeaturesPresenter.Localize.Activity.Activity_LeseMessprogramme})
            ' Replaces the previous wrappers entirely; a Nothing result is treated as failure.
            WrappedPPs = Await ClsPPsWrapper.CreateAsync(isCreateWrappedCmds, pAttachPPs, progress, ct)
            If WrappedPPs Is Nothing Then Return False
            ' Null entries are skipped, and SingleOrDefault throws if two wrappers share the
            ' active program's full name.
            Dim tmpWrappedPP As ClsPPWrapper = WrappedPPs.Where(Function(x) x IsNot Nothing AndAlso String.Equals(x.FullName, pPartProgram.FullName)).SingleOrDefault
            ' Commands are created for the active program's wrapper when that wrapper was found
            ' and has none yet.
            If WrappedPPs.Where(Function(x) x IsNot Nothing AndAlso x.EditWindow.Visible = False).ToList IsNot Nothing AndAlso tmpWrappedPP IsNot Nothing AndAlso tmpWrappedPP.WrappedCommands Is Nothing Then
                tmpWrappedPP.WrappedCommands = Await ClsCommandsWrapper.CreateAsync(tmpWrappedPP, progress, ct)
            End If
            ' Starts a new attach list with the active program as its first entry, then adds one
            ' entry for each type-22 command whose name resolves in the open part programs.
            If tmpWrappedPP IsNot Nothing AndAlso tmpWrappedPP.WrappedCommands IsNot Nothing Then
                CSVFeaturesPresenter.VM_Funktionsmasse.VM_AttachPPs.Clear()
                Dim AttachPP As New AttachPP(tmpWrappedPP.PP)
                Dim VM_AttachPP1 As New ViewModel_AttachPP(AttachPP) 'unterprogrammname
                CSVFeaturesPresenter.VM_Funktionsmasse.VM_AttachPPs.Add(VM_AttachPP1)
                Dim SubPPs = From CMD As ClsCommandWrapper In tmpWrappedPP.WrappedCommands Where CMD.Type = 22
                tmpWrappedPP.WrappedCommands.AttachCommandsList = SubPPs.ToList
                CSVFeaturesPresenter.WrappedCommands = tmpWrappedPP.WrappedCommands
                For Each wrappedcmd In tmpWrappedPP.WrappedCommands.AttachCommandsList
                    'fill the VM_Attach-PP
                    Dim SubPPName As String = wrappedcmd.GetText(152, 0)
                    ' The name read from the command is the key into the PCDLRN part program
                    ' collection; a name that does not resolve adds no view model entry.
                    Dim UnderPP As PCDLRN.PartProgram = pAttachPPs.Item(SubPPName)
                    If UnderPP IsNot Nothing Then
                        Dim VM_AttachedPP As New ViewModel_AttachPP(New AttachPP(UnderPP)) 'unterprogrammname
                        VM_AttachedPP.ID = wrappedcmd.ID
                        CSVFeaturesPresenter.VM_Funktionsmasse.VM_AttachPPs.Add(VM_AttachedPP)
                    End If
                    If CSVFeaturesPresenter.VM_Funktionsmasse.VM_AttachPPs.Dictionary_MessprogrammeAttached Is Nothing Then
                        CSVFeaturesPresenter.VM_Funktionsmasse.VM_AttachPPs.Dictionary_MessprogrammeAttached = New Dictionary(Of String, IO.FileInfo)
                    End If
                    ' The file entry is added even when the name did not resolve. Dictionary.Add
                    ' throws on a repeated command ID, which ends the method with a message box
                    ' and False.
                    CSVFeaturesPresenter.VM_Funktionsmasse.VM_AttachPPs.Dictionary_MessprogrammeAttached.Add(wrappedcmd.ID, New IO.FileInfo(SubPPName))
                Next
                IsAttachedWrappedPPsHaveBeenVerified = True
            End If
            Dim RelevantWrappedCommands As New List(Of ClsCommandWrapper)
            Dim VisibleWrappedPPCount As Integer = 0
            ' Hidden or null wrappers are skipped. Missing commands are created here with an
            ' indeterminate bar, since no percentage is known per program.
            For Each WrappedPP As ClsPPWrapper In WrappedPPs
                If WrappedPP Is Nothing OrElse WrappedPP.EditWindow.Visible = False Then Continue For
                VisibleWrappedPPCount += 1
                If WrappedPP.WrappedCommands Is Nothing Then
                    progress.Report(New ClsStatusBarInfo With {.Message = $"{CSVFeaturesPresenter.Localize.Activity.Activity_LeseMessprogramme} {WrappedPP.PP.Name}...", .IsIndeterminate = True})
                    WrappedPP.WrappedCommands = Await ClsCommandsWrapper.CreateAsync(WrappedPP, progress, ct)
                End If
                If WrappedPP.WrappedCommands IsNot Nothing Then RelevantWrappedCommands.AddRange(WrappedPP.WrappedCommands)
            Next
            AllVisibleWrappedCommands = RelevantWrappedCommands
            CSVFeaturesPresenter.WrappedPPs = WrappedPPs

            ' With a single wrapped program the result is complete; otherwise a final status
            ' message naming the matched attach entry is reported.
            If WrappedPPs.Count = 1 Then Return True
            Dim isVisible As New List(Of Boolean)
            For i = 1 To pAttachPPs.Count
                If pAttachPPs.Item(i).Visible = True Then isVisible.Add(True)
            Next
            progress.Report(New ClsStatusBarInfo With {.Message = CSVFeaturesPresenter.Localize.Activity.Activity_LeseMessprogramme & " " & VM_AttachPP.Name & "..."})
            Return True

        Catch ex As OperationCanceledException
            IsEinlesenWasCancelled = True
            Throw
        Catch ex As Exception
            Dim AdditionalMessage As String = vbNewLine & vbNewLine
            If PCDCommand IsNot Nothing Then AdditionalMessage &= vbNewLine & "Command : " & CInt(CType(PCDCommand, PCDLRN.ICommand).Type) & " " & CType(PCDCommand, PCDLRN.ICommand).TypeDescription & " " & CommandIndex
            CustomMessageBox.Show($"{ex.Message}{AdditionalMessage}", MethodName, MessageBoxButton.OK, MessageBoxImage.Warning)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Unlike reading, this creates its own cancellation source without giving it to the status
    ''' bar, always restores the arrow cursor, and returns True even when the analysis showed an
    ''' error, because the worker handles those errors itself.
    ''' </summary>
    Public Async Function AnalysiereMessprogrammAsync() As Task(Of Boolean)
        Dim MethodName As String = $"{ConstClassName} - {NameOf(AnalysiereMessprogrammAsync)}"
        Dim time1 As Date = Now
        Try
            Trace.WriteLine(DateHelper.GetFormattedTime)
            DateTimeAtStart = Date.Now

            If CSVFeaturesPresenter.VM_CSVSettings.IsPCDVisible = False Then
                PCDConnectView.IsPCDVisible = False
            End If

            MainWindowView.Cursor = Cursors.Wait
            StatusbarView.ProgressBar.IsIndeterminate = False
            StatusbarView.ProgressBar.Maximum = 100.0
            StatusbarView.Progress.Visibility = Visibility.Visible
            StatusbarView.ProgressBar.Visibility = Visibility.Visible

            Dim sbReporter = New Progress(Of ClsStatusBarInfo)(
                Sub(info As ClsStatusBarInfo)
                    StatusbarView.Hauptaktivität.Text = info.Message
                    If info.IsIndeterminate Then
                        StatusbarView.ProgressBar.IsIndeterminate = True
                        Exit Sub
                    End If
                    If info.Value >= 0 Then
                        StatusbarView.Progress.Text = info.Value & "%"
                        StatusbarView.ProgressBar.Value = info.Value
                    End If
                End Sub)

            Me._cancellationTokenSource = New CancellationTokenSource
            Dim ct As CancellationToken = Me._cancellationTokenSource.Token
            Await AnalysiereMessprogrammInternalAsync(sbReporter, ct)
            StatusbarView.Hauptaktivität.Text = CSVFeaturesPresenter.Localize.Activity.Ready

            Trace.WriteLine($"{MethodName} Time to analyze the measurement routine = {DateHelper.GetFormattedTimeSpan(DateTimeAtStart)}")

            Return True

        Catch ex As OperationCanceledException
            IsEinlesenWasCancelled = True
            WorkspaceView.IsCloseDialogOperationWillCancel = True
            If PCDConnectView IsNot Nothing Then
                PCDConnectView.IsPCDVisible = True
            End If
            Return False
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, MethodName, MessageBoxButton.OK, MessageBoxImage.Warning)
            Return False
        Finally
            _cancellationTokenSource?.Dispose()
            _cancellationTokenSource = Nothing

            StatusbarView.Progress.Text = String.Empty
            StatusbarView.Progress.Visibility = Visibility.Hidden
            StatusbarView.ProgressBar.Visibility = Visibility.Hidden
            MainWindowView.Cursor = Cursors.Arrow
            If IsDoNotChangePCDVisibleStatus = False Then
                If PCDConnectView IsNot Nothing Then PCDConnectView.IsPCDVisible = True
            End If

            Trace.WriteLine($"{ConstClassName} - The time to process {NameOf(AnalysiereMessprogrammAsync)} = {DateHelper.GetFormattedTimeSpan(time1)}")
            Trace.WriteLine(DateHelper.GetFormattedTime)
        End Try
    End Function
    ''' <summary>
    ''' Feeds every command of the active wrapped program into a PCDCommandClass and reports
    ''' progress. Requires WrappedPPs with an active wrapper holding commands; otherwise the
    ''' resulting exception is shown and swallowed here. Only cancellation escapes to the caller.
    ''' </summary>
    Private Async Function AnalysiereMessprogrammInternalAsync(progress As IProgress(Of ClsStatusBarInfo), ct As CancellationToken) As Task
        Dim MethodName As String = $"{ConstClassName} - {NameOf(AnalysiereMessprogrammInternalAsync)}"
        Dim time1 As Date = Now
        Try
            Try
                Dim WrappedCmds = WrappedPPs.ActiveWrappedPP.WrappedCommands
                Dim ActiveWrappedPP = WrappedPPs.ActiveWrappedPP
                Dim Localize As LocalizeCSV = CSVFeaturesPresenter.Localize
                progress.Report(New ClsStatusBarInfo With {.Message = $"{CSVFeaturesPresenter.Localize.Activity.Activity_LeseMessprogramme} {ActiveWrappedPP.PP.Name}..."})

                Dim pCommands As New Common.ProcessThePPCommands.ProcessThePPCommands.PCDCommandClass
                Dim counter As Integer = 0

                ' For accurate progress reporting:
                Dim TotalCommands = WrappedCmds.Count
                ' Report about once every 1% of the commands
                ' (to avoid overloading the status bar):
                Dim cnt = Math.Max(1, CInt(TotalCommands / 100.0))

                ' Progress example: 250 commands give 250 / 100 = 2.5, which CInt rounds to 2, so
                ' every second command reports; command 125 reports 50%. With 40 commands the
                ' result 0 is raised to 1, so every command reports. An empty list skips the loop,
                ' so there is no division by zero.
                For Each Command As ClsCommandWrapper In WrappedCmds
                    ct.ThrowIfCancellationRequested()
                    counter += 1
                    pCommands.Add(Command)
                    ' The last command always reports, so the bar ends at 100% even when the total
                    ' is not a multiple of the step.
                    If counter Mod cnt <> 0 AndAlso counter <> TotalCommands Then Continue For
                    Dim Percent As Integer = CInt((counter / TotalCommands) * 100)
                    progress.Report(New ClsStatusBarInfo With {.Value = Percent, .Message = $"{Localize.Activity.Analyzing_Commands}... {counter} {Localize.Activity.Activity_Of} {TotalCommands} {ActiveWrappedPP.PP.Name}"})
                    ' Yields after each report so the dispatcher can render the status bar and
                    ' handle a cancel request between chunks.
                    Await Task.Yield()
                Next
            Catch ex As OperationCanceledException
                Throw
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, MethodName, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        Finally
            Trace.WriteLine($"{ConstClassName} - The time to process {NameOf(AnalysiereMessprogrammInternalAsync)} = {DateHelper.GetFormattedTimeSpan(time1)}")
        End Try
    End Function

#End Region

#End Region
End Class
