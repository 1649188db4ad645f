' Writes PO vector points for the features marked in the CSV feature view into the active PCDLRN
' part program. Write_ThePOFeatures_FromBackgroundWorker runs the checks first: IPD import, PCD
' access, the RMEAS commands and the unit type. It then caches the application, part program,
' command collection and alignment settings in fields, starts a BackgroundWorker and pumps events
' until the worker is done. The DoWork handler sorts the marked view models, then writes one or
' more commands per feature: a tip command, the vector point itself, DIST tools, and for SYM a mid
' point built from two reference points. ProgressChanged and RunWorkerCompleted then update the
' status bar and the view state. The worker handlers read the fields the entry method fills, so
' that method must run first; Option Compare Text makes the = and <> string tests and string
' Select Case below case-insensitive.
Option Compare Text

Imports System.ComponentModel
Imports System.Globalization
Imports System.Windows
Imports Common.BasisKlassen
Imports Common.CommonEnumerations
Imports Common.Math
Imports Common.PCDWrapper
Imports Common.ProcessINSFile
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.ProcessIPDFile.ProcessIPDFile
Imports Common.WpfCustomControlLib
Imports Common.WriteToPCD
Imports CommunityToolkit.Mvvm.Messaging
Imports CSVConverter.Common
Imports CSVConverter.Viewmodel.Base
Imports PCDLRN
Imports FieldTypes = PCDLRN.ENUM_FIELD_TYPES

''' <summary>
''' Holds one write session: the entry method fills the fields, and the three BackgroundWorker
''' handlers plus the write helpers read and advance them, above all the command cursor i_Cmd.
''' </summary>
Public Class ClsSingleWritePOVectorPointFromCommand

#Region "Module Variables"
    ''' <summary>
    ''' Start time of the run; RunWorkerCompleted subtracts its ticks from the completion time to
    ''' get the elapsed duration.
    ''' </summary>
    Private i_Date1 As Date

    ''' <summary>
    ''' A new worker is created on every call of the entry method, and the three handlers are
    ''' attached to that new instance only.
    ''' </summary>
    Private i_AsyncWorker As BackgroundWorker
    Private WorkspacePresenter As ViewModel.ViewModel_Workspace
    Private MainWindowPresenter As ViewModel.ViewModel_MainWindow
    Private CSVFeaturesPresenter As ViewModel.ViewModel_CSVFeatures
    Private i_VM_AlignmentFeatures As ViewModel.ViewModel_AlignmentFeatures
    Private StatusBarPresenter As Common.Presentation.StatusBarViewModel.ClsStatusBarPresenter
    ''' <summary>
    ''' The PCDLRN application taken from the workspace; its Visible flag is switched off during
    ''' writing when the settings ask for it and switched back on at the end.
    ''' </summary>
    Private i_PCD As PCDLRN.Application
    ''' <summary>
    ''' Active part program; its CurrentArm is read to pick the arm assignment and is switched
    ''' before each tip or offset point is inserted.
    ''' </summary>
    Private i_Pp As PartProgram
    ''' <summary>
    ''' Command collection of the active part program, indexed by feature ID to test whether a
    ''' command already exists.
    ''' </summary>
    Private i_Cmds As Commands
    ''' <summary>
    ''' Insertion cursor: each write step inserts after it and, where the helper returns or sets a
    ''' new command, the following commands go after that one.
    ''' </summary>
    Private i_Cmd As Command
    ''' <summary>
    ''' When True, the PCD window is made visible again on every exit path: after a failed check,
    ''' after an inch program, and in the completion handler's Finally.
    ''' </summary>
    Private IsTurnOnVisibilityWhenFinished As Boolean
    Private i_IsInsertAtLabel As ENUM_INSERT_COMMAND_AT
    ''' <summary>
    ''' These start at -1, which matches no named enum member, until the entry method copies the
    ''' alignment settings; only VECTORBESTFIT triggers the offset points in DoWork.
    ''' </summary>
    Private ALIGNMENTTYPE As ViewModel.ViewModel_AlignmentFeatures.ENUM_ALIGNMENTTYPE = -1
    Private ALIGNMENTVECTORAXIS As ViewModel.ViewModel_AlignmentFeatures.ENUM_VECTORAXIS = -1
    ''' <summary>
    ''' Chooses whether DoWork and ProgressChanged set the view's IsWrittenToPPAsPOVektorpunkt flag;
    ''' only POVECTOR sets it.
    ''' </summary>
    Private EINSTELLPUNKTESCHREIBEN As ENUM_EINSTELLPUNKTE_SCHREIBEN = -1
    ''' <summary>
    ''' Company setting copied from the CSV settings at the start of a run.
    ''' </summary>
    Private i_Firma As ENUM_COMPANIES

    ''' <summary>
    ''' DelegateOpenRMEASTaskDialog stellt ein Delegate von DelegateOpenRMEASTaskDialog dar.
    ''' </summary>
    Public DelegateOpenRMEASTaskDialog As RMEASDelegate

    ''' <summary>
    ''' DelegateCircularRMEAS stellt ein Delegate von DelegateOpenRMEASTaskDialog dar.
    ''' </summary>
    Public DelegateCircularRMEAS As CircularRMEASDelegate

    ''' <summary>
    ''' DelegateRMEASFeatureMissing stellt ein Delegate von RMEASFeatureMissingTaskDialog dar.
    ''' </summary>
    Public DelegateRMEASFeatureMissing As RMEASFeatureMissingDelegate

    ''' <summary>
    ''' Represents the class name for error handling and logging purposes.
    ''' </summary>
    Private Const ConstClassName As String = NameOf(ClsSingleWritePOVectorPointFromCommand)

    ''' <summary>
    ''' Both are set once in the constructor; WritePCDCommands supplies the RMEAS availability check
    ''' and the targets of the three public delegates.
    ''' </summary>
    Private ReadOnly CSVFeatures As ClsCSVFeatures
    Private ReadOnly WritePCDCommands As ClsWritePCDCommands
#End Region

#Region "Constructors"
    ''' <summary>
    ''' Initialisiert die Klasse mit dem Presenter der CSV Features.
    ''' </summary>
    ''' <param name="_CSVFeaturesPresenter">Der Presenter der CSV Features.</param>
    Public Sub New(_CSVFeaturesPresenter As ViewModel.ViewModel_CSVFeatures)
        Dim Str_ProzedureName As String

        ' The caption "ClassName - Sub New()" labels any message box raised while constructing.
        Str_ProzedureName = String.Format("{0} - {1}", ConstClassName, "Sub New()")
        Try
            ' The presenter is stored first because the CSV features and the ClsWritePCDCommands
            ' instance are both taken from it.
            CSVFeaturesPresenter = _CSVFeaturesPresenter

            CSVFeatures = CSVFeaturesPresenter.CSVFeatures
            WritePCDCommands = New ClsWritePCDCommands(CSVFeaturesPresenter)
            ' The delegates are bound to instance methods of this WritePCDCommands object, so
            ' callers can open the RMEAS dialogs through this class without holding that object.
            DelegateOpenRMEASTaskDialog = AddressOf WritePCDCommands.OpenRMEASTaskDialog
            DelegateCircularRMEAS = AddressOf WritePCDCommands.CircularRMEASTaskDialog
            DelegateRMEASFeatureMissing = AddressOf WritePCDCommands.RMEASFeatureMissingTaskDialog

        Catch ex As Exception
            ' Errors are only shown, not rethrown, so a failing constructor can leave the
            ' delegates and readonly fields unset.
            CustomMessageBox.Show(ex.Message, Str_ProzedureName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

    End Sub

#End Region

#Region "Start Point Of Write PO Features"

#Region "Write Point Of Feature"

    ''' <summary>
    ''' Schreibt die markierten Features als PO-Vektorpunkte über einen BackgroundWorker in das aktive PP.
    ''' </summary>
    Public Sub Write_ThePOFeatures_FromBackgroundWorker(VM_CSVFeatures As ViewModel.ViewModel_CSVFeatures, IsTurnOnVisibility As Boolean, IsInsertAtLabel As ENUM_INSERT_COMMAND_AT, Optional IsNebenRPS As Boolean = False)
        Dim SReturn As String
        Dim Str_ProzedureName As String
        Dim IPDResult As IPDDefaults.ENUM_IPDFILE

        ' Caption for message boxes, built from the class name and this method's name.
        Str_ProzedureName = String.Format("{0} - {1}", ConstClassName, NameOf(Write_ThePOFeatures_FromBackgroundWorker))

        Try
            CSVFeaturesPresenter = VM_CSVFeatures
            i_Firma = VM_CSVFeatures.VM_CSVSettings.Firma
            WorkspacePresenter = VM_CSVFeatures.VM_AvalonWorkspace

            ' Imports the IPD file named in the settings into the features' IPDDefaults before
            ' anything touches PCD; a result of 0 ends the run at once.
            IPDResult = IPDDefaults.ImportIPDFileAndManageAllConditions(CSVFeaturesPresenter.CSVFeatures.IPDDefaults, CSVFeaturesPresenter.VM_CSVSettings.IPDFileName, Avalon_Window.WindowTitle)

            If IPDResult = 0 Then Return

            ' Without a PCD instance or an accessible part program, the method returns quietly,
            ' with no message and no change to the UI.
            If VM_CSVFeatures.VM_AvalonWorkspace.VM_PCD.PCD Is Nothing Then Return
            If VM_CSVFeatures.VM_AvalonWorkspace.VM_PCD.IsPPAccessible = False Then Return

            ' These cached objects are what the worker thread later uses to look up and insert
            ' commands.
            i_PCD = VM_CSVFeatures.VM_AvalonWorkspace.VM_PCD.PCD

            i_Pp = i_PCD.ActivePartProgram
            i_Cmds = i_Pp.Commands

            CSVFeaturesPresenter = VM_CSVFeatures
            MainWindowPresenter = VM_CSVFeatures.VM_MainWindow
            StatusBarPresenter = MainWindowPresenter.VM_StatusBar
            i_VM_AlignmentFeatures = CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.VM_AlignmentFeatures
            i_IsInsertAtLabel = IsInsertAtLabel

            ' The alignment axis and type are copied once here, so changes made in the alignment
            ' view during the run do not reach the worker.
            ALIGNMENTVECTORAXIS = i_VM_AlignmentFeatures.AlignmentVectorAxis
            ALIGNMENTTYPE = i_VM_AlignmentFeatures.AlignmentType
            IsTurnOnVisibilityWhenFinished = IsTurnOnVisibility
            i_AsyncWorker = New BackgroundWorker()

            ' The window is maximized even when it is hidden right after; the hidden state is
            ' undone on exit only if IsTurnOnVisibility was passed as True.
            i_PCD.Maximize()

            If CSVFeaturesPresenter.VM_CSVSettings.IsPCDVisible = False Then i_PCD.Visible = False

            ' Marks the views referenced by other features and operations before the RMEAS check,
            ' and DoWork repeats the call before its own passes.
            CSVFeaturesPresenter.ViewOperations.MarkAllReferencedFeatureAndOperationViews()

            'Kontrolliert, ob eine RMEAS_PO Feature im Programm geschrieben ist.
            If WritePCDCommands.Verify_ThatAllRMEASFeaturesAreAvailable(CSVFeaturesPresenter, CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder, i_Cmds, False, ClsWritePCDCommands.ENUM_RMEAS_WRITECASE.CSV_FILE) = False Then
                If IsTurnOnVisibilityWhenFinished Then i_PCD.Visible = True
                Exit Sub
            End If

            ' The bar runs from 0 to 100 because the worker reports whole percentages.
            StatusBarPresenter.ProgressBar.Maximum = 100
            StatusBarPresenter.ProgressBar.Value = 0
            StatusBarPresenter.ProgressBar.Visibility = Visibility.Visible

            ' Inch programs are rejected: the message, made of program name, two line breaks and
            ' the unit text, goes through WeakReferenceMessenger, and the progress bar is hidden
            ' again.
            If Not VM_CSVFeatures.VM_PCD.ActivePartProgramm Is Nothing Then
                If CType(VM_CSVFeatures.VM_PCD.ActivePartProgramm, IPartProgram).Units = UNITTYPE.INCH Then
                    SReturn = String.Format("{2}{0}{0}The Units type {1} is not supported", Environment.NewLine, CType(VM_CSVFeatures.VM_PCD.ActivePartProgramm, IPartProgram).Units,
                                            CType(VM_CSVFeatures.VM_PCD.ActivePartProgramm, IPartProgram).Name)

                    Dim msg As New Common.BasisKlassen.Messages.SentMessagboxMessage(SReturn, Str_ProzedureName, MessageBoxButton.OK, MessageBoxImage.Error)
                    WeakReferenceMessenger.Default.Send(msg)
                    StatusBarPresenter.ProgressBar.Visibility = Visibility.Hidden
                    If IsTurnOnVisibilityWhenFinished Then i_PCD.Visible = True
                    Exit Sub
                End If
            End If

            'Store the Expanded Status.
            CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.CollectionView_FeatureAndOperation_StoreExpandedStatus()

            ' Handlers must be attached before RunWorkerAsync; WorkerReportsProgress must be True,
            ' or ReportProgress in DoWork throws.
            AddHandler i_AsyncWorker.ProgressChanged, AddressOf BwAsync_ProgressChanged_WritePOFeatures
            AddHandler i_AsyncWorker.RunWorkerCompleted, AddressOf BwAsync_RunWorkerCompleted_WritePOFeatures
            AddHandler i_AsyncWorker.DoWork, AddressOf BwAsync_DoWork_WritePOFeatures
            i_AsyncWorker.WorkerReportsProgress = True
            If i_AsyncWorker.IsBusy Then
                i_AsyncWorker.CancelAsync()
            Else
                ' DoWork runs on a pool thread, while ProgressChanged and RunWorkerCompleted are
                ' raised through the synchronization context captured here on the calling thread.
                i_AsyncWorker.RunWorkerAsync()
            End If

            ' Blocks the caller but keeps the dispatcher running, so the progress and completion
            ' events posted to this thread are processed; the method returns only once the worker
            ' is no longer busy.
            While i_AsyncWorker.IsBusy
                ViewModel.Services.PresenterServices.PumpEvents()
            End While

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, Str_ProzedureName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Schreibe die Features in das Active PP
    ''' </summary>
    Private Sub BwAsync_DoWork_WritePOFeatures(ByVal sender As Object, ByVal e As DoWorkEventArgs)
        Dim LocCSVFeature As ProcessINSFile.ClsCSVFeature
        Dim Str_ProzedureName As String
        Dim LocClsStatusBarInfo As ClsStatusBarInfo
        Dim i_ActivityString As String
        Dim i_Differenz_Vektor As WAI.Vektor3
        Dim Anzahl As Integer
        Dim listViewModel_MerkmalAll As List(Of ViewModel.ViewModel_FeatureAndOperation)
        Dim listViewModel_MerkmalToWrite As List(Of ViewModel.ViewModel_FeatureAndOperation)

        ' Caption for message boxes raised inside the worker.
        Str_ProzedureName = String.Format("{0} - {1}", ConstClassName, NameOf(BwAsync_DoWork_WritePOFeatures))

        Try
            LocCSVFeature = Nothing

            LocClsStatusBarInfo = New ClsStatusBarInfo
            ' Localized prefix for the per-feature status message, e.g. "<prefix> F12 ... 3 of
            ' 10".
            i_ActivityString = CSVFeaturesPresenter.Localize.Activity.Activity_WritingVectorPointFor

            Dim StartedWith As IEnumerable(Of ViewModel.ViewModel_FeatureAndOperation) = CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.CollectionView_FeatureAndOperation.Cast(Of ViewModel.ViewModel_FeatureAndOperation)()
            Dim filteredViewModels_MerkmalAll As List(Of ViewModel.ViewModel_FeatureAndOperation) = StartedWith _
                .Where(Function(x) x.IsMarkedForWriteIt).ToList()

            ' Repeats the marking on the worker thread right before the lists are built.
            CSVFeaturesPresenter.ViewOperations.MarkAllReferencedFeatureAndOperationViews()

#Region "Transform LastUnflipped Vector To Flipped"
            ' Holds the tip shank vector of the current feature; it is recomputed for each feature
            ' before the vector point is written.
            i_Differenz_Vektor = Nothing

            ' Counts the features actually handled in the second pass; it drives the status text,
            ' the progress percentage and the index in offset point IDs.
            Anzahl = 0

            'Store all the Features and Operations in filtered list.
            listViewModel_MerkmalAll = New List(Of ViewModel.ViewModel_FeatureAndOperation)
            ' Fills the list with the view models in the order given by the presenter, so commands
            ' are written in that order.
            CSVFeaturesPresenter.GetOrderedICSVFeaturesList(listViewModel_MerkmalAll)
            listViewModel_MerkmalToWrite = New List(Of ViewModel.ViewModel_FeatureAndOperation)

            ' First pass: mark features whose ID already names a command in the program, and
            ' collect the rest that may be written.
            For Each ViewModel_Merkmal As ViewModel.ViewModel_FeatureAndOperation In listViewModel_MerkmalAll

                ' Überprüfe, ob Vektor Punkte bereits im PP vorhanden sind.
                Dim LocCmd As PCDLRN.ICommand = i_Cmds(ViewModel_Merkmal.ID)
                If LocCmd Is Nothing Then
                    ViewModel_Merkmal.IsAlreadyPresentInPP = False
                Else
                    'Set the Flag to True if the Command already exists
                    ViewModel_Merkmal.IsAlreadyPresentInPP = True
                End If

                ' Features already in the program are unmarked so they are not written twice;
                ' IsVAorVB features are unmarked and skipped, and only the remaining ones enter
                ' the write list.
                If ViewModel_Merkmal.IsAlreadyPresentInPP Then
                    ViewModel_Merkmal.IsMarkedForWriteIt = False
                Else
                    If ViewModel_Merkmal.IsVAorVB Then
                        ViewModel_Merkmal.IsMarkedForWriteIt = False
                        Continue For
                    End If
                    listViewModel_MerkmalToWrite.Add(ViewModel_Merkmal)
                End If
            Next

            ' Second pass over the collected features; Count of this list is the denominator of
            ' the progress percentage.
            For Each ViewModel4Write As ViewModel.ViewModel_FeatureAndOperation In listViewModel_MerkmalToWrite
                ' IsVC features are unmarked and get no PO point in this run.
                If ViewModel4Write.IsVC Then
                    ViewModel4Write.IsMarkedForWriteIt = False
                    Continue For ' Wir brauchen für die Vector Construct noch keine PO Punkte.
                End If

                Dim LocClsCommandWrapper = ViewModel4Write.FeatureOrOperation
                LocClsCommandWrapper.GetType()

                ' An operation wrapper supplies its own CSV feature; otherwise the wrapped object
                ' is taken as a ClsCSVFeature directly.
                Dim CSVOPR As CSV_OPR = TryCast(LocClsCommandWrapper, CSV_OPR)
                If Not CSVOPR Is Nothing Then
                    LocCSVFeature = CSVOPR.CSVFeature
                Else
                    LocCSVFeature = TryCast(LocClsCommandWrapper, ClsCSVFeature)
                End If

                ' The CSV feature's own write flag decides here, which is separate from the view
                ' model flag handled in the first pass.
                If LocCSVFeature.IsMarkedForWriteIt Then

                    ' Flipping sets I, J and K to the negated unflipped values, e.g. (0, 0, 1)
                    ' becomes (0, 0, -1); the unflipped values are put back after writing.
                    If LocCSVFeature.IsMarkedForFlipVector Then
                        LocCSVFeature.I = -CDbl(LocCSVFeature.IUnflipped)
                        LocCSVFeature.J = -CDbl(LocCSVFeature.JUnflipped)
                        LocCSVFeature.K = -CDbl(LocCSVFeature.KUnflipped)
                    End If

                    ' The feature gets the command collection so later calls on it, such as the
                    ' tip shank lookup, can search the program.
                    LocCSVFeature.Cmds = i_Cmds

#Region "LastVectorPointTool VariableName"
                    ' Tip shank vector for this feature; it becomes the shank vector of the tip
                    ' command written before the vector point.
                    i_Differenz_Vektor = WriteFeaturesToPP.ClsWriteFeaturesToPP.Get_TheTipShankVectorForTheCSVFeature(LocCSVFeature)
#End Region

                    Anzahl += 1
                    LocClsStatusBarInfo = New ClsStatusBarInfo
                    ' Example with the 3rd of 10 features: "<activity> F12 ... 3 of 10";
                    ' AnyKindOfObject carries the view model to ProgressChanged.
                    LocClsStatusBarInfo.Message = i_ActivityString & " " & ViewModel4Write.ID & " ... " & Anzahl & " of " & listViewModel_MerkmalToWrite.Count
                    LocClsStatusBarInfo.AnyKindOfObject = ViewModel4Write

                    Dim cmd As PCDLRN.Command = Nothing
                    ' Second presence check, this time through the company-dependent lookup; only
                    ' features still absent are written, and cmd is filled when a match exists.
                    If VerifyIf.IsFeaturePresentInActivePP(CSVFeaturesPresenter.VM_CSVSettings.Firma, i_Cmds, ViewModel4Write.ID, cmd) = False Then
                        ' Writing from the XYZ CAD label stays disabled while the commands are
                        ' inserted and is enabled again after this feature.
                        WorkspacePresenter.IsWriteFromXYZCADLabelEnabled = False
                        ' Moves the cursor to the start of the probe point block as set in the CSV
                        ' settings; all inserts for this feature follow from there.
                        i_Cmd = PositionCursor.BasedOnSettings(
                            i_Cmds, CSVFeaturesPresenter.VM_CSVSettings.CSVSettings, PositionCursor.ENUM_FOR.ProbePoint_BlockBegin)

                        ' Empty by default, so a feature without a strategy name still passes the
                        ' strategy tests below.
                        Dim Str_StandardpartSTDID As String = String.Empty
                        If Not LocCSVFeature Is Nothing Then
                            LocCSVFeature.Operation = ENUM_OPERATION.VEC
                            Str_StandardpartSTDID = LocCSVFeature.GetOriginalMessStrategyName()
                            ' With Option Compare Text this test ignores case; a feature with that
                            ' strategy name gets no tip or vector point here and no flip restore
                            ' below.
                            If Str_StandardpartSTDID <> "TELRILIN_ZZ" Then
                                Dim LocViewModel_MerkmalCSVFeaturePresenter As ViewModel.ViewModelBase_Feature = ViewModel4Write

                                ' Uses the overload that also updates the view model; because Cmd
                                ' is ByRef, i_Cmd comes back as the inserted tip command or
                                ' unchanged, while the new vector point is held in LocNextCmd.
                                Dim LocNextCmd As PCDLRN.Command = SchreibeTasterUndPOVektorPunkt(LocViewModel_MerkmalCSVFeaturePresenter, LocCSVFeature, i_Differenz_Vektor, i_Cmd, False)

                                ' The ByRef parameter is typed as the base view model, so the
                                ' result is cast back to the derived type before the new
                                ' POPunktWrapped is redrawn.
                                ViewModel4Write = CType(LocViewModel_MerkmalCSVFeaturePresenter, ViewModel.ViewModel_FeatureAndOperation)
                                ViewModel4Write.POPunktWrapped.ReDraw()

                                ' Set Standardpart
                                If Not (ViewModel4Write.VM_CSVFeature Is Nothing) AndAlso
                                        Not (ViewModel4Write.VM_CSVFeature.VM_StandardPart Is Nothing) AndAlso
                                        Not (String.IsNullOrEmpty(ViewModel4Write.VM_CSVFeature.VM_StandardPart.ID)) Then
                                    ' Locates the written point command and positions the cursor
                                    ' above it, so the standard part variable is inserted in front
                                    ' of the point.
                                    Dim cmd_Feature As PCDLRN.Command = ViewModel4Write.POPunktWrapped.Uid.FindCommandAndPositionCursorAboveIt()
                                    WriteFeaturesToPP.Schreibe_DMISLikeToPP.Schreibe_Variable_TELRILINStandardPart(cmd_Feature, ViewModel4Write.VM_CSVFeature.CSVFeature)
                                End If
                            End If
                        End If

                        ' Operation features get extra commands after the vector point, chosen by
                        ' the operation type text.
                        If Not CSVOPR Is Nothing Then
                            Dim OperationType As String
                            OperationType = CSVOPR.OperationType
                            ' With Option Compare Text the cases match regardless of case; any
                            ' other type falls to Case Else.
                            Select Case OperationType
                                Case "DIST"

                                    'Write DistanceTool.
                                    Dim bis As Boolean
                                    bis = True
                                    ' The DIST tools are anchored at the last command of the
                                    ' program, and bis = True is passed by reference to the tool
                                    ' writer.
                                    cmd = i_Cmds.LastCommand

                                    'Alle Entfernungintools können Addiert werden. Es wird aus allen Komponenten ein 3D Tool erzeugt.
                                    'Alternativ wird die Dritte Komponente per seperates Command ausgegeben.
                                    '   Zum Beispiel : DISX, DISY und DISZ Einfach zu kontollieren.
                                    '   Zum Beispiel : DISXY, und DISZ einfach zu kontollieren.
                                    '   Zum Beispiel : DIS3D
                                    '                  DIS3D = VECTOR_MEAS Distance X Y Z
                                    '                  Linie und Fläche = VECTOR_MEAS Distance X Y Z – FP (First Point)

                                    WriteFeaturesToPP.Schreibe_DMISLikeToPP.Schreibe_AlleVierAbstandMerkmale(cmd, CSVOPR, CSVOPR.CSVFeature, bis)

                                Case "SYM"
#Region "Mittelpunktmerkmal"
                                    'Nennpunkt
                                    Dim MidPunktPoint As New WAI.Point(CDbl(CSVOPR.CSVFeature.X), CDbl(CSVOPR.CSVFeature.Y), CDbl(CSVOPR.CSVFeature.Z))
                                    ' The nominal point and vector of the mid point come from the
                                    ' operation's own CSV feature.
                                    Dim MidPunktVector As New WAI.Vektor3(CDbl(CSVOPR.CSVFeature.I), CDbl(CSVOPR.CSVFeature.J), CDbl(CSVOPR.CSVFeature.K))
                                    Dim MittePoint_ID As String
                                    Dim RefLine_ID As String
                                    Dim RefSurface_ID As String
                                    ' These first names are overwritten below by the
                                    ' company-specific PO point IDs of the two referenced
                                    ' features.
                                    RefLine_ID = CSVOPR.FeatureInExecutionOrder(0).CSVFeatureName
                                    RefSurface_ID = CSVOPR.FeatureInExecutionOrder(1).CSVFeatureName

                                    ' A feature measured inside a contour point takes its ID from
                                    ' the OPR name, others from their CSV feature name; the same
                                    ' rule applies to the second reference.
                                    If CSVOPR.FeatureInExecutionOrder(0).IsMeasuredAsFeatureInsideAContourPoint Then
                                        RefLine_ID = Common.ProcessINSFile.ProcessINSFile.GiveMe.PO_PointIDBasedOnCompanyName(
                                            CSVFeaturesPresenter.VM_CSVSettings.Firma, CSVOPR.FeatureInExecutionOrder(0).OPR.Name, False)
                                    Else
                                        RefLine_ID = Common.ProcessINSFile.ProcessINSFile.GiveMe.PO_PointIDBasedOnCompanyName(
                                             CSVFeaturesPresenter.VM_CSVSettings.Firma, CSVOPR.FeatureInExecutionOrder(0).CSVFeatureName, False)
                                    End If

                                    If CSVOPR.FeatureInExecutionOrder(1).IsMeasuredAsFeatureInsideAContourPoint Then
                                        RefSurface_ID = Common.ProcessINSFile.ProcessINSFile.GiveMe.PO_PointIDBasedOnCompanyName(
                                            CSVFeaturesPresenter.VM_CSVSettings.Firma, CSVOPR.FeatureInExecutionOrder(1).OPR.Name, False)
                                    Else
                                        RefSurface_ID = Common.ProcessINSFile.ProcessINSFile.GiveMe.PO_PointIDBasedOnCompanyName(
                                            CSVFeaturesPresenter.VM_CSVSettings.Firma, CSVOPR.FeatureInExecutionOrder(1).CSVFeatureName, False)
                                    End If

                                    'Schreibe POVectorPoint for the 2 Linescan and Vectorscan Features.
                                    If i_Cmds(RefLine_ID) Is Nothing Then
                                        ' The first reference point is written only when no
                                        ' command with its ID exists yet, and it is inserted after
                                        ' the current cursor with the current alignment as RMEAS.
                                        LocCSVFeature = CSVOPR.FeatureInExecutionOrder(0)
                                        LocCSVFeature.Operation = ENUM_OPERATION.VEC
                                        WriteFeaturesToPP.Schreibe_DMISLikeToPP.Schreibe_AutoVectorFeature_WithACTLThickness(
                                            LocCSVFeature, i_Cmd, LocCSVFeature.X, LocCSVFeature.Y, LocCSVFeature.Z, LocCSVFeature.I, LocCSVFeature.J, LocCSVFeature.K,
                                            "<Current Alignment>", RefLine_ID)

                                        ' The view model key is the PO ID with "_PO" removed, e.g.
                                        ' "L1_PO" gives "L1"; that view is then unmarked and
                                        ' flagged as present so it is not written again.
                                        Dim lineViewModel_MerkmalKey As String = RefLine_ID.Replace("_PO", "")

                                        Dim viewModel_Merkmal As ViewModel.ViewModel_FeatureAndOperation = CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.FindByID(lineViewModel_MerkmalKey)
                                        If Not viewModel_Merkmal Is Nothing Then
                                            viewModel_Merkmal.IsMarkedForWriteIt = False
                                            viewModel_Merkmal.IsVectorPointAlreadyPresentInPP = True
                                        End If
                                    End If

                                    ' The second reference is handled the same way, independently
                                    ' of whether the first was written.
                                    If i_Cmds(RefSurface_ID) Is Nothing Then
                                        LocCSVFeature = CSVOPR.FeatureInExecutionOrder(1)
                                        LocCSVFeature.Operation = ENUM_OPERATION.VEC
                                        WriteFeaturesToPP.Schreibe_DMISLikeToPP.Schreibe_AutoVectorFeature_WithACTLThickness(
                                            LocCSVFeature, i_Cmd, LocCSVFeature.X, LocCSVFeature.Y, LocCSVFeature.Z,
                                            LocCSVFeature.I, LocCSVFeature.J, LocCSVFeature.K,
                                            "<Current Alignment>", RefSurface_ID)

                                        Dim surfaceViewModel_MerkmalKey As String = RefSurface_ID.Replace("_PO", "")
                                        Dim surfaceViewModel_Merkmal As ViewModel.ViewModel_FeatureAndOperation = CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.FindByID(surfaceViewModel_MerkmalKey)
                                        If Not surfaceViewModel_Merkmal Is Nothing Then
                                            surfaceViewModel_Merkmal.IsMarkedForWriteIt = False
                                            surfaceViewModel_Merkmal.IsVectorPointAlreadyPresentInPP = True
                                        End If
                                    End If

                                    ' LocCSVFeature returns to the operation's feature, so the
                                    ' flip restore and offset point below use it and not a
                                    ' reference feature.
                                    LocCSVFeature = CSVOPR.CSVFeature
                                    MittePoint_ID = Common.ProcessINSFile.ProcessINSFile.GiveMe.PO_PointIDBasedOnCompanyName(
                                        CSVFeaturesPresenter.VM_CSVSettings.Firma, CSVOPR.CSVFeature.CSVFeatureName, False)
                                    ' The constructed mid point refers to the two PO point IDs and
                                    ' carries the operation's arm assignment.
                                    WriteFeaturesToPP.ClsSharedSchreibeFeature.CONST_MID_POINT(i_Cmd, MidPunktPoint, MidPunktVector, RefLine_ID, RefSurface_ID, MittePoint_ID, CSVOPR.ArmAssignment)

#End Region
                                ' Any other operation is written as a plain vector point if its ID
                                ' is still absent; i_Cmd then points at the new vector point, and
                                ' its UID is kept on the view.
                                Case Else
                                    cmd = Nothing
                                    If VerifyIf.IsFeaturePresentInActivePP(CSVFeaturesPresenter.VM_CSVSettings.Firma, i_Cmds, ViewModel4Write.ID, cmd) = False Then
                                        LocCSVFeature = CSVOPR.CSVFeature
                                        LocCSVFeature.Operation = ENUM_OPERATION.VEC

                                        i_Cmd = SchreibeTasterUndPOVektorPunkt(LocCSVFeature, i_Differenz_Vektor, i_Cmd, False)
                                        ViewModel4Write.UidPOVektorPunkt = New ClsUID(i_Cmd)
                                    End If
                            End Select

                        End If

                        ' Puts back the unflipped vector set before writing, so the CSV feature
                        ' keeps its source values for later runs.
                        If Str_StandardpartSTDID <> "TELRILIN_ZZ" Then
                            'Stellt den ungeflippten Vektor wieder her.
                            If LocCSVFeature.IsMarkedForFlipVector Then
                                LocCSVFeature.I = LocCSVFeature.IUnflipped
                                LocCSVFeature.J = LocCSVFeature.JUnflipped
                                LocCSVFeature.K = LocCSVFeature.KUnflipped
                            End If
                            Select Case EINSTELLPUNKTESCHREIBEN
                                Case ENUM_EINSTELLPUNKTE_SCHREIBEN.NOPO_POVECTOR

                                Case ENUM_EINSTELLPUNKTE_SCHREIBEN.POVECTOR
#Region "Schreibe PO - Vektor Punkt"
                                    ViewModel4Write.StatusEinstellpunktView.IsWrittenToPPAsPOVektorpunkt = True
#End Region
                            End Select
                        End If

                        ' For a vector best-fit alignment, an offset point is added after the
                        ' cursor for each written feature, and Anzahl supplies the index in its
                        ' ID.
                        Select Case ALIGNMENTTYPE
                            Case ViewModel.ViewModel_AlignmentFeatures.ENUM_ALIGNMENTTYPE.VECTORBESTFIT
                                Write_ConstOffsetPoint(LocCSVFeature, i_Cmd, Anzahl)
                        End Select

                        WorkspacePresenter.IsWriteFromXYZCADLabelEnabled = True
                        ' Two reports per feature. This first one carries the view model and only
                        ' moves the bar; the second carries the status info that sets the text and
                        ' the point wrapper. Example: 3 of 12 gives CInt(25.0) = 25, and 1 of 3
                        ' gives CInt(33.33) = 33.
                        i_AsyncWorker.ReportProgress(CInt(Anzahl / listViewModel_MerkmalToWrite.Count * 100), ViewModel4Write)

                        i_AsyncWorker.ReportProgress(CInt(Anzahl / listViewModel_MerkmalToWrite.Count * 100), LocClsStatusBarInfo)
                    End If

                End If
            Next
#End Region

            ' After the loop the shared cursor is reset to the program's current command.
            i_Cmd = i_Cmds.CurrentCommand

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, Str_ProzedureName, MessageBoxButton.OK, MessageBoxImage.Warning)
            ' The PCD view timer is stopped after an error; the completion handler's Finally sets
            ' it enabled again.
            WorkspacePresenter.DispatcherTimerPCDView.IsEnabled = False

        End Try

    End Sub

    '''<summary>
    '''Beendet den BackgroundWorker.
    '''</summary>
    Private Sub BwAsync_RunWorkerCompleted_WritePOFeatures(ByVal sender As Object, ByVal e As RunWorkerCompletedEventArgs)
        Dim Dauer As TimeSpan
        Dim Date2 As Date
        Dim str_Message As String
        Dim str_ProzedureName As String

        str_ProzedureName = String.Format("{0} - {1}", ConstClassName, NameOf(BwAsync_RunWorkerCompleted_WritePOFeatures))

        Try

            ' An error or a cancel skips the view refresh, but the Finally block below still
            ' resets the status bar, cursor, visibility and timer.
            If e.Error IsNot Nothing Then

                CustomMessageBox.Show(e.Error.Message)
            ElseIf e.Cancelled Then
                Return
            Else

#Region "Collects The End Information"
                Date2 = Date.Now

                ' Elapsed time is the tick difference between now and the stored start time.
                Dauer = New TimeSpan(Date2.Ticks - i_Date1.Ticks)

#End Region

#Region "Shows The StatusBar Information"
                Dim groupHeadline As String = "Time for analysing the possibility to add groups:"
                str_Message = String.Empty

                str_Message = str_Message & groupHeadline & vbCrLf
                str_Message &= vbCrLf
                ' Each part is padded to two digits, e.g. 0 h 3 min 7 s gives "00:03:07"; only the
                ' Hours component is used, so whole days are not shown.
                str_Message = str_Message & "      " & Dauer.Hours.ToString().PadLeft(2, "0"c) & ":" & Dauer.Minutes.ToString().PadLeft(2, "0"c) & ":" & Dauer.Seconds.ToString().PadLeft(2, "0"c)

#End Region

                StatusBarPresenter.Hauptaktivität.Text = CSVFeaturesPresenter.Localize.Activity.Ready
                ' The list view is refreshed before the expanded state saved in the entry method
                ' is restored; that order lets the restore apply to the refreshed view.
                CSVFeaturesPresenter.Command_UpdateListCollectionView.Execute(Nothing)

                'Restore the Expanded Status.
                CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.CollectionView_FeatureAndOperation_RestoreExpandedStatus()

                ' The comment column is updated only when inspection files are loaded.
                If Not CSVFeaturesPresenter.AccessTheInspectionFilesComment.InspectionFiles Is Nothing Then
                    CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.UpdateMappenComment()
                End If

            End If

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, str_ProzedureName, MessageBoxButton.OK, MessageBoxImage.Warning)

        Finally
            ' Runs on every path, including cancel and errors, so the progress UI, mouse cursor
            ' and timer are always reset; visibility is restored only when requested.
            StatusBarPresenter.ProgressBar.Visibility = Visibility.Hidden
            StatusBarPresenter.Progress.Text = String.Empty
            MainWindowPresenter.Cursor = Input.Cursors.Arrow
            If Not i_PCD Is Nothing AndAlso IsTurnOnVisibilityWhenFinished Then
                i_PCD.Visible = True
            End If

            WorkspacePresenter.DispatcherTimerPCDView.IsEnabled = True
        End Try

    End Sub

    ''' <summary>
    ''' Wird ausgeführt, wenn der BackgroundWorker das Ereignis 'ProgressChanged' auslöst.
    ''' </summary>
    Private Sub BwAsync_ProgressChanged_WritePOFeatures(ByVal sender As Object, ByVal e As ProgressChangedEventArgs)
        Dim LocClsStatusBarInfo As ClsStatusBarInfo
        Dim LocViewModel_Merkmal As ViewModel.ViewModel_FeatureAndOperation
        Dim Str_ProzedureName As String

        Str_ProzedureName = String.Format("{0} - {1}", ConstClassName, NameOf(BwAsync_ProgressChanged_WritePOFeatures))

        Try
            ' Only ClsStatusBarInfo payloads update the text and the view; a view model payload
            ' only moves the progress bar at the end.
            LocClsStatusBarInfo = TryCast(e.UserState, ClsStatusBarInfo)
            If Not LocClsStatusBarInfo Is Nothing Then
                StatusBarPresenter.Hauptaktivität.Text = LocClsStatusBarInfo.Message
                StatusBarPresenter.Progress.Text = CStr(e.ProgressPercentage) & "%"
                'Wenn die Punkte bereits beschrieben wurden, kummulatif.
                If Not LocClsStatusBarInfo.AnyKindOfObject Is Nothing Then
                    LocViewModel_Merkmal = TryCast(LocClsStatusBarInfo.AnyKindOfObject, ViewModel.ViewModel_FeatureAndOperation)
                    If Not LocViewModel_Merkmal Is Nothing Then
                        ' Looks up the vector point just written for this view and, when it is
                        ' found, stores a new wrapper for it and flags it as present in the
                        ' program.
                        Dim cmdFeature As PCDLRN.ICommand = ClsGiveMe.VectorPointCommandFromPP(i_Cmds, LocViewModel_Merkmal)
                        If Not cmdFeature Is Nothing Then
                            LocViewModel_Merkmal.POPunktWrapped = New ClsCommandWrapper(CType(cmdFeature, Command), Nothing)
                            LocViewModel_Merkmal.IsVectorPointAlreadyPresentInPP = True
                        End If

                        ' Same status rule as in DoWork: only POVECTOR sets
                        ' IsWrittenToPPAsPOVektorpunkt.
                        Select Case EINSTELLPUNKTESCHREIBEN
                            Case ENUM_EINSTELLPUNKTE_SCHREIBEN.NOPO_POVECTOR

                            Case ENUM_EINSTELLPUNKTE_SCHREIBEN.POVECTOR

#Region "Schreibe PO - Vektor Punkt"
                                LocViewModel_Merkmal.StatusEinstellpunktView.IsWrittenToPPAsPOVektorpunkt = True
#End Region

                        End Select

                    End If
                End If

            End If
            ' Runs for both kinds of report, so the bar tracks every ReportProgress call.
            StatusBarPresenter.ProgressBar.Value = e.ProgressPercentage

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, Str_ProzedureName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

    End Sub

#End Region

    ''' <summary>
    ''' Prüft, ob das ausgewählte Element verarbeitet werden kann.
    ''' </summary>
    Private Function ProcessSelectedItem() As Boolean
        Return False
    End Function

#End Region

#Region "Schreibe_POVektorPunkt based on a CSV input"
    ''' <summary>
    ''' Schreibt Taster und PO-Vektorpunkt und überträgt das Ergebnis in den Presenter.
    ''' </summary>
    Public Function SchreibeTasterUndPOVektorPunkt(ByRef _BaseFeaturePresenter As ViewModel.ViewModelBase_Feature, LocCSVFeature As ProcessINSFile.ClsCSVFeature,
                                                   LocTipShankVector As WAI.Vektor3, ByRef Cmd As Command,
                                                   Optional ByVal IsNebenRPS As Boolean = False) As Command
        ' This overload delegates the writing to the overload without a view model, then copies
        ' the resulting command into the view model.
        Dim i_NextCmd As Command
        Dim Str_ProzedureName As String
        Dim LocViewModel_Merkmal As ViewModel.ViewModel_FeatureAndOperation

        ' The "(1)" suffix tells this overload's message captions apart from the other overload's.
        Str_ProzedureName = String.Format(CultureInfo.CurrentCulture, "{0} - {1}(1)", ConstClassName, NameOf(SchreibeTasterUndPOVektorPunkt))

        Try
            i_NextCmd = SchreibeTasterUndPOVektorPunkt(LocCSVFeature, LocTipShankVector, Cmd, IsNebenRPS)
            LocViewModel_Merkmal = TryCast(_BaseFeaturePresenter, ViewModel.ViewModel_FeatureAndOperation)

            ' The UID of the returned vector point is stored on the base view model; with a
            ' derived view model, it also becomes the PO vector point UID and gives the index in
            ' the program.
            _BaseFeaturePresenter.UidPCDCmd = New ClsUID(i_NextCmd)

            If Not LocViewModel_Merkmal Is Nothing Then
                LocViewModel_Merkmal.POPunktWrapped = New ClsCommandWrapper(i_NextCmd, Nothing)
                LocViewModel_Merkmal.UidPOVektorPunkt = LocViewModel_Merkmal.UidPCDCmd
                LocViewModel_Merkmal.IndexInPP = LocViewModel_Merkmal.UidPOVektorPunkt.IndexInPP
                ' The view is left marked for writing and flagged as present, which the
                ' ProgressChanged handler relies on for its lookup.
                LocViewModel_Merkmal.IsMarkedForWriteIt = True
                LocViewModel_Merkmal.IsVectorPointAlreadyPresentInPP = True
            End If

            Return i_NextCmd
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, Str_ProzedureName, MessageBoxButton.OK, MessageBoxImage.Warning)
            ' Returns Nothing on failure, while the inner overload returns its original anchor.
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Es wird ein PO-Punkt (Vektor-Punkt) geschrieben.
    ''' </summary>
    Public Function SchreibeTasterUndPOVektorPunkt(LocCSVFeature As ProcessINSFile.ClsCSVFeature, LocTipShankVector As WAI.Vektor3, ByRef Cmd As Command,
                                                   Optional ByVal IsNebenRPS As Boolean = False) As Command
        ' Keeps the incoming anchor, both as the fallback return value and as the cursor to
        ' restore when the tip command turns out to be redundant.
        Dim i_NextCmd As Command = Cmd
        Dim Str_ProzedureName As String
        Dim i_Commands As Commands
        Str_ProzedureName = String.Format(CultureInfo.CurrentCulture, "{0} - {1}", ConstClassName, NameOf(SchreibeTasterUndPOVektorPunkt))

        Dim pppo As ENUM_ARMASSIGNMENT

        Try

            ' A missing anchor is turned into an exception, so the Catch shows the message and
            ' returns the unchanged anchor.
            If Cmd Is Nothing Then Throw New Exception("Cmd Is Nothing")

            i_Commands = Cmd.Parent
            ' If the entry method was not run, the part program is taken from the parent of the
            ' command collection.
            If i_Pp Is Nothing Then i_Pp = i_Commands.Parent

#Region "Write TipVektor Befehl"
            Dim TipShankVector As New WAI.VectorPoint(LocCSVFeature.X, LocCSVFeature.Y, LocCSVFeature.Z, LocTipShankVector.I, LocTipShankVector.J, LocTipShankVector.K)
#End Region

#Region "In Case of Active Slave , we only want the work we are going to export"

            ' Arm 1 maps to PO1 and arm 2 to PO2; any other arm value leaves pppo at its default
            ' enum value.
            Select Case i_Pp.CurrentArm
                Case 1
                    pppo = ENUM_ARMASSIGNMENT.PO1

                Case 2
                    pppo = ENUM_ARMASSIGNMENT.PO2
            End Select

            ' With arm assignment on import and a connected slave, the feature's own assignment
            ' overrides the current arm.
            If CSVFeaturesPresenter.VM_CSVSettings.IsAssignArmEnvironmentDuringImport AndAlso i_Pp.ConnectedToSlave Then
                pppo = ClsCSVFeatures.Get_ArmAssignment(LocCSVFeature)
            End If
            LocCSVFeature.ArmAssignment = pppo
#End Region

            Dim ID_Tip_PO As String
            Dim Clscommandwrapper As ClsCommandWrapper

            If CSVFeaturesPresenter.VM_CSVSettings.IsWriteTip Then

                ' The program's arm is switched before the tip command is inserted; PO0 is treated
                ' like PO1.
                Select Case pppo
                    Case ENUM_ARMASSIGNMENT.PO2
                        i_Pp.CurrentArm = 2

                    Case ENUM_ARMASSIGNMENT.PO1, ENUM_ARMASSIGNMENT.PO0
                        i_Pp.CurrentArm = 1
                End Select

                i_Commands.InsertionPointAfter(Cmd)

                Dim ActiveTipID = String.Empty
                ' ActiveTipID stays empty unless the anchor itself is a set-active-tip command, in
                ' which case its tip ID is kept for the comparison below.
                If Cmd.IsActiveTip Then
                    ActiveTipID = Cmd.ActiveTipCommand.TipID
                End If

                ' A new set-active-tip command is inserted after the anchor, gets the shank
                ' vector, and is assigned to the arm.
                Cmd = i_Commands.Add(OBTYPE.SET_ACTIVE_TIP, True)
                Dim ActTipCmd = Cmd.ActiveTipCommand
                ActTipCmd.SetShankVector(LocTipShankVector.I, LocTipShankVector.J, LocTipShankVector.K)
                WriteFeaturesToPP.Schreibe_DMISLikeToPP.Sub_AssignArm(Cmd, pppo, False)
                ' If the new command selects the same tip as the anchor, it is removed again and
                ' the cursor falls back to the original anchor, so no duplicate tip command
                ' remains.
                If String.Equals(ActTipCmd.TipID, ActiveTipID) Then
                    'Just Add TipShankVektor. Remove the command
                    Cmd.Remove()
                    Cmd = i_NextCmd
                End If

                i_Commands.InsertionPointAfter(Cmd)
            End If

            ' The PO point ID is derived from the company and the CSV feature name.
            ID_Tip_PO = Common.ProcessINSFile.ProcessINSFile.GiveMe.PO_PointIDBasedOnCompanyName(
                    CSVFeaturesPresenter.VM_CSVSettings.Firma, LocCSVFeature.CSVFeatureName, False)

            i_Commands.InsertionPointAfter(Cmd)
            Clscommandwrapper = New ClsCommandWrapper(Cmd, Nothing)

            ' The vector point is inserted after Cmd, which is the new tip command or the original
            ' anchor, using the feature's own point and vector.
            Dim NewClsCommandWrapped As Command = Schreibe_AutoVectorFeature_WithACTLThicknessNew(
                LocCSVFeature, Clscommandwrapper, LocCSVFeature.X, LocCSVFeature.Y, LocCSVFeature.Z, LocCSVFeature.I, LocCSVFeature.J, LocCSVFeature.K,
                "<Current Alignment>", ID_Tip_PO)

            Clscommandwrapper = New ClsCommandWrapper(NewClsCommandWrapped, Nothing)

            ' Moves the insertion point behind the new vector point, so later inserts follow it.
            i_Commands.InsertionPointAfter(NewClsCommandWrapped)

            'The current CLSCommandwrapped is closed, we only can used it with Cmd.
            Clscommandwrapper = New ClsCommandWrapper(Cmd, Nothing)

            Return NewClsCommandWrapped

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, Str_ProzedureName, MessageBoxButton.OK, MessageBoxImage.Warning)
            ' On error the original anchor is returned, so callers keep a valid cursor.
            Return i_NextCmd
        End Try

    End Function

    ''' <summary>
    ''' Write the Toollenght RMEAS.
    ''' </summary>
    Public Function Schreibe_AutoVectorFeature_WithACTLThicknessNew(CSVFeature As ProcessINSFile.ClsCSVFeature, cmd As PCDLRN.Command,
                 X As Double, Y As Double, Z As Double, I As Double, J As Double, K As Double, Optional ByVal RMeasFeature As String = "<Current Alignment>",
                 Optional ByVal FeatureID As String = Nothing) As PCDLRN.Command
        ' Returned unchanged if any step fails; it is replaced by the new command only after all
        ' fields were written.
        Dim ReturnCmd As PCDLRN.Command = cmd
        Dim BestFitCmds As Commands
        Dim FeatCmd As FeatCmd
        Dim PO_Point_Wrapped As ClsCommandWrapper
        Dim Str_ProzedureName As String

        ' The message caption carries another module name, and the read-back warning below uses
        ' the same caption style.
        Str_ProzedureName = String.Format(CultureInfo.CurrentCulture, "{0} - {1}", "Schreibe_DMISLikeToPP", NameOf(Schreibe_AutoVectorFeature_WithACTLThicknessNew))

        'Die Punktdaten
        Dim POPointData As ClsPCDPointDataWrapper = New ClsPCDPointDataWrapper
        ' The four point data wrappers exist before the Try, so the Finally can release all of
        ' them even when an early step throws.
        Dim POVectorData As ClsPCDPointDataWrapper = New ClsPCDPointDataWrapper
        Dim ContactPointData As ClsPCDPointDataWrapper = New ClsPCDPointDataWrapper
        Dim ContactVectorData As ClsPCDPointDataWrapper = New ClsPCDPointDataWrapper

        Try

            If cmd Is Nothing Then Throw New Exception("cmd Is Nothing")

            ' Position the Cursor
            BestFitCmds = cmd.Parent
            ' The new point is inserted directly after the given command.
            BestFitCmds.InsertionPointAfter(cmd)

            ' IPD defaults of the feature's parent; when present, they supply the laser or tactile
            ' default values written further down.
            Dim CSVSettings = CSVFeature.Parent.IPDDefaults

            ' The placeholder "<Current Alignment>" is replaced by the RMEAS ID read from the part
            ' program, and that ID is then used for the X, Y and Z expressions.
            If String.Equals(RMeasFeature, "<Current Alignment>") Then RMeasFeature = CSVFeature.Get_RMEASIDFromPartProgram(cmd.Parent)

            Dim RMEAS_ID() As String = New String() {RMeasFeature, RMeasFeature, RMeasFeature}
#Region "Writing AutoFeature with vectorPointTool"
            Dim CADPoint As New WAI.VectorPoint(X, Y, Z, I, J, K)
#End Region

            ' PO data and contact data start equal and differ only when the feature is flipped.
            POPointData = New ClsPCDPointDataWrapper(X, Y, Z)
            POVectorData = New ClsPCDPointDataWrapper(I, J, K)

            ContactPointData = New ClsPCDPointDataWrapper(X, Y, Z)
            ContactVectorData = New ClsPCDPointDataWrapper(I, J, K)

            ' A laser probe gets a laser measurement command and any other probe an auto vector
            ' command, based on the anchor command.
            If VerifyIf.IsLaserProbeActive(cmd) Then
                cmd = BestFitCmds.Add(OBTYPE.PCDLRN_OB_LSRMEAS, True)
            Else
                cmd = BestFitCmds.Add(OBTYPE.PCDLRN_OB_RTorMEAS, True)
            End If

            PO_Point_Wrapped = New ClsCommandWrapper(cmd, Nothing)

            WriteFeaturesToPP.Schreibe_DMISLikeToPP.Sub_AssignArm(cmd, CSVFeature.ArmAssignment, False)

#Region "Punkt and Vektor Data Sehen "

            ' When flipped, the contact point is moved along the vector by Thick and the vector is
            ' negated; e.g. point (10, 0, 0), vector (0, 0, 1) and Thick 2 give contact point (10,
            ' 0, 2) with vector (0, 0, -1).
            If CSVFeature.IsMarkedForFlipVector Then
                Dim TempVector As New WAI.Point()

                'Flip Contact Point and Flip Vector
                TempVector = CADPoint.Point + CDbl(CSVFeature.Thick) * CADPoint.Vector
                ContactPointData.XYZ(TempVector.X, TempVector.Y, TempVector.Z)
                ContactVectorData.XYZ(-CADPoint.Vector.I, -CADPoint.Vector.J, -CADPoint.Vector.K)
                'Der Kontaktpunkt ist der geflippte Punkt.
                cmd.SetToggleString(2, FieldTypes.PCDCMD_TOGGLE_SENSIT_SHIFT, 0)
            Else
                cmd.SetToggleString(3, FieldTypes.PCDCMD_TOGGLE_SENSIT_SHIFT, 0)
            End If

            ' Thick is written into the command as text.
            cmd.PutText(CSVFeature.Thick, FieldTypes.PCDCMD_TEXT_UNIT_WITH_LOWER_DEVIATION, 0)
#End Region
            FeatCmd = cmd.FeatureCommand
            ' The best-fit vector is the PO vector, while the tip center and RMEAS tip center
            ' vectors use the contact vector.
            PO_Point_Wrapped.WFeature.PutVector(FVECTOR_TYPES.PCDFEAT_VECT_BEST_FIT, FDATA_DATASET.PCDDATA_PACKED, POVectorData.I, POVectorData.J, POVectorData.K)
            PO_Point_Wrapped.WFeature.PutVector(FVECTOR_TYPES.PCDFEAT_VECT_TIP_CENTER, FDATA_DATASET.PCDDATA_PACKED, ContactVectorData.I, ContactVectorData.J, ContactVectorData.K)
            PO_Point_Wrapped.WFeature.PutVector(FVECTOR_TYPES.PCDFEAT_VECT_RMEAS_TIP_CENTER, FDATA_DATASET.PCDDATA_PACKED,
                                                ContactVectorData.I, ContactVectorData.J, ContactVectorData.K)

            cmd.Marked = True

            ' I, J and K are written as fixed text with ten decimals, e.g. 0.5 becomes
            ' "0.5000000000".
            cmd.PutText(I.ToString("F10"), FieldTypes.PCDCMD_TEXT_ROTARY_ELEMENT_HEIGHT_X, 0)
            cmd.PutText(J.ToString("F10"), FieldTypes.PCDCMD_TEXT_ROTARY_ELEMENT_RADIUS, 0)
            cmd.PutText(K.ToString("F10"), FieldTypes.PCDCMD_TEXT_ROTARY_ELEMENT_CIRCUMFERENCE_ANGLE, 0)

            cmd.SetToggleString(1, FieldTypes.PCDCMD_TOGGLE_SENSIT_PLANE, 0)

            ' The same RMEAS feature name is set as the expression of the X, Y and Z fields.
            cmd.SetExpression(RMeasFeature, FieldTypes.PCDCMD_TEXT_CENTERPOINTRECTANGULARCOORDINATEMODE_X_SPIDER, 0)
            cmd.SetExpression(RMeasFeature, FieldTypes.PCDCMD_TEXT_CENTERPOINTRECTANGULARCOORDINATEMODE_Y_SPIDER, 0)
            cmd.SetExpression(RMeasFeature, FieldTypes.PCDCMD_TEXT_CENTERPOINTRECTANGULARCOORDINATEMODE_Z_SPIDER, 0)

            cmd.SetToggleString(3, FieldTypes.PCDCMD_TOGGLE_CALCULATION_MODE, 0)

            Dim NomX As String
            Dim NomY As String
            Dim NomZ As String

            ' The three expressions are read back; if any is empty although a concrete RMEAS name
            ' was given, a warning naming the feature ID is shown, but the command is kept.
            NomX = cmd.GetText(FieldTypes.PCDCMD_TEXT_CENTERPOINTRECTANGULARCOORDINATEMODE_X_SPIDER, 0)
            NomY = cmd.GetText(FieldTypes.PCDCMD_TEXT_CENTERPOINTRECTANGULARCOORDINATEMODE_Y_SPIDER, 0)
            NomZ = cmd.GetText(FieldTypes.PCDCMD_TEXT_CENTERPOINTRECTANGULARCOORDINATEMODE_Z_SPIDER, 0)

            If Not String.Equals(RMeasFeature, "<Current Alignment>") AndAlso Not String.IsNullOrEmpty(RMeasFeature) Then

                If String.IsNullOrEmpty(NomX) OrElse String.IsNullOrEmpty(NomY) OrElse String.IsNullOrEmpty(NomZ) Then
                    CustomMessageBox.Show("Couldn't write the RMEAS Feature : " & FeatureID, "Schreibe_DMISLikeToPP - Schreibe_AutoVectorFeature_WithACTLThickness()", MessageBoxButton.OK, MessageBoxImage.Warning)
                End If

            End If

            ' Fixed field values for mode, on-the-fly output, withdrawal, strategy, retraction and
            ' filter, written before the defaults.
            cmd.SetToggleString(1, FieldTypes.PCDCMD_TOGGLE_MODE, 0)
            cmd.PutText("NO", FieldTypes.PCDCMD_TEXT_ONTHEFLYOUTPUTOFSURFACESURFACEDEVIATION, 0)

            cmd.SetToggleString(1, FieldTypes.PCDCMD_TOGGLE_WITHDRAWAL_MODE, 0)
            cmd.PutText("", FieldTypes.PCDCMD_TEXT_MESS_STRATEGY, 0)
            cmd.PutText("0", FieldTypes.PCDCMD_TEXT_RETRACTION_DISTANCE_MULTIPLICATOR, 0)
            cmd.PutText("2", FieldTypes.PCDCMD_TEXT_CORRECTION_FACTOR, 0)
            cmd.PutText("NO", FieldTypes.PCDCMD_TEXT_SPEED_WITHDRAWAL, 0)
            cmd.PutText("1", FieldTypes.PCDCMD_TEXT_RETRACTION_FACTOR, 0)
            cmd.SetToggleString(1, FieldTypes.PCDCMD_TOGGLE_FILTER, 0)

            ' The operation short text is replaced by the settings' CopID only when a CopID is set
            ' and the text differs from it.
            Dim OperationShort = cmd.GetText(FieldTypes.PCDCMD_TEXT_OPERATION_SHORT, 0)
            If Not String.IsNullOrEmpty(CSVFeature.CSVSettings.CopID) AndAlso Not String.Equals(OperationShort, CSVFeature.CSVSettings.CopID) Then
                cmd.PutText(CSVFeature.CSVSettings.CopID, FieldTypes.PCDCMD_TEXT_OPERATION_SHORT, 0)
            End If

            ' The defaults are applied after the fixed values above, so any field they write takes
            ' the default value.
            If VerifyIf.IsLaserProbeActive(cmd) Then
                If Not CSVSettings Is Nothing Then CSVSettings.DefLaserSurfacePoint.Write_Defaults(cmd)
            Else
                If Not CSVSettings Is Nothing Then CSVSettings.DefAutoVectorPoint.Write_Defaults(cmd)
            End If

            ' An explicit feature ID names the command; otherwise the company-specific PO ID of
            ' the CSV feature name is used.
            If Not FeatureID Is Nothing AndAlso Not String.IsNullOrEmpty(FeatureID) Then
                cmd.ID = FeatureID
            Else
                Dim Id = Common.ProcessINSFile.ProcessINSFile.GiveMe.PO_PointIDBasedOnCompanyName(CSVFeaturesPresenter.VM_CSVSettings.Firma, CSVFeature.CSVFeatureName, False)
                cmd.ID = Id
            End If

            ' The nominal point N takes the contact point, while A and PROJHLS take the unshifted
            ' PO point.
            PO_Point_Wrapped.WFeature.PutPoint(FPOINT_TYPES.PCDFEAT_POINT_N, FDATA_DATASET.PCDDATA_PACKED, ContactPointData.X, ContactPointData.Y, ContactPointData.Z)
            PO_Point_Wrapped.WFeature.PutPoint(FPOINT_TYPES.PCDFEAT_POINT_A, FDATA_DATASET.PCDDATA_PACKED, POPointData.X, POPointData.Y, POPointData.Z)
            PO_Point_Wrapped.WFeature.PutPoint(FPOINT_TYPES.PCDFEAT_POINT_PROJHLS, FDATA_DATASET.PCDDATA_PACKED, POPointData.X, POPointData.Y, POPointData.Z)

            ' The feature is evaluated only after all points and vectors are set.
            FeatCmd.Evaluate(EVALUATION_TYPES.RMS_NOM)

            ReturnCmd = cmd
            cmd.ReDraw()

            BestFitCmds.InsertionPointAfter(cmd)

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, Str_ProzedureName, MessageBoxButton.OK, MessageBoxImage.Warning)

        Finally
            ' The COM point data objects are released on every path, including errors.
            POPointData.FinalReleasePointDataComObject()
            POVectorData.FinalReleasePointDataComObject()
            ContactPointData.FinalReleasePointDataComObject()
            ContactVectorData.FinalReleasePointDataComObject()

        End Try

        Return ReturnCmd

    End Function

    ''' <summary>
    ''' Es wird ein Konstaktpunkt geschrieben.
    ''' </summary>
    Private Sub Write_ConstOffsetPoint(LocCSVFeature As ProcessINSFile.ClsCSVFeature, ByRef Cmd As Command, iIndex As Integer)
        Dim i_Commands As Commands
        Dim TipPpPo As ENUM_ARMASSIGNMENT
        Dim NewPOVektorPointData As ClsPCDPointDataWrapper = New ClsPCDPointDataWrapper
        Dim NewPOShankVektorData As ClsPCDPointDataWrapper = New ClsPCDPointDataWrapper
        Try
            ' The offset point is inserted into the same command collection as the given cursor
            ' command.
            i_Commands = Cmd.Parent

            Dim POVectorPoint_ID As String

            ' Same arm mapping as for tip commands; here ArmAssignment is written back to the
            ' feature only in the slave case.
            Select Case i_Pp.CurrentArm
                Case 1
                    TipPpPo = ENUM_ARMASSIGNMENT.PO1

                Case 2
                    TipPpPo = ENUM_ARMASSIGNMENT.PO2
            End Select

            If CSVFeaturesPresenter.VM_CSVSettings.IsAssignArmEnvironmentDuringImport AndAlso i_Pp.ConnectedToSlave Then
                TipPpPo = ClsCSVFeatures.Get_ArmAssignment(LocCSVFeature)
                LocCSVFeature.ArmAssignment = TipPpPo
            End If

            'ActiveTipShankVector

            NewPOVektorPointData.XYZ(LocCSVFeature.X, LocCSVFeature.Y, LocCSVFeature.Z)
            ' Point and shank vector start as the feature's own XYZ and IJK.
            NewPOShankVektorData.IJK(LocCSVFeature.I, LocCSVFeature.J, LocCSVFeature.K)

            ' The suffix stays empty when no axis matches, so the ID is then the bare feature
            ' name.
            POVectorPoint_ID = String.Empty

            ' If the chosen alignment axis is one the feature is flagged for, the feature vector
            ' is kept and the suffix is axis plus index; e.g. axis X and index 3 give "_X3".
            If ALIGNMENTVECTORAXIS = ViewModel.ViewModel_AlignmentFeatures.ENUM_VECTORAXIS.X AndAlso LocCSVFeature.AlnAxis.X Then
                POVectorPoint_ID = String.Concat("_X", CStr(iIndex))

            ElseIf ALIGNMENTVECTORAXIS = ViewModel.ViewModel_AlignmentFeatures.ENUM_VECTORAXIS.Y AndAlso LocCSVFeature.AlnAxis.Y Then
                POVectorPoint_ID = String.Concat("_Y", CStr(iIndex))

            ElseIf ALIGNMENTVECTORAXIS = ViewModel.ViewModel_AlignmentFeatures.ENUM_VECTORAXIS.Z AndAlso LocCSVFeature.AlnAxis.Z Then
                POVectorPoint_ID = String.Concat("_Z", CStr(iIndex))

            Else
                Common.Math.WAI.Structures.Vektor3.GetPCDFeatureVectorAxisForVW(New WAI.Vektor3(LocCSVFeature.I, LocCSVFeature.J, LocCSVFeature.K))

                ' Otherwise the first flagged axis among X, Y and Z wins, and the shank vector
                ' becomes that unit axis with the sign of the matching component; e.g. I = -0.2
                ' gives (-1, 0, 0), and a zero component counts as positive.
                If LocCSVFeature.AlnAxis.X Then
                    If LocCSVFeature.I >= 0 Then
                        NewPOShankVektorData.IJK(1.0, 0.0, 0.0)
                    Else
                        NewPOShankVektorData.IJK(-1.0, 0.0, 0.0)
                    End If

                    POVectorPoint_ID = String.Concat("_X", CStr(iIndex))
                ElseIf LocCSVFeature.AlnAxis.Y Then
                    If LocCSVFeature.J >= 0 Then
                        NewPOShankVektorData.IJK(0.0, 1.0, 0.0)
                    Else
                        NewPOShankVektorData.IJK(0.0, -1.0, 0.0)
                    End If
                    POVectorPoint_ID = String.Concat("_Y", CStr(iIndex))
                ElseIf LocCSVFeature.AlnAxis.Z Then
                    If LocCSVFeature.K >= 0 Then
                        NewPOShankVektorData.IJK(0.0, 0.0, 1.0)
                    Else
                        NewPOShankVektorData.IJK(0.0, 0.0, -1.0)
                    End If
                    POVectorPoint_ID = String.Concat("_Z", CStr(iIndex))
                End If

            End If

            ' The program's arm is switched before the point is inserted; PO0 is treated like PO1.
            Select Case TipPpPo
                Case ENUM_ARMASSIGNMENT.PO2
                    i_Pp.CurrentArm = 2

                Case ENUM_ARMASSIGNMENT.PO1, ENUM_ARMASSIGNMENT.PO0
                    i_Pp.CurrentArm = 1
            End Select

            i_Commands.InsertionPointAfter(Cmd)
            Cmd = i_Commands.Add(OBTYPE.PCDLRN_OB_PUNKT, True)
            WriteFeaturesToPP.Schreibe_DMISLikeToPP.Sub_AssignArm(Cmd, TipPpPo, False)
            ' The ID is the feature name plus suffix, e.g. "F1_X3", and the operation short text
            ' is the feature name plus "_PO".
            Cmd.ID = String.Concat(LocCSVFeature.CSVFeatureName, POVectorPoint_ID)
            Cmd.PutText(String.Concat(LocCSVFeature.CSVFeatureName, "_PO"), FieldTypes.PCDCMD_TEXT_OPERATION_SHORT, 1)

            Dim FeatureCMD As FeatCmd = Cmd.FeatureCommand
            ' The point data are stored against the current alignment of the command collection.
            Dim AlignmentName As String = i_Commands.CurrentAlignment.ID

            FeatureCMD.PutData(NewPOVektorPointData, 0, 2, 13, AlignmentName)
            FeatureCMD.PutData(NewPOShankVektorData, 1, 2, 13, AlignmentName)

            ' The point is evaluated after both data sets are stored, and then redrawn.
            FeatureCMD.Evaluate(EVALUATION_TYPES.PP)

            Cmd.ReDraw()

            ' The view with the feature's name records the offset point ID under
            ' ID_InVectorBestFit.
            Dim ViewModel_Merkmal As ViewModel.ViewModel_FeatureAndOperation = CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.FindByID(LocCSVFeature.CSVFeatureName)

            If Not ViewModel_Merkmal Is Nothing Then
                ViewModel_Merkmal.ID_InVectorBestFit = Cmd.ID
            End If

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, "Module_WritePOVectorPoints - Write_ConstOffsetPoint()", MessageBoxButton.OK, MessageBoxImage.Warning)
        Finally
            ' Both COM point data objects are released on every path.
            NewPOVektorPointData.FinalReleasePointDataComObject()
            NewPOShankVektorData.FinalReleasePointDataComObject()
        End Try
    End Sub
#End Region

#Region "WritePOFeature Delegate callings"
    ' Define delegate
    Public Delegate Sub RMEASDelegate(VM_CSVFeatures As ViewModel.ViewModel_CSVFeatures)
    ''' <summary>
    ''' All three delegate types take the CSV features view model; the public delegate fields are
    ''' bound to the ClsWritePCDCommands dialog methods in the constructor.
    ''' </summary>
    Public Delegate Sub CircularRMEASDelegate(VM_CSVFeatures As ViewModel.ViewModel_CSVFeatures)
    Public Delegate Sub RMEASFeatureMissingDelegate(VM_CSVFeatures As ViewModel.ViewModel_CSVFeatures)
#End Region

End Class
