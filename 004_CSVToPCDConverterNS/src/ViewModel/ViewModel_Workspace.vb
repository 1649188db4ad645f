Option Compare Text

Imports System.ComponentModel
Imports System.Globalization
Imports System.IO
Imports System.Threading
Imports System.Windows
Imports System.Windows.Input
Imports Common.Math
Imports AvalonDock
Imports AvalonDock.Layout
Imports AvalonDock.Layout.Serialization
Imports AvalonDock.Presentation.AvalonBase
Imports AvalonDock.Presentation.Interfaces
Imports AvalonDock.Presentation.ViewModel
Imports Common.Presentation
Imports Common.BasisKlassen.RelayCommand
Imports Common.CommonEnumerations
Imports CSVToPCDConverter_NS.Messages
Imports CSVToPCDConverter_NS.Mapper
Imports CSVToPCDConverter_NS.ViewModel.FeaturesAndOperationsInExecutionOrder
Imports CommunityToolkit.Mvvm.Messaging
Imports CSVToPCDConverter_NS.ViewModel.Services

Imports Common.BMWExportIpp
Imports Common.PCDWrapper
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.WpfCustomControlLib
Imports PCDLRN


Namespace ViewModel


#Region "ApplicationViewModel"
    Partial Public Class ViewModel_Workspace
        Implements INotifyPropertyChanged, ILayoutViewModelParent, IViewModelResolver


        ''' <summary>
        ''' Backing field for the closing command. The getter creates the RelayCommand on its first
        ''' read and returns that same instance on every later read, so the window binding and any
        ''' code calling Execute share one handler and one CanExecute.
        ''' </summary>
        Dim _Command_ClosingEvent As RelayCommand(Of CancelEventArgs)
        ''' <summary>
        ''' Handles the window's Closing event arguments. The steps run in this order: persist the
        ''' debug settings, decide whether to close, disconnect and clear the documents on Yes,
        ''' record the selected settings pane, optionally start the restart launcher, and close the
        ''' trace listener in the Finally. RestartApplication sets IsShutDownWithoutMessage and
        ''' IsRestartApplication before it sends the close request, so on that path no prompt
        ''' appears and the launcher is started.
        ''' </summary>
        Public ReadOnly Property Command_ClosingEvent As RelayCommand(Of CancelEventArgs)
            Get
                If _Command_ClosingEvent Is Nothing Then
                    _Command_ClosingEvent = New RelayCommand(Of CancelEventArgs)(
                        Sub(e)
                            ' The caption combines the class constant and the command name, for
                            ' example "ViewModel_Workspace - Command_ClosingEvent". It titles the
                            ' warning box in the Catch and prefixes the trace lines below.
                            Dim sMessageHeader As String = String.Format("{0} - {1}", ConstClassName,
                                                           "Command_ClosingEvent")
                            Try
                                ' Debug settings are written first, so they are saved whether the
                                ' user confirms or cancels the close.
                                VM_CSVFeatures.DebugSettingsPresenter.DebugSettings.XMLSerialize(CSVConverter.Common.DebugSettings.GetFilename)
                                ' The default Yes lets a silent shutdown, as requested by
                                ' RestartApplication, proceed without a prompt.
                                Dim _MessageBoxResult As MessageBoxResult = MessageBoxResult.Yes

                                ' Only a Yes answer leads into the disconnect branch. The dialog
                                ' offers Yes, No and Cancel, and both No and Cancel set Cancel to
                                ' True below, so the window stays open.
                                If Me.IsShutDownWithoutMessage = False Then
                                    _MessageBoxResult = CustomMessageBox.Show(Me.Localize.MessageBoxLocalize.
                                                                               CloseApplication.Message,
                                                                               Me.Localize.MessageBoxLocalize.
                                                                               CloseApplication.Caption,
                                                                               MessageBoxButton.YesNoCancel,
                                                                               MessageBoxImage.Question)
                                End If
                                If _MessageBoxResult = MessageBoxResult.Yes Then
                                    ' The switch-connect flag is cleared before the PCD is
                                    ' disconnected. The document collection is emptied afterwards,
                                    ' so every document pane is removed from the workspace before
                                    ' the window goes away.
                                    Me.VM_PCD.IsPCDConnectFromSwitch = False
                                    Me.VM_PCD.DisconnectFromPCD()
                                    Me._files.Clear()
                                    ' Cancel False lets the window close; Cancel True on No or
                                    ' Cancel keeps it open.
                                    e.Cancel = False
                                Else
                                    e.Cancel = True
                                End If
                                ' Docking overlay windows are closed on both outcomes, including a
                                ' cancelled close.
                                s_shellWindowService.CloseDockingOverlayWindows()
                                For Each window As System.Windows.Window In s_shellWindowService.EnumerateOpenWindows()
                                Next


                                ' This block runs after the close decision on both outcomes. A
                                ' cancelled close therefore also overwrites the stored pane
                                ' selection with the current one.
                                Dim VisibleAnchorables As List(Of ToolViewModel) = Me.Anchorables.Where(Function(x) x.IsVisible = True).ToList
                                Dim ActiveAnchorable As ToolViewModel = VisibleAnchorables.FirstOrDefault(Function(x) x.IsActive = True)
                                Dim VisibleSelectedAnchorable As ToolViewModel = VisibleAnchorables.FirstOrDefault(Function(x) x.IsSelected = True)
                                ' The index counts only visible anchorables, which is the same
                                ' filter UpdateWorkspaceView uses to restore the selection on the
                                ' next start. It is -1 when no visible pane is selected. Example:
                                ' visible [TELRILIN settings, ESFs, Debug] with ESFs selected stores 1.
                                Dim nSelectedAnchorable As Integer = VisibleAnchorables.IndexOf(VisibleSelectedAnchorable)
                                ' A stored -1 makes UpdateWorkspaceView skip the selection on the
                                ' next start, because it only accepts indices above -1.
                                Me.VM_CSVFeatures.VM_CSVSettings.SelectedAnchorable = nSelectedAnchorable

                                Trace.WriteLine(String.Format("{0}  Index of SelectedAnchorable : {1}",
                                                sMessageHeader, Me.VM_CSVFeatures.VM_CSVSettings.SelectedAnchorable))

                                ' IsRestartApplication is set only by RestartApplication after its
                                ' OK dialog. RestartApplication also sets the silent shutdown
                                ' flag, so the default Yes above remains and the Yes branch has
                                ' already run when this branch is reached.
                                If Me.IsRestartApplication Then
                                    ' The launcher is looked for beside the assembly that holds
                                    ' the application resources. Its path is that assembly's
                                    ' folder plus the fixed launcher file name.
                                    Dim FInfoApp As New FileInfo(Application.ResourceAssembly.Location)
                                    Dim sAppStarter As String = FInfoApp.DirectoryName & IO.Path.DirectorySeparatorChar &
                                                                "Common.ApplicationRestartWPF.exe"
                                    Trace.WriteLine(String.Format("{0} sAppStarter: {1}", sMessageHeader, sAppStarter))
                                    Dim finfo As FileInfo = New FileInfo(sAppStarter)
                                    ' The arguments are collected as objects in this order: the
                                    ' application's assembly path, then the number 3000, then
                                    ' optionally the layout reset argument. CStr in the loop below
                                    ' turns the number into the text "3000".
                                    Dim listCollectArguments As List(Of Object) =
                                            {Application.ResourceAssembly.Location, 3000}.ToList
                                    ' Without the launcher next to the application assembly, no
                                    ' restart happens and the application just closes.
                                    If finfo.Exists Then
                                        '' Use ProcessStartInfo class.
                                        Dim proc As New Process()
                                        ' The launcher is started by the full path built above,
                                        ' with a hidden window style requested.
                                        Dim startInfo As New ProcessStartInfo With {.FileName = sAppStarter,
                                                                        .WindowStyle = ProcessWindowStyle.Hidden}

                                        ' Add reset layout flag to arguments if layout reset was requested
                                        If Me.IsLayoutResetRequested Then
                                            ' The layout file path is the folder from DirAppData
                                            ' joined with the layout view model's file name
                                            ' constant. Reading DirAppData also creates that
                                            ' folder if it is missing.
                                            Dim layoutFilePath As String =
                                                    System.IO.Path.Combine(Me.DirAppData, Me.ADLayout.ConstLayoutFileName)
                                            ' Doubled braces in String.Format produce literal
                                            ' braces. Example: DirAppData "C:\Data\App" and file
                                            ' name "layout.xml" give
                                            ' "-delete({C:\Data\App\layout.xml})".
                                            Dim resetArg As String = String.Format("-delete({{{0}}})", layoutFilePath)
                                            ' The reset argument is appended after the path and
                                            ' the number, so the launcher receives it as its third
                                            ' argument.
                                            listCollectArguments.Add(resetArg)
                                        End If

                                        '1. Einzelargumente aufbereiten
                                        Dim processedArgs As New List(Of String)
                                        ' Each collected object is converted to text: the Integer
                                        ' becomes "3000", and String items pass through unchanged.
                                        For Each argObj As Object In listCollectArguments
                                            Dim arg As String = CStr(argObj)
                                            ' Only arguments containing a space are wrapped in
                                            ' double quotes. Example: "C:\Program
                                            ' Files\Tool\Tool.exe" becomes the same text enclosed
                                            ' in quotes. The -delete argument is quoted as a whole
                                            ' when its path has a space.
                                            If arg.Contains(" "c) Then
                                                ' Leerzeichen -> in Anführungszeichen einschließen
                                                processedArgs.Add($"""{arg}""")
                                            Else
                                                processedArgs.Add(arg)
                                            End If
                                        Next
                                        ' 2. Argumente mit Leerzeichen als Trenner zusammenführen
                                        startInfo.Arguments = String.Join(" ", processedArgs)

                                        ' The joined command line is traced before the start, so
                                        ' the log shows exactly what the launcher receives.
                                        Trace.WriteLine(String.Format("{0} startInfo.Arguments: {1}",
                                                        sMessageHeader, startInfo.Arguments))

                                        proc.StartInfo = startInfo
                                        ' The launcher starts hidden and runs independently; Start
                                        ' returns at once while this process continues closing.
                                        proc.Start()

                                    End If
                                End If

                            Catch ex As Exception
                                ' If the exception occurs before e.Cancel is assigned, Cancel
                                ' keeps its default False, so the window still closes after this
                                ' message.
                                MessageBox.Show(ex.Message, sMessageHeader, MessageBoxButton.OK, MessageBoxImage.Warning)
                            Finally
                                Trace.WriteLine("sMessageHeader Finally")
                                ' The listener passed to the constructor is closed here whatever
                                ' happened before: the window closes, the close is cancelled, or
                                ' an exception was shown.
                                If friendTraceListener IsNot Nothing Then
                                    friendTraceListener.Close()
                                End If
                            End Try
                        End Sub,
                        Function(e) True)
                End If
                Return _Command_ClosingEvent
            End Get
        End Property


        ''' <summary>
        ''' Backing field for the Loaded command. The getter creates it lazily, like the other
        ''' commands of this class.
        ''' </summary>
        Dim _Command_LoadedEvent As RelayCommand(Of RoutedEventArgs)
        ''' <summary>
        ''' Runs once the window has loaded. It switches on connecting from the switch outside core
        ''' view and starts the 3-second UI update timer. It can then import the most recent CSV at
        ''' once and defer loading the measurement routine to the timer's next tick. The main window
        ''' reference is stored last.
        ''' </summary>
        Public ReadOnly Property Command_LoadedEvent As RelayCommand(Of RoutedEventArgs)
            Get
                ' Wenn der Befehl noch nicht initialisiert wurde, erstelle ihn jetzt
                If _Command_LoadedEvent Is Nothing Then
                    _Command_LoadedEvent = New RelayCommand(Of RoutedEventArgs)(
                        Sub(e)
                            ' In core view the switch-connect flag keeps the value the PCD
                            ' connection view model was created with. Outside core view it is
                            ' switched on here.
                            If Me.IsCoreView = False Then
                                Me._VM_PCD.IsPCDConnectFromSwitch = True
                            End If

                            ' This must run before the auto-load check below. It creates
                            ' DispatcherTimerPCDView, and the IsAutoLoadMRRequested assignment
                            ' would fail on Nothing without it.
                            Me.Start_DispatcherTimer_UpdateUserInterface()
                            ' Both auto-load checks require VM_CSVSettingsTELRILIN to exist,
                            ' whichever company is selected, and then read the flags from
                            ' VM_CSVSettings.
                            If Me.VM_CSVFeatures IsNot Nothing AndAlso
                               Me.VM_CSVFeatures.VM_CSVSettingsTELRILIN IsNot Nothing AndAlso
                                VM_CSVFeatures.VM_CSVSettings.IsAutoLoadCSV Then
                                ' Auto-loading a CSV runs only when the import command can execute
                                ' at this point.
                                Me.VM_PCD.IsFirstPCDConnectAfterStart = False
                                ' Both PCD flags are changed before the import command is queried,
                                ' so the import already sees the new values.
                                Me.VM_PCD.IsPCDVisible = True
                                ' In the Loaded event the UI is initialized
                                If Me.VM_CSVFeatures.Command_ImportRecent.CanExecute(Nothing) Then
                                    Me.VM_CSVFeatures.Command_ImportRecent.Execute(Nothing)
                                End If
                            End If
                            If Me.VM_CSVFeatures IsNot Nothing AndAlso
                                    Me.VM_CSVFeatures.VM_CSVSettingsTELRILIN IsNot Nothing AndAlso
                                    Me.VM_CSVFeatures.VM_CSVSettings.IsAutoLoadMR Then
                                ' Loading the measurement routine is deferred to the next
                                ' UpdateUserInterface tick, at most 3 seconds later. That tick
                                ' executes Command_ShowMessprogramm if it can execute and then
                                ' clears the flag.
                                Me.DispatcherTimerPCDView. _
                                IsAutoLoadMRRequested = True
                            End If
                            ' The main window is taken from the shell window service at the end of
                            ' the handler, after any auto-import above has run.
                            Me.VM_CSVFeatures.MainWindow = s_shellWindowService.GetMainWindow()

                        End Sub,
                        Function() True                ' Beibehaltung der CanExecute-Bedingung
                    )
                End If

                Return _Command_LoadedEvent
            End Get
        End Property


        Dim _Command_KeyDown As RelayCommand(Of System.Windows.Input.KeyEventArgs)
        ''' <summary>
        ''' Handles KeyDown arguments from the view. Every key other than F12 passes through with
        ''' Handled left as it was.
        ''' </summary>
        Public ReadOnly Property Command_KeyDown As RelayCommand(Of System.Windows.Input.KeyEventArgs)
            Get
                If _Command_KeyDown Is Nothing Then
                    _Command_KeyDown = New RelayCommand(Of System.Windows.Input.KeyEventArgs)(
                        Sub(e)
                            ' F12 lists detailed binding errors; Handled stops further processing
                            ' of the key.
                            If e.Key = Key.F12 Then
                                Application.ShowDetailedBindingErrors()
                                e.Handled = True
                            End If

                        End Sub,
                        Function() True)
                End If
                Return _Command_KeyDown
            End Get
        End Property

        Dim _Command_previewKeyDown As RelayCommand(Of RoutedEventArgs)
        ''' <summary>
        ''' Any key routed here asks the status bar's abort command to run. When nothing can be
        ''' aborted, only a trace line is written.
        ''' </summary>
        Public ReadOnly Property Command_PreviewKeyDown As RelayCommand(Of RoutedEventArgs)
            Get
                If _Command_previewKeyDown Is Nothing Then
                    _Command_previewKeyDown = New RelayCommand(Of RoutedEventArgs)(
                        Sub(e)
                            ' The key is not inspected here. Whatever routes to this command
                            ' triggers the status bar abort, if the abort can run.
                            Try
                                ' The status bar view model is reached through VM_CSVFeatures,
                                ' whose getter throws before initialisation. Such an exception is
                                ' shown by the Catch below.
                                Dim sm As StatusBarViewModel.ClsStatusBarPresenter = Me.VM_CSVFeatures.VM_MainWindow.VM_StatusBar
                                Trace.WriteLine("OnPreviewKeyDown")
                                If sm.Command_Abbruch.CanExecute(Nothing) Then
                                    sm.Command_Abbruch.Execute(Nothing)
                                Else
                                    Trace.WriteLine("OnPreviewKeyDown - Me.AsyncWorkerChangeManagerCompare.CancelAsync is Nothing")
                                End If

                            Catch ex As Exception
                                MessageBox.Show(ex.Message, "ViewModel_Workspace - Sub OnPreviewKeyDown()", MessageBoxButton.OK,
                                                MessageBoxImage.Warning)
                            End Try
                        End Sub,
                        Function() True)
                End If
                Return _Command_previewKeyDown
            End Get
        End Property

        Protected _Command_DeleteRecentAddedCommandsList As RelayCommand
        ''' <summary>
        ''' Removes from the open measurement routine the block of commands added by the most recent
        ''' write to the PCD. CurrentOperation starts a new list on each WRITE_TO_PCD, so only that
        ''' write's commands are covered.
        ''' </summary>
        Public ReadOnly Property Command_DeleteRecentAddedCommandsList As RelayCommand
            Get
                If _Command_DeleteRecentAddedCommandsList Is Nothing Then
                    _Command_DeleteRecentAddedCommandsList = New RelayCommand(
                        Sub()
                            Dim sMessageHeader As String = String.Format("{0} - {1}", ConstClassName,
                                                           "Command_DeleteRecentAddedCommandsList")
                            Try
                                ' When the command runs through its binding, CanExecute guarantees
                                ' a non-empty list here. A direct Execute with a Nothing list ends
                                ' in the Catch message.
                                Dim _Cmd As ClsCommandWrapper = Me.RecentAddedCommandsList.FirstOrDefault
                                Dim _Cmd2 As ClsCommandWrapper = Me.RecentAddedCommandsList.LastOrDefault
                                If Debugger.IsAttached Then Debugger.Break()
                                If _Cmd IsNot Nothing AndAlso _Cmd2 IsNot Nothing Then
                                    ' The whole block between the first and the last recorded
                                    ' command is removed from the routine, using the first entry's
                                    ' Commands collection. With a single entry, first and last are
                                    ' the same command.
                                    _Cmd.Commands.RemoveCommandRange(_Cmd.Cmd, _Cmd2.Cmd)
                                End If

                                ' The list is emptied whether or not the range was removed.
                                ' CanExecute therefore returns False until the next write records
                                ' commands again.
                                Me.RecentAddedCommandsList.Clear()
                                ' The feature list's own refresh command is executed, so its
                                ' collection view re-reads the features after the routine changed.
                                Me.VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder.Command_RefreshListCollectionView.Execute(
                                    Nothing)
                            Catch ex As Exception
                                MessageBox.Show(ex.Message, sMessageHeader, MessageBoxButton.OK, MessageBoxImage.Warning)
                            End Try

                        End Sub,
                        Function()
                            ' Removal is offered only while no operation runs and at least one
                            ' command was recorded. The Nothing check covers the time before any
                            ' write has started.
                            If Me.RecentAddedCommandsList IsNot Nothing AndAlso
                                Me.RecentAddedCommandsList.Count > 0 AndAlso
                                Me.CurrentOperation = ENUM_OPERATION.NONE Then
                                Return True
                            Else
                                Return False
                            End If
                        End Function)
                End If
                Return _Command_DeleteRecentAddedCommandsList
            End Get
        End Property

        Protected _Command_TestPerformance As RelayCommand
        Public ReadOnly Property Command_TestPerformance As RelayCommand
            Get
                If _Command_TestPerformance Is Nothing Then
                    _Command_TestPerformance = New RelayCommand(
                        Sub()
                            Dim sMessageHeader As String = String.Format("{0} - {1}", ConstClassName,
                                                                         "Command_TestPerformance")
                            Try

                                Dim colWrapped As ClsCommandsWrapper = Me.VM_CSVFeatures.WrappedCommands
                                Dim StartTime = Now()
                                For Each IppDMSVWfeatures As ViewModel_FeatureAndOperation In Me.VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder.
                                    CollectionView_FeatureAndOperation
                                    If IppDMSVWfeatures.VM_CSVFeature IsNot Nothing Then
                                        Dim x As New ClsVWFeature
                                    End If
                                Next
                                Trace.WriteLine(String.Format("{0} {1}",
                                                              sMessageHeader,
                                                              Common.BasisKlassen.DateHelper.GetFormattedTimeSpan(StartTime)))

                            Catch ex As Exception
                                MessageBox.Show(ex.Message, sMessageHeader, MessageBoxButton.OK, MessageBoxImage.Warning)
                            End Try
                        End Sub,
                        Function()
                            Return False
                        End Function)
                End If
                Return _Command_TestPerformance
            End Get
        End Property

        Protected _Command_ThemeAero As RelayCommand
        ''' <summary>
        ''' Each theme command assigns one value of ENUM_AVALONTHEME. The AvalonTheme setter stores
        ''' the value in the workspace and then saves the workspace XML file at once. A failing save
        ''' surfaces in this Catch while the workspace already holds the new theme.
        ''' </summary>
        Public ReadOnly Property Command_ThemeAero As RelayCommand
            Get
                If _Command_ThemeAero Is Nothing Then
                    _Command_ThemeAero = New RelayCommand(
                        Sub()
                            Try
                                Me.AvalonTheme = ENUM_AVALONTHEME.AERO
                            Catch ex As Exception
                                MessageBox.Show(ex.Message, "OnClickExecute_ThemeAero", MessageBoxButton.OK, MessageBoxImage.Warning)
                            End Try
                        End Sub,
                        Function() True)
                End If
                Return _Command_ThemeAero
            End Get
        End Property

        Protected _Command_ThemeVS2012 As RelayCommand
        ''' <summary>
        ''' Same pattern as Command_ThemeAero, assigning ENUM_AVALONTHEME.VS2010.
        ''' </summary>
        Public ReadOnly Property Command_ThemeVS2012 As RelayCommand
            Get
                If _Command_ThemeVS2012 Is Nothing Then
                    _Command_ThemeVS2012 = New RelayCommand(
                        Sub()
                            Try
                                Me.AvalonTheme = ENUM_AVALONTHEME.VS2010
                            Catch ex As Exception
                                MessageBox.Show(ex.Message, "OnClickExecute_ThemeVS2012", MessageBoxButton.OK, MessageBoxImage.Warning)
                            End Try
                        End Sub,
                        Function() True)
                End If
                Return _Command_ThemeVS2012
            End Get
        End Property

        Protected _Command_ThemeMetro As RelayCommand
        ''' <summary>
        ''' Same pattern as Command_ThemeAero, assigning ENUM_AVALONTHEME.METRO.
        ''' </summary>
        Public ReadOnly Property Command_ThemeMetro As RelayCommand
            Get
                If _Command_ThemeMetro Is Nothing Then
                    _Command_ThemeMetro = New RelayCommand(
                        Sub()
                            Try
                                Me.AvalonTheme = ENUM_AVALONTHEME.METRO
                            Catch ex As Exception
                                MessageBox.Show(ex.Message, "OnClickExecute_ThemeMetro", MessageBoxButton.OK, MessageBoxImage.Warning)
                            End Try
                        End Sub,
                        Function() True)
                End If
                Return _Command_ThemeMetro
            End Get
        End Property

        Protected _Command_ThemeExpressionDark As RelayCommand
        ''' <summary>
        ''' Same pattern as Command_ThemeAero, assigning ENUM_AVALONTHEME.EXPRESSION_DARK.
        ''' </summary>
        Public ReadOnly Property Command_ThemeExpressionDark As RelayCommand
            Get
                If _Command_ThemeExpressionDark Is Nothing Then
                    _Command_ThemeExpressionDark = New RelayCommand(
                        Sub()
                            Try
                                Me.AvalonTheme = ENUM_AVALONTHEME.EXPRESSION_DARK
                            Catch ex As Exception
                                MessageBox.Show(ex.Message, "OnClickExecute_ThemeExpressionDark", MessageBoxButton.OK, MessageBoxImage.Warning)
                            End Try
                        End Sub,
                        Function() True)
                End If
                Return _Command_ThemeExpressionDark
            End Get
        End Property

        Protected _Command_ThemeExpressionLight As RelayCommand
        ''' <summary>
        ''' Same pattern as Command_ThemeAero, assigning ENUM_AVALONTHEME.EXPRESSION_LIGHT.
        ''' </summary>
        Public ReadOnly Property Command_ThemeExpressionLight As RelayCommand
            Get
                If _Command_ThemeExpressionLight Is Nothing Then
                    _Command_ThemeExpressionLight = New RelayCommand(
                        Sub()
                            Try
                                Me.AvalonTheme = ENUM_AVALONTHEME.EXPRESSION_LIGHT
                            Catch ex As Exception
                                MessageBox.Show(ex.Message, "OnClickExecute_ThemeExpressionLight", MessageBoxButton.OK, MessageBoxImage.Warning)
                            End Try
                        End Sub,
                        Function() True)
                End If
                Return _Command_ThemeExpressionLight
            End Get
        End Property


        Protected _Command_ViewEinstellpunkte As RelayCommand
        ''' <summary>
        ''' Shows the VM_Einstellpunkte pane held by the feature list. The instance is shared, so
        ''' showing it again reuses that object instead of creating a new one.
        ''' </summary>
        Public ReadOnly Property Command_ViewEinstellpunkte As RelayCommand
            Get
                If _Command_ViewEinstellpunkte Is Nothing Then
                    _Command_ViewEinstellpunkte = New RelayCommand(
                        Sub()
                            Dim einstellpunkte As ViewModel_Einstellpunkte = Nothing
                            ' A pane already among the documents is reused; the loop keeps the
                            ' last match.
                            For Each item As Object In Me._files
                                If TypeOf item Is ViewModel_Einstellpunkte Then
                                    einstellpunkte = CType(item, ViewModel_Einstellpunkte)
                                End If
                            Next
                            If einstellpunkte Is Nothing Then
                                einstellpunkte = Me.VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder.VM_Einstellpunkte
                                ' A pane not yet among the documents is added only if it has
                                ' items. Otherwise it is only marked active and stays out of the
                                ' document collection, though it is still set visible and selected
                                ' below.
                                If einstellpunkte.HasItems Then
                                    Me._files.Add(einstellpunkte)
                                Else
                                    einstellpunkte.IsActive = True
                                End If
                            End If
                            einstellpunkte.IsVisible = True
                            einstellpunkte.IsSelected = True
                        End Sub,
                        Function() True)
                End If
                Return _Command_ViewEinstellpunkte
            End Get
        End Property

        Protected _Command_ViewNormteilePane As RelayCommand
        ''' <summary>
        ''' Shows the standard parts document. The shared instance from VM_CSVFeatures is used, and
        ''' its part list is reloaded from file only while the feature list has no entries.
        ''' </summary>
        Public ReadOnly Property Command_ViewNormteilePane As RelayCommand
            Get
                If _Command_ViewNormteilePane Is Nothing Then
                    _Command_ViewNormteilePane = New RelayCommand(
                        Sub()
                            Dim normteile As ViewModel_StandardParts_LayoutDocument = Nothing
                            For Each item As Object In Me._files
                                If TypeOf item Is ViewModel_StandardParts_LayoutDocument Then
                                    normteile = CType(item, ViewModel_StandardParts_LayoutDocument)
                                End If
                            Next
                            If normteile Is Nothing Then
                                normteile = Me.VM_CSVFeatures.VM_StandardParts_LayoutDocument
                                ' The standard parts are reloaded from the standard part file only
                                ' while the feature list is empty.
                                If Me.VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder IsNot Nothing AndAlso
                                   Me.VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder.Count = 0 Then
                                    normteile.VM_VorhandeneNormteile.Clear()
                                    ' Clear empties the collection held at that moment. The
                                    ' property then receives a newly loaded collection from the
                                    ' standard part file, and the ordered lists are rebuilt on
                                    ' that new collection.
                                    normteile.VM_VorhandeneNormteile = normteile.LoadVorhandeneNormteileFromStandartPartFile()
                                    normteile.VM_VorhandeneNormteile.Refresh_OrderedLists()
                                    normteile.VM_VorhandeneNormteile.Refresh_OrderedLists()
                                End If
                                ' The pane is added even when the reload was skipped, so with a
                                ' non-empty feature list it shows the parts loaded earlier.
                                Me._files.Add(normteile)
                            Else
                                ' A pane that is already open is only activated; its part list is
                                ' not reloaded.
                                normteile.IsActive = True
                            End If
                            normteile.IsVisible = True
                            normteile.IsSelected = True
                        End Sub,
                        Function() True)
                End If
                Return _Command_ViewNormteilePane
            End Get
        End Property

        Dim _Command_ViewFilterBitOnLayerPane As RelayCommand
        ''' <summary>
        ''' Shows the VM_FilterBitOnLayerPane document. The command is available only while the
        ''' feature list has entries.
        ''' </summary>
        Public ReadOnly Property Command_ViewFilterBitOnLayerPane As RelayCommand
            Get
                If _Command_ViewFilterBitOnLayerPane Is Nothing Then
                    _Command_ViewFilterBitOnLayerPane = New RelayCommand(
                        Sub()
                            Try
                                Dim filterBitOnLayerPane As ViewModel_FilterBitOnLayerPane = Nothing
                                For Each item As Object In Me._files
                                    If TypeOf item Is ViewModel_FilterBitOnLayerPane Then
                                        filterBitOnLayerPane = CType(item, ViewModel_FilterBitOnLayerPane)
                                    End If
                                Next
                                ' An open instance is removed and the shared one added again, so
                                ' the pane always ends up last among the documents.
                                If filterBitOnLayerPane IsNot Nothing Then
                                    Me._files.Remove(filterBitOnLayerPane)
                                End If
                                ' If the found instance differs from the shared one, this guard
                                ' still keeps the shared instance from being added twice.
                                filterBitOnLayerPane = Me.VM_CSVFeatures.VM_FilterBitOnLayerPane
                                If Me._files.IndexOf(filterBitOnLayerPane) = -1 Then
                                    Me._files.Add(filterBitOnLayerPane)
                                End If
                                filterBitOnLayerPane.IsVisible = True
                                filterBitOnLayerPane.IsSelected = True
                            Catch ex As Exception
                                Dim sMessageHeader As String = String.Format(CultureInfo.CurrentCulture, "{0} - {1}",
                                                                             "ViewModel_Commands", "Command_ViewFilterBitOnLayerPane")
                                MessageBox.Show(ex.Message, sMessageHeader, MessageBoxButton.OK, MessageBoxImage.Warning)
                            End Try
                        End Sub,
                        Function()
                            ' This pane needs at least one feature or operation in execution
                            ' order.
                            If Me.VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder IsNot Nothing AndAlso
                               Me.VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder.Count > 0 Then
                                Return True
                            Else
                                Return False
                            End If
                        End Function)
                End If
                Return _Command_ViewFilterBitOnLayerPane
            End Get
        End Property
        Dim _Command_ViewSectionCutPlanesPane As RelayCommand
        ''' <summary>
        ''' Opens a new section cut planes document over the feature list's collection view.
        ''' CanExecute allows this only when three conditions hold: no such document is open, the
        ''' feature list document is open, and the company is VW, AUDI or PORSCHE.
        ''' </summary>
        Public ReadOnly Property Command_ViewSectionCutPlanesPane As RelayCommand
            Get
                If _Command_ViewSectionCutPlanesPane Is Nothing Then
                    _Command_ViewSectionCutPlanesPane = New RelayCommand(
                        Sub()
                            Try
                                ' Each execution creates a new view and replaces the one stored on
                                ' VM_CSVFeatures.
                                Dim sectionCutPlanes As New SectionCutPlanesView(Me, Me.VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder.CollectionView_FeatureAndOperation)
                                ' UpdateViewOnOpenPartProgram and UpdateViewOnClosePartProgram use
                                ' this stored reference to verify or reset the section planes.
                                Me.VM_CSVFeatures.SectionCutPlanesView = sectionCutPlanes
                                Me._files.Add(sectionCutPlanes)
                                ' Unlike the shared panes, the user may close this document.
                                ' Executing the command again afterwards creates a fresh view.
                                sectionCutPlanes.CanClose = True
                                sectionCutPlanes.IsVisible = True
                                sectionCutPlanes.IsSelected = True
                            Catch ex As Exception
                                Dim sMessageHeader As String = String.Format(CultureInfo.CurrentCulture, "{0} - {1}",
                                                                             "ViewModel_Commands", "Command_ViewSectionCutPlanesPane")
                                MessageBox.Show(ex.Message, sMessageHeader, MessageBoxButton.OK, MessageBoxImage.Warning)
                            End Try
                        End Sub,
                        Function()
                            ' SingleOrDefault throws if two section-plane views are open. The
                            ' check that none is open keeps at most one.
                            Dim sectionCutPlanes As SectionCutPlanesView = TryCast(Me.Files.Where(Function(x) TypeOf x Is SectionCutPlanesView).SingleOrDefault, SectionCutPlanesView)
                            ' The feature list document must be among the documents; without it
                            ' the command stays disabled.
                            Dim featureList As Object = Me.Files.Where(Function(x) TypeOf x Is ViewModel_FeaturesAndOperationsInExecutionOrder).SingleOrDefault
                            If sectionCutPlanes Is Nothing AndAlso featureList IsNot Nothing Then
                                ' Section planes are offered only for VW, AUDI and PORSCHE.
                                Select Case Me.VM_CSVFeatures.VM_CSVSettings.Firma
                                    Case ENUM_COMPANIES.VW, ENUM_COMPANIES.AUDI, ENUM_COMPANIES.PORSCHE
                                        Return True
                                End Select
                            End If
                            Return False
                        End Function)
                End If
                Return _Command_ViewSectionCutPlanesPane
            End Get
        End Property

        Dim _Command_ViewProductStructurePane As RelayCommand
        ''' <summary>
        ''' Adds csvFeatures.ImportIppDms.IppDMSProductStructure to the documents. CanExecute
        ''' requires the last import to be an IPP-DMS import, no product structure document open
        ''' yet, and the feature list document open.
        ''' </summary>
        Public ReadOnly Property Command_ViewProductStructurePane As RelayCommand
            Get
                If _Command_ViewProductStructurePane Is Nothing Then
                    _Command_ViewProductStructurePane = New RelayCommand(
                        Sub()
                            Try
                                Dim csvFeatures As ViewModel_CSVFeatures = Me.VM_CSVFeatures
                                Me._files.Add(csvFeatures.ImportIppDms.IppDMSProductStructure)
                            Catch ex As Exception
                                Dim sMessageHeader As String = String.Format(CultureInfo.CurrentCulture, "{0} - {1}",
                                                                             ConstClassName, "Command_ViewProductStructurePane")
                                MessageBox.Show(ex.Message, sMessageHeader, MessageBoxButton.OK, MessageBoxImage.Warning)
                            End Try
                        End Sub,
                        Function()
                            Dim csvFeatures As ViewModel_CSVFeatures = Me.VM_CSVFeatures
                            ' IsLastImportIPPDms can be True only for BMW, see
                            ' UpdateWorkspaceView.
                            If csvFeatures IsNot Nothing AndAlso csvFeatures.VM_CSVSettings.IsLastImportIPPDms Then
                                Dim productStructure As PaneViewModel = CType(Me.Files.Where(Function(x) TypeOf x Is ClsIppDMSProductStructurePresenter).SingleOrDefault, PaneViewModel)
                                Dim featureList As Object = Me.Files.Where(Function(x) TypeOf x Is ViewModel_FeaturesAndOperationsInExecutionOrder).SingleOrDefault
                                If productStructure Is Nothing AndAlso featureList IsNot Nothing Then
                                    ' Without an import object there is nothing to show, so the
                                    ' command is disabled.
                                    If csvFeatures.ImportIppDms Is Nothing Then
                                        Return False
                                    End If
                                    ' Without a loaded product structure, the pane is offered only
                                    ' if the status for the inspection plan file is not NOT_FOUND.
                                    If csvFeatures.ImportIppDms.IppDMSProductStructure Is Nothing AndAlso
                                       csvFeatures.ImportIppDms.GetProductStructureFileStatus(
                                           {csvFeatures.ImportIppDms.FIInspectionPlan.FullName}.ToList) = ClsImportIppDms.ENUM_PRODUCT_STRUCTURE.NOT_FOUND Then
                                        Return False
                                    End If
                                    ' The command is enabled in either of two cases: a product
                                    ' structure is already loaded, or the file status for the
                                    ' inspection plan is something other than NOT_FOUND.
                                    Return True
                                End If
                            End If
                            Return False
                        End Function)
                End If
                Return _Command_ViewProductStructurePane
            End Get
        End Property

        Protected _Command_SaveLayout As RelayCommand
        ''' <summary>
        ''' Saves the current docking layout through the layout view model's string-based save
        ''' command and traces the time it took.
        ''' </summary>
        Public ReadOnly Property Command_SaveLayout As RelayCommand
            Get
                If _Command_SaveLayout Is Nothing Then
                    _Command_SaveLayout = New RelayCommand(
                        Sub(xmlLayout As String)
                            Dim sMessageHeader As String = String.Format("{0} - {1}", ConstClassName, "Command_SaveLayout")
                            Try
                                If Debugger.IsAttached Then Debugger.Break()
                                Dim StartTime As Date = Now
                                ' The elapsed time is measured from StartTime, taken just before
                                ' the call, and formatted by DateHelper for the trace line.
                                Me.ADLayout.Command_SaveWorkspaceLayoutToString.Execute(Nothing)
                                Trace.WriteLine(String.Format("{0} {1}", sMessageHeader,
                                                              Common.BasisKlassen.DateHelper.GetFormattedTimeSpan(StartTime)))
                            Catch ex As Exception
                                MessageBox.Show(ex.Message, sMessageHeader, MessageBoxButton.OK, MessageBoxImage.Warning)
                            End Try
                        End Sub,
                        Function() True)
                End If
                Return _Command_SaveLayout
            End Get
        End Property

        Protected _Command_LoadLayout As RelayCommand
        ''' <summary>
        ''' Loads the docking layout through the layout view model's string-based load command and
        ''' traces the time it took.
        ''' </summary>
        Public ReadOnly Property Command_LoadLayout As RelayCommand
            Get
                If _Command_LoadLayout Is Nothing Then
                    _Command_LoadLayout = New RelayCommand(
                        Sub(DockingManager As AvalonDock.DockingManager)
                            Dim sMessageHeader As String = String.Format("{0} - {1}", ConstClassName, "Command_LoadLayout")
                            Try
                                Dim StartTime As Date = Now
                                Me.ADLayout.Command_LoadWorkspaceLayoutFromString.Execute(Nothing)
                                Trace.WriteLine(String.Format("{0} {1}", sMessageHeader,
                                                              Common.BasisKlassen.DateHelper.GetFormattedTimeSpan(StartTime)))
                            Catch ex As Exception
                                MessageBox.Show(ex.Message, sMessageHeader, MessageBoxButton.OK, MessageBoxImage.Warning)
                            End Try
                        End Sub,
                        Function() True)
                End If
                Return _Command_LoadLayout
            End Get
        End Property

        Protected _Command_LayoutReset As RelayCommand
        ''' <summary>
        ''' Resets the layout by restarting the application. The flag set here makes the closing
        ''' handler pass a -delete argument naming the layout file to the restart launcher.
        ''' </summary>
        Public ReadOnly Property Command_LayoutReset As RelayCommand
            Get
                If _Command_LayoutReset Is Nothing Then
                    _Command_LayoutReset = New RelayCommand(
                        Sub(DockingManager As AvalonDock.DockingManager)
                            Dim sMessageHeader As String = String.Format("{0} - {1}", ConstClassName, "Command_LoadLayout")
                            Try
                                Dim StartTime As Date = Now
                                ' The flag must be set before restarting. The closing handler
                                ' reads it to add the -delete argument for the layout file.
                                Me.IsLayoutResetRequested = True
                                ' RestartApplication shows its dialog, sets the silent shutdown
                                ' flag and sends the close request. The trace line below runs only
                                ' after that request was sent.
                                Me.RestartApplication()
                                Trace.WriteLine(String.Format("{0} {1}", sMessageHeader,
                                                              Common.BasisKlassen.DateHelper.GetFormattedTimeSpan(StartTime)))
                            Catch ex As Exception
                                MessageBox.Show(ex.Message, sMessageHeader, MessageBoxButton.OK, MessageBoxImage.Warning)
                            End Try
                        End Sub,
                        Function() True)
                End If
                Return _Command_LayoutReset
            End Get
        End Property


        Dim IsOperation = Nothing
        Protected _Command_ESCButtonIsPressed As RelayCommand
        Public ReadOnly Property Command_ESCButtonIsPressed As RelayCommand
            Get
                If _Command_ESCButtonIsPressed Is Nothing Then
                    _Command_ESCButtonIsPressed = New RelayCommand(
                        Sub()
                        End Sub,
                        Function()
                            ' The command does its work in CanExecute, not in Execute. Each query
                            ' sends the close message once, only while the flag is set, and then
                            ' clears the flag. Returning False keeps any control bound to it
                            ' disabled.
                            If Me.IsCloseDialogOperationWillCancel Then
                                ' The message carries an empty text. The weak-reference messenger
                                ' delivers it to every recipient registered for
                                ' CloseDialogOperationWillCancelMessage.
                                Dim message As New CloseDialogOperationWillCancelMessage("")
                                WeakReferenceMessenger.Default.Send(message)
                                Me.IsCloseDialogOperationWillCancel = False
                            End If
                            Return False
                        End Function)
                End If

                Return _Command_ESCButtonIsPressed
            End Get
        End Property

        Protected _Command_DipatcherEinrichten As RelayCommand = Nothing
        Public ReadOnly Property Command_DipatcherEinrichten As RelayCommand
            Get
                If _Command_DipatcherEinrichten Is Nothing Then
                    _Command_DipatcherEinrichten = New RelayCommand(
                        Sub(p)
                            Dim sMessageHeader As String = String.Format("{0} - {1}", ConstClassName,
                                                           "Command_DipatcherEinrichten")
                            Try
                                Debugger.Break()

                            Catch ex As Exception
                                MessageBox.Show(ex.Message, sMessageHeader, MessageBoxButton.OK, MessageBoxImage.Warning)
                            End Try

                        End Sub,
                        Function(p) True)
                End If

                Return _Command_DipatcherEinrichten
            End Get
        End Property

        Private _Command_CloseApplication As RelayCommand
        ''' <summary>
        ''' Requests closing the application by message only. RestartApplication uses this path too,
        ''' so closing reaches Command_ClosingEvent only through the recipient that closes the
        ''' window.
        ''' </summary>
        Public ReadOnly Property Command_CloseApplication As RelayCommand
            Get
                If _Command_CloseApplication Is Nothing Then
                    _Command_CloseApplication = New RelayCommand(
                        Sub(p)
                            Dim sMessageHeader As String = String.Format("{0} - {1}", ConstClassName,
                                                           "Command_CloseApplication")
                            Try
                                ' The message text is "Exit".
                                Dim SwitchMessage As New CloseApplicationMessage("Exit")
                                ' This command closes no window itself; a recipient of
                                ' CloseApplicationMessage has to do that.
                                WeakReferenceMessenger.Default.Send(SwitchMessage)

                            Catch ex As Exception
                                MessageBox.Show(ex.Message, sMessageHeader, MessageBoxButton.OK, MessageBoxImage.Warning)
                            End Try

                        End Sub,
                        Function(p) True)
                End If

                Return _Command_CloseApplication
            End Get
        End Property

        Protected _Command_ViewAlignmentPane As AsyncRelayCommand
        ''' <summary>
        ''' Reads the alignment from the measurement routine asynchronously and then shows the
        ''' alignment features pane. CanExecute_ViewAlignmentPane disables the command once that
        ''' pane is among the documents.
        ''' </summary>
        Public ReadOnly Property Command_ViewAlignmentPane As AsyncRelayCommand
            Get
                ' AsyncRelayCommand disallows concurrent executions by default. The pane cannot be
                ' loaded a second time while a read is still running.
                If _Command_ViewAlignmentPane Is Nothing Then
                    _Command_ViewAlignmentPane = New AsyncRelayCommand(
                        AddressOf ExecuteViewAlignmentPaneAsync,
                        AddressOf CanExecute_ViewAlignmentPane)
                End If
                Return _Command_ViewAlignmentPane
            End Get
        End Property

        ''' <summary>
        ''' Evaluated against the current _files contents on each query, so closing the alignment
        ''' pane makes the command available again.
        ''' </summary>
        Private Function CanExecute_ViewAlignmentPane() As Boolean
            ' Once the alignment pane is among the documents, the command stays disabled.
            Return Not _files.Any(Function(x) TypeOf x Is ViewModel_AlignmentFeatures)
        End Function

        ''' <summary>
        ''' Prepares the status bar for the alignment read with an indeterminate bar and visible
        ''' progress text. UpdateAlignmentProgressBar then takes over with real numbers, and
        ''' HideAlignmentProgressBar restores the idle state.
        ''' </summary>
        Private Shared Sub ShowAlignmentProgressBar(statusBar As StatusBarViewModel.ClsStatusBarPresenter)
            With statusBar.ProgressBar
                ' The bar stays indeterminate until the first progress report sets a maximum.
                .IsIndeterminate = True
                .Visibility = Visibility.Visible
            End With
            statusBar.Progress.Visibility = Visibility.Visible
        End Sub

        ''' <summary>
        ''' Applies one progress report from the reading worker. It is called through the Progress
        ''' callback, so it runs on the thread that created the Progress object.
        ''' </summary>
        Private Shared Sub UpdateAlignmentProgressBar(statusBar As StatusBarViewModel.ClsStatusBarPresenter,
                                                      info As Common.BasisKlassen.ClsStatusBarInfo)
            With statusBar.ProgressBar
                .IsIndeterminate = info.IsIndeterminate
                .Maximum = info.PGBMaximum
                .Value = info.Value
            End With
            ' Example: Value 4 and PGBMaximum 10 show "4 / 10".
            statusBar.Progress.Text = $"{info.Value} / {info.PGBMaximum}"
            statusBar.Hauptaktivität.Text = info.Message
        End Sub

        ''' <summary>
        ''' Restores the idle status bar. It is called from the Finally of
        ''' ExecuteViewAlignmentPaneAsync, so it runs after success, after failure, and when no
        ''' alignment features were present.
        ''' </summary>
        Private Sub HideAlignmentProgressBar(statusBar As StatusBarViewModel.ClsStatusBarPresenter)
            statusBar.Hauptaktivität.Text = Localize.Activity.Ready
            statusBar.Progress.Text = String.Empty
            ' Hidden keeps the bar's layout space; Collapsed removes the progress text entirely.
            statusBar.ProgressBar.Visibility = Visibility.Hidden
            statusBar.Progress.Visibility = Visibility.Collapsed
        End Sub

        ''' <summary>
        ''' Steps in order: show the waiting state, read the alignment on a worker, add level
        ''' features on the UI thread, then add and show the pane. The Finally always restores the
        ''' UI.
        ''' </summary>
        Private Async Function ExecuteViewAlignmentPaneAsync() As Task
            Dim alignmentFeatures As ViewModel_AlignmentFeatures = Nothing
            Dim sMessageHeader As String = String.Format(CultureInfo.CurrentCulture, "{0} - {1}",
                                                         ConstClassName, "Command_ViewAlignmentPane")
            ' The status bar is read before the outer Try, so the Finally can rely on it. If this
            ' read throws, the method fails before any UI state was changed.
            Dim statusBar As StatusBarViewModel.ClsStatusBarPresenter = Me.VM_CSVFeatures.VM_MainWindow.VM_StatusBar
            Try
                Try
                    ' The wait cursor and the hidden PCD view are undone in the Finally, however
                    ' the method ends.
                    Me.VM_CSVFeatures.VM_MainWindow.Cursor = Cursors.Wait
                    Me.VM_CSVFeatures.VM_PCD.IsPCDVisible = False
                    ShowAlignmentProgressBar(statusBar)
                    statusBar.Hauptaktivität.Text = "Reading alignment from measurement routine..."
                    ' The alignment view model belongs to the feature list and is reused, so
                    ' repeated executions fill the same instance.
                    alignmentFeatures = Me.VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder.VM_AlignmentFeatures
                    ' The routine is read only when alignment features are present or partially
                    ' present. Otherwise nothing is added, but the Finally block still restores
                    ' the UI.
                    If alignmentFeatures.HasItems OrElse alignmentFeatures.IsPresentPartially Then
                        ' Each execution uses a fresh result object to collect what the worker
                        ' reads. ProcessLevelFeatureListAsync afterwards uses its Items count and
                        ' LevelFeatureList.
                        Dim AlignmentFeaturesFromMR As New ClsAlignmentFeaturesFromMeasurementRoutine()
                        ' Both Progress objects are created here on the UI thread, so their
                        ' callbacks run on it even though reports come from the Task.Run worker
                        ' below.
                        Dim progressMessage As New Progress(Of String)(Sub(msg) statusBar.Hauptaktivität.Text = msg)
                        Dim progressInfo As New Progress(Of Common.BasisKlassen.ClsStatusBarInfo)(
                            Sub(info) UpdateAlignmentProgressBar(statusBar, info))
                        ' Yielding at Background priority lets the wait cursor and status text
                        ' render before the long read starts.
                        Await System.Windows.Threading.Dispatcher.Yield(System.Windows.Threading.DispatcherPriority.Background)
                        ' The read runs on a thread-pool thread so the UI stays responsive. The
                        ' worker uses alignmentFeatures and the result object until the Await
                        ' returns.
                        Await Task.Run(Sub() alignmentFeatures.ReadAlignmentFromMeasurementRoutine(AlignmentFeaturesFromMR,
                                                                                                   progressMessage,
                                                                                                   progressInfo))
                        ' After the Await the code continues on the UI thread. There the level
                        ' features are looked up and added one by one, with UI updates in between.
                        Await Me.ProcessLevelFeatureListAsync(AlignmentFeaturesFromMR, statusBar)
                        ' The IndexOf guard keeps the pane from being added twice when it is
                        ' already a document.
                        If Me.Files.IndexOf(alignmentFeatures) = -1 Then
                            Me._files.Add(alignmentFeatures)
                        End If
                        alignmentFeatures.IsVisible = True
                        alignmentFeatures.IsSelected = True
                    End If
                Catch ex As Exception
                    MessageBox.Show(ex.Message, sMessageHeader, MessageBoxButton.OK, MessageBoxImage.Warning)
                End Try
            Finally
                Me.HideAlignmentProgressBar(statusBar)
                Me.VM_CSVFeatures.VM_MainWindow.Cursor = Cursors.Arrow
                Me.VM_CSVFeatures.VM_PCD.IsPCDVisible = True
                ' The pane is selected again after the cursor and PCD view were restored.
                ' alignmentFeatures is Nothing here only if the code failed before the lookup.
                If alignmentFeatures IsNot Nothing Then
                    alignmentFeatures.IsSelected = True
                End If
            End Try
        End Function

        ''' <summary>
        ''' Marks each feature named in LevelFeatureList as an alignment feature and adds it to
        ''' VM_AlignmentFeatures, reporting progress on the status bar. It runs on the UI thread
        ''' after the worker's read.
        ''' </summary>
        Private Async Function ProcessLevelFeatureListAsync(AlignmentFeaturesFromMR As ClsAlignmentFeaturesFromMeasurementRoutine,
                                                            statusBar As StatusBarViewModel.ClsStatusBarPresenter) As Task
            Dim levelFeatureList As List(Of String) = AlignmentFeaturesFromMR.LevelFeatureList
            ' A missing or empty list ends the method at once and leaves the status bar as the
            ' read left it.
            If levelFeatureList Is Nothing OrElse levelFeatureList.Count = 0 Then
                Return
            End If
            ' Numbering continues after the items already read from the routine. Example: 5 items
            ' and 3 level features give 6 / 8, 7 / 8 and 8 / 8. An id that is not found is skipped
            ' but still counted.
            Dim nStart As Integer = AlignmentFeaturesFromMR.Items.Count
            Dim nTotal As Integer = nStart + levelFeatureList.Count
            Dim nCurrent As Integer = nStart
            For Each featureId As String In levelFeatureList
                nCurrent += 1
                statusBar.ProgressBar.Value = nCurrent
                statusBar.Progress.Text = String.Format("{0} / {1}", nCurrent, nTotal)
                statusBar.Hauptaktivität.Text = String.Format("Alignment: {0}", featureId)
                Dim featureAndOperation As ViewModel_FeatureAndOperation =
                    Me.VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder.Find_VM_FeatureAndOPR_ById(featureId)
                If featureAndOperation IsNot Nothing Then
                    ' Each found feature gets IsAln_X set and is then added to the alignment
                    ' features. There is no duplicate check, so an id listed twice is added twice.
                    featureAndOperation.IsAln_X = True
                    Me.VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder.VM_AlignmentFeatures.Add(featureAndOperation)
                End If
                ' Yielding after each feature lets the progress text and bar repaint between
                ' lookups.
                Await System.Windows.Threading.Dispatcher.Yield(System.Windows.Threading.DispatcherPriority.Background)
            Next
        End Function


        ''' <summary>
        ''' Creates the 3-second UI polling timer and its view wrapper. It is called from the Loaded
        ''' command, and each call replaces both fields with new instances.
        ''' </summary>
        Private Sub Start_DispatcherTimer_UpdateUserInterface()
            ' TimeSpan(days, hours, minutes, seconds, ms): a 3-second period.
            Me.DispatcherTimer_PCD = PresenterServices.CreateTimer(
                New TimeSpan(0, 0, 0, 3, 0), AddressOf UpdateUserInterface)
            ' DispatcherTimerPCDView wraps the timer handle and carries the request flags
            ' IsUpdateOnUIRequested and IsAutoLoadMRRequested that UpdateUserInterface reads. It
            ' is created with IsEnabled True.
            Me.DispatcherTimerPCDView = New DispatcherTimerView(Me, Me.DispatcherTimer_PCD) With {.IsEnabled = True}

        End Sub

        ''' <summary>
        ''' Tick handler of the 3-second timer. With a PCD it handles first-connect setup and a
        ''' one-time ESF view update, and re-attaches the event source; without one it drops the
        ''' event source. It then refreshes the comment command reference, serves pending UI and
        ''' auto-load requests, and asks WPF to re-query commands.
        ''' </summary>
        Private Sub UpdateUserInterface()
            Dim sMessageHeader As String = String.Format("{0} - {1}", ConstClassName, "UpdateUserInterface")
            Try

                ' The PCD branch and the Else branch keep EventsPCD in step with the connection:
                ' it is set while a PCD object exists and Nothing otherwise.
                If Me.VM_PCD.PCD IsNot Nothing Then
                    ' The first-connect timer is created again on each tick while IsFirstConnect
                    ' holds.
                    If Me.VM_PCD.IsFirstConnect Then
                        Me.StartDispatcherTimer_UpdateViewOnFirstPCDConnect()
                    End If
                    ' The ESF view is updated for the PCD version only once, after availability
                    ' first changes.
                    If Me.VM_PCD.IsPCDAvailabilityHasChangedTheFirstTime Then
                        If Me.VM_CSVFeatures IsNot Nothing Then
                            If Me.VM_CSVFeatures.VM_AvailableESFsTactileAndOptical IsNot Nothing Then
                                Me.VM_CSVFeatures.VM_AvailableESFsTactileAndOptical.UpdateAvailableESFViewDependentFromPCDVersion()
                            End If
                        End If
                        ' Clearing the flag after the update makes the ESF update a one-time
                        ' action until the flag is set again.
                        Me.VM_PCD.
                           IsPCDAvailabilityHasChangedTheFirstTime = False
                    End If
                    Try
                        ' EventsPCD is assigned on every tick while connected. This is what
                        ' re-attaches it after the add-object handler sets it to Nothing. Any
                        ' failure of the assignment is swallowed and the next tick tries again.
                        Me.EventsPCD = DirectCast(Me.VM_PCD.PCD, IApplication).ApplicationEvents

                    Catch
                    End Try

                Else
                    Try
                        ' Setting EventsPCD to Nothing also detaches the Handles subscriptions
                        ' from the previous event source.
                        Me.EventsPCD = Nothing

                    Catch

                    End Try

                End If
                ' On each tick the active routine's Commands collection is searched for the
                ' command named by Const_IPEUIDTable_Comment, so the reference follows whichever
                ' routine is active.
                If Me.VM_PCD.ActivePartProgramm IsNot Nothing Then
                    Dim Commands As PCDLRN.Commands =
                        Me.VM_PCD.ActivePartProgramm.Commands
                    If Commands IsNot Nothing Then
                        If Me.VM_CSVFeatures.AccessTheInspectionFilesComment IsNot Nothing Then
                            ' This is reset first, so it stays Nothing unless the command checked
                            ' below is a comment.
                            Me.VM_CSVFeatures.AccessTheInspectionFilesComment.CmdIPEUIDMappenComment = Nothing
                            ' Commands.Item is given the name constant. If it finds nothing,
                            ' CmdIPEUIDMappenComment stays Nothing from the reset above.
                            Dim _MyCommand As PCDLRN.Command = Commands.Item(
                            Common.SerializableCommentClasses.IPP_DMS.ClsInspectionFiles.
                            Const_IPEUIDTable_Comment)
                            If _MyCommand IsNot Nothing Then
                                ' Next is called before the IsComment check, so the check applies
                                ' to the command object as it stands after that call.
                                _MyCommand.Next()
                                If _MyCommand.IsComment Then
                                    Me.VM_CSVFeatures.AccessTheInspectionFilesComment.
                                        CmdIPEUIDMappenComment = _MyCommand
                                End If
                            End If
                        End If


                    End If
                End If
                If Me.DispatcherTimerPCDView.IsUpdateOnUIRequested Then
                    ' The flag is only cleared here; no other work in this handler depends on it.
                    If Me.VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder IsNot Nothing Then
                        ' The request stays pending until the feature list exists.
                        Me.DispatcherTimerPCDView.IsUpdateOnUIRequested = False
                    End If
                End If
                If Me.DispatcherTimerPCDView.IsAutoLoadMRRequested Then
                    ' The routine is shown only if the command can execute on that tick. The
                    ' request is cleared either way, so the auto-load is tried once.
                    If Me.VM_CSVFeatures.VM_Commands.Command_ShowMessprogramm.CanExecute(Nothing) Then
                        Me.VM_CSVFeatures.VM_Commands.Command_ShowMessprogramm.Execute(Nothing)
                    End If
                    Me.DispatcherTimerPCDView.IsAutoLoadMRRequested = False
                End If

                ' This runs on every tick, so command availability is requested to re-evaluate at
                ' least every 3 seconds.
                System.Windows.Input.CommandManager.InvalidateRequerySuggested()

            Catch ex As Exception
                ' When the exception message contains this code, switch-based connecting is turned
                ' off.
                If ex.Message.Contains("0x800706BA") Then
                    Me.VM_PCD.IsPCDConnectFromSwitch = False
                End If
                CustomMessageBox.Show(ex.Message + Environment.NewLine + Environment.NewLine +
                                      "IsPCDConnectFromSwitch = False",
                    sMessageHeader, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub


        ''' <summary>
        ''' Only creates the 1-second timer for opened routines. EventsPCD_OnOpenPartProgram enables
        ''' it, and UpdateViewOnOpenPartProgram switches it off on its first tick.
        ''' </summary>
        Private Sub DispatcherTimerSub_ViewUpdateOnOpenPartProgram()
            DispatcherTimer_UpdateViewOnOpenPartProgram = PresenterServices.CreateTimer(
                New TimeSpan(0, 0, 0, 1, 0), AddressOf UpdateViewOnOpenPartProgram)

        End Sub

        ''' <summary>
        ''' Runs about a second after a routine was opened. With features loaded it asks whether to
        ''' verify; then it replaces the comment accessor and re-queries commands.
        ''' </summary>
        Private Sub UpdateViewOnOpenPartProgram()
            Dim sMessageHeader As String = String.Format("{0} - {1}", ConstClassName, "UpdateViewOnOpenPartProgram")
            Try
                ' The timer is disabled first so the handler runs once per opened routine.
                Me.DispatcherTimer_UpdateViewOnOpenPartProgram.IsEnabled = False
                ' Verification is offered only when features are loaded. Section planes are
                ' verified too if their view exists.
                If VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder.Count > 0 Then
                    Dim mainWindow = s_shellWindowService.GetMainWindow()
                    Dim msg = Me.VM_CSVFeatures.Localize.MessageBoxLocalize.MessprogrammWurdeGeöffnet
                    ' The main window from the shell service owns the confirmation. A True answer
                    ' runs Command_VerifyAll first, then the section planes verification.
                    Dim result = s_dialogService.Confirm(msg.Message, msg.Caption, mainWindow)
                    If result Then
                        Me.VM_CSVFeatures.VM_Commands.Command_VerifyAll.Execute(Nothing)
                        ' The null-conditional call skips section plane verification when
                        ' SectionCutPlanesView was never created.
                        Me.VM_CSVFeatures.SectionCutPlanesView?.Command_VerifySectionCutPlanes.Execute(Nothing)
                    End If
                End If
                ' A new comment accessor is created for the opened routine, whatever the user
                ' answers.
                Me.VM_CSVFeatures.AccessTheInspectionFilesComment =
                    New ClsAccessTheInspectionFilesCommentCommand(Me.VM_CSVFeatures)
                System.Windows.Input.CommandManager.InvalidateRequerySuggested()


            Catch ex As Exception
                CustomMessageBox.Show(ex.Message,
                    sMessageHeader, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

        ''' <summary>
        ''' Creates the 1-second timer for closed routines. EventsPCD_OnClosePartProgram enables it,
        ''' and UpdateViewOnClosePartProgram switches it off again.
        ''' </summary>
        Private Sub DispatcherTimerSub_ViewUpdateOnClosePartProgram()
            DispatcherTimer_UpdateViewOnClosePartProgram = PresenterServices.CreateTimer(
                New TimeSpan(0, 0, 0, 1, 0), AddressOf UpdateViewOnClosePartProgram)

        End Sub

        ''' <summary>
        ''' Cleans up the workspace after a routine was closed. It removes the ESF-related and
        ''' active-routine documents, clears each feature's links to the routine, resets the section
        ''' plane flags and sets the command counter to -1.
        ''' </summary>
        Private Sub UpdateViewOnClosePartProgram()
            Dim sMessageHeader As String = String.Format("{0} - {1}", ConstClassName, "UpdateViewOnClosePartProgram")
            Try
                DispatcherTimer_UpdateViewOnClosePartProgram.IsEnabled = False

                If VM_CSVFeatures IsNot Nothing AndAlso VM_CSVFeatures.VM_ESFs IsNot Nothing Then

                    ' Prüfe zuerst ob eine EsfMatchCadView existiert
                    Dim esfMatchCadView As ViewModel_ESFMatchCAD = VM_CSVFeatures.VM_ESFs.ESFMatchCADView
                    ' The ESF match view is removed before the ESF view itself.
                    If esfMatchCadView IsNot Nothing AndAlso Files.IndexOf(esfMatchCadView) <> -1 Then
                        _files.Remove(esfMatchCadView)
                    End If

                    ' Prüfe ob ViewModel_ESFs existiert
                    If Files.IndexOf(VM_CSVFeatures.VM_ESFs) <> -1 Then
                        _files.Remove(VM_CSVFeatures.VM_ESFs)
                    End If
                End If

                ' aktive commands in files aufräumen
                Dim commandsToRemove = (From command In _files
                                        Where TypeOf (command) Is ClsAktivesMessprogrammPresenter).ToList()

                ' The matches were copied into a list first, so removing them does not change the
                ' collection being enumerated.
                For Each command In commandsToRemove
                    _files.Remove(command)
                Next

                If VM_CSVFeatures IsNot Nothing AndAlso VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder IsNot Nothing Then

                    ' Each feature loses its link to the closed routine, so nothing counts as
                    ' already present or already mapped.
                    For Each item In VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder

                        item.ResetChangeStatus()
                        item.IsAlreadyPresentInPP = False
                        item.IsAlreadyUsedForMapping = False
                        item.IsVectorPointAlreadyPresentInPP = False
                    Next
                    ' All list collection views are updated once after the loop rather than once
                    ' per feature.
                    VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder.UpdateAll_ListCollectionViews()
                End If
                If VM_CSVFeatures IsNot Nothing Then
                    If Me.VM_CSVFeatures.SectionCutPlanesView IsNot Nothing Then
                        For Each Iitem As ViewModel_CSVFeature In Me.VM_CSVFeatures.SectionCutPlanesView.CollectionView_SectionCutPlanes
                            ' Section cut plane entries lose the same presence flag as the
                            ' features above.
                            Iitem.IsAlreadyPresentInPP = False
                        Next
                    End If
                End If
                If Me.VM_PCD.
                    ActiveMessprogrammPresenter IsNot Nothing Then
                    ' -1 marks that no command count is known for a routine.
                    Me.VM_PCD.
                    ActiveMessprogrammPresenter.CommandsCounter = -1
                End If

                ' Commands are re-queried because the removed documents and cleared flags change
                ' what they allow.
                System.Windows.Input.CommandManager.InvalidateRequerySuggested()

            Catch ex As Exception
                CustomMessageBox.Show(ex.Message,
                    sMessageHeader, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

        ''' <summary>
        ''' Creates the 1-second timer that refreshes the feature list after PCD add events.
        ''' </summary>
        Private Sub DispatcherTimerSub_UpdateFeatureListInitialize()
            DispatcherTimer_UpdateFeatureList = PresenterServices.CreateTimer(
                New TimeSpan(0, 0, 0, 1, 0), AddressOf UpdateFeatureList)
            ' This timer starts disabled; only the add-object handlers enable it.
            DispatcherTimer_UpdateFeatureList.IsEnabled = False
        End Sub
        ''' <summary>
        ''' Tick handler that refreshes the main feature view, then rebuilds the collection views on
        ''' the UI thread and schedules their refresh.
        ''' </summary>
        Private Sub UpdateFeatureList()
            Dim sMessageHeader As String = String.Format("{0} - {1}", ConstClassName, "UpdateFeatureList")
            Try
                ' The timer is disabled first, so each enable yields exactly one refresh.
                DispatcherTimer_UpdateFeatureList.IsEnabled = False
                ' The main view is refreshed before the rebuild below, on the thread that runs the
                ' tick.
                Dim fo = Me.VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder
                fo.CollectionView_FeatureAndOperation.Refresh()
                ' Collection views are rebuilt on the UI thread through the dispatcher service.
                s_uiDispatcherService.Invoke(Sub()
                                                 Try
                                                     ' InitializeCollectionViews runs before
                                                     ' ScheduleViewsRefresh, so the scheduled refresh
                                                     ' applies to the rebuilt views. Errors inside the
                                                     ' delegate are shown there; the outer Catch only
                                                     ' sees errors from the steps around it.
                                                     fo.InitializeCollectionViews()
                                                     fo.ScheduleViewsRefresh()
                                                 Catch ex As Exception
                                                     CustomMessageBox.Show(ex.Message,
                                                         sMessageHeader, MessageBoxButton.OK, MessageBoxImage.Warning)
                                                 End Try
                                             End Sub)
                System.Windows.Input.CommandManager.InvalidateRequerySuggested()

            Catch ex As Exception
                CustomMessageBox.Show(ex.Message,
                    sMessageHeader, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub


        ''' <summary>
        ''' Creates and enables the 1-second first-connect timer. It is called at initialisation and
        ''' from UpdateUserInterface while IsFirstConnect holds, and each call replaces the field
        ''' with a new timer handle.
        ''' </summary>
        Private Sub StartDispatcherTimer_UpdateViewOnFirstPCDConnect()
            DispatcherTimer_UpdateViewOnFirstPCDConnect = PresenterServices.CreateTimer(
                    New TimeSpan(0, 0, 0, 1, 0), AddressOf UpdateViewOnFirstPCDConnect)
            DispatcherTimer_UpdateViewOnFirstPCDConnect.IsEnabled = True

        End Sub

        ''' <summary>
        ''' Runs once a PCD object exists. It creates the comment accessor for the routine, adapts
        ''' the ESF pane to the PCD version and then disables its timer.
        ''' </summary>
        Private Sub UpdateViewOnFirstPCDConnect()
            Dim sMessageHeader As String = String.Format(
                CultureInfo.CurrentCulture, "{0} - {1}", ConstClassName, "UpdateViewOnFirstPCDConnect")
            Try
                ' The timer is not disabled on this early return. It keeps ticking every second
                ' until a PCD connection exists, and only then does the setup below run and switch
                ' the timer off.
                If VM_PCD Is Nothing OrElse VM_PCD.PCD Is Nothing Then Return

                Me.VM_CSVFeatures.AccessTheInspectionFilesComment =
                    New ClsAccessTheInspectionFilesCommentCommand(Me.VM_CSVFeatures)
                Me.VM_CSVFeatures.VM_AvailableESFsTactileAndOptical.UpdateAvailableESFViewDependentFromPCDVersion()
                ' Disabling comes last. If a step above throws, the timer stays enabled, and the
                ' setup is tried again on the next tick after the message is shown.
                Me.DispatcherTimer_UpdateViewOnFirstPCDConnect.IsEnabled = False

            Catch ex As Exception
                CustomMessageBox.Show(ex.Message,
                    sMessageHeader, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub
        ''' <summary>
        ''' Creates and enables a 20-second timer. When it elapses, its tick sends the close message
        ''' for the operation-cancel dialog.
        ''' </summary>
        Private Sub Start_DispatcherTimer_DialogOperationWillCancel()
            DispatcherTimer_DialogOperationWillCancel =
                PresenterServices.CreateTimer(New TimeSpan(0, 0, 0, 20, 0), AddressOf DispatcherTimer_DialogOperationWillCancel_Tick)
            DispatcherTimer_DialogOperationWillCancel.IsEnabled = True
        End Sub
        Private Sub DispatcherTimer_DialogOperationWillCancel_Tick()
            Dim sMessageHeader As String = String.Format("{0} - {1}", ConstClassName,
                                               "DispatcherTimer_DialogOperationWillCancel_Tick")
            Try
                Trace.WriteLine(String.Format("{0} - {1}", ConstClassName,
                                               "DispatcherTimer_DialogOperationWillCancel_Tick"))
                ' The timer is disabled first, so the message is sent once per start.
                DispatcherTimer_DialogOperationWillCancel.IsEnabled = False
                Dim message As New CloseDialogOperationWillCancelMessage("")
                WeakReferenceMessenger.Default.Send(message)

            Catch ex As Exception
                CustomMessageBox.Show(ex.Message,
                    sMessageHeader, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

        ''' <summary>
        ''' Creates the 1-second timer used after sending keys from code. It starts disabled, and
        ''' UpdateShiftAltP disables it again once collection settles.
        ''' </summary>
        Private Sub DispatcherTimer_ShiftAltPInitialize()
            DispatcherTimer_AltShiftP = PresenterServices.CreateTimer(New TimeSpan(0, 0, 0, 1, 0),
                                  AddressOf UpdateShiftAltP)
            Me.DispatcherTimer_AltShiftP.IsEnabled = False
        End Sub
        ''' <summary>
        ''' Polls WCommandPathLineFromCursorList until it stops growing. It then builds wrapped
        ''' command presenters from the list for the active routine presenter and ends the
        ''' collection.
        ''' </summary>
        Private Sub UpdateShiftAltP()
            Dim sMessageHeader As String = String.Format("{0} - {1}", ConstClassName, "UpdateShiftAltP")
            Try
                ' The IsEnabled check skips the work if the timer was disabled between being
                ' queued and running.
                If DispatcherTimer_AltShiftP.IsEnabled Then
                    Trace.WriteLine(String.Format("{0}     DispatcherTimer_AltShiftP.IsEnabled = {1}",
                                            sMessageHeader, DispatcherTimer_AltShiftP.IsEnabled))

                    ' The list is collected by OnObjectAboutToExecute while execution runs. The
                    ' presenter is built only after one tick sees no growth. Example: counts 3, 7,
                    ' 7 on successive ticks means the third tick builds presenters for 7 commands
                    ' and stops the timer.
                    Dim CurrentListCount As Integer = Me.WCommandPathLineFromCursorList.Count
                    ' Growth since the last tick only updates the stored count, and the handler
                    ' waits for the next tick.
                    If CurrentListCount > Me.CountPreviousWCommandPathLineFromCursorList Then
                        Trace.WriteLine(String.Format("{0}     CurrentListCount={1} PreviousListCount={2}",
                                           sMessageHeader, CurrentListCount, Me.CountPreviousWCommandPathLineFromCursorList))
                        Me.CountPreviousWCommandPathLineFromCursorList = Me.WCommandPathLineFromCursorList.Count
                    Else
                        ' The count is reset so that the next collection starts from zero.
                        Me.CountPreviousWCommandPathLineFromCursorList = 0
                        DispatcherTimer_AltShiftP.IsEnabled = False
                        Dim MPPresenter As ClsAktivesMessprogrammPresenter = Me.VM_CSVFeatures.MessprogrammPresenter
                        ' One presenter is built per collected wrapper, in list order, and each
                        ' gets MessprogrammPresenter as its parent.
                        Dim colWrappedCommandPresenter As New System.Collections.ObjectModel.ObservableCollection(Of ClsWrappedCommandPresenter)
                        For Each CmdWrap As ClsCommandWrapper In Me.WCommandPathLineFromCursorList
                            Dim WrappedCommandPresenter As _
                                New ClsWrappedCommandPresenter(CmdWrap, Me.VM_CSVFeatures.MessprogrammPresenter)
                            colWrappedCommandPresenter.Add(WrappedCommandPresenter)
                        Next

                        ' The new view replaces any previous ObjectAboutToExecuteCommandPresenter
                        ' on the routine presenter and is tagged with the OnAboutToExecute command
                        ' type.
                        MPPresenter.ObjectAboutToExecuteCommandPresenter =
                            New ClsListCollectionViewPresenter(MPPresenter, colWrappedCommandPresenter,
                                                               ENUM_COMMAND_TYPES.OnAboutToExecute)
                        ' Clearing the flag stops OnObjectAboutToExecute from adding further
                        ' commands.
                        Me.IsSendKeyFromCode = False
                        Trace.WriteLine(String.Format("{0}     DispatcherTimer_AltShiftP.IsEnabled = {1}",
                                        sMessageHeader, DispatcherTimer_AltShiftP.IsEnabled))
                    End If
                End If
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message,
                    sMessageHeader, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

        ''' <summary>
        ''' Replaces the docking service used by SyncAnchorablesWithDockingManager. The field is
        ''' Shared, so every instance uses the new service at once.
        ''' </summary>
        Public Shared Sub SetDockingManagerService(dockingManagerService As IDockingManagerService)
            ' Services are Shared and default to the WPF implementations. Setting one replaces it
            ' for every instance, and Nothing is rejected.
            ArgumentNullException.ThrowIfNull(dockingManagerService, NameOf(dockingManagerService))
            s_dockingManagerService = dockingManagerService
        End Sub

        ''' <summary>
        ''' Replaces the shell window service used to look up the main window and to close docking
        ''' overlay windows.
        ''' </summary>
        Public Shared Sub SetShellWindowService(shellWindowService As IShellWindowService)
            ArgumentNullException.ThrowIfNull(shellWindowService, NameOf(shellWindowService))
            s_shellWindowService = shellWindowService
        End Sub

        ''' <summary>
        ''' Replaces the dispatcher service used by UpdateFeatureList and by the cursor change in
        ''' IsBusy.
        ''' </summary>
        Public Shared Sub SetUIDispatcherService(uiDispatcherService As IUIDispatcherService)
            ArgumentNullException.ThrowIfNull(uiDispatcherService, NameOf(uiDispatcherService))
            s_uiDispatcherService = uiDispatcherService
        End Sub

        ''' <summary>
        ''' Replaces the resource service that InitializeWorkspaceView uses to merge its resource
        ''' dictionary. It must be set before a workspace is constructed to affect that step.
        ''' </summary>
        Public Shared Sub SetApplicationResourceService(applicationResourceService As IApplicationResourceService)
            ArgumentNullException.ThrowIfNull(applicationResourceService, NameOf(applicationResourceService))
            s_applicationResourceService = applicationResourceService
        End Sub

        ''' <summary>
        ''' Replaces the confirmation service used after a routine was opened.
        ''' </summary>
        Public Shared Sub SetDialogService(dialogService As IUserDialogService)
            ArgumentNullException.ThrowIfNull(dialogService, NameOf(dialogService))
            s_dialogService = dialogService
        End Sub

#Region "Methods"

        ''' <summary>
        ''' Close a specific document</summary>
        ''' <param name="fileToClose">
        ''' Document content to close</param>
        Friend Sub Close(fileToClose As ViewModel_AvalonFile)
            ' A document without unsaved changes is removed at once, without a prompt.
            If fileToClose.IsDirty Then
                Dim res = CustomMessageBox.Show(String.Format("Save changes for file '{0}'?", fileToClose.FileName),
                                    "AvalonDock MoveLinesPresenter App", MessageBoxButton.YesNoCancel)
                ' Cancel keeps the document open; Yes saves before closing, and a save that
                ' leaves it unsaved keeps it open too; No closes without saving.
                Select Case res
                    Case MessageBoxResult.Cancel
                        Return
                    Case MessageBoxResult.Yes
                        Save(fileToClose)
                        ' Save leaves IsDirty set when its dialog is cancelled for a document
                        ' without a path. Closing then stops here.
                        If fileToClose.IsDirty Then Return
                End Select
            End If

            Me._files.Remove(fileToClose)

        End Sub

        ''' <summary>
        ''' Save a specific document</summary>
        ''' <param name="fileToSave">
        ''' Document to save</param>
        ''' <remarks>Supports creation of new files (no FilePath)</remarks>
        Friend Sub Save(fileToSave As ViewModel_AvalonFile, Optional saveAsFlag As Boolean = False)
            ' A document without a path, or an explicit Save As, goes through the save dialog
            ' first. A cancelled dialog returns only for a document without a path; a document
            ' with a path then has the write below go to its existing path.
            If fileToSave.FilePath Is Nothing OrElse saveAsFlag Then
                Dim dlg As New Microsoft.Win32.SaveFileDialog()
                If dlg.ShowDialog().GetValueOrDefault() Then
                    ' Setting FilePath reads an existing file into TextContent; the text being
                    ' saved is put back so that it, not the old file, is written.
                    Dim textToSave As String = fileToSave.TextContent
                    fileToSave.FilePath = dlg.FileName
                    fileToSave.TextContent = textToSave
                ElseIf fileToSave.FilePath Is Nothing Then
                    Return
                End If
            End If
            ' The whole text is written, replacing any existing file content, and only then is the
            ' dirty flag cleared. A failing write throws and leaves the flag set.
            System.IO.File.WriteAllText(fileToSave.FilePath, fileToSave.TextContent)
            fileToSave.IsDirty = False

        End Sub
        ''' <summary>
        ''' Returns the position in _files of the first ViewModel_Messprogramm whose Title equals
        ''' sSearchTitle. The index counts every document, not only routine panes. Example: with
        ''' documents [feature list, routine A, routine B], searching B's title gives 2.
        ''' </summary>
        Public Function FindPaneIndexByTitle(ByVal sSearchTitle As String) As Integer
            Dim nIndexPane As Integer = -1


            Try
                For Each _file As Object In Me._files
                    Dim msPresenter As ViewModel_Messprogramm = TryCast(
                        _file, ViewModel_Messprogramm)
                    If msPresenter IsNot Nothing Then
                        ' String.Equals compares ordinally and case-sensitively; Option Compare
                        ' Text does not affect it. Titles that differ only in case do not match.
                        If String.Equals(sSearchTitle, msPresenter.Title) Then
                            nIndexPane = Me._files.IndexOf(_file)
                            Exit For
                        End If
                    End If
                Next
            Catch _ex As Exception
                Dim sMessageHeader As String = String.Format("{0} - {1}", ConstClassName,
                                   "FindPaneIndexByTitle")
                CustomMessageBox.Show(_ex.Message, sMessageHeader, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            ' The result is -1 when no measurement-routine pane has the title.
            Return nIndexPane

        End Function

        ''' <summary>
        ''' Set by the constructor; Command_ClosingEvent closes it in its Finally.
        ''' </summary>
        Friend friendTraceListener As System.Diagnostics.TextWriterTraceListener

        ''' <summary>
        ''' Builds the workspace in a fixed order: resources, localisation, command-line flags, PCD
        ''' connection, CSV features, anchorables, visibility, language commands, culture, timers
        ''' and the layout view model. The company change handler is attached last.
        ''' </summary>
        Private Sub InitializeWorkspaceView()
            Dim sMessageHeader As String = String.Format("{0} - {1}", ConstClassName,
                                                         "InitializeWorkspaceView")
            Try
                ' --- Ressourcenwörterbuch zu den MergedDictionaries hinzufügen ---
                Dim resourceDictionary As New Uri("/Common.PCDCommandsMVVM;component/ResourceDictionaries/ResourceDictionary_Form.xaml", UriKind.Relative)
                ' The relative URI names a resource dictionary in another assembly, and the
                ' resource service merges it into the application resources.
                s_applicationResourceService.AddMergedDictionary(resourceDictionary)
                ' A Localize object passed in by the constructor is kept; one is created here only
                ' when none is set.
                If Me.Localize Is Nothing Then
                    Me.Localize = New Common.Localization.CSVConverterView.ViewModel.LocalizeCSV
                End If
                ' This must come before VM_PCD is constructed, because IsCoreView set here is
                ' passed to its constructor.
                Me.ParseCommandLineArguments()
                ' The first constructor argument is the negation of IsCoreView; the second is
                ' False.
                Me._VM_PCD = New Common.PCDConnect.ViewModel.ViewModel_PCDConnect(
                    Not Me.IsCoreView, False)
                ' Both collections are cleared before they are filled, so running this method
                ' again does not duplicate panes.
                Me._Anchorables.Clear()
                Me._files.Clear()
                ' VM_CSVFeatures must exist before the anchorables below are added. Its getter
                ' throws while it is Nothing.
                Me.VM_CSVFeatures = New ViewModel_CSVFeatures(Me)
                Trace.WriteLine(Me.VM_CSVFeatures.VM_MainWindow.Title)
                ' Insertion order matters. The stored SelectedAnchorable index counts visible
                ' anchorables in this order, so reordering these Adds changes which pane is
                ' restored.
                Me._Anchorables.Add(Me.VM_CSVFeatures.VM_CSVSettingsCoreView)
                Me._Anchorables.Add(Me.VM_CSVFeatures.VM_CSVSettingsTELRILIN)
                Me._Anchorables.Add(Me.VM_CSVFeatures.
                                    VM_AvailableESFsTactileAndOptical)
                Me._Anchorables.Add(Me.VM_CSVFeatures.VM_CSVSettingsLanromex)

                Me._Anchorables.Add(Me.VM_CSVFeatures.
                                    VM_CSVSettingsEvlelix)
                Me._Anchorables.Add(Me.VM_CSVFeatures.VM_CSVSettingsGM)
                Me._Anchorables.Add(Me.VM_CSVFeatures.
                                    VM_CSVSettingsGeneric)
                Me._Anchorables.Add(Me.VM_CSVFeatures.
                                     VM_CSVSettingsBMW)
                Me._Anchorables.Add(Me.VM_CSVFeatures.
                                    DatagridSettingsView)
                Me._Anchorables.Add(Me.VM_CSVFeatures.
                                     DebugSettingsPresenter)
                Me._Anchorables.Add(Me.VM_CSVFeatures.
                                    VM_CSVSettingsTest)

                ' UpdateWorkspaceView needs the anchorables already in the collection, because it
                ' restores the selected pane by index.
                Me.UpdateWorkspaceView()

                ' The command parameter is converted with CType, so a Nothing parameter becomes
                ' False for the dynamic-resource flag.
                Me.SelectGermanLanguageCommand = New RelayCommand(
                    Sub(obj) SwitchLanguage("de-DE", CType(obj, Boolean)))
                Me.SelectEnglishLanguageCommand = New RelayCommand(
                    Sub(obj) SwitchLanguage("en-US", CType(obj, Boolean)))
                Me.SelectCzechLanguageCommand = New RelayCommand(
                    Sub(obj) SwitchLanguage("cs-CZ", CType(obj, Boolean)))

                ' The thread culture is fixed to en-US regardless of the chosen UI language.
                ' Number and date formatting on this thread do not follow the language switch.
                Thread.CurrentThread.CurrentCulture = New CultureInfo("en-US")

                ' The feature list timer is created disabled. The open and close timers are only
                ' created here and are enabled by the PCD events. The first-connect timer is
                ' enabled at once.
                Me.DispatcherTimerSub_UpdateFeatureListInitialize()
                Me.DispatcherTimerSub_ViewUpdateOnOpenPartProgram()
                Me.DispatcherTimerSub_ViewUpdateOnClosePartProgram()
                Me.StartDispatcherTimer_UpdateViewOnFirstPCDConnect()

                Me.DispatcherTimer_ShiftAltPInitialize()
                ' The layout view model receives this workspace, which implements
                ' ILayoutViewModelParent with DirAppData, IsBusy and LayoutContextKey.
                Me.ADLayout = New AvalonDock.Presentation.AvalonDock.ViewModel.AvalonDockLayoutViewModel(Me)
                ' The key is captured after the layout view model exists. OnFirmaChanged updates
                ' it on each company change.
                Me._LastLayoutContextKey = Me.LayoutContextKey

                ' The handler is attached last, so company changes during initialisation do not
                ' trigger it.
                AddHandler Me.VM_CSVFeatures.VM_CSVSettings.PropertyFirmaChanged, AddressOf Me.OnFirmaChanged
            Catch _ex As Exception
                CustomMessageBox.Show(_ex.Message, sMessageHeader, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub
        ''' <summary>
        ''' Applies the company-dependent pane visibility. It hides all anchorables, shows the
        ''' settings pane for the company or for core view, adjusts the debug and company flags,
        ''' restores the stored selection and syncs the docking manager.
        ''' </summary>
        Public Sub UpdateWorkspaceView()
            Dim sMessageHeader As String = String.Format("{0} - {1}", ConstClassName, "UpdateWorkspaceView")
            Try
                ' All anchorables are hidden first so that exactly the company's panes end up
                ' visible. Their order does not matter here.
                For Each tAnchorable As ToolViewModel In Me._Anchorables.Reverse
                    tAnchorable.IsVisible = False
                Next
                If Me.IsCoreView Then
                    Me.VM_CSVFeatures.VM_CSVSettingsCoreView.IsVisible = True
                Else
                    Select Case Me.VM_CSVFeatures.VM_CSVSettings.Firma
                        ' VW, AUDI and PORSCHE share the TELRILIN settings pane and also show the
                        ' ESF pane when it exists.
                        Case ENUM_COMPANIES.VW, ENUM_COMPANIES.AUDI, ENUM_COMPANIES.PORSCHE
                            If Me.VM_CSVFeatures.VM_AvailableESFsTactileAndOptical IsNot Nothing Then
                                Me.VM_CSVFeatures.
                                    VM_AvailableESFsTactileAndOptical.IsVisible = True
                            End If
                            Me.VM_CSVFeatures.VM_CSVSettingsTELRILIN.IsVisible = True
                        Case ENUM_COMPANIES.LANROMEX
                            Me.VM_CSVFeatures.VM_CSVSettingsLanromex.IsVisible = True
                        Case ENUM_COMPANIES.MERCEDES
                            Me.VM_CSVFeatures.VM_CSVSettingsEvlelix.
                                IsVisible = True
                        Case ENUM_COMPANIES.GM
                            Me.VM_CSVFeatures.VM_CSVSettingsGM.IsVisible = True
                        Case ENUM_COMPANIES.Generic
                            Me.VM_CSVFeatures.VM_CSVSettingsGeneric.IsVisible = True
                        Case ENUM_COMPANIES.BMW
                            Me.VM_CSVFeatures.VM_CSVSettingsBMW.IsVisible = True
                        ' An unknown company throws. The Catch shows the message, and the
                        ' selection restore and docking sync below are skipped.
                        Case Else
                            Throw New NotSupportedException(Me.VM_CSVFeatures.VM_CSVSettings.Firma)
                    End Select
                End If

                Me.VM_CSVFeatures.UpdateVisibility(Me.VM_CSVFeatures.DebugSettingsPresenter, New PropertyChangedEventArgs("ShowDebugControls"))
                Select Case Me.VM_CSVFeatures.VM_CSVSettings.Firma
                    Case ENUM_COMPANIES.GM, ENUM_COMPANIES.BMW
                        ' For GM and BMW, IsZeigeRMEASDialog on the TELRILIN settings is forced
                        ' True, although that pane is hidden for these companies.
                        Me.VM_CSVFeatures.VM_CSVSettingsTELRILIN.IsZeigeRMEASDialog = True
                End Select
                ' The IPP-DMS import flag is kept only for BMW. For every other company it is
                ' forced False, which also disables the product-structure pane.
                Select Case Me.VM_CSVFeatures.VM_CSVSettings.Firma
                    Case ENUM_COMPANIES.BMW
                        Me.VM_CSVFeatures.VM_CSVSettings.IsLastImportIPPDms =
                       Me.VM_CSVFeatures.VM_CSVSettings.CSVSettings.IsLastImportIPPDms
                    Case Else
                        Me.VM_CSVFeatures.VM_CSVSettings.IsLastImportIPPDms = False

                End Select
                ' The list is built from the read-only Anchorables view after visibility was set,
                ' using the same visible-only filter as at close.
                Dim vAnchorables As List(Of ToolViewModel) =
                    Me.Anchorables.Where(
                        Function(x As ToolViewModel) x.IsVisible = True).ToList
                ' The stored index is used only when it lies within the visible panes. Example: 3
                ' visible panes and a stored 3 leave the selection unchanged.
                If vAnchorables.Count > Me.VM_CSVFeatures.VM_CSVSettings.SelectedAnchorable _
                    AndAlso
                    Me.VM_CSVFeatures.VM_CSVSettings.SelectedAnchorable > -1 Then
                    vAnchorables(Me.VM_CSVFeatures.VM_CSVSettings.SelectedAnchorable).IsSelected = True
                End If
                ' The docking manager receives the new visibility last, after all view-model flags
                ' are final.
                Me.SyncAnchorablesWithDockingManager()
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, sMessageHeader, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

        ''' <summary>
        ''' Reads command-line flags and remembers a single extra argument across one start through
        ''' the user settings. It returns True for core view; its caller reads the IsCoreView
        ''' property instead.
        ''' </summary>
        Private Function ParseCommandLineArguments() As Boolean
            Dim rBoolCoreView As Boolean = False
            Dim sMessageHeader As String = String.Format("{0} - {1}", ConstClassName,
                                                         "ParseCommandLineArguments")
            Try

                ' args(0) holds the program path, so the trace lists it along with the real
                ' arguments.
                Dim args() As String = System.Environment.GetCommandLineArgs()
                Dim sArgument As String = String.Empty
                For i As Integer = 0 To args.Count - 1
                    Trace.WriteLine(String.Format("Environment.GetCommandLineArgs({0}): {1}", i, args(i)))
                Next
                ' args(0) is the executable path. Exactly one extra argument is stored in the
                ' settings. Otherwise a previously stored value is used once and then cleared.
                If args.Length = 2 Then
                    sArgument = args(1)
                    ' A single extra argument is saved, so the next start without arguments can
                    ' use it once.
                    My.Settings.sCommandLineArgTwo = sArgument
                Else
                    If Not String.IsNullOrEmpty(My.Settings.sCommandLineArgTwo) Then
                        sArgument = My.Settings.sCommandLineArgTwo
                        My.Settings.sCommandLineArgTwo = String.Empty
                    End If
                End If

                ' The settings are saved on every start, persisting either the new argument or the
                ' cleared value.
                My.Settings.Save()
                Dim sArgSimple As String = sArgument.Replace(" ", "").ToUpper

                ' The flags are searched in all arguments including args(0), independent of the
                ' stored argument above. Example: App.exe -coreview matches, because each entry is
                ' upper-cased before it is compared.
                Dim listEnvironmentCommandLineArgs As List(Of String) = args.ToList
                ' String.Equals ignores Option Compare Text, so the argument is upper-cased to
                ' match any casing. A flag given twice makes SingleOrDefault throw, and the Catch
                ' below then shows the message.
                If listEnvironmentCommandLineArgs.Where(
                    Function(x) String.Equals(x.ToUpper, "-COREVIEW")).
                    SingleOrDefault IsNot Nothing Then
                    ' -COREVIEW takes precedence; the test and performance flags are then not
                    ' evaluated at all.
                    Me.IsCoreView = True
                    rBoolCoreView = True
                Else
                    If listEnvironmentCommandLineArgs.Where(
                        Function(x) String.Equals(x.ToUpper, "-TESTVIEW")).
                        SingleOrDefault IsNot Nothing Then
                        ' -TESTVIEW and -PERFORMANCEVIEW are checked independently, so both can be
                        ' set together.
                        Me.IsTestView = True
                    End If


                    If listEnvironmentCommandLineArgs.Where(
                        Function(x) String.Equals(x.ToUpper, "-PERFORMANCEVIEW")).
                        SingleOrDefault IsNot Nothing Then
                        Me.IsPerformanceView = True
                    End If

                End If

            Catch _ex As Exception
                CustomMessageBox.Show(_ex.Message, sMessageHeader, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            Return rBoolCoreView

        End Function

        ''' <summary>
        ''' Switch the language to the specified culture.
        ''' </summary>
        ''' <param name="sCultureInfo">The culture for the language to switch to.</param>
        ''' <param name="IsUseDynamicResources">Whether to use dynamic resources and therefore
        ''' dynamically switch the language without restarting the application or not.</param>
        Private Sub SwitchLanguage(ByVal sCultureInfo As String, Optional ByVal IsUseDynamicResources As Boolean = False)
            ' Sends a language switch message, stores the culture in the settings, and refreshes
            ' the property grid, the enum collections and the localised strings.
            Dim sMessageHeader As String = String.Format("{0} - {1}", ConstClassName,
                                                               "SwitchLanguage")
            Try
                Dim SwitchMessage As New SwitchLanguageMessage(sCultureInfo)
                ' The message goes out before the settings are updated, so recipients act on the
                ' culture name carried in the message.
                WeakReferenceMessenger.Default.Send(SwitchMessage)

                ' A culture name the CultureInfo constructor rejects makes it throw. The Catch
                ' then shows the message, after the switch message was already sent.
                Me.VM_CSVFeatures.VM_CSVSettings.SelectedCulture = New CultureInfo(sCultureInfo)
                IsUseDynamicResources = True

                If IsUseDynamicResources Then
                    Me.VM_CSVFeatures.RefreshPropertyGrid()
                    Me.VM_CSVFeatures.RefreshEnumCollections()
                    Me.VM_CSVFeatures.Localize.RefreshAllStrings()
                End If

                If Not IsUseDynamicResources Then
                    Me.RestartApplication()
                End If

            Catch _ex As Exception
                CustomMessageBox.Show(_ex.Message, sMessageHeader, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

        ''' <summary>
        ''' Restart the application.
        ''' </summary>
        Private Sub RestartApplication()
            ' Tells the user the application will restart and then triggers the close.
            ' Command_ClosingEvent starts the launcher if IsRestartApplication was set here.
            Dim sMessageHeader As String = String.Format("{0} - {1}", ConstClassName,
                                                               "RestartApplication")
            Try
                Dim messageBoxText As String = Me.Localize.MessageBoxLocalize.ApplicationWillRestart.Message
                Dim caption As String = Me.Localize.MessageBoxLocalize.ApplicationWillRestart.Caption

                Dim result As MessageBoxResult = CustomMessageBox.Show(messageBoxText, caption, MessageBoxButton.OK, MessageBoxImage.Information)

                If result = MessageBoxResult.OK Then
                    ' Only the OK result sets the restart flag. Any other result still closes the
                    ' application, but without the launcher.
                    Me.IsRestartApplication = True

                End If
                ' The silent flag is set whatever the dialog returns, so the following close runs
                ' without the confirmation prompt.
                Me.IsShutDownWithoutMessage = True
                ' The close request goes through the messenger, so the restart launcher starts
                ' from Command_ClosingEvent when the window closes.
                Me.Command_CloseApplication.Execute(Nothing)

            Catch _ex As Exception
                CustomMessageBox.Show(_ex.Message, sMessageHeader, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

        ''' <summary>
        ''' Handler for PropertyFirmaChanged. It turns off auto-loading of the CSV, refreshes the
        ''' property grid, records the layout key for the new company and updates the pane
        ''' visibility.
        ''' </summary>
        Private Sub OnFirmaChanged(ByVal sender As Object, ByVal e As EventArgs)
            Dim sMessageHeader As String = String.Format("{0} - {1}", ConstClassName,
                                                               "OnFirmaChanged")

            Try
                Dim tViewModel As ViewModel_Settings = TryCast(sender, ViewModel_Settings)
                If tViewModel IsNot Nothing Then
                    ' Changing the company turns off automatic CSV loading on the settings that
                    ' raised the event.
                    tViewModel.IsAutoLoadCSV = False
                End If

                Me.VM_CSVFeatures.RefreshPropertyGrid()
                ' The stored key is refreshed before the panes are switched.
                Me._LastLayoutContextKey = Me.LayoutContextKey
                Me.UpdateFirmaSpecificAnchorablesVisibility()
            Catch _ex As Exception

                CustomMessageBox.Show(_ex.Message, sMessageHeader, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub


        ''' <summary>
        ''' Recomputes the company-specific pane visibility after a company change. It hides each
        ''' company settings pane, shows the right one, sets the ESF pane and syncs the docking
        ''' manager. Unlike UpdateWorkspaceView it leaves the debug, data grid and test panes as
        ''' they are.
        ''' </summary>
        Private Sub UpdateFirmaSpecificAnchorablesVisibility()
            If Me.VM_CSVFeatures Is Nothing OrElse
               Me.VM_CSVFeatures.VM_CSVSettings Is Nothing Then
                Return
            End If
            Dim iFirmaWert As ENUM_COMPANIES = Me.VM_CSVFeatures.VM_CSVSettings.Firma

            ' Each pane is checked for Nothing before it is hidden, so a missing view model is
            ' simply skipped.
            If Me.VM_CSVFeatures.VM_CSVSettingsTELRILIN IsNot Nothing Then
                Me.VM_CSVFeatures.VM_CSVSettingsTELRILIN.IsVisible = False
            End If
            If Me.VM_CSVFeatures.VM_CSVSettingsLanromex IsNot Nothing Then
                Me.VM_CSVFeatures.VM_CSVSettingsLanromex.IsVisible = False
            End If
            If Me.VM_CSVFeatures.VM_CSVSettingsEvlelix IsNot Nothing Then
                Me.VM_CSVFeatures.VM_CSVSettingsEvlelix.IsVisible = False
            End If
            If Me.VM_CSVFeatures.VM_CSVSettingsGM IsNot Nothing Then
                Me.VM_CSVFeatures.VM_CSVSettingsGM.IsVisible = False
            End If
            If Me.VM_CSVFeatures.VM_CSVSettingsBMW IsNot Nothing Then
                Me.VM_CSVFeatures.VM_CSVSettingsBMW.IsVisible = False
            End If
            If Me.VM_CSVFeatures.VM_CSVSettingsGeneric IsNot Nothing Then
                Me.VM_CSVFeatures.VM_CSVSettingsGeneric.IsVisible = False
            End If

            ' In core view only the core settings pane is shown. The ESF pane below still follows
            ' the company in either view.
            If Me.IsCoreView Then
                If Me.VM_CSVFeatures.VM_CSVSettingsCoreView IsNot Nothing Then
                    Me.VM_CSVFeatures.VM_CSVSettingsCoreView.IsVisible = True
                End If
            Else
                ' With no Case Else, an unknown company leaves every company settings pane hidden,
                ' unlike UpdateWorkspaceView, which throws.
                Select Case iFirmaWert
                    Case ENUM_COMPANIES.VW, ENUM_COMPANIES.AUDI, ENUM_COMPANIES.PORSCHE
                        Me.VM_CSVFeatures.VM_CSVSettingsTELRILIN.IsVisible = True
                    Case ENUM_COMPANIES.LANROMEX
                        Me.VM_CSVFeatures.VM_CSVSettingsLanromex.IsVisible = True
                    Case ENUM_COMPANIES.MERCEDES
                        Me.VM_CSVFeatures.VM_CSVSettingsEvlelix.IsVisible = True
                    Case ENUM_COMPANIES.GM
                        Me.VM_CSVFeatures.VM_CSVSettingsGM.IsVisible = True
                    Case ENUM_COMPANIES.BMW
                        Me.VM_CSVFeatures.VM_CSVSettingsBMW.IsVisible = True
                    Case ENUM_COMPANIES.Generic
                        Me.VM_CSVFeatures.VM_CSVSettingsGeneric.IsVisible = True
                End Select

            End If

            ' The ESF pane is shown only for VW, AUDI and PORSCHE, in core view as well.
            If Me.VM_CSVFeatures.VM_AvailableESFsTactileAndOptical IsNot Nothing Then
                If iFirmaWert = ENUM_COMPANIES.VW OrElse iFirmaWert = ENUM_COMPANIES.AUDI OrElse iFirmaWert = ENUM_COMPANIES.PORSCHE Then
                    Me.VM_CSVFeatures.VM_AvailableESFsTactileAndOptical.IsVisible = True
                Else
                    Me.VM_CSVFeatures.VM_AvailableESFsTactileAndOptical.IsVisible = False
                End If
            End If

            ' Visibility is pushed to the docking host after all flags are final.
            Me.SyncAnchorablesWithDockingManager()
        End Sub

        ''' <summary>
        ''' These defaults apply until one of the Set…Service methods replaces them.
        ''' </summary>
        Private Shared s_dockingManagerService As IDockingManagerService = New AvalonDockManagerService()
        ''' <summary>
        ''' Default service implementations shared by all instances. They exist from type
        ''' initialisation, so a workspace can be constructed without calling any Set method.
        ''' </summary>
        Private Shared s_shellWindowService As IShellWindowService = New WpfShellWindowService()
        Private Shared s_uiDispatcherService As IUIDispatcherService = New WpfUIDispatcherService()
        Private Shared s_applicationResourceService As IApplicationResourceService = New WpfApplicationResourceService()
        Private Shared s_dialogService As IUserDialogService = New MessageBoxUserDialogService()

        ''' <summary>
        ''' Fixed order of content ids used to consolidate and reorder the anchorables in the
        ''' docking host. It is built on the first sync and reused afterwards.
        ''' </summary>
        Private _CanonicalAnchorableOrder As List(Of String)


        ''' <summary>
        ''' Pushes the view models' visibility to the docking host. It shows or hides each hosted
        ''' anchorable, puts all listed ones into one pane in canonical order, and reselects the
        ''' first visible settings pane.
        ''' </summary>
        Private Sub SyncAnchorablesWithDockingManager()
            Try
                Dim dockingManagerService = s_dockingManagerService
                ' With no docking service the sync ends without any change.
                If dockingManagerService Is Nothing Then Return

                If _CanonicalAnchorableOrder Is Nothing Then
                    _CanonicalAnchorableOrder = New List(Of String) From {
                        "ViewModel_Settings_TELRILIN", "ViewModel_Settings_BMW",
                        "ViewModel_Settings_Lanromex", "ViewModel_Settings_Evlelix",
                        "ViewModel_Settings_GM", "ViewModel_Settings_Generic",
                        "ViewModel_Settings_CoreView", "ViewModel_AvailableESFsTactileAndOptical",
                        "DebugSettingsPresenter", "DatagridSettingsView",
                        "ViewModel_Settings_Test"}

                End If


                ' Content ids known to the host are compared ordinally and case-sensitively, so an
                ' id that differs only in case counts as not hosted.
                Dim hostContentIds = New HashSet(Of String)(
                    dockingManagerService.GetAnchorableContentIds(), StringComparer.Ordinal)
                Dim visibleSettingsContentId As String = Nothing

                ' The first visible settings pane is the one reselected. Content ids starting with
                ' "ViewModel_Settings_" mark settings panes.
                Dim activeSettingsTool = Me._Anchorables.OfType(Of ToolViewModel)().
                    FirstOrDefault(
                        Function(p) p.IsVisible AndAlso
                                    Not String.IsNullOrEmpty(p.ContentId) AndAlso
                                    p.ContentId.StartsWith("ViewModel_Settings_"))
                If activeSettingsTool IsNot Nothing Then
                    visibleSettingsContentId = activeSettingsTool.ContentId
                End If

                ' The writable collection is walked in insertion order, and every hosted pane is
                ' shown or hidden to match its IsVisible flag.
                For Each tool In Me._Anchorables
                    Dim contentId = tool.ContentId
                    ' Panes whose content id the docking manager does not host yet are skipped
                    ' rather than created.
                    If String.IsNullOrEmpty(contentId) OrElse Not hostContentIds.Contains(contentId) Then Continue For
                    If tool.IsVisible Then
                        dockingManagerService.ShowAnchorable(contentId)
                    Else
                        dockingManagerService.HideAnchorable(contentId)
                    End If
                Next

                If Not String.IsNullOrEmpty(visibleSettingsContentId) Then
                    dockingManagerService.SelectAnchorable(visibleSettingsContentId)
                End If
                ' Consolidation and reordering come after visibility is applied. The deferred
                ' select runs after both so the settings pane ends up selected.
                dockingManagerService.ConsolidateAnchorablesIntoOnePane(_CanonicalAnchorableOrder)
                dockingManagerService.RestoreAnchorableOrder(_CanonicalAnchorableOrder)
                If Not String.IsNullOrEmpty(visibleSettingsContentId) Then
                    dockingManagerService.SelectAnchorableDeferred(visibleSettingsContentId)
                End If
            Catch ex As Exception

                ' Errors here are only traced and never shown to the user.
                Trace.WriteLine("SyncAnchorablesWithDockingManager EXCEPTION: " & ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Resolves a content id from a saved layout to a view model. A known anchorable is
        ''' returned directly. For the settings ids listed below, the matching view model is added
        ''' to the anchorables collection instead.
        ''' </summary>
        Public Function ContentViewModelFromID(ByVal content_id As String) As BaseViewModel Implements IViewModelResolver.ContentViewModelFromID
            Dim resolvedViewModel As BaseViewModel = Nothing
            ' Object.Equals also matches when both the content id and the argument are Nothing.
            Dim anchorable As ToolViewModel = Me.Anchorables.FirstOrDefault(Function(d) Object.Equals(d.ContentId, content_id))
            If anchorable IsNot Nothing Then
                resolvedViewModel = anchorable
            Else
                ' This branch adds the pane but leaves the result Nothing for the current call; a
                ' later lookup of the same id finds it in the first branch. Ids not listed here
                ' add nothing.
                Select Case content_id
                    Case "ViewModel_Settings_BMW"
                        Me._Anchorables.Add(Me.VM_CSVFeatures.VM_CSVSettingsBMW)
                    Case "ViewModel_Settings_CoreView"
                        Me._Anchorables.Add(Me.VM_CSVFeatures.VM_CSVSettingsCoreView)
                    Case "ViewModel_Settings_Evlelix"
                        Me._Anchorables.Add(Me.VM_CSVFeatures.VM_CSVSettingsEvlelix)
                    Case "ViewModel_Settings_NORRALOR"
                        Me._Anchorables.Add(Me.VM_CSVFeatures.VM_CSVSettingsNORRALOR)
                    Case "ViewModel_Settings_Lanromex"
                        Me._Anchorables.Add(Me.VM_CSVFeatures.VM_CSVSettingsLanromex)
                    Case "ViewModel_Settings_Generic"
                        Me._Anchorables.Add(Me.VM_CSVFeatures.VM_CSVSettingsGeneric)
                    Case "ViewModel_Settings_GM"
                        Me._Anchorables.Add(Me.VM_CSVFeatures.VM_CSVSettingsGM)
                    Case "ViewModel_Settings_Test"
                        Me._Anchorables.Add(Me.VM_CSVFeatures.VM_CSVSettingsTest)
                    Case "ViewModel_Settings_TELRILIN"
                        Me._Anchorables.Add(Me.VM_CSVFeatures.VM_CSVSettingsTELRILIN)
                End Select
            End If
            Return resolvedViewModel
        End Function


#End Region ' Methods

#Region "Data"

        Private IsReadWKSAlignment As Boolean = True
        Private IsModified As Boolean = False
        ''' <summary>
        ''' The count of collected commands seen on the previous UpdateShiftAltP tick. It is reset
        ''' to 0 when collection settles.
        ''' </summary>
        Private CountPreviousWCommandPathLineFromCursorList As Integer = 0
        Private DispatcherTimer_DialogOperationWillCancel As IUITimerHandle
        ''' <summary>
        ''' The last layout key, set at initialisation and on each company change.
        ''' </summary>
        Private _LastLayoutContextKey As String = String.Empty

        ''' <summary>
        ''' The first part of every message box caption and trace header in this class.
        ''' </summary>
        Private Const ConstClassName As String = "ViewModel_Workspace"

        ''' <summary>
        ''' Raised by the ActiveDocument setter after PropertyChanged, and only when a different
        ''' object is set.
        ''' </summary>
        Public Event ActiveDocumentChanged As EventHandler
        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        ''' Assigned in the full constructor after InitializeWorkspaceView; the add-object handler
        ''' calls its Analyze_PP. With the parameterless constructor it stays Nothing.
        ''' </summary>
        Private ReadOnly CommandWasAdded As ClsCommandWasAdded

        ''' <summary>
        ''' Created in the constructor before the workspace view is initialised.
        ''' </summary>
        Private _MessageListener As ClsMessageListener
        Public ReadOnly Property MessageListener As ClsMessageListener
            Get
                Return _MessageListener
            End Get
        End Property

        ''' <summary>
        ''' Holds the reference to VM_CSVFeatures.VM_CSVSettings taken once in the constructor.
        ''' </summary>
        Private _SettingsPresenter As ViewModel_Settings
        Public ReadOnly Property SettingsPresenter As ViewModel_Settings
            Get
                Return _SettingsPresenter
            End Get
        End Property

        ''' <summary>
        ''' Performs no initialisation, so panes, timers and VM_CSVFeatures stay unset.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Stores the passed objects, creates the message listener and builds the workspace through
        ''' InitializeWorkspaceView. It then creates the command analyser and captures the settings
        ''' presenter.
        ''' </summary>
        Public Sub New(ByVal _workspaceInstance As AvalonWorkspace,
                       ByVal _Settings As oCSVSettings,
                       ByVal _TraceListener As System.Diagnostics.TextWriterTraceListener,
                       ByVal _LocalizeInstance As Common.Localization.CSVConverterView.ViewModel.LocalizeCSV,
                       ByVal _LogfileWriter As Common.BasisKlassen.LogfileWriter)
            Dim sMessageHeader As String = String.Format("{0} - {1}", ConstClassName, "Sub New()")
            Try
                ' Localize is assigned before InitializeWorkspaceView, which creates a new one
                ' only when none is set.
                Me.friendTraceListener = _TraceListener
                Me.Workspace = _workspaceInstance
                Me.CSVSettings = _Settings
                Me.Localize = _LocalizeInstance
                Me.LogfileWriter = _LogfileWriter
                Me._MessageListener = New ClsMessageListener()
                ' Exceptions are shown, not rethrown, so construction can finish with parts left
                ' uninitialised.
                Me.InitializeWorkspaceView()
                ' Created after InitializeWorkspaceView, with this workspace as its argument.
                Me.CommandWasAdded = New ClsCommandWasAdded(Me)
                ' This can only run once InitializeWorkspaceView has created VM_CSVFeatures.
                Me._SettingsPresenter = Me.VM_CSVFeatures.VM_CSVSettings
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, sMessageHeader, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

        Private Shared _VM_AvalonWorkspace As ViewModel_Workspace
        Public Shared ReadOnly Property VM_AvalonWorkspace As ViewModel_Workspace
            Get
                Return _VM_AvalonWorkspace
            End Get
        End Property

        ''' <summary>
        ''' Timer handles created through PresenterServices. Each is replaced whenever its creating
        ''' method runs again, and the handlers switch them on and off through IsEnabled.
        ''' </summary>
        Protected Property DispatcherTimer_PCD As IUITimerHandle
        Public Property DispatcherTimer_AltShiftP As IUITimerHandle
        Public Property DispatcherTimer_PP As IUITimerHandle
        Public Property DispatcherTimer_UpdateFeatureList As IUITimerHandle
        Public Property DispatcherTimer_UpdateViewOnClosePartProgram As IUITimerHandle
        Public Property DispatcherTimer_UpdateViewOnOpenPartProgram As IUITimerHandle
        Public Property DispatcherTimer_UpdateViewOnFirstPCDConnect As IUITimerHandle
        Public Property DispatcherTimerPCDView As DispatcherTimerView

        ''' <summary>
        ''' Set by RestartApplication so that Command_ClosingEvent skips its prompt.
        ''' </summary>
        Public Property IsShutDownWithoutMessage As Boolean = False
        ''' <summary>
        ''' Set by Command_LayoutReset. When it is True, Command_ClosingEvent adds the layout
        ''' -delete argument.
        ''' </summary>
        Private Property IsLayoutResetRequested As Boolean = False
        ''' <summary>
        ''' Set by RestartApplication after its OK dialog. When it is True, Command_ClosingEvent
        ''' starts the restart launcher.
        ''' </summary>
        Public Property IsRestartApplication As Boolean = False

        ''' <summary>
        ''' Created in InitializeWorkspaceView; each one calls SwitchLanguage with its own culture
        ''' name.
        ''' </summary>
        Public Property SelectGermanLanguageCommand As RelayCommand
        Public Property SelectEnglishLanguageCommand As RelayCommand
        Public Property SelectCzechLanguageCommand As RelayCommand

        ''' <summary>
        ''' While this is True, EventsPCD_OnOpenPartProgram does not enable the view update for the
        ''' opened routine.
        ''' </summary>
        Public Property IsPartProgramWasOpenedToWriteSectionCutPlanes As Boolean

        ''' <summary>
        ''' Holds the source for the running operation. CanCancelOperation is True only while a
        ''' source is set and not yet cancelled.
        ''' </summary>
        Private _cancellationTokenSource As CancellationTokenSource
        Public Property CancellationTokenSource As CancellationTokenSource
            Get
                Return _cancellationTokenSource
            End Get
            Set(value As CancellationTokenSource)
                _cancellationTokenSource = value
                OnPropertyChanged("CancellationTokenSource")
                ' Assigning the source raises the change for CanCancelOperation. Cancelling the
                ' source later raises nothing.
                OnPropertyChanged("CanCancelOperation")
            End Set
        End Property

        ''' <summary>
        ''' Example: Nothing gives False, a fresh source gives True, and a cancelled source gives
        ''' False.
        ''' </summary>
        Public ReadOnly Property CanCancelOperation As Boolean
            Get
                Return _cancellationTokenSource IsNot Nothing AndAlso Not _cancellationTokenSource.IsCancellationRequested
            End Get
        End Property

        Public ReadOnly Property IsDebugConfiguration As Boolean
            Get
                Return False
            End Get
        End Property

        Private _CurrentOperation As ENUM_OPERATION = ENUM_OPERATION.NONE
        ''' <summary>
        ''' Read by Command_DeleteRecentAddedCommandsList, which is offered only while the value is
        ''' NONE.
        ''' </summary>
        Public Property CurrentOperation As ENUM_OPERATION
            Get
                Return _CurrentOperation
            End Get
            Set(value As ENUM_OPERATION)
                ' Each start of a write replaces the list with an empty one.
                ' Command_DeleteRecentAddedCommandsList therefore only covers commands from the
                ' latest write. Before the first write the list is Nothing.
                If value = ENUM_OPERATION.WRITE_TO_PCD Then
                    Me.RecentAddedCommandsList = New System.Collections.ObjectModel.ObservableCollection(Of ClsCommandWrapper)
                End If
                _CurrentOperation = value
                OnPropertyChanged("CurrentOperation")
            End Set
        End Property

        ''' <summary>
        ''' Created once in InitializeWorkspaceView. The setter is private, so only this class
        ''' replaces it.
        ''' </summary>
        Private _ADLayout As AvalonDock.Presentation.AvalonDock.ViewModel.AvalonDockLayoutViewModel
        Public Property ADLayout As AvalonDock.Presentation.AvalonDock.ViewModel.AvalonDockLayoutViewModel
            Get
                Return _ADLayout
            End Get
            Private Set(value As AvalonDock.Presentation.AvalonDock.ViewModel.AvalonDockLayoutViewModel)
                _ADLayout = value
            End Set
        End Property

        Private _RecentAddedCommandsList As System.Collections.ObjectModel.ObservableCollection(Of ClsCommandWrapper)
        ''' <summary>
        ''' Replaced by an empty list on each WRITE_TO_PCD start and cleared by
        ''' Command_DeleteRecentAddedCommandsList.
        ''' </summary>
        Public Property RecentAddedCommandsList As System.Collections.ObjectModel.ObservableCollection(Of ClsCommandWrapper)
            Get
                Return _RecentAddedCommandsList
            End Get
            Set(value As System.Collections.ObjectModel.ObservableCollection(Of ClsCommandWrapper))
                _RecentAddedCommandsList = value
                OnPropertyChanged("RecentAddedCommandsList")
            End Set
        End Property

        ''' <summary>
        ''' Both recent-file lists are created with the workspace. They can be replaced through the
        ''' setters, which raise PropertyChanged.
        ''' </summary>
        Protected _VM_RecentFiles As New RecentFileListLib_NS.Common.RecentFileList()
        Public Property VM_RecentFiles As RecentFileListLib_NS.Common.RecentFileList
            Get
                Return _VM_RecentFiles
            End Get
            Set(value As RecentFileListLib_NS.Common.RecentFileList)
                _VM_RecentFiles = value
                OnPropertyChanged("VM_RecentFiles")
            End Set
        End Property

        Protected _VM_RecentIppDmsFiles As New RecentFileListLib_NS.Common.RecentIppDmsFileList()
        Public Property VM_RecentIppDmsFiles As RecentFileListLib_NS.Common.RecentIppDmsFileList
            Get
                Return _VM_RecentIppDmsFiles
            End Get
            Set(value As RecentFileListLib_NS.Common.RecentIppDmsFileList)
                _VM_RecentIppDmsFiles = value
                OnPropertyChanged("VM_RecentIppDmsFiles")
            End Set
        End Property

        Protected _VM_SetsWindow As ViewModel_SetsWindow
        Public Property VM_SetsWindow As ViewModel_SetsWindow
            Get
                Return _VM_SetsWindow
            End Get
            Set(value As ViewModel_SetsWindow)
                _VM_SetsWindow = value
                OnPropertyChanged("VM_SetsWindow")
            End Set
        End Property

        ''' <summary>
        ''' Set from -COREVIEW during argument parsing, before VM_PCD is created. It selects the
        ''' core settings pane and the "CORE" layout key.
        ''' </summary>
        Protected _IsCoreView As Boolean = False
        Public Property IsCoreView As Boolean
            Get
                Return _IsCoreView
            End Get
            Set(value As Boolean)
                _IsCoreView = value
                OnPropertyChanged("IsCoreView")
            End Set
        End Property

        ''' <summary>
        ''' Set from -TESTVIEW, and only when -COREVIEW is absent.
        ''' </summary>
        Protected _IsTestView As Boolean = False
        Public Property IsTestView As Boolean
            Get
                Return _IsTestView
            End Get
            Set(value As Boolean)
                _IsTestView = value
                OnPropertyChanged("IsTestView")
            End Set
        End Property

        ''' <summary>
        ''' Set from -PERFORMANCEVIEW, and only when -COREVIEW is absent.
        ''' </summary>
        Protected _IsPerformanceView As Boolean = False
        Public Property IsPerformanceView As Boolean
            Get
                Return _IsPerformanceView
            End Get
            Set(value As Boolean)
                _IsPerformanceView = value
                OnPropertyChanged("IsPerformanceView")
            End Set
        End Property

        ''' <summary>
        ''' Switched on and off by OnUpdateStatusMessage when the PCD reports the localised path
        ''' line messages.
        ''' </summary>
        Protected _IsPathLinesFromCursorEnabled As Boolean = False
        Public Property IsPathLinesFromCursorEnabled As Boolean
            Get
                Return _IsPathLinesFromCursorEnabled
            End Get
            Set(value As Boolean)
                _IsPathLinesFromCursorEnabled = value
                OnPropertyChanged("IsPathLinesFromCursorEnabled")
            End Set
        End Property

        ''' <summary>
        ''' Set True by EventsPCD_OnOpenPartProgram.
        ''' </summary>
        Protected _IsMeaurementRoutineHasChanged As Boolean = False
        Public Property IsMeaurementRoutineHasChanged As Boolean
            Get
                Return _IsMeaurementRoutineHasChanged
            End Get
            Set(value As Boolean)
                _IsMeaurementRoutineHasChanged = value
                OnPropertyChanged("IsMeaurementRoutineHasChanged")
            End Set
        End Property

        ''' <summary>
        ''' Example: assigning False while a BMW routine is accessible stores True; for any other
        ''' company the assigned value is kept. The VM_PCD checks come first, so VM_CSVFeatures is
        ''' read only when VM_PCD exists and the routine is accessible.
        ''' </summary>
        Protected _IsBMWIpp As Boolean = False
        Public Property IsBMWIpp As Boolean
            Get
                Return _IsBMWIpp
            End Get
            Set(value As Boolean)
                _IsBMWIpp = value
                ' For BMW with an accessible routine the value is forced True, whatever was
                ' assigned.
                If Me.VM_PCD IsNot Nothing AndAlso Me.VM_PCD.IsPPAccessible AndAlso
                   Me.VM_CSVFeatures.VM_CSVSettings.Firma = ENUM_COMPANIES.BMW Then
                    _IsBMWIpp = True
                End If
                OnPropertyChanged("IsBMWIpp")
            End Set
        End Property

        ''' <summary>
        ''' No change notification is raised when this is replaced.
        ''' </summary>
        Protected _BMWImportCVSFileFromComment As ClsImportBMWIppCSVFileFromComment
        Public Property BMWImportCVSFileFromComment As ClsImportBMWIppCSVFileFromComment
            Get
                Return _BMWImportCVSFileFromComment
            End Get
            Set(value As ClsImportBMWIppCSVFileFromComment)
                _BMWImportCVSFileFromComment = value
            End Set
        End Property

        Protected _VM_FzStrukturKz As ViewModel_FzStrukturKz
        Public Property VM_FzStrukturKz As ViewModel_FzStrukturKz
            Get
                Return _VM_FzStrukturKz
            End Get
            Set(value As ViewModel_FzStrukturKz)
                _VM_FzStrukturKz = value
                OnPropertyChanged("VM_FzStrukturKz")
            End Set
        End Property

        ''' <summary>
        ''' The workspace holds the persisted theme and side selection, and both AvalonTheme and
        ''' SelectBySide read and write through it.
        ''' </summary>
        Protected _Workspace As AvalonWorkspace
        Public Property Workspace As AvalonWorkspace
            Get
                Return _Workspace
            End Get
            Set(value As AvalonWorkspace)
                _Workspace = value
                OnPropertyChanged("Workspace")
                ' AvalonTheme is read from the workspace, so replacing the workspace changes it
                ' too.
                OnPropertyChanged("AvalonTheme")
            End Set
        End Property

        Public Property AvalonTheme As ENUM_AVALONTHEME
            Get
                Return Me.Workspace.AvalonTheme
            End Get
            Set(value As ENUM_AVALONTHEME)
                Me.Workspace.AvalonTheme = value
                ' Every theme change is written to the workspace XML file at once.
                Me.Workspace.XMLSerialize(AvalonWorkspace.GetFilename())
                OnPropertyChanged("AvalonTheme")
            End Set
        End Property

        ''' <summary>
        ''' Like AvalonTheme, each assignment saves the workspace XML file at once.
        ''' </summary>
        Public Property SelectBySide As Integer
            Get
                Return _Workspace.SelectBySide
            End Get
            Set(value As Integer)
                _Workspace.SelectBySide = value
                _Workspace.XMLSerialize(AvalonWorkspace.GetFilename())
                OnPropertyChanged("SelectBySide")
            End Set
        End Property

        ''' <summary>
        ''' Read by the CanExecute of the ESC command, which sends the close message and clears the
        ''' flag.
        ''' </summary>
        Private _IsCloseDialogOperationWillCancel As Boolean = False
        Public Property IsCloseDialogOperationWillCancel As Boolean
            Get
                Return _IsCloseDialogOperationWillCancel
            End Get
            Set(value As Boolean)
                _IsCloseDialogOperationWillCancel = value
                OnPropertyChanged("IsCloseDialogOperationWillCancel")
            End Set
        End Property

        ''' <summary>
        ''' The writable document collection, which receives this workspace as its owner. Code
        ''' changes documents through this field, while bindings use the read-only Files view.
        ''' </summary>
        Public _files As New FilesCollection(Me)
        Private _readonyFiles As System.Collections.ObjectModel.ReadOnlyObservableCollection(Of Object) = Nothing
        Public ReadOnly Property Files As System.Collections.ObjectModel.ReadOnlyObservableCollection(Of Object)
            Get
                If _readonyFiles Is Nothing Then
                    ' The read-only wrapper is created once and reflects later changes to _files;
                    ' changes go through _files.
                    _readonyFiles = New System.Collections.ObjectModel.ReadOnlyObservableCollection(Of Object)(_files)
                End If
                Return _readonyFiles
            End Get
        End Property

        ''' <summary>
        ''' The writable anchorable collection, filled in InitializeWorkspaceView and by
        ''' ContentViewModelFromID.
        ''' </summary>
        Public _Anchorables As New Common.MTObservableCollection.MTObservableCollection(Of ToolViewModel)()
        Private _ReadonyAnchorables As System.Collections.ObjectModel.ReadOnlyObservableCollection(Of ToolViewModel) = Nothing
        Public ReadOnly Property Anchorables As System.Collections.ObjectModel.ReadOnlyObservableCollection(Of ToolViewModel)
            Get
                If _ReadonyAnchorables Is Nothing Then
                    _ReadonyAnchorables = New System.Collections.ObjectModel.ReadOnlyObservableCollection(Of ToolViewModel)(_Anchorables)
                End If
                Return _ReadonyAnchorables
            End Get
        End Property

        ''' <summary>
        ''' Created on first read and reused afterwards.
        ''' </summary>
        Protected _fileStats As ViewModel_AvalonFileStats = Nothing
        Public ReadOnly Property FileStats As ViewModel_AvalonFileStats
            Get
                If _fileStats Is Nothing Then
                    _fileStats = New ViewModel_AvalonFileStats()
                End If
                Return _fileStats
            End Get
        End Property

        Protected _VM_CSVFeatures As ViewModel_CSVFeatures
        Public Property VM_CSVFeatures As ViewModel_CSVFeatures
            Get
                ' Any read before InitializeWorkspaceView has assigned it throws, including reads
                ' through the parameterless constructor.
                If _VM_CSVFeatures Is Nothing Then
                    Throw New Exception("VM_CSVFeatures is not initialized. Please call InitializeWorkspaceView() first.")
                End If
                Return _VM_CSVFeatures
            End Get
            Set(value As ViewModel_CSVFeatures)
                _VM_CSVFeatures = value
                OnPropertyChanged("VM_CSVFeatures")
            End Set
        End Property

        ''' <summary>
        ''' Stored as Object and converted with CBool on read. The default True lets the add-object
        ''' handler analyse new features.
        ''' </summary>
        Private _IsWriteFromXYZCADLabelEnabled As Object = True
        Public Property IsWriteFromXYZCADLabelEnabled As Boolean
            Get
                Return CBool(_IsWriteFromXYZCADLabelEnabled)
            End Get
            Set(value As Boolean)
                _IsWriteFromXYZCADLabelEnabled = value
                OnPropertyChanged("IsWriteFromXYZCADLabelEnabled")
            End Set
        End Property

        ''' <summary>
        ''' Created in InitializeWorkspaceView after the command-line arguments are parsed.
        ''' </summary>
        Protected _VM_PCD As Common.PCDConnect.ViewModel.ViewModel_PCDConnect
        Public Property VM_PCD As Common.PCDConnect.ViewModel.ViewModel_PCDConnect
            Get
                Return _VM_PCD
            End Get
            Set(value As Common.PCDConnect.ViewModel.ViewModel_PCDConnect)
                _VM_PCD = value
                OnPropertyChanged("VM_PCD")
            End Set
        End Property

        ''' <summary>
        ''' Raises no change notification, so bindings to Localize keep the old object when it is
        ''' replaced.
        ''' </summary>
        Protected _Localize As Common.Localization.CSVConverterView.ViewModel.LocalizeCSV
        Public Property Localize As Common.Localization.CSVConverterView.ViewModel.LocalizeCSV
            Get
                Return _Localize
            End Get
            Set(value As Common.Localization.CSVConverterView.ViewModel.LocalizeCSV)
                _Localize = value
            End Set
        End Property

        Protected _CSVSettings As oCSVSettings
        Public Property CSVSettings As oCSVSettings
            Get
                Return _CSVSettings
            End Get
            Set(value As oCSVSettings)
                _CSVSettings = value
            End Set
        End Property

        Private _activeDocument As Object = Nothing
        Public Property ActiveDocument As Object
            Get
                Return _activeDocument
            End Get
            Set(value As Object)
                ' Reference comparison: events are raised only when a different object is set.
                If _activeDocument IsNot value Then
                    _activeDocument = value
                    OnPropertyChanged("ActiveDocument")
                    RaiseEvent ActiveDocumentChanged(Me, EventArgs.Empty)
                End If
            End Set
        End Property

        Public ReadOnly Property DebugSettingsPresenter As DebugSettingsPresenter
            Get
                If Me.VM_CSVFeatures IsNot Nothing Then
                    Return Me.VM_CSVFeatures.DebugSettingsPresenter
                Else
                    Return Nothing
                End If
            End Get
        End Property

        Private _LogfileWriter As Common.BasisKlassen.LogfileWriter
        Public Property LogfileWriter As Common.BasisKlassen.LogfileWriter
            Get
                Return _LogfileWriter
            End Get
            Set(value As Common.BasisKlassen.LogfileWriter)
                _LogfileWriter = value
            End Set
        End Property

        ''' <summary>
        ''' Settable reader for the XML settings; no change notification is raised.
        ''' </summary>
        Public Property SettingsReader As CSVConverter.DataAccessFromXMLFile.XMLSettingsReader

        ''' <summary>
        ''' While this is True, OnObjectAboutToExecute collects the commands about to execute.
        ''' UpdateShiftAltP clears it when collection settles.
        ''' </summary>
        Private _IsSendKeyFromCode As Boolean
        Public Property IsSendKeyFromCode As Boolean
            Get
                Return _IsSendKeyFromCode
            End Get
            Set(value As Boolean)
                _IsSendKeyFromCode = value
                OnPropertyChanged("IsSendKeyFromCode")
            End Set
        End Property

        ''' <summary>
        ''' Must not be Nothing for OnObjectAboutToExecute to collect commands.
        ''' </summary>
        Private _WSelectedCommandForPathLines As ClsCommandWrapper
        Public Property WSelectedCommandForPathLines As ClsCommandWrapper
            Get
                Return _WSelectedCommandForPathLines
            End Get
            Set(value As ClsCommandWrapper)
                _WSelectedCommandForPathLines = value
                OnPropertyChanged("WSelectedCommandForPathLines")
            End Set
        End Property

        ''' <summary>
        ''' Filled by OnObjectAboutToExecute and read by UpdateShiftAltP. Assigning a new list
        ''' raises PropertyChanged; adding to the list does not.
        ''' </summary>
        Private _WCommandPathLineFromCursorList As List(Of ClsCommandWrapper)
        Public Property WCommandPathLineFromCursorList As List(Of ClsCommandWrapper)
            Get
                Return _WCommandPathLineFromCursorList
            End Get
            Set(value As List(Of ClsCommandWrapper))
                _WCommandPathLineFromCursorList = value
                OnPropertyChanged("WCommandPathLineFromCursorList")
            End Set
        End Property

        ''' <summary>
        ''' Raises PropertyChanged with the given name. Callers pass property names as string
        ''' literals, so renaming a property requires changing its literal too.
        ''' </summary>
        Protected Overridable Sub OnPropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub

        ''' <summary>
        ''' Builds the ApplicationData folder followed by the company and product names from the
        ''' application information.
        ''' </summary>
        Public ReadOnly Property DirAppData As String Implements ILayoutViewModelParent.DirAppData
            Get
                Dim sDirAppData As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) &
                    IO.Path.DirectorySeparatorChar & Common.BasisKlassen.MyApplication.Info.CompanyName &
                    IO.Path.DirectorySeparatorChar & Common.BasisKlassen.MyApplication.Info.ProductName
                Try
                    ' The folder is created on each read, and failures are ignored, so the
                    ' returned path may not exist. Example:
                    ' ApplicationData\CompanyName\ProductName.
                    If Not IO.Directory.Exists(sDirAppData) Then
                        IO.Directory.CreateDirectory(sDirAppData)
                    End If
                Catch
                End Try
                Return sDirAppData
            End Get
        End Property

        ''' <summary>
        ''' Starts True, so the workspace counts as busy until something sets it False.
        ''' </summary>
        Private mIsBusy As Boolean = True
        Public Property IsBusy As Boolean Implements ILayoutViewModelParent.IsBusy
            Get
                Return mIsBusy
            End Get
            Set(value As Boolean)
                ' Only a real change raises PropertyChanged, re-queries the commands and posts the
                ' cursor change.
                If mIsBusy <> value Then
                    mIsBusy = value
                    OnPropertyChanged("IsBusy")
                    CommandManager.InvalidateRequerySuggested()
                    ' The cursor change is posted at Background priority, so it takes effect after
                    ' pending higher-priority work. Nothing restores the normal cursor.
                    s_uiDispatcherService.BeginInvokeBackground(
                        Sub()
                            If Not value Then
                                Mouse.OverrideCursor = Nothing
                            Else
                                Mouse.OverrideCursor = Cursors.Wait
                            End If
                        End Sub)
                End If
            End Set
        End Property

        ''' <summary>
        ''' VW, AUDI and PORSCHE share the key "TELRILIN", so switching among them keeps one layout. Core
        ''' view overrides the company. An unknown company, or settings not yet created, gives an
        ''' empty key.
        ''' </summary>
        Public ReadOnly Property LayoutContextKey As String Implements ILayoutViewModelParent.LayoutContextKey
            Get
                If Me.IsCoreView Then
                    Return "CORE"
                End If
                If Me.VM_CSVFeatures Is Nothing OrElse Me.VM_CSVFeatures.VM_CSVSettings Is Nothing Then
                    Return String.Empty
                End If
                Select Case Me.VM_CSVFeatures.VM_CSVSettings.Firma
                    Case ENUM_COMPANIES.VW, ENUM_COMPANIES.AUDI, ENUM_COMPANIES.PORSCHE
                        Return "TELRILIN"
                    Case ENUM_COMPANIES.BMW
                        Return "BMW"
                    Case ENUM_COMPANIES.LANROMEX
                        Return "LANROMEX"
                    Case ENUM_COMPANIES.MERCEDES
                        ' MERCEDES maps to the key "EVLELIX", matching the Evlelix settings pane
                        ' shown for it.
                        Return "EVLELIX"
                    Case ENUM_COMPANIES.GM
                        Return "GM"
                    Case ENUM_COMPANIES.Generic
                        Return "GENERIC"
                End Select
                Return String.Empty
            End Get
        End Property

#End Region ' Data

#Region "OafEvents"


        ''' <summary>
        ''' Passed, together with IsRMEASFeature, to Analyze_PP for each added feature.
        ''' </summary>
        Dim UID_CommandXYZLabel As ClsUID
        Dim IsRMEASFeature As Boolean


        ''' <summary>
        ''' Assigning this WithEvents field moves the Handles subscriptions: the old event source is
        ''' detached and the new one attached, and Nothing detaches them all.
        ''' </summary>
        Friend WithEvents EventsPCD As PCDLRN.ApplicationObjectEvents


        ''' <summary>
        ''' Reacts to a command added in the PCD. A feature other than OBTYPE.values is analysed
        ''' while PCD polling and events are paused, and the feature list refresh is then deferred
        ''' to its timer.
        ''' </summary>
        Private Sub EventsPCD_OnAddObject(ByVal PartProg As PCDLRN.PartProgram,
                                          ByVal Command As PCDLRN.Command) Handles EventsPCD.OnAddObject
            Try

                ' Nothing is analysed while writing from XYZ CAD labels is disabled.
                If Me.IsWriteFromXYZCADLabelEnabled = False Then
                    Return
                End If

                ' Commands that are not features are ignored.
                If Command.IsFeature Then
                    Select Case Command.Type
                        Case OBTYPE.values
                            Exit Sub
                    End Select
                    ' Polling is paused and EventsPCD released while Analyze_PP works on the
                    ' routine. Both must be restored afterwards. UpdateUserInterface assigns
                    ' EventsPCD again on its next tick while a PCD connection exists, so the
                    ' subscription comes back without any code here.
                    Me.DispatcherTimerPCDView.IsEnabled = False
                    Me.EventsPCD = Nothing
                    Me.CommandWasAdded.Analyze_PP(Me.VM_CSVFeatures,
                           Command, Me.UID_CommandXYZLabel, Me.IsRMEASFeature)

                    ' The feature list is not refreshed here. Enabling the 1-second one-shot timer
                    ' lets UpdateFeatureList do it after this event returns, and several additions
                    ' in quick succession share one refresh.
                    If Me.DispatcherTimer_UpdateFeatureList IsNot Nothing Then
                        Me.DispatcherTimer_UpdateFeatureList.IsEnabled = True
                    End If
                    ' This runs only on the success path; the Catch block re-enables the timer
                    ' separately. If either were dropped, polling and the EventsPCD re-assignment
                    ' would stop for good.
                    Me.DispatcherTimerPCDView.IsEnabled = True

                End If
            Catch ex As Exception
                Me.DispatcherTimerPCDView.IsEnabled = True
                CustomMessageBox.Show(ex.Message,
                                      "ViewModel_Workspace - EventsPCD_OnAddObject()",
                                      MessageBoxButton.OK,
                                      MessageBoxImage.Warning)
            End Try

        End Sub
        Private Sub OnAddObject(ByVal PartProg As PCDLRN.PartProgram,
                                          ByVal Command As PCDLRN.Command)
            Try

                If Me.IsWriteFromXYZCADLabelEnabled = False Then
                    Return
                End If

                If Command.IsFeature Then
                    Select Case Command.Type
                        Case OBTYPE.values
                            Exit Sub
                    End Select
                    Me.DispatcherTimerPCDView.IsEnabled = False
                    Me.EventsPCD = Nothing
                    Me.CommandWasAdded.Analyze_PP(Me.VM_CSVFeatures,
                           Command, Me.UID_CommandXYZLabel, Me.IsRMEASFeature)

                    If Me.DispatcherTimer_UpdateFeatureList IsNot Nothing Then
                        Me.DispatcherTimer_UpdateFeatureList.IsEnabled = True
                    End If
                    Me.DispatcherTimerPCDView.IsEnabled = True

                End If
            Catch ex As Exception
                Me.DispatcherTimerPCDView.IsEnabled = True
                CustomMessageBox.Show(ex.Message,
                                      "ViewModel_Workspace - EventsPCD_OnAddObject()",
                                      MessageBoxButton.OK,
                                      MessageBoxImage.Warning)
            End Try

        End Sub
        ''' <summary>
        ''' Marks the routine as changed. Unless the routine was opened for section planes, it
        ''' schedules UpdateViewOnOpenPartProgram one second later.
        ''' </summary>
        Private Sub EventsPCD_OnOpenPartProgram(ByVal PartProg As PCDLRN.PartProgram) Handles EventsPCD.OnOpenPartProgram
            Dim sMessageHeader As String = String.Format("{0} - {1}", ConstClassName,
                "EventsPCD_OnOpenPartProgram")
            Try
                Trace.WriteLine(sMessageHeader)

                Me.IsMeaurementRoutineHasChanged = True
                ' The view update is skipped when the routine was opened to write section cut
                ' planes.
                If Not Me.IsPartProgramWasOpenedToWriteSectionCutPlanes Then
                    Me.DispatcherTimer_UpdateViewOnOpenPartProgram.IsEnabled = True
                End If
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message,
                                      sMessageHeader,
                                      MessageBoxButton.OK,
                                      MessageBoxImage.Warning)
            End Try

        End Sub
        Private Sub OnPropertySheetOpen(ByVal _PropertySheetDialog As PCDLRN.PropertySheetDialog)
            Dim sMessageHeader As String = String.Format("{0} - {1}", ConstClassName,
                                    "OnPropertySheetOpen")
            Try
                Trace.WriteLine(sMessageHeader)

                Debugger.Break()
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message,
                                      sMessageHeader,
                                      MessageBoxButton.OK,
                                      MessageBoxImage.Warning)
            End Try

        End Sub

        Private Sub OnDialogOpen(ByVal _Dialog As PCDLRN.DmisDialog)
            Dim sMessageHeader As String = String.Format("{0} - {1}", ConstClassName,
                                   "OnDialogOpen")
            Try
                Trace.WriteLine(sMessageHeader)

                If IsSendKeyFromCode Then
                End If
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message,
                                      sMessageHeader,
                                      MessageBoxButton.OK,
                                      MessageBoxImage.Warning)
            End Try

        End Sub


        ''' <summary>
        ''' Called for each command about to execute. It builds a wrapper with the command's index
        ''' and UID and traces it. While keys are sent from code, it also collects the wrapper for
        ''' UpdateShiftAltP.
        ''' </summary>
        Private Sub OnObjectAboutToExecute(_PartProg As PCDLRN.PartProgram, _Cmd As PCDLRN.Command)
            Dim sMessageHeader As String = String.Format("{0} - {1}", ConstClassName, "OnObjectAboutToExecute")
            Try

                ' The UID is computed from the command and the routine's Commands collection, and
                ' its IndexInPP gives the wrapper its position.
                Dim UID_CommandToExecute As New ClsUID(_Cmd, _PartProg.Commands)

                Dim CmdWrapper As New ClsCommandWrapper(
                    _Cmd, _PartProg.Commands, UID_CommandToExecute.IndexInPP, UID_CommandToExecute)

                Dim sMessage = String.Format("{0}   Command = {2} {1}",
                            sMessageHeader, CmdWrapper.ID, CmdWrapper.Type)
                Dim NominalValue As PCDLRN.Variable = _Cmd.SolveExpression("GETSETTING(""LangStr(2518)"")")
                Dim NVWrapper As New Common.PCDWrapper.ClsVariableWrapper(NominalValue)

                Trace.WriteLine(sMessage)
                ' Commands are collected only while keys are sent from code and a path-line
                ' command is selected. UpdateShiftAltP reads this list.
                If Me.IsSendKeyFromCode Then
                    ' The execution flag is set whenever collecting is active, even when no
                    ' path-line command is selected.
                    Me.IsExecutionInProgress = True
                    If Not Me.WSelectedCommandForPathLines Is Nothing Then
                        Me.WCommandPathLineFromCursorList.Add(CmdWrapper)
                    End If

                End If
            Catch _ex As System.Exception
                CustomMessageBox.Show(_ex.Message, sMessageHeader, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

        End Sub

        Dim IsExecutionInProgress As Boolean = True


        ''' <summary>
        ''' Compares each PCD status text with the localised path line messages and switches
        ''' IsPathLinesFromCursorEnabled to match. Without localised strings nothing happens.
        ''' </summary>
        Private Sub OnUpdateStatusMessage(ByVal Msg As String)
            Dim sMessageHeader As String = String.Format("{0} - {1}", ConstClassName, "OnUpdateStatusMessage")

            Try
                If Me.VM_PCD.
                    LocalizedLangStrings IsNot Nothing Then
                    Dim localized_PathLinesCreatedMessage =
                        Me.VM_PCD.LocalizedLangStrings.PathLinesCreatedMessage
                    Dim localized_HideProbePathLinesMessage =
                        Me.VM_PCD.LocalizedLangStrings.HideProbePathLinesMessage
                    ' Exact, case-sensitive comparison with the status text localised by the PCD.
                    If Msg.Equals(localized_PathLinesCreatedMessage) Then
                        Dim sMessage As String = String.Format("{0}   Message = {1}",
                                                               sMessageHeader, Msg)

                        Me.IsPathLinesFromCursorEnabled = True
                    End If
                    If Msg.Equals(localized_HideProbePathLinesMessage) Then
                        Dim sMessage As String = String.Format("{0}   Message = {1}",
                        sMessageHeader, Msg)
                        Me.IsPathLinesFromCursorEnabled = False
                    End If
                End If


            Catch ex As Exception

                CustomMessageBox.Show(ex.Message,
                    sMessageHeader,
                    MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try


        End Sub

        ''' <summary>
        ''' When a routine closes, it schedules the workspace cleanup, resets a non-empty feature
        ''' list at once and raises the UI update request.
        ''' </summary>
        Private Sub EventsPCD_OnClosePartProgram(ByVal PartProg As PCDLRN.PartProgram) Handles EventsPCD.OnClosePartProgram
            Dim sMessageHeader As String = String.Format("{0} - {1}", ConstClassName,
                                                         "EventsPCD_OnClosePartProgram")
            Try
                System.Diagnostics.Trace.WriteLine("PCDEvent - EventsPCD_OnClosePartProgram")
                ' The cleanup waits for the 1-second timer, but the feature list is reset at once.
                Me.DispatcherTimer_UpdateViewOnClosePartProgram.IsEnabled = True
                ' A feature list without entries is not reset.
                If Me.VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder.Count > 0 Then
                    Me.VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder.Reset(True)
                End If
                ' UpdateUserInterface clears this request on a later tick once the feature list
                ' exists.
                Me.DispatcherTimerPCDView.IsUpdateOnUIRequested = True

            Catch ex As Exception
                CustomMessageBox.Show(ex.Message,
                                      sMessageHeader,
                                      MessageBoxButton.OK,
                                      MessageBoxImage.Warning)
            End Try

        End Sub

        Private Sub EventsPCD_OnClosingApplication(
            ByVal UserExit As Boolean, ByVal LockObjectCount As Integer)
            Try
                System.Diagnostics.Trace.WriteLine("PCDEvent - EventsPCD_OnClosePartProgram")
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message,
                 "ViewModel_Workspace - EventsPCD_OnClosingApplication()",
                 MessageBoxButton.OK,
                 MessageBoxImage.Warning)
            End Try

        End Sub

        Private Sub EventsPCD_OnEndExecution(ByVal PartProg As PCDLRN.PartProgram,
                                             ByVal TerminationType As Integer)

        End Sub
#End Region ' ApplicationEvents

    End Class
#End Region ' ApplicationViewModel

End Namespace
