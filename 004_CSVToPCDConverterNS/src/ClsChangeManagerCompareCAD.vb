' Compares the CSV feature list with the part program and CAD model in the host measuring
' application, driven through the PCDLRN library. CompareWithCAD_Async collects the view models
' from the presenter, prepares the host objects, clears earlier results and then runs
' DoCompareWork on a pool thread. DoCompareWork sends a status object per item through a Progress
' callback into UpdateProgressUI, and CAD line intersections use the filter flag chosen by
' Get_CAD_GeometryFilter. Once the background work ends, CompleteCompareWorkAsync builds the error
' view, sorts the list and adjusts workspace tabs. CompareWithCAD_Async must run first, because it
' fills the view model fields that the other methods read.
Option Compare Text
Imports IR = PCDLRN
Imports System.ComponentModel
Imports System.Threading
Imports System.Threading.Tasks
Imports System.Windows.Data
Imports Common.PCDConnect.ViewModel
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.Presentation
Imports Common.Presentation.StatusBarViewModel
Imports Common.MTObservableCollection
Imports CSVToPCDConverter_NS.ViewModel
Imports CSVToPCDConverter_NS.ViewModel.Services.PresenterServices
Imports Common.BasisKlassen
#Region "ChangeManagerCompareCAD"
''' <summary>
''' Class to verify the part program against the features list and the CAD model.
''' </summary>
''' <remarks>
''' Methods implemented: 
''' <para>  CompareWithCAD_Async   Compares the csv list with the current pp.</para>
''' </remarks>
Public Class ClsChangeManagerCompareCAD

    ''' <summary>
    ''' Start time set at the beginning of DoCompareWork and read again by CompleteCompareWorkAsync
    ''' to compute the elapsed verification time.
    ''' </summary>
    Private i_Date1 As Date
    Private i_AsyncWorker As BackgroundWorker
    Private i_VM_MainWindow As ViewModel_MainWindow
    Private i_VM_Workspace As ViewModel_Workspace
    Private i_VM_FeatAndOPRs As ViewModel_FeaturesAndOperationsInExecutionOrder
    Private i_VM_StatusBar As ClsStatusBarPresenter
    Private i_VM_PCD As ViewModel_PCDConnect
    Private i_IsNebenRPS As Boolean = False

    Private i_PCD As IR.Application
    Private i_Pp As IR.PartProgram
    Private i_Cmds As IR.Commands
    Private i_Cmd As IR.Command
    ''' <summary>
    ''' Set by CompareWithCAD_Async. DoCompareWork forces it to False when a part program change was
    ''' detected, and CompleteCompareWorkAsync reads it to decide whether to sort the list.
    ''' </summary>
    Private i_IsVerifyOnlyMarked As Boolean = False
    Private i_IsReImportOfPartProgramRequested As Boolean
    Private Const ConstClassName As String = "ClsChangeManagerCompareCAD"
    Private ReadOnly CSVFeaturesPresenter As ViewModel_CSVFeatures
    Private ReadOnly WritePCDCommands As ClsWritePCDCommands

    ''' <summary>
    ''' Stores the presenter and builds the ClsWritePCDCommands instance that CompareWithCAD_Async
    ''' later uses to initialize the host objects; any exception is shown in a dialog rather than
    ''' thrown.
    ''' </summary>
    Public Sub New(_CSVFeaturesPresenter As ViewModel_CSVFeatures)

        Dim SubMethodePath = "ConstClassName - Sun New()"
        Try
            CSVFeaturesPresenter = _CSVFeaturesPresenter
            WritePCDCommands = New ClsWritePCDCommands(CSVFeaturesPresenter)

        Catch ex As Exception
            DialogService.ShowError(ex.Message, SubMethodePath)
        End Try

    End Sub

    ''' <summary>
    ''' False while a compare is running. The Finally block in CompareWithCAD_Async sets it back to
    ''' True whether the run succeeds, fails or is cancelled.
    ''' </summary>
    Public Property IsCMReadyToGo As Boolean

    ''' <summary>
    ''' Runs on a pool thread. Cancellation is rethrown so the awaiting caller can handle it, while
    ''' any other exception is shown together with the current feature ID and swallowed, so the
    ''' caller still goes on to CompleteCompareWorkAsync.
    ''' </summary>
    Private Sub DoCompareWork(IsVerifyOnlyMarked As Boolean, progress As IProgress(Of ClsStatusBarInfo), cancellationToken As CancellationToken)
        ' ------------------- Always present ---------------
        Dim FeatureID As String = String.Empty
        Dim SubMethodePath = $"{ConstClassName} - {NameOf(DoCompareWork)}"
        ' ------------------- End Always present ---------------

        Try
            ' Zeitmessung starten
            i_Date1 = Date.Now()

            ' A detected change on the part program forces a full run. The flag is consumed here,
            ' so a later run can again verify only the marked items.
            If Common.PCDConnect.PCDConnect.IsChangeOnPPDetected Then
                i_IsVerifyOnlyMarked = False
                Common.PCDConnect.PCDConnect.IsChangeOnPPDetected = False
            End If

            ' On a full run the update candidate lists are emptied and VWFeaturesInPP is replaced
            ' by a fresh instance, so no results from an earlier run carry over.
            If i_IsVerifyOnlyMarked = False Then
                CSVFeaturesPresenter.UpdateCandidates.Clear()
                CSVFeaturesPresenter.UpdateCandidatesVWMP.Clear()
                i_VM_FeatAndOPRs.VWFeaturesInPP.Clear()
                i_VM_FeatAndOPRs.VWFeaturesInPP = New Common.ProcessThePPCommands.ProcessThePPCommands.PCDCommandClass()
            End If

            Dim statusInfo = New ClsStatusBarInfo
            ' Provisional maximum, overwritten once the filtered list is known.
            statusInfo.PGBMaximum = CSVFeaturesPresenter.EinlesenMessprogramm.AnalysiereMessprogramm.DeletionCandidates.Count
            Dim newList As New MTObservableCollection(Of ViewModel_FeatureAndOperation)
            For Each VM_FO As ViewModel_FeatureAndOperation In i_VM_FeatAndOPRs.CollectionView_FeatureAndOperation
                ' A full run takes every item; a marked-only run takes just items with
                ' IsMarkedForWriteIt. For example, 10 items with 3 marked give a newList of 3 on a
                ' marked-only run.
                If i_IsVerifyOnlyMarked = False OrElse VM_FO.IsMarkedForWriteIt Then
                    VM_FO.Localize = CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.Localize
                    newList.Add(VM_FO)
                End If
            Next
            statusInfo.PGBMaximum = newList.Count
            ' First do all the handling for Delete features
            For Each i_VM_FO In newList
                ' Cancellation is checked once per item, before any CAD work, and throws
                ' OperationCanceledException, which the catch below rethrows.
                cancellationToken.ThrowIfCancellationRequested()

                ' -------------------  Always present
                FeatureID = i_VM_FO.ID
                ' -------------------  end Always present

                '' ------------------------------Specific to this method: normally this localization is done when the VM_FeatAndOper.ListOPRsForAFeature.set is executed
                i_VM_FO.Localize = i_VM_FeatAndOPRs.Localize

                ' A new status object is made for each report, because Progress delivers reports
                ' asynchronously and a shared instance could be changed before the UI reads it.
                statusInfo = New ClsStatusBarInfo With {.PGBMaximum = newList.Count}
                statusInfo.Message = $"{CSVFeaturesPresenter.Localize.Activity.Activity_ComparingCSVListWithPPFor} {i_VM_FO.ID} ..."
                ' One-based position for the progress bar: the third item of 20 reports 3 with a
                ' maximum of 20.
                statusInfo.Value = newList.IndexOf(i_VM_FO) + 1
                progress.Report(statusInfo)
                ' First do deletions, then everything else
                If i_VM_FO.IsDeletionCandidate Then
                    i_VM_FO.IsAlreadyPresentInPP = False
                    Continue For
                End If
                i_VM_FO.ResetChangeStatus()

                ' The CAD model is taken from the currently active part program on every
                ' iteration, with an empty CAD handle passed as the last intersection argument.
                Dim CadModel As IR.CadModel = i_PCD.ActivePartProgram.CadModel
                Dim [Default] As IR.CadHandle = CadModel.GetEmptyCadHandle()
                ' ==========New Reduce multiple cad intersection Hits ==============
                Dim PCDGeoFilter = Get_CAD_GeometryFilter(i_PCD, 4)
                ' ==========End New Reduce multiple cad intersection Hits ==============
                If i_VM_FO.VWMP = "AA" Then
                    ' Only items whose VM is a ViewModel_CSVFeature take part in the intersection;
                    ' for all others the TryCast gives Nothing and the item is skipped.
                    Dim VM_CSVFeat = TryCast(i_VM_FO.VM, ViewModel_CSVFeature)
                    If VM_CSVFeat IsNot Nothing Then
                        Dim i_CSVFeature = VM_CSVFeat.CSVFeature
                        Dim VectorPoint = i_CSVFeature.ToWAIVectorPoint

                        Dim InbetweenedPoint As New Common.Math.WAI.VectorPoint
                        ' ==========New New Reduce multiple cad intersection Hits ==============
                        Dim ResultIntersect As IR.ENUM_CAD_RESULT =
                            CadModel.CADIntersectLine(VectorPoint.Point.X, VectorPoint.Point.Y, VectorPoint.Point.Z,
                                                      -VectorPoint.Vector.I, -VectorPoint.Vector.J, -VectorPoint.Vector.K,
                                                      PCDGeoFilter, IR.ENUM_CAD_VECTOR_OPTION.NoChange,
                                                      IR.ENUM_CAD_SURFACE_BOUNDARY_OPTION.None, IR.ENUM_CAD_LINE_INTERSECT_FLAGS.FirstHit,
                                                      InbetweenedPoint.Point.X, InbetweenedPoint.Point.Y, InbetweenedPoint.Point.Z,
                                                      InbetweenedPoint.Vector.I, InbetweenedPoint.Vector.J, InbetweenedPoint.Vector.K,
                                                      [Default])


                        ' ==========End New New Reduce multiple cad intersection Hits ==============
                        If ResultIntersect <> IR.ENUM_CAD_RESULT.CADRESULT_OK Then

                            Throw New Exception($"Berechne_DieVWEdgePointsForLochBlauMeasurment - Couldn't find InterSectPoint Point 0.5 mm behind Boundary {i_CSVFeature.CSVFeatureName}")
                        End If

                        InbetweenedPoint.GetDebugString(Common.ProcessThePPCommands.SharedProperties.FORMAT_COORD, Common.ProcessThePPCommands.SharedProperties.FORMAT_VECTOR, ", ")

                    End If
                End If
            Next

        Catch opex As OperationCanceledException
            Throw

        Catch ex As Exception
            DialogService.ShowError($"{ex.Message}{vbCrLf}{vbCrLf}{FeatureID}", SubMethodePath)
        End Try
    End Sub
    ''' <summary>
    ''' Runs through the Progress callback, so on the context that created the Progress object. It
    ''' shows the elapsed time since startDate and moves the progress bar.
    ''' </summary>
    Private Sub UpdateProgressUI(statusInfo As ClsStatusBarInfo, startDate As Date)

        Dim subMethodePath As String = $"{ConstClassName} - {NameOf(UpdateProgressUI)}"
        Try
            Dim date2 = Date.Now()
            Dim time As New TimeSpan(date2.Ticks - startDate.Ticks)
            ' Formats the elapsed time as hh:mm:ss from the TimeSpan parts. For example, 3725
            ' seconds gives "01:02:05"; whole days are not shown, because Hours only runs from 0
            ' to 23.
            Dim timeString As String = time.Hours.ToString.PadLeft(2, "0") & ":" & time.Minutes.ToString.PadLeft(2, "0") & ":" & time.Seconds.ToString.PadLeft(2, "0")

            If statusInfo IsNot Nothing Then
                Me.i_VM_StatusBar.Hauptaktivität.Text = statusInfo.Message

            End If
            i_VM_StatusBar.Progress.Visibility = Windows.Visibility.Visible
            i_VM_StatusBar.Progress.Text = timeString
            With i_VM_StatusBar.ProgressBar
                .IsIndeterminate = False
                .Visibility = Windows.Visibility.Visible

                If statusInfo IsNot Nothing Then
                    .Maximum = statusInfo.PGBMaximum
                End If
                ' Values above 480000 (4*60*1000*2) are shifted down by that amount, so 480010 is
                ' shown as 10; smaller values pass through unchanged.
                If statusInfo.Value > 4 * 60 * 1000 * 2 Then
                    .Value = statusInfo.Value - (4 * 60 * 1000 * 2)
                Else
                    .Value = statusInfo.Value
                End If
            End With
        Catch ex As Exception
            DialogService.ShowError(ex.Message, subMethodePath)
        End Try

    End Sub
    ''' <summary>
    ''' ==========New New Reduce multiple cad intersection Hits ==============
    ''' </summary>
    ''' <returns>PCDGeoFilter </returns>
    Public Function Get_CAD_GeometryFilter(PCD As IR.Application, _CAD_GeometryFilter As IR.ENUM_CAD_GEOMETRY_FILTER_FLAGS) As IR.ENUM_CAD_GEOMETRY_FILTER_FLAGS

        Dim PCDGeoFilter As IR.ENUM_CAD_GEOMETRY_FILTER_FLAGS = _CAD_GeometryFilter
        Dim subMethodePath = $"{ConstClassName} - {NameOf(Get_CAD_GeometryFilter)}"
        Try
            ' ==========New New Reduce multiple cad intersection Hits ==============
            Dim majorVersion As Integer = PCD.MajorVersion
            Dim MinorVersion As Integer = PCD.MinorVersion
            If (majorVersion < 10) Or (majorVersion = 10 AndAlso MinorVersion = 0) Then
                Select Case _CAD_GeometryFilter
                    Case IR.ENUM_CAD_GEOMETRY_FILTER_FLAGS.Visible
                        PCDGeoFilter = IR.ENUM_CAD_GEOMETRY_FILTER_FLAGS.FilterMesh
                End Select
            End If
            ' ==========End New New Reduce multiple cad intersection Hits ==============
        Catch ex As Exception
            DialogService.ShowError(ex.Message, subMethodePath)
        End Try
        Return PCDGeoFilter
    End Function
    ''' <summary>
    ''' Compares the csv list with the current pp.
    ''' calls  DoCompareWork on a NEW thread
    ''' does the UI stuff like the progress display and calls CompleteCompareWorkAsync()
    ''' </summary>
    Public Async Function CompareWithCAD_Async(
                           IsVerifyOnlyMarked As Boolean,
                           Optional IsNebenRPS As Boolean = False,
                           Optional cancellationToken As CancellationToken = Nothing) As Task
        Dim subMethodePath As String = $"{ConstClassName} - {NameOf(CompareWithCAD_Async)}"
        Dim date1 As DateTime = DateTime.Now()
        Dim progress As Progress(Of ClsStatusBarInfo)
        Try
            Me.i_VM_Workspace = Me.CSVFeaturesPresenter.VM_AvalonWorkspace
            Me.i_VM_PCD = i_VM_Workspace.VM_PCD
            Me.i_VM_FeatAndOPRs = Me.CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder
            Me.i_VM_MainWindow = Me.CSVFeaturesPresenter.VM_MainWindow
            Me.i_VM_StatusBar = Me.i_VM_MainWindow.VM_StatusBar
            Me.i_IsVerifyOnlyMarked = IsVerifyOnlyMarked
            Me.i_IsNebenRPS = IsNebenRPS

            ' If initialization fails the function exits, but the Finally block still runs, so
            ' visibility, ready state and cursor are restored.
            If Not WritePCDCommands.InitializePCD(Me.i_PCD, Me.i_Pp, Me.i_Cmds, Me.CSVFeaturesPresenter) Then Exit Function
            Me.IsCMReadyToGo = False
            i_VM_FeatAndOPRs.VM_NotSupportedFor_CM.Clear()
            i_VM_FeatAndOPRs.ListOfFeaturesAndOperationFoundInPP.Clear()
            i_VM_FeatAndOPRs.ChangeItems.Clear()
            Me.i_PCD.Maximize()
            ' reset the hidden models
            Me.i_VM_PCD.IsPCDVisible = False
            ' ------------------------Just blow away all validations ------------------
            CSVFeaturesPresenter.ErrorHandling = New ErrorHandling()

            i_VM_StatusBar.ProgressBar.Visibility = Windows.Visibility.Visible
            i_VM_StatusBar.Progress.Visibility = Windows.Visibility.Visible
            SetCursorBusy(i_VM_MainWindow)

            'hier mache ich den Hintergrund worker start:
            progress = New Progress(Of ClsStatusBarInfo)(Sub(statusInfo) Me.UpdateProgressUI(statusInfo, date1))
            ' The token is passed both to Task.Run and to the work itself, so cancellation before
            ' the start or during the loop ends up in the OperationCanceledException handler
            ' below.
            Await Task.Run(Sub() Me.DoCompareWork(IsVerifyOnlyMarked, progress, cancellationToken), cancellationToken)

            ' Reached only when DoCompareWork was not cancelled; its other errors are already
            ' handled inside it.
            Await CompleteCompareWorkAsync()

        Catch ex As OperationCanceledException
            Me.i_VM_StatusBar.Hauptaktivität.Text = "Operation cancelled"
            Me.i_VM_StatusBar.Progress.Text = String.Empty

        Catch ex As Exception
            DialogService.ShowError(ex.Message, subMethodePath)
        Finally
            Me.i_VM_PCD.IsPCDVisible = True
            Me.IsCMReadyToGo = True
            i_VM_StatusBar.ProgressBar.Visibility = Windows.Visibility.Hidden
            i_VM_StatusBar.Progress.Visibility = Windows.Visibility.Hidden
            SetCursorDefault(i_VM_MainWindow)
        End Try

    End Function
    ''' <summary>
    ''' Builds the errors and warnings view from the duplicate features when there are any, and
    ''' otherwise from the full CSV feature list. It then sorts the list, handles the VM_Mappen
    ''' workspace tab and reports unsupported tolerance axes.
    ''' </summary>
    Private Async Function CompleteCompareWorkAsync() As Task
        Dim subMethodePath As String = $"{ConstClassName} - {NameOf(CompleteCompareWorkAsync)}"
        Dim date2 As DateTime
        Dim time As TimeSpan
        Dim texte As String
        Dim text As String

        Try

            If CSVFeaturesPresenter.FeaturesFoundMoreThanOnce.Count > 0 Then
                DialogService.ShowInformation("Duplicate Features", subMethodePath)
                CSVFeaturesPresenter.VM_ErrorWarningMessages = New ViewModel_ErrorsWarningsMessages(CSVFeaturesPresenter.FeaturesFoundMoreThanOnce, CSVFeaturesPresenter)
            Else
                CSVFeaturesPresenter.VM_ErrorWarningMessages = New ViewModel_ErrorsWarningsMessages(CSVFeaturesPresenter.CSVFeatures, CSVFeaturesPresenter)
            End If
            ' Sorting by IndexInPP and setting IsPPEingelesen happen only after a full run, not
            ' after a marked-only run.
            If Me.i_IsVerifyOnlyMarked = False Then
                'sort the features: If this is done, then also  "CompleteWork" will run faster!
                Dim view As ListCollectionView = CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.CollectionView_FeatureAndOperation
                view.SortDescriptions.Clear()
                view.SortDescriptions.Add(New SortDescription("IndexInPP", ListSortDirection.Ascending))
                CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.IsPPEingelesen = True

            End If
            'only needed for  FixAndLock Actions
            If i_IsReImportOfPartProgramRequested Then
                Await CSVFeaturesPresenter.ChangeManagerUpdate.ChangeManagerUpdate_Async(CSVFeaturesPresenter, Nothing)
            End If
            ' Elapsed time is measured from i_Date1, set by DoCompareWork, so the preparation done
            ' in CompareWithCAD_Async is not counted.
            date2 = Date.Now()
            time = New TimeSpan(date2.Ticks - Me.i_Date1.Ticks)
            texte = "Time for Verifying the part program:"
            text = String.Empty
            text += texte & vbCrLf
            text += vbCrLf
            text = String.Concat(
            New String() {text, "      ", time.Hours.ToString.PadLeft(2, "0"c), ":", time.Minutes.ToString.PadLeft(2, "0"c), ":", time.Seconds.ToString.PadLeft(2, "0"c)})
            Me.i_VM_StatusBar.Hauptaktivität.Text = CSVFeaturesPresenter.Localize.Activity.Ready
            Me.i_VM_StatusBar.Progress.Text = String.Empty
            ' When the settings' Firma matches this enum value and Threshold_Mappen is positive,
            ' the VM_Mappen tab is created only if it is not already open, and added only if it
            ' has items found only in the part program.
            If CSVFeaturesPresenter.VM_CSVSettings.Firma = Common.CommonEnumerations.ENUM_COMPANIES.Bradeto AndAlso CSVFeaturesPresenter.VM_CSVSettings.Threshold_Mappen > 0 Then
                If Me.i_VM_Workspace._files.IndexOf(CSVFeaturesPresenter.VM_Mappen) = -1 Then
                    CSVFeaturesPresenter.VM_Mappen = New ViewModel_MappenClass(CSVFeaturesPresenter)
                    If Not CSVFeaturesPresenter.VM_Mappen.CollectionView_FeaturesOnlyInPP.IsEmpty Then
                        CSVFeaturesPresenter.VM_Mappen.IsSelected = True
                        Me.i_VM_Workspace._files.Add(CSVFeaturesPresenter.VM_Mappen)
                    End If
                End If
                ' The DirectCast expects the view to be a ListCollectionView; any other type
                ' throws, and the catch below shows that error. The first entry becomes the
                ' selection.
                Dim listCollectionView As ListCollectionView = DirectCast(CSVFeaturesPresenter.VM_Mappen.CollectionView_FeaturesOnlyInPP, ListCollectionView)
                If listCollectionView.Count > 0 Then
                    CSVFeaturesPresenter.VM_Mappen.SelectedItem = DirectCast(listCollectionView.GetItemAt(0), ViewModel_FeatureAndOperation)
                End If
            Else
                ' In every other configuration an open VM_Mappen tab is removed from the
                ' workspace.
                If CSVFeaturesPresenter.VM_Mappen IsNot Nothing AndAlso Me.i_VM_Workspace._files.IndexOf(CSVFeaturesPresenter.VM_Mappen) > -1 Then
                    Me.i_VM_Workspace._files.Remove(CSVFeaturesPresenter.VM_Mappen)
                End If
            End If

            If CSVFeaturesPresenter.ErrorHandling IsNot Nothing AndAlso
                CSVFeaturesPresenter.ErrorHandling.UnsupportedToleranceTypeDictionary IsNot Nothing AndAlso
                    CSVFeaturesPresenter.ErrorHandling.UnsupportedToleranceTypeDictionary.Count > 0 Then

                Dim toleranceAxisList As List(Of String) = CSVFeaturesPresenter.ErrorHandling.UnsupportedToleranceTypeDictionary.Keys.ToList
                ' Joins the dictionary keys with a comma and a line break, so the keys X and Y
                ' appear on two lines as "X," and "Y".
                Dim toleranceAxisString As String = String.Join("," & vbCrLf, toleranceAxisList)
                DialogService.ShowInformation($"These tolerance axis are not yet supported in the Compare operation:{vbCrLf}{vbCrLf}{toleranceAxisString}", "Unsupported tolerance axis in Compare operation")
            End If


        Catch ex As Exception
            DialogService.ShowError(ex.Message, subMethodePath)
        End Try
    End Function
End Class
#End Region
