' Backs three lazily created asynchronous commands on the CSV features view model, with string
' comparisons made case-insensitive by Option Compare Text. One command lets the user pick one CSV
' file and hands it to ClsCreateCSVFile, which also adds the left-side CSV features. Another
' re-reads the active measurement program when it has changes and then imports the mapping table
' stored in the part program comment. The third reads and wraps the program if needed and then
' runs the analysis. The analysis command's enable check sets ActiveMessprogammView, which the
' verify command's enable check and body then read.
Option Compare Text

Imports System.ComponentModel
Imports System.IO
Imports System.Threading
Imports System.Windows
Imports Common.BasisKlassen
Imports Common.BasisKlassen.ConverterKlassen
Imports Common.BasisKlassen.RelayCommand
Imports Common.CADAccessLibrary
Imports Common.CommonEnumerations
Imports Common.Helper
Imports Common.ProcessINSFile
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.ProcessIPDFile
Imports Common.Presentation.ViewModel
Imports Common.PCDConnect.ViewModel
Imports Common.PCDInfo
Imports Common.PCDWrapper
Imports Common.WriteToPCD
Imports CSVConverter.Common
Imports CSVConverter.Viewmodel
Imports PCDLRN
Imports CSVToPCDConverter_NS.ViewModel.Services

Namespace ViewModel
Partial Public Class ViewModel_CSVFeatures
    Inherits ViewModelBaseCommon

#Region "Commands"
#Region "RelayCommands"

    Public ReadOnly Property Command_AddLeftCSVFeatures As AsyncRelayCommand
        Get
            ' The command is built on the first Get and stored in its backing field, so every
            ' later Get returns the same instance and bindings keep one CanExecute source.
            If _Command_AddLeftCSVFeatures Is Nothing Then
                _Command_AddLeftCSVFeatures = New AsyncRelayCommand(
                    Async Function()
                        Const COMMAND_NAME As String = NameOf(Command_AddLeftCSVFeatures)
                        Dim strMethodeName As String = $"{ConstClassName} - {COMMAND_NAME}"

                        Try

                            ' CSV-Dateien öffnen
                            Dim initial As DirectoryInfo = Nothing
                            ' The remembered directory is used only when the setting is non-empty
                            ' and the folder still exists; otherwise the dialog opens with no
                            ' initial directory.
                            If My.Settings.sLastSelectedCSVFileDirectory <> String.Empty Then
                                Dim dirInfo As New DirectoryInfo(My.Settings.sLastSelectedCSVFileDirectory)
                                If dirInfo.Exists Then initial = dirInfo
                            End If
                            Dim options As New FileDialogOptions With {
                                .Title = s_localizationService.GetString("Öffnen_ToolStripButton_Text"),
                                .InitialDirectory = initial,
                                .DefaultExtension = "csv",
                                .LegacyFilter = s_localizationService.GetString("odlgImportSOL_Filter"),
                                .EnsureFileExists = True,
                                .Multiselect = False
                            }
                            ' Because Multiselect is False, the list holds at most one file, yet
                            ' it is still passed on as an array of full paths.
                            Dim files As IReadOnlyList(Of FileInfo) = s_fileDialogService.PickOpenFiles(options)

                            ' With no file picked the count is zero, and nothing is created.
                            If files.Count > 0 Then
                                Dim clsCreateCSVFile As New ClsCreateCSVFile(Me)
                                Await clsCreateCSVFile.CreateCSVFileWithAlsoTheLeftCSVFeaturesAsync(files.Select(Function(f) f.FullName).ToArray)
                            End If
                        Catch ex As Exception
                            ' Errors from the dialog or from the awaited CSV creation both end
                            ' here, with the command name as the dialog caption.
                            s_dialogService.ShowError(ex.Message, strMethodeName)
                        End Try

                    End Function,
                    Function()
                        ' Only available for Firma_Evratro; a missing CSVSettings keeps the
                        ' command disabled.
                        If (CSVSettings IsNot Nothing AndAlso CSVSettings.Firma = ENUM_COMPANIES.Firma_Evratro) Then
                            Return True
                        Else
                            Return False
                        End If
                    End Function)
            End If
            Return _Command_AddLeftCSVFeatures
        End Get
    End Property

    Public ReadOnly Property Command_VerifyMessprogramm As AsyncRelayCommand
        Get
            If _Command_VerifyMessprogramm Is Nothing Then
                _Command_VerifyMessprogramm = New AsyncRelayCommand(
                    Async Function()
                        Const COMMAND_NAME As String = NameOf(Command_VerifyMessprogramm)
                        Dim strMethodeName As String = $"{ConstClassName} - {COMMAND_NAME}"

                        Try
                            Dim clsMessPrg As ClsMessprogramm
                            ' Re-reading happens only when the active view reports changes;
                            ' otherwise the presenter keeps the program it already holds.
                            If ActiveMessprogammView.HasChange Then
                                clsMessPrg = New ClsMessprogramm(Me)
                                Await clsMessPrg.LeseMessprogrammAsync(False, True)

                                ' Exit Try on a cancelled read also skips the mapping import
                                ' below, and the presenter is not given the partly read program.
                                If clsMessPrg.IsEinlesenWasCancelled Then
                                    Exit Try
                                End If

                                MessprogrammPresenter.Messprogramm = clsMessPrg

                            End If

                            ' The mapping presenter is created once and then reused, so mapping
                            ' state it holds carries over between runs.
                            If MappingPlanFeatureToCommandsPresenter Is Nothing Then
                                MappingPlanFeatureToCommandsPresenter = New ClsInspectionPlanMappen(Me)
                            End If

                            ' The import runs only when its own command allows it, so an import
                            ' that cannot run is skipped without an error.
                            If MappingPlanFeatureToCommandsPresenter.Command_ImportIPEMapTableFromCommentCommand.CanExecute(Nothing) Then
                                MappingPlanFeatureToCommandsPresenter.Command_ImportIPEMapTableFromCommentCommand.Execute(Nothing)
                            End If

                            ' The comment table is cast item by item to ClsMappedIPEItem, and an
                            ' item of another type throws here, which the Catch below then shows.
                            Dim listAllreadyPresent As List(Of ClsMappedIPEItem) = MappingPlanFeatureToCommandsPresenter.LCVFromCommentIPEUidTable.Cast(Of ClsMappedIPEItem).Where(Function(x) x.IsAlreadyPresentInPP = True).ToList

                            If Debugger.IsAttached Then Debugger.Break()
                        Catch ex As Exception
                            s_dialogService.ShowError(ex.Message, strMethodeName)

                        End Try

                    End Function,
                    Function()
                        'Ändert sich GIVeMe (geladene Features) und CAD-Modell dann muss neu analysiert werden
                        If VM_FeaturesAndOperationsInExecutionOrder IsNot Nothing AndAlso
                            VM_FeaturesAndOperationsInExecutionOrder.Count > 0 AndAlso
                            ActiveMessprogammView IsNot Nothing AndAlso
                            VM_PCD IsNot Nothing AndAlso
                            VM_PCD.IsPPAccessible = True AndAlso
                            VM_PCD.PCD IsNot Nothing AndAlso
                            VM_PCD.PCD.ActivePartProgram IsNot Nothing AndAlso
                            ClsGiveMe.InspectionFileCommentFromMR(VM_PCD.PCD.ActivePartProgram.Commands) IsNot Nothing Then
                            ' The AndAlso chain stops at the first failing test, so the part
                            ' program's Commands are read only after VM_PCD, its PCD and the
                            ' active part program are known to exist. The command is enabled only
                            ' when features are loaded, a view is active and ClsGiveMe finds an
                            ' inspection-file comment.
                            Return True
                        Else
                            Return False
                        End If
                    End Function)
            End If
            Return _Command_VerifyMessprogramm
        End Get
    End Property

    Public ReadOnly Property Command_AnalisiereMessprogramm As AsyncRelayCommand
        Get
            If _Command_AnalisiereMessprogramm Is Nothing Then
                _Command_AnalisiereMessprogramm = New AsyncRelayCommand(
                    Async Function()
                        Const COMMAND_NAME As String = NameOf(Command_AnalisiereMessprogramm)
                        Dim strMethodeName As String = $"{ConstClassName} - {COMMAND_NAME}"

                        Try

                            'Ändert sich GIVeMe (geladene Features) und CAD-Modell dann muss neu analysiert werden

                            Trace.WriteLine($"{Environment.NewLine}{Environment.NewLine}{strMethodeName}")

                            ' The read-and-wrap command is run first so that the analysis below
                            ' works on a freshly read program.
                            If IsReadMessprogrammNecessary Then
                                VM_Commands.Command_MessprogrammEinlesenUndWrappen.Execute(Nothing)
                            End If

                            ' With CancellationToken.None nothing here can cancel the analysis, so
                            ' the OperationCanceledException branch traces only cancellations
                            ' raised inside the call.
                            Await EinlesenMessprogramm.AnalysiereMessprogramm.AnalysiereMessprogrammAsync(Me,
                            CancellationToken.None)

                        Catch ex As OperationCanceledException
                            Trace.WriteLine($"{strMethodeName} - Operation abgebrochen")
                        Catch ex As Exception
                            ' The error dialog is sent through the application dispatcher, so it
                            ' opens on the UI thread whichever thread reaches the catch.
                            Application.Current.Dispatcher.Invoke(Sub()
                                                                      s_dialogService.ShowError($"Fehler beim Öffnen: {ex.Message}", strMethodeName)
                                                                  End Sub)
                        End Try
                    End Function,
                    Function()
                        Dim value As Boolean = False
                        ' Each time this enable check is evaluated, it also sets
                        ' ActiveMessprogammView to the first open program. The verify command
                        ' reads that value, so the active view changes when the open-program list
                        ' changes.
                        If VM_PCD.IsPPAccessible AndAlso VM_PCD.MessprogrammeView IsNot Nothing Then

                            ' Take first opened Messprogramm
                            ActiveMessprogammView = VM_PCD.MessprogrammeView.FirstOrDefault

                            If ActiveMessprogammView IsNot Nothing Then
                                value = True
                            End If
                        End If

                        ' The command stays disabled when the part program is not accessible or no
                        ' program is open, because value keeps its initial False.
                        Return value
                    End Function)
            End If
            Return _Command_AnalisiereMessprogramm
        End Get
    End Property

#End Region 'RelayCommands

#End Region 'Commands

End Class
End Namespace
