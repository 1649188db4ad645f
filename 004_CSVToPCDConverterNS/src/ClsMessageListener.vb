' Routes application-wide messenger messages to window, dialog, layout and host-status actions, so
' view models can trigger UI work without holding references to windows. The constructor registers
' this instance's own handlers first, then creates helper listener objects that are kept in
' fields. Most handlers find the main window through Application.Current, cast it to Avalon_Window
' and reach the workspace view model or docking manager from there, doing nothing when the cast
' fails. Some messages carry a result back: layout XML or a dialog result is written onto the
' message object, and the sender reads it after the send returns. Task-dialog messages are passed
' to InvokeTaskDialogSafely, which runs the carried delegate on the main window's UI thread.
Imports System.IO
Imports System.Windows
Imports System.Windows.Threading
Imports AvalonDock
Imports AvalonDock.Layout.Serialization
Imports AvalonDock.Presentation.Messages
Imports Common.PCDConnect.Messages
Imports Common.PCDWrapper
Imports Common.WpfCustomControlLib
Imports CSVConverter.Common
Imports CSVToPCDConverter_NS.Messages
Imports CSVToPCDConverter_NS.ViewModel
Imports CSVToPCDConverter_NS.ViewModel.Services
Imports CommunityToolkit.Mvvm.ComponentModel
Imports CommunityToolkit.Mvvm.Messaging
Imports PCDLRN

''' <summary>
''' ObservableRecipient supplies the Messenger property used by every Register call below; its
''' parameterless constructor uses WeakReferenceMessenger.Default, so the handlers stay reachable
''' only while whoever created this instance keeps a reference to it.
''' </summary>
Public Class ClsMessageListener
    'MVVM
    Inherits ObservableRecipient

    ''' <summary>
    ''' Prefix for every trace line and message-box title written by this class, so output can be
    ''' traced back to it.
    ''' </summary>
    Private Const ConstClassName As String = NameOf(ClsMessageListener)

    ' Message listeners
    Private MessageListenerPCDConnect As ClsMessageListenerPCDConnect
    ''' <summary>
    ''' The helper listeners are held in fields so each one lives exactly as long as this instance
    ''' does.
    ''' </summary>
    Private MessageListenerCommonBasisKlassen As ClsMessageListenerCommonBasisKlassen
    Private MessageListenerCommonPCDWrapperPresenter As ClsMessageListenerCommonPCDWrapperPresenter
    ''' <summary>
    ''' Field initializers run before the constructor body, so this helper exists before
    ''' InitializeMessageListeners registers anything or creates the other three.
    ''' </summary>
    Private ReadOnly MessageListenerAvalonDockPresenter As ClsMessageListenerAvalonDockPresenter = New ClsMessageListenerAvalonDockPresenter

    ''' <summary>
    ''' Last command whose host application received keystrokes; the SendKeys handler compares each
    ''' incoming command with this value and sends only when it differs.
    ''' </summary>
    Public Property WSelectedCmd As ClsCommandWrapper

    Sub New()
        ' Order matters: this instance's own handlers are registered before the helper listeners
        ' are constructed.
        InitializeMessageListeners()
    End Sub


    ''' <summary>
    ''' Initialisiert alle Message-Listener-Klassen
    ''' </summary>
    Private Sub InitializeMessageListeners()
        ' Initialisiere MVVM-Messages
        InitMessenger()
        ' Initialisiere TaskDialog-Message
        InitTaskDialogMessenger()
        '
        MessageListenerPCDConnect = New ClsMessageListenerPCDConnect()
        ' Unlike the field initialized above, these helpers are created only after this class's
        ' own registrations are complete.
        MessageListenerCommonBasisKlassen = New ClsMessageListenerCommonBasisKlassen()
        MessageListenerCommonPCDWrapperPresenter = New ClsMessageListenerCommonPCDWrapperPresenter()
    End Sub

    ''' <summary>
    ''' Zeigt einen TaskDialog mit strukturierter Fehlerbehandlung
    ''' </summary>
    ''' <param name="taskDialogDelegate">Der auszuführende TaskDialog-Delegate mit signatur (ViewModel_CSVFeatures)</param>
    ''' <param name="args">Die Argumente für den TaskDialog</param>
    ''' <remarks>
    ''' Fängt Fehler ab und gibt sie in Debug-Trace aus, ohne UI zu blockieren
    ''' TaskDialogs sind UI-Elemente und müssen auf dem UI-Thread laufen bei TaskDialog
    ''' </remarks>
    Private Sub InvokeTaskDialogSafely(taskDialogDelegate As [Delegate], args As Object())
        ' Runs the delegate carried by a task-dialog message, passing args as its parameter list
        ' (here always one CSV features presenter). It runs directly when already on the main
        ' window's thread and otherwise marshals through that window's dispatcher. Any failure,
        ' including one thrown inside the dialog, is caught here and never returns to the message
        ' sender.
        Try
            ' MainWindow ist der Owner des Dialogs benötigt, wird für Dispatcher benötigt (Treffer mit InvalidOperationException: Der Aufrufer hat keinen Zugriff auf dieses Objekt, da unterschiedliche Threads auf diese zugreifen)
            Dim mainWindow As Avalon_Window = TryCast(Application.Current?.MainWindow, Avalon_Window)
            ' With no Avalon_Window as main window, for example during startup or shutdown, the
            ' dialog is dropped and only a trace line is written.
            If mainWindow Is Nothing Then
                Trace.WriteLine($"{ConstClassName}: MainWindow ist Nothing - TaskDialog kann nicht angezeigt werden")
                Return
            End If

            ' CheckAccess is true on the dispatcher's own thread. There DynamicInvoke runs the
            ' delegate inline and skips a null delegate silently. Off that thread,
            ' Dispatcher.Invoke blocks until the delegate finishes, and a null delegate makes it
            ' throw, which the catch below reports.
            If mainWindow.Dispatcher.CheckAccess() Then
                ' auf UI-Thread
                taskDialogDelegate?.DynamicInvoke(args)
            Else
                ' schaltet zur GUI um
                mainWindow.Dispatcher.Invoke(taskDialogDelegate, args)
            End If

        Catch ex As Exception
            ' Exceptions raised inside the delegate reach this point wrapped: DynamicInvoke wraps
            ' them in a TargetInvocationException, so ex.Message may describe the wrapper rather
            ' than the inner cause.
            Trace.WriteLine($"{ConstClassName}: Fehler beim Anzeigen des TaskDialogs: {ex.Message}")
            ' BeginInvoke only queues the error box on the application dispatcher, so the thread
            ' that hit the error continues at once; the null-conditional calls mean nothing is
            ' shown when there is no current application.
            Application.Current?.Dispatcher?.BeginInvoke(New Action(Sub() CustomMessageBox.Show(ex.Message, "TaskDialog Error", MessageBoxButton.OK, MessageBoxImage.Error)))
        End Try
    End Sub

    ''' <summary>
    ''' Initialisiert die MVVM-Messaging-Empfänger
    ''' </summary>
    ''' <remarks>
    ''' App-spezifische Message-Handler (PP-Connection, PCD-Commands, etc.)
    ''' </remarks>
    Private Sub InitMessenger()
        ' Auto Insert Moves starten
        Messenger.Register(Of AutoInsertMovesInProgress)(Me,
                      Sub(r, m)
                          ' Sets the status text on the Application object reachable from the
                          ' message's command, so the progress text appears in that application
                          ' rather than in this window.
                          m.Cmd.Application.StatusBar = "Auto Insert Moves from CSV Converter - Please wait..."
                          PresenterServices.PumpEvents()
                      End Sub)
        ' Auto Insert Moves done
        Messenger.Register(Of AutoInsertMovesReady)(Me,
                      Sub(r, m)
                          m.Cmd.Application.StatusBar = "Auto Insert Moves - Done"
                          PresenterServices.PumpEvents()
                      End Sub)
        ' OK-Statements/Statusbar-Meldungen
        Messenger.Register(Of SentStatusbarMessage)(Me,
                                                        Sub(r, m)
                                                            ' Only the title is built here; the handler does no
                                                            ' other work with the message, and the title is used
                                                            ' solely if the call below throws.
                                                            Dim CurrentMSGTitle As String = ConstClassName & " - " & "SentStatusbarMessage"
                                                            Try
                                                                PresenterServices.PumpEvents()
                                                            Catch ex As Exception
                                                                CustomMessageBox.Show(ex.Message, CurrentMSGTitle)
                                                            End Try
                                                        End Sub)
        '
        ' Cursor sichtbar machen
        Messenger.Register(Of SwitchCursor)(Me,
                                    Sub(r, m)
                                        ' Sets the cursor on whatever the main window is, without
                                        ' the Avalon_Window cast used elsewhere; a message
                                        ' arriving with no main window throws here, and no handler
                                        ' catches it.
                                        Application.Current.MainWindow.Cursor = m.Cursor
                                        PresenterServices.PumpEvents()
                                    End Sub)

        '
        ' Start: Layout Serialization
        ' LAYOUT_LOAD_MESSAGE
        Messenger.Register(Of LayoutLoadMessage)(Me,
                                                       Sub(r, m)
                                                           ' Restores the docking layout from the XML text
                                                           ' carried by the message. The main flow is: find the
                                                           ' docking manager, deserialize with UpdateLayout
                                                           ' mapping each content ID to a view model, delete
                                                           ' the layout file on failure, and always refresh the
                                                           ' workspace view in Finally.
                                                           Dim methodName = $"{ConstClassName} - {NameOf(LayoutLoadMessage)}"
                                                           ' The length shows -1 when the XML string is
                                                           ' Nothing, separating a missing layout from an empty
                                                           ' one (length 0).
                                                           Trace.WriteLine($"[#2500] {methodName} >> ENTER LayoutFileName={m.LayoutFileName}, LayoutXmlString.Length={If(m.LayoutXmlString Is Nothing, -1, m.LayoutXmlString.Length)}")
                                                           Dim mainWindow As Avalon_Window
                                                           Dim DockingManager As DockingManager = Nothing
                                                           Try
                                                               ' This cast has no null-conditional on
                                                               ' Application.Current, so a missing application
                                                               ' throws and ends in the outer catch with a warning
                                                               ' box.
                                                               mainWindow = TryCast(Application.Current.MainWindow, Avalon_Window)

                                                               If mainWindow IsNot Nothing Then
                                                                   ' indirekten Zugriff via Window zum DockingManager
                                                                   DockingManager = mainWindow.UcXCTDockingManager._DockingManagerName

                                                                   ' When no docking manager is found, nothing is
                                                                   ' deserialized, and Finally skips the workspace
                                                                   ' refresh as well.
                                                                   If DockingManager IsNot Nothing Then
                                                                       ' XCT-Layout aus der Datei einlesen
                                                                       Dim Reader As StringReader = New StringReader(m.LayoutXmlString)
                                                                       ' XCT-Layout anwenden
                                                                       Dim xmlSerializer As XmlLayoutSerializer = New XmlLayoutSerializer(DockingManager)

                                                                       ' The callback fires once for each content element
                                                                       ' read from the XML and supplies the view model that
                                                                       ' element will show; see UpdateLayout.
                                                                       AddHandler xmlSerializer.LayoutSerializationCallback, Sub(a0, a1) UpdateLayout(a0, a1)

                                                                       Try
                                                                           Trace.WriteLine($"[#2500] {methodName} - Deserialize layout")
                                                                           ' The reader is created before this inner Try, so a
                                                                           ' Nothing XML string makes the StringReader
                                                                           ' constructor throw, which lands in the outer catch
                                                                           ' (warning box) instead of the file-deleting branch
                                                                           ' below.
                                                                           xmlSerializer.Deserialize(Reader)
                                                                           Trace.WriteLine($"[#2500] {methodName} - Deserialize OK")

                                                                       Catch ex As Exception
                                                                           Trace.WriteLine($"[#2500] {methodName} - Deserialize FAILED: {ex.Message}")
                                                                           If Debugger.IsAttached Then Debugger.Break()
                                                                           ' The reader is closed only on this failure path; on
                                                                           ' success it is left for the garbage collector.
                                                                           Reader.Close()
                                                                           ' Layout-File löschen und Schrott weg...
                                                                           Dim layoutFile As FileInfo = New FileInfo(m.LayoutFileName)
                                                                           If layoutFile.Exists Then layoutFile.Delete
                                                                           Trace.WriteLine($"{methodName} Error : """"{ex.Message}""""  LayoutFileName = {m.LayoutFileName}")
                                                                       End Try
                                                                   End If
                                                               End If
                                                           Catch ex As Exception
                                                               Trace.WriteLine($"[#2500] {methodName} EXCEPTION outer: {ex}")
                                                               CustomMessageBox.Show($"{ex.Message}{Environment.NewLine}{Environment.NewLine}{m.LayoutFileName}", methodName, MessageBoxButton.OK, MessageBoxImage.Warning)
                                                           Finally
                                                               'Windows-Collection nach Content-IDs durchsuchen und View Properties setzen
                                                               If DockingManager IsNot Nothing Then
                                                                   ' The workspace view model is taken from the docking
                                                                   ' manager's DataContext, not from the window, and
                                                                   ' the view is refreshed after both success and
                                                                   ' failure, so panes get their view properties even
                                                                   ' when the saved layout was thrown away.
                                                                   Dim WorkSpacePresenter As ViewModel_Workspace = TryCast(CType(DockingManager, FrameworkElement).DataContext, ViewModel_Workspace)
                                                                   Trace.WriteLine($"[#2500] {methodName} - calling UpdateWorkspaceView() from Finally, WorkSpacePresenter={WorkSpacePresenter IsNot Nothing}")
                                                                   WorkSpacePresenter?.UpdateWorkspaceView()
                                                               End If
                                                               Trace.WriteLine($"[#2500] {methodName} << LEAVE")
                                                           End Try
                                                       End Sub)
        ' GET_XML_LAYOUT_STRING_MESSAGE
        Messenger.Register(Of GetXmlLayoutStringMessage)(Me,
                                                      Sub(r, m)
                                                          ' Request-and-reply message: the sender reads
                                                          ' LayoutXmlString after the send returns, because
                                                          ' the messenger calls this handler synchronously.
                                                          Dim CurrentMSGTitle As String = ConstClassName & " - " & NameOf(GetXmlLayoutStringMessage)
                                                          Try
                                                              Dim mainWindow As Avalon_Window = TryCast(Application.Current.MainWindow, Avalon_Window)
                                                              Dim DockingManager As DockingManager = Nothing

                                                              If mainWindow IsNot Nothing Then
                                                                  ' indirekten Zugriff via Window zum DockingManager
                                                                  DockingManager = mainWindow.UcXCTDockingManager._DockingManagerName

                                                                  If DockingManager IsNot Nothing Then
                                                                      ' XCT-Layout in einen String schreiben
                                                                      Dim strWriter As New StringWriter
                                                                      ' Serializes the docking manager's current layout
                                                                      ' into an in-memory string; no file is touched here.
                                                                      Dim Serializer As XmlLayoutSerializer = New XmlLayoutSerializer(DockingManager)
                                                                      Serializer.Serialize(strWriter)
                                                                      ' Without a main window or docking manager this line
                                                                      ' is never reached, and the sender sees whatever
                                                                      ' LayoutXmlString held before the send, possibly
                                                                      ' Nothing.
                                                                      m.LayoutXmlString = strWriter.ToString
                                                                  End If
                                                              End If
                                                          Catch ex As Exception
                                                              CustomMessageBox.Show(ex.Message, CurrentMSGTitle)
                                                          End Try
                                                      End Sub)
        ' LAYOUT_RESET_MESSAGE
        Messenger.Register(Of LayoutResetMessage)(Me,
                                                           Sub(r, m)
                                                               ' The reset handler does not read or delete the
                                                               ' layout file; LayoutFileName is only traced, and
                                                               ' the reset consists of refreshing the workspace
                                                               ' view.
                                                               Dim methodName As String = $"{ConstClassName} - {NameOf(LayoutResetMessage)}"
                                                               Try
                                                                   Trace.WriteLine($"[#2500] {methodName} >> ENTER LayoutFileName='{m.LayoutFileName}'")
                                                                   Dim mainWindow As Avalon_Window = TryCast(Application.Current?.MainWindow, Avalon_Window)
                                                                   If mainWindow Is Nothing Then
                                                                       Trace.WriteLine($"[#2500] {methodName} - MainWindow ist Nothing")
                                                                       Exit Sub
                                                                   End If

                                                                   ' Here the workspace view model comes from the main
                                                                   ' window's DataContext, while the load handler reads
                                                                   ' it from the docking manager's DataContext.
                                                                   Dim WorkSpacePresenter As ViewModel_Workspace = TryCast(CType(mainWindow, FrameworkElement).DataContext, ViewModel_Workspace)
                                                                   If WorkSpacePresenter Is Nothing Then
                                                                       Trace.WriteLine($"[#2500] {methodName} - WorkSpacePresenter ist Nothing")
                                                                       Exit Sub
                                                                   End If

                                                                   ' The same refresh the load handler performs in its
                                                                   ' Finally block, here done without deserializing a
                                                                   ' layout first.
                                                                   WorkSpacePresenter.UpdateWorkspaceView()
                                                               Catch ex As Exception
                                                                   CustomMessageBox.Show(ex.Message, methodName)
                                                               Finally
                                                                   Trace.WriteLine($"[#2500] {methodName} << LEAVE")
                                                               End Try
                                                           End Sub)
        '
        '
        ' Ende: Layout Serialization
        '
        '
        ' PPHasChanged - Connect to PCD Session
        Messenger.Register(Of PPHasChangedMessage)(Me,
                                                        Sub(r, m)
                                                            ' Marks the CSV features view model as needing a
                                                            ' full re-verification whenever the message reports
                                                            ' a change.
                                                            Dim CurrentMSGTitle As String = ConstClassName & " - " & NameOf(PPHasChangedMessage)
                                                            Try
                                                                Dim mainWindow As Avalon_Window = TryCast(Application.Current.MainWindow, Avalon_Window)

                                                                If mainWindow Is Nothing Then Exit Sub

                                                                Dim WS_VM As ViewModel_Workspace = TryCast(CType(mainWindow, FrameworkElement).DataContext, ViewModel_Workspace)

                                                                If WS_VM Is Nothing Then Exit Sub

                                                                ' A workspace may have no CSV features view model
                                                                ' yet; in that case the message is ignored.
                                                                Dim VMCSVFeatures As ViewModel_CSVFeatures = WS_VM.VM_CSVFeatures

                                                                If VMCSVFeatures IsNot Nothing Then
                                                                    ' Only True changes state here: a False message
                                                                    ' never clears IsVerifyAllNecessary, so once set it
                                                                    ' stays set until other code resets it.
                                                                    If m.HasChanged Then
                                                                        VMCSVFeatures.IsVerifyAllNecessary = True
                                                                    End If
                                                                End If
                                                            Catch ex As Exception
                                                                CustomMessageBox.Show($"{ex.Message}{Environment.NewLine}{Environment.NewLine} IsConnected = {m.HasChanged}", CurrentMSGTitle)
                                                            End Try
                                                        End Sub)

        ' UpdateMainActivityMessage
        Messenger.Register(Of UpdateMainActivity)(Me,
                                                        Sub(r, m)

                                                        End Sub)
        '
        ' SendKeys in die Vermessungsstrategie-Ansicht
        Messenger.Register(Of SendKeys)(Me,
                Sub(r, m)
                    Dim CurrentMSGTitle As String = ConstClassName & " - " & NameOf(InitMessenger) & " (" & NameOf(SendKeys) & ")"
                    Try
                        ' Sends keystrokes to the host application of the command carried by the
                        ' message.
                        Dim KeysToSend As String = m.Keys

                        ' A repeated message for the same command does nothing. The first message
                        ' always passes, because WSelectedCmd starts as Nothing and
                        ' Equals(Nothing) is False. A message whose WCmd is Nothing throws
                        ' NullReferenceException here, which is reported in the catch.
                        If Not m.WCmd.Equals(WSelectedCmd) Then
                            WSelectedCmd = m.WCmd
                            ' The target application is activated first, because SendKeys delivers
                            ' keystrokes to whichever window currently has focus.
                            WSelectedCmd.Application.SetActive()
                            ' SendWait returns only after the keystrokes have been processed, so
                            ' the events pumped next see their effect.
                            System.Windows.Forms.SendKeys.SendWait(KeysToSend)
                            PresenterServices.PumpEvents()
                        End If
                    Catch ex As Exception
                        CustomMessageBox.Show(ex.Message, CurrentMSGTitle)
                    End Try
                End Sub)
        '
        Messenger.Register(Of CloseApplicationMessage)(Me,
                Sub(r, m)
                    ' Closing the main window goes through its normal Close path; without an
                    ' Avalon_Window main window the request is silently ignored.
                    Dim CurrentMSGTitle As String = ConstClassName & " - " & NameOf(InitMessenger) & " (" & NameOf(CloseApplicationMessage) & ")"
                    Try
                        Dim mainWindow As Avalon_Window = TryCast(Application.Current.MainWindow, Avalon_Window)
                        mainWindow?.Close()
                    Catch ex As Exception
                        CustomMessageBox.Show(ex.Message, CurrentMSGTitle)
                    End Try
                End Sub)
        '
        Messenger.Register(Of SwitchLanguageMessage)(Me,
                Sub(r, msg)
                    ' Switches the culture to the one in the message; a failure is reported in a
                    ' box instead of reaching the sender.
                    Dim CurrentMSGTitle As String = ConstClassName & " - " & NameOf(InitMessenger) & " (" & NameOf(SwitchLanguageMessage) & ")"
                    Try
                        Application.ChangeCulture(msg.CultureInfo)
                    Catch ex As Exception
                        CustomMessageBox.Show(ex.Message, CurrentMSGTitle)
                    End Try
                End Sub)

        'Den Warnhinweis "Operation wurde abgebrochen" schließen
        Messenger.Register(Of CloseDialogOperationWillCancelMessage)(Me,
                Sub(r, msg)
                    ' Closing clears the reference, so a second close message finds Nothing and
                    ' does nothing.
                    OperationWasCancelledDialog?.Close()
                    OperationWasCancelledDialog = Nothing
                End Sub)

        'Den Warnhinweis "Operation wurde abgebrochen" anzeigen
        Messenger.Register(Of OpenDialogOperationWillCancelMessage)(Me,
                Sub(r, msg)
                    ' The dialog is modeless and topmost, so it stays visible while work
                    ' continues. Only the newest instance is referenced: a second open message
                    ' replaces the reference, and the close message then reaches only that newest
                    ' dialog.
                    OperationWasCancelledDialog = New Window_OperationWasCancelledDialog With {
                    .DataContext = msg.WorkspaceView,
                    .Topmost = True
                }
                    OperationWasCancelledDialog.Show()
                End Sub)

        'Fenster Prüfprotokollkopf (Meta-Daten der Einmessung)
        Messenger.Register(Of OpenWindowCSVFileHeader)(Me,
                Sub(r, msg)
                    ' Storing the window on the message lets the sender and its view model reach
                    ' it, for example to send CloseWindowMessage with it later. Owner ties the
                    ' dialog to the main window.
                    msg.Window = New Window_CSVFileHeader(msg.CSVFeaturesPresenter) With {
                    .Topmost = True,
                    .Owner = Application.Current.MainWindow
                }
                    ' ShowDialog blocks this handler, and therefore the sender's send call, until
                    ' the window closes; the sender then reads DialogResult (a nullable Boolean)
                    ' from the message.
                    msg.DialogResult = msg.Window.ShowDialog()
                End Sub)

        'Fenster: CSV-Datei Export
        Messenger.Register(Of OpenDialogFeaturesCouldNotBeWrittenMessage)(Me,
                Sub(r, msg)
                    ' Without an Avalon_Window main window no dialog is shown and DialogResult
                    ' keeps its previous value.
                    Dim mainWindow As Avalon_Window = TryCast(Application.Current.MainWindow, Avalon_Window)
                    If mainWindow Is Nothing Then Exit Sub

                    ' Modal and owned by the main window; the presenter from the message becomes
                    ' the binding source for the dialog.
                    Dim dlg As New Window_FeaturesCouldNotBeWritten With {
                .DataContext = msg.FeaturesCouldNotBeWrittenPresenter,
                .Owner = mainWindow
            }
                    msg.DialogResult = dlg.ShowDialog()
                End Sub)

        Messenger.Register(Of CloseDialogFeaturesCouldNotBeWrittenMessage)(Me,
                Sub(r, msg)
                    ' The dialog is found by type among the application's open windows, not from a
                    ' stored reference. SingleOrDefault gives Nothing when none is open, so close
                    ' does nothing, and throws if two are open at once.
                    Dim dlg As Window_FeaturesCouldNotBeWritten = Application.Current.Windows.OfType(Of Window_FeaturesCouldNotBeWritten)().SingleOrDefault()
                    dlg?.Close()
                End Sub)

        ' CloseWindowMessage (wenn Prüfprotokollkopf mit Ok oder Abbrechen bestätigt wird)
        Messenger.Register(Of CloseWindowMessage)(Me,
                Sub(r, msg)
                    ' Closes the exact window carried by the message; there is no null check, so a
                    ' message without a window throws to the sender.
                    msg.WindowToClose.Close()
                End Sub)
    End Sub

    ''' <summary>
    ''' Registriert alle TaskDialog-Messages
    ''' </summary>
    ''' <remarks>
    ''' Alle TaskDialog-Messages in einer Methode konzentriert für bessere Übersicht
    ''' </remarks>
    Private Sub InitTaskDialogMessenger()

        ' Each registration below forwards one delegate from the object carried by the message to
        ' InvokeTaskDialogSafely, with the CSV features presenter as the only argument.
        ' Registering the same message type twice for this recipient would make the messenger
        ' throw, so each type appears once in this method.
        Messenger.Register(Of OpenBMWIppFileOrFolderTaskDialog)(Me,
            Sub(r, msg)
                ' The delegate is read from the message when the message arrives, so its owning
                ' object must already be set on the message.
                InvokeTaskDialogSafely(msg.ExportToBMWIpp.DelegateOpenBMWIppFileOrFolder, New Object() {msg.CSVFeaturesPresenter})
            End Sub)

        ' Same pattern as above: the message names which export object supplies the delegate, and
        ' errors are traced and shown by InvokeTaskDialogSafely.
        Messenger.Register(Of OpenBMWIppDMSFileOrFolderTaskDialog)(Me,
            Sub(r, msg)
                InvokeTaskDialogSafely(msg.ExportToBMWIppDMS.DelegateOpenFileOrFolder, New Object() {msg.CSVFeaturesPresenter})
            End Sub)

        Messenger.Register(Of OpenXYZFolderTaskDialog)(Me,
               Sub(r, msg)
                   InvokeTaskDialogSafely(msg.ExportToXYZFiles.DelegateOpenXYZFolder, New Object() {msg.CSVFeaturesPresenter})
               End Sub)

        Messenger.Register(Of OpenDCA3PlusFileOrFolderTaskDialog)(Me,
                Sub(r, msg)
                    InvokeTaskDialogSafely(msg.ExportToDCA3Plus.DelegateOpenFileOrFolder, New Object() {msg.CSVFeaturesPresenter})
                End Sub)

        Messenger.Register(Of OpenDelegateRMEASFeatureMissingTaskDialog)(Me,
                 Sub(r, msg)
                     InvokeTaskDialogSafely(msg.WritePCDCommands.DelegateRMEASFeatureMissing, New Object() {msg.CSVFeaturesPresenter})
                 End Sub)

        Messenger.Register(Of OpenDelegateCircularRMEASTaskDialog)(Me,
                Sub(r, msg)
                    InvokeTaskDialogSafely(msg.WritePCDCommands.DelegateCircularRMEAS, New Object() {msg.CSVFeaturesPresenter})
                End Sub)

        Messenger.Register(Of OpenDelegateInsertionPointForDimensionIsAboveFeatureTaskDialog)(Me,
                Sub(r, msg)
                    InvokeTaskDialogSafely(msg.WritePCDCommands.DelegateInsertionPointForDimensionIsAboveFeatureTaskDialog,
                                           New Object() {msg.CSVFeaturesPresenter})
                End Sub)

        Messenger.Register(Of OpenDelegateOpenRMEASTaskDialog)(Me,
                Sub(r, msg)
                    InvokeTaskDialogSafely(msg.WritePCDCommands.DelegateOpenRMEASTaskDialog, New Object() {msg.CSVFeaturesPresenter})
                End Sub)

        Messenger.Register(Of OpenDelegateUnsupportedLaserFeaturesTaskDialog)(Me,
                  Sub(r, msg)
                      InvokeTaskDialogSafely(msg.WritePCDCommands.DelegateUnsupportedLaserFeaturesTaskDialog, New Object() {msg.CSVFeaturesPresenter})
                  End Sub)

        Messenger.Register(Of OpenDelegateUnsupportedTaktileSpaghettiCodedFeaturesTaskDialog)(Me,
                 Sub(r, msg)
                     InvokeTaskDialogSafely(msg.WritePCDCommands.DelegateUnsupportedTaktileSpaghettiCodedFeaturesTaskDialog,
                                            New Object() {msg.CSVFeaturesPresenter})
                 End Sub)

        Messenger.Register(Of OpenDelegateUnsupportedBKFeaturesTaskDialog)(Me,
                Sub(r, msg)
                    InvokeTaskDialogSafely(msg.WritePCDCommands.DelegateUnsupportedBKFeaturesTaskDialog, New Object() {msg.CSVFeaturesPresenter})
                End Sub)

        Messenger.Register(Of OpenDelegateUnsupportedStandardPartsFoundTaskDialog)(Me,
                 Sub(r, msg)
                     ' Unlike its neighbours, this handler and the next call Dispatcher.Invoke
                     ' directly without the CheckAccess branch. On the UI thread,
                     ' Dispatcher.Invoke runs the delegate inline; a missing main window skips it
                     ' silently; errors appear in a box titled with the message type.
                     Dim CurrentMSGTitle As String = ConstClassName & " - " & NameOf(InitMessenger) & " (" & NameOf(OpenDelegateUnsupportedStandardPartsFoundTaskDialog) & ")"
                     Try
                         Dim mainWindow As Avalon_Window = TryCast(Application.Current.MainWindow, Avalon_Window)
                         ' The delegate and its argument come from the message exactly as in the
                         ' other task-dialog handlers; only the dispatch and error reporting
                         ' differ.
                         mainWindow?.Dispatcher.Invoke(msg.WritePCDCommands.DelegateUnsupportedStandardPartsFoundTaskDialog, New Object() {msg.CSVFeaturesPresenter})
                     Catch ex As Exception
                         CustomMessageBox.Show(ex.Message, CurrentMSGTitle)
                     End Try
                 End Sub)

        Messenger.Register(Of OpenDelegateUnsupportedFeaturesForFlipOperationTaskDialog)(Me,
                 Sub(r, msg)
                     Dim CurrentMSGTitle As String = ConstClassName & " - " & NameOf(InitMessenger) & " (" & NameOf(OpenDelegateUnsupportedFeaturesForFlipOperationTaskDialog) & ")"
                     Try
                         Dim mainWindow As Avalon_Window = TryCast(Application.Current.MainWindow, Avalon_Window)
                         mainWindow?.Dispatcher.Invoke(msg.FeaturesAndOperationsPresenter.DelegateUnsupportedFeaturesForFlipOperationTaskDialog, New Object() {msg.CSVFeaturesPresenter})
                     Catch ex As Exception
                         CustomMessageBox.Show(ex.Message, CurrentMSGTitle)
                     End Try
                 End Sub)

        Messenger.Register(Of OpenFeatureExistsAlreadyTaskDialog)(Me,
                Sub(r, msg)
                    ' A Nothing presenter also fails the check through the null-conditional, so
                    ' the dialog is skipped. Errors here are only traced and never shown in a box,
                    ' in addition to the handling inside InvokeTaskDialogSafely.
                    Try
                        ' wenn CSVFeaturesPresenter ausgeblendet wurde, dann bestehen die Referenzen zum CSVPresenter nicht mehr
                        If msg.CSVFeaturesPresenter?.MainWindow IsNot Nothing Then
                            InvokeTaskDialogSafely(msg.CommandWasAdded.DelegateOpenFeatureExistsAlreadyTaskDialog, New Object() {msg.CSVFeaturesPresenter})
                        End If
                    Catch ex As Exception
                        Trace.WriteLine($"{ConstClassName}: Fehler in OpenFeatureExistsAlreadyTaskDialog: {ex.Message}")
                    End Try
                End Sub)
    End Sub

    ''' <summary>
    ''' Initialisiert die PCDConnect-Messages
    ''' </summary>
    Private Sub InitPCDConnectMessenger()

        Messenger.Register(Of OpenBMWIppFileOrFolderTaskDialog)(Me,
                Sub(r, msg)
                    Dim CurrentMSGTitle As String = ConstClassName & " - " & NameOf(InitMessenger) & " (" & NameOf(OpenBMWIppFileOrFolderTaskDialog) & ")"
                    Try
                        Dim mainWindow As Avalon_Window = TryCast(Application.Current.MainWindow, Avalon_Window)
                        mainWindow?.Dispatcher.Invoke(msg.ExportToBMWIpp.DelegateOpenBMWIppFileOrFolder, New Object() {msg.CSVFeaturesPresenter})
                    Catch ex As Exception
                        CustomMessageBox.Show(ex.Message, CurrentMSGTitle)
                    End Try
                End Sub)

        Messenger.Register(Of OpenXYZFolderTaskDialog)(Me,
                Sub(r, msg)
                    Dim CurrentMSGTitle As String = ConstClassName & " - " & NameOf(InitMessenger) & " (" & NameOf(OpenXYZFolderTaskDialog) & ")"
                    Try
                        Dim mainWindow As Avalon_Window = TryCast(Application.Current.MainWindow, Avalon_Window)
                        mainWindow?.Dispatcher.Invoke(msg.ExportToXYZFiles.DelegateOpenXYZFolder, New Object() {msg.CSVFeaturesPresenter})
                    Catch ex As Exception
                        CustomMessageBox.Show(ex.Message, CurrentMSGTitle)
                    End Try
                End Sub)

        Messenger.Register(Of OpenDCA3PlusFileOrFolderTaskDialog)(Me,
                Sub(r, msg)
                    Dim CurrentMSGTitle As String = ConstClassName & " - " & NameOf(InitMessenger) & " (" & NameOf(OpenDCA3PlusFileOrFolderTaskDialog) & ")"
                    Try
                        Dim mainWindow As Avalon_Window = TryCast(Application.Current.MainWindow, Avalon_Window)
                        mainWindow?.Dispatcher.Invoke(msg.ExportToDCA3Plus.DelegateOpenFileOrFolder, New Object() {msg.CSVFeaturesPresenter})
                    Catch ex As Exception
                        CustomMessageBox.Show(ex.Message, CurrentMSGTitle)
                    End Try
                End Sub)

        Messenger.Register(Of OpenDelegateRMEASFeatureMissingTaskDialog)(Me,
                Sub(r, msg)
                    Dim CurrentMSGTitle As String = ConstClassName & " - " & NameOf(InitMessenger) & " (" & NameOf(OpenDelegateRMEASFeatureMissingTaskDialog) & ")"
                    Try
                        Dim mainWindow As Avalon_Window = TryCast(Application.Current.MainWindow, Avalon_Window)
                        mainWindow?.Dispatcher.Invoke(msg.WritePCDCommands.DelegateRMEASFeatureMissing, New Object() {msg.CSVFeaturesPresenter})
                    Catch ex As Exception
                        CustomMessageBox.Show(ex.Message, CurrentMSGTitle)
                    End Try
                End Sub)

        Messenger.Register(Of OpenDelegateCircularRMEASTaskDialog)(Me,
                Sub(r, msg)
                    Dim CurrentMSGTitle As String = ConstClassName & " - " & NameOf(InitMessenger) & " (" & NameOf(OpenDelegateCircularRMEASTaskDialog) & ")"
                    Try
                        Dim mainWindow As Avalon_Window = TryCast(Application.Current.MainWindow, Avalon_Window)
                        mainWindow?.Dispatcher.Invoke(msg.WritePCDCommands.DelegateCircularRMEAS, New Object() {msg.CSVFeaturesPresenter})
                    Catch ex As Exception
                        CustomMessageBox.Show(ex.Message, CurrentMSGTitle)
                    End Try
                End Sub)

        Messenger.Register(Of OpenDelegateInsertionPointForDimensionIsAboveFeatureTaskDialog)(Me,
                Sub(r, msg)
                    Dim CurrentMSGTitle As String = ConstClassName & " - " & NameOf(InitMessenger) & " (" & NameOf(OpenDelegateInsertionPointForDimensionIsAboveFeatureTaskDialog) & ")"
                    Try
                        Dim mainWindow As Avalon_Window = TryCast(Application.Current.MainWindow, Avalon_Window)
                        mainWindow?.Dispatcher.Invoke(msg.WritePCDCommands.DelegateInsertionPointForDimensionIsAboveFeatureTaskDialog, New Object() {msg.CSVFeaturesPresenter})
                    Catch ex As Exception
                        CustomMessageBox.Show(ex.Message, CurrentMSGTitle)
                    End Try
                End Sub)

        Messenger.Register(Of OpenDelegateOpenRMEASTaskDialog)(Me,
                Sub(r, msg)
                    Dim CurrentMSGTitle As String = ConstClassName & " - " & NameOf(InitMessenger) & " (" & NameOf(OpenDelegateOpenRMEASTaskDialog) & ")"
                    Try
                        Dim mainWindow As Avalon_Window = TryCast(Application.Current.MainWindow, Avalon_Window)
                        mainWindow?.Dispatcher.Invoke(msg.WritePCDCommands.DelegateOpenRMEASTaskDialog, New Object() {msg.CSVFeaturesPresenter})
                    Catch ex As Exception
                        CustomMessageBox.Show(ex.Message, CurrentMSGTitle)
                    End Try
                End Sub)

        Messenger.Register(Of OpenDelegateUnsupportedLaserFeaturesTaskDialog)(Me,
                Sub(r, msg)
                    Dim CurrentMSGTitle As String = ConstClassName & " - " & NameOf(InitMessenger) & " (" & NameOf(OpenDelegateUnsupportedLaserFeaturesTaskDialog) & ")"
                    Try
                        Dim mainWindow As Avalon_Window = TryCast(Application.Current.MainWindow, Avalon_Window)
                        mainWindow?.Dispatcher.Invoke(msg.WritePCDCommands.DelegateUnsupportedLaserFeaturesTaskDialog, New Object() {msg.CSVFeaturesPresenter})
                    Catch ex As Exception
                        CustomMessageBox.Show(ex.Message, CurrentMSGTitle)
                    End Try
                End Sub)

        Messenger.Register(Of OpenDelegateUnsupportedTaktileSpaghettiCodedFeaturesTaskDialog)(Me,
                Sub(r, msg)
                    Dim CurrentMSGTitle As String = ConstClassName & " - " & NameOf(InitMessenger) & " (" & NameOf(OpenDelegateUnsupportedTaktileSpaghettiCodedFeaturesTaskDialog) & ")"
                    Try
                        Dim mainWindow As Avalon_Window = TryCast(Application.Current.MainWindow, Avalon_Window)
                        mainWindow?.Dispatcher.Invoke(msg.WritePCDCommands.DelegateUnsupportedTaktileSpaghettiCodedFeaturesTaskDialog, New Object() {msg.CSVFeaturesPresenter})
                    Catch ex As Exception
                        CustomMessageBox.Show(ex.Message, CurrentMSGTitle)
                    End Try
                End Sub)

        Messenger.Register(Of OpenDelegateUnsupportedBKFeaturesTaskDialog)(Me,
                Sub(r, msg)
                    Dim CurrentMSGTitle As String = ConstClassName & " - " & NameOf(InitMessenger) & " (" & NameOf(OpenDelegateUnsupportedBKFeaturesTaskDialog) & ")"
                    Try
                        Dim mainWindow As Avalon_Window = TryCast(Application.Current.MainWindow, Avalon_Window)
                        mainWindow?.Dispatcher.Invoke(msg.WritePCDCommands.DelegateUnsupportedBKFeaturesTaskDialog, New Object() {msg.CSVFeaturesPresenter})
                    Catch ex As Exception
                        CustomMessageBox.Show(ex.Message, CurrentMSGTitle)
                    End Try
                End Sub)

        Messenger.Register(Of OpenDelegateUnsupportedStandardPartsFoundTaskDialog)(Me,
                Sub(r, msg)
                    InvokeTaskDialogSafely(msg.WritePCDCommands.DelegateUnsupportedStandardPartsFoundTaskDialog, New Object() {msg.CSVFeaturesPresenter})
                End Sub)

        Messenger.Register(Of OpenDelegateUnsupportedFeaturesForFlipOperationTaskDialog)(Me,
                Sub(r, msg)
                    InvokeTaskDialogSafely(msg.FeaturesAndOperationsPresenter.DelegateUnsupportedFeaturesForFlipOperationTaskDialog, New Object() {msg.CSVFeaturesPresenter})
                End Sub)

        Messenger.Register(Of OpenFeatureExistsAlreadyTaskDialog)(Me,
                Sub(r, msg)
                    Try
                        If msg.CSVFeaturesPresenter?.MainWindow IsNot Nothing Then
                            InvokeTaskDialogSafely(msg.CommandWasAdded.DelegateOpenFeatureExistsAlreadyTaskDialog, New Object() {msg.CSVFeaturesPresenter})
                        End If
                    Catch ex As Exception
                        Trace.WriteLine($"{ConstClassName}: Fehler in OpenFeatureExistsAlreadyTaskDialog: {ex.Message}")
                    End Try
                End Sub)
    End Sub

    ''' <summary>
    ''' Update XCT layout
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="args"></param>
    Private Sub UpdateLayout(sender As XmlLayoutSerializer, args As LayoutSerializationCallbackEventArgs)
        ' Called by XmlLayoutSerializer for each content element during LayoutLoadMessage
        ' handling. It looks up the view model whose ID matches the element's ContentId in the
        ' workspace view model attached to the serializer's docking manager.
        Try
            Dim WorkSpacePresenter As ViewModel_Workspace = TryCast(CType(sender.Manager, FrameworkElement).DataContext, ViewModel_Workspace)
            If WorkSpacePresenter Is Nothing Then Exit Sub

            ' Example: a saved pane with a ContentId the workspace no longer knows yields Nothing
            ' here.
            Dim contentViewModel As AvalonDock.Presentation.AvalonBase.BaseViewModel = WorkSpacePresenter.ContentViewModelFromID(args.Model.ContentId)

            ' Setting Cancel makes the serializer drop that element, so panes without a matching
            ' view model disappear from the restored layout instead of appearing empty.
            If contentViewModel Is Nothing Then args.Cancel = True
            ' Content is assigned even when it is Nothing; in that case Cancel has already removed
            ' the element.
            args.Content = contentViewModel

        Catch ex As Exception
            Dim CurrentMSGTitle As String = ConstClassName & " - " & NameOf(UpdateLayout)
            CustomMessageBox.Show(ex.Message, CurrentMSGTitle)
        End Try
    End Sub

    ''' <summary>
    ''' Bearbeitungsstatus vom TaskDialog wurde geändert
    ''' </summary>
    Public ReadOnly Property BindableProperty() As Boolean
        Get
            ' Constant True, so bindings to this property always see True.
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Holds the modeless dialog shown by OpenDialogOperationWillCancelMessage, so that
    ''' CloseDialogOperationWillCancelMessage can close it. It is Nothing whenever no dialog is
    ''' tracked.
    ''' </summary>
    Private OperationWasCancelledDialog As Window_OperationWasCancelledDialog = Nothing

End Class
