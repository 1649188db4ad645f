' Option Compare Text makes every `=` string comparison in this file case-insensitive, which
' includes the property-name check in MessprogranmPropertyChanged. The partial class holds the
' application's WPF commands, each created on first access and then cached in its backing field.
' Each constructor takes a different parent view model but always ends up holding the same
' ViewModel_CSVFeatures presenter, and the settings, PCD connection, workspace and
' features/operations views are all reached through it. Most CanExecute predicates require an
' accessible measuring program and a non-empty features/operations view. Dialog_SelectionChanged
' reads a file dialog's current selection through its native shell interface and passes the paths
' to a shared ordered file list.
Option Compare Text

Imports System.Runtime.InteropServices
Imports System.Windows
Imports Common.BasisKlassen
Imports Common.CommonEnumerations
Imports Common.EditCompare
Imports Common.Helper.CustomOpenFileDialog
Imports Common.PCDConnect.ViewModel
Imports Common.PCDInfo
Imports Common.PCDWrapper
Imports Common.PCDWrapper.Interface
Imports Common.SerializableCommentClasses
Imports Common.SortDirective
Imports Common.WpfCustomControlLib
Imports CSVToPCDConverter_NS.ViewModel.Services
Imports CSVToPCDConverter_NS.ViewModelEnumParser
Imports Microsoft.Win32

Namespace ViewModel

    Partial Public Class ViewModel_Commands

        Private _Command_WritePCDCommands As AsyncRelayCommand
        ''' <summary>
        ''' Created once with the instance and refilled by Dialog_SelectionChanged each time the
        ''' dialog selection changes, so it reflects the latest complete selection.
        ''' </summary>
        Private ReadOnly _fileList As New OrderedFileList
        Private _Command_CompareTwoExternalInspectionFiles As AsyncRelayCommand
        Private _Command_CompareInternalWithExternalInspectionFile As AsyncRelayCommand(Of Object)

        ''' <summary>
        ''' Handler for a file dialog's selection change. It expects sender to be a
        ''' CommonOpenFileDialog whose base type declares the private field "nativeDialog"; if that
        ''' field does not hold an IFileOpenDlg, TryCast yields Nothing and the handler does
        ''' nothing.
        ''' </summary>
        Private Sub Dialog_SelectionChanged(sender As Object, e As EventArgs)
            Dim commonOFD = TryCast(sender, Microsoft.WindowsAPICodePack.Dialogs.CommonOpenFileDialog)
            ' The lookup is made on BaseType because a private field declared on a base class is
            ' not returned by GetField on the derived type, even with NonPublic and Instance
            ' flags.
            Dim dialog = TryCast(commonOFD.[GetType]().BaseType.GetField("nativeDialog", System.Reflection.BindingFlags.NonPublic Or System.Reflection.BindingFlags.Instance).GetValue(commonOFD), IFileOpenDlg)
            If dialog IsNot Nothing Then
                Dim shellItems As IShellItemArray = Nothing
                Dim count As UInteger = 0

                Dim files As New List(Of String)()
                Dim shellItem As IShellItem = Nothing
                Dim pszString As New IntPtr()

                ' Any exception from the shell calls or from MakeOrder is caught here and ends the
                ' handler silently, so _fileList keeps whatever MakeOrder last produced.
                Try
                    dialog.GetSelectedItems(shellItems)
                    shellItems.GetCount(count)

                    ' Files weren't selected in the order we expected them
                    For i As UInteger = 1 To count
                        ' The loop is 1-based and reads index i - 1 so that an empty selection is
                        ' handled without an unsigned subtraction: with count = 0, "1 To 0" runs
                        ' no iterations. A 0 To count - 1 loop would evaluate 0UI - 1 and
                        ' overflow.
                        shellItems.GetItemAt(i - 1UI, shellItem)
                        ' SIGDN_FILESYSPATH asks for the file-system path; the shell allocates the
                        ' returned string with the COM task allocator and gives back a pointer to
                        ' it.
                        shellItem.GetDisplayName(ShellItemDesignNameOptions.SIGDN_FILESYSPATH, pszString)

                        ' The string is copied into managed memory first and the buffer is freed
                        ' only afterwards; freeing it before the copy would read released memory.
                        Dim filePath As String = Marshal.PtrToStringUni(pszString)
                        Marshal.FreeCoTaskMem(pszString)
                        files.Add(filePath)
                    Next

                    ' The whole list of current paths is passed on every selection change, not
                    ' just the path that was added.
                    _fileList.MakeOrder(files)
                    Trace.WriteLine(_fileList.ToString())
                Catch exp As Exception

                End Try
            End If
        End Sub

        ''' <summary>
        ''' Cached command. Its execute and CanExecute targets live in other parts of this partial
        ''' class.
        ''' </summary>
        Private _Command_ShowMessprogramm As RelayCommand.RelayCommand
        Public ReadOnly Property Command_ShowMessprogramm As RelayCommand.RelayCommand
            Get
                Dim CallerClassAndMemberName = $"{ConstClassName} - {NameOf(Command_ShowMessprogramm)}"

                If _Command_ShowMessprogramm Is Nothing Then _Command_ShowMessprogramm = New RelayCommand.RelayCommand(
                       AddressOf Command_ErstelleMessprogramm,
                       Function() CanExecuteCommand_ShowMessprogramm())
                Return _Command_ShowMessprogramm
            End Get
        End Property

        ''' <summary>
        ''' Set as a side effect each time the CanExecute of Command_EinlesenMessprogrammNeu is
        ''' evaluated; it holds the first entry of MessprogrammeView, or Nothing if there is none.
        ''' </summary>
        Private ActiveMessprogammView As ClsMessprogrammView

        Private _Command_EinlesenMessprogrammNeu As RelayCommand.RelayCommand(Of Boolean)
        ''' <summary>
        ''' The command takes a Boolean parameter. Its CanExecute does more than answer: it also
        ''' refreshes ActiveMessprogammView and can raise IsReadMessprogrammNecessary, so a requery
        ''' alone can change state.
        ''' </summary>
        Public ReadOnly Property Command_EinlesenMessprogrammNeu As RelayCommand.RelayCommand(Of Boolean)
            Get
                If _Command_EinlesenMessprogrammNeu Is Nothing Then _Command_EinlesenMessprogrammNeu = New RelayCommand.RelayCommand(Of Boolean)(
                       Sub(erzwingeEinlesen)
                           ' True forces a full read by marking the next read as the first one.
                           ' False leaves IsReadMessprogrammNecessary as it is.
                           If erzwingeEinlesen Then CSVFeaturesPresenter.IsReadMessprogrammNecessary = True
                           ' This runs after the optional flag assignment above, so a forced
                           ' request is already recorded when the read starts.
                           ReadMessprogrammFile()
                       End Sub,
                       Function(erzwingeEinlesen)
                           ' Worked example: if the program is accessible and the first view has
                           ' HasChange = True, the flag becomes True and the command is enabled.
                           ' If there is no view, or the program is not accessible, the command is
                           ' disabled and the flag is left unchanged.
                           If CSVFeaturesPresenter.VM_PCD.IsPPAccessible Then
                               ActiveMessprogammView = CSVFeaturesPresenter.VM_PCD.MessprogrammeView.FirstOrDefault
                               If ActiveMessprogammView IsNot Nothing Then
                                   If ActiveMessprogammView.HasChange Then CSVFeaturesPresenter.IsReadMessprogrammNecessary = True
                                   Return True
                               End If
                           End If
                           Return False
                       End Function)
                Return _Command_EinlesenMessprogrammNeu
            End Get
        End Property

        Protected _Command_MessprogrammEinlesenUndWrappen As AsyncRelayCommand
        Protected _Command_ChangeManagerMappenCAD As AsyncRelayCommand
        Protected _Command_ChangeManagerVerify As AsyncRelayCommand
        Protected _Command_ChangeManagerUpdate As AsyncRelayCommand

        Private IsFirstRead As Boolean = True


        Protected _Command_VerifyAll As AsyncRelayCommand
        ''' <summary>
        ''' Enabled only when the measuring program is accessible and the features/operations view
        ''' exists and contains at least one entry.
        ''' </summary>
        Public ReadOnly Property Command_VerifyAll As AsyncRelayCommand
            Get
                If _Command_VerifyAll Is Nothing Then
                    _Command_VerifyAll = New AsyncRelayCommand(AddressOf ExecuteCommand_VerifyAllAsync,
                       Function()
                           ' `?.` yields Nothing when VM_FeaturesAndOperationsInExecutionOrder is
                           ' missing, which makes the IsNot Nothing test fail. AndAlso then stops
                           ' before the unguarded `.Count` access. Example: a view with 0 entries
                           ' returns False, and a view with 3 entries returns True when the
                           ' program is accessible.
                           If (CSVFeaturesPresenter.VM_PCD.IsPPAccessible AndAlso CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder?.CollectionView_FeatureAndOperation IsNot Nothing AndAlso CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.CollectionView_FeatureAndOperation.Count > 0) Then Return True Else Return False
                       End Function)
                End If

                Return _Command_VerifyAll
            End Get
        End Property

        Protected _Command_ResetAll As AsyncRelayCommand
        ''' <summary>
        ''' Uses the same enabling rule as Command_VerifyAll, so both commands become available and
        ''' unavailable together.
        ''' </summary>
        Public ReadOnly Property Command_ResetAll As AsyncRelayCommand
            Get
                Dim CallerClassAndMemberName = $"{ConstClassName} - {NameOf(Command_ResetAll)}"

                If _Command_ResetAll Is Nothing Then
                    _Command_ResetAll = New AsyncRelayCommand(AddressOf OnClickExecute_ResetAllAsync,
                       Function()
                           If (CSVFeaturesPresenter.VM_PCD.IsPPAccessible AndAlso CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder?.CollectionView_FeatureAndOperation IsNot Nothing AndAlso CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.CollectionView_FeatureAndOperation.Count > 0) Then Return True Else Return False
                       End Function)
                End If
                Return _Command_ResetAll
            End Get
        End Property

        Protected _Command_VerifyFromWCmds As AsyncRelayCommand
        ''' <summary>
        ''' Shares the Command_VerifyAll enabling rule, and runs OnClickExecute_VerifyFromWCommand
        ''' when executed.
        ''' </summary>
        Public ReadOnly Property Command_VerifyFromWCmds As AsyncRelayCommand
            Get
                Dim CallerClassAndMemberName = $"{ConstClassName} - {NameOf(Command_ResetAll)}"

                If _Command_VerifyFromWCmds Is Nothing Then
                    _Command_VerifyFromWCmds = New AsyncRelayCommand(AddressOf OnClickExecute_VerifyFromWCommand,
                       Function()
                           If (CSVFeaturesPresenter.VM_PCD.IsPPAccessible AndAlso CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder?.CollectionView_FeatureAndOperation IsNot Nothing AndAlso CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.CollectionView_FeatureAndOperation.Count > 0) Then Return True Else Return False
                       End Function)
                End If
                Return _Command_VerifyFromWCmds
            End Get
        End Property

        ''' <summary>
        ''' Overridable hook that copies one measuring-program flag to the presenter. NameOf on a
        ''' member access gives only the member's simple name, so the comparison is against
        ''' "IsAttachedWrappedPPsHaveBeenVerified", and because of Option Compare Text the match
        ''' ignores case.
        ''' </summary>
        Protected Overridable Sub MessprogranmPropertyChanged(_Messprogramm As ClsMessprogramm, _propertyName As String)
            If _propertyName = NameOf(_Messprogramm.IsAttachedWrappedPPsHaveBeenVerified) Then
                CSVFeaturesPresenter.IsAttachedWrappedPPsHaveBeenVerified = _Messprogramm.IsAttachedWrappedPPsHaveBeenVerified
            End If
        End Sub

        ''' <summary>
        ''' Assigned only in the constructors. Every pass-through property and every CanExecute
        ''' predicate below reads through it.
        ''' </summary>
        Private ReadOnly CSVFeaturesPresenter As ViewModel_CSVFeatures
        ''' <summary>
        ''' Only the first constructor assigns this; instances built through the other two
        ''' constructors leave it Nothing.
        ''' </summary>
        Private ReadOnly LCVMarkedFeatureAndOpr As System.Windows.Data.ListCollectionView

        Private ReadOnly SettingsPresenter As ViewModel_Settings

        ''' <summary>
        ''' Shared by all instances. It starts as a ResxLocalizationService and can be replaced
        ''' class-wide.
        ''' </summary>
        Private Shared s_localizationService As ILocalizationService = New ResxLocalizationService()

        ''' <summary>
        ''' A null argument throws before the assignment, so the previously set service stays in
        ''' place.
        ''' </summary>
        Public Shared Sub SetLocalizationService(localizationService As ILocalizationService)
            ArgumentNullException.ThrowIfNull(localizationService, NameOf(localizationService))
            s_localizationService = localizationService
        End Sub

        ''' <summary>
        ''' The parameter is ByRef but is never reassigned. Any exception during setup is shown in a
        ''' message box instead of propagating, so the instance is still created, possibly with some
        ''' fields left Nothing.
        ''' </summary>
        Public Sub New(ByRef VM_CSVFeatures As ViewModel_CSVFeatures)

            Dim CallerClassAndMemberName = $"{NameOf(ClsExportToCoreView)} - Sub New(1)"
            Try
                CSVFeaturesPresenter = VM_CSVFeatures
                ' The presenter is assigned first because the settings presenter is read from it.
                SettingsPresenter = CSVFeaturesPresenter.VM_CSVSettings

                LCVMarkedFeatureAndOpr = CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.CollectionView_MarkedFeatureAndOperation
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, CallerClassAndMemberName, MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try

        End Sub


        Protected i_VM_Funktionsmasse As ViewModel_Funktionsmasse
        ''' <summary>
        ''' Keeps the Funktionsmasse view model in i_VM_Funktionsmasse and reaches the CSV presenter
        ''' through that view model.
        ''' </summary>
        Public Sub New(ByRef VM_Funktionsmasse As ViewModel_Funktionsmasse)

            Dim CallerClassAndMemberName = $"{NameOf(ClsExportToCoreView)} - Sub New(2)"
            Try

                i_VM_Funktionsmasse = VM_Funktionsmasse
                CSVFeaturesPresenter = VM_Funktionsmasse.CSVFeaturesPresenter
                SettingsPresenter = CSVFeaturesPresenter.VM_CSVSettings
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, CallerClassAndMemberName, MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try
        End Sub

        ''' <summary>
        ''' Uses the MTA view model only to reach its CSV presenter; unlike the second constructor,
        ''' it keeps no reference to the view model itself.
        ''' </summary>
        Public Sub New(ByRef _ViewModel_FunktionsmasseMTA As ViewModel_FunktionsmasseMTA)

            Dim CallerClassAndMemberName = $"{NameOf(ClsExportToCoreView)} - Sub New(3)"
            Try
                CSVFeaturesPresenter = _ViewModel_FunktionsmasseMTA.CSVFeaturesPresenter
                SettingsPresenter = CSVFeaturesPresenter.VM_CSVSettings

            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, CallerClassAndMemberName, MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try
        End Sub

        ''' <summary>
        ''' This property and the ones below delegate on every get and cache nothing, so they always
        ''' reflect the presenter's current objects.
        ''' </summary>
        Public ReadOnly Property ChangeManagerCompare As ClsChangeManagerCompare
            Get
                Return CSVFeaturesPresenter.ChangeManagerCompare
            End Get
        End Property

        Public ReadOnly Property ChangeManagerUpdate As ClsChangeManagerUpdate
            Get
                Return CSVFeaturesPresenter.ChangeManagerUpdate
            End Get
        End Property

        ''' <summary>
        ''' Reached through the workspace's VM_PCD, whereas PCDView reads VM_PCD directly from the
        ''' CSV presenter.
        ''' </summary>
        Public ReadOnly Property PCDConnectPresenter As ViewModel_PCDConnect
            Get
                Return WorkspaceView.VM_PCD
            End Get
        End Property

        Public ReadOnly Property WorkspaceView As ViewModel_Workspace
            Get
                Return CSVFeaturesPresenter.VM_AvalonWorkspace
            End Get
        End Property

        Public ReadOnly Property FeaturesAndOperationsPresenter As ViewModel_FeaturesAndOperationsInExecutionOrder
            Get
                Return CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder
            End Get
        End Property

        Public ReadOnly Property PCDView As ViewModel_PCDConnect
            Get
                Return CSVFeaturesPresenter.VM_PCD
            End Get
        End Property


        Protected _Command_ShowStandartParts As RelayCommand.RelayCommand
        ''' <summary>
        ''' Always enabled; the work is done in OnExecute_ShowStandartParts.
        ''' </summary>
        Public ReadOnly Property Command_ShowStandartParts As RelayCommand.RelayCommand
            Get
                If _Command_ShowStandartParts Is Nothing Then _Command_ShowStandartParts = New RelayCommand.RelayCommand(
                    AddressOf OnExecute_ShowStandartParts,
                    Function() True)
                Return _Command_ShowStandartParts
            End Get
        End Property


        Protected _Command_ImportPP As AsyncRelayCommand


        Protected _Command_ImportPPT As RelayCommand.RelayCommand
        ''' <summary>
        ''' Executing this command saves the application settings, breaks into an attached debugger,
        ''' and then always ends by showing the "Not supported any longer" message, because the
        ''' thrown exception is caught by its own handler.
        ''' </summary>
        Public ReadOnly Property Command_ImportPPT As RelayCommand.RelayCommand
            Get
                If _Command_ImportPPT Is Nothing Then _Command_ImportPPT = New RelayCommand.RelayCommand(
                       Sub()
                           Try
                               Trace.WriteLine($"{NameOf(Command_ImportPPT)}")

                               ' The settings are saved before the throw, so the save happens on
                               ' every execution.
                               My.Settings.Save()
                               If Debugger.IsAttached Then Debugger.Break()
                               Throw New Exception("Not supported any longer")
                           Catch ex As Exception
                               CustomMessageBox.Show(ex.Message, $"{NameOf(Command_ImportPPT)} - OnClickExecute_ImportPPT()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                           End Try

                       End Sub,
                       Function() True)
                Return _Command_ImportPPT
            End Get
        End Property

        Protected _Command_ImportXYZ As RelayCommand.RelayCommand
        ''' <summary>
        ''' Always enabled; each execution calls OnExecute_ImportXYZ.
        ''' </summary>
        Public ReadOnly Property Command_ImportXYZ As RelayCommand.RelayCommand
            Get
                If _Command_ImportXYZ Is Nothing Then _Command_ImportXYZ = New RelayCommand.RelayCommand(
                    AddressOf OnExecute_ImportXYZ,
                    Function() True)
                Return _Command_ImportXYZ
            End Get
        End Property

        Protected _Command_ImportBFC As RelayCommand.RelayCommand
        ''' <summary>
        ''' Always enabled; each execution calls OnExecute_ImportBFC.
        ''' </summary>
        Public ReadOnly Property Command_ImportBFC As RelayCommand.RelayCommand
            Get
                If _Command_ImportBFC Is Nothing Then _Command_ImportBFC = New RelayCommand.RelayCommand(
                    AddressOf OnExecute_ImportBFC,
                    Function() True)
                Return _Command_ImportBFC
            End Get
        End Property

        Protected _Command_AngehängteMessprogrammsEinlesen As AsyncRelayCommand

        Protected _Command_VerifyFunktionsMasse As AsyncRelayCommand


        Protected _Command_ExportToFUMFile As AsyncRelayCommand
        Protected _Command_ExportMarkedToFUMFile As AsyncRelayCommand

        Protected _Command_ExportToXYZFiles As AsyncRelayCommand

        Private _Command_ExportToIGSFiles As RelayCommand.RelayCommand
        ''' <summary>
        ''' Always enabled; each execution calls OnExecute_ExportToIGSFiles.
        ''' </summary>
        Public ReadOnly Property Command_ExportToIGSFiles As RelayCommand.RelayCommand
            Get
                If _Command_ExportToIGSFiles Is Nothing Then _Command_ExportToIGSFiles = New RelayCommand.RelayCommand(
                    AddressOf OnExecute_ExportToIGSFiles,
                    Function() True)
                Return _Command_ExportToIGSFiles
            End Get
        End Property
        Protected _Command_ExportToBMWIpp As AsyncRelayCommand

        Private wMappenComment As ClsCommandWrapper

        Protected _Command_ExportToDCA3Plus As RelayCommand.RelayCommand
        ''' <summary>
        ''' Enabling depends on CanExecute_ExportToDCA3Plus, which is evaluated on every requery.
        ''' </summary>
        Public ReadOnly Property Command_ExportToDCA3Plus As RelayCommand.RelayCommand
            Get
                If _Command_ExportToDCA3Plus Is Nothing Then _Command_ExportToDCA3Plus = New RelayCommand.RelayCommand(
                       AddressOf OnExecute_ExportToDCA3Plus,
                       Function() CanExecute_ExportToDCA3Plus())
                Return _Command_ExportToDCA3Plus
            End Get
        End Property

        Protected _Command_Exit As RelayCommand.RelayCommand
        ''' <summary>
        ''' Executing this command only writes a trace line and calls Debugger.Break, which is not
        ''' guarded by Debugger.IsAttached as in Command_ImportPPT; any exception raised is shown in
        ''' a message box.
        ''' </summary>
        Public ReadOnly Property Command_Exit As RelayCommand.RelayCommand
            Get
                If _Command_Exit Is Nothing Then _Command_Exit = New RelayCommand.RelayCommand(
                       Sub()
                           Try
                               Trace.WriteLine($"{NameOf(Command_Exit)}")
                               Debugger.Break()
                           Catch ex As Exception
                               CustomMessageBox.Show(ex.Message, $"{NameOf(ViewModel_Commands)} - {NameOf(Command_Exit)}()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                           End Try
                       End Sub,
                       Function() True)
                Return _Command_Exit
            End Get
        End Property

        ''' <summary>
        ''' DebuggerBrowsable Never hides the backing field from debugger variable windows, so only
        ''' the public property appears there.
        ''' </summary>
        <DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _Command_MatchESFWithCAD As RelayCommand.RelayCommand
        Public ReadOnly Property Command_MatchESFWithCAD As RelayCommand.RelayCommand
            Get
                If _Command_MatchESFWithCAD Is Nothing Then _Command_MatchESFWithCAD = New RelayCommand.RelayCommand(
                    AddressOf OnExecute_MatchESFWithCAD,
                    Function() True)
                Return _Command_MatchESFWithCAD
            End Get
        End Property

        <DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _Command_ShowMatchESFWithCADPanes As RelayCommand.RelayCommand

        <DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _Command_OpenLogfile As RelayCommand.RelayCommand

        <DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _Command_ShowSortedLists As RelayCommand.RelayCommand

        Protected _Command_WriteSelectedESFToCSVFile As AsyncRelayCommand

        Protected _Command_UnmarkAllFum As RelayCommand.RelayCommand

        Protected _Command_MarkAllFum As RelayCommand.RelayCommand

        Protected _Command_UnmarkSelectedFum As RelayCommand.RelayCommand

        Protected _Command_MarkSelectedFum As RelayCommand.RelayCommand

        Protected _Command_VerifySelectedFum As RelayCommand.RelayCommand

        Protected _Command_ToggleSelectedToDISTANCE As RelayCommand.RelayCommand
        Protected _Command_ToggleSelectedToLAGE As RelayCommand.RelayCommand
        Protected _Command_ToggleSelectedToPOSITION As RelayCommand.RelayCommand

        Protected _Command_WritePCDCommandsInMarkedOrder As RelayCommand.RelayCommand

        Protected _Command_WritePOVectorPoints As RelayCommand.RelayCommand
        Protected _Command_WriteFunktionsmasse As RelayCommand.RelayCommand

        Protected _Command_ReplacePOVectorPoints As AsyncRelayCommand

        Private _Command_ReplaceMarkedPOVectorPoints As AsyncRelayCommand

        Protected _Command_ReplacePOEinstellpunkte As AsyncRelayCommand
        Protected _Command_WritePOEinstellpunkte As AsyncRelayCommand


        ''' <summary>
        ''' Private, unlike most of the command fields, so a derived class cannot read or replace
        ''' this cached command.
        ''' </summary>
        Private _Command_OpenCSVFile As RelayCommand.RelayCommand

        Private _Command_OpenFolder As RelayCommand.RelayCommand

        Private _Command_OpenFolderSettings As RelayCommand.RelayCommand

        Private _Command_ZeigeInformationenZurLizens As RelayCommand.RelayCommand

        ''' <summary>
        ''' These marking fields are also hidden from the debugger's variable windows.
        ''' </summary>
        <DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _Command_Mark As RelayCommand.RelayCommand

        <DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _Command_UnMark As RelayCommand.RelayCommand

        <DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _Command_MarkSelected As RelayCommand.RelayCommand

        <DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _Command_SelectAll As RelayCommand.RelayCommand

        <DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _Command_MappenByKoordinaten As RelayCommand.RelayCommand
        <DebuggerBrowsable(DebuggerBrowsableState.Never)> Protected _Command_CompareTwoFiles_Print As RelayCommand.RelayCommand
        Protected _Command_UpdateMessprogrammWithMappedFeature As RelayCommand.RelayCommand


        Protected _Command_AllMark As RelayCommand.RelayCommand
    End Class
End Namespace
