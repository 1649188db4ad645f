' Implements the command handlers of a CSV feature view model that link the feature to a
' measurement part program and to a standard part. Assigning a measurement point opens a
' command-list dialog, first building that list if it is empty, and copies the ID, attach entry
' and toolkit ID of the chosen entry. The writing handlers take the active part program's
' Commands, find the command to insert after, run the IPD import (Cancel aborts) and emit commands
' through ClsWritePCDCommandsFromCSVFeature. They then set IsAlreadyPresentInPP, which
' CanWriteCSVFeatureToPCD and CanSetExecutionBlock read. Assigning a standard part opens a
' selection dialog and, on confirmation, updates the feature, the required-part entries and the
' missing-part views while live shaping is on.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Data
Imports Common.BasisKlassen
Imports Common.Extensions
Imports Common.PCDConnect.ViewModel
Imports Common.PCDWrapper
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.ProcessIPDFile.ProcessIPDFile
Imports Common.WpfCustomControlLib
Imports Common.WpfCustomControlLib.SearchBox
Imports Common.WriteToPCD.NS_WritePCDCommandsFromCSVFeature
Imports CSVConverter.Viewmodel.Base
Imports CSVConverter.Viewmodel.Interfaces
Imports CSVToPCDConverter_NS.ViewModel.Factories
Imports CSVToPCDConverter_NS.ViewModel.Services
Imports CSVToPCDConverter_NS.ViewModel.Interfaces
Imports PCDLRN


Namespace ViewModel
Partial Public Class ViewModel_CSVFeature
    Inherits ViewModelBase_Feature
    Implements ISearchableFeature,
               IViewModel_CSVFeature,
               IViewModel_FeatureProperties,
               Common.BasisKlassen.Interfaces.Interface_AlignmentStatus



#Region "Commands"

    ''' <summary>
    ''' Created on first read and cached in the backing field, so every binding gets the same
    ''' instance; its CanExecute always returns True. Assign_MesspunktFromPP shows its own errors
    ''' and returns False, so this catch only sees exceptions that escape it.
    ''' </summary>
    Public ReadOnly Property Command_AssignMesspunktFromPP As RelayCommand.AsyncRelayCommand
        Get
            If _Command_AssignMesspunktFromPP Is Nothing Then
                _Command_AssignMesspunktFromPP = New RelayCommand.AsyncRelayCommand(
                    Async Function()
                        Dim methodName As String = $"{ConstClassName} - {NameOf(Command_AssignMesspunktFromPP)}"
                        Try
                            Await Me.Assign_MesspunktFromPP()
                        Catch ex As Exception
                            CustomMessageBox.Show(ex.Message, methodName, MessageBoxButton.OK, MessageBoxImage.Exclamation)
                        End Try
                    End Function,
                                                           Function() True)
            End If
            Return _Command_AssignMesspunktFromPP
        End Get
    End Property
#End Region 'Commands


#Region "Properties"

#Region "Pseudo Properties"


#End Region


#End Region 'Properties


#Region "Commands"

    ''' <summary>
    ''' Opens the selection dialog preset to the current part's ID. On OK with a selection, the part
    ''' is assigned to the view model and the feature. On OK without one, it is removed. Any other
    ''' result changes nothing.
    ''' </summary>
    Private Sub AssignStandardPart()
        Try
            ' Stays empty when the feature has no standard part yet, so the dialog opens with
            ' nothing preselected.
            Dim normteilID As String = String.Empty
            If VM_StandardPart IsNot Nothing Then
                normteilID = VM_StandardPart.Normteil.ID
            End If
            Dim layoutDocument As ViewModel_StandardParts_LayoutDocument = VM_FeatOrOPR.VM_FeaturesAndOperationsInExecutionOrder.VM_CSVFeatures.VM_StandardParts_LayoutDocument
            Dim vorhandeneNormteile As ViewModel_StandardParts = layoutDocument.VM_VorhandeneNormteile
            Dim csvFeatures As ViewModel_CSVFeatures = VM_CSVFeatures
            Dim dialog As Window_SelectStandardPart = Nothing
            ' The dialog instance is captured by the callback so VM_SelectedNormteil can be read
            ' after it closes; only a result equal to True goes on to the changes below.
            Dim res = s_windowService.ShowDialogWithResult(Of Window_SelectStandardPart)(
                Function() New Window_SelectStandardPart(normteilID, vorhandeneNormteile, csvFeatures),
                Sub(w) dialog = w)

            ' Builds a second view over the same execution-order list, filtered by
            ' IsNormteilMissingFilter; it is refreshed after the change and handed to
            ' StandardPartsVerifier.
            Dim lcv As New ListCollectionView(DirectCast(VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder, IList))
            lcv.Filter = Function(a0) ViewModel_FeaturesAndOperationsInExecutionOrder.IsNormteilMissingFilter(DirectCast(a0, ViewModel_FeatureAndOperation))

            If res = True Then
                ' Live filtering, grouping and sorting are on only while the properties below
                ' change, so the main view reshapes entries during the update; they are switched
                ' off again after verification.
                VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder.CollectionView_FeatureAndOperation.IsLiveFiltering = True
                VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder.CollectionView_FeatureAndOperation.IsLiveGrouping = True
                VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder.CollectionView_FeatureAndOperation.IsLiveSorting = True
                If dialog.VM_SelectedNormteil IsNot Nothing Then
                    Dim selected As ViewModel_StandardPart = dialog.VM_SelectedNormteil
                    ' VM_StandardPart is set twice: first to the dialog's selection, so
                    ' Update_ReferencedInFeatAndOPRList runs against it, then to a fresh selected
                    ' ViewModel_StandardPart built on the same Normteil.
                    VM_StandardPart = selected
                    VM_FeatOrOPR.IsNormteilMissing = False
                    Update_ReferencedInFeatAndOPRList()
                    CSVFeature.Normteil = DirectCast(selected.Normteil.Clone(), Normteil)
                    CSVFeature.SetTELRILIN_STANDARDPART(selected.Normteil.ID)
                    Dim newStandardPart As New ViewModel_StandardPart(selected.Normteil, Nothing, VM_CSVFeatures)
                    newStandardPart.IsSelected = True
                    VM_StandardPart = newStandardPart
                    ' String.Equals here is an ordinal, case-sensitive match of FuerCSVFeature
                    ' against this feature's ID. Only when at least one required-part entry
                    ' matches are ID and Typ copied over and the related lists and the
                    ' error/warning view refreshed.
                    Dim benoetigteNormteile As List(Of ViewModel_StandardPart) = layoutDocument.VM_BenötigteNormteile.Where(Function(x) String.Equals(x.FuerCSVFeature, CSVFeature.ID)).ToList()
                    If benoetigteNormteile.Count > 0 Then
                        For Each vmsp As ViewModel_StandardPart In benoetigteNormteile
                            vmsp.ID = VM_StandardPart.ID
                            vmsp.Typ = VM_StandardPart.Typ
                        Next
                        UpdateRelatedLists()
                        VM_CSVFeatures.VM_ErrorWarningMessages.LCV.Refresh()
                    End If
                Else
                    ' OK without a selection removes the part from both view model and feature and
                    ' points VM_FeatOrOPR back at this view model; IsNormteilMissing is left as it
                    ' was.
                    VM_StandardPart = Nothing
                    VM_FeatOrOPR.VM = Me
                    CSVFeature.Normteil = Nothing
                End If
                ' Runs after either branch: the filtered view is refreshed before the missing-part
                ' view is updated, then all standard parts of the layout document are verified.
                lcv.Refresh()
                StandardPartsVerifier.UpdateIsNormteilMissingView(lcv)
                layoutDocument.Verify_AllStandardParts()
                VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder.CollectionView_FeatureAndOperation.IsLiveFiltering = False
                VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder.CollectionView_FeatureAndOperation.IsLiveGrouping = False
                VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder.CollectionView_FeatureAndOperation.IsLiveSorting = False
            End If
        Catch ex As Exception
            Dim methodName As String = $"{ConstClassName} - {NameOf(Command_AssignStandardPart)}()"
            CustomMessageBox.Show(ex.Message, methodName, MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
    End Sub


    ''' <summary>
    ''' Returns False once IsAlreadyPresentInPP is set, which WriteCSVFeatureToPCD does after a
    ''' successful write.
    ''' </summary>
    Private Function CanWriteCSVFeatureToPCD() As Boolean
        If IsAlreadyPresentInPP Then
            Return False
        Else
            Return True
        End If
    End Function


    ''' <summary>
    ''' The parameter must be the execution-order entry. The command with that entry's ID becomes
    ''' the anchor, and the insertion point is moved after it. If the parameter has another type or
    ''' no command has that ID, nothing is written and no flag changes.
    ''' </summary>
    Private Sub WriteCSVFeatureToPCD(obj As Object)
        Try
            Dim vmFeatOrOPR As ViewModel_FeatureAndOperation = TryCast(obj, ViewModel_FeatureAndOperation)
            Dim vmInExecutionOrder As ViewModel_FeaturesAndOperationsInExecutionOrder = Nothing
            Dim cmds As Commands = VM_PCD.PCD.ActivePartProgram.Commands
            Dim cmd As Command = Nothing
            If vmFeatOrOPR IsNot Nothing Then
                vmInExecutionOrder = vmFeatOrOPR.VM_FeaturesAndOperationsInExecutionOrder
                cmd = cmds.Item(vmFeatOrOPR.ID)
                If cmd IsNot Nothing Then
                    cmds.InsertionPointAfter(cmd)
                End If
            End If
            If cmd IsNot Nothing Then
                Dim ipdFileName As String = VM_CSVFeatures.VM_CSVSettings.IPDFileName
                ' The IPD import runs before anything is written; a Cancel result leaves the part
                ' program and the present flags untouched, every other result proceeds.
                Dim ipdResult As IPDDefaults.ENUM_IPDFILE = IPDDefaults.ImportIPDFileAndManageAllConditions(VM_CSVFeatures.CSVFeatures.IPDDefaults, ipdFileName, Avalon_Window.WindowTitle)
                If ipdResult = IPDDefaults.ENUM_IPDFILE.Cancel Then
                    Return
                End If
                Dim writer As New ClsWritePCDCommandsFromCSVFeature(CSVFeature, New BackgroundWorker())
                ' The four writes go in a fixed order: clearance move, probe, centre move, then
                ' the auto feature. Each receives the same anchor command.
                writer.Schreibe_MOVE_CLEARP(cmd)
                writer.Schreibe_Taster(cmd, 2, CSVFeature.CSVSettings.InkrementB)
                writer.Schreibe_MoveCenterElementsitz(cmd, 2, 10D)
                writer.Schreibe_AutoFeature(cmd)
                ' The flag is set on this view model here and, below, on the execution-order entry
                ' with this feature's ID, so both views show the feature as written.
                IsAlreadyPresentInPP = True
                If vmInExecutionOrder IsNot Nothing Then
                    ' The lookup uses this feature's ID, so the entry for the written feature is
                    ' the one marked present.
                    Dim vmFound As ViewModel_FeatureAndOperation = vmInExecutionOrder.FindByID(ID)
                    If vmFound IsNot Nothing Then
                        vmFound.IsAlreadyPresentInPP = True
                    End If
                End If
            End If
        Catch ex As Exception
            Dim methodName As String = $"{ConstClassName} - {NameOf(Command_WriteCSVFeatureToPCD)}()"
            CustomMessageBox.Show(ex.Message, methodName, MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
    End Sub


    ''' <summary>
    ''' Does nothing when there is no PCD connection or no active part program. Otherwise it finds
    ''' the command with this feature's ID, scrolls it into view and makes it both start and end of
    ''' the execution block. If no command has that ID, nothing happens.
    ''' </summary>
    Private Sub SetExecutionBlockForFeature(obj As Object)
        Try
            If VM_PCD Is Nothing OrElse VM_PCD.PCD Is Nothing OrElse VM_PCD.PCD.ActivePartProgram Is Nothing Then
                Return
            End If
            Dim cmds As Commands = VM_PCD.PCD.ActivePartProgram.Commands
            ' The part program is reached through the Parent of its Commands collection and
            ' wrapped, because SetExecutionBlock is called on the wrapper.
            Dim pp As PartProgram = cmds.Parent
            Dim ppWrapper As New ClsPPWrapper(pp)
            Dim cmd As Command = Nothing
            Dim cmdWrapper As ClsCommandWrapper = Nothing
            cmd = cmds.Item(ID)
            If cmd IsNot Nothing Then
                cmdWrapper = New ClsCommandWrapper(cmd, Nothing)
                cmdWrapper.Uid.ScrollCommandIntoViewAndPositionCursorBehindIt()
                ppWrapper.SetExecutionBlock(cmdWrapper, cmdWrapper)
            End If
        Catch ex As Exception
            Dim methodName As String = $"{ConstClassName} - {NameOf(Command_WriteCSVFeatureToPCD)}()"
            CustomMessageBox.Show(ex.Message, methodName, MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
    End Sub


    ''' <summary>
    ''' Enabled only after the feature has been written or assigned from the part program, since
    ''' SetExecutionBlockForFeature needs a command with this ID.
    ''' </summary>
    Private Function CanSetExecutionBlock() As Boolean
        Return IsAlreadyPresentInPP
    End Function


    ''' <summary>
    ''' The parameter must be a ViewModel_CSVFeature. If the part program already holds a command
    ''' with its ID, the feature is only marked present and nothing is written, which prevents a
    ''' duplicate.
    ''' </summary>
    Private Sub WriteAutoFeatureFromButton(obj As Object)
        Try
            Dim cmds As Commands = VM_PCD.PCD.ActivePartProgram.Commands
            Dim cmd As Command = Nothing
            Dim vmFeature As ViewModel_CSVFeature = TryCast(obj, ViewModel_CSVFeature)
            If vmFeature Is Nothing Then
                Return
            End If
            If cmds.Item(vmFeature.ID) IsNot Nothing Then
                vmFeature.IsAlreadyPresentInPP = True
                Return
            End If
            If vmFeature.CSVFeature IsNot Nothing Then
                ' The anchor comes from PositionCursor.BasedOnSettings with the feature's CSV
                ' settings; when it returns Nothing, no IPD import and no write happen.
                cmd = PositionCursor.BasedOnSettings(cmds, vmFeature.CSVFeature.CSVSettings, PositionCursor.ENUM_FOR.Feature)
            End If
            If cmd IsNot Nothing Then
                Dim ipdFileName As String = VM_CSVFeatures.VM_CSVSettings.IPDFileName
                Dim ipdResult As IPDDefaults.ENUM_IPDFILE = IPDDefaults.ImportIPDFileAndManageAllConditions(VM_CSVFeatures.CSVFeatures.IPDDefaults, ipdFileName, Avalon_Window.WindowTitle)
                If ipdResult = IPDDefaults.ENUM_IPDFILE.Cancel Then
                    Return
                End If
                ' Only the auto feature is written here, unlike WriteCSVFeatureToPCD, which also
                ' writes moves and the probe first.
                Call New ClsWritePCDCommandsFromCSVFeature(CSVFeature, New BackgroundWorker()).Schreibe_AutoFeature(cmd)
                If vmFeature IsNot Nothing Then
                    vmFeature.IsAlreadyPresentInPP = True
                End If
            End If
        Catch ex As Exception
            Dim methodName As String = $"{ConstClassName} - {NameOf(Command_WriteTieflochbohrungFromButton)}()"
            CustomMessageBox.Show(ex.Message, methodName, MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
    End Sub


    ''' <summary>
    ''' Uses the same parameter check, duplicate guard and positioning as
    ''' WriteAutoFeatureFromButton, but writes the probe before the auto feature.
    ''' </summary>
    Private Sub WriteTieflochbohrungFromButton(obj As Object)
        Try
            Dim cmds As Commands = VM_PCD.PCD.ActivePartProgram.Commands
            Dim cmd As Command = Nothing
            Dim vmFeature As ViewModel_CSVFeature = TryCast(obj, ViewModel_CSVFeature)
            If vmFeature Is Nothing Then
                Return
            End If
            If cmds.Item(vmFeature.ID) IsNot Nothing Then
                vmFeature.IsAlreadyPresentInPP = True
                Return
            End If
            If vmFeature.CSVFeature IsNot Nothing Then
                cmd = PositionCursor.BasedOnSettings(cmds, vmFeature.CSVFeature.CSVSettings, PositionCursor.ENUM_FOR.Feature)
            End If
            If cmd IsNot Nothing Then
                Dim ipdFileName As String = VM_CSVFeatures.VM_CSVSettings.IPDFileName
                Dim ipdResult As IPDDefaults.ENUM_IPDFILE = IPDDefaults.ImportIPDFileAndManageAllConditions(VM_CSVFeatures.CSVFeatures.IPDDefaults, ipdFileName, Avalon_Window.WindowTitle)
                If ipdResult = IPDDefaults.ENUM_IPDFILE.Cancel Then
                    Return
                End If
                Dim writer As New ClsWritePCDCommandsFromCSVFeature(CSVFeature, New BackgroundWorker())
                writer.Schreibe_Taster(cmd, 2, CSVFeature.CSVSettings.InkrementB)
                writer.Schreibe_AutoFeature(cmd)
                ' A dimension is added after the auto feature only when CreateDimensions is set in
                ' the feature's CSV settings.
                If CSVFeature.CSVSettings.CreateDimensions Then
                    writer.SchreibeMerkmal.MessbareTieflochbohrungNorralor(cmd)
                End If
                If vmFeature IsNot Nothing Then
                    vmFeature.IsAlreadyPresentInPP = True
                End If
            End If
        Catch ex As Exception
            Dim methodName As String = $"{ConstClassName} - {NameOf(Command_WriteTieflochbohrungFromButton)}()"
            CustomMessageBox.Show(ex.Message, methodName, MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
    End Sub

#End Region 'Commands


#Region "Methods"


    ''' <summary>
    ''' Returns True when it runs through, including when the dialog is cancelled or nothing is
    ''' selected; it returns False only after an exception has been shown.
    ''' </summary>
    Public Async Function Assign_MesspunktFromPP() As Task(Of Boolean)
        Dim methodName As String = $"{ConstClassName} - {NameOf(Assign_MesspunktFromPP)}"
        Try
            ' The read is awaited, so the dialog opens only once the command list has been filled.
            If VM_CSVFeatures.VM_PCDCommands.Count = 0 Then
                ' VM_PCDCommands is not yet built, because program is still reading PP and collecting feature. Build it now:

                Await VM_CSVFeatures.EinlesenMessprogramm.ReadAttachPPsAndCollectFeaturesAsync(VM_CSVFeatures, False, Nothing)

            End If
            Dim vmPCDCommands As ViewModel_PCDCommands = VM_CSVFeatures.VM_PCDCommands
            Dim res = s_windowService.ShowDialogWithResult(Of Window_PCDCommands)(
                Function() New Window_PCDCommands(vmPCDCommands), Nothing)


            If res = True Then
                Dim vmpcd As ViewModel_PCDCommand = VM_CSVFeatures.VM_PCDCommands.SelectedItem
                If vmpcd IsNot Nothing Then
                    ' Taking the chosen command's ID ties this feature to that command, so later
                    ' lookups by ID reach it, among them the one in SetExecutionBlockForFeature.
                    ' The attach list is reduced to the chosen command's single entry.
                    ID = vmpcd.ID
                    VM_AttachPPs.Clear()
                    VM_AttachPPs.Add(vmpcd.VM_AttachPP)

                    ToolKitID = vmpcd.ToolKitID

                    ' Marking the feature present enables CanSetExecutionBlock and disables
                    ' CanWriteCSVFeatureToPCD. Create_IDFullName and the Funktionsmass writability
                    ' check run only after ID and ToolKitID have been replaced.
                    IsAlreadyPresentInPP = True
                    IsSelectableByUser = True
                    Create_IDFullName()

                    VM_Funktionsmass.Verify_IsWritable()
                End If
            End If
            Return True
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, methodName, MessageBoxButton.OK, MessageBoxImage.Exclamation)
            Return False
        End Try

    End Function

#End Region 'Methods


End Class

''' <summary>
''' Event data that carries one CSV feature view model through its Feature property; the property
''' can also be changed after construction.
''' </summary>
Public Class IsChangeCSVFeaturePresenterEventArgs
    Inherits EventArgs
    Public Property Feature As IViewModel_CSVFeature

    Public Sub New(feature As IViewModel_CSVFeature)
        Me.Feature = feature
    End Sub

End Class
End Namespace 'CSVToPCDConverter_NS.ViewModel
