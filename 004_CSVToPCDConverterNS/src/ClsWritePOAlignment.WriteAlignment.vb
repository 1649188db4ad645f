' Writes alignment features into a part program through a connected measurement session, driving
' the status bar, cursor and feature view models around the write. A single async method checks
' the session and the program state, marks the alignment features for writing, and runs a
' verification pass whose operation depends on the chosen write mode. It then hands a progress
' reporter and a cancellation token to PerformAlignmentWriteOperationsAsync. Each progress report
' numbers the written feature, and that number is later used to sort the alignment list. The
' Finally block restores the UI state on every exit path, including early exits and failures.
Imports System.Threading
Imports System.ComponentModel
Imports System.Windows
Imports PCDLRN
Imports CommunityToolkit.Mvvm.Input
Imports Microsoft.Win32
Imports CSVConverter.Common
Imports Common.WriteToPCD
Imports Common.PCDCmdBuilder
Imports Common.PCDConnect
Imports CommunityToolkit.Mvvm.ComponentModel
Imports CSVToPCDConverter_NS.ViewModel
Imports Common.LambdaExpressionBuilder
Imports CSVConverter.DataAccessFromXMLFile
Imports Common.Math
Imports System.Runtime.InteropServices
Imports Common.BasisKlassen
Imports Common.Presentation
Imports CSVConverter.Viewmodel
Imports CSVToPCDConverter_NS.ViewModel.Services
Imports System.Runtime.CompilerServices
Imports System.Threading.Tasks
Imports System.Diagnostics.CodeAnalysis
Imports Common.MeasuredFeatures.Model
Imports CSVToPCDConverter_NS.ViewModel.MeasuredFeatures

Partial Public Class ClsWritePOAlignment
    Inherits ClsWritePO

#Region "Properties"

#End Region ' Properties

#Region "Fields"
#End Region 'Fields

#Region "Public Methods"

#Region "Enable Write to PCD-Program"

    ''' <summary>
    ''' Writes the alignment features into the part program
    ''' </summary>
    Public Async Function WriteAlignmentAsync(ByVal einstellpunkteSchreiben As CSVConverter.Common.ENUM_EINSTELLPUNKTE_SCHREIBEN) As Task


        ' Used as the dialog caption when an unexpected exception is shown in the Catch block.
        Dim methodName = $"{ConstClassName} - {NameOf(WriteAlignmentAsync)}()"
        ' Paired with the ASYNC_END entry, which is only reached when the whole run completes
        ' without an exception.
        LogAsync($"ASYNC_START", $"WriteAlignment", $"{NameOf(WriteAlignmentAsync)}")
        Try

            ' If the session, program or command collection cannot be initialised, the cursor is
            ' reset and the method returns; the Finally block still runs on this exit.
            If Not WritePCDCommands.InitializePCD(i_PCD, i_Pp, i_Cmds, CSVFeaturesPresenter) Then
                s_cursorService.SetDefault(CSVFeaturesPresenter.VM_MainWindow)
                Exit Function
            End If

            ' These fields are shared with the rest of the partial class, so they must be set
            ' before any of its write or progress code runs.
            i_VM_Workspace = CSVFeaturesPresenter.VM_AvalonWorkspace
            i_VM_MainWindow = CSVFeaturesPresenter.VM_MainWindow
            i_VM_StatusBar = i_VM_MainWindow.VM_StatusBar
            '#20.02.26
            i_VM_AlignmentFeatures = CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.VM_AlignmentFeatures
            '#22.02.26
            i_EinstellpunkteSchreiben = einstellpunkteSchreiben
            '#27.02.26
            IsZeigeRMEASDialog = CSVFeaturesPresenter.VM_CSVSettingsTELRILIN.IsZeigeRMEASDialog

            'Create "fresh" CancellationTokenSource and get CancellationToken st. Cancel is possible 
            'in case of long duration of code below the Task-Call
            _cancellationTokenSource = New CancellationTokenSource()
            ' A new source on each call means a cancellation from an earlier run does not carry
            ' over, and other code can cancel this run through the field.
            Dim cancellationToken As CancellationToken = _cancellationTokenSource.Token


            ' Progress(Of T) is created on the UI thread, so the callback below runs there and may
            ' touch view-model properties directly.
            Dim progress As New Progress(Of ClsStatusBarInfo)(
                            Sub(StatusBarInfo)
                                ' The counter goes up once per report, so it gives the write
                                ' order; for example, if it starts at 0, the third reported
                                ' feature gets IndexInPP = 3.
                                iFeatureCount += 1
                                i_VM_StatusBar.Hauptaktivität.Visibility = Visibility.Visible
                                i_VM_StatusBar.Hauptaktivität.Text = StatusBarInfo.Message
                                i_VM_StatusBar.Progress.Text = $"{StatusBarInfo.Value}%"
                                ' Feature markieren, für VM_AlignmentFeatures.IndexInPP
                                If StatusBarInfo.AnyKindOfObject IsNot Nothing Then
                                    ' Only reports that carry a feature view model mark that
                                    ' feature as present in the program and clear its write flag;
                                    ' other reports just update the status bar.
                                    Dim oVM_Feature = TryCast(StatusBarInfo.AnyKindOfObject, CSVToPCDConverter_NS.ViewModel.ViewModel_FeatureAndOperation)
                                    If oVM_Feature IsNot Nothing Then
                                        oVM_Feature.IsVectorPointAlreadyPresentInPP = True
                                        oVM_Feature.IsMarkedForWriteIt = False
                                        oVM_Feature.IndexInPP = iFeatureCount
                                    End If
                                End If
                                i_VM_StatusBar.ProgressBar.Visibility = Visibility.Visible
                                i_VM_StatusBar.ProgressBar.Value = StatusBarInfo.Value
                            End Sub)

            ' Awaited so that the busy cursor and a zeroed progress bar are visible before
            ' verification and writing start.
            Await s_uiDispatcherService.InvokeAsync(
                            Sub()
                                s_cursorService.SetBusy(CSVFeaturesPresenter.VM_MainWindow)
                                i_VM_StatusBar.ProgressBar.Visibility = Visibility.Visible
                                i_VM_StatusBar.ProgressBar.Value = 0
                                i_VM_StatusBar.Progress.Visibility = Visibility.Visible
                            End Sub)

            '#25.11.25
            i_VM_Workspace.IsWriteFromXYZCADLabelEnabled = False

            ' Every alignment feature that has a matching ID in the execution-order list is
            ' flagged for writing; IDs with no match are skipped.
            For Each oVM_Feature_AlignFeature In i_VM_AlignmentFeatures
                Dim oVM_FeatureAndOperation = CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.FindByID(oVM_Feature_AlignFeature.ID)
                If oVM_FeatureAndOperation IsNot Nothing Then
                    oVM_FeatureAndOperation.IsMarkedForWriteIt = True
                End If
            Next

            'Check, if already an "WKS" command exists
#Enable Warning BC42016
            ' Both conditions are evaluated here. In add-new mode, the command after the existing
            ' "WKS" command is inspected, and a type of 12 stops the run with a localized error.
            If i_Cmds.Item("WKS") IsNot Nothing _
                And i_EinstellpunkteSchreiben = ENUM_EINSTELLPUNKTE_SCHREIBEN.EINSTELLPUNKTE_SCHREIBEN_NEU_HINZUFUEGEN Then
                i_Cmd = i_Cmds.Item("WKS")
                i_Cmd.Next()
                If i_Cmd.Type = 12 Then
                    s_dialogService.ShowError(s_localizationService.GetString("MessageBox_Text_RPSAlignmentExists"),
                                              s_localizationService.GetString("MessageBox_Caption_RPSAlignmentExists"))
                    s_cursorService.SetDefault(CSVFeaturesPresenter.VM_MainWindow)
                    Exit Function
                End If
            End If

            ' An empty alignment list only blocks add-new mode; the other modes go on to
            ' verification with no alignment features.
            If (i_VM_AlignmentFeatures.Count = 0) _
                    AndAlso i_EinstellpunkteSchreiben = ENUM_EINSTELLPUNKTE_SCHREIBEN.EINSTELLPUNKTE_SCHREIBEN_NEU_HINZUFUEGEN Then

                s_dialogService.ShowError("VM_AlignmentFeatures.Count = 0", "WriteAlignmentAsync")
                s_cursorService.SetDefault(CSVFeaturesPresenter.VM_MainWindow)
                Exit Function

            End If

            Dim verifyAll = CSVFeaturesPresenter.VerifyAll

            ' Outside add-new mode, verification runs as a write-alignment operation; in add-new
            ' mode it runs as a full verification. Both modes pass the collection view's current
            ' items, in view order, as a list.
            If i_EinstellpunkteSchreiben <> ENUM_EINSTELLPUNKTE_SCHREIBEN.EINSTELLPUNKTE_SCHREIBEN_NEU_HINZUFUEGEN Then
                Await verifyAll.VerifyAll_FromTaskAsync(CSVFeaturesPresenter,
                                              CSVFeaturesPresenter.
                                                  VM_FeaturesAndOperationsInExecutionOrder.
                                                  CollectionView_FeatureAndOperation.Cast(Of ViewModel_FeatureAndOperation).
                                                  ToList,
                                              ENUM_OPERATION.OPERATION_WRITE_ALIGNMENT, False,
                                              cancellationToken)
            Else
                Await verifyAll.VerifyAll_FromTaskAsync(CSVFeaturesPresenter,
                                              CSVFeaturesPresenter.
                                                  VM_FeaturesAndOperationsInExecutionOrder.
                                                  CollectionView_FeatureAndOperation.Cast(Of ViewModel_FeatureAndOperation).
                                                  ToList,
                                              ENUM_OPERATION.VERIFY_ALL, False,
                                              cancellationToken)
            End If

            ' Hides the application during the write when the setting asks for it; the Finally
            ' block makes it visible again.
            If CSVFeaturesPresenter.VM_CSVSettings.IsPCDVisible = False Then
                i_PCD.Visible = False
            End If

            ' A cancellation through the token surfaces as OperationCanceledException and is
            ' handled by the first Catch.
            Await PerformAlignmentWriteOperationsAsync(progress, cancellationToken)

            i_VM_StatusBar.Hauptaktivität.Text = s_localizationService.GetString("Activity_Ready")

            ' Cleared on every successful run, while the written-alignment flag below is set only
            ' in add-new mode.
            CSVFeaturesPresenter.IsIterativeWKSAlignmentNotPresent = False
            If i_EinstellpunkteSchreiben = ENUM_EINSTELLPUNKTE_SCHREIBEN.EINSTELLPUNKTE_SCHREIBEN_NEU_HINZUFUEGEN Then
                CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.VM_AlignmentFeatures.IsPOWrittenAlignmentPresent = True
            End If
            '#28.02.26
            CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.UpdateAll_ListCollectionViews()
            ' The views are refreshed first, and then the alignment list is sorted by IndexInPP so
            ' it shows the order in which the progress callback numbered the features.
            With i_VM_AlignmentFeatures.AlignmentFeaturesListCollectionView
                .SortDescriptions.Clear()
                '#24.02.26
                .SortDescriptions.Add(New SortDescription("IndexInPP", ListSortDirection.Ascending))
            End With

            LogAsync($"ASYNC_END", $"WriteAlignment", $"{NameOf(WriteAlignmentAsync)}")

        Catch ex_OperationCanceled As OperationCanceledException
            ' A cancellation is only logged and shows no dialog; any other exception is shown with
            ' its message.
            LogAsync($"INFO", "Operation cancelled by user", $"{NameOf(WriteAlignmentAsync)}")
        Catch ex As Exception
            s_dialogService.ShowError(ex.Message, methodName)
        Finally
            ' Runs on every exit path, so the progress bar, cursor and application visibility are
            ' restored even after an early return or an error.
            i_VM_StatusBar.ProgressBar.Visibility = Visibility.Hidden
            i_VM_StatusBar.Progress.Text = String.Empty
            s_cursorService.SetDefault(i_VM_MainWindow)
            ' Guarded because initialisation may have failed before the object was created.
            If i_PCD IsNot Nothing Then
                i_PCD.Visible = True
            End If
            'IsZeigeRMEASDialog
            CSVFeaturesPresenter.VM_CSVSettingsTELRILIN.IsZeigeRMEASDialog = IsZeigeRMEASDialog

            '#25.11.25
            i_VM_Workspace.IsWriteFromXYZCADLabelEnabled = False


        End Try
    End Function

#End Region ' Enable Write to PCD-Program

#End Region 'Methods

End Class
