' Supplies the view model's toolbar and menu commands, rebuilds the filter option lists, and lets
' the user pick INS files to import. Every command property is created on its first read and
' cached in a backing field, which pairs an execute handler with an enable predicate. Many
' predicates depend on the shared VM_PCD connection being present with an accessible part program.
' Some also depend on AccessTheInspectionFilesComment holding inspection files of a matching type.
' Option Compare Text makes this file's string = and <> comparisons case-insensitive.
Option Compare Text

Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.IO
Imports System.Runtime.Versioning
Imports System.Windows
Imports CSVConverter.DataAccessFromXMLFile.ClsRecentFileList
Imports CSVConverter.Viewmodel.ClsGetStatusOfFeaturesFromRecentCSVFileXML
Imports CSVToPCDConverter_NS.clsRecentDate
Imports Common.BMW.Export.Ipp.Constants
Imports Common.CommonEnumerations
Imports Common.CommonEnumerations.ENUM_COMPANIES
Imports Common.PCDConnect
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.ProcessINSFile.ProcessINSFile.ClsCSVFeatures
Imports Common.Presentation.ViewModel
Imports Common.SerializableCommentClasses.ClsStorePartprogramFileNamesInComment
Imports Common.SerializableCommentClasses.IPP_DMS
Imports CSVConverter.Common.CommonConstants
Imports CSVConverter.Common.ConstantsFileTypes
Imports System.ComponentModel.DesignerCategoryAttribute
Imports System.Reflection
Imports CommunityToolkit.Mvvm.ComponentModel
Imports Common.BasisKlassen.RelayCommand
Imports Common.WpfCustomControlLib
Imports Common.PCDConnect.ViewModel
Imports Common.PCDInfo.ProbeData
Imports CSVToPCDConverter_NS.ViewModel.Services
Imports CSVConverter.Common

Namespace ViewModel
    Partial Public Class ViewModel_CSVFeatures
        Inherits ViewModelBaseCommon

        ''' <summary>
        ''' Recreates every filter option collection from its enum's values, then writes back the
        ''' group filter of the current company, so the user's choice survives the rebuild. All
        ''' errors, including an unknown company, end in a warning box rather than propagating to
        ''' the caller.
        ''' </summary>
        Public Sub RefreshEnumCollections()
            ' Builds the caption used for errors from the class constant and the running method's
            ' name, e.g. ConstClassName followed by " - RefreshEnumCollections()".
            Dim ConstMethodName As String = $"{ConstClassName} - {New StackTrace().GetFrame(0).GetMethod().Name}()"

            Try

                ' Current selections are read before the collections are replaced; the
                ' null-conditional access gives Nothing for each one when there is no feature view
                ' model yet.
                Dim DummySiteSelection As ENUM_CARSIDE? = VM_FeaturesAndOperationsInExecutionOrder?.SelectedCarSide
                Dim DummyFilterTELRILIN As ENUM_FILTER_TELRILIN? = VM_FeaturesAndOperationsInExecutionOrder?.SelectedGroupFilterTELRILIN
                Dim DummyFilterLanromex As ENUM_FILTER_LANROMEX? = VM_FeaturesAndOperationsInExecutionOrder?.SelectedGroupFilterLanromex
                Dim DummyFilterEvlelix As ENUM_FILTER_EVLELIX? = VM_FeaturesAndOperationsInExecutionOrder?.SelectedGroupFilterEvlelix
                Dim DummyFilterGM As ENUM_FILTER_GM? = VM_FeaturesAndOperationsInExecutionOrder?.SelectedGroupFilterGM
                Dim DummyFilterBMW As ENUM_FILTER_BMW? = VM_FeaturesAndOperationsInExecutionOrder?.SelectedGroupFilterBMW
                Dim DummyFilterNorralor As ENUM_FILTER_NORRALOR? = VM_FeaturesAndOperationsInExecutionOrder?.SelectedGroupFilterNorralor
                Dim DummyFilterGeneric As ENUM_FILTER_GENERIC? = VM_FeaturesAndOperationsInExecutionOrder?.SelectedGroupFilterGeneric

                ' Each list is a fresh ObservableCollection holding all members of its enum, in
                ' the order Enum.GetValues returns them.
                EnumCarsideValues = New ObservableCollection(Of ENUM_CARSIDE)([Enum].GetValues(GetType(ENUM_CARSIDE)).Cast(Of ENUM_CARSIDE)())
                EnumFilterTELRILINValues = New ObservableCollection(Of ENUM_FILTER_TELRILIN)([Enum].GetValues(GetType(ENUM_FILTER_TELRILIN)).Cast(Of ENUM_FILTER_TELRILIN)())
                EnumFilterLanromexValues = New ObservableCollection(Of ENUM_FILTER_LANROMEX)([Enum].GetValues(GetType(ENUM_FILTER_LANROMEX)).Cast(Of ENUM_FILTER_LANROMEX)())
                EnumFilterEvlelixValues = New ObservableCollection(Of ENUM_FILTER_EVLELIX)([Enum].GetValues(GetType(ENUM_FILTER_EVLELIX)).Cast(Of ENUM_FILTER_EVLELIX)())
                EnumFilterGMValues = New ObservableCollection(Of ENUM_FILTER_GM)([Enum].GetValues(GetType(ENUM_FILTER_GM)).Cast(Of ENUM_FILTER_GM)())
                EnumLevelFilterLanromexValues = New ObservableCollection(Of ENUM_LEVEL_FILTER_LANROMEX)([Enum].GetValues(GetType(ENUM_LEVEL_FILTER_LANROMEX)).Cast(Of ENUM_LEVEL_FILTER_LANROMEX)())
                EnumFilterBMWValues = New ObservableCollection(Of ENUM_FILTER_BMW)([Enum].GetValues(GetType(ENUM_FILTER_BMW)).Cast(Of ENUM_FILTER_BMW)())
                EnumFilterNorralorValues = New ObservableCollection(Of ENUM_FILTER_NORRALOR)([Enum].GetValues(GetType(ENUM_FILTER_NORRALOR)).Cast(Of ENUM_FILTER_NORRALOR)())
                EnumFilterGenericValues = New ObservableCollection(Of ENUM_FILTER_GENERIC)([Enum].GetValues(GetType(ENUM_FILTER_GENERIC)).Cast(Of ENUM_FILTER_GENERIC)())

                ' Without a feature view model there is nothing to restore, so the method stops
                ' after rebuilding the lists; this also guarantees the .Value calls below are
                ' reached only when the selections were read from a real object.
                If VM_FeaturesAndOperationsInExecutionOrder Is Nothing Then
                    Return
                End If

                ' Only the filter belonging to the configured company is written back; the other
                ' captured selections are left as they are.
                Select Case VM_CSVSettings.Firma
                    ' TELRILIN, OPEL and PSA all share the TELRILIN filter enum.
                    Case ENUM_COMPANIES.TELRILIN,
                            ENUM_COMPANIES.OPEL,
                            ENUM_COMPANIES.PSA
                        VM_FeaturesAndOperationsInExecutionOrder.SelectedGroupFilterTELRILIN = DummyFilterTELRILIN.Value

                    Case ENUM_COMPANIES.BMW
                        VM_FeaturesAndOperationsInExecutionOrder.SelectedGroupFilterBMW = DummyFilterBMW.Value

                    Case ENUM_COMPANIES.Evlelix
                        VM_FeaturesAndOperationsInExecutionOrder.SelectedGroupFilterEvlelix = DummyFilterEvlelix.Value

                    Case ENUM_COMPANIES.Lanromex
                        VM_FeaturesAndOperationsInExecutionOrder.SelectedGroupFilterLanromex = DummyFilterLanromex.Value

                    Case ENUM_COMPANIES.GM
                        VM_FeaturesAndOperationsInExecutionOrder.SelectedGroupFilterGM = DummyFilterGM.Value
                    Case ENUM_COMPANIES.Generic
                        VM_FeaturesAndOperationsInExecutionOrder.SelectedGroupFilterGeneric = DummyFilterGeneric.Value
                    Case Else
                        ' A company not listed above is reported through the Catch block below, so
                        ' the user sees the message rather than an unhandled exception.
                        Throw New Exception($"{ConstMethodName} : Firma nicht erkannt!")

                End Select
            Catch ex As Exception
                ' The message box caption is ConstMethodName, which identifies the failing method.
                CustomMessageBox.Show(ex.Message, ConstMethodName, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

        End Sub

        ''' <summary>
        ''' Created on first access and then reused, so bindings always see the same
        ''' AsyncRelayCommand with ExecuteCompareAsync and its CanExecuteCompare gate.
        ''' </summary>
        Public ReadOnly Property Command_CompareFeatures() As AsyncRelayCommand
            Get
                If _Command_CompareFeatures Is Nothing Then
                    _Command_CompareFeatures = New AsyncRelayCommand(AddressOf ExecuteCompareAsync, AddressOf CanExecuteCompare)
                End If
                Return _Command_CompareFeatures
            End Get
        End Property


        Public ReadOnly Property Command_ImportINS() As RelayCommand
            Get
                If _Command_ImportINS Is Nothing Then
                    ' The predicate always returns True; any blocking happens inside the handler,
                    ' such as the licence check.
                    _Command_ImportINS = New RelayCommand(AddressOf OnClickExecute_ImportINS, Function(o) True)
                End If
                Return _Command_ImportINS
            End Get
        End Property

        ''' <summary>
        ''' Settings are saved before anything else. With no licence the method returns silently.
        ''' Otherwise it shows a multi-select open dialog for INS files, starting in the folder
        ''' chosen as the comment below describes. Picking at least one file replaces the global
        ''' feature store with a new empty ClsCSVFeatures and stores the first file's path for the
        ''' next call.
        ''' </summary>
        Private Sub OnClickExecute_ImportINS()
            Try
                ' Persists any pending setting changes even when the licence check then stops the
                ' method.
                My.Settings.Save()

                If Not IsLizensePresent() Then Return

                Dim dInit As DirectoryInfo = Nothing
                ' The folder of the stored INS file is used only if it exists. An empty
                ' setting or a missing folder falls back to My
                ' Documents.
                If My.Settings.sLastSelectedINSFile <> String.Empty Then
                    ' GetDirectoryName strips the file name, e.g. a stored path ending in
                    ' \Parts\a.ins gives the \Parts folder.
                    Dim d As New DirectoryInfo(Path.GetDirectoryName(My.Settings.sLastSelectedINSFile))
                    If d.Exists Then dInit = d
                End If
                If dInit Is Nothing Then
                    dInit = New DirectoryInfo(Environment.GetFolderPath(System.Environment.SpecialFolder.MyDocuments))
                End If

                ' The dialog title and filter text come from the localization service, so their
                ' wording depends on the active language resources.
                Dim selectedFiles = s_fileDialogService.PickOpenFiles(
                    New FileDialogOptions With {
                        .Title = s_localizationService.GetString("CommonDialog_OpenINSFile"),
                        .InitialDirectory = dInit,
                        .DefaultExtension = "ins",
                        .LegacyFilter = s_localizationService.GetString("odlgImportINS_Filter"),
                        .EnsureFileExists = True,
                        .Multiselect = True
                    })

                ' A cancelled dialog yields no files and leaves both the global feature store and
                ' the stored path unchanged.
                If selectedFiles.Count > 0 Then
                    ' The previous features are discarded here, before anything else is done with
                    ' the selected files.
                    Module_GlobalDeclarations.m_AllCSVFeatures = New ClsCSVFeatures()
                    ' Only the first file of a multi-selection is remembered; its folder becomes
                    ' the next dialog's starting point.
                    My.Settings.sLastSelectedINSFile = selectedFiles.Item(0).FullName
                    My.Settings.Save()
                End If

            Catch ex As Exception
                ' Any failure, including an unreadable stored path, is reported with the method
                ' name as the caption.
                s_dialogService.ShowError(ex.Message, NameOf(OnClickExecute_ImportINS))
            End Try

        End Sub



        ''' <summary>
        ''' Enabled through CanExecuteWithActivePartProgram; the handler opens the verify pane.
        ''' </summary>
        Public ReadOnly Property Command_ShowVerifyPane() As RelayCommand
            Get
                If _Command_ShowVerifyPane Is Nothing Then
                    _Command_ShowVerifyPane = New RelayCommand(AddressOf Execute_ShowVerifyPane, AddressOf CanExecuteWithActivePartProgram)
                End If
                Return _Command_ShowVerifyPane
            End Get
        End Property


        ''' <summary>
        ''' Both delegates carry WithParameter in their names; the command parameter from the
        ''' binding reaches them.
        ''' </summary>
        Public ReadOnly Property Command_ShowStatusFeaturesPane() As RelayCommand
            Get
                If _Command_ShowStatusFeaturesPane Is Nothing Then
                    _Command_ShowStatusFeaturesPane = New RelayCommand(AddressOf ShowStatusFeaturesPaneWithParameter, AddressOf CanShowStatusFeaturesPaneWithParameter)
                End If
                Return _Command_ShowStatusFeaturesPane
            End Get
        End Property

        ''' <summary>
        ''' Runs the same WriteToCommentCommand handler as Command_WriteToCommentCommand but is
        ''' gated by CanWriteFileToComment instead of the PCD accessibility check.
        ''' </summary>
        Public ReadOnly Property Command_WriteFileToComment() As RelayCommand
            Get
                If _Command_WriteFileToComment Is Nothing Then
                    _Command_WriteFileToComment = New RelayCommand(AddressOf WriteToCommentCommand, AddressOf CanWriteFileToComment)
                End If
                Return _Command_WriteFileToComment
            End Get
        End Property

        ''' <summary>
        ''' Lazily created, like all commands here; CanCompareDebug decides when the debug
        ''' comparison is offered.
        ''' </summary>
        Public ReadOnly Property Command_CompareDebug() As RelayCommand
            Get
                If _Command_CompareDebug Is Nothing Then
                    _Command_CompareDebug = New RelayCommand(AddressOf CompareDebug, AddressOf CanCompareDebug)
                End If
                Return _Command_CompareDebug
            End Get
        End Property

        ''' <summary>
        ''' CanZeigeEigenschaftenPCDApplication controls when the properties of the PCD application
        ''' may be shown.
        ''' </summary>
        Public ReadOnly Property Command_ZeigeEigenschaftenPCDApplication() As RelayCommand
            Get
                If _Command_ZeigeEigenschaftenPCDApplication Is Nothing Then
                    _Command_ZeigeEigenschaftenPCDApplication = New RelayCommand(AddressOf ZeigeEigenschaftenPCDApplication, AddressOf CanZeigeEigenschaftenPCDApplication)
                End If
                Return _Command_ZeigeEigenschaftenPCDApplication
            End Get
        End Property


        ''' <summary>
        ''' Typed RelayCommand(Of Boolean), so the binding's command parameter reaches both
        ''' EinlesenMessprogrammNeu and its gate as a Boolean.
        ''' </summary>
        Public ReadOnly Property Command_EinlesenMessprogrammNeu() As RelayCommand(Of Boolean)
            Get
                If _Command_EinlesenMessprogrammNeu Is Nothing Then
                    _Command_EinlesenMessprogrammNeu = New RelayCommand(Of Boolean)(AddressOf EinlesenMessprogrammNeu, AddressOf CanEinlesenMessprogrammNeu)
                End If
                Return _Command_EinlesenMessprogrammNeu
            End Get
        End Property


        ''' <summary>
        ''' ZeigePerformancePane runs only when CanZeigePerformancePane allows it.
        ''' </summary>
        Public ReadOnly Property Command_ZeigePerformancePane() As RelayCommand
            Get
                If _Command_ZeigePerformancePane Is Nothing Then
                    _Command_ZeigePerformancePane = New RelayCommand(AddressOf ZeigePerformancePane, AddressOf CanZeigePerformancePane)
                End If
                Return _Command_ZeigePerformancePane
            End Get
        End Property


        ''' <summary>
        ''' Backed by its own field; the gate CanAnzeigenDerAngehängtenMessprogramme decides
        ''' availability.
        ''' </summary>
        Public ReadOnly Property Command_AnzeigenDerAngehängtenMessprogramme() As RelayCommand
            Get
                If _Command_AnzeigenDerAngehängtenMessprogramme Is Nothing Then
                    _Command_AnzeigenDerAngehängtenMessprogramme = New RelayCommand(AddressOf AnzeigenDerAngehängtenMessprogramme, AddressOf CanAnzeigenDerAngehängtenMessprogramme)
                End If
                Return _Command_AnzeigenDerAngehängtenMessprogramme
            End Get
        End Property

        ''' <summary>
        ''' The parameter from the binding is passed to ComputeAutoMoveLineWithParameter and to its
        ''' gate.
        ''' </summary>
        Public ReadOnly Property Command_ComputeAutoMoveLine() As RelayCommand
            Get
                If _Command_ComputeAutoMoveLine Is Nothing Then
                    _Command_ComputeAutoMoveLine = New RelayCommand(AddressOf ComputeAutoMoveLineWithParameter, AddressOf CanComputeAutoMoveLineWithParameter)
                End If
                Return _Command_ComputeAutoMoveLine
            End Get
        End Property


        ''' <summary>
        ''' CreateSortedListViews is the handler and CanCreateSortedListViews the gate.
        ''' </summary>
        Public ReadOnly Property Command_CreateSortedListViews() As RelayCommand
            Get
                If _Command_CreateSortedListViews Is Nothing Then
                    _Command_CreateSortedListViews = New RelayCommand(AddressOf CreateSortedListViews, AddressOf CanCreateSortedListViews)
                End If
                Return _Command_CreateSortedListViews

            End Get

        End Property

        ''' <summary>
        ''' Execute_AutoInsertMoves runs only while CanExecute_AutoInsertMoves returns True.
        ''' </summary>
        Public ReadOnly Property Command_AutoInsertMoves() As RelayCommand
            Get
                If _Command_AutoInsertMoves Is Nothing Then
                    _Command_AutoInsertMoves = New RelayCommand(AddressOf Execute_AutoInsertMoves, AddressOf CanExecute_AutoInsertMoves)
                End If
                Return _Command_AutoInsertMoves

            End Get

        End Property


        ''' <summary>
        ''' Always enabled; the recent-CSV handler does its own checks.
        ''' </summary>
        Public ReadOnly Property Command_ImportRecentCSVDateiNeu() As RelayCommand
            Get
                If _Command_ImportRecentCSVDateiNeu Is Nothing Then
                    _Command_ImportRecentCSVDateiNeu = New RelayCommand(AddressOf OnClickExecute_ImportRecentCSV, Function(o) True)
                End If
                Return _Command_ImportRecentCSVDateiNeu
            End Get
        End Property


        ''' <summary>
        ''' Available only while a PCD view model exists and its part program is accessible;
        ''' Command_ReadFromCommand, Command_WriteToCommentCommand and
        ''' Command_ShowAlignmentInformation use the same test.
        ''' </summary>
        Public ReadOnly Property Command_CADInfo() As RelayCommand
            Get
                If _Command_CADInfo Is Nothing Then
                    _Command_CADInfo = New RelayCommand(AddressOf CADInfo,
                                                        Function(obj) VM_PCD IsNot Nothing AndAlso VM_PCD.IsPPAccessible)
                End If
                Return _Command_CADInfo
            End Get

        End Property

        ''' <summary>
        ''' Gated like Command_CADInfo: VM_PCD must exist and report IsPPAccessible.
        ''' </summary>
        Public ReadOnly Property Command_ReadFromCommand() As RelayCommand
            Get
                If _Command_ReadFromCommand Is Nothing Then
                    _Command_ReadFromCommand = New RelayCommand(AddressOf ReadFromCommand,
                                                                Function(obj) VM_PCD IsNot Nothing AndAlso VM_PCD.IsPPAccessible)
                End If
                Return _Command_ReadFromCommand
            End Get
        End Property

        ''' <summary>
        ''' Shares its handler with Command_WriteFileToComment; only the enable rule differs.
        ''' </summary>
        Public ReadOnly Property Command_WriteToCommentCommand() As RelayCommand
            Get
                If _Command_WriteToCommentCommand Is Nothing Then
                    _Command_WriteToCommentCommand = New RelayCommand(AddressOf WriteToCommentCommand,
                                                                      Function(obj) VM_PCD IsNot Nothing AndAlso VM_PCD.IsPPAccessible)
                End If
                Return _Command_WriteToCommentCommand
            End Get
        End Property



        ''' <summary>
        ''' Enabled only when the active part program is reachable and already contains the
        ''' inspection-files comment command. The Commands collection is looked up by that comment's
        ''' constant key.
        ''' </summary>
        Public ReadOnly Property Command_MappingOfInspectionPlanFeaturesToPCDCommands() As RelayCommand
            Get
                If _Command_MappingOfInspectionPlanFeaturesToPCDCommands Is Nothing Then
                    _Command_MappingOfInspectionPlanFeaturesToPCDCommands = New RelayCommand(AddressOf ShowInspectionPlanMapping,
                        Function(obj)
                            If VM_PCD IsNot Nothing AndAlso VM_PCD.ActivePartProgramm IsNot Nothing AndAlso VM_PCD.IsPPAccessible Then
                                Dim PPCommands As PCDLRN.Commands = VM_PCD.ActivePartProgramm.Commands
                                ' A missing Commands collection or a missing comment command both
                                ' disable the mapping view.
                                If PPCommands IsNot Nothing AndAlso PPCommands.Item(ClsInspectionFiles.Const_InspectionFiles_Comment) IsNot Nothing Then
                                    Return True
                                End If
                            End If
                            Return False
                        End Function)
                End If
                Return _Command_MappingOfInspectionPlanFeaturesToPCDCommands
            End Get
        End Property

        ''' <summary>
        ''' The predicate checks in order: PCD accessibility, presence of inspection files, presence
        ''' of the EUID mapping comment, then the file type. Only IppDms and IppDmsCSVFeaturesOnly
        ''' enable the export.
        ''' </summary>
        Public ReadOnly Property Command_ToIppDMS() As RelayCommand
            Get
                If _Command_ToIppDMS Is Nothing Then
                    _Command_ToIppDMS = New RelayCommand(AddressOf ToIppDMS,
                        Function(obj)
                            ' Only an existing but inaccessible VM_PCD disables the command here.
                            ' When VM_PCD is Nothing this test is False and evaluation goes on to
                            ' the comment checks.
                            If VM_PCD IsNot Nothing AndAlso Not VM_PCD.IsPPAccessible Then
                                Return False
                            ElseIf AccessTheInspectionFilesComment Is Nothing OrElse AccessTheInspectionFilesComment.InspectionFiles Is Nothing Then
                                Return False
                            ElseIf AccessTheInspectionFilesComment.CmdIPEUIDMappenComment IsNot Nothing Then
                                ' Example: with a mapping comment present, type
                                ' IppDmsCSVFeaturesOnly returns True, while any other type falls
                                ' to Case Else and returns False.
                                Select Case AccessTheInspectionFilesComment.InspectionFiles.InspectionFilesType
                                    Case ClsInspectionFiles.ENUM_INPECTIONFILES_TYPE.IppDms,
                                         ClsInspectionFiles.ENUM_INPECTIONFILES_TYPE.IppDmsCSVFeaturesOnly
                                        Return True
                                    Case Else
                                        Return False
                                End Select
                            Else
                                Return False
                            End If
                        End Function)
                End If
                Return _Command_ToIppDMS
            End Get
        End Property

        ''' <summary>
        ''' Enable rule for the product-structure import: the same checks as Command_ToIppDMS, but
        ''' ending in an exact type test.
        ''' </summary>
        Public ReadOnly Property Command_ImportIppDMSProductStructure() As RelayCommand
            Get
                If _Command_ImportIppDMSProductStructure Is Nothing Then
                    ' Uses the same gate as Command_ToIppDMS, naming only IppDms (IppDmsCSVFeaturesOnly
                    ' is the same type: the CSV-features-only import stores the plan as IPPDMS too).
                    _Command_ImportIppDMSProductStructure = New RelayCommand(AddressOf OnExecute_ImportIppDMSProductStructure,
                        Function(obj)
                            If VM_PCD IsNot Nothing AndAlso Not VM_PCD.IsPPAccessible Then
                                Return False
                            ElseIf AccessTheInspectionFilesComment Is Nothing OrElse AccessTheInspectionFilesComment.InspectionFiles Is Nothing Then
                                Return False
                            ElseIf AccessTheInspectionFilesComment.CmdIPEUIDMappenComment IsNot Nothing AndAlso AccessTheInspectionFilesComment.InspectionFiles.InspectionFilesType = ClsInspectionFiles.ENUM_INPECTIONFILES_TYPE.IppDms Then
                                Return True
                            Else
                                Return False
                            End If
                        End Function)
                End If
                Return _Command_ImportIppDMSProductStructure
            End Get
        End Property


        ''' <summary>
        ''' Alignment information needs an accessible part program, tested the same way as
        ''' Command_CADInfo.
        ''' </summary>
        Public ReadOnly Property Command_ShowAlignmentInformation() As RelayCommand
            Get
                If _Command_ShowAlignmentInformation Is Nothing Then
                    _Command_ShowAlignmentInformation = New RelayCommand(AddressOf OnExecute_ShowAlignmentInformation,
                                                                         Function(obj) VM_PCD IsNot Nothing AndAlso VM_PCD.IsPPAccessible)
                End If
                Return _Command_ShowAlignmentInformation
            End Get
        End Property

        ''' <summary>
        ''' Bindable flag backed by _IsImportImbeddedPossible.
        ''' </summary>
        Public Property IsImportImbeddedPossible As Boolean
            Get
                Return _IsImportImbeddedPossible
            End Get
            Set(value As Boolean)
                _IsImportImbeddedPossible = value
                ' Raises the change notification on every assignment, even when the value is
                ' unchanged.
                OnPropertyChanged
            End Set
        End Property

        ''' <summary>
        ''' The handler writes embedded inspection files. Its gate is OnCanExecute_ImportEmbedded,
        ''' the only enable rule here shared by name with the embedded import.
        ''' </summary>
        Public ReadOnly Property Command_WriteImbeddedInspectionFiles() As RelayCommand
            Get
                If _Command_WriteImbeddedInspectionFiles Is Nothing Then
                    _Command_WriteImbeddedInspectionFiles = New RelayCommand(AddressOf OnExecute_WriteImbbededInspectionFiles, AddressOf OnCanExecute_ImportEmbedded)
                End If
                Return _Command_WriteImbeddedInspectionFiles
            End Get
        End Property

        ''' <summary>
        ''' Enabled through NoIsBusy, so availability follows that busy check rather than the PCD
        ''' state.
        ''' </summary>
        Public ReadOnly Property Command_ImportImbeddedCSVFeaturesOnly() As RelayCommand
            Get
                If _Command_ImportImbeddedCSVFeaturesOnly Is Nothing Then
                    _Command_ImportImbeddedCSVFeaturesOnly = New RelayCommand(AddressOf OnClickExecute_ImportEmbedded, AddressOf NoIsBusy)
                End If
                Return _Command_ImportImbeddedCSVFeaturesOnly
            End Get
        End Property

        ''' <summary>
        ''' Always enabled; OnClickExecute_ImportIppDMS runs on every invocation.
        ''' </summary>
        Public ReadOnly Property Command_ImportIppDms() As RelayCommand
            Get
                If _Command_ImportIppDms Is Nothing Then
                    _Command_ImportIppDms = New RelayCommand(AddressOf OnClickExecute_ImportIppDMS, Function(o) True)
                End If
                Return _Command_ImportIppDms
            End Get
        End Property

        ''' <summary>
        ''' Refreshes the list collection view when CanExecute_UpdateListCollectionView permits it.
        ''' </summary>
        Public ReadOnly Property Command_UpdateListCollectionView() As RelayCommand
            Get
                If _Command_UpdateListCollectionView Is Nothing Then
                    _Command_UpdateListCollectionView = New RelayCommand(AddressOf OnClickExecute_UpdateListCollectionView, AddressOf CanExecute_UpdateListCollectionView)
                End If
                Return _Command_UpdateListCollectionView
            End Get
        End Property

        ''' <summary>
        ''' Imports only the CSV features of an IPP-DMS plan, gated by
        ''' OnCanExecuteImportCSVFeaturesOnly.
        ''' </summary>
        Public ReadOnly Property Command_ImportIppDmsCSVFeaturesOnly() As RelayCommand
            Get
                If _Command_ImportIppDmsCSVFeaturesOnly Is Nothing Then
                    _Command_ImportIppDmsCSVFeaturesOnly = New RelayCommand(AddressOf OnClickExecute_ImportIppDmsCSVFeaturesOnly, AddressOf OnCanExecuteImportCSVFeaturesOnly)
                End If
                Return _Command_ImportIppDmsCSVFeaturesOnly
            End Get
        End Property

        ''' <summary>
        ''' Reopens the most recent IPP-DMS import when IsExecuteImportRecentIppMDSPossible returns
        ''' True.
        ''' </summary>
        Public ReadOnly Property Command_ImportRecentIppDMS() As RelayCommand
            Get
                If _Command_ImportRecentIppDMS Is Nothing Then
                    _Command_ImportRecentIppDMS = New RelayCommand(AddressOf OnClickExecute_ImportRecentIppDMS, AddressOf IsExecuteImportRecentIppMDSPossible)
                End If
                Return _Command_ImportRecentIppDMS
            End Get
        End Property

    End Class
End Namespace
