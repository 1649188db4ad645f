' Handles the converter's commands for importing inspection plan and product structure XML files,
' importing embedded inspection files, building and showing the feature-and-operation view, and
' exporting. Several import handlers are thin wrappers: they set IsBusy, switch
' CreatePresentersMode to NO, run another command, and log the elapsed time into TimeItTakesList.
' The steps must run in order: import fills CSVFeatures, then the create command builds
' VM_FeaturesAndOperationsInExecutionOrder from it, and then the show command adds that view to
' the workspace. The export handlers copy that view's items into VM_ItemsToExport before the
' background export runs. Option Compare Text makes the plain = and <> string comparisons here
' case-insensitive.
Option Compare Text

Imports System.ComponentModel  'has to be added for the ICollectionView
Imports System.Diagnostics
Imports System.IO
Imports Common.BasisKlassen
Imports Common.BasisKlassen.DateHelper
Imports System.Globalization
Imports System.Windows.Input

Imports Common.BasisKlassen.CBase
Imports Common.BasisKlassen.CBaseStatus
Imports Common.CommonEnumerations
Imports System.Windows
Imports Common.PCDInfo
Imports Common.PCDWrapper
Imports Common.Presentation.ViewModel
Imports Common.BMWExportIpp
Imports Common.BMWExportIpp.Enumerations
Imports System.Windows.Media.Animation
Imports IppDMSServiceLibrary
Imports Common.WriteToPCD
Imports Common.MeasuredFeatures
Imports Common.BasisKlassen.ClsHelper
Imports Common.ProcessINSFile.ModGlobalDeclaration
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.Helper

Namespace ViewModel

    ''' <summary>
    ''' ViewModel of the CSV features
    ''' </summary>
    Partial Public Class ViewModel_CSVFeatures
        Inherits ViewModelBaseCommon


        'To get access to the services for dialog, and the possibility to read and write files


    #Region "Commands IPPDms"

        ''' <summary>
        ''' Opens one product structure XML file through the file dialog, starting in the last used
        ''' folder. It imports the file and then records the chosen paths so that the recent-import
        ''' command can use them again.
        ''' </summary>
        Private Sub OnExecute_ImportIppDMSProductStructure()
            Dim sMethodeName As String = String.Format(CultureInfo.CurrentCulture,
                                                       "{0} - {1}",
                                                       ConstClassName,
                                                       "Command_ImportIppDMSProductStructure")

            Try
                ' The import stops silently, with no message, whenever the embedded-comment import
                ' command cannot run, so this dialog depends on that command's state.
                If AccessTheInspectionFilesComment.Command_ImportFeaturesFromCommentCommand.CanExecute(Nothing) = False Then
                    Return
                End If

                ' InitialDirectory stays Nothing when no folder was saved or the saved folder no
                ' longer exists, and the dialog then picks its own start location.
                Dim initialDirectoryIppDMS As DirectoryInfo = Nothing
                If My.Settings.sLastSelectedIppDmsFileDirectory <> String.Empty Then
                    Dim LastSelectedIppDmsFileDirectory As New DirectoryInfo(My.Settings.sLastSelectedIppDmsFileDirectory)
                    If LastSelectedIppDmsFileDirectory.Exists Then
                        initialDirectoryIppDMS = LastSelectedIppDmsFileDirectory
                    End If
                End If


                Dim paths As IReadOnlyList(Of FileInfo) = s_fileDialogService.PickOpenFiles(New Services.FileDialogOptions With {
                                                                                                .Title = Localize.Dialog.XmlFileTitle,
                                                                                                .InitialDirectory = initialDirectoryIppDMS,
                                                                                                .DefaultExtension = "xml",
                                                                                                .LegacyFilter = Localize.Dialog.XmlFileFilter,
                                                                                                .EnsureFileExists = True,
                                                                                                .Multiselect = False
                                                                                            })

                ' A cancelled dialog gives an empty list, so nothing is saved or imported.
                If paths.Count > 0 Then
                    ' The folder is saved before the import, so it is remembered even when
                    ' ImportProductStructure throws.
                    My.Settings.sLastSelectedIppDmsFileDirectory = paths(0).DirectoryName
                    My.Settings.Save()
                    ' Only the first path is imported, while the loop below still records every
                    ' returned path.
                    ImportIppDms.ImportProductStructure(paths(0).FullName)

                    Dim pathNameList As New List(Of String)
                    For Each fileInfo As FileInfo In paths
                        pathNameList.Add(fileInfo.FullName)
                    Next

                    ' Writing this list is what makes IsExecuteImportRecentIppMDSPossible return
                    ' True later.
                    VM_CSVSettings.ImportedIppDmsFileList = pathNameList
                End If

            Catch ex As Exception
                s_dialogService.ShowError(ex.Message, sMethodeName)
            End Try
        End Sub

        ''' <summary>
        ''' Opens a pane with the matrix of the part program's current alignment. It wraps the
        ''' PCDLRN alignment command, takes the first alignment wrapper, and adds a matrix presenter
        ''' to the workspace file list.
        ''' </summary>
        Private Sub OnExecute_ShowAlignmentInformation()

            Dim sMethodeName_ShowAlignmentMatrix As String = String.Format(CultureInfo.CurrentCulture,
                                                                            "{0} - {1}",
                                                                            ConstClassName,
                                                                            "Command_ShowAlignmentInformation")
            Try
                ' With no PCD view model, or a part program that cannot be accessed, the method
                ' returns without any message.
                If (VM_PCD Is Nothing) Then
                    Return
                End If

                If VM_PCD.IsPPAccessible = False Then
                    Return
                End If

                Dim CurrentAlignmentCommand As PCDLRN.Command = VM_PCD.ActivePartProgramm.Commands.CurrentAlignment
                ' FirstOrDefault picks the first alignment command inside the wrapped current
                ' alignment, and any others are not shown.
                Dim currentaliwrap As ClsAlignmentCommandWrapper = New ClsCommandWrapper(CurrentAlignmentCommand, Nothing).WAlignment.WAlignCommands.FirstOrDefault
                Dim alignmentsMatrixPresenter As ClsAlignmentMatrixPanePresenter = New ClsAlignmentMatrixPanePresenter(Me, currentaliwrap, currentaliwrap.ID)
                ' Adding the presenter to _files is what makes it appear as a workspace pane.
                VM_AvalonWorkspace._files.Add(alignmentsMatrixPresenter)

            Catch ex As Exception
                s_dialogService.ShowError(ex.Message, sMethodeName_ShowAlignmentMatrix)
            End Try
        End Sub


        'Write the inspection files from the comment to the folder containing the PPM and update ipp_uid, ipe_uid, and plane files with the information in the comment
        Private Sub OnExecute_WriteImbbededInspectionFiles()
            Dim sMethodeName As String = String.Format("{0} - {1}",
                                                       ConstClassName,
                                                       "Command_WriteImbeddedInspectionFiles")
            Try
                ' A new instance replaces the stored one on every write, and the embedded import
                ' and its type check read this new instance.
                AccessTheInspectionFilesComment = New ClsAccessTheInspectionFilesCommentCommand(Me)
                ' This writes the inspection files held in the part program comment to disk, using
                ' the instance created just above.
                AccessTheInspectionFilesComment.WriteImbeddedInspectionFilesToFolder()

            Catch ex As Exception
                s_dialogService.ShowError(ex.Message, sMethodeName)
            End Try
        End Sub


        'True If the active partprogram contains an imbeddded file
        Private Function OnCanExecute_ImportEmbedded() As Boolean
            ' This is reset first so that every False result also leaves IsImportImbeddedPossible
            ' False. The method runs on each command requery, so this property change happens
            ' whenever the command state is checked, not only on import.
            IsImportImbeddedPossible = False
            ' AndAlso short-circuits from left to right, so each later member access runs only
            ' after the earlier checks have shown its parent is not Nothing. The last test asks
            ' whether the commands contain the inspection-file comment.
            If (VM_PCD IsNot Nothing) AndAlso (VM_PCD.IsPPAccessible) AndAlso (VM_PCD.PCD IsNot Nothing) AndAlso (VM_PCD.PCD.ActivePartProgram IsNot Nothing) AndAlso
                (ClsGiveMe.InspectionFileCommentFromMR(VM_PCD.PCD.ActivePartProgram.Commands) IsNot Nothing) Then
                IsImportImbeddedPossible = True
                Return True
            End If
            Return False
        End Function
        ''' <summary>
        ''' Runs the embedded import without creating presenters, and times it. The timing entry is
        ''' added only on success, because an exception skips straight to the Catch.
        ''' </summary>
        Private Sub OnClickExecute_ImportEmbedded()
            Dim sMethodeName As String = String.Format("{0} - {1}",
                                                       ConstClassName,
                                                       "Command_ImportImbedded")
            Try
                ' IsBusy makes NoIsBusy return False, so the command is disabled while it runs.
                IsBusy = True
                Dim startDateTime As DateTime = Now
                Dim timeitTakes As New ClsTimeItTakes With {
                    .Operation = "Command_ImportImbedded",
                    .StartAt = GetFormattedTime()
                }
                Trace.WriteLine(sMethodeName)
                ' This must be set before Execute so that the wrapped import reads the NO mode.
                CreatePresentersMode = ENUM_CREATE_PRESENTERS.NO
                Command_ImportImbedded.Execute(Nothing)
                timeitTakes.EndAt = GetFormattedTime()
                timeitTakes.TimeItTake = GetFormattedTimeSpan(startDateTime)
                TimeItTakesList.Add(timeitTakes)
                IsBusy = False
            Catch ex As Exception
                IsBusy = False
                s_dialogService.ShowError(ex.Message, sMethodeName)
            End Try
        End Sub
        ''' <summary>
        ''' Returns False while any busy-flagged operation runs. Otherwise it returns whatever the
        ''' embedded import command's own CanExecute reports.
        ''' </summary>
        Private Function NoIsBusy() As Boolean
            If IsBusy = True Then
                Return False
            Else
                Return Command_ImportImbedded.CanExecute(Nothing)
            End If
        End Function

        ''' <summary>
        ''' Import of the InspectionAndProductSttructure files
        ''' Does not create presenter or draws anything in PCD.
        ''' You need to import all files beforehand
        ''' </summary>
        Private Sub OnClickExecute_ImportIppDms()
            Dim sMethodeName As String = String.Format("{0} - {1}",
                                                       ConstClassName,
                                                       "Command_ImportIppDms")
            Try
                Trace.WriteLine(sMethodeName)
                Dim initialDirectoryIppDMS As DirectoryInfo = Nothing
                If My.Settings.sLastSelectedIppDmsFileDirectory <> String.Empty Then
                    Dim LastSelectedIppDmsFileDirectory As New DirectoryInfo(My.Settings.sLastSelectedIppDmsFileDirectory)
                    If LastSelectedIppDmsFileDirectory.Exists Then
                        initialDirectoryIppDMS = LastSelectedIppDmsFileDirectory
                    End If
                End If

                ' The dialog options match those of OnExecute_ImportIppDMSProductStructure, so
                ' both share the saved last folder.
                Dim paths As IReadOnlyList(Of FileInfo) = s_fileDialogService.PickOpenFiles(New Services.FileDialogOptions With {
                                                                                            .Title = Localize.Dialog.XmlFileTitle,
                                                                                            .InitialDirectory = initialDirectoryIppDMS,
                                                                                            .DefaultExtension = "xml",
                                                                                            .LegacyFilter = Localize.Dialog.XmlFileFilter,
                                                                                            .EnsureFileExists = True,
                                                                                            .Multiselect = False
                                                                                            })

                ' A cancelled dialog leaves m_AllCSVFeatures and the recorded file list unchanged,
                ' because the reset happens only inside this block.
                If paths.Count > 0 Then
                    Dim fileInfo As FileInfo = paths(0)
                    ' The reset also happens when the file name later fails both checks and the
                    ' exception is thrown.
                    m_AllCSVFeatures = New ClsCSVFeatures 'reset CSVFeatures, so that there will be no probably orphaned Feature commands persist in PCDMIS.

                    ' Only the file name is tested, ignoring case, so "part_PLAN.xml" selects this
                    ' branch and the folder name plays no part. "_plan" wins over "_structure"
                    ' when both occur.
                    If fileInfo.Name.IndexOf("_plan", StringComparison.OrdinalIgnoreCase) >= 0 Then
                        'the import of a product structure is necessary, unless reloaded inspection plan form last converrter session
                        ImportIppDms.ProductStructureUpdateCommentMode = ImportIppDms.GetProductStructureFileStatus(paths.Select(Function(f) f.FullName).ToList)
                        ' When no product structure file is found, the method returns without a
                        ' message and without recording the selected path.
                        If ImportIppDms.ProductStructureUpdateCommentMode = ClsImportIppDms.ENUM_PRODUCT_STRUCTURE.NOT_FOUND Then
                            Return
                        End If
                        ' The product structure found by the status check is imported before the
                        ' plan file, so the plan import can rely on it.
                        ImportIppDms.ImportProductStructure(ImportIppDms.FIProductStructure.FullName)

                        ' The plan is read with the colFeatures_For_EachOF_ColOperation operation
                        ' and Nothing as its last argument.
                        ImportIppDms.ImportTheIppDmsFileAsync(fileInfo.FullName, ENUM_OPERATION.colFeatures_For_EachOF_ColOperation, Nothing)

                    ElseIf fileInfo.Name.IndexOf("_structure", StringComparison.OrdinalIgnoreCase) >= 0 Then
                        ImportIppDms.ImportProductStructure(fileInfo.FullName)
                    Else
                        ' This exception reaches the Catch below and is shown as an error dialog
                        ' titled with Command_ImportIppDms.
                        Throw New Exception("Filename must contain substring '_plan' or '_structure'")
                    End If

                    Dim pathNameList As New List(Of String)
                    ' This loop reuses the fileInfo local declared above, so after the loop it
                    ' holds the last returned path.
                    For Each fileInfo In paths
                        pathNameList.Add(fileInfo.FullName)
                    Next

                    VM_CSVSettings.ImportedIppDmsFileList = pathNameList
                End If

            Catch ex As Exception
                s_dialogService.ShowError(ex.Message, sMethodeName)
            End Try
        End Sub

        ''' <summary>
        ''' Asks the feature-and-operation view model to refresh all of its list collection views.
        ''' Any error is shown in a dialog.
        ''' </summary>
        Private Sub OnClickExecute_UpdateListCollectionView()
            Dim sMethodeName As String = String.Format("{0} - {1}",
                                                       ConstClassName,
                                                       "Command_UpdateListCollectionView")
            Try
                VM_FeaturesAndOperationsInExecutionOrder.UpdateAll_ListCollectionViews()

            Catch ex As Exception
                s_dialogService.ShowError(ex.Message, sMethodeName)
            End Try
        End Sub
        ''' <summary>
        ''' Enables the refresh only in the workspace's performance view and only when the
        ''' feature-and-operation view exists and holds at least one entry.
        ''' </summary>
        Private Function CanExecute_UpdateListCollectionView() As Boolean

            If VM_AvalonWorkspace.IsPerformanceView = False Then
                Return False
            End If

            If (VM_FeaturesAndOperationsInExecutionOrder IsNot Nothing) AndAlso (VM_FeaturesAndOperationsInExecutionOrder.Count > 0) Then
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Import of the CSV_Features from the InspectionAndProductSttructure files
        ''' Does not create presenter or draws anything in PCD.
        ''' This is done in the step before when the ipp_dms files are imported.
        ''' </summary>
        Private Sub OnClickExecute_ImportIppDmsCSVFeaturesOnly()
            ' Runs Command_ImportIppDms with presenter creation turned off, and times it the same
            ' way as the embedded import.
            Dim sMethodeName As String = String.Format("{0} - {1}",
                                                       ConstClassName,
                                                       "Command_ImportIppDmsCSVFeaturesOnly")
            Try
                Trace.WriteLine(sMethodeName)
                IsBusy = True

                Dim startDateTime As DateTime = Now
                Dim timeitTakes As New ClsTimeItTakes With {
                    .Operation = "Command_ImportIppDmsCSVFeaturesOnly",
                    .StartAt = GetFormattedTime()
                }

                CreatePresentersMode = ENUM_CREATE_PRESENTERS.NO
                ' Execute runs the file dialog handler directly. The enabled state of this wrapper
                ' comes from OnCanExecuteImportCSVFeaturesOnly, which delegates to the same
                ' command.
                Command_ImportIppDms.Execute(Nothing)

                timeitTakes.EndAt = GetFormattedTime()
                timeitTakes.TimeItTake = GetFormattedTimeSpan(startDateTime)
                TimeItTakesList.Add(timeitTakes)

                IsBusy = False
            Catch ex As Exception
                IsBusy = False
                s_dialogService.ShowError(ex.Message, sMethodeName)
            End Try
        End Sub
        Private Function OnCanExecuteImportCSVFeaturesOnly() As Boolean
            Return Command_ImportIppDms.CanExecute(Nothing)
        End Function

        ''' <summary>
        ''' Imports again the file list saved by the last dialog import, without showing a dialog.
        ''' </summary>
        Private Sub OnClickExecute_ImportRecentIppDMS()
            Dim sMethodeName As String = String.Format("{0} - {1}",
                                                       ConstClassName,
                                                       "Command_ImportImbedded")
            Try
                Trace.WriteLine(sMethodeName)
                ' The list passed here is read from VM_CSVSettingsTELRILIN.SettingsPresenter.
                ' IsExecuteImportRecentIppMDSPossible checks VM_CSVSettings instead.
                ImportIppPlanAndIppProductStructureAsync(VM_CSVSettingsTELRILIN.SettingsPresenter.ImportedIppDmsFileList)

            Catch ex As Exception
                s_dialogService.ShowError(ex.Message, sMethodeName)
            End Try
        End Sub
        ''' <summary>
        ''' Enabled only when at least one path has been recorded by an earlier import.
        ''' </summary>
        Private Function IsExecuteImportRecentIppMDSPossible() As Boolean
            If VM_CSVSettings.ImportedIppDmsFileList.Count > 0 Then
                Return True
            Else
                Return False
            End If
        End Function


        ''' <summary>
        ''' The same wrapper pattern as the other feature-only imports, applied to
        ''' Command_ImportRecentIppDMS. The timing entry is logged under the operation name
        ''' Command_ImportIppDmsCSVFeaturesOnly.
        ''' </summary>
        Private Sub OnClickExecute_ImportRecentIppDMSCSVFeaturesOnly()
            Dim sMethodeName As String = String.Format("{0} - {1}",
                                                       ConstClassName,
                                                       "Command_ImportRecentIppDMSCSVFeaturesOnly")
            Try
                Trace.WriteLine(sMethodeName)
                IsBusy = True

                Dim startDateTime As DateTime = Now
                Dim timeitTakes As New ClsTimeItTakes With {
                    .Operation = "Command_ImportIppDmsCSVFeaturesOnly",
                    .StartAt = GetFormattedTime()
                }

                CreatePresentersMode = ENUM_CREATE_PRESENTERS.NO
                Command_ImportRecentIppDMS.Execute(Nothing)

                timeitTakes.EndAt = GetFormattedTime()
                timeitTakes.TimeItTake = GetFormattedTimeSpan(startDateTime)
                TimeItTakesList.Add(timeitTakes)

                IsBusy = False
            Catch ex As Exception
                IsBusy = False
                s_dialogService.ShowError(ex.Message, sMethodeName)
            End Try
        End Sub
        ''' <summary>
        ''' The wrapper is enabled exactly when the recent-import command is enabled.
        ''' </summary>
        Private Function OnCanExecuteImportRecentCSVFeaturesOnly() As Boolean
            Return Command_ImportRecentIppDMS.CanExecute(Nothing)
        End Function

#End Region

#Region "Commands Feature and Operation View"

        ''' <summary>
        ''' Builds a new feature-and-operation view model from
        ''' CSVFeatures.AllCSVFeaturesAndOperationsInExecutionOrder, replacing any earlier one. The
        ''' view is not shown at this point. Presenters are created later by
        ''' OnExecute_ShowFeatureAndOprView.
        ''' </summary>
        Private Sub OnExecute_CreateFeatureAndOprView()

            Const ConstMethodeName As String = "Command_CreateFeatureAndOprView"
            ' The constants are joined at compile time, for example into "<class> -
            ' Command_CreateFeatureAndOprView".
            Const sMethodeName As String = ConstClassName & " - " & ConstMethodeName

            Try
                IsBusy = True
                Dim startDateTime As DateTime = Now
                Dim timeitTakes As New ClsTimeItTakes With {
                    .Operation = ConstMethodeName,
                    .StartAt = GetFormattedTime()
                }

                Trace.WriteLine(sMethodeName)

                CreatePresentersMode = ENUM_CREATE_PRESENTERS.NO

                ' The new instance gets Me as its owner, the current Operation, and True as its
                ' last argument.
                VM_FeaturesAndOperationsInExecutionOrder = New ViewModel_FeaturesAndOperationsInExecutionOrder(CSVFeatures.AllCSVFeaturesAndOperationsInExecutionOrder, Me, Operation, True)

                timeitTakes.EndAt = GetFormattedTime()
                timeitTakes.TimeItTake = GetFormattedTimeSpan(startDateTime)
                TimeItTakesList.Add(timeitTakes)
                IsBusy = False
            Catch ex As Exception
                IsBusy = False
                s_dialogService.ShowError(ex.Message, sMethodeName)
            End Try
        End Sub
        ''' <summary>
        ''' Enabled only when nothing is busy and the imported feature-and-operation list has at
        ''' least one entry.
        ''' </summary>
        Private Function CanExecute_CreateFeatureAndOprView() As Boolean
            If IsBusy = True Then
                Return False
            End If
            If CSVFeatures.AllCSVFeaturesAndOperationsInExecutionOrder.Count > 0 Then
                Return True
            Else
                Return False
            End If
        End Function

        'Show the View_FeatureAndOperationInExecutionOrder
        Private Sub OnExecute_ShowFeatureAndOprView()

            Const CONSTMETHODENAME As String = "Command_ShowFeatureAndOprView"
            Const sMethodeName As String = ConstClassName & "." & CONSTMETHODENAME & "()"

            Try
                IsBusy = True
                Dim startDateTime As DateTime = Now
                Dim timeitTakes As New ClsTimeItTakes With {
                    .Operation = CONSTMETHODENAME,
                    .StartAt = GetFormattedTime()
                }
                'Hold the Cursor busy
                Trace.WriteLine(sMethodeName)

                VM_MainWindow.Cursor = Windows.Input.Cursors.Wait

                ' Presenters are created here rather than during import, which is why the import
                ' wrappers set CreatePresentersMode to NO.
                VM_FeaturesAndOperationsInExecutionOrder.CreateAllDependentPresenters()

                VM_FeaturesAndOperationsInExecutionOrder.CanClose = True
                VM_FeaturesAndOperationsInExecutionOrder.IsActive = False

                ' IsSelected is cleared before the pane is added and set again after, so the
                ' selection is applied once the pane is in _files.
                VM_FeaturesAndOperationsInExecutionOrder.IsSelected = False

                ' Sorting runs before the pane is added, so the view first appears already sorted.
                VM_FeaturesAndOperationsInExecutionOrder.CollectionView_FeatureAndOperation_UpdateSorting()
                VM_AvalonWorkspace._files.Add(VM_FeaturesAndOperationsInExecutionOrder)
                VM_FeaturesAndOperationsInExecutionOrder.IsSelected = True

                timeitTakes.EndAt = GetFormattedTime()
                timeitTakes.TimeItTake = GetFormattedTimeSpan(startDateTime)
                TimeItTakesList.Add(timeitTakes)
                IsBusy = False

            Catch ex As Exception
                s_dialogService.ShowError(ex.Message, sMethodeName)
            Finally
                ' Resetting IsBusy here also covers the error path, because the Catch above does
                ' not reset it.
                IsBusy = False
                VM_MainWindow.Cursor = Windows.Input.Cursors.Arrow
            End Try
        End Sub

        ''' <summary>
        ''' Despite its name, this is the show command's guard. It returns False once a view of this
        ''' type is already in the workspace, so the pane is added only once. SingleOrDefault would
        ''' throw if two such panes were present.
        ''' </summary>
        Private Function OnCanExecute_CreateFeatureAndOprView() As Boolean
            If IsBusy = True Then
                Return False
            End If
            If (VM_FeaturesAndOperationsInExecutionOrder IsNot Nothing) AndAlso (VM_FeaturesAndOperationsInExecutionOrder.Count > 0) Then
                If VM_AvalonWorkspace._files.Where(Function(x) TypeOf (x) Is ViewModel_FeaturesAndOperationsInExecutionOrder).SingleOrDefault IsNot Nothing Then
                    Return False
                End If
                Return True
            End If
            Return False
        End Function

        Private Sub Command_OnClickExecute_ImportFUM()
            OnClickExecute_ImportFUM()
        End Sub

#End Region

#Region "Commands export"

        ''' <summary>
        ''' Exports every entry of the feature-and-operation collection view to IP, in the order the
        ''' view yields them. After the export call returns, LineCounter and PlaneCounter are reset
        ''' to zero. The marked-only export does not reset them.
        ''' </summary>
        Private Sub OnExecute_ExportToIP()
            Try
                'Copy from VM_FeaturesAndOperationsInExecutionOrder to VM_ItemsToExport
                VM_ItemsToExport.Clear()
                For Each item In VM_FeaturesAndOperationsInExecutionOrder.CollectionView_FeatureAndOperation
                    VM_ItemsToExport.Add(item)
                Next
                ExportToIP.ExportToIP_FromBackgroundWorker()
                LineCounter = 0
                PlaneCounter = 0
            Catch ex As Exception
                s_dialogService.ShowError(ex.Message, $"{ConstClassName} - Command_ExportToIP")
            End Try
        End Sub

        ''' <summary>
        ''' Exports only the entries whose IsMarkedForWriteIt flag is set. If no entry is marked,
        ''' the export is still started with an empty VM_ItemsToExport.
        ''' </summary>
        Private Sub OnExecute_ExportMarkedToIP()
            Try

                'Copy from VM_FeaturesAndOperationsInExecutionOrder to VM_ItemsToExport
                VM_ItemsToExport.Clear()
                For Each item As ViewModel_FeatureAndOperation In VM_FeaturesAndOperationsInExecutionOrder.CollectionView_FeatureAndOperation
                    If item.IsMarkedForWriteIt Then
                        VM_ItemsToExport.Add(item)
                    End If
                Next
                ExportToIP.ExportToIP_FromBackgroundWorker()

            Catch ex As Exception
                s_dialogService.ShowError(ex.Message, $"{ConstClassName} - Command_ExportMarkedToIP")
            End Try
        End Sub

        ''' <summary>
        ''' Exports every entry to CoreView and sets each one's IsMarkedForWriteIt to True. A later
        ''' marked-only export will therefore include all of them until the flags are cleared.
        ''' </summary>
        Private Sub OnExecute_ExportToCoreView()
            Try
                'Copy from VM_FeaturesAndOperationsInExecutionOrder to VM_ItemsToExport
                VM_ItemsToExport.Clear()
                For Each item As ViewModel_FeatureAndOperation In VM_FeaturesAndOperationsInExecutionOrder.CollectionView_FeatureAndOperation
                    VM_ItemsToExport.Add(item)
                    item.IsMarkedForWriteIt = True
                Next
                ' True is passed here for the full export, and the marked-only export passes
                ' False.
                ExportToCoreView.ExportToCoreView_FromBackgroundWorker(True)
            Catch ex As Exception
                s_dialogService.ShowError(ex.Message, $"{ConstClassName} - Command_ExportToCoreView")
            End Try
        End Sub

        ''' <summary>
        ''' Exports to CoreView only the entries already marked for writing, leaving their flags
        ''' unchanged.
        ''' </summary>
        Private Sub OnExecute_ExportMarkedToCoreView()
            Try

                'Copy from VM_FeaturesAndOperationsInExecutionOrder to VM_ItemsToExport
                VM_ItemsToExport.Clear()
                For Each item As ViewModel_FeatureAndOperation In VM_FeaturesAndOperationsInExecutionOrder.CollectionView_FeatureAndOperation
                    If item.IsMarkedForWriteIt Then
                        VM_ItemsToExport.Add(item)
                    End If
                Next
                ExportToCoreView.ExportToCoreView_FromBackgroundWorker(False)
            Catch ex As Exception
                s_dialogService.ShowError(ex.Message, $"{ConstClassName} - Command_ExportMarkedToCoreView")
            End Try
        End Sub

#End Region

#Region "CSVFeatures Classes"

        ''' <summary>
        ''' A new ClsInspectionPlanMappen replaces any earlier mapping presenter each time, and its
        ''' import command runs at once. No Try block surrounds this call, so exceptions are not
        ''' turned into a dialog here.
        ''' </summary>
        Private Sub OnClickExecute_Command_ImportIPEMapTableFromCommentCommand()

            MappingPlanFeatureToCommandsPresenter = New ClsInspectionPlanMappen(Me)
            MappingPlanFeatureToCommandsPresenter.Command_ImportIPEMapTableFromCommentCommand.Execute(Nothing)

        End Sub

        Private Function OnCanExecute_ImportIPEMapTableFromCommentCommand() As Boolean
            ' The command is enabled only when the PCD is accessible, an active part program
            ' exists, and the IPE UID table command is found in it.
            If (VM_PCD IsNot Nothing) AndAlso (VM_PCD.ActivePartProgramm IsNot Nothing) AndAlso (VM_PCD.IsPCDAccessible) Then
                Dim ipeUidTableCommand As PCDLRN.Command = VM_PCD.ActivePartProgramm.Commands.Item(Common.SerializableCommentClasses.IPP_DMS.ClsInspectionFiles.Const_IPEUIDTable_Comment)
                If ipeUidTableCommand IsNot Nothing Then
                    ' Next() is called on the found command. The same object is then wrapped and
                    ' must be a comment for the command to be enabled.
                    ipeUidTableCommand.Next()
                    If New ClsCommandWrapper(ipeUidTableCommand, Nothing).IsComment Then
                        Return True
                    End If
                End If
            End If
            Return False
        End Function

#End Region

    End Class

End Namespace
