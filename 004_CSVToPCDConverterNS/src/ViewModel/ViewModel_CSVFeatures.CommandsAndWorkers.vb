Option Compare Text

Imports System.Collections.Concurrent
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Diagnostics.CodeAnalysis
Imports System.IO
Imports System.Windows
Imports System.Windows.Data
Imports Common.BasisKlassen
Imports Common.Presentation.ViewModel
Imports Common.CommonEnumerations
Imports Common.IPDInfo
Imports Common.PCDInfo
Imports Common.PCDWrapper

Imports CSVConverter.Common
Imports CSVConverter.DataAccessFromXMLFile
Imports CSVConverter.Viewmodel


Imports CSVToPCDConverter_NS.ViewModel.Services


Namespace ViewModel

    Partial Public Class ViewModel_CSVFeatures
        Inherits ViewModelBaseCommon
        Implements IDisposable

#Region "Fields"
        ''' <summary>
        ''' Built lazily on first read and then kept in the backing field, so every binding that
        ''' reads this property gets the same command object. Running it calls
        ''' OnClickExecute_ImportRecentIppDMSCSVFeaturesOnly, and
        ''' OnCanExecuteImportRecentCSVFeaturesOnly decides whether it is enabled. Both lambdas
        ''' ignore their parameter o.
        ''' </summary>
        Public ReadOnly Property Command_ImportRecentIppDMSCSVFeaturesOnly As RelayCommand.RelayCommand
            Get
                ' The Nothing test is the only guard. Once the field is set, this getter never
                ' replaces it, so the delegates captured on the first read stay in use from then
                ' on.
                If IsNothing(_Command_ImportRecentIppDMSCSVFeaturesOnly) Then
                    _Command_ImportRecentIppDMSCSVFeaturesOnly =
                        New RelayCommand.RelayCommand(Sub(o) OnClickExecute_ImportRecentIppDMSCSVFeaturesOnly(),
                                                      Function(o) OnCanExecuteImportRecentCSVFeaturesOnly())

                End If
                Return _Command_ImportRecentIppDMSCSVFeaturesOnly
            End Get
        End Property

        ''' <summary>
        ''' The setter raises PropertyChanged on every assignment, even when the new value equals
        ''' the old one, so bound controls reread it each time it is set.
        ''' </summary>
        Public Property IsImportBMWIppCSVFromCommentPossible As Boolean
            Get
                Return _IsImportBMWIppCSVFromCommentPossible
            End Get
            Set(value As Boolean)
                _IsImportBMWIppCSVFromCommentPossible = value
                OnPropertyChanged(NameOf(IsImportBMWIppCSVFromCommentPossible))
            End Set
        End Property



        ''' <summary>
        ''' Same lazy pattern as the other commands. Whether it is enabled is decided by
        ''' CanExecute_CreateFeatureAndOprView.
        ''' </summary>
        Public ReadOnly Property Command_CreateFeatureAndOprView As RelayCommand.RelayCommand
            Get
                If IsNothing(_Command_CreateFeatureAndOprView) Then
                    _Command_CreateFeatureAndOprView =
                        New RelayCommand.RelayCommand(Sub(o) OnExecute_CreateFeatureAndOprView(),
                                                      Function(o) CanExecute_CreateFeatureAndOprView())
                End If
                Return _Command_CreateFeatureAndOprView
            End Get
        End Property


        ''' <summary>
        ''' The show command uses a create-named check, OnCanExecute_CreateFeatureAndOprView. This
        ''' is a different method from CanExecute_CreateFeatureAndOprView, which the create command
        ''' above uses, so whether the two buttons are enabled together depends on those two
        ''' separate methods.
        ''' </summary>
        Public ReadOnly Property Command_ShowFeatureAndOprView As RelayCommand.RelayCommand
            Get
                If IsNothing(_Command_ShowFeatureAndOprView) Then
                    _Command_ShowFeatureAndOprView =
                        New RelayCommand.RelayCommand(Sub(o) OnExecute_ShowFeatureAndOprView(),
                                                      Function(o) OnCanExecute_CreateFeatureAndOprView())
                End If
                Return _Command_ShowFeatureAndOprView
            End Get
        End Property


        ''' <summary>
        ''' The can-execute result is a constant True, so the button is always enabled. The licence
        ''' check happens only after the command runs, inside OnClickExecute_ImportFUM.
        ''' </summary>
        Public ReadOnly Property Command_ImportFUM As RelayCommand.RelayCommand
            Get
                If IsNothing(_Command_ImportFUM) Then
                    _Command_ImportFUM =
                        New RelayCommand.RelayCommand(Sub(o) OnClickExecute_ImportFUM(),
                                                      Function(o) True)
                End If
                Return _Command_ImportFUM
            End Get
        End Property

        ''' <summary>
        ''' Imports a FUM file. It saves the settings, stops if IsLizensePresent is false, opens a
        ''' multi-select dialog in the last used CSV folder, and hands the first picked file to
        ''' ClsImportFUM.
        ''' </summary>
        Private Sub OnClickExecute_ImportFUM()
            Try
                ' The settings are saved before the licence check, so they are written even when
                ' the command then returns without showing a dialog.
                My.Settings.Save()
                ' Without a licence the command ends silently, with no dialog and no message.
                If Not IsLizensePresent() Then Return
                ' tmpDir stays Nothing when the stored folder setting is empty or the folder no
                ' longer exists, so no initial directory is passed to the dialog.
                Dim tmpDir As DirectoryInfo = Nothing
                ' The Count test below reads this list with no Nothing check. If the dialog
                ' service returned Nothing, the resulting exception would land in the Catch and be
                ' shown as an error rather than treated as a cancel.
                Dim myFileList As IReadOnlyList(Of FileInfo)
                '     * Die *.FUM Dateien müssen im gleichen Ordner wie die beiden .CSV Dateien liegen!
                If My.Settings.sLastSelectedCSVFileDirectory <> String.Empty Then
                    Dim tmpFI As New DirectoryInfo(My.Settings.sLastSelectedCSVFileDirectory)
                    If tmpFI.Exists = True Then
                        tmpDir = tmpFI
                    End If
                End If
                ' The offered file types come from the localized string odlgImportFUM_Filter
                ' rather than from a literal here. DefaultExtension is fixed to csv, whatever that
                ' resource lists.
                myFileList = s_fileDialogService.PickOpenFiles(New FileDialogOptions With {
                                                               .Title = s_localizationService.GetString("odlgImportFUM_Title"),
                                                               .InitialDirectory = tmpDir,
                                                               .DefaultExtension = "csv",
                                                               .LegacyFilter = s_localizationService.GetString("odlgImportFUM_Filter"),
                                                               .EnsureFileExists = True,
                                                               .Multiselect = True
                                               })

                ' When no file comes back, nothing is imported. With several files picked, only
                ' the first one is passed on and the rest are not used.
                If myFileList.Count > 0 Then
                    ' The instance is not stored, so only what its constructor does takes effect.
                    Dim tmp = New ClsImportFUM(Me, myFileList(0).FullName)
                End If
            Catch ex As Exception
                ' This catch covers exceptions from saving the settings, the file dialog and the
                ' ClsImportFUM constructor. The caption shown is the method name.
                s_dialogService.ShowError(ex.Message, "OnClickExecute_ImportFUM")
            End Try
        End Sub

        ''' <summary>
        ''' The command is always enabled and ignores its parameter. Any exception raised in its
        ''' body is caught inside the lambda and shown through the dialog service, so it does not
        ''' escape to the caller of Execute.
        ''' </summary>
        Public ReadOnly Property Command_SaveLayoutToString As RelayCommand.RelayCommand
            Get
                If IsNothing(_Command_SaveLayoutToString) Then
                    _Command_SaveLayoutToString =
                        New RelayCommand.RelayCommand(Sub(o)
                                                          Try
                                                              Stop
                                                          Catch ex As Exception
                                                              ' ConstClassName is NameOf(ViewModel_CSVFeatures),
                                                              ' so the caption evaluates to "ViewModel_CSVFeatures
                                                              ' - Command_SaveLayoutToString".
                                                              s_dialogService.ShowError(ex.Message, $"{ConstClassName} - {NameOf(Command_SaveLayoutToString)}")
                                                          End Try
                                                      End Sub,
                                                      Function(o) True)
                End If
                Return _Command_SaveLayoutToString
            End Get
        End Property

        ''' <summary>
        ''' Both IP export commands are always enabled and pass no parameter on. The plain one calls
        ''' OnExecute_ExportToIP and the marked one calls OnExecute_ExportMarkedToIP. This command
        ''' is separate from the ExportToIP property further down, which holds a ClsExportToIP
        ''' object instead of a command.
        ''' </summary>
        Public ReadOnly Property Command_ExportToIP As RelayCommand.RelayCommand
            Get
                If IsNothing(_Command_ExportToIP) Then
                    _Command_ExportToIP =
                        New RelayCommand.RelayCommand(Sub(o) OnExecute_ExportToIP(),
                                                      Function(o) True)
                End If
                Return _Command_ExportToIP
            End Get
        End Property

        ''' <summary>
        ''' Same shape as Command_ExportToIP. Only the execute method it forwards to is different.
        ''' </summary>
        Public ReadOnly Property Command_ExportMarkedToIP As RelayCommand.RelayCommand
            Get
                If IsNothing(_Command_ExportMarkedToIP) Then
                    _Command_ExportMarkedToIP =
                        New RelayCommand.RelayCommand(Sub(o) OnExecute_ExportMarkedToIP(),
                                                      Function(o) True)
                End If
                Return _Command_ExportMarkedToIP
            End Get
        End Property


        ''' <summary>
        ''' This is kept apart from the ExportToCoreView property below. That property shares the
        ''' base name but holds a ClsExportToCoreView object, not a command.
        ''' </summary>
        Public ReadOnly Property Command_ExportToCoreView As RelayCommand.RelayCommand
            Get
                If IsNothing(_Command_ExportToCoreView) Then
                    _Command_ExportToCoreView =
                        New RelayCommand.RelayCommand(Sub(o) OnExecute_ExportToCoreView(),
                                                      Function(o) True)
                End If
                Return _Command_ExportToCoreView
            End Get
        End Property

        ''' <summary>
        ''' The marked CoreView export mirrors the IP pair. It is always enabled, ignores its
        ''' parameter and does its work in OnExecute_ExportMarkedToCoreView.
        ''' </summary>
        Public ReadOnly Property Command_ExportMarkedToCoreView As RelayCommand.RelayCommand
            Get
                If IsNothing(_Command_ExportMarkedToCoreView) Then
                    _Command_ExportMarkedToCoreView =
                        New RelayCommand.RelayCommand(Sub(o) OnExecute_ExportMarkedToCoreView(),
                                                      Function(o) True)
                End If
                Return _Command_ExportMarkedToCoreView
            End Get
        End Property


        ''' <summary>
        ''' The extra parentheses around the execute lambda do not change it. It still ignores its
        ''' parameter and calls OnClickExecute_Command_ImportIPEMapTableFromCommentCommand, while
        ''' OnCanExecute_ImportIPEMapTableFromCommentCommand decides whether it is enabled.
        ''' </summary>
        Public ReadOnly Property Command_ImportIPEMapTableFromCommentCommand As RelayCommand.RelayCommand
            Get
                If IsNothing(_Command_ImportIPEMapTableFromCommentCommand) Then
                    _Command_ImportIPEMapTableFromCommentCommand =
                        New RelayCommand.RelayCommand((Sub(o) OnClickExecute_Command_ImportIPEMapTableFromCommentCommand()),
                                                      Function(o) OnCanExecute_ImportIPEMapTableFromCommentCommand())
                End If
                Return _Command_ImportIPEMapTableFromCommentCommand
            End Get
        End Property

        ''' <summary>
        ''' This command and the two that follow share one shape: always enabled, parameter ignored,
        ''' each forwarding to its own OnClickExecute_Select method.
        ''' </summary>
        Public ReadOnly Property Command_SelectIPDFile As RelayCommand.RelayCommand
            Get
                If IsNothing(_Command_SelectIPDFile) Then
                    _Command_SelectIPDFile =
                        New RelayCommand.RelayCommand(Sub(o) OnClickExecute_SelectIPDFile(),
                                                      Function(o) True)
                End If
                Return _Command_SelectIPDFile
            End Get
        End Property

        Public ReadOnly Property Command_SelectProbeFile As RelayCommand.RelayCommand
            Get
                If IsNothing(_Command_SelectProbeFile) Then
                    _Command_SelectProbeFile =
                        New RelayCommand.RelayCommand(Sub(o) OnClickExecute_SelectProbeFile(),
                                                      Function(o) True)
                End If
                Return _Command_SelectProbeFile
            End Get
        End Property

        Public ReadOnly Property Command_SelectStandardPartFile As RelayCommand.RelayCommand
            Get
                If IsNothing(_Command_SelectStandardPartFile) Then
                    _Command_SelectStandardPartFile =
                        New RelayCommand.RelayCommand(Sub(o) OnClickExecute_SelectStandardPartFile(),
                                                      Function(o) True)
                End If
                Return _Command_SelectStandardPartFile
            End Get
        End Property

#Region "Full Display Kommentare"
        ''' <summary>
        ''' The On and Off commands differ only in the mode they pass to ClsDisplayKommentare. Both
        ''' are always enabled, so clicking On twice just runs the EIN mode a second time.
        ''' </summary>
        Public ReadOnly Property Command_FullDisplayOn As RelayCommand.RelayCommand
            Get
                If IsNothing(_Command_FullDisplayOn) Then
                    _Command_FullDisplayOn =
                        New RelayCommand.RelayCommand(Sub(o) OnClickExecute_FullDisplayOn(),
                                                      Function(o) OnClickCanExecute_FullDisplayOn())
                End If
                Return _Command_FullDisplayOn
            End Get
        End Property

        ''' <summary>
        ''' Always True, so the command is never disabled by its own state.
        ''' </summary>
        Private Function OnClickCanExecute_FullDisplayOn() As Boolean
            Return True
        End Function

        ''' <summary>
        ''' The method creates its own ClsDisplayKommentare and hands control to it at once.
        ''' Exceptions thrown while the toggle call runs are caught here and shown with a fixed
        ''' caption.
        ''' </summary>
        Private Sub OnClickExecute_FullDisplayOn()
            Try
                ' A new ClsDisplayKommentare is created on each click. This class keeps no display
                ' state between the On and Off commands.
                Dim myDisplayKommentare = New ClsDisplayKommentare
                ' Me is passed so the toggle call has this view model to work on. EIN is the mode
                ' given by the On command.
                myDisplayKommentare.ToggleDisplayMode_FromBackGroundWorker(Me, ClsDisplayKommentare.ENUM_FULLDISPLAY_MODE.EIN)

            Catch ex As Exception
                ' The caption is a fixed string. Unlike the NameOf-based captions elsewhere in
                ' this class, it stays as it is if the method is renamed.
                s_dialogService.ShowError(ex.Message, "ViewModel_CSVFeatures - OnClickExecute_FullDisplayOn()")
            End Try
        End Sub

        ''' <summary>
        ''' Counterpart of Command_FullDisplayOn, built in the same lazy way with its own backing
        ''' field.
        ''' </summary>
        Public ReadOnly Property Command_FullDisplayOff As RelayCommand.RelayCommand
            Get
                If IsNothing(_Command_FullDisplayOff) Then
                    _Command_FullDisplayOff =
                        New RelayCommand.RelayCommand(Sub(o) OnClickExecute_FullDisplayOff(),
                                                      Function(o) OnClickCanExecute_FullDisplayOff())
                End If
                Return _Command_FullDisplayOff
            End Get
        End Property

        ''' <summary>
        ''' Always True, like the On command, so both commands stay enabled together.
        ''' </summary>
        Private Function OnClickCanExecute_FullDisplayOff() As Boolean
            Return True
        End Function

        ''' <summary>
        ''' Same flow as OnClickExecute_FullDisplayOn, with the same fixed-caption error handling.
        ''' </summary>
        Private Sub OnClickExecute_FullDisplayOff()
            Try
                ' A fresh instance again, with AUS as the mode. This is the only difference from
                ' the On command.
                Dim myDisplayKommentare = New ClsDisplayKommentare
                myDisplayKommentare.ToggleDisplayMode_FromBackGroundWorker(Me, ClsDisplayKommentare.ENUM_FULLDISPLAY_MODE.AUS)

            Catch ex As Exception
                s_dialogService.ShowError(ex.Message, "ViewModel_CSVFeatures - OnClickExecute_FullDisplayOff()")
            End Try
        End Sub
#End Region

#Region "Command_UpdateRecentFileList"
        Public ReadOnly Property Command_UpdateRecentFileListCSV As RelayCommand.RelayCommand
            Get
                If IsNothing(_Command_UpdateRecentFileListCSV) Then
                    ' CType throws InvalidCastException if the command parameter is anything other
                    ' than a RecentFileList or Nothing. This lambda has no Try, so that exception
                    ' is not shown through the dialog service.
                    _Command_UpdateRecentFileListCSV =
                        New RelayCommand.RelayCommand(Sub(o) OnClickExecute_UpdateRecentFileListCSV(CType(o, RecentFileListLib_NS.Common.RecentFileList)),
                                                      Function(o) True)
                End If
                Return _Command_UpdateRecentFileListCSV
            End Get
        End Property

        ''' <summary>
        ''' This is typed as RelayCommand(Of MenuClickEventArgs), so the clicked entry arrives as a
        ''' typed argument and needs no CType, unlike the two update commands around it.
        ''' </summary>
        Public ReadOnly Property Command_RecentFileListIPPDMSClick As RelayCommand.RelayCommand(Of RecentFileListLib_NS.Common.RecentIppDmsFileList.MenuClickEventArgs)
            Get
                If IsNothing(_Command_RecentFileListIPPDMSClick) Then
                    _Command_RecentFileListIPPDMSClick =
                        New RelayCommand.RelayCommand(Of RecentFileListLib_NS.Common.RecentIppDmsFileList.MenuClickEventArgs)(
                            Sub(myMenuClickEventArgs As RecentFileListLib_NS.Common.RecentIppDmsFileList.MenuClickEventArgs)
                                ' The caption names ViewModel_Workspace, not this class. An error
                                ' here therefore appears as "ViewModel_Workspace -
                                ' Command_RecentFileListIPPDMSClick".
                                Dim myMethodeName = $"{NameOf(ViewModel_Workspace)} - {NameOf(Command_RecentFileListIPPDMSClick)}"
                                Try
                                    ' A Nothing argument throws NullReferenceException here. An
                                    ' empty or invalid path makes the FileInfo constructor throw.
                                    ' Both are caught below and shown as an error.
                                    Dim myFilePath As String = myMenuClickEventArgs.Filepath
                                    ' The field is overwritten on every click, even when the file
                                    ' turns out not to exist.
                                    FI_RecentFileIPPDMS = New FileInfo(myFilePath)
                                    ' If the recent entry points to a file that no longer exists,
                                    ' nothing is imported and no message is shown.
                                    If FI_RecentFileIPPDMS.Exists = True Then
                                        ' The import takes a list of paths; here it always gets
                                        ' exactly one, the full path of the clicked entry.
                                        ImportIppPlanAndIppProductStructureAsync(New List(Of String) From {FI_RecentFileIPPDMS.FullName})
                                    End If
                                Catch ex As Exception
                                    s_dialogService.ShowError(ex.Message, myMethodeName)
                                End Try
                            End Sub,
                            Function(o) True)
                End If
                Return _Command_RecentFileListIPPDMSClick
            End Get
        End Property

        ''' <summary>
        ''' Mirrors Command_UpdateRecentFileListCSV but casts the parameter to RecentIppDmsFileList,
        ''' with the same cast behaviour and no Try around it.
        ''' </summary>
        Public ReadOnly Property Command_UpdateRecentFileListIPPDMS As RelayCommand.RelayCommand
            Get
                If IsNothing(_Command_UpdateRecentFileListIPPDMS) Then
                    _Command_UpdateRecentFileListIPPDMS =
                        New RelayCommand.RelayCommand(Sub(o) OnClickExecute_UpdateRecentFileListIPPDMS(CType(o, RecentFileListLib_NS.Common.RecentIppDmsFileList)),
                                                      Function(o) True)
                End If
                Return _Command_UpdateRecentFileListIPPDMS
            End Get
        End Property
#End Region


        ''' <summary>
        ''' Plain storage with no PropertyChanged. A binding to CurrentPCDVersion does not refresh
        ''' when a new ClsPCDInfo is assigned.
        ''' </summary>
        Public Property CurrentPCDVersion As ClsPCDInfo
            Get
                Return _CurrentPCDVersion
            End Get
            Set
                _CurrentPCDVersion = Value
            End Set
        End Property

        ''' <summary>
        ''' Replacing the collection here leaves LCVTimeItTakes untouched. The list and the view are
        ''' stored in separate fields, so a view built over an older list keeps showing that older
        ''' list until the view is replaced as well.
        ''' </summary>
        Public Property TimeItTakesList As ObservableCollection(Of ClsTimeItTakes)
            Get
                Return _TimeItTakesList
            End Get
            Set(value As ObservableCollection(Of ClsTimeItTakes))
                _TimeItTakesList = value
            End Set
        End Property

        ''' <summary>
        ''' Stored independently of TimeItTakesList. Assigning a new view raises no notification, so
        ''' bound controls keep the view they already read.
        ''' </summary>
        Public Property LCVTimeItTakes As ListCollectionView
            Get
                Return _LCVTimeItTakes
            End Get
            Set(value As ListCollectionView)
                _LCVTimeItTakes = value
            End Set
        End Property

        ''' <summary>
        ''' The window reference is stored as given. The setter raises no notification and does
        ''' nothing else with the value.
        ''' </summary>
        Public Property [MainWindow] As Window
            Get
                Return _MainWindow
            End Get
            Set(value As Window)
                _MainWindow = value
            End Set
        End Property

        ''' <summary>
        ''' There is only a getter, so the dictionary object cannot be swapped through this
        ''' property. Callers holding it can still add and remove its string-keyed entries.
        ''' </summary>
        Public ReadOnly Property [FeatureAndOprPresenterDictionary] As Dictionary(Of String, ViewModel_FeatureAndOperation)
            Get
                Return _FeatureAndOprPresenterDictionary
            End Get
        End Property

        ''' <summary>
        ''' The read mode is stored without notification, so a change made here is not pushed to
        ''' bound controls.
        ''' </summary>
        Public Property Einlesemodus As ENUM_EINLESEMODUSVWMP
            Get
                Return _Einlesemodus
            End Get
            Set(value As ENUM_EINLESEMODUSVWMP)
                _Einlesemodus = value
            End Set
        End Property

        ''' <summary>
        ''' From here on the worker-object properties are plain storage. Of these, only
        ''' AccessTheInspectionFilesComment and MappingPlanFeatureToCommandsPresenter raise
        ''' PropertyChanged; the others change without bindings being told.
        ''' </summary>
        Public Property ChangeManagerCompare As ClsChangeManagerCompare
            Get
                Return _ChangeManagerCompare
            End Get
            Set(value As ClsChangeManagerCompare)
                _ChangeManagerCompare = value
            End Set
        End Property

        ''' <summary>
        ''' Kept in its own field beside ChangeManagerCompare, so replacing one leaves the other as
        ''' it was.
        ''' </summary>
        Public Property ChangeManagerUpdate As ClsChangeManagerUpdate
            Get
                Return _ChangeManagerUpdate
            End Get
            Set(value As ClsChangeManagerUpdate)
                _ChangeManagerUpdate = value
            End Set
        End Property

        Public Property EinlesenMessprogramm As ClsEinlesenMessprogramm
            Get
                Return _EinlesenMessprogramm
            End Get
            Set(value As ClsEinlesenMessprogramm)
                _EinlesenMessprogramm = value
            End Set
        End Property

        Public Property ReplacePOVectorPoints As ClsReplacePOVectorPoints
            Get
                Return _ReplacePOVectorPoints
            End Get
            Set(value As ClsReplacePOVectorPoints)
                _ReplacePOVectorPoints = value
            End Set
        End Property

        Public Property WritePOAlignment As ClsWritePOAlignment
            Get
                Return _WritePOAlignment
            End Get
            Set(value As ClsWritePOAlignment)
                _WritePOAlignment = value
            End Set
        End Property

        Public Property ExportToFumFile As ClsExportToFumFile
            Get
                Return _ExportToFumFile
            End Get
            Set(value As ClsExportToFumFile)
                _ExportToFumFile = value
            End Set
        End Property

        Public Property ExportToXYZFiles As ClsExportToXYZFiles
            Get
                Return _ExportToXYZFiles
            End Get
            Set(value As ClsExportToXYZFiles)
                _ExportToXYZFiles = value
            End Set
        End Property

        Public Property WriteSelectedToCSVFile As ClsWriteSelectedToCSVFile
            Get
                Return _WriteSelectedToCSVFile
            End Get
            Set(value As ClsWriteSelectedToCSVFile)
                _WriteSelectedToCSVFile = value
            End Set
        End Property

        Public Property ShowVWMPsFromPP As ClsShowVWMPsFromPP
            Get
                Return _ShowVWMPsFromPP
            End Get
            Set(value As ClsShowVWMPsFromPP)
                _ShowVWMPsFromPP = value
            End Set
        End Property

        Public Property ImportXYZ As ClsImportXYZ
            Get
                Return _ImportXYZ
            End Get
            Set(value As ClsImportXYZ)
                _ImportXYZ = value
            End Set
        End Property

        Public Property GroupCommands As ClsGroupCommands
            Get
                Return _GroupCommands
            End Get
            Set(value As ClsGroupCommands)
                _GroupCommands = value
            End Set
        End Property

        Public Property ImportCSV As ClsImportCSV
            Get
                Return _ImportCSV
            End Get
            Set(value As ClsImportCSV)
                _ImportCSV = value
            End Set
        End Property

        Public Property ImportIppDms As ClsImportIppDms
            Get
                Return _ImportIppDms
            End Get
            Set(value As ClsImportIppDms)
                _ImportIppDms = value
            End Set
        End Property

        Public Property ExportToCoreView As ClsExportToCoreView
            Get
                Return _ExportToCoreView
            End Get
            Set(value As ClsExportToCoreView)
                _ExportToCoreView = value
            End Set
        End Property

        ''' <summary>
        ''' Same type as InspectionFilesFromComment below, but with a separate backing field, so the
        ''' two can hold different ClsExportToIP objects at the same time.
        ''' </summary>
        Public Property ExportToIP As ClsExportToIP
            Get
                Return _ExportToIP
            End Get
            Set(value As ClsExportToIP)
                _ExportToIP = value
            End Set
        End Property

        Public Property VerifyAll As ClsVerifyAll
            Get
                Return _VerifyAll
            End Get
            Set(value As ClsVerifyAll)
                _VerifyAll = value
            End Set
        End Property

        ''' <summary>
        ''' Typed ClsExportToIP rather than a type of its own. It is stored in
        ''' _InspectionFilesFromComment, independent of ExportToIP.
        ''' </summary>
        Public Property InspectionFilesFromComment As ClsExportToIP
            Get
                Return _InspectionFilesFromComment
            End Get
            Set(value As ClsExportToIP)
                _InspectionFilesFromComment = value
            End Set
        End Property
        ''' <summary>
        ''' One of the two worker properties that notify. Assigning a new command object makes bound
        ''' controls reread the property and the members they bind to.
        ''' </summary>
        Public Property AccessTheInspectionFilesComment As ClsAccessTheInspectionFilesCommentCommand
            Get
                Return _AccessTheInspectionFilesComment
            End Get
            Set(value As ClsAccessTheInspectionFilesCommentCommand)
                _AccessTheInspectionFilesComment = value
                ' Raised after the field is written, so handlers that read the property see the
                ' new object.
                OnPropertyChanged(NameOf(AccessTheInspectionFilesComment))
            End Set
        End Property


        ''' <summary>
        ''' A List, not an ObservableCollection. Adding or removing items inside it raises no
        ''' collection events, and the setter raises none either.
        ''' </summary>
        Public Property CompareOptimizedFeatAndOprPresenterList As List(Of ViewModel_FeatureAndOperation)
            Get
                Return _CompareOptimizedFeatAndOprPresenterList
            End Get
            Set(value As List(Of ViewModel_FeatureAndOperation))
                _CompareOptimizedFeatAndOprPresenterList = value
            End Set
        End Property

        Public Property ViewOperations As ClsViewOperations
            Get
                Return _ViewOperations
            End Get
            Set(value As ClsViewOperations)
                _ViewOperations = value
            End Set
        End Property

        ''' <summary>
        ''' Notifies like AccessTheInspectionFilesComment, so views bound to the mapping presenter
        ''' follow a replacement.
        ''' </summary>
        Public Property MappingPlanFeatureToCommandsPresenter As ClsInspectionPlanMappen
            Get
                Return _MappingPlanFeatureToCommandsPresenter
            End Get
            Set(value As ClsInspectionPlanMappen)
                _MappingPlanFeatureToCommandsPresenter = value
                ' Raised after the assignment, so readers see the new presenter.
                OnPropertyChanged(NameOf(MappingPlanFeatureToCommandsPresenter))
            End Set
        End Property

        ''' <summary>
        ''' Stored without notification. Changing it does not update bound controls.
        ''' </summary>
        Public Property CreatePresentersMode As ENUM_CREATE_PRESENTERS
            Get
                Return _CreatePresentersMode
            End Get
            Set(value As ENUM_CREATE_PRESENTERS)
                _CreatePresentersMode = value
            End Set
        End Property

        ''' <summary>
        ''' Used as the class part of error captions, as in the layout command.
        ''' </summary>
        Private Const ConstClassName As String = NameOf(ViewModel_CSVFeatures)

#End Region 'Fields
#Region "Methods"

#End Region 'Methods
    End Class 'ViewModel_CSVFeatures
End Namespace 'ViewModel
