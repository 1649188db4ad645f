' Walks the active part program's features in execution order on a separate STA background thread
' and returns those to be written or changed, judged by whether their vector point already exists
' in the part program. ExaminePOFeaturesAsync must run first, because it fills the fields that
' ExaminePOWork reads: the view models, the PCD command collection, the operation and the flip
' verifier. Progress reports go through a Progress instance to UpdateStatusbar. The Finally block
' always hides the progress bar and resets the cursor, and it makes PCD visible again whenever the
' application was reached.
Imports System.Threading
Imports System.Windows
Imports CSVToPCDConverter_NS.ViewModel
Imports CSVToPCDConverter_NS.ViewModel.Services
Imports Common.BasisKlassen
Imports PCDLRN
Imports Common.CommonEnumerations
Imports Common.PCDWrapper.SharedClasses
Imports Common.ProcessINSFile
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.PCDWrapper
Imports Common.WpfCustomControlLib


Friend Class ClsExaminePOVectorPoints


    Private i_VM_MainWindow As ViewModel_MainWindow

    Private CSVFeaturesPresenter As ViewModel_CSVFeatures


    Private i_VM_FeaturesAndOperationsInExecutionOrder As ViewModel_FeaturesAndOperationsInExecutionOrder


    Private i_VM_StatusBar As Common.Presentation.StatusBarViewModel.ClsStatusBarPresenter

    Private i_PCD As PCDLRN.Application

    Private i_Cmds As PCDLRN.Commands

    Private Operation As Common.CommonEnumerations.ENUM_OPERATION

    Private Const ConstClassName As String = "ClsExaminePOVectorPoints"

    Private VerifyIfIsFipped As ClsVerifyIfIsFlipped


    Public Sub New()
    End Sub


    ''' <summary>
    ''' Runs func on a new background STA thread and exposes its outcome as a task.
    ''' RunContinuationsAsynchronously keeps the awaiting code from running inline on that STA
    ''' thread when the result is set. The token is checked only before func starts, so cancellation
    ''' later on depends on func polling it.
    ''' </summary>
    Private Shared Function RunOnStaThreadAsync(Of T)(
    func As Func(Of T),
    cancellationToken As CancellationToken) As Task(Of T)

        Dim tcs = New TaskCompletionSource(Of T)(TaskCreationOptions.RunContinuationsAsynchronously)

        If cancellationToken.IsCancellationRequested Then
            tcs.TrySetCanceled(cancellationToken)
            Return tcs.Task
        End If

        Dim staThread As New Thread(
        Sub()
            Try
                cancellationToken.ThrowIfCancellationRequested()
                tcs.SetResult(func())
            Catch ex As OperationCanceledException
                tcs.TrySetCanceled(cancellationToken)
            Catch ex As Exception
                tcs.SetException(ex)
            End Try
        End Sub)

        staThread.SetApartmentState(ApartmentState.STA)
        ' A background thread does not keep the process alive if the application exits
        ' mid-examination.
        staThread.IsBackground = True
        staThread.Start()

        Return tcs.Task
    End Function


    ''' <summary>
    ''' Only features whose vector point is already present in the part program are examined, but
    ''' every feature advances the progress count. The returned list keeps execution order.
    ''' </summary>
    Private Function ExaminePOWork(
    progress As IProgress(Of ClsStatusBarInfo),
    cancellationToken As CancellationToken
    ) As List(Of ViewModel_FeatureAndOperation)

        Dim retList As New List(Of ViewModel_FeatureAndOperation)
        Dim info As New ClsStatusBarInfo With {
            .PGBMaximum = i_VM_FeaturesAndOperationsInExecutionOrder.Count
        }

        Dim i As Integer = 0
        For Each FeatureToExamine As ViewModel_FeatureAndOperation In i_VM_FeaturesAndOperationsInExecutionOrder
            cancellationToken.ThrowIfCancellationRequested()
            i += 1
            ' Each report gets a fresh object because Progress delivers reports asynchronously;
            ' reusing one instance could let the status bar read values already overwritten by a
            ' later iteration.
            info = New ClsStatusBarInfo With {.PGBMaximum = info.PGBMaximum}
            info.Message = String.Concat(CSVFeaturesPresenter.Localize.Activity.Activity_ExamineVectorPointFor, " ", FeatureToExamine.ID, "... ")
            info.ForProgressbar = ClsStatusBarInfo.ENUM_PROGRESSBAR.DefaultWert
            info.Value = i
            progress.Report(info)

            If FeatureToExamine.IsVectorPointAlreadyPresentInPP Then

                Dim i_Verify As New ClsVerify(FeatureToExamine, VerifyIfIsFipped)
                i_Verify.IsWrittenFlipped()
                FeatureToExamine.FeatureOrOperation.Operation = Operation
                ' IsNebenRPS is set for every neighbour point, but IsNebenRPSInWKSAlignmentLoop is
                ' set only when the command is found in the part program and is written inside the
                ' RPS alignment.
                If VerifyIf.IsPOPunktNebenRPS(FeatureToExamine.FeatureOrOperation, i_Cmds) Then
                    FeatureToExamine.FeatureOrOperation.IsNebenRPS = True
                    Dim VectorPointCommandFromPP As ClsCommandWrapper = Common.PCDWrapper.SharedClasses.ClsGiveMe.VectorPointCommandFromPP(i_Cmds, FeatureToExamine.FeatureOrOperation.ID, CSVFeaturesPresenter.VM_CSVSettings.CSVSettings.Firma)
                    If VectorPointCommandFromPP IsNot Nothing Then
                        If VerifyIf.IsCommandWrittenInRPSAlignment(VectorPointCommandFromPP) Then
                            FeatureToExamine.FeatureOrOperation.IsNebenRPSInWKSAlignmentLoop = True
                        End If
                    End If
                End If

                ' Change collects only selected features, Analyze adds nothing here, and any other
                ' operation marks every examined feature for writing.
                Select Case Operation
                    Case ENUM_OPERATION.Change
                        If FeatureToExamine.IsSelected Then
                            retList.Add(FeatureToExamine)
                        End If
                    Case ENUM_OPERATION.Analyze
                    Case Else
                        FeatureToExamine.IsMarkedForWriteIt = True
                End Select

                ' The IndexOf check stops duplicates. For example, under Change a feature that is
                ' selected and already marked for writing is added at the Change case and then
                ' skipped here.
                If FeatureToExamine.IsMarkedForWriteIt Then
                    If retList.IndexOf(FeatureToExamine) = -1 Then
                        retList.Add(FeatureToExamine)
                    End If
                End If

            End If

        Next


        Return retList


    End Function


    Private Sub UpdateStatusbar(info As ClsStatusBarInfo)

        i_VM_StatusBar.ProgressBar.Maximum = info.PGBMaximum
        i_VM_StatusBar.Hauptaktivität.Text = info.Message
        ' Produces text such as "3 <Message_Of> 10" for the third of ten features.
        i_VM_StatusBar.Progress.Text = info.Value & " " & CSVFeaturesPresenter.Localize.Activity.Message_Of & " " & info.PGBMaximum
        i_VM_StatusBar.ProgressBar.Value = info.Value
        i_VM_StatusBar.ProgressBar.Visibility = Visibility.Visible

    End Sub


    Public Async Function ExaminePOFeaturesAsync(
    VM_CSVFeatures As ViewModel_CSVFeatures,
    _Operation As Common.CommonEnumerations.ENUM_OPERATION,
    Optional cancellationToken As CancellationToken = Nothing
) As Task(Of List(Of ViewModel_FeatureAndOperation))

        Dim result As List(Of ViewModel_FeatureAndOperation)
        Dim methodName As String = $"{ConstClassName} - {NameOf(ExaminePOFeaturesAsync)}"

        Try

            ' Initialisierung der Klassenvariablen
            Me.CSVFeaturesPresenter = VM_CSVFeatures
            Me.i_VM_FeaturesAndOperationsInExecutionOrder = CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder
            Me.i_VM_MainWindow = VM_CSVFeatures.VM_MainWindow
            Me.i_VM_StatusBar = i_VM_MainWindow.VM_StatusBar
            Operation = _Operation
            Me.i_Cmds = VM_CSVFeatures.VM_PCD.PCD.ActivePartProgram.Commands
            Me.i_PCD = i_Cmds.Application
            ' PCD is hidden only for the duration of the examination; the Finally block shows it
            ' again.
            If Not CSVFeaturesPresenter.VM_CSVSettings.IsPCDVisible Then
                i_PCD.Visible = False
            End If
            VerifyIfIsFipped = New ClsVerifyIfIsFlipped(CSVFeaturesPresenter, i_Cmds)

            ' Progress posts UpdateStatusbar to the synchronization context captured here, so the
            ' status bar is updated on the calling thread rather than the STA worker.
            Dim progress = New Progress(Of ClsStatusBarInfo)(AddressOf UpdateStatusbar)

            result = Await RunOnStaThreadAsync(
                Function() ExaminePOWork(progress, cancellationToken),
                cancellationToken
        )

            ' Activity: Ready
            i_VM_StatusBar.Hauptaktivität.Text = CSVFeaturesPresenter.Localize.Activity.Ready

        Catch ex As OperationCanceledException
            ' Cancellation returns an empty list silently, so callers see the same result as when
            ' nothing qualified.
            result = New List(Of ViewModel_FeatureAndOperation)

        Catch ex As Exception
            ' Any other failure is shown as a warning and also yields an empty list instead of
            ' propagating.
            CustomMessageBox.Show(ex.Message, methodName, MessageBoxButton.OK, MessageBoxImage.Warning)
            result = New List(Of ViewModel_FeatureAndOperation)

        Finally
            ' Progressbar ausblenden
            i_VM_StatusBar.ProgressBar.Visibility = Visibility.Hidden
            ' ProgressText löschen
            i_VM_StatusBar.Progress.Text = String.Empty
            ' Cursor auf Default setzen
            PresenterServices.SetCursorDefault(i_VM_MainWindow)
            ' i_PCD is still Nothing if setup failed before the application was obtained.
            If i_PCD IsNot Nothing Then
                i_PCD.Visible = True
            End If

        End Try

        Return result

    End Function


End Class
