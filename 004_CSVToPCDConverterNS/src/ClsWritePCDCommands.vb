' Writes the CSV features and operations marked in the presenter into the active part program
' through the PCDLRN automation objects. WritePCDCommandsAsync runs the chain: connect, reject
' inch programs, import IPD defaults, verify, check RMEAS chains and feature support on the UI
' thread, write on a worker thread, then let CompleteWriteOperationsAsync update the workspace.
' The checks send messenger messages that lead to the task dialog methods here, and those methods
' leave the user's choice in UnsupportedFeaturesMode, DimensionsAboveFeatureMode or
' IsWriteRMEASFeatures for the caller to read. Option Compare Text makes the = comparisons and
' string Select Case tests here case-insensitive.
Option Compare Text

Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports System.Windows
Imports System.Windows.Input

Imports Common.BasisKlassen
Imports Common.BasisKlassen.Messages
Imports Common.CommonEnumerations
Imports Common.Helper
Imports Common.Presentation
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.PCDWrapper
Imports Common.PCDWrapper.SharedClasses
Imports Common.ProcessIPDFile.ProcessIPDFile.IPDDefaults
Imports Common.WpfCustomControlLib
Imports Common.WriteToPCD.WriteFeaturesToPP

Imports CommunityToolkit.Mvvm.Messaging

Imports CSVConverter.DataAccessFromXMLFile
Imports CSVConverter.Viewmodel.Base

Imports CSVToPCDConverter_NS.General
Imports CSVToPCDConverter_NS.Messages
Imports CSVToPCDConverter_NS.ViewModel

Imports MeasuredFeatures.View.ViewModelView
Imports System.IO
Imports System.Threading
Imports System.Windows.Threading
Imports TaskDialogInterop

''' <summary>
''' One instance serves the presenter given to the constructor, but the Verify and Validate methods
''' reassign CSVFeaturesPresenter to the presenter they receive. Fields such as i_PCD, i_Cmds, the
''' unsupported-feature lists and the two mode properties carry results from one step to the next.
''' Calling the public methods out of the order WritePCDCommandsAsync uses leaves those fields as
''' the previous call set them.
''' </summary>
Public Class ClsWritePCDCommands
#Region "Members"

    ''' <summary>
    ''' These four are copied from the presenter in the constructor. Because they are ReadOnly they
    ''' never change afterwards, even when a later Verify or Validate call points
    ''' CSVFeaturesPresenter at another presenter.
    ''' </summary>
    Private ReadOnly WorkspacePresenter As ViewModel_Workspace
    Private ReadOnly StatusBarPresenter As StatusBarViewModel.ClsStatusBarPresenter
    Private ReadOnly MainWindowPresenter As ViewModel_MainWindow
    Private ReadOnly i_VM_PCD As Common.PCDConnect.ViewModel.ViewModel_PCDConnect
    Private i_OpenFileDialog_CSV As System.Windows.Forms.OpenFileDialog
    ''' <summary>
    ''' A new source is created at the start of every WritePCDCommandsAsync run and shared with the
    ''' workspace and the status bar so either can cancel the run. It is disposed and set to Nothing
    ''' when that run ends.
    ''' </summary>
    Private _cancellationTokenSource As CancellationTokenSource

    ''' <summary>
    ''' Set when WritePCDCommandsAsync starts and read by CompleteWriteOperationsAsync, which traces
    ''' how long the run took.
    ''' </summary>
    Private DateTimeBefore As Date
    ''' <summary>
    ''' InitializePCD fills both fields through ByRef and overwrites them on every call. After a
    ''' partial connection the application can be set while the part program is still Nothing.
    ''' </summary>
    Private i_PCD As PCDLRN.Application
    Private i_Pp As PCDLRN.PartProgram

    ''' <summary>
    ''' i_Cmds is the command list from InitializePCD. i_Cmd is the command that
    ''' PositionCursor.BasedOnSettings returns in Create_ThePPOrXMLFileFromTheCSVFileAsync, and it
    ''' is the insertion point given to the arm assignment and to the writer.
    ''' </summary>
    Private i_Cmds As PCDLRN.Commands
    Private i_Cmd As PCDLRN.Command

    ''' <summary>
    ''' All four lists are replaced by new empty collections at the start of each
    ''' Verify_ThatAllMarkedFeaturesAreSupported call and filled there, so each dialog method that
    ''' reads one shows the latest check. One item can be in two lists, for example in the laser
    ''' list and in the standard-part list.
    ''' </summary>
    Private i_VM_UnsupportedLaserFeatures As Common.MTObservableCollection.MTObservableCollection(Of ViewModel_FeatureAndOperation)
    Private i_VM_UnsupportedTactileFeatureList As Common.MTObservableCollection.MTObservableCollection(Of ViewModel_FeatureAndOperation)
    Private i_VM_UnsupportedBKFeatureList As Common.MTObservableCollection.MTObservableCollection(Of ViewModel_FeatureAndOperation)
    Private i_VM_UnsupportedStandardPartsFoundList As Common.MTObservableCollection.MTObservableCollection(Of ViewModel_FeatureAndOperation)
    ''' <summary>
    ''' This class never assigns this list itself. It is handed to
    ''' ClsVerify.IfDimensionsCanBeWrittenBelowFeatures in WritePCDCommandsAsync and read
    ''' afterwards, and the dimensions dialog checks it for Nothing before using it.
    ''' </summary>
    Private i_VM_DimensionsAboveFeaturesList As Common.MTObservableCollection.MTObservableCollection(Of ViewModel_FeatureAndOperation)

    Private ReadOnly i_Operation As ENUM_OPERATION

    ''' <summary>
    ''' Set by WritePCDCommandsAsync from the presenter's feature view.
    ''' Create_ThePPOrXMLFileFromTheCSVFileAsync builds its write list from it, so that method
    ''' depends on WritePCDCommandsAsync having run first on this instance.
    ''' </summary>
    Dim CollectionView_FeatureAndOperation As System.Windows.Data.ListCollectionView
    Private FeatureAndOperationsPresenster As ViewModel_FeaturesAndOperationsInExecutionOrder

    Private _VM_SettingsLanromex As ViewModel_Settings_Lanromex

    Private ReadOnly LastWriteTimeUtcIPDFile As Date
    Private ReadOnly Localize As Common.Localization.CSVConverterView.ViewModel.LocalizeCSV
    ''' <summary>
    ''' Prefix for the method names that the catch blocks use as message box captions, giving for
    ''' example "ClsWritePCDCommands - InitializePCD()".
    ''' </summary>
    Private Const ConstClassName As String = "ClsWritePCDCommands"
    Private CSVFeaturesPresenter As ViewModel_CSVFeatures
    Private ReadOnly CSVFeatures As ClsCSVFeatures
    Private ReadOnly SettingsPresenter As ViewModel_Settings
    ''' <summary>
    ''' Because this field is Shared, every instance reads dialog and activity texts from the same
    ''' service. SetLocalizationService replaces it, and the default reads resx resources.
    ''' </summary>
    Private Shared s_localizationService As ViewModel.Services.ILocalizationService = New ViewModel.Services.ResxLocalizationService()

    ''' <summary>
    ''' Verify_ThatAllMarkedFeaturesAreSupported resets the mode to NOT_FOUND. The
    ''' unsupported-feature dialogs set ONLY_UNMARK_UNSUPPORTED_FEATURES on close, cancel or the
    ''' first command button, and SKIP_UNSUPPORTED_FEATURES on the second button.
    ''' WritePCDCommandsAsync continues only for NOT_FOUND and SKIP_UNSUPPORTED_FEATURES.
    ''' ONLY_UNSELECT_UNSUPPORTED_FEATURES is never set in this class.
    ''' </summary>
    Enum ENUM_UNSUPPORTED_FEATURES
        NOT_FOUND
        SKIP_UNSUPPORTED_FEATURES
        ONLY_UNMARK_UNSUPPORTED_FEATURES
        ONLY_UNSELECT_UNSUPPORTED_FEATURES
    End Enum
    ''' <summary>
    ''' In Validate_ThatReferencedFeaturesAreSelected, BFC_FILE walks the presenter's marked items
    ''' and any other value walks the marked view of the ESF list.
    ''' </summary>
    Enum ENUM_RMEAS_WRITECASE
        CSV_FILE
        BFC_FILE
    End Enum

    ''' <summary>
    ''' The constructor starts with CANCEL_EDIT_INSERTION_POINT, and only the dimensions dialog
    ''' changes the value. WritePCDCommandsAsync stops on CANCEL_EDIT_INSERTION_POINT and goes on to
    ''' write on SKIP_FEATURES.
    ''' </summary>
    Enum ENUM_DIMENSIONS_ABOVE_FEATURES
        CANCEL_EDIT_INSERTION_POINT
        SKIP_FEATURES
    End Enum
    ''' <summary>
    ''' Each delegate field is bound to one dialog method of this instance. The OpenDelegate
    ''' messages sent through WeakReferenceMessenger are built with this instance and the current
    ''' presenter.
    ''' </summary>
    Public Delegate Sub RMEASDelegate(VM_CSVFeatures As ViewModel_CSVFeatures)
    ''' <summary>
    ''' A lambda is used here because OpenRMEASTaskDialog has an extra optional parameter. Through
    ''' this delegate IsPOPunkte always stays False, so no "_PO" suffix is added.
    ''' </summary>
    Public DelegateOpenRMEASTaskDialog As New RMEASDelegate(Sub(x) OpenRMEASTaskDialog(x))

    Public Delegate Sub CircularRMEASDelegate(VM_CSVFeatures As ViewModel_CSVFeatures)
    Public DelegateCircularRMEAS As New CircularRMEASDelegate(AddressOf CircularRMEASTaskDialog)

    Public Delegate Sub RMEASFeatureMissingDelegate(VM_CSVFeatures As ViewModel_CSVFeatures)
    Public DelegateRMEASFeatureMissing As New RMEASFeatureMissingDelegate(AddressOf RMEASFeatureMissingTaskDialog)

    Public Delegate Sub UnsupportedLaserFeaturesDelegate(VM_CSVFeatures As ViewModel_CSVFeatures)
    Public DelegateUnsupportedLaserFeaturesTaskDialog As New UnsupportedLaserFeaturesDelegate(AddressOf UnsupportedLaserFeaturesTaskDialog)
    Public Delegate Sub UnsupportedTaktileSpaghettiCodedFeaturesDelegate(VM_CSVFeatures As ViewModel_CSVFeatures)
    Public DelegateUnsupportedTaktileSpaghettiCodedFeaturesTaskDialog As New UnsupportedTaktileSpaghettiCodedFeaturesDelegate(AddressOf UnsupportedTaktileSpaghettiCodedFeaturesTaskDialog)
    Public Delegate Sub UnsupportedBKFeaturesDelegate(VM_CSVFeatures As ViewModel_CSVFeatures)
    Public DelegateUnsupportedBKFeaturesTaskDialog As New UnsupportedBKFeaturesDelegate(AddressOf UnsupportedBKFeaturesTaskDialog)
    Public Delegate Sub UnsupportedStandardPartsFoundDelegate(VM_CSVFeatures As ViewModel_CSVFeatures)
    Public DelegateUnsupportedStandardPartsFoundTaskDialog As New UnsupportedStandardPartsFoundDelegate(AddressOf UnsupportedStandardPartsFoundTaskDialog)

    Public Delegate Sub InsertionPointForDimensionIsAboveFeatureDelegate(VM_CSVFeatures As ViewModel_CSVFeatures)
    Public DelegateInsertionPointForDimensionIsAboveFeatureTaskDialog As New InsertionPointForDimensionIsAboveFeatureDelegate(AddressOf InsertionPointForDimensionIsAboveFeatureTaskDialog)


    ''' <summary>
    ''' Copied from the argument of WritePCDCommandsAsync and passed unchanged through
    ''' PerformWriteOperationsAsync and Create_ThePPOrXMLFileFromTheCSVFileAsync to the writer.
    ''' </summary>
    Private AddFeaturesInMarkedIndexOrder As Boolean = False

    Public Property VM_SettingsLanromex As ViewModel_Settings_Lanromex
        Get
            Return _VM_SettingsLanromex
        End Get
        Set(value As ViewModel_Settings_Lanromex)
            _VM_SettingsLanromex = value
        End Set
    End Property

    ''' <summary>
    ''' Localize_Messages fills these status-bar texts once, from the constructor. It is private and
    ''' called nowhere else, so a language switch after construction does not reach them. i_sOf is
    ''' the word placed between the two counts of the first progress message.
    ''' </summary>
    Private i_sOf As String
    Private i_Activity_WritingAutomationCommandsFor As String
    Private i_Activity_SortingFeaturesAndOPRInExecutionOrder As String
    Private i_Activity_MirroringFeaturesAndOPR As String
    Private i_Activity_SortingFeaturesAndOPRBySets As String
    Private i_Activity_CreatingTheExecutionOrderedList As String
    Private i_Activity_AnalyzingTheArmAssignment As String
    Private i_Activity_ProcessingTOLStatements As String
    Private i_Activity_AssigningTGAndTOLStatements As String
    Private i_Activity_AssigningMSTStatements As String
    Private i_Activity_AssigningTXTStatements As String
    Private i_Activity_AssigningFeaturesToTheOperations As String
    Private i_Activity_SortingFeaturesInsideOfOperations As String
    Private i_Activity_AnalyzingSupportedFeaturesAndOperations As String
    Private i_Activity_VerifiyingThatFeaturesAndOperationsExistsOnlyOnce As String
    Private i_Activity_VerifiyingThatStandardPartArePresent As String
    Private i_Activity_VerifiyingThatMSTStatementsAreComplete As String
    Private i_Activity_VerifiyingTheExistenceOfFeaturesThatAreMarkedToMirror As String
    Private i_Activity_VerifiyingThatOPRStatementsAreComplete As String
    Private i_Activity_VerifiyingThatDISTStatementsAreComplete As String
    Private i_Activity_VerifiyingIfFeatureExistsInPP As String
    Private i_Activity_VerifiyingIfFeatureOrOPRWereModified As String
    Private i_Activity_Ready As String
    Private i_SelectedLanguage As String

    Private _IPD As Common.ProcessIPDFile.ProcessIPDFile.IPDFile
    Private _UnsupportedFeaturesMode As ENUM_UNSUPPORTED_FEATURES

    Private _DimensionsAboveFeatureMode As ENUM_DIMENSIONS_ABOVE_FEATURES

    Public Property IPD As Common.ProcessIPDFile.ProcessIPDFile.IPDFile
        Get
            Return _IPD
        End Get
        Set(value As Common.ProcessIPDFile.ProcessIPDFile.IPDFile)
            _IPD = value
        End Set
    End Property
    Public Property UnsupportedFeaturesMode As ENUM_UNSUPPORTED_FEATURES
        Get
            Return _UnsupportedFeaturesMode
        End Get
        Set(value As ENUM_UNSUPPORTED_FEATURES)
            _UnsupportedFeaturesMode = value
        End Set
    End Property
    Public Property DimensionsAboveFeatureMode As ENUM_DIMENSIONS_ABOVE_FEATURES
        Get
            Return _DimensionsAboveFeatureMode
        End Get
        Set(value As ENUM_DIMENSIONS_ABOVE_FEATURES)
            _DimensionsAboveFeatureMode = value
        End Set
    End Property
#End Region

#Region "Construction"
    ''' <summary>
    ''' Everything the class needs is taken from the presenter: its features, settings,
    ''' localization, workspace, PCD view model, main window and status bar. If one of these reads
    ''' throws, the message box shows the error and the fields assigned after that point stay
    ''' Nothing.
    ''' </summary>
    Public Sub New(_CSVFeaturesPresenter As ViewModel_CSVFeatures)

        MyBase.New()
        UnsupportedFeaturesMode = ENUM_UNSUPPORTED_FEATURES.NOT_FOUND
        DimensionsAboveFeatureMode = ENUM_DIMENSIONS_ABOVE_FEATURES.CANCEL_EDIT_INSERTION_POINT
        Dim methodName As String = $"{ConstClassName} - Sub New()"

        Try
            CSVFeaturesPresenter = _CSVFeaturesPresenter
            CSVFeatures = CSVFeaturesPresenter.CSVFeatures
            SettingsPresenter = CSVFeaturesPresenter.VM_CSVSettings
            Localize = CSVFeaturesPresenter.Localize
            WorkspacePresenter = CSVFeaturesPresenter.VM_AvalonWorkspace
            i_VM_PCD = WorkspacePresenter.VM_PCD
            MainWindowPresenter = CSVFeaturesPresenter.VM_MainWindow
            StatusBarPresenter = CSVFeaturesPresenter.VM_MainWindow.VM_StatusBar

            ' This call has to come after CSVFeaturesPresenter is assigned, because
            ' Localize_Messages reads i_sOf from the presenter's Localize object.
            Localize_Messages()

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, methodName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

    End Sub
#End Region

#Region "Properties"
    ''' <summary>
    ''' The verify loop overwrites this flag for each feature, so after the loop it holds the laser
    ''' result of the last feature checked.
    ''' </summary>
    Private _IsWrittenAsLaserFeature As Boolean
    Public Property IsWrittenAsLaserFeature As Boolean
        Get
            Return _IsWrittenAsLaserFeature
        End Get
        Set(value As Boolean)
            _IsWrittenAsLaserFeature = value
        End Set
    End Property
    ''' <summary>
    ''' Returns Nothing before the first run and after each run, because WritePCDCommandsAsync
    ''' disposes and clears the source at the end of a run.
    ''' </summary>
    Public ReadOnly Property CurrentCancellationTokenSource As CancellationTokenSource
        Get
            Return _cancellationTokenSource
        End Get
    End Property

#End Region

#Region "Write Operations"
    ''' <summary>
    ''' Runs synchronously on the worker thread that WritePCDCommandsAsync starts with Task.Run. It
    ''' reconnects to the part program, takes the ordered feature list from the presenter, reports
    ''' progress 0 and 100, and rethrows every failure so the awaiting method sees it.
    ''' </summary>
    Private Sub PerformWriteOperationsAsync(
    MarkedFeaturesList As List(Of ViewModel_FeatureAndOperation),
    progress As IProgress(Of ClsStatusBarInfo),
    cancellationToken As CancellationToken)

        Dim MethodName As String = $"{ConstClassName} - {NameOf(PerformWriteOperationsAsync)}()"
        Try
            ' Check for cancellation
            cancellationToken.ThrowIfCancellationRequested()

            ' 1. Initialize PCD
            If Not InitializePCD(i_PCD, i_Pp, i_Cmds, CSVFeaturesPresenter) Then
                ' If the application, part program or command list is missing, the step ends here
                ' without an exception. WritePCDCommandsAsync then goes on to
                ' CompleteWriteOperationsAsync as if the write had finished.
                Return
            End If
            Dim wPP As New ClsPPWrapper(i_Pp)
            Dim wEditWindow As New ClsEditWindowWrapper(wPP.EditWindow)

            ' 2. Perform the actual "write" operations
            Dim wAddedCmdLst As New List(Of ViewModel_FeatureAndOperation)
            ' GetOrderedICSVFeaturesList receives an empty list. The list it returns is cleared
            ' and refilled later, so its count here is used for the first progress message, for
            ' example "0 of 12" with twelve entries.
            Dim FeaturesAndOperationsInExecutionOrder = CSVFeaturesPresenter.GetOrderedICSVFeaturesList(wAddedCmdLst)

            progress.Report(New ClsStatusBarInfo With {.Value = 0, .Text = i_Activity_WritingAutomationCommandsFor, .Message = $"0 {i_sOf} {FeaturesAndOperationsInExecutionOrder.Count}"})

            ' Create_ThePPOrXMLFileFromTheCSVFileAsync returns False only when its own
            ' InitializePCD call fails, because every other failure leaves it as an exception.
            ' That False is turned into an InvalidOperationException here so the awaiting task
            ' faults.
            If Not Create_ThePPOrXMLFileFromTheCSVFileAsync(FeaturesAndOperationsInExecutionOrder, AddFeaturesInMarkedIndexOrder, progress, cancellationToken) Then
                Throw New InvalidOperationException("Write operation failed")
            End If
            ' The last report sets the bar to 100 with the localized Ready text. The "Completed"
            ' message text is fixed and not localized.
            progress.Report(New ClsStatusBarInfo With {.Value = 100, .Text = i_Activity_Ready, .Message = "Completed"})

        Catch ex As OperationCanceledException
            ' The PCD view timer is switched back on before rethrowing, because
            ' Create_ThePPOrXMLFileFromTheCSVFileAsync switches it off while writing. The empty
            ' inner catch stops a failure there from replacing the cancellation exception.
            Trace.WriteLine("Write operations cancelled by user in PerformWriteOperationsAsync")
            Try
                If WorkspacePresenter?.DispatcherTimerPCDView IsNot Nothing Then
                    WorkspacePresenter.DispatcherTimerPCDView.IsEnabled = True
                End If
            Catch
            End Try
            Throw  ' Re-throw to be caught by execute method

        Catch ex As Exception
            ' Any other error gets the same timer restore and is then rethrown to
            ' WritePCDCommandsAsync, whose general catch shows it in a message box.
            Trace.WriteLine($"Error in PerformWriteOperationsAsync: {ex.Message}")
            Try
                If WorkspacePresenter?.DispatcherTimerPCDView IsNot Nothing Then
                    WorkspacePresenter.DispatcherTimerPCDView.IsEnabled = True
                End If
            Catch
            End Try
            Throw  ' Re-throw to be caught by execute method
        End Try

    End Sub

    ''' <summary>
    ''' Prepares and runs one write pass. It clears the per-run lists, reconnects, recounts the
    ''' marked items and flags some operations as already written. It then places the cursor and
    ''' builds the write list from the marked rows in IndexInMarkedItems order, unmarks rows that
    ''' already have a command, and hands the rest to ClsWriteFeaturesToPP.
    ''' </summary>
    Private Function Create_ThePPOrXMLFileFromTheCSVFileAsync(FeaturesAndOperationsInExecutionOrder As ICSVFeatures, _AddFeaturesInMarkedIndexOrder As Boolean, progress As IProgress(Of ClsStatusBarInfo), cancellationToken As CancellationToken) As Boolean

        Dim CreatePPOrXMLFileFromTheCSVFileSuccess As Boolean = False
        Dim MethodName As String = $"{ConstClassName} - {NameOf(Create_ThePPOrXMLFileFromTheCSVFileAsync)}"

        Try
            cancellationToken.ThrowIfCancellationRequested()
            Dim StartDateTime As DateTime = Date.Now
            Dim wCSVFeatures As ClsCSVFeatures = CSVFeaturesPresenter.CSVFeatures
            ' Clears the counters and lists left on the shared ClsCSVFeatures object by an earlier
            ' run: the required standard parts, the not-yet-supported items, the items that did
            ' not import, and the group healing list.
            With wCSVFeatures
                .NumberOfMarkedFeatures = 0
                .i_BenoetigteNormteile.Clear()
                .allNotYetSupportedFeaturesAndOperations.Clear()
                .NumberOfMarkedFeatures = 0
                .allCSVFeaturesThatDidNotImport.Clear()
                .XMLHealingList_Groups.Clear()
            End With
            ' Firma is read once here and used only to decide on the extra import comments and
            ' header assignments below.
            Dim Firma = CSVFeaturesPresenter.CSVFeatures.CSVSettings.Firma

            If Not InitializePCD(i_PCD, i_Pp, i_Cmds, CSVFeaturesPresenter) Then Exit Function
            ' The PCD info object is rebuilt from the application's FullName on each run.
            i_VM_PCD.PCDInfo = New Common.PCDInfo.ClsPCDInfo(i_VM_PCD.PCD.FullName)

            ' For this one company value, import comments are written first. Header assignments
            ' are then anchored at the last command of the list, using the first item of the
            ' presenter's execution order and the inspection files from the comment.
            If Firma = ENUM_COMPANIES.BMW Then
                cancellationToken.ThrowIfCancellationRequested()
                Schreibe_BMWIpp.Schreibe_BMWIppImportComments(i_Cmds, wCSVFeatures, ENUM_ARMASSIGNMENT.None, Nothing, CSVFeaturesPresenter.AccessTheInspectionFilesComment.InspectionFiles)
                Schreibe_BMWIpp.Schreibe_BMWIppHeaderAssignments(i_Cmds.LastCommand, CSVFeaturesPresenter.CSVFeatures.AllCSVFeaturesAndOperationsInExecutionOrder.FirstOrDefault, CSVFeaturesPresenter.AccessTheInspectionFilesComment.InspectionFiles)
            End If

            Try
                ' The part program setting is switched off before writing. The empty catch means a
                ' program that rejects the setting still gets written.
                i_Pp.PartProgramSettings.ResetGlobalsWhenBranching = 0
            Catch exReset As Exception
            End Try

            ' An item counts only when it is marked, is not an alignment or Einstellpunkt
            ' selection, and is not already in the part program. For example, 7 marked items of
            ' which 1 is an alignment and 2 are already present give a count of 4.
            CSVFeaturesPresenter.CSVFeatures.NumberOfMarkedFeatures = 0

            For Each wFeatOrOpr As ICSVFeature In FeaturesAndOperationsInExecutionOrder
                cancellationToken.ThrowIfCancellationRequested()
                ' Every item starts the pass with IsWrittenAlready False, so a flag from an
                ' earlier run cannot carry over.
                wFeatOrOpr.IsWrittenAlready = False
                If wFeatOrOpr.IsMarkedForWriteIt AndAlso Not wFeatOrOpr.IsSelectedAsAlignmentOrEinstellpunkt AndAlso Not wFeatOrOpr.IsAlreadyPresentInPP Then
                    CSVFeaturesPresenter.CSVFeatures.NumberOfMarkedFeatures += 1
                End If

                Dim wOPR As CSV_OPR = TryCast(wFeatOrOpr, CSV_OPR)
                ' A marked DIST, SYM, PLN or SPT operation is flagged as written already when a
                ' CSV feature with the operation's name exists but is not marked. Option Compare
                ' Text also matches these type names in lower case.
                If wFeatOrOpr.IsMarkedForWriteIt AndAlso wOPR IsNot Nothing Then
                    Select Case wOPR.OperationType
                        Case "DIST", "SYM", "PLN", "SPT"
                            Dim wCSVFeature As ClsCSVFeature = ClsCSVFeatures.FindCSVFeatureByName(wOPR.Name, wCSVFeatures.AllCSVFeaturesAndOperationsInExecutionOrder)
                            If wCSVFeature IsNot Nothing AndAlso Not wCSVFeature.IsMarkedForWriteIt Then
                                wOPR.IsWrittenAlready = True
                            End If
                    End Select
                End If
            Next

            cancellationToken.ThrowIfCancellationRequested()
            ' The cursor is placed outside all features, as the settings specify. The command
            ' returned is the insertion point for the arm assignment and for ClsWriteFeaturesToPP.
            i_Cmd = PositionCursor.BasedOnSettings(i_Cmds, CSVFeaturesPresenter.VM_CSVSettings.CSVSettings, PositionCursor.ENUM_FOR.CursorPosition_for_Outside_all_Features)

            Dim wDuringImport As New ClsDuringImport()
            ' The arm environment is assigned at that insertion point before the writer object is
            ' created with the same command.
            wDuringImport.AssignArmEnvironment(CSVFeaturesPresenter, i_Cmd)

            Dim WriteFeaturesToPP As New ClsWriteFeaturesToPP(i_Cmd, CSVFeaturesPresenter.CSVFeatures, CSVFeaturesPresenter.WrappedPPs, progress)

            i_PCD.Maximize()

            ' Whether the PCD application stays visible while writing follows the IsPCDVisible
            ' setting of the presenter.
            If CSVFeaturesPresenter.VM_CSVSettings.IsPCDVisible Then
                i_VM_PCD.IsPCDVisible = True
            Else
                i_VM_PCD.IsPCDVisible = False
            End If

            ' The write order comes from the collection view, not from the list passed in. It
            ' takes only marked rows, sorted by IndexInMarkedItems, which OpenRMEASTaskDialog
            ' renumbers in RMEAS order. Rows numbered 3, 1, 2 are written in the order 1, 2, 3.
            Dim cmdlist = CollectionView_FeatureAndOperation.Cast(Of ViewModel_FeatureAndOperation).Where(Function(x) x.IsMarkedForWriteIt = True).OrderBy(Function(x) x.IndexInMarkedItems).ToList
            Dim dlg = cmdlist
            Dim lst2 As List(Of ICSVFeature) = (From pgitem As ViewModel_FeatureAndOperation In dlg
                                                Select pgitem.ICSVFeatureItem
                   ).ToList

            ' The list passed in is cleared and refilled in place with the feature items of the
            ' sorted rows. Afterwards it holds exactly the marked items in marked-index order.
            FeaturesAndOperationsInExecutionOrder.Clear()
            For Each i In lst2
                FeaturesAndOperationsInExecutionOrder.Add(i)
            Next

            Dim ftlst As List(Of ViewModelBase_Feature) = Enumerable.ToList(Of ViewModelBase_Feature)(cmdlist)
            ' Only rows that are marked and have neither a command nor a vector point in the part
            ' program are written. With 5 marked rows where one already exists in the program,
            ' vmlist holds 4 rows.
            Dim vmlist As List(Of ViewModelBase_Feature) = (From item In ftlst Where item.IsMarkedForWriteIt = True AndAlso item.IsAlreadyPresentInPP = False AndAlso item.IsVectorPointAlreadyPresentInPP = False).ToList

            ' Rows left out of vmlist lose their mark, so the view shows afterwards which ones
            ' were skipped.
            For Each ft In ftlst
                If vmlist.IndexOf(ft) = -1 Then
                    ft.IsMarkedForWriteIt = False
                    If Debugger.IsAttached Then Stop
                End If
            Next

            ' The same list object is stored on the features object as the order by sets, so both
            ' names refer to one list.
            CSVFeaturesPresenter.CSVFeatures.AllCSVFeaturesAndOperationsInExecutionOrderOrderedBySets = FeaturesAndOperationsInExecutionOrder

            ' With nothing left to write, the writer is not called, yet the method still reports
            ' success.
            If FeaturesAndOperationsInExecutionOrder.Count > 0 Then
                cancellationToken.ThrowIfCancellationRequested()

                ' Do Not show the PCD View While the Commands are written
                WorkspacePresenter.DispatcherTimerPCDView.IsEnabled = False
                ' PCD events are detached and the view timer is stopped while commands are
                ' written. The timer is switched back on after the writer returns and in both
                ' catch blocks.
                WorkspacePresenter.EventsPCD = Nothing
                ' Progress bar one is reset to 0 and made visible before the writer starts
                ' reporting through the same progress object.
                Dim statusInfo = New ClsStatusBarInfo With {.Hauptaktivität = Me.i_Activity_WritingAutomationCommandsFor, .ForProgressbar = ClsStatusBarInfo.ENUM_PROGRESSBAR.ONE}
                statusInfo.ProgressbarOne.Value = 0
                statusInfo.ProgressbarOne.Visibility = Visibility.Visible
                progress.Report(statusInfo)

                ' The writer gets the filtered view models in vmlist, the features object, the
                ' insertion command, the group setting, the marked-index flag, the workspace list
                ' for recently added commands, progress and the cancellation token.
                WriteFeaturesToPP.Schreibe_CSVFeaturesInsMessprogramm(vmlist, CSVFeaturesPresenter.CSVFeatures, i_Cmd, CSVFeaturesPresenter.VM_CSVSettings.IsWriteGroups, True, _AddFeaturesInMarkedIndexOrder, WorkspacePresenter.RecentAddedCommandsList, progress, cancellationToken)
                WorkspacePresenter.DispatcherTimerPCDView.IsEnabled = True
            End If

            ' Check for cancellation after long operations
            cancellationToken.ThrowIfCancellationRequested()

            ' Write operations finished
            CreatePPOrXMLFileFromTheCSVFileSuccess = True

        Catch ex As OperationCanceledException
            ' Operation was cancelled
            Trace.WriteLine("Create_ThePPOrXMLFileFromTheCSVFileAsync cancelled")
            ' On cancellation the timer is switched back on and the exception is rethrown, so the
            ' task ends as cancelled.
            Try
                If WorkspacePresenter?.DispatcherTimerPCDView IsNot Nothing Then
                    WorkspacePresenter.DispatcherTimerPCDView.IsEnabled = True
                End If
            Catch
            End Try
            ' Re-throw to mark task as cancelled
            Throw
        Catch ex As Exception
            ' Critical error - show message and notify
            Trace.WriteLine($"Error in Create_ThePPOrXMLFileFromTheCSVFileAsync: {ex.Message}")
            Try
                If WorkspacePresenter?.DispatcherTimerPCDView IsNot Nothing Then
                    WorkspacePresenter.DispatcherTimerPCDView.IsEnabled = True
                End If
            Catch
            End Try
            ' Display error message
            Try
                ' This code runs on a worker thread, so the message box is shown through the
                ' application dispatcher. If that fails, the failure is only traced, and the
                ' original exception is rethrown in either case.
                Application.Current.Dispatcher.Invoke(Sub()
                                                          CustomMessageBox.Show(ex.Message, MethodName, MessageBoxButton.OK, MessageBoxImage.Warning)
                                                      End Sub)
            Catch msgEx As Exception
                Trace.WriteLine($"Failed to show error message on UI thread: {msgEx.Message}")
            End Try
            Throw
        End Try

        ' Reached with False only when InitializePCD failed above, because every other path either
        ' set True or threw.
        Return CreatePPOrXMLFileFromTheCSVFileSuccess

    End Function

    ''' <summary>
    ''' Replaces the shared service for all instances and throws ArgumentNullException on Nothing.
    ''' Dialogs opened afterwards use the new service, but activity texts that existing instances
    ''' already loaded keep their old values.
    ''' </summary>
    Public Shared Sub SetLocalizationService(localizationService As ViewModel.Services.ILocalizationService)
        ArgumentNullException.ThrowIfNull(localizationService, NameOf(localizationService))
        s_localizationService = localizationService
    End Sub

    ''' <summary>
    ''' Lists the missing RMEAS targets that are not marked yet and asks whether they should be
    ''' written, unless the dialog is switched off in the settings. The answer goes to
    ''' IsWriteRMEASFeatures. Then every missing target is marked anyway and the marked items get
    ''' new IndexInMarkedItems values in RMEAS order.
    ''' </summary>
    Public Sub OpenRMEASTaskDialog(VM_CSVFeatures As ViewModel_CSVFeatures, Optional IsPOPunkte As Boolean = False)

        Dim methodName As String = $"{ConstClassName} - {NameOf(OpenRMEASTaskDialog)}"

        Try
            Dim strFeatures As String = String.Empty
            For Each feat In VM_CSVFeatures.VM_MissingRMEASFeatureAndOPR

                ' Marked targets are left out of the text. An unmarked target A appears as an
                ' indented "A" line, or as "A_PO" when IsPOPunkte is True.
                If Not feat.IsMarkedForWriteIt Then
                    If IsPOPunkte Then
                        strFeatures = strFeatures & $"    {feat.Id}_PO" & vbNewLine
                    Else
                        strFeatures = strFeatures & $"    {feat.Id}" & vbNewLine
                    End If
                End If
            Next

            Dim dialog As TaskDialogOptions = New TaskDialogOptions()

            Dim sLanguage As String = CSVFeaturesPresenter.VM_CSVSettings.SelectedLanguage

            Dim MainInstruction As String = s_localizationService.GetString("TaskDialog_RMEAS_MainInstruction")
            Dim Content1 As String = s_localizationService.GetString("TaskDialog_RMEAS_Content_UnmarkedRMEASFeature")
            Dim Content2 As String = $" :{vbNewLine}{vbNewLine}{strFeatures}"
            Dim VerificationText As String = s_localizationService.GetString("TaskDialog_RMEAS_VerificationText")
            Dim CommandButton_Klick1 As String = s_localizationService.GetString("TaskDialog_RMEAS_CommandButtons_Ok")
            Dim CommandButton_Klick2 As String = s_localizationService.GetString("TaskDialog_RMEAS_CommandButtons_MarkFeatures")
            Dim CommandButton_Klick3 As String = s_localizationService.GetString("TaskDialog_RMEAS_CommandButtons_WriteFeatures")
            Dim ShowDetails As String = s_localizationService.GetString("TaskDialog_RMEAS_ShowDetails")
            Dim HideDetails As String = s_localizationService.GetString("TaskDialog_RMEAS_HideDetails")
            Dim ExpandedInfo As String = s_localizationService.GetString("TaskDialog_RMEAS_ExpandedInfo_RMEASFromGrid")

            With dialog
                .AllowDialogCancellation = True
                .Owner = Application.Current.MainWindow
                .Title = CSVFeaturesPresenter.VM_MainWindow.Title
                .MainInstruction = MainInstruction
                .Content = Content1 & Content2
                ' Command button index 0 is the mark-features button and index 1 is the
                ' write-features button. OK and Cancel are added as common buttons.
                .CommandButtons = New String() {CommandButton_Klick2, CommandButton_Klick3}
                .MainIcon = VistaTaskDialogIcon.Warning
                .CommonButtons = TaskDialogCommonButtons.OKCancel
                .ExpandedInfo = ExpandedInfo
                .ExpandedByDefault = True

                ' Specify callback and reference to caller.
                .CallbackData = VM_CSVFeatures
                ' The presenter is passed as callback data so the callback can switch the dialog
                ' setting off when the verification box is clicked.
                .Callback = AddressOf TaskDialogCallback_MarkRMEASFeature
            End With

            Dim result As TaskDialogResult = Nothing

            ' With the dialog switched off, writing the RMEAS targets is allowed without asking.
            If Not CSVFeaturesPresenter.VM_CSVSettings.IsZeigeRMEASDialog Then
                VM_CSVFeatures.IsWriteRMEASFeatures = True

            Else
                result = TaskDialog.Show(dialog)

                ' Cancelling or closing the dialog (Cancel, Escape, close box) or choosing the
                ' mark-features button stops the write, and the write-features button allows it.
                ' Any other outcome (OK) leaves IsWriteRMEASFeatures unchanged.
                If result.Result = TaskDialogSimpleResult.Close OrElse result.Result = TaskDialogSimpleResult.Cancel Then
                    VM_CSVFeatures.IsWriteRMEASFeatures = False

                Else
                    Select Case result.CommandButtonResult
                        Case 0
                            VM_CSVFeatures.IsWriteRMEASFeatures = False
                        Case 1
                            VM_CSVFeatures.IsWriteRMEASFeatures = True
                        Case Else


                    End Select
                End If
            End If

            ' All missing targets are marked whatever the user chose. The answer matters only
            ' through IsWriteRMEASFeatures, which Verify_ThatAllRMEASFeaturesAreAvailable returns.
            For Each feat In VM_CSVFeatures.VM_MissingRMEASFeatureAndOPR
                feat.IsMarkedForWriteIt = True
            Next

            ' The marked items are put into RMEAS order and numbered from 1 by their position. An
            ' ordered list B, A, C gives B=1, A=2, C=3, and
            ' Create_ThePPOrXMLFileFromTheCSVFileAsync later writes in that order.
            Dim cmdlist = VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder.Where(Function(x) x.IsMarkedForWriteIt = True).ToList
            Dim RmeasOrderedList = ViewModel_CSVFeatures.CreateRmeasOrderedList(cmdlist)

            For Each feat In RmeasOrderedList
                feat.IndexInMarkedItems = RmeasOrderedList.IndexOf(feat) + 1
            Next

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, methodName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

    End Sub
    ''' <summary>
    ''' Shows the items whose RMEAS target was not found in the list and always refuses the RMEAS
    ''' write. Each listed item is then marked and gets an error callout in the presenter's error
    ''' list.
    ''' </summary>
    Public Sub RMEASFeatureMissingTaskDialog(VM_CSVFeatures As ViewModel_CSVFeatures)

        Dim methodName As String = $"{ConstClassName} - {NameOf(RMEASFeatureMissingTaskDialog)}"

        Try
            Dim strFeatures As String = String.Empty

            For Each feat In VM_CSVFeatures.VM_RMEASFeatureNotAtAllInList
                strFeatures = strFeatures & $"    {feat.Id}" & vbNewLine
            Next

            Dim dialog As TaskDialogOptions = New TaskDialogOptions()

            Dim sLanguage As String = CSVFeaturesPresenter.VM_CSVSettings.SelectedLanguage

            Dim MainInstruction As String = s_localizationService.GetString("TaskDialog_RMEASFeatureMissing_MainInstruction")
            Dim Content1 As String = s_localizationService.GetString("TaskDialog_RMEASFeatureMissing_Content_1")
            Dim Content2 As String = $" :{vbNewLine}{vbNewLine}{strFeatures}{vbNewLine}{s_localizationService.GetString("TaskDialog_RMEASFeatureMissing_Content_2")}"
            Dim ShowDetails As String = s_localizationService.GetString("TaskDialog_RMEAS_ShowDetails")
            Dim HideDetails As String = s_localizationService.GetString("TaskDialog_RMEAS_HideDetails")
            Dim ExpandedInfo As String = s_localizationService.GetString("TaskDialog_RMEASFeatureMissing_ExpandedInfo")

            With dialog
                .AllowDialogCancellation = True
                .Owner = Application.Current.MainWindow
                .Title = CSVFeaturesPresenter.VM_MainWindow.Title
                .MainInstruction = MainInstruction
                .Content = Content1 & Content2
                .MainIcon = VistaTaskDialogIcon.Error
                .CommonButtons = TaskDialogCommonButtons.OKCancel
                .ExpandedByDefault = True
                .ExpandedInfo = ExpandedInfo

                ' Specify callback and reference to caller.
                .CallbackData = VM_CSVFeatures
            End With

            Dim result As TaskDialogResult = TaskDialog.Show(dialog)
            ' The dialog result is not read: whichever button closes the dialog, the write is
            ' refused.
            VM_CSVFeatures.IsWriteRMEASFeatures = False

            For Each feat In VM_CSVFeatures.VM_RMEASFeatureNotAtAllInList
                feat.IsMarkedForWriteIt = True

                ' The cast expects a CSV feature. An item of another type makes CType throw, and
                ' the catch below reports it and stops the loop.
                Dim CSVFeature = CType(feat.ICSVFeatureItem, ClsCSVFeature)
                ' The message text is fixed and not localized; it names the unresolved reference
                ' taken from GetTELRILIN_MEASURE_REF.
                Dim calloutMessage = New clsErrorWarningMessage(CSVFeature.CSVFeatureName, CSVFeature.LineNumberInCSVFile, $"RMEAS Referenz nicht in CSV Liste {CSVFeature.GetTELRILIN_MEASURE_REF}", ENUM_ERRORWARNING.ErrorWarnMsg_ERROR, CSVFeature.CSVFileName, "")

                Dim CalloutViewModel = New ViewModel_ErrorWarningMessage(calloutMessage, CSVFeature, VM_CSVFeatures)
                ' One callout is added per listed item, holding the feature name, its CSV line
                ' number and its file name.
                CSVFeaturesPresenter.VM_ErrorWarningMessages.Errors.Add(CalloutViewModel)
            Next
            Exit Sub

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, methodName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

    End Sub
    ''' <summary>
    ''' Uses the same pattern as the missing-target dialog, but lists the whole missing-RMEAS list
    ''' of the last check, not only the items that form the loop.
    ''' </summary>
    Public Sub CircularRMEASTaskDialog(VM_CSVFeatures As ViewModel_CSVFeatures)

        Dim methodName As String = $"{ConstClassName} - {NameOf(CircularRMEASTaskDialog)}"

        Try
            Dim strFeatures As String = String.Empty

            For Each feat In VM_CSVFeatures.VM_MissingRMEASFeatureAndOPR
                strFeatures = strFeatures & $"    {feat.Id}" & vbNewLine
            Next

            Dim dialog As TaskDialogOptions = New TaskDialogOptions()

            Dim sLanguage As String = CSVFeaturesPresenter.VM_CSVSettings.SelectedLanguage

            Dim MainInstruction As String = s_localizationService.GetString("TaskDialog_CircularRMEAS_MainInstruction")
            Dim Content1 As String = s_localizationService.GetString("TaskDialog_CircularRMEAS_Content_1")
            Dim Content2 As String = $" :{vbNewLine}{vbNewLine}{strFeatures}{vbNewLine}{s_localizationService.GetString("TaskDialog_CircularRMEAS_Content_2")}"
            Dim ShowDetails As String = s_localizationService.GetString("TaskDialog_RMEAS_ShowDetails")
            Dim HideDetails As String = s_localizationService.GetString("TaskDialog_RMEAS_HideDetails")
            Dim ExpandedInfo As String = s_localizationService.GetString("TaskDialog_CircularRMEAS_ExpandedInfo")

            With dialog
                .AllowDialogCancellation = True
                .Owner = Application.Current.MainWindow
                .Title = CSVFeaturesPresenter.VM_MainWindow.Title
                .MainInstruction = MainInstruction
                .Content = Content1 & Content2
                .MainIcon = VistaTaskDialogIcon.Error
                .CommonButtons = TaskDialogCommonButtons.OKCancel
                .ExpandedByDefault = True
                .ExpandedInfo = ExpandedInfo

                ' Specify callback and reference to caller.
                .CallbackData = VM_CSVFeatures
            End With

            Dim result As TaskDialogResult = TaskDialog.Show(dialog)
            ' As with the missing-target dialog, a detected loop always refuses the RMEAS write,
            ' whichever button is chosen.
            VM_CSVFeatures.IsWriteRMEASFeatures = False

            For Each feat In VM_CSVFeatures.VM_MissingRMEASFeatureAndOPR
                feat.IsMarkedForWriteIt = True

                Dim CSVFeature = CType(feat.ICSVFeatureItem, ClsCSVFeature)
                ' Fixed, non-localized text that names the reference from GetTELRILIN_MEASURE_REF.
                Dim calloutMessage = New clsErrorWarningMessage(CSVFeature.CSVFeatureName, CSVFeature.LineNumberInCSVFile, $"Zirkulare RMEAS Referenz zu {CSVFeature.GetTELRILIN_MEASURE_REF}", ENUM_ERRORWARNING.ErrorWarnMsg_ERROR, CSVFeature.CSVFileName, "")

                Dim CalloutViewModel = New ViewModel_ErrorWarningMessage(calloutMessage, CSVFeature, VM_CSVFeatures)
                CSVFeaturesPresenter.VM_ErrorWarningMessages.Errors.Add(CalloutViewModel)
            Next
            Exit Sub

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, methodName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

    End Sub

    ''' <summary>
    ''' Collects the distinct measuring keys of the unsupported laser items, shows them
    ''' comma-separated and turns the user's button into UnsupportedFeaturesMode. The caller unmarks
    ''' the items itself after sending the message.
    ''' </summary>
    Public Sub UnsupportedLaserFeaturesTaskDialog(VM_CSVFeatures As ViewModel_CSVFeatures)

        Dim methodName As String = $"{ConstClassName} - {NameOf(UnsupportedLaserFeaturesTaskDialog)}"

        Try
            Dim lstVWMP As New List(Of String)
            Dim strVWMP As String = String.Empty

            Dim IDs As New List(Of String)

            For Each feat In i_VM_UnsupportedLaserFeatures

                Dim vwmp = String.Empty
                ' Firma values 0, 2 and 3 use the VWMP of the row and value 5 uses the
                ' VCT_VECTOR_TYPE entry of the import dictionary. Any other value keeps an empty
                ' key, which still appears once in the text.
                Select Case VM_CSVFeatures.CSVFeatures.CSVSettings.Firma
                    Case 0, 2, 3
                        vwmp = feat.VWMP
                    Case 5
                        Dim vm = TryCast(feat.VM, ViewModel_CSVFeature)
                        If vm IsNot Nothing Then vwmp = vm.CSVFeature.ImportDictionary("VCT_VECTOR_TYPE")
                End Select

                ' List.IndexOf compares ordinally, so Option Compare Text has no effect here: the
                ' keys "x" and "X" are both listed. The keys X, X, Y give the text "X, Y".
                If lstVWMP.IndexOf(vwmp) = -1 Then
                    lstVWMP.Add(vwmp)
                    Select Case lstVWMP.Count
                        Case 1
                            strVWMP = vwmp
                        Case Else
                            strVWMP = String.Concat(strVWMP, ", ", vwmp)
                    End Select
                End If
            Next

            Dim dialog As TaskDialogOptions = New TaskDialogOptions()

            Dim sLanguage As String = CSVFeaturesPresenter.VM_CSVSettings.SelectedLanguage

            Dim MainInstruction As String = s_localizationService.GetString("TaskDialog_UnsupportedLaserFeatures_MainInstruction")
            Dim Content1 As String = s_localizationService.GetString("TaskDialog_UnsupportedLaserFeatures_Content_1")
            Dim Content2 As String = $" :{vbNewLine}{vbNewLine}{strVWMP}"
            Dim VerificationText As String = s_localizationService.GetString("TaskDialog_UnsupportedLaserFeatures_VerificationText")
            Dim CommandButton_Klick1 As String = s_localizationService.GetString("TaskDialog_UnsupportedLaserFeatures_CommandButtons_Ok")
            Dim CommandButton_Klick2 As String = s_localizationService.GetString("TaskDialog_UnsupportedLaserFeatures_CommandButtons_UnmarkFeatures")
            Dim CommandButton_Klick3 As String = s_localizationService.GetString("TaskDialog_UnsupportedLaserFeatures_CommandButtons_WriteFeatures")
            Dim ShowDetails As String = s_localizationService.GetString("TaskDialog_UnsupportedLaserFeatures_ShowDetails")
            Dim HideDetails As String = s_localizationService.GetString("TaskDialog_UnsupportedLaserFeatures_HideDetails")
            Dim ExpandedInfo As String = s_localizationService.GetString("TaskDialog_UnsupportedLaserFeatures_ExpandedInfo")

            With dialog
                .AllowDialogCancellation = True
                .Owner = Application.Current.MainWindow
                .Title = CSVFeaturesPresenter.VM_MainWindow.Title
                .MainInstruction = MainInstruction
                .Content = Content1 & Content2
                .CommandButtons = New String() {CommandButton_Klick2, CommandButton_Klick3}
                .MainIcon = VistaTaskDialogIcon.Error
                .ExpandedInfo = ExpandedInfo
                .ExpandedByDefault = True

                ' Specify callback and reference to caller.
                .CallbackData = VM_CSVFeatures
                .Callback = AddressOf TaskDialogCallback_UnmarkedFeatures
            End With

            Dim result As TaskDialogResult = Nothing
            result = TaskDialog.Show(dialog)

            ' Close, Cancel and button 0 all give ONLY_UNMARK_UNSUPPORTED_FEATURES, which makes
            ' WritePCDCommandsAsync stop. Only button 1 gives SKIP_UNSUPPORTED_FEATURES, which
            ' lets writing go on without these items.
            If result.Result = TaskDialogSimpleResult.Close OrElse result.Result = TaskDialogSimpleResult.Cancel Then
                UnsupportedFeaturesMode = ENUM_UNSUPPORTED_FEATURES.ONLY_UNMARK_UNSUPPORTED_FEATURES
            Else
                Select Case result.CommandButtonResult
                    Case 0
                        UnsupportedFeaturesMode = ENUM_UNSUPPORTED_FEATURES.ONLY_UNMARK_UNSUPPORTED_FEATURES
                    Case 1
                        UnsupportedFeaturesMode = ENUM_UNSUPPORTED_FEATURES.SKIP_UNSUPPORTED_FEATURES
                    Case Else
                End Select
            End If

            ' Every item still in the missing-RMEAS list from the last RMEAS check is marked for
            ' writing again, whichever button was chosen.
            For Each feat In VM_CSVFeatures.VM_MissingRMEASFeatureAndOPR
                feat.IsMarkedForWriteIt = True
            Next

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, methodName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

    End Sub

    ''' <summary>
    ''' Follows the same steps as the laser dialog, but runs over the unsupported tactile list and
    ''' uses the TaktilSpaghettiCoded resource keys.
    ''' </summary>
    Public Sub UnsupportedTaktileSpaghettiCodedFeaturesTaskDialog(VM_CSVFeatures As ViewModel_CSVFeatures)

        Dim methodName As String = $"{ConstClassName} - {NameOf(UnsupportedTaktileSpaghettiCodedFeaturesTaskDialog)}"

        Try
            Dim lstVWMP As New List(Of String)
            Dim strVWMP As String = String.Empty

            For Each feat In i_VM_UnsupportedTactileFeatureList

                Dim vwmp = String.Empty
                Select Case VM_CSVFeatures.CSVFeatures.CSVSettings.Firma
                    Case 0, 2, 3
                        vwmp = feat.VWMP
                    Case 5
                        Dim vm = TryCast(feat.VM, ViewModel_CSVFeature)
                        If vm IsNot Nothing Then vwmp = vm.CSVFeature.ImportDictionary("VCT_VECTOR_TYPE")
                End Select

                If lstVWMP.IndexOf(vwmp) = -1 Then
                    lstVWMP.Add(vwmp)
                    Select Case lstVWMP.Count
                        Case 1
                            strVWMP = vwmp
                        Case Else
                            strVWMP = String.Concat(strVWMP, ", ", vwmp)
                    End Select
                End If
            Next

            Dim dialog As TaskDialogOptions = New TaskDialogOptions()

            ' Access localized strings using resource manager
            Dim MainInstruction As String = s_localizationService.GetString("TaskDialog_UnsupportedTaktilSpaghettiCodedFeatures_MainInstruction")

            Dim Content1 As String = s_localizationService.GetString("TaskDialog_UnsupportedTaktilSpaghettiCodedFeatures_Content_1")
            Dim Content2 As String = $" :{vbNewLine}{vbNewLine}{strVWMP}"
            Dim CommandButton_Klick2 As String = s_localizationService.GetString("TaskDialog_UnsupportedTaktilSpaghettiCodedFeatures_CommandButtons_UnmarkFeatures")
            Dim CommandButton_Klick3 As String = s_localizationService.GetString("TaskDialog_UnsupportedTaktilSpaghettiCodedFeatures_CommandButtons_WriteFeatures")
            Dim ExpandedInfo As String = s_localizationService.GetString("TaskDialog_UnsupportedTaktilSpaghettiCodedFeatures_ExpandedInfo")

            With dialog
                .AllowDialogCancellation = True
                .Owner = Application.Current.MainWindow
                .Title = CSVFeaturesPresenter.VM_MainWindow.Title
                .MainInstruction = MainInstruction
                .Content = Content1 & Content2
                .CommandButtons = New String() {CommandButton_Klick2, CommandButton_Klick3}
                .MainIcon = VistaTaskDialogIcon.Error
                .ExpandedInfo = ExpandedInfo
                .ExpandedByDefault = True

                ' Specify callback and reference to caller.
                .CallbackData = VM_CSVFeatures
                .Callback = AddressOf TaskDialogCallback_UnmarkedFeatures
            End With

            Dim result As TaskDialogResult = Nothing
            result = TaskDialog.Show(dialog)

            If result.Result = TaskDialogSimpleResult.Close OrElse result.Result = TaskDialogSimpleResult.Cancel Then
                UnsupportedFeaturesMode = ENUM_UNSUPPORTED_FEATURES.ONLY_UNMARK_UNSUPPORTED_FEATURES
            Else
                Select Case result.CommandButtonResult
                    Case 0
                        UnsupportedFeaturesMode = ENUM_UNSUPPORTED_FEATURES.ONLY_UNMARK_UNSUPPORTED_FEATURES
                    Case 1
                        UnsupportedFeaturesMode = ENUM_UNSUPPORTED_FEATURES.SKIP_UNSUPPORTED_FEATURES
                    Case Else
                End Select
            End If

            For Each feat In VM_CSVFeatures.VM_MissingRMEASFeatureAndOPR
                feat.IsMarkedForWriteIt = True
            Next

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, methodName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

    End Sub

    ''' <summary>
    ''' Lists the Id of every BK item with no duplicate check, so the items A and B give "A, B".
    ''' Button and mode handling match the laser dialog.
    ''' </summary>
    Public Sub UnsupportedBKFeaturesTaskDialog(VM_CSVFeatures As ViewModel_CSVFeatures)

        Dim methodName As String = $"{ConstClassName} - {NameOf(UnsupportedBKFeaturesTaskDialog)}"

        Try
            Dim lstVWMP As New List(Of String)
            Dim strVWMP As String = String.Empty

            For Each feat In i_VM_UnsupportedBKFeatureList
                ' VB identifiers are case-insensitive, so feat.ID and feat.Id are the same member.
                lstVWMP.Add(feat.ID)
                Select Case lstVWMP.Count
                    Case 1
                        strVWMP = feat.Id
                    Case Else
                        strVWMP = String.Concat(strVWMP, ", ", feat.Id)
                End Select
            Next

            Dim dialog As TaskDialogOptions = New TaskDialogOptions()

            ' Access localized strings using resource manager
            Dim MainInstruction As String = s_localizationService.GetString("TaskDialog_UnsupportedBKFeatures_MainInstruction")

            Dim Content1 As String = s_localizationService.GetString("TaskDialog_UnsupportedBKFeatures_Content_1")
            Dim Content2 As String = $" :{vbNewLine}{vbNewLine}{strVWMP}"
            Dim CommandButton_Klick2 As String = s_localizationService.GetString("TaskDialog_UnsupportedBKFeatures_CommandButtons_UnmarkFeatures")
            Dim CommandButton_Klick3 As String = s_localizationService.GetString("TaskDialog_UnsupportedBKFeatures_CommandButtons_WriteFeatures")
            Dim ExpandedInfo As String = s_localizationService.GetString("TaskDialog_UnsupportedBKFeatures_ExpandedInfo")

            With dialog
                .AllowDialogCancellation = True
                .Owner = Application.Current.MainWindow
                .Title = CSVFeaturesPresenter.VM_MainWindow.Title
                .MainInstruction = MainInstruction
                .Content = Content1 & Content2
                .CommandButtons = New String() {CommandButton_Klick2, CommandButton_Klick3}
                .MainIcon = VistaTaskDialogIcon.Error
                .ExpandedInfo = ExpandedInfo
                .ExpandedByDefault = True

                ' Specify callback and reference to caller.
                .CallbackData = VM_CSVFeatures
                .Callback = AddressOf TaskDialogCallback_UnmarkedFeatures
            End With

            Dim result As TaskDialogResult = Nothing
            result = TaskDialog.Show(dialog)

            If result.Result = TaskDialogSimpleResult.Close OrElse result.Result = TaskDialogSimpleResult.Cancel Then
                UnsupportedFeaturesMode = ENUM_UNSUPPORTED_FEATURES.ONLY_UNMARK_UNSUPPORTED_FEATURES
            Else
                Select Case result.CommandButtonResult
                    Case 0
                        UnsupportedFeaturesMode = ENUM_UNSUPPORTED_FEATURES.ONLY_UNMARK_UNSUPPORTED_FEATURES
                    Case 1
                        UnsupportedFeaturesMode = ENUM_UNSUPPORTED_FEATURES.SKIP_UNSUPPORTED_FEATURES
                    Case Else
                End Select
            End If

            For Each feat In VM_CSVFeatures.VM_MissingRMEASFeatureAndOPR
                feat.IsMarkedForWriteIt = True
            Next

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, methodName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

    End Sub

    ''' <summary>
    ''' Shows one row per unsupported standard part with feature, standard part id, type and write
    ''' mode under a fixed German header line. Button and mode handling match the laser dialog, and
    ''' unlike the other unsupported dialogs it does not re-mark the missing RMEAS targets.
    ''' </summary>
    Public Sub UnsupportedStandardPartsFoundTaskDialog(VM_CSVFeatures As ViewModel_CSVFeatures)

        Dim methodName As String = $"{ConstClassName} - {NameOf(UnsupportedStandardPartsFoundTaskDialog)}"

        Try
            Dim StrNormteile As String = $"Feature, Normteil, Normteiltyp, Schreibmodus{Environment.NewLine}{Environment.NewLine}"

            For Each feat In i_VM_UnsupportedStandardPartsFoundList
                Dim vm = TryCast(feat.VM, ViewModel_CSVFeature)
                If vm IsNot Nothing Then
                    Dim f = vm.CSVFeature
                    ' A row has the form "F1, P7, T, mode" for feature F1 with standard part P7.
                    ' Items whose view model is not a CSV feature view model are left out.
                    StrNormteile &= $"{f.Id}, {f.Normteil.Id}, {f.Normteil.Typ}, {f.IsWrittenAs.IsWrittenAS}{Environment.NewLine}"
                End If

            Next

            Dim dialog As TaskDialogOptions = New TaskDialogOptions()

            ' Access localized strings using resource manager
            Dim MainInstruction As String = s_localizationService.GetString("TaskDialog_UnsupportedStandardPartsFound_MainInstruction")

            Dim Content1 As String = s_localizationService.GetString("TaskDialog_UnsupportedStandardPartsFound_Content_1")
            Dim Content2 As String = $" :{vbNewLine}{vbNewLine}"
            Dim CommandButton_Klick2 As String = s_localizationService.GetString("TaskDialog_UnsupportedStandardPartsFound_CommandButtons_UnmarkFeatures")
            Dim CommandButton_Klick3 As String = s_localizationService.GetString("TaskDialog_UnsupportedStandardPartsFound_CommandButtons_WriteFeatures")
            Dim ExpandedInfo As String = s_localizationService.GetString("TaskDialog_UnsupportedStandardPartsFound_ExpandedInfo")

            With dialog
                .AllowDialogCancellation = True
                .Owner = Application.Current.MainWindow
                .Title = CSVFeaturesPresenter.VM_MainWindow.Title
                .MainInstruction = MainInstruction
                .Content = Content1 & Content2 & StrNormteile
                .CommandButtons = New String() {CommandButton_Klick2, CommandButton_Klick3}
                .MainIcon = VistaTaskDialogIcon.Error
                .ExpandedInfo = ExpandedInfo
                .ExpandedByDefault = True

                ' Specify callback and reference to caller.
                .CallbackData = VM_CSVFeatures
                .Callback = AddressOf TaskDialogCallback_UnmarkedFeatures
            End With

            Dim result As TaskDialogResult = Nothing
            result = TaskDialog.Show(dialog)

            If result.Result = TaskDialogSimpleResult.Close OrElse result.Result = TaskDialogSimpleResult.Cancel Then
                UnsupportedFeaturesMode = ENUM_UNSUPPORTED_FEATURES.ONLY_UNMARK_UNSUPPORTED_FEATURES
            Else
                Select Case result.CommandButtonResult
                    Case 0
                        UnsupportedFeaturesMode = ENUM_UNSUPPORTED_FEATURES.ONLY_UNMARK_UNSUPPORTED_FEATURES
                    Case 1
                        UnsupportedFeaturesMode = ENUM_UNSUPPORTED_FEATURES.SKIP_UNSUPPORTED_FEATURES
                    Case Else
                End Select
            End If
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, methodName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

    End Sub


    ''' <summary>
    ''' Lists the dimensions whose insertion point lies above their feature. Button 0 skips them by
    ''' removing their marks, and button 1 keeps CANCEL_EDIT_INSERTION_POINT, which stops the run so
    ''' the insertion point can be changed.
    ''' </summary>
    Public Sub InsertionPointForDimensionIsAboveFeatureTaskDialog(VM_CSVFeatures As ViewModel_CSVFeatures)

        Dim methodName As String = $"{ConstClassName} - {NameOf(InsertionPointForDimensionIsAboveFeatureTaskDialog)}"

        Try
            Dim strFeaturesIDs As String = $" :{Environment.NewLine}{Environment.NewLine}"

            Dim lstNotSupportedFeatures = (CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.Where(Function(x) x.IsMarkedForWriteIt = True)).ToList
            If i_VM_DimensionsAboveFeaturesList IsNot Nothing Then
                ' The Ids are joined with ", " after the " :" lead and two line breaks. If the
                ' list is Nothing, only that lead is shown.
                Dim itemIDLst = (From item In i_VM_DimensionsAboveFeaturesList Select item.Id).ToList

                strFeaturesIDs &= String.Join(", ", itemIDLst)
            End If

            Dim dialog As TaskDialogOptions = New TaskDialogOptions()

            Dim MainInstruction As String = s_localizationService.GetString("TaskDialog_DimensionsAboveFeatures_MainInstruction")
            Dim Content1 As String = s_localizationService.GetString("TaskDialog_DimensionsAboveFeatures_Content_1")
            Dim Content2 As String = strFeaturesIDs
            Dim CommandButton_Klick2 As String = s_localizationService.GetString("TaskDialog_DimensionsAboveFeatures_CommandButtons_SkipFeatures")
            Dim CommandButton_Klick3 As String = s_localizationService.GetString("TaskDialog_DimensionsAboveFeatures_CommandButtons_EditDimensionInsertionPoint")
            Dim ExpandedInfo As String = s_localizationService.GetString("TaskDialog_DimensionsAboveFeatures_ExpandedInfo")

            With dialog
                .AllowDialogCancellation = True
                .Owner = Application.Current.MainWindow
                .Title = CSVFeaturesPresenter.VM_MainWindow.Title
                .MainInstruction = MainInstruction
                .Content = Content1 & Content2
                .CommandButtons = New String() {CommandButton_Klick2, CommandButton_Klick3}
                .MainIcon = VistaTaskDialogIcon.Error
                .ExpandedInfo = ExpandedInfo
                .ExpandedByDefault = True

                ' Specify callback and reference to caller.
                .CallbackData = VM_CSVFeatures
                .Callback = AddressOf TaskDialogCallback_UnmarkedFeatures
            End With

            Dim result As TaskDialogResult = Nothing

            result = TaskDialog.Show(dialog)

            ' Only Cancel resets the mode here. Other outcomes without a matching button index
            ' leave the mode as it was, and a SKIP_FEATURES set by an earlier call on this
            ' instance stays in force.
            If result.Result = TaskDialogSimpleResult.Cancel Then
                DimensionsAboveFeatureMode = ENUM_DIMENSIONS_ABOVE_FEATURES.CANCEL_EDIT_INSERTION_POINT
            Else
                Select Case result.CommandButtonResult
                    Case 0
                        DimensionsAboveFeatureMode = ENUM_DIMENSIONS_ABOVE_FEATURES.SKIP_FEATURES
                        ' Skipped dimensions lose their mark, so the writer never sees them.
                        If i_VM_DimensionsAboveFeaturesList IsNot Nothing Then
                            For Each feat In i_VM_DimensionsAboveFeaturesList
                                feat.IsMarkedForWriteIt = False
                            Next
                        End If
                    Case 1
                        DimensionsAboveFeatureMode = ENUM_DIMENSIONS_ABOVE_FEATURES.CANCEL_EDIT_INSERTION_POINT
                    Case Else

                End Select
            End If

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, methodName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

    End Sub

    ' ============================================================
    ' TaskDialog Callback-Funktion
    ' ============================================================
    Private Function TaskDialogCallback_MarkRMEASFeature(_ActiveTaskDialog As IActiveTaskDialog, args As VistaTaskDialogNotificationArgs, callbackData As Object) As Boolean

        ' Handles the notifications of the RMEAS dialog. A checked verification box switches
        ' IsZeigeRMEASDialog off in the TELRILIN settings and an unchecked box switches it on
        ' again. Hyperlink clicks change nothing, and the callback always returns False so every
        ' button closes the dialog normally.
        Dim cancelClosing As Boolean = False
        Dim methodName As String = $"{ConstClassName} - {NameOf(TaskDialogCallback_MarkRMEASFeature)}"

        Try
            Dim VM_CSVFeatures = TryCast(callbackData, ViewModel_CSVFeatures)

            Select Case args.Notification
                Case VistaTaskDialogNotification.HyperlinkClicked
                    If Not args.Hyperlink.Equals("Learn", StringComparison.Ordinal) Then
                        If args.Hyperlink.Equals("blah", StringComparison.Ordinal) Then
                        End If
                    End If
                Case VistaTaskDialogNotification.VerificationClicked
                    If VM_CSVFeatures IsNot Nothing Then
                        VM_CSVFeatures.VM_CSVSettingsTELRILIN.IsZeigeRMEASDialog = If(args.VerificationFlagChecked, False, True)
                    End If
            End Select

            cancelClosing = False

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, methodName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return cancelClosing
    End Function

    Private Function TaskDialogCallback_UnmarkedFeatures(_ActiveTaskDialog As IActiveTaskDialog, args As VistaTaskDialogNotificationArgs, callbackData As Object) As Boolean

        ' Has the same body as the RMEAS callback. The unsupported-feature and dimension dialogs
        ' use it, so their verification box also controls IsZeigeRMEASDialog.
        Dim cancelClosing As Boolean = False
        Dim methodName As String = $"{ConstClassName} - {NameOf(TaskDialogCallback_UnmarkedFeatures)}"

        Try
            Dim VM_CSVFeatures = TryCast(callbackData, ViewModel_CSVFeatures)

            Select Case args.Notification
                Case VistaTaskDialogNotification.HyperlinkClicked
                    If Not args.Hyperlink.Equals("Learn", StringComparison.Ordinal) Then
                        If args.Hyperlink.Equals("blah", StringComparison.Ordinal) Then
                        End If
                    End If
                Case VistaTaskDialogNotification.VerificationClicked
                    If VM_CSVFeatures IsNot Nothing Then
                        VM_CSVFeatures.VM_CSVSettingsTELRILIN.IsZeigeRMEASDialog = If(args.VerificationFlagChecked, False, True)
                    End If
            End Select

            cancelClosing = False
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, methodName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return cancelClosing
    End Function

    ''' <summary>
    ''' Builds the missing and ordered RMEAS lists for the execution-order list. It first gathers
    ''' the marked items, plus the not-yet-written members of marked PLN operations. It then follows
    ''' each item's ID_TELRILIN_MEASURE_REF chain and reports loops and unknown targets through the
    ''' two ByRef flags. It returns False only when an exception was caught.
    ''' </summary>
    Public Function Validate_RMEASReferences(ByRef VM_CSVFeatures As ViewModel_CSVFeatures, ByRef VM_FeaturesAndOperationsMitRMeasReferenz As ViewModel_FeaturesAndOperationsInExecutionOrder, ByRef cmds As PCDLRN.Commands, ByRef IsCircularRMEASDetected As Boolean, ByRef IsRMEASFeatureNotInList As Boolean) As Boolean

        Dim Validate_RMEASReferencesSuccess As Boolean = False
        Dim MethodName As String = $"{ConstClassName} - {NameOf(Validate_RMEASReferences)}()"

        Try
            Dim VM_FeaturesAndOperationsInExecutionOrder = VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder
            Dim lst_AllMarkedFeatures As New List(Of ViewModel_FeatureAndOperation)
            Dim MarkedFeaturesAndOprInExecutionOrder As New List(Of ViewModel_FeatureAndOperation)
            ' The three presenter lists are replaced, not cleared, so callers holding an old list
            ' keep its old content.
            VM_CSVFeatures.VM_MissingRMEASFeatureAndOPR = New List(Of ViewModel_FeatureAndOperation)
            VM_CSVFeatures.VM_RMEASFeatureNotAtAllInList = New List(Of ViewModel_FeatureAndOperation)
            VM_CSVFeatures.VM_FeaturesInRMEASOrder = New List(Of ViewModel_FeatureAndOperation)

            If cmds IsNot Nothing Then
                Dim wLastCmdUID = New ClsUID(cmds.CurrentCommand)
            End If

            For Each feature As ViewModel_FeatureAndOperation In VM_FeaturesAndOperationsMitRMeasReferenz

                If feature.IsMarkedForWriteIt Then
                    lst_AllMarkedFeatures.Add(feature)

                    Dim oVM_CSV_OPR As ViewModel_CSV_OPR = TryCast(feature.VM, ViewModel_CSV_OPR)

                    If oVM_CSV_OPR IsNot Nothing Then
                        ' A marked PLN operation (any case) also pulls in its member features that
                        ' are not yet in the part program: they are marked and checked as well. A
                        ' member that is itself marked is gathered twice, and the order list below
                        ' keeps it only once.
                        If oVM_CSV_OPR.OPR.OperationType = "PLN" Then
                            For Each item As ClsCSVFeature In oVM_CSV_OPR.OPR.FeatureInExecutionOrder
                                Dim vmItem As ViewModel_FeatureAndOperation = VM_FeaturesAndOperationsInExecutionOrder.Find_VM_FeatOrOPR_ByID(item.CSVFeatureName)
                                If vmItem IsNot Nothing Then
                                    If vmItem.IsAlreadyPresentInPP = False Then
                                        vmItem.IsMarkedForWriteIt = True
                                        lst_AllMarkedFeatures.Add(vmItem)
                                    End If
                                End If
                            Next
                        End If
                    End If
                End If
            Next

            ' The flags are reset only after the gathering step. An exception thrown before this
            ' point leaves them as the caller passed them in.
            IsCircularRMEASDetected = False
            IsRMEASFeatureNotInList = False

            For Each feature In lst_AllMarkedFeatures
                Dim nextFeatureID As String = feature.VM.ID_TELRILIN_MEASURE_REF
                ' ReferencedFeatAndOpr is rebuilt for each starting item and records every target
                ' passed, which is how a return to an earlier target is detected.
                feature.ReferencedFeatAndOpr = New List(Of ViewModel_FeatureAndOperation)

                ' Follows the RMEAS chain from this feature through ID_TELRILIN_MEASURE_REF until a
                ' link is empty. For example, A refers to B, B refers to C, and neither B nor C
                ' has a command in the part program. The missing list becomes [A, B, C], and A, B,
                ' C are added to the RMEAS order in that sequence.
                While String.IsNullOrEmpty(nextFeatureID) = False
                    Dim NextReferencedFeatOrOpr As ViewModel_FeatureAndOperation
                    Dim nextFeatOrOprID As String = String.Empty

                    ' An unknown target marks the starting item as not in the list and jumps to
                    ' the label. That item is then left out of the RMEAS order: if A refers to an
                    ' unknown Z, A goes only into VM_RMEASFeatureNotAtAllInList.
                    Dim RMEASFeatureOrOPR = VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder.Find_VM_CSVFeature_ById(nextFeatureID)
                    If RMEASFeatureOrOPR Is Nothing Then
                        IsRMEASFeatureNotInList = True
                        VM_CSVFeatures.VM_RMEASFeatureNotAtAllInList.Add(feature)
                        GoTo ExitValidate_RMEASReferences
                    End If

                    Dim wCSV_RMEASFeature As ClsCSVFeature = RMEASFeatureOrOPR.CSVFeature

                    nextFeatOrOprID = RMEASFeatureOrOPR.ID
                    ' When the target is measured inside a contour point, the chain continues
                    ' through the enclosing item's ID instead of the target's own.
                    If wCSV_RMEASFeature.IsMeasuredAsFeatureInsideAContourPoint Then
                        nextFeatOrOprID = RMEASFeatureOrOPR.VM_FeatOrOPR.ID
                    End If
                    NextReferencedFeatOrOpr = VM_FeaturesAndOperationsInExecutionOrder.FindByID(nextFeatOrOprID)

                    If NextReferencedFeatOrOpr IsNot Nothing Then
                        If String.Equals(NextReferencedFeatOrOpr.ID, feature.ID) OrElse feature.ReferencedFeatAndOpr.IndexOf(NextReferencedFeatOrOpr) <> -1 Then
                            ' RMEAS references to itself, or the chain comes back to a target it
                            ' has already passed
                            IsCircularRMEASDetected = True
                            Exit While
                        Else
                            feature.ReferencedFeatAndOpr.Add(NextReferencedFeatOrOpr)

                            ' A target that already has a command in the part program is not added
                            ' to the missing list, but the chain still continues through its own
                            ' reference.
                            Dim cmdWrapper As PCDLRN.Command = ClsCommandsWrapper.FindAnyCmdInstanceByID(cmds, nextFeatOrOprID)
                            If cmdWrapper Is Nothing Then
                                If MarkedFeaturesAndOprInExecutionOrder.IndexOf(NextReferencedFeatOrOpr) <> -1 Then
                                    ' Feature is yet in the list but not written.
                                    ' Don't register it once more
                                    Exit While
                                End If
                                If VM_CSVFeatures.VM_MissingRMEASFeatureAndOPR.IndexOf(NextReferencedFeatOrOpr) = -1 Then VM_CSVFeatures.VM_MissingRMEASFeatureAndOPR.Add(NextReferencedFeatOrOpr)
                            End If

                            If VM_CSVFeatures.VM_MissingRMEASFeatureAndOPR.IndexOf(NextReferencedFeatOrOpr) = -1 Then
                                nextFeatureID = NextReferencedFeatOrOpr.VM.ID_TELRILIN_MEASURE_REF

                            Else
                                ' Catches only a two-step loop, where the target refers straight
                                ' back to the starting feature. A direct self-reference and a loop
                                ' among the targets are caught at the top of the loop.
                                If String.Equals(feature.ID, NextReferencedFeatOrOpr.ID_TELRILIN_MEASURE_REF) Then
                                    ' Circular RMEAS
                                    IsCircularRMEASDetected = True
                                End If

                                If VM_CSVFeatures.VM_MissingRMEASFeatureAndOPR.IndexOf(feature) = -1 Then VM_CSVFeatures.VM_MissingRMEASFeatureAndOPR.Insert(0, feature)
                            End If


                            nextFeatureID = NextReferencedFeatOrOpr.VM.ID_TELRILIN_MEASURE_REF

                        End If
                    End If

                End While
                ' The missing targets are appended before the starting item. Example: after A→B→C
                ' a second item D that refers to B stops at B, which is already ordered, and D is
                ' appended after C.
                For Each item In VM_CSVFeatures.VM_MissingRMEASFeatureAndOPR
                    If MarkedFeaturesAndOprInExecutionOrder.IndexOf(item) = -1 Then
                        MarkedFeaturesAndOprInExecutionOrder.Add(item)
                    End If
                Next
                If MarkedFeaturesAndOprInExecutionOrder.IndexOf(feature) = -1 Then
                    MarkedFeaturesAndOprInExecutionOrder.Add(feature)
                End If
' The label sits at the end of the loop body, so the jump skips only the ordering steps for the
' item whose target is unknown.
ExitValidate_RMEASReferences:
            Next

            ' The presenter's ordered list is replaced by the list built here.
            VM_CSVFeatures.VM_FeaturesInRMEASOrder = MarkedFeaturesAndOprInExecutionOrder

            Validate_RMEASReferencesSuccess = True
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, MethodName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return Validate_RMEASReferencesSuccess

    End Function
    ''' <summary>
    ''' Works like Validate_RMEASReferences but searches only the ESF list and does not look at
    ''' part-program commands, so every target reached counts as missing. An unknown target just
    ''' ends its chain, so this method never sets IsRMEASFeatureNotInList.
    ''' </summary>
    Public Function Validate_RMEASReferencesVWMP(ByRef VM_CSVFeatures As ViewModel_CSVFeatures, ByRef VM_ESFs As ViewModel_ESF, ByRef IsCircularRMEASDetected As Boolean, ByRef IsRMEASFeatureNotInList As Boolean) As Boolean

        Dim Validate_RMEASReferencesSuccess As Boolean = False
        Dim MethodName As String = $"{ConstClassName} - {NameOf(Validate_RMEASReferencesVWMP)}()"

        Try

            Dim lst_AllMarkedFeatures As New List(Of ViewModel_FeatureAndOperation)
            VM_CSVFeatures.VM_FeaturesInRMEASOrder = New List(Of ViewModel_FeatureAndOperation)
            VM_CSVFeatures.VM_MissingRMEASFeatureAndOPR = New List(Of ViewModel_FeatureAndOperation)
            VM_CSVFeatures.VM_RMEASFeatureNotAtAllInList = New List(Of ViewModel_FeatureAndOperation)

            For Each feature As ViewModel_FeatureAndOperation In VM_ESFs
                If feature.IsMarkedForWriteIt Then
                    lst_AllMarkedFeatures.Add(feature)
                End If
            Next

            IsCircularRMEASDetected = False
            IsRMEASFeatureNotInList = False

            For Each feature In lst_AllMarkedFeatures
                Dim nextFeatureID As String = feature.VM.ID_TELRILIN_MEASURE_REF
                While String.IsNullOrEmpty(nextFeatureID) = False
                    ' The lookup is limited to VM_ESFs: a reference to a feature outside that list
                    ' is not followed.
                    Dim NextReferencedFeatOrOpr As ViewModel_FeatureAndOperation = VM_ESFs.Find_VM_FeatOrOPR_ByID(nextFeatureID)

                    If NextReferencedFeatOrOpr IsNot Nothing Then
                        If String.Equals(NextReferencedFeatOrOpr.ID, feature.ID) Then
                            ' RMEAS references itself
                            IsCircularRMEASDetected = True
                            Exit While
                        Else
                            If VM_CSVFeatures.VM_FeaturesInRMEASOrder.IndexOf(NextReferencedFeatOrOpr) <> -1 Then
                                ' Feature is yet in the list but not written.
                                ' Don't register it once more
                                Exit While
                            End If

                            If VM_CSVFeatures.VM_MissingRMEASFeatureAndOPR.IndexOf(NextReferencedFeatOrOpr) = -1 Then
                                VM_CSVFeatures.VM_MissingRMEASFeatureAndOPR.Add(NextReferencedFeatOrOpr)
                            Else
                                ' Targets of earlier chains stopped the walk above, so this target
                                ' was passed before in this chain: the chain loops
                                IsCircularRMEASDetected = True
                                Exit While
                            End If

                            ' Right after the Add above the target is always in the list, so this
                            ' test takes the Else branch: the starting item moves to the front of
                            ' the missing list and the chain continues from the target's
                            ' reference.
                            If VM_CSVFeatures.VM_MissingRMEASFeatureAndOPR.IndexOf(NextReferencedFeatOrOpr) = -1 Then
                                nextFeatureID = NextReferencedFeatOrOpr.VM.ID_TELRILIN_MEASURE_REF

                            Else
                                If String.Equals(feature.ID, NextReferencedFeatOrOpr.ID_TELRILIN_MEASURE_REF) Then
                                    ' Circular RMEAS
                                    IsCircularRMEASDetected = True
                                End If

                                If VM_CSVFeatures.VM_MissingRMEASFeatureAndOPR.IndexOf(feature) = -1 Then VM_CSVFeatures.VM_MissingRMEASFeatureAndOPR.Insert(0, feature)
                            End If

                            nextFeatureID = NextReferencedFeatOrOpr.VM.ID_TELRILIN_MEASURE_REF
                        End If
                    Else
                        ' Referenced feature is not in the list
                        Exit While
                    End If
                End While
                ' The ordered list here is the presenter's own VM_FeaturesInRMEASOrder: missing
                ' targets come first, then the starting item, each only once.
                For Each item In VM_CSVFeatures.VM_MissingRMEASFeatureAndOPR
                    If VM_CSVFeatures.VM_FeaturesInRMEASOrder.IndexOf(item) = -1 Then
                        VM_CSVFeatures.VM_FeaturesInRMEASOrder.Add(item)
                    End If
                Next
                If VM_CSVFeatures.VM_FeaturesInRMEASOrder.IndexOf(feature) = -1 Then
                    VM_CSVFeatures.VM_FeaturesInRMEASOrder.Add(feature)
                End If
            Next
            Validate_RMEASReferencesSuccess = True

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, MethodName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return Validate_RMEASReferencesSuccess

    End Function

    ''' <summary>
    ''' For marked items whose VWMP is "VC" or "VA" (any case) and whose view model is an operation,
    ''' the operation's first and second feature are marked for writing. If such a feature is not
    ''' found in the list, the resulting exception is reported and the method returns False.
    ''' </summary>
    Public Function Validate_ThatReferencedFeaturesAreSelected(ByRef VM_CSVFeatures As ViewModel_CSVFeatures, ByRef VM_ESFs As ViewModel_ESF, EnumRMEASWriteCase As ENUM_RMEAS_WRITECASE) As Boolean

        Dim Validate_ThatReferencedFeaturesAreSelectedSuccess As Boolean = False
        Dim MethodName As String = $"{ConstClassName} - {NameOf(Validate_ThatReferencedFeaturesAreSelected)}()"

        Try
            ' The presenter passed in becomes the one this instance works with from now on.
            CSVFeaturesPresenter = VM_CSVFeatures
            Dim VM_FeaturesAndOperationsInExecutionOrder = CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder

            ' Select the RMEAS target feature
            Dim lst_AllMarkedFeatures = VM_FeaturesAndOperationsInExecutionOrder.Where(Function(x) x.IsMarkedForWriteIt).ToList

            ' BFC_FILE looks up the features in the presenter's execution-order list. Any other
            ' value uses the ESF list and does nothing when that list is Nothing.
            If EnumRMEASWriteCase = ENUM_RMEAS_WRITECASE.BFC_FILE Then
                For Each feature As ViewModel_FeatureAndOperation In lst_AllMarkedFeatures
                    Select Case feature.VWMP
                        Case "VC", "VA"
                            Dim oVM_Operation As ViewModel_CSV_OPR = TryCast(feature.VM, ViewModel_CSV_OPR)
                            If oVM_Operation IsNot Nothing Then

                                If oVM_Operation.VM_Feature1 IsNot Nothing Then
                                    VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder.Find_VM_FeatOrOPR_ByID(oVM_Operation.VM_Feature1.ID).IsMarkedForWriteIt = True
                                End If
                                If oVM_Operation.VM_Feature2 IsNot Nothing Then
                                    VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder.Find_VM_FeatOrOPR_ByID(oVM_Operation.VM_Feature2.ID).IsMarkedForWriteIt = True
                                End If
                            End If
                        Case Else
                    End Select
                Next
            Else

                If VM_ESFs IsNot Nothing Then
                    For Each feature As ViewModel_FeatureAndOperation In VM_ESFs.CollectionView_MarkedFeatures

                        Select Case feature.VWMP
                            Case "VC", "VA"
                                Dim oVM_Operation As ViewModel_CSV_OPR = TryCast(feature.VM, ViewModel_CSV_OPR)

                                If oVM_Operation IsNot Nothing Then

                                    If oVM_Operation.VM_Feature1 IsNot Nothing Then
                                        VM_ESFs.Find_VM_FeatOrOPR_ByID(oVM_Operation.VM_Feature1.ID).IsMarkedForWriteIt = True
                                    End If
                                    If oVM_Operation.VM_Feature2 IsNot Nothing Then
                                        VM_ESFs.Find_VM_FeatOrOPR_ByID(oVM_Operation.VM_Feature2.ID).IsMarkedForWriteIt = True
                                    End If
                                End If
                            Case Else

                        End Select
                    Next
                End If
            End If

            Validate_ThatReferencedFeaturesAreSelectedSuccess = True

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, MethodName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return Validate_ThatReferencedFeaturesAreSelectedSuccess

    End Function
    ''' <summary>
    ''' Runs the RMEAS check that fits the list type and returns whether the RMEAS targets may be
    ''' written. Loops or unknown targets send error messages and return False. Missing targets are
    ''' either marked silently or put to the user, and the result is the IsWriteRMEASFeatures value
    ''' left afterwards.
    ''' </summary>
    Public Function Verify_ThatAllRMEASFeaturesAreAvailable(ByRef VM_CSVFeatures As ViewModel_CSVFeatures,
                                                            ByRef VM_ListWithAvailableFeaturesForRMEAS As Object,
                                                            ByRef cmds As PCDLRN.Commands,
                                                            IsSilent As Boolean,
                                                            EnumRMEASWriteCase As ENUM_RMEAS_WRITECASE) As Boolean

        Dim Verify_ThatAllRMEASFeaturesAreAvailableSuccess As Boolean = False
        Dim MethodName As String = $"{ConstClassName} - {NameOf(Verify_ThatAllRMEASFeaturesAreAvailable)}"

        Try
            CSVFeaturesPresenter = VM_CSVFeatures

            ' The flag starts as True, so a list with no missing targets, or a list of neither
            ' supported type, allows the write.
            VM_CSVFeatures.IsWriteRMEASFeatures = True
            Trace.WriteLine($"{NameOf(Verify_ThatAllRMEASFeaturesAreAvailable)}()")

            Dim IsCircularRMEASDetected As Boolean = False
            Dim IsRMEASFeatureNotInList As Boolean = False

            ' The runtime type decides the check: an execution-order list goes to
            ' Validate_RMEASReferences, an ESF list to Validate_RMEASReferencesVWMP, and Nothing
            ' or another type runs neither.
            Dim lst_FeaturesAndOperationsInExecutionOrderWithAvailableFeaturesForRMEAS As ViewModel_FeaturesAndOperationsInExecutionOrder = TryCast(VM_ListWithAvailableFeaturesForRMEAS, ViewModel_FeaturesAndOperationsInExecutionOrder)
            Dim lst_ESFsWithAvailableFeaturesForRMEAS As ViewModel_ESF = TryCast(VM_ListWithAvailableFeaturesForRMEAS, ViewModel_ESF)

            If lst_FeaturesAndOperationsInExecutionOrderWithAvailableFeaturesForRMEAS IsNot Nothing AndAlso Not Validate_RMEASReferences(VM_CSVFeatures, lst_FeaturesAndOperationsInExecutionOrderWithAvailableFeaturesForRMEAS, cmds, IsCircularRMEASDetected, IsRMEASFeatureNotInList) Then Exit Function
            Trace.WriteLine($"{NameOf(Verify_ThatAllRMEASFeaturesAreAvailable)} - Validate_RMEASReferences()")

            If lst_ESFsWithAvailableFeaturesForRMEAS IsNot Nothing AndAlso Not Validate_RMEASReferencesVWMP(VM_CSVFeatures, lst_ESFsWithAvailableFeaturesForRMEAS, IsCircularRMEASDetected, IsRMEASFeatureNotInList) Then Exit Function
            Trace.WriteLine($"{NameOf(Verify_ThatAllRMEASFeaturesAreAvailable)} - Validate_RMEASReferencesVWMP()")

            ' Zirkulär!
            If IsCircularRMEASDetected OrElse IsRMEASFeatureNotInList Then

                ' Both messages are sent when both problems were found; either one makes the
                ' method return False.
                If IsRMEASFeatureNotInList Then
                    Dim RMEASFeatureMissingMessage = New OpenDelegateRMEASFeatureMissingTaskDialog(Me, CSVFeaturesPresenter)
                    WeakReferenceMessenger.Default.Send(RMEASFeatureMissingMessage)
                End If

                If IsCircularRMEASDetected Then
                    Dim CircularRMEASMessage = New OpenDelegateCircularRMEASTaskDialog(Me, CSVFeaturesPresenter)
                    WeakReferenceMessenger.Default.Send(CircularRMEASMessage)
                End If

                Verify_ThatAllRMEASFeaturesAreAvailable = False
                Exit Function
            End If

            If VM_CSVFeatures.VM_MissingRMEASFeatureAndOPR IsNot Nothing AndAlso VM_CSVFeatures.VM_MissingRMEASFeatureAndOPR.Count > 0 Then

                ' In silent mode the missing targets are marked and added to the list passed in
                ' when they are not already there, without asking the user.
                If IsSilent Then
                    For Each feat In VM_CSVFeatures.VM_MissingRMEASFeatureAndOPR
                        feat.IsMarkedForWriteIt = True
                        If lst_FeaturesAndOperationsInExecutionOrderWithAvailableFeaturesForRMEAS.IndexOf(feat) = -1 Then
                            lst_FeaturesAndOperationsInExecutionOrderWithAvailableFeaturesForRMEAS.Add(feat)
                        End If

                    Next
                Else
                    ' Write Dialog
                    Dim OpenRMEASDialogMessage = New OpenDelegateOpenRMEASTaskDialog(Me, CSVFeaturesPresenter)
                    ' When the dialog is shown, the value returned below is whatever
                    ' IsWriteRMEASFeatures holds after the message has been sent;
                    ' OpenRMEASTaskDialog sets it from the user's button.
                    WeakReferenceMessenger.Default.Send(OpenRMEASDialogMessage)
                End If
            End If


            Verify_ThatAllRMEASFeaturesAreAvailableSuccess = VM_CSVFeatures.IsWriteRMEASFeatures
            Trace.WriteLine($"{NameOf(Verify_ThatAllRMEASFeaturesAreAvailable)}() - Done")
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, MethodName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return Verify_ThatAllRMEASFeaturesAreAvailableSuccess

    End Function

    ''' <summary>
    ''' Sorts each chosen item into the unsupported laser, tactile, BK or standard-part lists,
    ''' collects the items that need a COP command, and sends one dialog message per non-empty list,
    ''' then unmarks those items. It returns True even when items were unmarked; the caller reads
    ''' UnsupportedFeaturesMode to decide what follows.
    ''' </summary>
    Public Function Verify_ThatAllMarkedFeaturesAreSupported(ByRef VM_CSVFeatures As ViewModel_CSVFeatures, ByRef cmds As PCDLRN.Commands, Operation As ENUM_OPERATION) As Boolean

        Dim Verify_ThatAllMarkedFeaturesAreSupportedSuccess As Boolean = False
        Dim MethodName As String = $"{ConstClassName} - {NameOf(Verify_ThatAllMarkedFeaturesAreSupported)}"

        Try
            ' The mode is reset so a choice from an earlier run cannot carry over; the dialogs
            ' sent below overwrite it.
            UnsupportedFeaturesMode = ENUM_UNSUPPORTED_FEATURES.NOT_FOUND

            Dim Firma = VM_CSVFeatures.VM_CSVSettings.Firma
            VM_CSVFeatures.VM_CSVSettings.CSVSettings.CopID = String.Empty
            Dim CopName As String = String.Empty

            Dim dbufcmd As PCDLRN.ICommand = Nothing

            i_VM_UnsupportedLaserFeatures = New Common.MTObservableCollection.MTObservableCollection(Of ViewModel_FeatureAndOperation)
            i_VM_UnsupportedTactileFeatureList = New Common.MTObservableCollection.MTObservableCollection(Of ViewModel_FeatureAndOperation)
            i_VM_UnsupportedBKFeatureList = New Common.MTObservableCollection.MTObservableCollection(Of ViewModel_FeatureAndOperation)
            i_VM_UnsupportedStandardPartsFoundList = New Common.MTObservableCollection.MTObservableCollection(Of ViewModel_FeatureAndOperation)
            VM_CSVFeatures.VM_FeaturesThatNeedsCOPCommand = New Common.MTObservableCollection.MTObservableCollection(Of ViewModel_FeatureAndOperation)

            Dim CSVSettings As oCSVSettings = VM_CSVFeatures.CSVFeatures.CSVSettings

            Dim collectionView As Common.MTObservableCollection.MTObservableCollection(Of ViewModel_FeatureAndOperation) = VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder.MarkedItems
            Dim MarkedFeaturesCollection As Object = Nothing

            ' For Unknown the selected rows are checked, for every other operation the rows marked
            ' for writing.
            Select Case Operation
                Case ENUM_OPERATION.Unknown
                    MarkedFeaturesCollection = VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder.Where(Function(x) x.IsSelected).ToList

                Case Else
                    MarkedFeaturesCollection = VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder.Where(Function(x) x.IsMarkedForWriteIt).ToList
            End Select



            For Each feature As ViewModel_FeatureAndOperation In MarkedFeaturesCollection

                Select Case Operation
                    Case ENUM_OPERATION.SKB_FILE
                        ' Only the SKB_FILE branch assigns dbufcmd: the cursor is placed outside
                        ' all features. In the other branches dbufcmd keeps its earlier value,
                        ' Nothing, and the laser and COP checks get that value.
                        dbufcmd = PositionCursor.BasedOnSettings(cmds, CSVSettings, PositionCursor.ENUM_FOR.CursorPosition_for_Outside_all_Features)

                    Case ENUM_OPERATION.GewindeTexte_FILE,
                         ENUM_OPERATION.Unknown,
                         ENUM_OPERATION.PreCompleted,
                         ENUM_OPERATION.FeaturesNeedsCOPModus

                        ' For these operations each item is looked up as a vector point command by
                        ' its Id; items without one are skipped completely and appear in no list.
                        Dim wCmdPOPunkt As ClsCommandWrapper = Common.PCDWrapper.SharedClasses.ClsGiveMe.VectorPointCommandFromPP(cmds, feature.Id, Firma)

                        If wCmdPOPunkt Is Nothing Then
                            Continue For
                        End If

                        ' A vector point without a UID throws, and the catch turns that into False
                        ' for the whole check. Otherwise the cursor is placed behind the point's
                        ' command.
                        If wCmdPOPunkt.Uid Is Nothing Then Throw New Exception("wCmdPOPunkt.Uid Is Nothing")
                        wCmdPOPunkt.Uid.FindCommandAndPositionCursorBehindIt()
                        Dim csvfeature As ClsCSVFeature = feature.FeatureOrOperation.GetCSVFeature
                End Select

                Dim MessPrinzip As String = String.Empty

                Select Case CSVSettings.Firma
                    Case 0, 2, 3
                        ' The measuring strategy name is read only for Firma 0, 2 and 3; for other
                        ' values MessPrinzip stays empty.
                        MessPrinzip = feature.FeatureOrOperation.GetMessStrategyName
                        ' For these company values a TELRILIN_BP operation needs a TELRILIN_FORM_PT2 pair.
                        ' Without it the feature is listed for the BK dialog and skips the laser,
                        ' tactile and standard part checks.
                        If MessPrinzip = "TELRILIN_BP" Then
                            ' A TELRILIN_BP operation without a TELRILIN_FORM_PT2 pair goes to the
                            ' BK list, and Continue For skips the laser, tactile and standard-part
                            ' checks for it.
                            Dim wMessFeat As ViewModel_CSV_OPR = TryCast(feature.VM, ViewModel_CSV_OPR)
                            If wMessFeat IsNot Nothing Then
                                If wMessFeat.OPR.Pairs.FindPairByRoleName("TELRILIN_FORM_PT2") Is Nothing Then
                                    i_VM_UnsupportedBKFeatureList.Add(feature)
                                    Continue For
                                End If
                            End If
                        End If

                End Select

                ' Laser Features
                IsWrittenAsLaserFeature = VerifyIf.IsLaserProbeActive(dbufcmd)
                Dim oCSVFeature As ClsCSVFeature = TryCast(feature.FeatureOrOperation, ClsCSVFeature)
                ' Whether the item counts as laser depends only on the probe at dbufcmd, so in
                ' SKB_FILE every item gets the same answer.
                If IsWrittenAsLaserFeature Then
                    ' Laser Feature

                    Select Case CSVSettings.Firma
                        Case 0, 2, 3
                            ' A principle whose ESF entry exists but is not optical is
                            ' unsupported. A principle with no ESF entry, or with an optical one,
                            ' goes on to the write-mode check.
                            Dim ESF As Common.ProcessINSFile.AvailableESF = VM_CSVFeatures.VM_AvailableESFsTactileAndOptical.FindByMP(MessPrinzip)
                            If ESF IsNot Nothing AndAlso Not ESF.IsAvailableOptical Then
                                i_VM_UnsupportedLaserFeatures.Add(feature)
                            Else
                                ' Feature is written as: Laser Feature
                                ' but it is not written by this Execute Method.
                                ' They should be written by the Execute_LaserAndOpticalProbing
                                ' Forcing to FeaturesNeedsCOPModus
                                If oCSVFeature IsNot Nothing Then
                                    ' The write mode is computed against dbufcmd. A feature whose
                                    ' mode is an optical ESF is added to the COP list, and an
                                    ' operation gets the same check through Read_WriteMode, so an
                                    ' item that is both can be added twice.
                                    oCSVFeature.IsWrittenAs = New ClsWriteMode(oCSVFeature, dbufcmd)
                                    If oCSVFeature.IsWrittenAs.IsESFOptical Then
                                        VM_CSVFeatures.VM_FeaturesThatNeedsCOPCommand.Add(feature)
                                    End If
                                End If

                                ' Wenn das Feature kein SLCT bzw. AUFM hat, muss die isWrittenMode vom OPR ausgelesen werden (z.B. Plattenabmessungen Zero)
                                Dim oOpr As CSV_OPR = TryCast(feature.FeatureOrOperation, CSV_OPR)
                                If oOpr IsNot Nothing Then
                                    oOpr.IsWrittenAs = ClsWriteMode.Read_WriteMode(oOpr, dbufcmd)
                                    If oOpr.IsWrittenAs.IsESFOptical Then
                                        VM_CSVFeatures.VM_FeaturesThatNeedsCOPCommand.Add(feature)
                                    End If

                                End If
                            End If
                        ' For these company values only CSV features are checked, by their PCD
                        ' feature type; operations pass as supported.
                        Case 1, 4, 5, 6
                            If oCSVFeature IsNot Nothing Then
                                Dim csvword = oCSVFeature.CSVFeatureType
                                Dim IsFeatureSupported As Boolean = VerifyIf.IsSupportedFeatureForGM(oCSVFeature.PCDFeatureType)
                                If Not IsFeatureSupported Then i_VM_UnsupportedLaserFeatures.Add(feature)
                            End If

                        ' Any other company value throws, which the catch turns into False for the
                        ' whole check.
                        Case Else
                            Dim s As String = System.Enum.GetName(GetType(ENUM_COMPANIES), VM_CSVFeatures.CSVFeatures.CSVSettings.Firma)
                            Throw New Exception($"Not yet supported Company: {s}")
                    End Select

                Else
                    ' The tactile checks run only for items that are not CSV features or have no
                    ' IppDmsFeature.
                    If oCSVFeature Is Nothing OrElse oCSVFeature.IppDmsFeature Is Nothing Then
                        ' Tactile Spaghetti Coded Features

                        Select Case CSVSettings.Firma
                            Case 0, 2, 3
                                MessPrinzip = feature.FeatureOrOperation.GetMessStrategyName
                                ' The item is unsupported only when it is not marked to create a
                                ' tactile ESF and its principle is not supported as a tactile
                                ' coded feature.
                                If Not feature.IsMarkedToCreateESFTactile AndAlso
                                    Not VerifyIf.IsMessPrinzipSupportedAsTaktileSpaghettiCodedFeature(MessPrinzip) Then
                                    i_VM_UnsupportedTactileFeatureList.Add(feature)
                                End If

                            Case 5
                                If oCSVFeature IsNot Nothing Then
                                    Dim csvword = oCSVFeature.CSVFeatureType
                                    Dim IsFeatureSupported As Boolean = VerifyIf.IsSupportedFeatureForGM(oCSVFeature.PCDFeatureType)
                                    If Not IsFeatureSupported Then i_VM_UnsupportedTactileFeatureList.Add(feature)
                                End If

                            Case 4 ' Evlelix
                                If oCSVFeature IsNot Nothing Then
                                    ' This check takes the CSV feature type, not the PCD feature
                                    ' type that the Firma 5 case uses.
                                    Dim IsFeatureSupported As Boolean = VerifyIf.IsSupportedFeatureForEVLELIX(oCSVFeature.CSVFeatureType)
                                    If IsFeatureSupported Then
                                    Else
                                        i_VM_UnsupportedTactileFeatureList.Add(feature)
                                    End If
                                End If

                            ' For this company value no tactile check is made, so nothing is added
                            ' to the list.
                            Case 1
                                If oCSVFeature IsNot Nothing Then
                                    Dim csvword = oCSVFeature.CSVFeatureType
                                End If

                            Case 6 ' BMW
                                ' An operation is checked through its CSV feature. The
                                ' IppDmsFeature test is repeated because oCSVFeature may now be
                                ' that feature instead of the original item.
                                If oCSVFeature Is Nothing Then
                                    Dim ocsvopr As CSV_OPR = TryCast(feature.FeatureOrOperation, CSV_OPR)
                                    If ocsvopr IsNot Nothing Then
                                        oCSVFeature = ocsvopr.CSVFeature
                                    End If
                                End If

                                If oCSVFeature IsNot Nothing Then
                                    Dim csvword As String = oCSVFeature.CSVFeatureType

                                    If oCSVFeature.IppDmsFeature Is Nothing Then
                                        Dim IsFeatureSupported As Boolean = VerifyIf.IsSupportedFeatureForBMW(csvword)
                                        If Not IsFeatureSupported Then i_VM_UnsupportedTactileFeatureList.Add(feature)
                                    End If


                                End If

                            Case Else
                                Dim s As String = System.Enum.GetName(GetType(ENUM_COMPANIES), VM_CSVFeatures.CSVFeatures.CSVSettings.Firma)
                                Throw New Exception($"Not yet supported Company: {s}")
                        End Select
                    End If
                End If

                ' IsReadyForPCDmis is recomputed from the current write mode for every item that
                ' reaches this point, whatever the laser or tactile result was.
                If oCSVFeature IsNot Nothing AndAlso oCSVFeature.Normteil IsNot Nothing Then
                    oCSVFeature.Normteil.IsReadyForPCDmis = oCSVFeature.Normteil.VerifyIfNormteilIsSupported(oCSVFeature.IsWrittenAs)
                    If oCSVFeature.Normteil.IsReadyForPCDmis = False Then
                        i_VM_UnsupportedStandardPartsFoundList.Add(feature)
                    End If
                End If
            Next

            ' Each non-empty list sends its dialog message and then loses its marks whatever the
            ' user chose, in the order laser, tactile, BK, standard parts. Each dialog overwrites
            ' UnsupportedFeaturesMode, so the value read later comes from the last one that wrote
            ' it.
            If i_VM_UnsupportedLaserFeatures.Count > 0 Then
                Dim UnsupportedLaserFeaturesTaskDialog = New OpenDelegateUnsupportedLaserFeaturesTaskDialog(Me, CSVFeaturesPresenter)
                WeakReferenceMessenger.Default.Send(UnsupportedLaserFeaturesTaskDialog)
                For Each itm In i_VM_UnsupportedLaserFeatures
                    itm.IsMarkedForWriteIt = False
                Next
            End If

            If i_VM_UnsupportedTactileFeatureList.Count > 0 Then
                'Tactile Spaghetti Coded Features
                Dim UnsupportedTaktileSpaghettiCodedFeaturesTaskDialog = New OpenDelegateUnsupportedTaktileSpaghettiCodedFeaturesTaskDialog(Me, CSVFeaturesPresenter)
                WeakReferenceMessenger.Default.Send(UnsupportedTaktileSpaghettiCodedFeaturesTaskDialog)
                For Each itm In i_VM_UnsupportedTactileFeatureList
                    itm.IsMarkedForWriteIt = False
                Next
            End If

            If i_VM_UnsupportedBKFeatureList.Count > 0 Then

                Dim UnsupportedBKFeaturesTaskDialog As New OpenDelegateUnsupportedBKFeaturesTaskDialog(Me, CSVFeaturesPresenter)
                WeakReferenceMessenger.Default.Send(UnsupportedBKFeaturesTaskDialog)
                For Each itm In i_VM_UnsupportedBKFeatureList
                    itm.IsMarkedForWriteIt = False
                Next
            End If

            If i_VM_UnsupportedStandardPartsFoundList.Count > 0 Then

                'Standard Part
                Dim UnsupportedStandardPartsFoundTaskDialog As New OpenDelegateUnsupportedStandardPartsFoundTaskDialog(Me, CSVFeaturesPresenter)
                WeakReferenceMessenger.Default.Send(UnsupportedStandardPartsFoundTaskDialog)
                For Each itm In i_VM_UnsupportedStandardPartsFoundList
                    itm.IsMarkedForWriteIt = False
                Next
            End If

            ' The COP flag is cleared first and set again only in the two modes that let writing
            ' go on. There the command at dbufcmd is checked for COP, and its name is stored as
            ' CopID when found.
            VM_CSVFeatures.VM_AvalonWorkspace.VM_PCD.IsCOPPresentInPP = False

            Select Case UnsupportedFeaturesMode

                Case ENUM_UNSUPPORTED_FEATURES.NOT_FOUND, ENUM_UNSUPPORTED_FEATURES.SKIP_UNSUPPORTED_FEATURES
                    ' Steuerkommandos, die notwendig für die unterstützte Features sind.
                    If VerifyIf.IsCopCommandPresent(dbufcmd, CopName) Then
                        VM_CSVFeatures.VM_CSVSettings.CSVSettings.CopID = CopName
                        VM_CSVFeatures.VM_AvalonWorkspace.VM_PCD.IsCOPPresentInPP = True
                    End If

            End Select

            ' This reports that the check ran, not that every item is supported.
            Verify_ThatAllMarkedFeaturesAreSupportedSuccess = True

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, MethodName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return Verify_ThatAllMarkedFeaturesAreSupportedSuccess

    End Function
#End Region

#Region "Main Async Write Operations"
    ''' <summary>
    ''' Fills the three ByRef arguments one after another and returns True only when all three are
    ''' present. The application window is maximized as soon as the application is found.
    ''' </summary>
    Public Function InitializePCD(ByRef Pcd As PCDLRN.Application, ByRef Pp As PCDLRN.PartProgram,
                                  ByRef Cmds As PCDLRN.Commands, VM_CSVFeatures As ViewModel_CSVFeatures) As Boolean
        Dim success As Boolean = False
        Dim MethodName As String = $"{ConstClassName} - {NameOf(InitializePCD)}()"

        Try
            Pcd = VM_CSVFeatures.VM_AvalonWorkspace.VM_PCD.PCD
            ' A missing object ends the method with False and no message. The arguments assigned
            ' up to that point keep their values, so Pcd can be set while Pp is Nothing.
            If Pcd Is Nothing Then Exit Function
            Pcd.Maximize()

            Pp = Pcd.ActivePartProgram
            If Pp Is Nothing Then Exit Function

            Cmds = Pp.Commands
            If Cmds Is Nothing Then Exit Function

            Return True
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, MethodName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return success
    End Function

    Private Sub Localize_Messages()

        Dim methodName As String = $"{ConstClassName} - {NameOf(Localize_Messages)}"
        Try
            ' i_sOf comes from the presenter's Localize object; all other texts come from the
            ' shared localization service.
            i_sOf = CSVFeaturesPresenter.Localize.Activity.Message_Of

            i_Activity_WritingAutomationCommandsFor = s_localizationService.GetString("Activity_WritingAutomationCommandsFor")
            i_Activity_SortingFeaturesAndOPRInExecutionOrder = s_localizationService.GetString("Activity_SortingFeaturesAndOPRInExecutionOrder")
            i_Activity_MirroringFeaturesAndOPR = s_localizationService.GetString("Activity_MirroringFeaturesAndOPR")
            i_Activity_SortingFeaturesAndOPRBySets = s_localizationService.GetString("Activity_SortingFeaturesAndOPRBySets")
            i_Activity_CreatingTheExecutionOrderedList = s_localizationService.GetString("Activity_CreatingTheExecutionOrderedList")
            i_Activity_AnalyzingTheArmAssignment = s_localizationService.GetString("Activity_AnalyzingTheArmAssignment")
            i_Activity_ProcessingTOLStatements = s_localizationService.GetString("Activity_ProcessingTOLStatements")
            i_Activity_AssigningTGAndTOLStatements = s_localizationService.GetString("Activity_AssigningTGAndTOLStatements")
            i_Activity_AssigningMSTStatements = s_localizationService.GetString("Activity_AssigningMSTStatements")
            i_Activity_AssigningTXTStatements = s_localizationService.GetString("Activity_AssigningTXTStatements")
            i_Activity_AssigningFeaturesToTheOperations = s_localizationService.GetString("Activity_AssigningFeaturesToTheOperations")
            i_Activity_SortingFeaturesInsideOfOperations = s_localizationService.GetString("Activity_SortingFeaturesInsideOfOperations")
            i_Activity_AnalyzingSupportedFeaturesAndOperations = s_localizationService.GetString("Activity_AnalyzingSupportedFeaturesAndOperations")
            i_Activity_VerifiyingThatFeaturesAndOperationsExistsOnlyOnce = s_localizationService.GetString("Activity_VerifiyingThatFeaturesAndOperationsExistsOnlyOnce")
            i_Activity_VerifiyingThatStandardPartArePresent = s_localizationService.GetString("Activity_VerifiyingThatStandardPartArePresent")
            i_Activity_VerifiyingThatMSTStatementsAreComplete = s_localizationService.GetString("Activity_VerifiyingThatMSTStatementsAreComplete")
            i_Activity_VerifiyingTheExistenceOfFeaturesThatAreMarkedToMirror = s_localizationService.GetString("Activity_VerifiyingTheExistenceOfFeaturesThatAreMarkedToMirror")
            i_Activity_VerifiyingThatOPRStatementsAreComplete = s_localizationService.GetString("Activity_VerifiyingThatOPRStatementsAreComplete")
            i_Activity_VerifiyingThatDISTStatementsAreComplete = s_localizationService.GetString("Activity_VerifiyingThatDISTStatementsAreComplete")
            i_Activity_VerifiyingIfFeatureExistsInPP = s_localizationService.GetString("Activity_VerifiyingIfFeatureExistsInPP")
            i_Activity_VerifiyingIfFeatureOrOPRWereModified = s_localizationService.GetString("Activity_VerifiyingIfFeatureOrOPRWereModified")
            i_Activity_Ready = s_localizationService.GetString("Activity_Ready")

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, methodName, MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the selected features, which the caller has marked, as PO vector points behind the
    ''' current command. The writer runs on the UI thread, which its progress and dialogs need.
    ''' </summary>
    Public Function WriteSelectedPOPointsInPCDAsync() As Task
        ' The returned task completes when the PO point writer has finished on the UI thread and
        ' faults if it throws. A new writer object is created for each call and inserts after the
        ' current command.
        Return Application.Current.Dispatcher.InvokeAsync(
            Sub() Call New ClsSingleWritePOVectorPointFromCommand(CSVFeaturesPresenter).Write_ThePOFeatures_FromBackgroundWorker(CSVFeaturesPresenter, True, ENUM_INSERT_COMMAND_AT.AfterCurrentCmd)).Task
    End Function

    ''' <summary>
    ''' Runs one complete write and is the only caller of the write steps. Checks that show dialogs
    ''' run on the UI thread, the command writing runs on a worker thread, and every early Exit
    ''' Function stops the run before anything is written.
    ''' </summary>
    Public Async Function WritePCDCommandsAsync(_AddFeaturesInMarkedIndexOrder As Boolean) As Task

        Dim MethodName As String = $"{ConstClassName} - {NameOf(WritePCDCommandsAsync)}()"

        Try
            ' These fields carry the caller's order flag and the presenter's feature view to
            ' Create_ThePPOrXMLFileFromTheCSVFileAsync on the worker thread.
            AddFeaturesInMarkedIndexOrder = _AddFeaturesInMarkedIndexOrder

            FeatureAndOperationsPresenster = CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder
            CollectionView_FeatureAndOperation = FeatureAndOperationsPresenster.CollectionView_FeatureAndOperation
            i_OpenFileDialog_CSV = Nothing
            ' A new token source is created for each run and shared with the workspace, replacing
            ' the one an earlier run left there.
            _cancellationTokenSource = New CancellationTokenSource()
            WorkspacePresenter.CancellationTokenSource = _cancellationTokenSource
            i_SelectedLanguage = CSVFeaturesPresenter.VM_CSVSettings.SelectedLanguage
            DateTimeBefore = DateTime.Now
            ' 1. Validate essentials and init PCD
            If Not InitializePCD(i_PCD, i_Pp, i_Cmds, CSVFeaturesPresenter) Then
                ' If the application, part program or command list is missing, the run ends here
                ' silently; InitializePCD shows a message only when it throws.
                Exit Function
            End If

            Dim dbufcmd = PositionCursor.BasedOnSettings(i_Cmds, CSVFeaturesPresenter.CSVFeatures.CSVSettings, PositionCursor.ENUM_FOR.CursorPosition_for_Outside_all_Features)

            ' Inch part programs are rejected: a fixed English message naming the program and its
            ' unit type is sent through the messenger, and the run stops.
            If CSVFeaturesPresenter.VM_PCD.ActivePartProgramm IsNot Nothing AndAlso CSVFeaturesPresenter.VM_PCD.ActivePartProgramm.Units = PCDLRN.UNITTYPE.INCH Then
                Dim msg2 = $"{CSVFeaturesPresenter.VM_PCD.ActivePartProgramm.Name}{Environment.NewLine}{Environment.NewLine}The Units type {CSVFeaturesPresenter.VM_PCD.ActivePartProgramm.Units} is not supported"
                Dim e As New Common.BasisKlassen.Messages.SentMessagboxMessage(msg2, MethodName, MessageBoxButton.OK, MessageBoxImage.Error)
                WeakReferenceMessenger.Default.Send(e)
                Exit Function
            End If

            ' Import IPD if needed
            Dim ipdFileName = CSVFeaturesPresenter.VM_CSVSettings.IPDFileName

            ' Without an IPD file the run stops. Otherwise every CSV feature, and every feature
            ' inside an operation, gets the presenter's features object as Parent and its IPD
            ' defaults.
            Select Case ImportIPDFileAndManageAllConditions(CSVFeaturesPresenter.CSVFeatures.IPDDefaults, ipdFileName, Avalon_Window.WindowTitle)
                Case ENUM_IPDFILE.NoIPDFile
                    Exit Function
                Case Else
                    For Each f In CSVFeaturesPresenter.CSVFeatures.AllCSVFeaturesAndOperationsInExecutionOrder
                        Dim wCSVFeature_IPD As ClsCSVFeature = TryCast(f, ClsCSVFeature)
                        If wCSVFeature_IPD IsNot Nothing Then
                            wCSVFeature_IPD.Parent = CSVFeaturesPresenter.CSVFeatures
                            wCSVFeature_IPD.Parent.IPDDefaults = CSVFeaturesPresenter.CSVFeatures.IPDDefaults
                        End If

                        Dim wCSV_OPR = TryCast(f, CSV_OPR)
                        If wCSV_OPR IsNot Nothing Then
                            For Each feat In wCSV_OPR.FeatureInExecutionOrder
                                feat.Parent = CSVFeaturesPresenter.CSVFeatures
                                feat.Parent.IPDDefaults = CSVFeaturesPresenter.CSVFeatures.IPDDefaults
                            Next
                        End If
                    Next
            End Select

            ' The marked view is refreshed before its rows are copied, so the snapshot matches the
            ' current marks.
            CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.CollectionView_MarkedFeatureAndOperation.Refresh()
            ' Validate and refresh
            Dim ftlst As List(Of ViewModel_FeatureAndOperation) = CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.CollectionView_MarkedFeatureAndOperation.Cast(Of ViewModel_FeatureAndOperation).ToList
            Trace.WriteLine($"WritePCDCommandsAsync - MarkedFeaturesCollection.Count = {ftlst.Count}")
            Dim verifyAll = CSVFeaturesPresenter.VerifyAll

            ' The shared verification runs with the SKB_FILE operation and the run's token. Its
            ' IsOk result decides whether the run goes on.
            Await verifyAll.VerifyAll_FromTaskAsync(CSVFeaturesPresenter, ftlst, ENUM_OPERATION.SKB_FILE, False, _cancellationTokenSource.Token)

            ' When verification fails, the PCD window is shown again and the run ends without a
            ' further message.
            If Not verifyAll.IsOk Then
                ' Verification failed - make PCD visible but don't show error
                ' (VerifyAll already showed any necessary errors)
                i_VM_PCD.IsPCDVisible = True
                Exit Function
            End If

            ' The window is maximized, PCD visibility follows the setting, expanded rows are
            ' stored and the workspace switches to SKB_FILE before the checks.
            Await Application.Current.Dispatcher.InvokeAsync(
            Sub()
                i_PCD.Maximize()
                If Not CSVFeaturesPresenter.VM_CSVSettings.IsPCDVisible Then
                    i_VM_PCD.IsPCDVisible = False
                End If
                CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.CollectionView_FeatureAndOperation_StoreExpandedStatus()
                CSVFeaturesPresenter.VM_AvalonWorkspace.CurrentOperation = ENUM_OPERATION.SKB_FILE
            End Sub)

            ' Both flags are set inside the dispatcher lambda and read after the Await.
            Dim IsWriteRMEASFeaturesChecked As Boolean = False
            Dim IsWarningDuringWriteRMEASFeatures As Boolean = False

            ' Write RMEAS
            Await Application.Current.Dispatcher.InvokeAsync(
            Sub()
                ' All fürs RMEAS benötigte Feature sind jetzt im ListCollectionview markiert.
                CSVFeaturesPresenter.ViewOperations.MarkAllReferencedFeatureAndOperationViews()
                ' The RMEAS check runs with dialogs allowed, and the support check only when the
                ' RMEAS write is allowed. Both run on the UI thread, where the dialogs appear.
                IsWriteRMEASFeaturesChecked = Verify_ThatAllRMEASFeaturesAreAvailable(CSVFeaturesPresenter, CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder, i_Cmds, False, ENUM_RMEAS_WRITECASE.CSV_FILE)
                If Not IsWriteRMEASFeaturesChecked Then Exit Sub
                IsWarningDuringWriteRMEASFeatures = Verify_ThatAllMarkedFeaturesAreSupported(CSVFeaturesPresenter, i_Cmds, ENUM_OPERATION.SKB_FILE)
            End Sub)

            ' The run stops when the RMEAS write is refused or the support check failed with an
            ' exception.
            If Not IsWriteRMEASFeaturesChecked OrElse Not IsWarningDuringWriteRMEASFeatures Then Exit Function

            Await Application.Current.Dispatcher.InvokeAsync(
            Sub()
                CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.CollectionView_MarkedFeatureAndOperation.Refresh()
                ' The marked rows are read again because the dialogs may have unmarked some. An
                ' empty result ends the run without a message.
                ftlst = CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.CollectionView_MarkedFeatureAndOperation.Cast(Of ViewModel_FeatureAndOperation).ToList
            End Sub)

            If ftlst.Count = 0 Then Exit Function

            ' Only NOT_FOUND and SKIP_UNSUPPORTED_FEATURES allow writing.
            ' ONLY_UNMARK_UNSUPPORTED_FEATURES stops here after the unsupported items were already
            ' unmarked.
            Select Case UnsupportedFeaturesMode
                Case ENUM_UNSUPPORTED_FEATURES.NOT_FOUND, ENUM_UNSUPPORTED_FEATURES.SKIP_UNSUPPORTED_FEATURES

                    If (CSVFeaturesPresenter.VM_FeaturesThatNeedsCOPCommand.Count > 0) Then
                        ' Now check if the COP command is present. If it is there, go on.
                        If Not CSVFeaturesPresenter.VM_AvalonWorkspace.VM_PCD.IsCOPPresentInPP Then
                            ' COP-Command is notwendig, is aber im Messprogramm nicht vorhanden.
                            CustomMessageBox.Show(CSVFeaturesPresenter.Localize.Activity.Messagbox_COPCommandIsMissing_Message, CSVFeaturesPresenter.Localize.Activity.Messagbox_COPCommandIsMissing_Caption, MessageBoxButton.OK, MessageBoxImage.Error)
                            Exit Function
                        End If
                    End If

                    ' When dimensions cannot all be written below their features and the list
                    ' names some, the dimensions dialog is asked. A failed check with an empty
                    ' list still lets writing go on.
                    If Not ClsVerify.IfDimensionsCanBeWrittenBelowFeatures(i_Cmds, CSVFeaturesPresenter, i_VM_DimensionsAboveFeaturesList) Then

                        If i_VM_DimensionsAboveFeaturesList.Count > 0 Then
                            ' Einfügepunkt is oberhalb des Features
                            Dim UnsupportedDimensionsFeaturesTaskDialog As New OpenDelegateInsertionPointForDimensionIsAboveFeatureTaskDialog(Me, CSVFeaturesPresenter)
                            WeakReferenceMessenger.Default.Send(UnsupportedDimensionsFeaturesTaskDialog)
                            ' CANCEL_EDIT_INSERTION_POINT ends the run so the insertion point can
                            ' be changed; SKIP_FEATURES writes the rest.
                            If DimensionsAboveFeatureMode = ENUM_DIMENSIONS_ABOVE_FEATURES.CANCEL_EDIT_INSERTION_POINT Then
                                Exit Function
                            End If
                        End If
                    End If
                Case Else
                    Exit Function
            End Select


            Await Application.Current.Dispatcher.InvokeAsync(
            Sub()

                ' A wait cursor and a 0 to 100 progress bar are shown, and the status bar receives
                ' the token source so it can cancel the run.
                MainWindowPresenter.Cursor = Cursors.Wait
                StatusBarPresenter.ProgressBar.IsIndeterminate = False
                StatusBarPresenter.ProgressBar.Value = 0
                StatusBarPresenter.ProgressBar.Maximum = 100
                StatusBarPresenter.ProgressBar.Visibility = Visibility.Visible
                StatusBarPresenter.Progress.Visibility = Visibility.Visible
                StatusBarPresenter.CancellationTokenSource = _cancellationTokenSource
            End Sub)

            ' Progress(Of T) posts each report to the synchronization context that was current
            ' when it was created. When this method runs on the UI thread, the worker's reports
            ' reach the status bar there.
            Dim progress As New Progress(Of ClsStatusBarInfo)(
            Sub(progressInfo As ClsStatusBarInfo)
                Trace.WriteLine($"Progress: {progressInfo.Value}% - {progressInfo.Text} - {progressInfo.Hauptaktivität}")
                StatusBarPresenter.UpdateHauptaktivität(progressInfo)
                StatusBarPresenter.UpdateProgressBarOne(progressInfo)
                ' Progress bar two is updated only for reports meant for it; bar one and the main
                ' activity text are updated on every report.
                If progressInfo.ForProgressbar = ClsStatusBarInfo.ENUM_PROGRESSBAR.TWO Then
                    StatusBarPresenter.UpdateProgressBarTwo(progressInfo.ProgressbarTwo)
                End If
            End Sub)

            ' Execute write operations on background thread
            Await Task.Run(Sub()
                               ' Because the token is passed to Task.Run, a cancellation before
                               ' the worker starts ends the task as cancelled without running it.
                               ' A cancellation thrown inside is traced and rethrown, so the Await
                               ' raises it into the cancellation catch.
                               Try
                                   PerformWriteOperationsAsync(ftlst, progress, _cancellationTokenSource.Token)
                               Catch ex As OperationCanceledException
                                   Trace.WriteLine("Write operation cancelled by user")
                                   Throw
                               End Try
                           End Sub, _cancellationTokenSource.Token)
            ' Runs only when the write task completed without an exception.
            Await CompleteWriteOperationsAsync()


        Catch ex As OperationCanceledException
            ' The status bar gets the exception message and the fixed text "Abgebrochen", which
            ' the cleanup below checks so it does not overwrite it with the Ready text.
            Trace.WriteLine("Operation cancelled by user")
            Try
                Application.Current.Dispatcher.Invoke(
                    Sub()
                        StatusBarPresenter.Hauptaktivität.Text = ex.Message
                        StatusBarPresenter.Progress.Text = "Abgebrochen"
                    End Sub)
            Catch
            End Try
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, MethodName, MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

        ' This cleanup is reached after the Try block completes or one of its catches runs; the
        ' Exit Function statements above return before it.
        Try
            Await Application.Current.Dispatcher.InvokeAsync(
                    Sub()
                        MainWindowPresenter.Cursor = Cursors.Arrow
                        StatusBarPresenter.ProgressBar.Visibility = Visibility.Hidden
                        ' The Ready text is set unless the cancellation marker is shown. Option
                        ' Compare Text makes this comparison case-insensitive.
                        If String.IsNullOrEmpty(StatusBarPresenter.Progress.Text) OrElse StatusBarPresenter.Progress.Text <> "Abgebrochen" Then
                            StatusBarPresenter.Hauptaktivität.Text = i_Activity_Ready
                        End If
                        StatusBarPresenter.CancellationTokenSource = Nothing
                    End Sub)
        Catch
        End Try
        ' The run's token source is disposed and cleared, so CurrentCancellationTokenSource
        ' returns Nothing until the next run.
        _cancellationTokenSource?.Dispose()
        _cancellationTokenSource = Nothing
    End Function


    ''' <summary>
    ''' Runs after a successful write. It opens the features document and, if needed, the
    ''' standard-parts document in the workspace, verifies the standard parts on a worker thread,
    ''' and reports items that could not be written. Finally it restores the window and switches the
    ''' workspace to Ready.
    ''' </summary>
    Private Async Function CompleteWriteOperationsAsync() As Task
        Dim MethodName As String = $"{ConstClassName} - {NameOf(CompleteWriteOperationsAsync)}()"

        Try
            Dim CollectionView_FeatureAndOperationsPresenster As ViewModel_FeaturesAndOperationsInExecutionOrder = CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder

            Dim elapsedSeconds As TimeSpan = Date.Now - DateTimeBefore
            Dim dateBef As String = DateHelper.GetFormattedTimeSpan(DateTimeBefore)
            Trace.WriteLine($"{MethodName}  Time for WritePCDCommandsAsync() : {dateBef} TotalSeconds")

            Dim IsExisting = False
            ' The workspace's open documents are scanned, so the features document is added only
            ' when no document of its type is open yet.
            For Each i In CType(WorkspacePresenter._files, IEnumerable(Of Object))
                If TypeOf (i) Is ViewModel_FeaturesAndOperationsInExecutionOrder Then
                    IsExisting = True
                End If
            Next

            Await Application.Current.Dispatcher.InvokeAsync(
        Sub()
            WorkspacePresenter.VM_CSVFeatures = CSVFeaturesPresenter
            If Not IsExisting Then WorkspacePresenter._files.Add(CollectionView_FeatureAndOperationsPresenster)
            ' IsXYZFolderPresent follows whether an XYZ subfolder exists in the last CSV
            ' directory; a directory D is checked as D\XYZ.
            Dim WorkDir As System.IO.DirectoryInfo = New System.IO.DirectoryInfo(CSVFeaturesPresenter.VM_CSVSettings.LastCSVDirectory & "\XYZ")

            If WorkDir.Exists Then
                CSVFeaturesPresenter.IsXYZFolderPresent = True
            Else
                CSVFeaturesPresenter.IsXYZFolderPresent = False
            End If
            CSVFeaturesPresenter.IsCSVFileImported = True
            StatusBarPresenter.Hauptaktivität.Text = CSVFeaturesPresenter.Localize.Activity.Ready
            StatusBarPresenter.Timer.Text = String.Empty
            StatusBarPresenter.ProgressBar.Visibility = Visibility.Hidden
            StatusBarPresenter.ProgressBarTwo.Text = String.Empty
            StatusBarPresenter.ProgressBarTwo.Visibility = Visibility.Hidden
        End Sub)

            ' The standard parts are verified on a thread-pool thread, outside the dispatcher.
            Await Task.Run(Sub() CSVFeaturesPresenter.VM_StandardParts_LayoutDocument.Verify_AllStandardParts())


            ' BenötigteNormteile 1
            If CSVFeaturesPresenter.VM_StandardParts_LayoutDocument.VM_BenötigteNormteile.Count > 0 Then
                ' The standard-parts document is added only when required parts exist and no
                ' document of that type is open.
                Await Application.Current.Dispatcher.InvokeAsync(
        Sub()
            Dim DialogStandardPartsLayoutDoc As Object = Nothing
            For Each i In CType(WorkspacePresenter._files, IEnumerable(Of Object))
                If TypeOf (i) Is ViewModel_StandardParts_LayoutDocument Then
                    DialogStandardPartsLayoutDoc = i
                End If
            Next
            If DialogStandardPartsLayoutDoc Is Nothing Then
                WorkspacePresenter._files.Add(CSVFeaturesPresenter.VM_StandardParts_LayoutDocument)
            End If
        End Sub)
            End If


            ' ===== Resort MarkedItems to saved order; sort depend on settings =====
            If CSVFeaturesPresenter.VM_CSVSettings.Firma = 1 Then CollectionView_FeatureAndOperationsPresenster.Get_FilteredCollectionView()

            ' Items flagged as not written are collected from the presenter, and a dialog message
            ' listing them is sent on the UI thread.
            Dim lst = (From item In CollectionView_FeatureAndOperationsPresenster
                        Where item.IsFeatureCouldNotBeWritten = True).ToList
            If lst.Count > 0 Then
                Await Application.Current.Dispatcher.InvokeAsync(
            Sub()
                Dim VM_FeaturesThatCouldNotBeWritten As New ClsFeaturesThatCouldNotBeWritten(WorkspacePresenter, lst)
                Dim FeaturesThatCouldNotBeWrittenDialogMessage = New OpenDialogFeaturesCouldNotBeWrittenMessage(VM_FeaturesThatCouldNotBeWritten)
                WeakReferenceMessenger.Default.Send(FeaturesThatCouldNotBeWrittenDialogMessage)
                If VM_FeaturesThatCouldNotBeWritten.ExitFromDialog <> ClsFeaturesThatCouldNotBeWritten.EXIT_FROM_DIALOG.OK AndAlso Debugger.IsAttached Then Stop
            End Sub)
            End If
            '*********************************************************

            If CSVFeaturesPresenter.AccessTheInspectionFilesComment.InspectionFiles IsNot Nothing Then
                ' The comment text for the inspection files is updated here only when inspection
                ' files are set; the final block below updates it again in every case.
                CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.UpdateMappenComment()
            End If

            ' The PCD window is shown, the cursor and progress are reset, all views are refreshed
            ' with their expanded rows stored, and the workspace is set to Ready.
            Await Application.Current.Dispatcher.InvokeAsync(
    Sub()
        i_VM_PCD.IsPCDVisible = True
        MainWindowPresenter.Cursor = Cursors.Arrow
        StatusBarPresenter.Progress.Text = String.Empty
        StatusBarPresenter.ProgressBar.Visibility = Visibility.Hidden

        CollectionView_FeatureAndOperationsPresenster.UpdateAll_ListCollectionViews()
        CollectionView_FeatureAndOperationsPresenster.CollectionView_FeatureAndOperation_StoreExpandedStatus()
        CSVFeaturesPresenter.VM_AvalonWorkspace.CurrentOperation = ENUM_OPERATION.Ready

        '****************************************
        ' Update the PP Comment for the Inspection Files. Replace the Value with the Key
        CollectionView_FeatureAndOperationsPresenster.UpdateMappenComment()
        '****************************************

    End Sub)

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, MethodName, MessageBoxButton.OK, MessageBoxImage.Error)

        End Try
    End Function

#End Region

End Class
