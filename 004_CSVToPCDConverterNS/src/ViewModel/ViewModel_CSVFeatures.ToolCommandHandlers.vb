' Command handlers and their enable checks for the CSV feature view model, each opening or
' refreshing a pane by adding a presenter to the shared VM_AvalonWorkspace._files collection.
' Several Can... checks have side effects: they set ActiveMessprogammView,
' IsReadMessprogrammNecessary or SelectedPOPointsList, and the matching Execute handler then reads
' those fields, so a check must run before its handler. IsReadMessprogrammNecessary is only ever
' set to True here, and EinlesenMessprogrammNeu uses it to choose between reading the part program
' again and reusing Messprogramm. Most handlers catch exceptions and report them through
' s_dialogService under a class-and-command label.
Imports Common.BasisKlassen.DateHelper
Imports Common.CADAccessLibrary.ViewModel
Imports Common.PCDConnect.ViewModel
Imports Common.PCDWrapper
Imports Common.PCDWrapperPresenter.Presenter
Imports Common.Presentation.ViewModel
Imports Common.SerializableCommentClasses.IPP_DMS

Namespace ViewModel

    Partial Public Class ViewModel_CSVFeatures
        Inherits ViewModelBaseCommon

#Region "private fields"

#End Region ' private fields

#Region "Relay Command Definitions"

        ''' <summary>
        ''' True only when every link from the active view down to PCD.ActivePartProgram is present;
        ''' AndAlso stops at the first Nothing, so no later member is dereferenced on a missing
        ''' object.
        ''' </summary>
        Private Function CanExecuteWithActivePartProgram() As Boolean
            If ActiveMessprogammView IsNot Nothing AndAlso VM_PCD IsNot Nothing AndAlso VM_PCD.IsPPAccessible AndAlso VM_PCD.PCD IsNot Nothing AndAlso VM_PCD.PCD.ActivePartProgram IsNot Nothing Then
                Return True
            Else
                Return False
            End If
        End Function

#Region "Anzeige von der Status des StatusBar"

        ''' <summary>
        ''' Adapter for a command that passes a parameter; the parameter is ignored.
        ''' </summary>
        Private Sub ShowStatusFeaturesPaneWithParameter(parameter As Object)
            ShowStatusFeaturesPane()
        End Sub

        Private Sub ShowStatusFeaturesPane()
            Dim methodName As String = String.Format("{0} - {1}", ConstClassName, "Command_ShowStatusFeaturesPane")
            Try
                Dim existingPane As Object
                ' The messages view model is created lazily on first use and then kept for later
                ' calls.
                If VM_ErrorWarningMessages Is Nothing Then
                    VM_ErrorWarningMessages = New ViewModel_ErrorsWarningsMessages(CSVFeatures, Me)
                End If
                ' SingleOrDefault throws if more than one messages pane is open; that exception is
                ' caught below and shown as an error.
                existingPane = VM_AvalonWorkspace._files.Where(Function(x) TypeOf x Is ViewModel_ErrorsWarningsMessages).SingleOrDefault()
                ' The pane is added only when its Count exceeds 1 and no such pane is open yet;
                ' for example, a Count of 1 adds nothing, and a second call with the pane already
                ' open only leaves it as it is.
                If VM_ErrorWarningMessages.Count > 1 AndAlso existingPane Is Nothing Then
                    VM_AvalonWorkspace._files.Add(VM_ErrorWarningMessages)
                    VM_ErrorWarningMessages.IsSelected = True
                End If
            Catch ex As Exception
                s_dialogService.ShowError(ex.Message, methodName)
            End Try
        End Sub

        Private Function CanShowStatusFeaturesPaneWithParameter(parameter As Object) As Boolean
            Return CanShowStatusFeaturesPane()
        End Function

        ''' <summary>
        ''' Same conditions as CanExecuteWithActivePartProgram.
        ''' </summary>
        Private Function CanShowStatusFeaturesPane() As Boolean
            If ActiveMessprogammView IsNot Nothing AndAlso VM_PCD IsNot Nothing AndAlso VM_PCD.IsPPAccessible AndAlso VM_PCD.PCD IsNot Nothing AndAlso VM_PCD.PCD.ActivePartProgram IsNot Nothing Then
                Return True
            Else
                Return False
            End If
        End Function

#End Region ' Anzeige von der Status des StatusBar

#Region "Write and View of a file at a specific command line"

        Private Function CanWriteFileToComment() As Boolean
            ' Enabled whenever the part program is accessible, with no check for an active view.
            If VM_PCD.IsPPAccessible Then
                Return True
            Else
                Return False
            End If
        End Function

#End Region ' Write and View of a file at a specific command line


#Region "Vergleich"

        Private Sub CompareDebug()
            Dim methodName As String = String.Format("{0} - {1}", ConstClassName, "Command_CompareDebug")
            Try
                Trace.WriteLine(String.Format("{0}{0}{1}", Environment.NewLine, methodName))
                ' Creates Messprogramm on first use so the WrappedPPs checks below have an object
                ' to inspect.
                If Messprogramm Is Nothing Then
                    Messprogramm = New ClsMessprogramm(Me)
                End If
                ' Marks the part program for rereading when nothing is wrapped yet, when the
                ' wrapped program has no commands, or when the active view reports changes; the
                ' flag is never cleared here. ActiveMessprogammView is expected to have been set
                ' by CanCompareDebug.
                If Messprogramm.WrappedPPs Is Nothing OrElse Messprogramm.WrappedPPs.ActiveMessprogrammWrapper Is Nothing Then
                    IsReadMessprogrammNecessary = True
                ElseIf Messprogramm.WrappedPPs.ActiveMessprogrammWrapper.WrappedCommands Is Nothing Then
                    IsReadMessprogrammNecessary = True
                ElseIf ActiveMessprogammView.HasChange Then
                    IsReadMessprogrammNecessary = True
                End If
                ' Only one compare pane is opened; further calls leave the existing pane
                ' unchanged.
                If VM_AvalonWorkspace._files.OfType(Of ClsCompareDebugPanePresenter)().FirstOrDefault() Is Nothing Then
                    Dim comparePresenter As New ClsCompareDebugPanePresenter(Me) With {.IsSelected = True}
                    VM_AvalonWorkspace._files.Add(comparePresenter)
                End If
            Catch ex As Exception
                s_dialogService.ShowError(ex.Message, methodName)
            End Try
        End Sub

        Private Function CanCompareDebug() As Boolean
            ' Needs an accessible part program and at least one entry in the IsAlreadyPresent list
            ' view before the view is looked at.
            If VM_PCD.IsPPAccessible AndAlso VM_FeaturesAndOperationsInExecutionOrder.ListCollectionView_IsAlreadyPresent IsNot Nothing AndAlso VM_FeaturesAndOperationsInExecutionOrder.ListCollectionView_IsAlreadyPresent.Count > 0 Then
                ' Side effect: the first view becomes ActiveMessprogammView, which CompareDebug
                ' then dereferences, and a changed view marks the part program for rereading.
                ActiveMessprogammView = VM_PCD.MessprogrammeView.FirstOrDefault()
                If ActiveMessprogammView IsNot Nothing Then
                    If ActiveMessprogammView.HasChange Then
                        IsReadMessprogrammNecessary = True
                    End If
                    Return True
                End If
            End If
            Return False
        End Function

#End Region ' Vergleich


#Region "Eigenschaften der PCD-Application anzeigen"

        Private Sub ZeigeEigenschaftenPCDApplication()
            Dim methodName As String = String.Format("{0} - {1}", ConstClassName, "Command_ZeigeEigenschaftenPCDApplication")
            Try
                ' The application presenter must be built first because the wrapper presenter is
                ' constructed from its PCDApplicationWrapper. Both panes are added on every call,
                ' with no check for panes already open.
                Dim applicationPresenter As New PCDApplicationPresenter(Me)
                VM_AvalonWorkspace._files.Add(applicationPresenter)
                Dim wrapperPresenter As New ClsPCDApplicationWrapperPresenter(applicationPresenter.PCDApplicationWrapper)
                VM_AvalonWorkspace._files.Add(wrapperPresenter)
                Trace.WriteLine(String.Format("{0} Done at : {1}", "Command_ZeigeEigenschaftenPCDApplication", GetFormattedTime()))
            Catch ex As Exception
                s_dialogService.ShowError(ex.Message, methodName)
            End Try
        End Sub

        Private Function CanZeigeEigenschaftenPCDApplication() As Boolean
            If VM_PCD.PCDApplicationWrapper IsNot Nothing Then
                Return True
            Else
                Return False
            End If
        End Function

#End Region

#Region "Einlesen beliebiger Untermessprogramme"

        Private Sub EinlesenMessprogrammNeu(erzwingeEinlesen As Boolean)
            Dim methodName As String = String.Format("{0} - {1}", ConstClassName, "Command_EinlesenMessprogrammNeu")
            Try
                ' A fresh program object is created on every call but kept only when a reread is
                ' required; otherwise it is replaced by the existing Messprogramm.
                Dim neuesMessprogramm As New ClsMessprogramm(Me)
                If IsReadMessprogrammNecessary Then
                    ' The handler is attached before the read-and-wrap command runs, so property
                    ' changes raised during reading reach MessprogranmPropertyChanged. The new
                    ' object replaces Messprogramm only after that command returns.
                    AddHandler neuesMessprogramm.PropertyChangedInClsMessprogramm, AddressOf MessprogranmPropertyChanged
                    VM_Commands.Command_MessprogrammEinlesenUndWrappen.Execute(neuesMessprogramm)
                    Messprogramm = neuesMessprogramm
                Else
                    neuesMessprogramm = Messprogramm
                End If
                ' The presenter always receives the chosen program and is updated, whether it was
                ' reread or reused.
                MessprogrammPresenter.Messprogramm = neuesMessprogramm
                MessprogrammPresenter.Update()
                ' The presenter is added to the workspace only if no
                ' ClsAktivesMessprogrammPresenter is open, and it is selected in both cases.
                If CType(VM_AvalonWorkspace._files.Where(Function(x) TypeOf x Is ClsAktivesMessprogrammPresenter).FirstOrDefault(), ClsAktivesMessprogrammPresenter) Is Nothing Then
                    VM_AvalonWorkspace._files.Add(MessprogrammPresenter)
                End If
                MessprogrammPresenter.IsSelected = True
                Trace.WriteLine(String.Format("{0} : {1}", "Command_EinlesenMessprogrammNeu", GetFormattedTime()))
                Trace.WriteLine(String.Format("Find MessprogrammPresenter finshed at : {0}", GetFormattedTime()))
            Catch ex As Exception
                s_dialogService.ShowError(ex.Message, methodName)
            End Try
            ' Runs after the Try block, so this trace line is also written when an error was
            ' shown.
            Trace.WriteLine(String.Format("{0} Done at : {1}", "Command_EinlesenMessprogrammNeu", GetFormattedTime()))
        End Sub

        Private Function CanEinlesenMessprogrammNeu(erzwingeEinlesen As Boolean) As Boolean
            If VM_PCD.IsPPAccessible Then
                ' Same side effects as CanCompareDebug, without the feature list requirement.
                ActiveMessprogammView = VM_PCD.MessprogrammeView.FirstOrDefault()
                If ActiveMessprogammView IsNot Nothing Then
                    If ActiveMessprogammView.HasChange Then
                        IsReadMessprogrammNecessary = True
                    End If
                    Return True
                End If
            End If
            Return False
        End Function

#End Region

#Region "Einblenden von Paints-Fenster"

        Private Sub ZeigePerformancePane()
            Dim methodName As String = String.Format("{0} - {1}", ConstClassName, "Command_ZeigePerformancePane")
            Try
                ' Opens the same single compare pane as CompareDebug but does not touch the reread
                ' flag.
                If VM_AvalonWorkspace._files.OfType(Of ClsCompareDebugPanePresenter)().FirstOrDefault() Is Nothing Then
                    Dim comparePresenter As New ClsCompareDebugPanePresenter(Me) With {.IsSelected = True}
                    VM_AvalonWorkspace._files.Add(comparePresenter)
                End If
            Catch ex As Exception
                s_dialogService.ShowError(ex.Message, methodName)
            End Try
        End Sub

        Private Function CanZeigePerformancePane() As Boolean
            If VM_PCD.IsPPAccessible Then
                Return True
            Else
                Return False
            End If
        End Function

#End Region ' Einblenden von Paints-Fenster

#Region "Anzeigen der angehängten Subprogramme"

        Private Sub AnzeigenDerAngehängtenMessprogramme()
            Dim methodName As String = String.Format("{0} - {1}", ConstClassName, "Command_AnzeigenDerAngehängtenMessprogramme")
            Try
                Trace.WriteLine(String.Format("{0}{0}{1}", Environment.NewLine, methodName))
                ' The attached-programs presenter is built from the current Messprogramm; a new
                ' pane is added on every call.
                Dim attachPresenter As New ClsAttachPartProgramPresenter(Messprogramm)
                VM_AvalonWorkspace._files.Add(attachPresenter)
            Catch ex As Exception
                s_dialogService.ShowError(ex.Message, methodName)
            End Try
            Trace.WriteLine(String.Format("{0} Done at : {1}", "Command_EinlesenMessprogrammNeu", GetFormattedTime()))
        End Sub

        Private Function CanAnzeigenDerAngehängtenMessprogramme() As Boolean
            ' Enabled only once the attached wrapped part programs have been verified.
            Return IsAttachedWrappedPPsHaveBeenVerified
        End Function

#End Region ' Anzeigen der angehängten Subprogramme


#Region "Bestimme die Automove-section durch das Setzen und Lesen von Linien"

        Private Sub ComputeAutoMoveLineWithParameter(parameter As Object)
            ComputeAutoMoveLine()
        End Sub

        Private Sub ComputeAutoMoveLine()
            Trace.WriteLine(String.Format("{0} : {1}", "Command_ComputeAutoMoveLine", GetFormattedTime()))
            ' Relies on SelectedPOPointsList as left by CanComputeAutoMoveLine: exactly two
            ' selected points whose part program indices differ by one. There is no Try block
            ' here, so any exception reaches the caller.
            Dim firstFeature As ClsFeatureCommandWrapper = SelectedPOPointsList.First().WrappedCmd.WFeature
            Dim lastFeature As ClsFeatureCommandWrapper = SelectedPOPointsList.Last().WrappedCmd.WFeature
            Dim features As List(Of ClsFeatureCommandWrapper) = {firstFeature, lastFeature}.ToList()
            Dim autoMovePresenter As New ClsAutoMovePresenter(Me, features)
            ' The auto moves are added to the part program before the presenter's pane is shown.
            autoMovePresenter.Command_AddAutoMovesToPCD.Execute(Nothing)
            VM_AvalonWorkspace._files.Add(autoMovePresenter)
            ' After the moves are added, the last entry's cached IndexInPP is refreshed from its
            ' wrapped command.
            SelectedPOPointsList.Last().IndexInPP = SelectedPOPointsList.Last().WrappedCmd.IndexInPP
            Trace.WriteLine(String.Format("{0} Done at : {1}", "Command_ComputeAutoMoveLine", GetFormattedTime()))
        End Sub

        Private Function CanComputeAutoMoveLineWithParameter(parameter As Object) As Boolean
            Return CanComputeAutoMoveLine()
        End Function

        Private Function CanComputeAutoMoveLine() As Boolean
            If VM_PCD IsNot Nothing AndAlso VM_PCD.IsPPAccessible Then
                ' Side effect: rebuilds SelectedPOPointsList from the features and vector points
                ' in the part program, ordered by their cached IndexInPP, then keeps only entries
                ' with IndexInSelectedItems above 0.
                SelectedPOPointsList = VM_FeaturesAndOperationsInExecutionOrder.ListCollectionView_HasFeatureOrVectorPointCommandsInPP.Cast(Of ViewModel_FeatureAndOperation)().OrderBy(Function(x) x.IndexInPP).ToList()
                SelectedPOPointsList = SelectedPOPointsList.Where(Function(x) x.IndexInSelectedItems > 0).ToList()
                ' Exactly two selected points are needed, and both must have a wrapped point.
                If SelectedPOPointsList.Count = 2 Then
                    If SelectedPOPointsList.First().POPunktWrapped Is Nothing OrElse SelectedPOPointsList.Last().POPunktWrapped Is Nothing Then
                        Return False
                    End If
                    ' The cached indices are overwritten from the wrapped points before they are
                    ' compared; the order set above still comes from the old values.
                    SelectedPOPointsList.First().IndexInPP = SelectedPOPointsList.First().POPunktWrapped.IndexInPP
                    SelectedPOPointsList.Last().IndexInPP = SelectedPOPointsList.Last().POPunktWrapped.IndexInPP
                    Dim firstIndex As Integer? = SelectedPOPointsList.First().IndexInPP
                    Dim lastIndex As Integer? = SelectedPOPointsList.Last().IndexInPP
                    ' Worked example: indices 12 and 13 give 1 and enable the command; 12 and 14,
                    ' or 13 then 12 (giving -1), do not. If either index is Nothing, the
                    ' difference is Nothing, and the comparison does not enter the If.
                    Dim difference As Integer? = lastIndex - firstIndex
                    If difference = 1 Then
                        Return True
                    End If
                End If
            End If
            Return False
        End Function

#End Region ' Bestimme die Automove-section durch das Setzen und Lesen von Linien

        'Rufe vom Kontextmenü der Featureliste aus
        Private Sub CreateSortedListViews()
            Trace.WriteLine(String.Format("{0} : {1}", "Command_CreateSortedListViews", GetFormattedTime()))
            ' Rebuilds the sorted list views of the active part program presenter, so that
            ' presenter must already exist.
            MessprogrammPresenter.CreateSortedLCVsByFilter()
            Trace.WriteLine(String.Format("{0} Done at : {1}", "Command_CreateSortedListViews", GetFormattedTime()))
        End Sub

        Private Function CanCreateSortedListViews() As Boolean
            ' SingleOrDefault throws if more than one active part program pane is open; this check
            ' has no Try block.
            If VM_AvalonWorkspace._files.OfType(Of ClsAktivesMessprogrammPresenter)().SingleOrDefault() IsNot Nothing Then
                Return True
            Else
                Return False
            End If
        End Function

#Region "Zeige ESF-CAD-Info"

        Private Sub CADInfo()
            Dim methodName As String = String.Format("{0} - {1}", ConstClassName, "Command_CADInfo")
            Try
                Dim settingsView As SettingsESFMatchCADView
                Dim cadSettings As CadAccessSettingsViewModel
                Dim cadPresenter As ClsCADAccessViewPresenter
                ' The settings view reads its values from VM_CSVSettings, and four of them (hits,
                ' search length, ESF-to-CAD distance, dialog flag) are passed on to the CAD
                ' settings view model.
                settingsView = New SettingsESFMatchCADView(VM_CSVSettings)
                cadSettings = New CadAccessSettingsViewModel(settingsView.NumberOfHits, settingsView.MaxSearchLength, settingsView.MaxDistanceESFToCAD, settingsView.OpenESFDialog)
                cadPresenter = New ClsCADAccessViewPresenter(Me, cadSettings)
                VM_AvalonWorkspace._files.Add(cadPresenter)
            Catch ex As Exception
                ' The cursor is set back to the arrow before the error is shown, in case an
                ' earlier step changed it.
                VM_MainWindow.Cursor = System.Windows.Input.Cursors.Arrow
                s_dialogService.ShowError(ex.Message, methodName)
            End Try
        End Sub

#End Region ' Zeige ESF-CAD-Info

#Region "Zeigt die Eigenschaften eines Commands an"

        Private Sub ReadFromCommand()
            Dim methodName As String = String.Format("{0} - {1}", ConstClassName, "Command_ReadFromCommand")
            Try
                ' A new command-reading pane is added on every call.
                Dim readPresenter As New ClsReadFromCommandPresenter(Me)
                VM_AvalonWorkspace._files.Add(readPresenter)
            Catch ex As Exception
                s_dialogService.ShowError(ex.Message, methodName)
            End Try
        End Sub

#End Region ' Zeigt die Eigenschaften eines Commands an

#Region "Kommentar an PCD mittels Command Kommentar schreiben"

        Private Sub WriteToCommentCommand()
            Dim methodName As String = String.Format("{0} - {1}", ConstClassName, "Command_WriteToCommentCommand")
            Try
                ' The presenter is kept in AccessTheInspectionFilesComment because ToIppDMS reads
                ' it later, so this command has to run before ToIppDMS.
                AccessTheInspectionFilesComment = New ClsAccessTheInspectionFilesCommentCommand(Me)
                VM_AvalonWorkspace._files.Add(AccessTheInspectionFilesComment)
            Catch ex As Exception
                s_dialogService.ShowError(ex.Message, methodName)
            End Try
        End Sub

        Private Sub ShowInspectionPlanMapping()
            Dim methodName As String = String.Format("{0} - {1}", ConstClassName, "Command_WriteToCommentCommand")
            Try
                ' The mapping presenter is stored in MappingPlanFeatureToCommandsPresenter and
                ' also shown as a pane.
                MappingPlanFeatureToCommandsPresenter = New ClsInspectionPlanMappen(Me)
                VM_AvalonWorkspace._files.Add(MappingPlanFeatureToCommandsPresenter)
            Catch ex As Exception
                s_dialogService.ShowError(ex.Message, methodName)
            End Try
        End Sub

#End Region

#Region "IPP_DMS: Sende Prüfplan und Auftrag von PCD an Webserver"

        Private Sub ToIppDMS()
            Dim methodName As String = String.Format("{0} - {1}", ConstClassName, "Command_ToIppDMS")
            Try
                ' Uses the comment presenter created by WriteToCommentCommand; if its import
                ' command cannot run, the method returns without exporting and without any
                ' message.
                If Not AccessTheInspectionFilesComment.Command_ImportFeaturesFromCommentCommand.CanExecute(Nothing) Then
                    Return
                End If
                ' The export path depends on the inspection file type: IPP_DMS exports at once,
                ' and BMW_IPP opens the export pane, creating its presenter when none is open.
                Select Case AccessTheInspectionFilesComment.InspectionFiles.InspectionFilesType
                    Case ClsInspectionFiles.ENUM_INPECTIONFILES_TYPE.IPP_DMS
                        Dim exportToIppDMS As New ClsExportToBMWIppDMS(Me)
                        exportToIppDMS.ExportToBMWIppDMS_FromBackgroundWorker()
                    Case ClsInspectionFiles.ENUM_INPECTIONFILES_TYPE.BMW_IPP
                        Dim existingExportPane As ClsExportToBMWIppPanePresenter = VM_AvalonWorkspace._files.OfType(Of ClsExportToBMWIppPanePresenter)().FirstOrDefault()
                        If existingExportPane Is Nothing Then
                            ExportToBMWIppPresenter = New ClsExportToBMWIppPanePresenter(Me)
                            VM_AvalonWorkspace._files.Add(ExportToBMWIppPresenter)
                        Else
                            ExportToBMWIppPresenter = existingExportPane
                        End If
                        ' The BMW_IPP pane is selected whether it was just created or already
                        ' open. Inspection file types other than the two listed do nothing.
                        ExportToBMWIppPresenter.IsSelected = True
                End Select
            Catch ex As Exception
                s_dialogService.ShowError(ex.Message, methodName)
            End Try
        End Sub

#End Region ' IPP_DMS: Sende Prüfplan und Auftrag von PCD an Webserver


#End Region ' Relay Commands 

    End Class

End Namespace
