' Writes PO vector points for CSV features marked for writing into the active part program, and
' for a vector best-fit alignment an offset point after each. Four entry methods, one blocking
' wrapper and three Async Sub overloads, copy their inputs into the instance fields and call
' RunWritePOFeaturesAsync. That method creates a Progress handler and awaits WritePOFeaturesAsync,
' which runs the whole loop on the thread pool. The loop widens the marking to related VA/VB/VC
' rows and drops IDs already in the program. For each remaining row it moves the insertion point,
' writes RMEAS-order points and then the DIST, SYM or plain point, and updates the row's flags and
' UID. All entry methods overwrite the same fields, so one instance serves one run at a time, and
' Option Compare Text makes every string test below ignore case.
Option Compare Text

Imports System.Windows
Imports Common.BasisKlassen
Imports Common.CommonEnumerations
Imports Common.Math.WAI
Imports Common.PCDWrapper
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.ProcessIPDFile.ProcessIPDFile
Imports Common.ProcessIPDFile.ProcessIPDFile.IPDDefaults
Imports Common.WpfCustomControlLib
Imports Common.WriteToPCD.WriteFeaturesToPP
Imports CSVConverter.Common
Imports CSVToPCDConverter_NS.ViewModel
Imports Microsoft.Office.Interop
Imports PCDLRN

''' <summary>
''' An instance belongs to one CSV features presenter; its WritePCDCommands helper supplies the
''' RMEAS verification, the RMEAS task dialogs and the PCD initialisation used by the Einstellpunkt
''' overload.
''' </summary>
Public Class ClsWritePOVectorPoints

    ''' <summary>
    ''' Fields with the i_ prefix hold the context of the current run; each entry method assigns
    ''' them before RunWritePOFeaturesAsync reads them, and they keep their values between runs.
    ''' </summary>
    Private i_VM_Workspace As ViewModel_Workspace
    Private i_VM_MainWindow As ViewModel_MainWindow
    Private i_VM_CSVFeatures As ViewModel_CSVFeatures
    ''' <summary>
    ''' Rows allowed to be written in this run; the loop reads the main execution-order list but
    ''' writes only rows whose ID is also found in this view.
    ''' </summary>
    Private i_FeaturesAndOperationsToBeWrittenView As ViewModel_FeaturesAndOperationsInExecutionOrder
    ''' <summary>
    ''' Set only by the blocking entry method; the background overloads leave it at whatever the
    ''' previous call stored.
    ''' </summary>
    Private i_ICSVFeatures As ICSVFeatures
    Private i_VM_AlignmentFeatures As ViewModel_AlignmentFeatures
    Private i_VM_StatusBar As Common.Presentation.StatusBarViewModel.ClsStatusBarPresenter
    Private i_IsNebenRPS As Boolean
    Private i_PCD As PCDLRN.Application
    Private i_Pp As PCDLRN.PartProgram
    Private i_Cmds As PCDLRN.Commands
    ''' <summary>
    ''' Anchor for the next insertion; each write returns a new anchor so that consecutive points
    ''' follow one another in the program.
    ''' </summary>
    Private i_Cmd As PCDLRN.Command
    Private IsTurnOnVisibilityWhenFinished As Boolean
    Private i_IsInsertAtLabel As ENUM_INSERT_COMMAND_AT

    ''' <summary>
    ''' Start at -1 as an unset marker; the Einstellpunkt overload assigns -1 again to the type and
    ''' axis, and other entry methods overwrite them from the alignment features.
    ''' </summary>
    Private ALIGNMENTTYPE As ViewModel_AlignmentFeatures.ENUM_ALIGNMENTTYPE = -1
    Private ALIGNMENTVECTORAXIS As ViewModel_AlignmentFeatures.ENUM_VECTORAXIS = -1
    Private EINSTELLPUNKTESCHREIBEN As ENUM_EINSTELLPUNKTE_SCHREIBEN = -1

    Private i_Firma As Common.CommonEnumerations.ENUM_COMPANIES

    ''' <summary>
    ''' The public delegate fields are wired in the constructor to the task-dialog methods of
    ''' WritePCDCommands, so other code can open the RMEAS dialogs through this class or swap the
    ''' handlers.
    ''' </summary>
    Public Delegate Sub RMEASDelegate(VM_CSVFeatures As ViewModel_CSVFeatures)
    Public DelegateOpenRMEASTaskDialog As RMEASDelegate

    Public Delegate Sub CircularRMEASDelegate(VM_CSVFeatures As ViewModel_CSVFeatures)
    Public DelegateCircularRMEAS As CircularRMEASDelegate

    Public Delegate Sub RMEASFeatureMissingDelegate(VM_CSVFeatures As ViewModel_CSVFeatures)
    Public DelegateRMEASFeatureMissing As RMEASFeatureMissingDelegate
    Private ALGCommandView As ClsALGCommandPresenter

    Private ReadOnly CSVFeaturesPresenter As ViewModel_CSVFeatures
    Private ReadOnly CSVFeatures As ClsCSVFeatures
    Private ReadOnly WritePCDCommands As ClsWritePCDCommands
    ''' <summary>
    ''' Running count of written features, used as the progress value and in the status message. The
    ''' blocking entry method takes it from the caller by reference and returns it, while the
    ''' background overloads never reset it, so it keeps counting across runs on one instance.
    ''' </summary>
    Private iWrittenAlignmentFeatures As Integer

    ''' <summary>
    ''' Takes the presenter whose features and settings later runs use; if anything fails, a message
    ''' box is shown and the ReadOnly fields after the failing line stay unset.
    ''' </summary>
    Public Sub New(_CSVFeaturesPresenter As ViewModel_CSVFeatures)

        Dim sProcName As String = $"{NameOf(ClsWritePOVectorPoints)} - Sub New()"

        Try

            CSVFeaturesPresenter = _CSVFeaturesPresenter
            CSVFeatures = CSVFeaturesPresenter.CSVFeatures
            WritePCDCommands = New ClsWritePCDCommands(CSVFeaturesPresenter)

            DelegateOpenRMEASTaskDialog = AddressOf WritePCDCommands.OpenRMEASTaskDialog
            DelegateCircularRMEAS = AddressOf WritePCDCommands.CircularRMEASTaskDialog
            DelegateRMEASFeatureMissing = AddressOf WritePCDCommands.RMEASFeatureMissingTaskDialog

        Catch ex As Exception
            Call CustomMessageBox.Show(ex.Message, sProcName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

    End Sub

#Region "Write Nullpunkt Korrekturvektor"

    ''' <summary>
    ''' Initialisiert VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder.VM_AlignmentFeatures
    ''' schreibt die Punkte und Kommandos in die PP und speichert die Kommando UID
    ''' Initialisiert VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder.VM_AlignmentFeatures.ID_InVectorBestFit
    ''' Schreibt Cmd in den AvalonDock.Workspace.VM_DisplayedDocument:s document string
    ''' Löscht markierte Einstellpunkte aus Workspace.VM_FeaturenAndOperations 
    ''' </summary>
    Public Sub Write_ThePOVectorPointsInAlignment(VM_CSVFeatures As ViewModel_CSVFeatures, _ICSVFeatures As ICSVFeatures, IsTurnOnVisibility As Boolean, IsInsertAtLabel As ENUM_INSERT_COMMAND_AT, ByRef _iWrittenAlignmentFeatures As Integer, Optional IsNebenRPS As Boolean = False)

        ' Blocking entry method: returns at once when the feature list is empty, the IPD file is
        ' incompatible or no accessible part program exists. Otherwise it fills the run fields,
        ' runs RunWritePOFeaturesAsync to completion and hands the updated written count back
        ' through _iWrittenAlignmentFeatures.
        Dim sProcName As String = $"{NameOf(ClsWritePOVectorPoints)} - {NameOf(Write_ThePOVectorPointsInAlignment)}(1)"

        Try

            If _ICSVFeatures.Count = 0 Then Exit Sub
            i_VM_CSVFeatures = VM_CSVFeatures
            i_Firma = VM_CSVFeatures.VM_CSVSettings.Firma
            i_VM_Workspace = VM_CSVFeatures.VM_AvalonWorkspace
            ' A fresh execution-order view built from the given features becomes the filter of
            ' rows allowed to be written in this run.
            i_FeaturesAndOperationsToBeWrittenView = New ViewModel_FeaturesAndOperationsInExecutionOrder(_ICSVFeatures, VM_CSVFeatures, ENUM_OPERATION.[WriteCSVFeaturesToPartProgram])
            ' Starting from the caller's count lets the numbering continue where the previous call
            ' ended.
            iWrittenAlignmentFeatures = _iWrittenAlignmentFeatures
            If Not i_VM_CSVFeatures.ALGCommandsView Is Nothing Then ALGCommandView = i_VM_CSVFeatures.ALGCommandsView.SelectedItem

            Dim IPDFileName As String = i_VM_CSVFeatures.VM_CSVSettings.IPDFileName
            ' An incompatible IPD file ends the call before any part-program access.
            Dim IPDFile As IPDDefaults.ENUM_IPDFILE = ImportIPDFileAndManageAllConditions(i_VM_CSVFeatures.CSVFeatures.IPDDefaults, IPDFileName, Avalon_Window.WindowTitle)
            If IPDFile = IPDDefaults.ENUM_IPDFILE.INCOMPATIBLEIPDFILE Then Exit Sub

            ' Without a running PCD or an accessible part program the call returns silently, with
            ' no message.
            If VM_CSVFeatures.VM_AvalonWorkspace.VM_PCD.PCD Is Nothing Then Exit Sub
            If VM_CSVFeatures.VM_AvalonWorkspace.VM_PCD.IsPPAccessible = False Then Exit Sub

            ' The part program and its command list are read once here; every later lookup and
            ' insertion in the run goes through i_Cmds.
            i_PCD = VM_CSVFeatures.VM_AvalonWorkspace.VM_PCD.PCD
            i_Pp = i_PCD.ActivePartProgram
            i_Cmds = i_Pp.Commands
            i_VM_MainWindow = VM_CSVFeatures.VM_MainWindow
            i_VM_StatusBar = i_VM_MainWindow.VM_StatusBar
            i_ICSVFeatures = _ICSVFeatures
            i_IsNebenRPS = IsNebenRPS
            ' A call with IsNebenRPS writes Einstellpunkte only. A call without it returns to the
            ' unset mode.
            If IsNebenRPS Then EINSTELLPUNKTESCHREIBEN = ENUM_EINSTELLPUNKTE_SCHREIBEN.NUR_EINSTELLPUNKTE Else EINSTELLPUNKTESCHREIBEN = CType(-1, ENUM_EINSTELLPUNKTE_SCHREIBEN)
            ' The alignment features of the main view give the progress maximum and, through the
            ' type and vector axis read below, decide whether offset points follow each PO point.
            i_VM_AlignmentFeatures = i_VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder.VM_AlignmentFeatures
            i_IsInsertAtLabel = IsInsertAtLabel

            ALIGNMENTVECTORAXIS = i_VM_AlignmentFeatures.AlignmentVectorAxis
            ALIGNMENTTYPE = i_VM_AlignmentFeatures.AlignmentType
            IsTurnOnVisibilityWhenFinished = IsTurnOnVisibility

            ' Run the async operation synchronously from the sync wrapper
            Dim t = RunWritePOFeaturesAsync()
            ' Pumping keeps the UI message loop alive while waiting. When this runs on the UI
            ' thread, the Progress callbacks and the continuation of RunWritePOFeaturesAsync are
            ' posted back to it, so a plain blocking wait would hold them back.
            While Not t.IsCompleted
                ViewModel.Services.PresenterServices.PumpEvents()
            End While
            ' GetBaseException unwraps the AggregateException so the message box below shows the
            ' inner error's message.
            If t.IsFaulted Then Throw t.Exception.GetBaseException()

            ' Written back only when no exception occurred; otherwise the caller's count stays as
            ' passed in.
            _iWrittenAlignmentFeatures = iWrittenAlignmentFeatures

        Catch ex As Exception
            Call CustomMessageBox.Show(ex.Message, sProcName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

    End Sub

    ''' <summary>
    ''' Runs on the thread that created the Progress object and receives the running count and the
    ''' shared status info. For p = (3, info with PGBMaximum 12), the progress text reads "3", the
    ''' localized word for "of", then "12", and the bar shows 3 of 12.
    ''' </summary>
    Private Sub OnProgressChanged_WritePOFeatures(p As (Integer, ClsStatusBarInfo))

        Try
            Dim StatusBarInfo As ClsStatusBarInfo = p.Item2
            If Not StatusBarInfo Is Nothing Then
                i_VM_StatusBar.Hauptaktivität.Text = StatusBarInfo.Message
                Dim sMsg As String = $"{p.Item1} {i_VM_CSVFeatures.Localize.Activity.Activity_Of} {StatusBarInfo.PGBMaximum}"
                i_VM_StatusBar.Progress.Text = sMsg
                If Not StatusBarInfo.AnyKindOfObject Is Nothing Then
                    Dim FeatOrOPR As ViewModel_FeatureAndOperation = TryCast(StatusBarInfo.AnyKindOfObject, ViewModel_FeatureAndOperation)
                    If Not FeatOrOPR Is Nothing Then
                        ' Only the Einstellpunkt mode acts here: the row sent with the report gets
                        ' its status flagged as written to the program as a PO vector point.
                        Select Case EINSTELLPUNKTESCHREIBEN
                            Case ENUM_EINSTELLPUNKTE_SCHREIBEN.NUR_MESSPUNKTE
                            Case ENUM_EINSTELLPUNKTE_SCHREIBEN.NUR_EINSTELLPUNKTE
                                If Not FeatOrOPR.StatusEinstellpunktView Is Nothing Then
                                    FeatOrOPR.StatusEinstellpunktView.IsWrittenToPPAsPOVektorpunkt = True
                                End If
                            Case ENUM_EINSTELLPUNKTE_SCHREIBEN.EINSTELL_UND_MESSPUNKTE
                        End Select
                    End If
                End If
            End If
            With i_VM_StatusBar.ProgressBar
                .Maximum = StatusBarInfo.PGBMaximum
                .Value = p.Item1
            End With

            ' Pumping lets the status texts and the bar repaint before the handler returns.
            Call ViewModel.Services.PresenterServices.PumpEvents()

        Catch ex As Exception
            Call CustomMessageBox.Show(ex.Message, NameOf(OnProgressChanged_WritePOFeatures), MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

    End Sub

    Private Shared Function ProcessSelectedItem() As Boolean

        Dim bAllowedToProcessWithoutAnyChanged As Boolean = False

        ProcessSelectedItem = bAllowedToProcessWithoutAnyChanged

    End Function

    ''' <summary>
    ''' Builds the PO point ID from the CSV feature name: "L12" gives "L12_PO", or "L12_PO_N" with
    ''' NebenRPS. For the two companies listed the result is "_L12", with no NebenRPS suffix.
    ''' Write_ConstOffsetPoint uses this name as its reference, so both places must build it the
    ''' same way.
    ''' </summary>
    Private Shared Function POPointName(LocCSVFeature As ClsCSVFeature, IsNebenRPS As Boolean) As String
        Dim FeatureName As String = $"{LocCSVFeature.CSVFeatureName}_PO"
        If IsNebenRPS Then FeatureName = FeatureName & "_N"
        Select Case LocCSVFeature.CSVSettings.Firma
            Case ENUM_COMPANIES.Mercedes,
                 ENUM_COMPANIES.BMWFupa
                FeatureName = $"_{LocCSVFeature.CSVFeatureName}"
        End Select
        Return FeatureName
    End Function

    ''' <summary>
    ''' Schreibe Vektorpunkt mit Taster -> POVector_1 - POVector_5
    ''' <list type = "table">
    ''' <listheader> Parameters </listheader>
    ''' <item> X, Y, Z ,I,J,K  </item>
    ''' <item> ID: POVector_1 - POVector_5 </item>
    ''' <item> Kommando: Probe </item>
    ''' <item> <see cref = "PartProgram" /> Tasterumschaltung Tastername : TippingForPOVektor </item>
    ''' <item> <see cref = "Commands" />  Das Probe Kommand </item>
    '''      <item> <see cref = "ClsUID.IndexInPP" />  Das Probe Kommand </item>
    ''' </list>
    ''' </summary>
    Public Function SchreibeTasterUndPOVektorPunkt(LocCSVFeature As ClsCSVFeature, LocTipShankVector As Vektor3, ByRef Cmd As PCDLRN.Command, Optional IsNebenRPS As Boolean = False) As PCDLRN.Command

        ' The function value starts as the passed command, so after a caught exception the caller
        ' gets the original anchor back, although the ByRef Cmd may already point to a newer
        ' command.
        SchreibeTasterUndPOVektorPunkt = Cmd
        Dim sProcName As String = $"{NameOf(ClsWritePOVectorPoints)} - {NameOf(SchreibeTasterUndPOVektorPunkt)}"

        Try
            If Cmd Is Nothing Then Throw New Exception("Cmd Is Nothing")
            Dim Cmds As PCDLRN.Commands = Cmd.Parent
            ' Fills i_Pp from the command list's parent when no run has set it yet.
            If i_Pp Is Nothing Then i_Pp = Cmds.Parent
            Dim Point As New VectorPoint(LocCSVFeature.X, LocCSVFeature.Y, LocCSVFeature.Z, LocTipShankVector.I, LocTipShankVector.J, LocTipShankVector.K)
            Dim ARMASSIGNMENT As ENUM_ARMASSIGNMENT
            ' Arm 1 maps to RA and arm 2 to LA; any other value leaves the enum at its default.
            ' With arm assignment during import enabled and a slave connected, the feature's own
            ' assignment replaces it and is stored on the feature.
            Dim l As Integer = i_Pp.CurrentArm
            Select Case l
                Case 1 : ARMASSIGNMENT = ENUM_ARMASSIGNMENT.RA
                Case 2 : ARMASSIGNMENT = ENUM_ARMASSIGNMENT.LA
            End Select
            If i_VM_CSVFeatures.VM_CSVSettings.IsAssignArmEnvironmentDuringImport Then
                If i_Pp.ConnectedToSlave Then
                    ARMASSIGNMENT = ClsCSVFeatures.Get_ArmAssignment(LocCSVFeature)
                    LocCSVFeature.ArmAssignment = ARMASSIGNMENT
                End If
            End If

            ' In measuring-points-only mode, features flagged on the H alignment axis are anchored
            ' after the command with ID "WKS_HRPS" instead of the passed one.
            If LocCSVFeature.AlnAxis.H AndAlso
               EINSTELLPUNKTESCHREIBEN = ENUM_EINSTELLPUNKTE_SCHREIBEN.NUR_MESSPUNKTE Then
                Cmd = Cmds.Item("WKS_HRPS") 'Kein Einstellpunkt, denn es besteht ja bereits ein Alignment aus dem RPS 
            End If

            'Tasterumschaltung auf TippingForPOVektor
            Dim TipName As String = String.Empty
            ' The arm is switched first so the tip command lands on the right arm: LA selects arm
            ' 2, RA and Unspecified select arm 1.
            If i_VM_CSVFeatures.VM_CSVSettings.IsWriteTip = True Then
                Select Case ARMASSIGNMENT
                    Case ENUM_ARMASSIGNMENT.LA : i_Pp.CurrentArm = 2
                    Case ENUM_ARMASSIGNMENT.RA,
                         ENUM_ARMASSIGNMENT.Unspecified : i_Pp.CurrentArm = 1
                End Select
                Cmds.InsertionPointAfter(Cmd)
                TipName = String.Empty
                ' The previous tip is known only when the anchor itself is an active-tip command.
                If Cmd.IsActiveTip Then
                    TipName = Cmd.ActiveTipCommand.TipID
                End If

                Dim AnchorCmd As PCDLRN.Command = Cmd
                ' A new active-tip command goes after the anchor and gets the feature's shank
                ' vector. If it resolves to the same tip ID as the anchor, it adds nothing, so it
                ' is removed and the anchor is restored.
                Cmd = Cmds.Add(OBTYPE.ACTIVE_TIP, True)
                Dim tip = Cmd.ActiveTipCommand
                tip.SetShankVector(LocTipShankVector.I, LocTipShankVector.J, LocTipShankVector.K)
                Sub_AssignArm(Cmd, ARMASSIGNMENT)
                If tip.TipID = TipName Then
                    Cmd.Remove()
                    Cmd = AnchorCmd
                End If
            End If

            ' The vector point is inserted after the current anchor in "<Current Alignment>",
            ' named by POPointName, and is given the same arm.
            Dim FeatureName As String = POPointName(LocCSVFeature, IsNebenRPS)
            Cmds.InsertionPointAfter(Cmd)
            Dim Cmdx As PCDLRN.Command = Schreibe_AutoVectorFeature_WithACTLThickness(LocCSVFeature, Cmd, LocCSVFeature.X, LocCSVFeature.Y, LocCSVFeature.Z, LocCSVFeature.I, LocCSVFeature.J, LocCSVFeature.K, "<Current Alignment>", FeatureName)
            Sub_AssignArm(Cmdx, ARMASSIGNMENT)
            Dim CmdWr As ClsCommandWrapper = New ClsCommandWrapper(Cmdx)
            ' The command current after the insertion is what the function returns, and later
            ' calls use it as their anchor.
            Cmd = Cmds.CurrentCommand
            Cmds.InsertionPointAfter(Cmd)

            ' For a point written inside an alignment with an OPR, point-name field 1 is set to
            ' the OPR's ID for the PO point.
            Select Case LocCSVFeature.WritePOPointCase
                Case ClsCSVFeature.ENUM_WRITEPOPOINTCASE.INALIGNMENT
                    If Not LocCSVFeature.OPR Is Nothing Then
                        Cmd.PutText(LocCSVFeature.IDOfOPRForPOPunktInAlignment, ENUM_FIELD_TYPES.FTYPE_POINT_NAME_1, 1)
                        Dim MeasuredText As String = Cmd.GetText(ENUM_FIELD_TYPES.FTYPE_POINT_NAME_1, 1)
                    End If
            End Select
            Dim Txt As String = Cmd.GetText(ENUM_FIELD_TYPES.FTYPE_POINT_NAME_1, 1)

            SchreibeTasterUndPOVektorPunkt = Cmd
            Exit Function
        Catch ex As Exception
            Call CustomMessageBox.Show(ex.Message, sProcName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return SchreibeTasterUndPOVektorPunkt

    End Function

    ''' <summary>
    ''' Adds a feature-by-point-and-vector command after Cmd with the feature's theoretical XYZ and
    ''' a vector, references the written PO point, and hands the new command back through Cmd. If
    ''' the alignment's vector axis matches a set AlnAxis flag, the feature's own IJK is kept.
    ''' Otherwise the first set flag of X, Y, Z picks a unit vector whose sign follows that
    ''' component.
    ''' </summary>
    Private Sub Write_ConstOffsetPoint(LocCSVFeature As ClsCSVFeature, ByRef Cmd As PCDLRN.Command, iIndex As Integer)

        Dim Cmds As PCDLRN.Commands
        Dim ARMASSIGNMENT As ENUM_ARMASSIGNMENT
        Dim PointData As ClsPCDPointDataWrapper = Nothing
        Dim VectorData As ClsPCDPointDataWrapper = Nothing

        Try

            Cmds = Cmd.Parent

            ' Same arm selection as in SchreibeTasterUndPOVektorPunkt.
            Dim l As Integer = i_Pp.CurrentArm
            Select Case l
                Case 1 : ARMASSIGNMENT = ENUM_ARMASSIGNMENT.RA
                Case 2 : ARMASSIGNMENT = ENUM_ARMASSIGNMENT.LA
            End Select
            If i_VM_CSVFeatures.VM_CSVSettings.IsAssignArmEnvironmentDuringImport Then
                If i_Pp.ConnectedToSlave Then
                    ARMASSIGNMENT = ClsCSVFeatures.Get_ArmAssignment(LocCSVFeature)
                    LocCSVFeature.ArmAssignment = ARMASSIGNMENT
                End If
            End If
            PointData = New ClsPCDPointDataWrapper()
            VectorData = New ClsPCDPointDataWrapper()
            PointData.XYZ(LocCSVFeature.X, LocCSVFeature.Y, LocCSVFeature.Z)

            VectorData.IJK(LocCSVFeature.I, LocCSVFeature.J, LocCSVFeature.K)
            Dim FeatureName As String = String.Empty
            If ALIGNMENTVECTORAXIS = ViewModel_AlignmentFeatures.ENUM_VECTORAXIS.X AndAlso LocCSVFeature.AlnAxis.X Then
                FeatureName = $"_X{iIndex}"
            ElseIf ALIGNMENTVECTORAXIS = ViewModel_AlignmentFeatures.ENUM_VECTORAXIS.Y AndAlso LocCSVFeature.AlnAxis.Y Then
                FeatureName = $"_Y{iIndex}"
            ElseIf ALIGNMENTVECTORAXIS = ViewModel_AlignmentFeatures.ENUM_VECTORAXIS.Z AndAlso LocCSVFeature.AlnAxis.Z Then
                FeatureName = $"_Z{iIndex}"
            Else
                Common.Math.WAI.Structures.Vektor3.GetPCDFeatureVectorAxisForVW(New Vektor3(LocCSVFeature.I, LocCSVFeature.J, LocCSVFeature.K))
                ' Example: only AlnAxis.Y set, J = -0.3 and index 4 give the vector (0, -1, 0) and
                ' the suffix "_Y4"; a zero component counts as positive. With no flag set, the
                ' suffix stays empty and the vector unchanged.
                If LocCSVFeature.AlnAxis.X Then
                    If LocCSVFeature.I >= 0.0F Then
                        VectorData.IJK(1.0, 0.0, 0.0)
                    Else
                        VectorData.IJK(-1.0, 0.0, 0.0)
                    End If
                    FeatureName = $"_X{iIndex}"
                ElseIf LocCSVFeature.AlnAxis.Y Then
                    If LocCSVFeature.J >= 0.0F Then
                        VectorData.IJK(0.0, 1.0, 0.0)
                    Else
                        VectorData.IJK(0.0, -1.0, 0.0)
                    End If
                    FeatureName = $"_Y{iIndex}"
                ElseIf LocCSVFeature.AlnAxis.Z Then
                    If LocCSVFeature.K >= 0.0F Then
                        VectorData.IJK(0.0, 0.0, 1.0)
                    Else
                        VectorData.IJK(0.0, 0.0, -1.0)
                    End If
                    FeatureName = $"_Z{iIndex}"
                End If
            End If

            Select Case ARMASSIGNMENT
                Case ENUM_ARMASSIGNMENT.LA : i_Pp.CurrentArm = 2
                Case ENUM_ARMASSIGNMENT.RA,
                     ENUM_ARMASSIGNMENT.Unspecified : i_Pp.CurrentArm = 1
            End Select

            Cmds.InsertionPointAfter(Cmd)
            Cmd = Cmds.Add(OBTYPE.FEATURE_BY_POINT_AND_VECTOR, True)
            Sub_AssignArm(Cmd, ARMASSIGNMENT)
            ' Example: "L12" plus suffix "_X3" gives the ID "L12_X3". The feature references the
            ' written PO point, such as "L12_PO", which must already be in the program.
            Cmd.ID = $"{LocCSVFeature.CSVFeatureName}{FeatureName}"
            ' The reference is built with the run's NebenRPS flag, the same one used for the PO
            ' point, so the two IDs match.
            Cmd.PutText(POPointName(LocCSVFeature, i_IsNebenRPS), ENUM_FIELD_TYPES.REF_ID, 1)
            Dim CmdFeat As PCDLRN.FeatCmd = Cmd.FeatureCommand
            ' The theoretical point and vector are stored in part coordinates of whichever
            ' alignment is current at the insertion point.
            Dim PosCSName As String = Cmds.CurrentAlignment.ID
            CmdFeat.PutData(PointData, FDATA_TYPES.FDATA_CENTROID, FDATA_DATASET.FDATA_THEO, FDATA_COORDSYS.FDATA_PART, PosCSName)
            CmdFeat.PutData(VectorData, FDATA_TYPES.FDATA_VECTOR, FDATA_DATASET.FDATA_THEO, FDATA_COORDSYS.FDATA_PART, PosCSName)
            CmdFeat.Evaluate()
            Cmd.ReDraw()
            ' The matching row records the offset point's ID as its ID in the vector best-fit.
            Dim FeatOrOperation As ViewModel_FeatureAndOperation = i_VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder.FindByID(LocCSVFeature.CSVFeatureName)
            If Not FeatOrOperation Is Nothing Then
                FeatOrOperation.ID_InVectorBestFit = Cmd.ID
            End If

        Catch ex As Exception
            Call CustomMessageBox.Show(ex.Message, $"Module_WritePOVectorPoints - {NameOf(Write_ConstOffsetPoint)}()", MessageBoxButton.OK, MessageBoxImage.Warning)
        Finally
            ' The point-data COM objects are released on every path, including when the insert
            ' fails.
            If Not PointData Is Nothing Then PointData.FinalReleasePointDataComObject()
            If Not VectorData Is Nothing Then VectorData.FinalReleasePointDataComObject()
        End Try

    End Sub

#End Region

#Region "Async"

#Region "Thread is Locked"

    ''' <summary>
    ''' Initialisiert VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder.VM_AlignmentFeatures
    ''' schreibt die Punkte und Kommandos in die PP und speichert die Kommando UID
    ''' Initialisiert VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder.VM_AlignmentFeatures.ID_InVectorBestFit
    ''' Schreibt Cmd in den AvalonDock.Workspace.VM_DisplayedDocument:s document string
    ''' Löscht markierte Einstellpunkte aus Workspace.VM_FeaturenAndOperations 
    ''' </summary>
    Public Async Sub Write_ThePOFeatures_FromBackgroundWorker(VM_CSVFeatures As ViewModel_CSVFeatures,
                                                         VM_CSVFeaturesToBeWritten As ViewModel_CSVFeatures,
                                                         IsTurnOnVisibility As Boolean,
                                                         IsInsertAtLabel As ENUM_INSERT_COMMAND_AT,
                                                         Optional IsNebenRPS As Boolean = False)

        ' Fills the run fields from one view model and takes the rows to write from a second one,
        ' then awaits the shared run. Unlike the other entry methods it leaves
        ' EINSTELLPUNKTESCHREIBEN and i_ICSVFeatures as the previous call set them. Being an Async
        ' Sub, it returns to its caller at the Await and cannot be awaited.
        Dim sProcName As String = $"{NameOf(ClsWritePOVectorPoints)} - {NameOf(Write_ThePOFeatures_FromBackgroundWorker)}(2)"

        Try

            If VM_CSVFeaturesToBeWritten.VM_FeaturesAndOperationsInExecutionOrder.Count = 0 Then Exit Sub
            i_VM_CSVFeatures = VM_CSVFeatures
            i_Firma = VM_CSVFeatures.VM_CSVSettings.Firma
            i_VM_Workspace = VM_CSVFeatures.VM_AvalonWorkspace

            Dim IPDFileName As String = i_VM_CSVFeatures.VM_CSVSettings.IPDFileName
            Dim IPDFile As IPDDefaults.ENUM_IPDFILE = ImportIPDFileAndManageAllConditions(i_VM_CSVFeatures.CSVFeatures.IPDDefaults, IPDFileName, Avalon_Window.WindowTitle)
            If IPDFile = IPDDefaults.ENUM_IPDFILE.INCOMPATIBLEIPDFILE Then Exit Sub

            If VM_CSVFeatures.VM_AvalonWorkspace.VM_PCD.PCD Is Nothing Then Exit Sub
            If VM_CSVFeatures.VM_AvalonWorkspace.VM_PCD.IsPPAccessible = False Then Exit Sub

            i_PCD = VM_CSVFeatures.VM_AvalonWorkspace.VM_PCD.PCD
            i_Pp = i_PCD.ActivePartProgram
            i_Cmds = i_Pp.Commands
            i_VM_MainWindow = VM_CSVFeatures.VM_MainWindow
            i_VM_StatusBar = i_VM_MainWindow.VM_StatusBar
            i_FeaturesAndOperationsToBeWrittenView = VM_CSVFeaturesToBeWritten.VM_FeaturesAndOperationsInExecutionOrder
            i_IsNebenRPS = IsNebenRPS
            i_VM_AlignmentFeatures = i_VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder.VM_AlignmentFeatures
            i_IsInsertAtLabel = IsInsertAtLabel

            ALIGNMENTVECTORAXIS = i_VM_AlignmentFeatures.AlignmentVectorAxis
            ALIGNMENTTYPE = i_VM_AlignmentFeatures.AlignmentType
            IsTurnOnVisibilityWhenFinished = IsTurnOnVisibility

            Await RunWritePOFeaturesAsync()

        Catch ex As Exception
            Call CustomMessageBox.Show(ex.Message, sProcName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

    End Sub

    ''' <summary>
    ''' Writes Einstellpunkte only. The given rows are copied into a local view used as the write
    ''' filter, NebenRPS is forced, and the alignment type and axis are reset. No IPD check is made,
    ''' i_VM_AlignmentFeatures keeps its previous value, and PCD visibility is not turned back on at
    ''' the end.
    ''' </summary>
    Public Async Sub Write_ThePOFeatures_FromBackgroundWorker(VM_Einstellpunkte As ViewModel_Einstellpunkte, IsInsertAtLabel As ENUM_INSERT_COMMAND_AT)

        Dim sProcName As String = $"{NameOf(ClsWritePOVectorPoints)} - {NameOf(Write_ThePOFeatures_FromBackgroundWorker)}(3)"

        Try

            ' InitializePCD receives the PCD, part-program and command fields; when it returns
            ' False, the call ends without writing.
            If Not WritePCDCommands.InitializePCD(i_PCD, i_Pp, i_Cmds, CSVFeaturesPresenter) Then Exit Sub

            i_VM_CSVFeatures = CSVFeaturesPresenter
            i_Firma = CSVFeaturesPresenter.VM_CSVSettings.Firma
            i_VM_MainWindow = CSVFeaturesPresenter.VM_MainWindow
            i_VM_StatusBar = i_VM_MainWindow.VM_StatusBar

            ' Only the CSV_Einstellpunkt are then present !!
            Dim localCSVFeatures As New ClsCSVFeatures
            ' The local presenter shares the worker and workspace of the main one but holds only
            ' the passed rows.
            Dim localVM_CSVFeatures As New ViewModel_CSVFeatures(localCSVFeatures, CSVFeaturesPresenter.AsyncWorker, CSVFeaturesPresenter.VM_AvalonWorkspace)
            For Each FeatureOrOperation As ViewModel_FeatureAndOperation In VM_Einstellpunkte
                localVM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder.Add(FeatureOrOperation)
            Next
            i_FeaturesAndOperationsToBeWrittenView = localVM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder

            i_IsNebenRPS = True

            ALIGNMENTVECTORAXIS = -1
            ALIGNMENTTYPE = -1

            EINSTELLPUNKTESCHREIBEN = ENUM_EINSTELLPUNKTE_SCHREIBEN.NUR_EINSTELLPUNKTE

            i_IsInsertAtLabel = IsInsertAtLabel

            ' The settings switch to writing NebenRPS points only, and the change remains after
            ' the run.
            CSVFeatures.CSVSettings.NebenPRSTyp = oCSVSettings.SCHREIBE_NEBENRPS.WRITE_NEBENRPS_ONLY
            IsTurnOnVisibilityWhenFinished = False
            Await RunWritePOFeaturesAsync()

        Catch ex As Exception
            Call CustomMessageBox.Show(ex.Message, sProcName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

    End Sub

    ''' <summary>
    ''' Initialisiert VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder.VM_AlignmentFeatures
    ''' schreibt die Punkte und Kommandos in die PP und speichert die Kommando UID
    ''' Initialisiert VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder.VM_AlignmentFeatures.ID_InVectorBestFit
    ''' Schreibt Cmd in den AvalonDock.Workspace.VM_DisplayedDocument:s document string
    ''' Löscht markierte Einstellpunkte aus Workspace.VM_FeaturenAndOperations 
    ''' </summary>
    Public Async Sub Write_ThePOFeatures_FromBackgroundWorker(FeaturesAndOperationsInExecutionOrderView As ViewModel_FeaturesAndOperationsInExecutionOrder,
                                                              IsTurnOnVisibility As Boolean,
                                                              IsInsertAtLabel As ENUM_INSERT_COMMAND_AT,
                                                              Optional IsNebenRPS As Boolean = False)

        ' Uses the constructor's presenter for all context and the passed view as the write
        ' filter. It clears the Einstellpunkt mode, so written rows stay in that view.
        Dim sProcName As String = $"{NameOf(ClsWritePOVectorPoints)} - {NameOf(Write_ThePOFeatures_FromBackgroundWorker)}(4)"

        Try

            If FeaturesAndOperationsInExecutionOrderView.Count = 0 Then Exit Sub
            i_VM_CSVFeatures = CSVFeaturesPresenter
            i_Firma = CSVFeaturesPresenter.VM_CSVSettings.Firma
            i_VM_Workspace = CSVFeaturesPresenter.VM_AvalonWorkspace

            Dim IPDFileName As String = i_VM_CSVFeatures.VM_CSVSettings.IPDFileName
            Dim IPDFile As IPDDefaults.ENUM_IPDFILE = ImportIPDFileAndManageAllConditions(i_VM_CSVFeatures.CSVFeatures.IPDDefaults, IPDFileName, Avalon_Window.WindowTitle)
            If IPDFile = IPDDefaults.ENUM_IPDFILE.INCOMPATIBLEIPDFILE Then Exit Sub

            If CSVFeaturesPresenter.VM_AvalonWorkspace.VM_PCD.PCD Is Nothing Then Exit Sub
            If CSVFeaturesPresenter.VM_AvalonWorkspace.VM_PCD.IsPPAccessible = False Then Exit Sub

            i_PCD = CSVFeaturesPresenter.VM_AvalonWorkspace.VM_PCD.PCD
            i_Pp = i_PCD.ActivePartProgram
            i_Cmds = i_Pp.Commands
            i_VM_CSVFeatures = CSVFeaturesPresenter
            i_VM_MainWindow = CSVFeaturesPresenter.VM_MainWindow
            i_VM_StatusBar = i_VM_MainWindow.VM_StatusBar
            i_FeaturesAndOperationsToBeWrittenView = FeaturesAndOperationsInExecutionOrderView
            i_IsNebenRPS = IsNebenRPS
            ' A mode left by an earlier Einstellpunkt-only call is cleared.
            EINSTELLPUNKTESCHREIBEN = CType(-1, ENUM_EINSTELLPUNKTE_SCHREIBEN)
            i_VM_AlignmentFeatures = i_VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder.VM_AlignmentFeatures
            i_IsInsertAtLabel = IsInsertAtLabel

            ALIGNMENTVECTORAXIS = i_VM_AlignmentFeatures.AlignmentVectorAxis
            ALIGNMENTTYPE = i_VM_AlignmentFeatures.AlignmentType
            IsTurnOnVisibilityWhenFinished = IsTurnOnVisibility

            Await RunWritePOFeaturesAsync()

        Catch ex As Exception
            Call CustomMessageBox.Show(ex.Message, sProcName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

    End Sub

    ''' <summary>
    ''' Shared run wrapper: hides PCD when the settings ask for it, stores the expansion state of
    ''' the rows and creates the progress reporter on the calling thread before awaiting the worker.
    ''' Errors end in a message box, and the finally block always hides the progress bar, clears its
    ''' text and resets the cursor.
    ''' </summary>
    Private Async Function RunWritePOFeaturesAsync() As Task

        Dim sProcName As String = $"{NameOf(ClsWritePOVectorPoints)} - {NameOf(RunWritePOFeaturesAsync)}"

        Try
            If Not i_VM_CSVFeatures.VM_CSVSettings.IsPCDVisible Then
                i_PCD.Visible = False
            End If

            i_VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder.CollectionView_FeatureAndOperation_StoreExpandedStatus()

            ' 1) Progress handler on the UI thread
            Dim progress As New Progress(Of (Integer, ClsStatusBarInfo))(AddressOf OnProgressChanged_WritePOFeatures)

            ' 2) Offload all heavy work to ThreadPool and await it here
            Await WritePOFeaturesAsync(progress)

            i_VM_StatusBar.Hauptaktivität.Text = i_VM_CSVFeatures.Localize.Activity.Ready
            Trace.WriteLine($"{DateHelper.GetFormattedTime()}: {sProcName}")
        Catch ex As Exception
            Call CustomMessageBox.Show(ex.Message, sProcName, MessageBoxButton.OK, MessageBoxImage.Warning)
        Finally
            i_VM_StatusBar.ProgressBar.Visibility = Visibility.Hidden
            i_VM_StatusBar.Progress.Text = String.Empty
            ViewModel.Services.PresenterServices.SetCursorDefault(i_VM_MainWindow)

            ' PCD is made visible again only on request; with IsTurnOnVisibilityWhenFinished
            ' False, a PCD hidden at the start stays hidden.
            If Not i_PCD Is Nothing Then
                If IsTurnOnVisibilityWhenFinished Then
                    i_PCD.Visible = True
                End If
            End If
        End Try

    End Function

#End Region

    ''' <summary>
    ''' Does all reading and writing of the part program inside Task.Run, so the view models, the
    ''' status bar and the PCDLRN objects are used from a thread-pool thread. Progress goes through
    ''' the reporter, and errors end in a message box rather than a faulted task. It needs every run
    ''' field set by an entry method.
    ''' </summary>
    Private Async Function WritePOFeaturesAsync(progress As IProgress(Of (Integer, ClsStatusBarInfo))) As Task

        Await Task.Run(
            Sub()

                Dim sProcName As String = $"{NameOf(ClsWritePOVectorPoints)} - {NameOf(WritePOFeaturesAsync)}"

                Try
                    Trace.WriteLine($"{DateHelper.GetFormattedTime()}: {sProcName} Start")
                    Dim CSVFeature As ClsCSVFeature = Nothing
                    ' One StatusBarInfo object is reused for every report; the handler reads it
                    ' when its posted callback runs, so it sees the fields as they are at that
                    ' moment.
                    Dim StatusBarInfo As New ClsStatusBarInfo
                    Dim activity As String = i_VM_CSVFeatures.Localize.Activity.Activity_WritingVectorPointFor
                    Dim Of_Text As String = i_VM_CSVFeatures.Localize.Activity.Activity_Of

                    i_VM_StatusBar.ProgressBar.Reset()
                    ' The progress maximum is the number of alignment features. Without them, only
                    ' the Einstellpunkt mode sets it, to the size of the write filter; other modes
                    ' keep the value left by Reset.
                    If Not i_VM_AlignmentFeatures Is Nothing Then
                        i_VM_StatusBar.ProgressBar.Maximum = i_VM_AlignmentFeatures.Count
                        StatusBarInfo.PGBMaximum = i_VM_AlignmentFeatures.Count
                    Else
                        Select Case EINSTELLPUNKTESCHREIBEN
                            Case ENUM_EINSTELLPUNKTE_SCHREIBEN.NUR_EINSTELLPUNKTE
                                i_VM_StatusBar.ProgressBar.Maximum = i_FeaturesAndOperationsToBeWrittenView.Count
                                StatusBarInfo.PGBMaximum = i_FeaturesAndOperationsToBeWrittenView.Count
                            Case ENUM_EINSTELLPUNKTE_SCHREIBEN.EINSTELL_UND_MESSPUNKTE
                        End Select
                    End If
                    i_VM_StatusBar.ProgressBar.IsIndeterminate = False
                    i_VM_StatusBar.ProgressBar.Visibility = Visibility.Visible

                    Dim nPOVektorFeatures As Integer
                    ' First pass: each sub-feature of a marked VA/VB/VC group is marked too. A
                    ' sub-feature whose OPR has no features in execution order marks the row with
                    ' its own ID; otherwise the row named after the OPR is marked.
                    For Each FeatOrOPR As ViewModel_FeatureAndOperation In i_VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder.CollectionView_FeatureAndOperation
                        ' Features and Operations with IsMarkedForWriteIt
                        ' means that they are not yet in the PP & 
                        ' that they must be written
                        If FeatOrOPR.IsMarkedForWriteIt Then
                            nPOVektorFeatures += 1
                            ' VA, VB, VC, VAnnn, VBnnn, VCnnn
                            If FeatOrOPR.IsVAorVBorVC Then
                                For Each vm_csvFeature As ViewModel_CSVFeature In FeatOrOPR.VM_CSVFeatureList
                                    If Not vm_csvFeature.OPR Is Nothing AndAlso vm_csvFeature.OPR.FeatureInExecutionOrder.Count = 0 Then
                                        ' VA, VB, VC
                                        Dim VM_FeatOrOPR As ViewModel_FeatureAndOperation = i_VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder.FindByID(vm_csvFeature.ID)
                                        If Not VM_FeatOrOPR Is Nothing Then
                                            VM_FeatOrOPR.IsMarkedForWriteIt = True
                                            nPOVektorFeatures += 1
                                        End If
                                    ElseIf Not vm_csvFeature.OPR Is Nothing Then
                                        Dim VM_FeatOrOPR As ViewModel_FeatureAndOperation = i_VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder.FindByID(vm_csvFeature.OPR.Name)
                                        If Not VM_FeatOrOPR Is Nothing Then
                                            VM_FeatOrOPR.IsMarkedForWriteIt = True
                                            nPOVektorFeatures += 1
                                        End If
                                    End If
                                Next
                            End If
                        End If
                    Next

                    Dim TipShankVector As Vektor3 = Nothing
                    Dim iMarkedVM_FeatAndOPR As Integer
                    If Not i_ICSVFeatures Is Nothing Then
                        For Each ICSVFeature As ICSVFeature In i_ICSVFeatures
                            Dim FoundFeatOrOPR As ViewModel_FeatureAndOperation = i_VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder.Find_VM_FeatOrOPR_ByID(ICSVFeature.ID)
                        Next
                    End If

                    ' The collection view serves only for membership tests, so rows hidden by its
                    ' current filter are never written.
                    Dim AllOrMarked_CollectionView_FeatureAndOperation As System.Windows.Data.ListCollectionView = i_VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder.CollectionView_FeatureAndOperation

                    Dim oViewModel_FeatureAndOperationList As New List(Of ViewModel_FeatureAndOperation)
                    ' Second pass, in execution order: a row is considered only if it is visible,
                    ' marked and also in the write filter. Rows whose ID already exists as a
                    ' command, and VA or VB rows, are unmarked instead of queued; VC rows stay
                    ' queued.
                    For Each VM_Feature_Operation As ViewModel_FeatureAndOperation In i_VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder
                        If AllOrMarked_CollectionView_FeatureAndOperation.Contains(VM_Feature_Operation) Then
                            If VM_Feature_Operation.IsMarkedForWriteIt = True Then
                                Dim ViewModel_FeatureAndOperation As ViewModel_FeatureAndOperation = i_FeaturesAndOperationsToBeWrittenView.Find_VM_FeatOrOPR_ByID(VM_Feature_Operation.ID)
                                If ViewModel_FeatureAndOperation IsNot Nothing Then
                                    If i_Cmds.Item(VM_Feature_Operation.ID) Is Nothing Then
                                        VM_Feature_Operation.IsAlreadyPresentInPP = False
                                    Else
                                        VM_Feature_Operation.IsAlreadyPresentInPP = True
                                    End If
                                    If VM_Feature_Operation.IsAlreadyPresentInPP Then
                                        VM_Feature_Operation.IsMarkedForWriteIt = False
                                    ElseIf VM_Feature_Operation.IsVAorVB Then
                                        VM_Feature_Operation.IsMarkedForWriteIt = False
                                    Else
                                        oViewModel_FeatureAndOperationList.Add(VM_Feature_Operation)
                                    End If
                                End If
                            End If
                        End If
                    Next

                    For Each vm_FeatureOperation As ViewModel_FeatureAndOperation In oViewModel_FeatureAndOperationList

                        If IsVC(vm_FeatureOperation.ID) Then
                            Trace.WriteLine("")
                        End If

                        ' A row holds either a CSV_OPR, whose own CSV feature is used, or a plain
                        ' ClsCSVFeature.
                        Dim FeatureOrOperation As Object = vm_FeatureOperation.FeatureOrOperation

                        Dim ViewModel_FeatureAndOperation_MarkedForWrite As ViewModel_FeatureAndOperation

                        Dim CSV_OPR As CSV_OPR = TryCast(FeatureOrOperation, CSV_OPR)
                        If Not CSV_OPR Is Nothing Then

                            CSVFeature = CSV_OPR.CSVFeature

                        Else

                            CSVFeature = TryCast(FeatureOrOperation, ClsCSVFeature)

                        End If
                        ' A throwaway one-feature view limits the RMEAS check to this feature's
                        ' references.
                        Dim CSVFeatures As New ICSVFeatures() From {CSVFeature}
                        Dim vm_CSVFeatures As New ViewModel_CSVFeatures With {
                            .CSVFeatures = New ClsCSVFeatures,
                            .VM_FeaturesAndOperationsInExecutionOrder = New ViewModel_FeaturesAndOperationsInExecutionOrder(CSVFeatures,
                                                                                                                            i_VM_CSVFeatures,
                                                                                                                            ENUM_OPERATION.[ReadCSVAndComparePCDAuto])
                        }
                        ' When an RMEAS feature is missing, Return leaves the whole Task.Run body,
                        ' so this row and every later queued row stay unwritten.
                        If Not WritePCDCommands.Verify_ThatAllRMEASFeaturesAreAvailable(i_VM_CSVFeatures,
                                                                                        vm_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder,
                                                                                        i_Cmds,
                                                                                        True,
                                                                                        ClsWritePCDCommands.ENUM_RMEAS_WRITECASE.CSV_FILE) Then
                            Return
                        End If

                        ' The feature's own IsMarkedForWriteIt, not the row's, decides whether
                        ' anything is done for this row.
                        If CSVFeature.IsMarkedForWriteIt Then
                            ' A flip sets the vector to the negated unflipped one for writing;
                            ' both the skip path and the write path below restore the unflipped
                            ' components afterwards.
                            If CSVFeature.IsMarkedForFlipVector Then
                                CSVFeature.I = -CSVFeature.IUnflipped
                                CSVFeature.J = -CSVFeature.JUnflipped
                                CSVFeature.K = -CSVFeature.KUnflipped
                            End If

                            ' The tip shank vector is taken after the flip, so it follows the
                            ' vector actually written.
                            TipShankVector = ClsWriteFeaturesToPP.Get_TheTipShankVectorForTheCSVFeature(CSVFeature)
                            iMarkedVM_FeatAndOPR += 1
                            ' The counter rises before the existence check, so a row skipped below
                            ' still counts in the progress.
                            iWrittenAlignmentFeatures += 1
                            StatusBarInfo.Message = $"{activity} {vm_FeatureOperation.ID} ... {iWrittenAlignmentFeatures} {Of_Text} {StatusBarInfo.PGBMaximum}"
                            StatusBarInfo.AnyKindOfObject = vm_FeatureOperation
                            progress?.Report((iWrittenAlignmentFeatures, StatusBarInfo))

                            ' The ID is checked in both forms, plain and Einstellpunkt, so a point
                            ' already written in either mode blocks a second write.
                            Dim PO_PointID As String = PO_PointIDBasedOnCompanyName(i_VM_CSVFeatures.VM_CSVSettings.Firma, vm_FeatureOperation.ID, False)
                            Dim PO_Einstellpunkt_PointID As String = PO_PointIDBasedOnCompanyName(i_VM_CSVFeatures.VM_CSVSettings.Firma, vm_FeatureOperation.ID, True)
                            If Not i_Cmds.Item(PO_PointID) Is Nothing OrElse
                               Not i_Cmds.Item(PO_Einstellpunkt_PointID) Is Nothing Then
                                vm_FeatureOperation.IsMarkedForWriteIt = False
                                If CSVFeature.IsMarkedForFlipVector Then
                                    CSVFeature.I = CSVFeature.IUnflipped
                                    CSVFeature.J = CSVFeature.JUnflipped
                                    CSVFeature.K = CSVFeature.KUnflipped
                                End If
                            Else
                                ' The listed companies take the insertion label from the Lanromex
                                ' settings. All others take it from the TELRILIN label. With
                                ' INSERT_AT_BEGIN_OF_CMDS the insertion point is not moved, and
                                ' i_Cmd is then taken from the current command below.
                                Select Case i_Firma
                                    Case ENUM_COMPANIES.VolkswagenAutoeuropa,
                                         ENUM_COMPANIES.Mercedes,
                                         ENUM_COMPANIES.BMWCused,
                                         ENUM_COMPANIES.BMWFupa
                                        Select Case i_IsInsertAtLabel
                                            Case ENUM_INSERT_COMMAND_AT.INSERT_AT_BEGIN_OF_CMDS
                                                ' Cmd is Nothing !
                                            Case ENUM_INSERT_COMMAND_AT.INSERT_AT_LABEL
                                                Move_InsertionPointBasedOnSettings(i_VM_CSVFeatures.VM_CSVSettingsLanromex.CSVSettings, i_Cmds)
                                            Case ENUM_INSERT_COMMAND_AT.INSERT_AT_END_OF_CMDS
                                                i_Cmd = i_Cmds.LastCommand
                                                i_Cmds.InsertionPointAfter(i_Cmd)
                                            Case Else
                                                i_Cmd = i_Cmds.LastCommand
                                                i_Cmds.InsertionPointAfter(i_Cmd)
                                        End Select

                                    Case Else
                                        Select Case i_IsInsertAtLabel
                                            Case ENUM_INSERT_COMMAND_AT.INSERT_AT_LABEL
                                                Move_InsertionPointToPPLabel(i_VM_CSVFeatures.VM_CSVSettingsTELRILIN.InsertAtLabel, i_Cmds)
                                            Case ENUM_INSERT_COMMAND_AT.INSERT_AT_END_OF_CMDS
                                                i_Cmd = i_Cmds.LastCommand
                                                i_Cmds.InsertionPointAfter(i_Cmd)
                                            Case ENUM_INSERT_COMMAND_AT.INSERT_AT_BEGIN_OF_CMDS
                                                ' Cmd is Nothing
                                            Case Else
                                                i_Cmd = i_Cmds.LastCommand
                                                i_Cmds.InsertionPointAfter(i_Cmd)
                                        End Select
                                End Select

                                i_Cmd = i_Cmds.CurrentCommand
                                ' RMEAS-order features are written before the row's own point,
                                ' from the last entry down to index 1, each after the anchor
                                ' returned by the previous write. An entry is skipped when a "_PO"
                                ' or "_PO_N" command with its name exists; these two names are
                                ' built without the company rule of POPointName.
                                If Not i_VM_CSVFeatures.VM_FeaturesInRMEASOrder Is Nothing Then
                                    ' i_VM_CSVFeatures.VM_FeaturesInRMEASOrder(0) ist «Start» !!
                                    For iFeature As Integer = i_VM_CSVFeatures.VM_FeaturesInRMEASOrder.Count - 1 To 1 Step -1
                                        ViewModel_FeatureAndOperation_MarkedForWrite = i_VM_CSVFeatures.VM_FeaturesInRMEASOrder(iFeature)
                                        Dim Typ As Type = ViewModel_FeatureAndOperation_MarkedForWrite.FeatureOrOperation.GetType()
                                        Dim FeatureObject As ClsCSVFeature = Nothing
                                        Select Case Typ.Name
                                            Case NameOf(Common.ProcessINSFile.ProcessINSFile.CSV_OPR)
                                                CSV_OPR = TryCast(ViewModel_FeatureAndOperation_MarkedForWrite.FeatureOrOperation, CSV_OPR)
                                                FeatureObject = CSV_OPR.CSVFeature
                                            Case NameOf(ClsCSVFeature)
                                                FeatureObject = TryCast(ViewModel_FeatureAndOperation_MarkedForWrite.FeatureOrOperation, ClsCSVFeature)
                                        End Select
                                        Dim Taster_PO_Vektor_FeatureID As String = $"{FeatureObject.CSVFeatureName}_PO"
                                        Dim PO_Einstellpunkt_Feature_Id As String = $"{FeatureObject.CSVFeatureName}_PO_N"
                                        Select Case i_VM_CSVFeatures.VM_CSVSettings.Firma
                                            Case ENUM_COMPANIES.BMWCused : PO_PointID = $"_{vm_FeatureOperation.ID}"
                                            Case ENUM_COMPANIES.BMWFupa : PO_PointID = $"_{vm_FeatureOperation.ID}"
                                        End Select
                                        If Not i_Cmds.Item(Taster_PO_Vektor_FeatureID) Is Nothing OrElse
                                           Not i_Cmds.Item(PO_Einstellpunkt_Feature_Id) Is Nothing Then
                                            ' ID ist bereits in der PP vorhanden
                                            ' und kann daher nicht mehr geschrieben werden !
                                            vm_FeatureOperation.IsMarkedForWriteIt = False
                                        Else
                                            FeatureObject.IsMarkedForWriteIt = True
                                            If FeatureObject.IsMarkedForFlipVector Then
                                                FeatureObject.FlipVector()
                                            End If
                                            Dim TipShankVector_RMEAS As Vektor3 = Nothing
                                            TipShankVector_RMEAS = ClsWriteFeaturesToPP.Get_TheTipShankVectorForTheCSVFeature(FeatureObject)
                                            ' Each RMEAS feature gets its own tip shank vector and
                                            ' is written with NebenRPS off; the returned command
                                            ' becomes the next anchor.
                                            i_Cmd = Me.SchreibeTasterUndPOVektorPunkt(FeatureObject, TipShankVector_RMEAS, i_Cmd, False)
                                            If FeatureObject.IsMarkedForFlipVector Then
                                                FeatureObject.ResetToUnflippedVector()
                                            End If
                                            ' The UID of the returned anchor gives the index
                                            ' stored on the RMEAS row, which is then unmarked and
                                            ' flagged as present.
                                            Dim Uid As New ClsUID(i_Cmd)
                                            ViewModel_FeatureAndOperation_MarkedForWrite.IsMarkedForWriteIt = False
                                            ViewModel_FeatureAndOperation_MarkedForWrite.IsVectorPointAlreadyPresentInPP = True
                                            ViewModel_FeatureAndOperation_MarkedForWrite.IndexInPP = Uid.IndexInPP
                                        End If
                                    Next
                                End If

                                Dim AssignArm As String = String.Empty

                                ' The payload is cast again because CSV_OPR was reused inside the
                                ' RMEAS loop.
                                CSV_OPR = TryCast(FeatureOrOperation, CSV_OPR)
                                If Not CSV_OPR Is Nothing Then
                                    Select Case CSV_OPR.OperationType
                                        ' Distance operations are written after the last command
                                        ' of the program, not after the anchor, and they leave
                                        ' i_Cmd unchanged.
                                        Case "DIST"
                                            Dim X_Richtung_Positiv As Boolean = True
                                            Dim LastCmd As PCDLRN.Command = i_Cmds.LastCommand
                                            Schreibe_AlleVierAbstandMerkmale(LastCmd,
                                                                             CSV_OPR,
                                                                             CSV_OPR.CSVFeature,
                                                                             X_Richtung_Positiv)

                                        ' A symmetry operation needs two member features at
                                        ' indexes 0 and 1. Each member gets a PO vector point
                                        ' unless its ID already exists, and a constructed mid
                                        ' point then joins the two. A member measured inside a
                                        ' contour point is named after its OPR instead of its own
                                        ' feature name.
                                        Case "SYM"
                                            ' The mid point's nominal position and vector come
                                            ' from the SYM operation's own feature.
                                            Dim Pt As New Common.Math.WAI.Point(CSV_OPR.CSVFeature.X, CSV_OPR.CSVFeature.Y, CSV_OPR.CSVFeature.Z)
                                            Dim Vector As New Vektor3(CSV_OPR.CSVFeature.I, CSV_OPR.CSVFeature.J, CSV_OPR.CSVFeature.K)


                                            Dim Taster_PO_Vektor_FeatureID90 As String = CSV_OPR.FeatureInExecutionOrder(0).CSVFeatureName
                                            Dim Taster_PO_Vektor_FeatureID0 As String = CSV_OPR.FeatureInExecutionOrder(1).CSVFeatureName
                                            If CSV_OPR.FeatureInExecutionOrder(0).IsMeasuredAsFeatureInsideAContourPoint Then
                                                Taster_PO_Vektor_FeatureID90 = PO_PointIDBasedOnCompanyName(i_VM_CSVFeatures.VM_CSVSettings.Firma, CSV_OPR.FeatureInExecutionOrder(0).OPR.Name, False)
                                            Else
                                                Taster_PO_Vektor_FeatureID90 = PO_PointIDBasedOnCompanyName(i_VM_CSVFeatures.VM_CSVSettings.Firma, CSV_OPR.FeatureInExecutionOrder(0).CSVFeatureName, False)
                                            End If
                                            If CSV_OPR.FeatureInExecutionOrder(1).IsMeasuredAsFeatureInsideAContourPoint Then
                                                Taster_PO_Vektor_FeatureID0 = PO_PointIDBasedOnCompanyName(i_VM_CSVFeatures.VM_CSVSettings.Firma, CSV_OPR.FeatureInExecutionOrder(1).OPR.Name, False)
                                            Else
                                                Taster_PO_Vektor_FeatureID0 = PO_PointIDBasedOnCompanyName(i_VM_CSVFeatures.VM_CSVSettings.Firma, CSV_OPR.FeatureInExecutionOrder(1).CSVFeatureName, False)
                                            End If

                                            If Not i_Cmds.Item(Taster_PO_Vektor_FeatureID90) Is Nothing Then
                                                ' es wurde bereits ein Punktevektor geschrieben
                                                ' das Vektormerkmal ist vorhanden; nur der Punkt fehlt noch
                                            Else
                                                CSVFeature = CSV_OPR.FeatureInExecutionOrder(0)
                                                CSVFeature.Operation = ENUM_OPERATION.WriteCSVFeaturesToPartProgram
                                                Schreibe_AutoVectorFeature_WithACTLThickness(CSVFeature,
                                                                                             i_Cmd,
                                                                                             CSVFeature.X,
                                                                                             CSVFeature.Y,
                                                                                             CSVFeature.Z,
                                                                                             CSVFeature.I,
                                                                                             CSVFeature.J,
                                                                                             CSVFeature.K,
                                                                                             "<Current Alignment>",
                                                                                             Taster_PO_Vektor_FeatureID90)
                                                ' Removing "_PO" maps a point ID such as "A1_PO"
                                                ' back to the row ID "A1", and that row is marked as
                                                ' written.
                                                Dim vm_FeatOrOPR As ViewModel_FeatureAndOperation = i_VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder.FindByID(Taster_PO_Vektor_FeatureID90.Replace("_PO", ""))
                                                If Not vm_FeatOrOPR Is Nothing Then
                                                    vm_FeatOrOPR.IsMarkedForWriteIt = False
                                                    vm_FeatOrOPR.IsVectorPointAlreadyPresentInPP = True
                                                End If
                                            End If
                                            If Not i_Cmds.Item(Taster_PO_Vektor_FeatureID0) Is Nothing Then
                                                ' es wurde bereits ein Punktevektor geschrieben
                                                ' das Vektormerkmal ist vorhanden; nur der Punkt fehlt noch
                                            Else
                                                CSVFeature = CSV_OPR.FeatureInExecutionOrder(1)
                                                CSVFeature.Operation = ENUM_OPERATION.WriteCSVFeaturesToPartProgram
                                                Schreibe_AutoVectorFeature_WithACTLThickness(CSVFeature,
                                                                                             i_Cmd,
                                                                                             CSVFeature.X,
                                                                                             CSVFeature.Y,
                                                                                             CSVFeature.Z,
                                                                                             CSVFeature.I,
                                                                                             CSVFeature.J,
                                                                                             CSVFeature.K,
                                                                                             "<Current Alignment>",
                                                                                             Taster_PO_Vektor_FeatureID0)
                                                Dim vm_FeatOrOPR As ViewModel_FeatureAndOperation = i_VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder.FindByID(Taster_PO_Vektor_FeatureID0.Replace("_PO", ""))
                                                If Not vm_FeatOrOPR Is Nothing Then
                                                    vm_FeatOrOPR.IsMarkedForWriteIt = False
                                                    vm_FeatOrOPR.IsVectorPointAlreadyPresentInPP = True
                                                End If
                                            End If

                                            Dim PO_Mittelpunkt_PointID As String = PO_PointIDBasedOnCompanyName(i_VM_CSVFeatures.VM_CSVSettings.Firma, CSV_OPR.CSVFeature.CSVFeatureName, False)
                                            ' The mid point is built from the two member point IDs
                                            ' under the operation's own PO ID and arm assignment.
                                            ClsSharedSchreibeFeature.CONST_MID_POINT(i_Cmd,
                                                                                     Pt,
                                                                                     Vector,
                                                                                     Taster_PO_Vektor_FeatureID90,
                                                                                     Taster_PO_Vektor_FeatureID0,
                                                                                     PO_Mittelpunkt_PointID,
                                                                                     CSV_OPR.ArmAssignment)
                                            vm_FeatureOperation.POPunktWrapped = New ClsCommandWrapper(i_Cmd)
                                            ' Going back to the operation's own feature makes the
                                            ' flip reset and the offset point below act on it
                                            ' rather than on the second member.
                                            CSVFeature = CSV_OPR.CSVFeature
                                        Case Else
                                            CSVFeature.Operation = ENUM_OPERATION.WriteCSVFeaturesToPartProgram
                                            ' Any other operation type writes a single PO point
                                            ' with tip change, using the operation's feature and
                                            ' the run's NebenRPS flag.
                                            i_Cmd = Me.SchreibeTasterUndPOVektorPunkt(CSVFeature, TipShankVector, i_Cmd, i_IsNebenRPS)
                                            vm_FeatureOperation.POPunktWrapped = New ClsCommandWrapper(i_Cmd)
                                    End Select
                                Else
                                    CSVFeature = TryCast(FeatureOrOperation, ClsCSVFeature)
                                    CSVFeature.Operation = ENUM_OPERATION.WriteCSVFeaturesToPartProgram

                                    ' The original measuring-strategy name decides whether a point
                                    ' is written. In Einstellpunkt mode, the feature is flagged as
                                    ' Einstellpunkt before writing.
                                    AssignArm = CSVFeature.GetOriginalMessStrategyName()
                                    If AssignArm <> "TELRILIN_ZZ" Then
                                        If EINSTELLPUNKTESCHREIBEN = ENUM_EINSTELLPUNKTE_SCHREIBEN.NUR_EINSTELLPUNKTE Then
                                            CSVFeature.IsEinstellpunkt = True
                                        End If
                                        i_Cmd = Me.SchreibeTasterUndPOVektorPunkt(CSVFeature, TipShankVector, i_Cmd, i_IsNebenRPS)
                                        vm_FeatureOperation.POPunktWrapped = New ClsCommandWrapper(i_Cmd)
                                    End If
                                End If

                                ' AssignArm is only filled in the plain-feature branch. For
                                ' operations it stays empty, so this block always runs for them.
                                ' Features with the "TELRILIN_ZZ" strategy get no point and no state
                                ' update, only their vector is restored.
                                If CSVFeature.IsMarkedForFlipVector Then
                                    CSVFeature.I = CSVFeature.IUnflipped
                                    CSVFeature.J = CSVFeature.JUnflipped
                                    CSVFeature.K = CSVFeature.KUnflipped
                                End If
                                ' Placing the insertion point behind the anchor and reading the
                                ' current command gives the UID whose index is stored on the row,
                                ' along with the written and present flags.
                                If AssignArm <> "TELRILIN_ZZ" Then
                                    i_Cmds.InsertionPointAfter(i_Cmd)
                                    i_Cmd = i_Cmds.CurrentCommand
                                    Dim li As New ClsUID(i_Cmd)

                                    vm_FeatureOperation.IsMarkedForWriteIt = False
                                    vm_FeatureOperation.IsVectorPointAlreadyPresentInPP = True
                                    vm_FeatureOperation.IndexInPP = li.IndexInPP

                                    vm_FeatureOperation.UidPOVektorPunkt = li
                                    Select Case EINSTELLPUNKTESCHREIBEN
                                        Case ENUM_EINSTELLPUNKTE_SCHREIBEN.NUR_MESSPUNKTE
                                        Case ENUM_EINSTELLPUNKTE_SCHREIBEN.NUR_EINSTELLPUNKTE
                                            If Not vm_FeatureOperation.StatusEinstellpunktView Is Nothing Then
                                                vm_FeatureOperation.StatusEinstellpunktView.IsWrittenToPPAsPOVektorpunkt = True
                                            End If
                                        Case ENUM_EINSTELLPUNKTE_SCHREIBEN.EINSTELL_UND_MESSPUNKTE
                                    End Select
                                    ' The cursor goes behind the found command so that the next
                                    ' row inserts after it.
                                    i_Cmd = li.FindCommandAndPositionCursorBehindIt
                                    Call ViewModel.Services.PresenterServices.PumpEvents()
                                End If

                                ' For a vector best-fit alignment, an extra offset point follows each
                                ' written feature. The running marked count becomes its index, so
                                ' the third marked feature gets a suffix such as "_Z3".
                                Select Case ALIGNMENTTYPE
                                    Case ViewModel_AlignmentFeatures.ENUM_ALIGNMENTTYPE.VECTORBESTFIT
                                        Write_ConstOffsetPoint(CSVFeature, i_Cmd, iMarkedVM_FeatAndOPR)
                                End Select
                                ' In Einstellpunkt mode a written row leaves the write filter
                                ' only; the main execution-order list the loop reads keeps it.
                                If Me.EINSTELLPUNKTESCHREIBEN = ENUM_EINSTELLPUNKTE_SCHREIBEN.NUR_EINSTELLPUNKTE Then
                                    i_FeaturesAndOperationsToBeWrittenView.Remove(vm_FeatureOperation)
                                End If

                            End If

                        End If

                    Next

                    ' After the loop, the anchor field holds the command at the final insertion
                    ' point.
                    i_Cmd = i_Cmds.CurrentCommand

                    Trace.WriteLine($"{DateHelper.GetFormattedTime()}: {sProcName} Done")
                Catch ex As Exception
                    Call CustomMessageBox.Show(ex.Message, sProcName, MessageBoxButton.OK, MessageBoxImage.Error)
                End Try

            End Sub)

    End Function

#End Region

End Class
