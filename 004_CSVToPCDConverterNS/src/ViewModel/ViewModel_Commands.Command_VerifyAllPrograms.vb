' Option Compare Text makes string comparisons in this file case-insensitive. The file holds three
' commands of the view-model command class. Verify-all reads the active part program into a fresh
' measurement program, takes the features in the order of the execution view, and verifies them on
' a worker task that the status bar can cancel. The BMW IPP export processes the program header
' and then passes that same export object to an exporter. The compare command imports an IPP file
' from a comment into the workspace, asks for a CSV file, and imports it with translation and
' rotation optimization. The two property commands are built on first access and cached in backing
' fields.
Option Compare Text

Imports CSVToPCDConverter_NS.ViewModel
Imports Common.BasisKlassen
Imports System.Diagnostics
Imports Common.Presentation.Enumerations
Imports Common.CommonEnumerations
Imports System.Threading
Imports CSVToPCDConverter_NS.ViewModel.ViewModel_CSVFeatures
Imports Common.BMWExportIpp
Imports CSVToPCDConverter_NS.Model
Imports Common.PCDConnect.ViewModel
Imports Common.WpfCustomControlLib
Imports System.Globalization
Imports Common.CADAccessLibrary
Imports System.IO
Imports Common.Presentation
Imports Microsoft.WindowsAPICodePack.Dialogs
Imports Common.SerializableCommentClasses.IPP_DMS
Imports Common.PCDInfo
Imports Common.PCDWrapper
Imports System.Threading.Tasks
Imports System.Linq
Imports Common.ProcessThePPCommands.SharedPattern
Imports CSVToPCDConverter_NS.ViewModel.ClsDMU
Imports System.ComponentModel

Namespace ViewModel

    Partial Public Class ViewModel_Commands


#Region "Command Verify All CSV Programms linear optimized !!!"
        ''' <summary>
        ''' Exits silently when there is no PCD connection or active part program. Otherwise it
        ''' reads the program, publishes it to the presenter, runs verification off the UI thread
        ''' and records a timing entry. Every exception ends in a warning box instead of
        ''' propagating, so the awaiting caller never sees a faulted task.
        ''' </summary>
        Private Async Function ExecuteCommand_VerifyAllAsync() As Task

            Dim _ClassAndMethod As String = String.Format("{0} - {1}", ConstClassName, "Command_VerifyAll")
            ' Declared outside the Try so the Finally can dispose it. It stays Nothing on the
            ' first early exit, hence the null-conditional Dispose.
            Dim cts As CancellationTokenSource = Nothing

            Try
                Trace.WriteLine("Command_VerifyAll")
                ' Reference point for the elapsed span computed after verification, so the span
                ' covers both reading and verifying.
                Dim StartAt As Date = Now
                Dim ItTimeTakes As ClsTimeItTakes = New ClsTimeItTakes With {.Operation = "Command_VerifyAll", .StartAt = DateHelper.GetFormattedTime}

                ' Returning here also skips the timing record, because that is added only at the
                ' end of the Try.
                If Me.CSVFeaturesPresenter.VM_PCD.PCD Is Nothing OrElse Me.CSVFeaturesPresenter.VM_PCD.ActivePartProgramm Is Nothing Then
                    Exit Function
                End If

                ' A new source is made for each run. The status bar gets it, so a cancel there
                ' reaches both the reading and the later verification.
                cts = New CancellationTokenSource
                Me.CSVFeaturesPresenter.VM_MainWindow.VM_StatusBar.CancellationTokenSource = cts
                Dim CSVMessprogramm As ClsMessprogramm = Await Me.NeuesMessprogrammEinlesenAsync(True, True,
                                                              cancellationToken:=cts.Token)

                ' Nothing means the read failed or was cancelled. The token is checked again
                ' because a cancel can arrive after reading has finished.
                If CSVMessprogramm Is Nothing Then Exit Function
                If cts.IsCancellationRequested Then Exit Function
                Me.CSVFeaturesPresenter.Messprogramm = CSVMessprogramm


                If Not CSVMessprogramm.IsEinlesenWasCancelled Then

                    ' SourceCollection bypasses any filter or sort applied to the collection view,
                    ' so every item of the underlying collection is included. ToList gives the
                    ' worker task its own list rather than the UI collection itself.
                    Dim _List As List(Of ViewModel_FeatureAndOperation) = CType(Me.CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.CollectionView_FeatureAndOperation, System.Windows.Data.CollectionView).SourceCollection.Cast(Of ViewModel_FeatureAndOperation).ToList
                    ' TryFindResource guards the lookup, so a missing resource counts as False
                    ' rather than throwing.
                    If CBool(IIf(Application.Current.TryFindResource("IsMultiThreadingEnabled") IsNot Nothing,
                                         Application.Current.Resources("IsMultiThreadingEnabled"),
                                         False)) Then
                        Dim first10 As List(Of ViewModel_FeatureAndOperation) = _List.Take(10).ToList
                        _List.AddRange(first10)
                    End If

                    ' Read from the presenter on the UI thread before the lambda captures it.
                    Dim VerifyAll As ClsVerifyAll = Me.CSVFeaturesPresenter.VerifyAll

                    Me.CSVFeaturesPresenter.VM_MainWindow.VM_StatusBar.CancellationTokenSource = cts
                    ' Task.Run moves the verification off the UI thread. The token lets the verification
                    ' stop early when the status bar cancels.
                    Await Task.Run(Function() VerifyAll_FromTask(VerifyAll, _List, cts))

                End If

                ' Reached only when no early exit happened, so cancelled or failed reads leave no
                ' timing entry.
                ItTimeTakes.EndAt = DateHelper.GetFormattedTime
                ItTimeTakes.TimeItTake = DateHelper.GetFormattedTimeSpan(StartAt)
                Me.CSVFeaturesPresenter.TimeItTakesList.Add(ItTimeTakes)

            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, _ClassAndMethod, MessageBoxButton.OK, MessageBoxImage.Warning)

            Finally
                ' Runs on every path, including early exits and exceptions.
                cts?.Dispose()
            End Try

        End Function

        ''' <summary>
        ''' Returns Nothing when LeseMessprogrammAsync reports failure, when the program flags a
        ''' cancelled read, or when the token is cancelled. The default token never cancels, so
        ''' callers without one depend only on the first two checks. Only a successful result is
        ''' stored in the presenter.
        ''' </summary>
        Private Async Function NeuesMessprogrammEinlesenAsync(ByVal isCreateWrappedCommands As Boolean,
                                                              ByVal isDoNotChangePCDVisibleStatus As Boolean,
                                                              Optional ByVal cancellationToken As CancellationToken = Nothing) As Task(Of ClsMessprogramm)
            Dim _MP As ClsMessprogramm = New ClsMessprogramm(Me.CSVFeaturesPresenter)

            If Await _MP.LeseMessprogrammAsync(isCreateWrappedCommands, isDoNotChangePCDVisibleStatus, cancellationToken) = False Then Return Nothing

            If _MP.IsEinlesenWasCancelled OrElse cancellationToken.IsCancellationRequested Then
                Return Nothing
            Else
                Me.CSVFeaturesPresenter.Messprogramm = _MP
                Return _MP
            End If
        End Function

#End Region


        ''' <summary>
        ''' The execute part works in two steps. First it processes the header of the active part
        ''' program with a new BMWIppExport. Then it hands that same instance to the exporter, so
        ''' whatever state the header step left on it is available to the export.
        ''' </summary>
        Public ReadOnly Property Command_ExportToBMWIpp As Common.BasisKlassen.RelayCommand.AsyncRelayCommand

            Get
                If _Command_ExportToBMWIpp Is Nothing Then
                    _Command_ExportToBMWIpp = New Common.BasisKlassen.RelayCommand.AsyncRelayCommand(
                                    Async Function() As Task

                                        Dim _ClassAndMethod As String = String.Format("{0} - {1}", ConstClassName, "Command_ExportToBMWIpp")

                                        Try
                                            Trace.WriteLine(_ClassAndMethod)
                                            ' A missing active part program throws here, and the
                                            ' exception ends in the warning box below.
                                            Dim activeProg As PCDLRN.Commands = Me.PCDConnectPresenter.ActivePartProgramm.Commands

                                            Dim errorcodes As New List(Of Common.BMWExportIpp.BMWIppExport.ENUM_ERROR)
                                            Dim BMWExportIpp As BMWIppExport = New BMWIppExport
                                            BMWExportIpp.Process_BMWIppHeader(activeProg, errorcodes)

                                            ' The exporter reports its timing entries through this
                                            ' delegate into the presenter's list.
                                            Dim AddTimeItTakesAction As Action(Of ClsTimeItTakes) = AddressOf CSVFeaturesPresenter.AddTimeItTakes
                                            Dim Exporter As ClsExportToBMWIpp = New ClsExportToBMWIpp(Me.CSVFeaturesPresenter)
                                            Await Exporter.ExportToBMWIppAsync(AddTimeItTakesAction, BMWExportIpp)

                                        Catch ex As Exception
                                            CustomMessageBox.Show(ex.Message, _ClassAndMethod, MessageBoxButton.OK, MessageBoxImage.Warning)
                                        End Try
                                    End Function,
                                    Function() As Boolean
                                        ' Enabled only when the company setting is BMW. After
                                        ' that, either route is enough. One route needs the
                                        ' embedded import to be executable and the
                                        ' inspection-files comment to be of the measured-features
                                        ' type. The other needs an accessible part program
                                        ' containing a command found under the IPP import label.
                                        If Me.CSVFeaturesPresenter.VM_CSVSettings.Firma = ENUM_COMPANIES.BMW Then
                                            If Me.CSVFeaturesPresenter.Command_ImportImbedded.CanExecute(Nothing) _
                                        AndAlso Me.CSVFeaturesPresenter.AccessTheInspectionFilesComment IsNot Nothing _
                                        AndAlso Me.CSVFeaturesPresenter.AccessTheInspectionFilesComment.InspectionFilesType = ClsInspectionFiles.ENUM_INPECTIONFILES_TYPE.BMWIppMeasuredFeatures Then

                                                Return True
                                            End If
                                            If Me.PCDConnectPresenter IsNot Nothing _
                                        AndAlso Me.PCDConnectPresenter.IsPPAccessible _
                                        AndAlso Me.PCDConnectPresenter.ActivePartProgramm IsNot Nothing Then
                                                If Me.PCDConnectPresenter.ActivePartProgramm.Commands IsNot Nothing Then
                                                    ' Item is looked up by the shared label string; a
                                                    ' non-Nothing result means the program already
                                                    ' carries such a command.
                                                    If Me.PCDConnectPresenter.ActivePartProgramm.Commands.Item(SharedStrings.BMWIppImportLabelIndicator) IsNot Nothing _
                                        Then
                                                        Return True
                                                    End If
                                                End If
                                            End If
                                        End If
                                        Return False
                                    End Function)
                End If
                Return _Command_ExportToBMWIpp
            End Get
        End Property


        ''' <summary>
        ''' The parameter must be a ViewModel_CSVFeatures; anything else throws and is shown as a
        ''' warning. Enabling depends only on the PCD part program being accessible, never on the
        ''' parameter.
        ''' </summary>
        Public ReadOnly Property Command_CompareInternalWithExternalInspectionFile As Common.BasisKlassen.RelayCommand.AsyncRelayCommand(Of Object)
            Get
                If _Command_CompareInternalWithExternalInspectionFile Is Nothing Then
                    _Command_CompareInternalWithExternalInspectionFile = New Common.BasisKlassen.RelayCommand.AsyncRelayCommand(Of Object)(
                                             Async Function(Obj As Object) As Task
                                                 Dim _ClassAndMethod As String = String.Format(System.Globalization.CultureInfo.CurrentCulture, "{0} - {1}", ConstClassName, "Command_CompareInternalWithExternalInspectionFile")
                                                 Dim dialog As CommonOpenFileDialog = Nothing
                                                 Try

                                                     Trace.WriteLine(_ClassAndMethod)

                                                     Dim _View As ViewModel_CSVFeatures = TryCast(Obj, ViewModel_CSVFeatures)
                                                     If _View Is Nothing Then Throw New Exception("CSVFeatureView Is Nothing")

                                                     ' The importer receives the workspace both in its
                                                     ' constructor and in the call. The workspace is then
                                                     ' written back to the view's property after the
                                                     ' import.
                                                     Dim ImportBMWIppImportFromComment As New ClsImportBMWIppFileFromComment(_View.VM_AvalonWorkspace)
                                                     Dim _w As ViewModel_Workspace = _View.VM_AvalonWorkspace
                                                     ImportBMWIppImportFromComment.Sub_ImportBMWIppFileFromComment(_w)
                                                     _View.VM_AvalonWorkspace = _w


                                                     Dim DirQuelle As String

                                                     If My.Settings.sLastSelectedCompareTwoFiles = String.Empty Then
                                                         DirQuelle = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
                                                     End If

                                                     ' The dialog is disposed in the Finally on every
                                                     ' path, including a cancelled dialog and exceptions.
                                                     dialog = New CommonOpenFileDialog()
                                                     AddHandler dialog.SelectionChanged, AddressOf Me.Dialog_SelectionChanged

                                                     Dim csvFilter As CommonFileDialogFilter = New CommonFileDialogFilter("CSV Dateien (*.csv)", "*.csv")
                                                     Dim allFilter As CommonFileDialogFilter = New CommonFileDialogFilter("Alle Dateien (*.*)", "*.*")

                                                     With dialog
                                                         Dim myDoku As DirectoryInfo
                                                         ' The last folder from the settings is used only
                                                         ' when it is non-empty and still exists. Otherwise
                                                         ' the dialog chooses its own starting folder.
                                                         If Not String.IsNullOrEmpty(My.Settings.sLastSelectedCompareTwoFiles) Then
                                                             myDoku = New DirectoryInfo(My.Settings.sLastSelectedCompareTwoFiles)
                                                             If Not myDoku Is Nothing AndAlso myDoku.Exists Then .InitialDirectory = myDoku.FullName
                                                         End If

                                                         ' Only existing files in existing paths can be
                                                         ' confirmed, with a single selection and the CSV
                                                         ' filter.
                                                         .EnsureFileExists = True
                                                         .EnsurePathExists = True
                                                         .DefaultExtension = "csv"
                                                         .Filters.Add(csvFilter)
                                                         .Title = s_localizationService.GetString("Öffnen_ToolStripButton_Text")
                                                         .Multiselect = False
                                                         .RestoreDirectory = True

                                                         ' Any result other than Ok returns without
                                                         ' importing; the Finally still disposes the dialog.
                                                         If Not .ShowDialog() = CommonFileDialogResult.Ok Then Return

                                                         ' The names passed on come from _fileList's ordered
                                                         ' file names, not from the dialog's own result.
                                                         Dim csvFiles As String() = _fileList.OrderedFileNames
                                                         ' ConfigureAwait(True) resumes on the UI context,
                                                         ' where the warning box and dialog disposal in the
                                                         ' handlers below run.
                                                         Await _View.ImportCSV.ImportTheCSVFilesAsync(WorkspaceView,
                                                                         csvFiles,
                                                                     ENUM_OPERATION.Optimization_Translation_Rotation).ConfigureAwait(True)

                                                     End With

                                                 Catch ex As Exception
                                                     CustomMessageBox.Show(ex.Message, _ClassAndMethod, MessageBoxButton.OK, MessageBoxImage.Warning)
                                                 Finally
                                                     dialog?.Dispose()
                                                 End Try
                                             End Function,
                                             Function(Obj As Object) As Boolean

                                                 ' Returns True only when a PCD view model exists and
                                                 ' reports its part program as accessible.
                                                 If Me.CSVFeaturesPresenter.VM_PCD IsNot Nothing _
                                                     AndAlso Me.CSVFeaturesPresenter.VM_PCD.IsPPAccessible Then
                                                     Return True
                                                 End If
                                                 Return False
                                             End Function)
                End If
                Return _Command_CompareInternalWithExternalInspectionFile
            End Get
        End Property

    End Class
End Namespace
