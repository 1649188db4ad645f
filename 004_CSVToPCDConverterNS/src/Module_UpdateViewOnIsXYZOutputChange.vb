' Updates the feature views for the IsXYZOutput setting on a BackgroundWorker and reports the
' progress in the status bar. The constructor stores the CSV features presenter, and
' ChangeUpdateView_FromBackgroundWorker then reads the main window and status bar from it. That
' method wires the three worker handlers, sizes the progress bar to the number of features and
' operations, records the start time and starts the worker. DoWork reports one step per item and
' updates each feature view model, including the features referenced by operations.
' ProgressChanged and RunWorkerCompleted update the status bar, and RunWorkerCompleted also
' restores the cursor.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.ComponentModel
Imports System.Diagnostics

Imports System.Runtime.InteropServices

Imports System.Windows.Threading
Imports System.Windows
Imports System.Windows.Forms

Imports Common.BasisKlassen
Imports Common.CommonEnumerations
Imports Common.LambdaExpressionBuilder
Imports Common.MeasuredFeatures.View
Imports Common.ProcessThePPCommands
Imports Common.WriteToPCD
Imports Common.SerializableCommentClasses
Imports Common.WpfCustomControlLib

Class ClsUpdateViewOnIsXYZOutputChange

  ''' <summary>
  ''' Start time, set just before RunWorkerAsync; ProgressChanged and RunWorkerCompleted subtract it
  ''' from the current time to get the elapsed time.
  ''' </summary>
  Private i_Date1 As Date
  Private i_AsyncWorker As BackgroundWorker

  ''' <summary>
  ''' Set only in ChangeUpdateView_FromBackgroundWorker, so the worker handlers depend on that
  ''' method having run first.
  ''' </summary>
  Private i_VM_MainWindow As ViewModel.ViewModel_MainWindow
  Private CSVFeaturesPresenter As ViewModel.ViewModel_CSVFeatures

  Private i_VM_StatusBar As Common.Presentation.StatusBarViewModel.ClsStatusBarPresenter
  Private i_IsNebenRPS As Boolean = False

  Private i_PCD As PCDLRN.Application
  Private i_Pp As PCDLRN.PartProgram
  Private i_Cmds As PCDLRN.Commands
  Private i_Cmd As PCDLRN.Command
  Private i_FeaturesFoundMoreThanOnce As New Common.ProcessThePPCommands.ProcessThePPCommands.PCDCommandClass
  Private i_IsVerifyOnlyMarked As Boolean = False
  Private i_VM_MarkedFeatAndOPR As New List(Of ViewModel.ViewModel_FeatureAndOperation)
  Private i_IsReImportOfPartProgramRequested As Boolean
  Private i_UdateCounter As Integer

#Region "Constants and Variables for error message handling"

  Private Const ConstClassName As String = NameOf(ClsUpdateViewOnIsXYZOutputChange)
  ''' <summary>
  ''' ReadOnly, so it is assigned only in the constructor, taken from the presenter.
  ''' </summary>
  Private ReadOnly Localize As Common.Localization.CSVConverterView.ViewModel.LocalizeCSV

#End Region

#Region "Constructor of class ClsUpdateViewOnIsXYZOutputChange"

  ''' <summary> Constructor of the class. </summary>
  Public Sub New(ByVal _CSVFeaturesPresenter As ViewModel.ViewModel_CSVFeatures)

    Dim errLocation As String = $"{ConstClassName} - Sub New()"

    ' If the presenter is Nothing, reading its Localize property throws; the message box reports
    ' it and Localize stays Nothing.
    Try
      CSVFeaturesPresenter = _CSVFeaturesPresenter
      Localize = CSVFeaturesPresenter.Localize

    Catch ex As Exception
      Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, errLocation, MessageBoxButton.OK, MessageBoxImage.Warning)
    End Try

  End Sub

#End Region

#Region "Public interface of the class Module_UpdateViewOnIsXYZOutputChange"

  ''' <summary>
  ''' Delegates the view update via asynchrone background worker to the class ClsUpdateViewOnIsXYZOutputChange.
  ''' </summary>
  ''' 
  Public Sub ChangeUpdateView_FromBackgroundWorker()

    Dim errLocation As String = $"{ConstClassName} - {NameOf(ChangeUpdateView_FromBackgroundWorker)}()"

    Try

      i_VM_MainWindow = CSVFeaturesPresenter.VM_MainWindow
      i_VM_StatusBar = i_VM_MainWindow.VM_StatusBar

      ' A new worker is created on every call, so the handlers below are attached only to this
      ' instance.
      i_AsyncWorker = New BackgroundWorker
      Dim bwAsync As BackgroundWorker = i_AsyncWorker
      AddHandler bwAsync.ProgressChanged, AddressOf bwAsync_ProgressChanged
      AddHandler bwAsync.RunWorkerCompleted, AddressOf bwAsync_RunWorkerCompleted
      AddHandler bwAsync.DoWork, AddressOf bwAsync_DoWork
      bwAsync.WorkerReportsProgress = True

      ' Hands the same worker instance to the shared execution-order collection.
      m_AllCSVFeatures.AllCSVFeaturesAndOperationsInExecutionOrder.AsyncWorker = i_AsyncWorker

      ViewModel.Services.PresenterServices.SetCursorHand(i_VM_MainWindow)
      i_VM_StatusBar.ProgressBar.Visibility = Visibility.Visible
      i_VM_StatusBar.Progress.Visibility = Visibility.Visible

      With i_VM_StatusBar.ProgressBar
        .IsIndeterminate = False
        .Visibility = Visibility.Visible
        .Value = CStr(0)
        ' The maximum is the item count, and DoWork reports a 1-based counter, so with 40 items
        ' the reports run 1 to 40 and the last one fills the bar.
        .Maximum = CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.Count
      End With

      ' kick off asynchronous operation
      If i_AsyncWorker.IsBusy Then   ' if the last asynchronous operation is still active
        i_AsyncWorker.CancelAsync()
      Else
        i_Date1 = DateTime.Now
        ' The presenter is passed as the argument, but DoWork reads the CSVFeaturesPresenter field
        ' instead of e.Argument.
        i_AsyncWorker.RunWorkerAsync(CSVFeaturesPresenter)
      End If

    Catch ex As Exception
      Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, errLocation, MessageBoxButton.OK, MessageBoxImage.Warning)
    End Try

  End Sub

#End Region

#Region "Private interface of the class Module_UpdateViewOnIsXYZOutputChange"

  ''' <summary>
  ''' Function called by asynchrone Background worker to update the view on the basis of IsXYZOutput.
  ''' </summary>
  ''' <param name="sender"></param>
  ''' <param name="e"></param>
  ''' 
  Private Sub bwAsync_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)

    ' Exceptions are rethrown here, on the worker thread, so RunWorkerCompleted receives
    ' them in e.Error and does not take the success branch.
    Try

      Dim i_InfoData As New ClsStatusBarInfo
      ' This instance only carries the maximum; each report below gets its own instance.
      i_InfoData.PGBMaximum = CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.Count

      Dim activityCounter As Integer = 0
      For Each vm_FeatOPR As ViewModel.ViewModel_FeatureAndOperation _
          In CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder
        ' A new ClsStatusBarInfo instance is passed on every report, so ProgressChanged, which runs
        ' later on the UI thread, shows the message of the reported item.
        activityCounter += 1
        Dim stepInfo As New ClsStatusBarInfo With {.PGBMaximum = i_InfoData.PGBMaximum,
          .Message = String.Concat(CSVFeaturesPresenter.Localize.Activity.Updating_ThePartProgram, " ", vm_FeatOPR.ID, "...")}
        ' Progress is reported before the item is updated, so the status bar names the item
        ' currently being processed.
        i_AsyncWorker.ReportProgress(activityCounter, stepInfo)

        ' TryCast yields Nothing for other view model types, so an item that is neither a feature
        ' nor an operation only advances the progress.
        Dim vm_Feat As ViewModel.ViewModel_CSVFeature = TryCast(vm_FeatOPR.VM, ViewModel.ViewModel_CSVFeature)
        If vm_Feat IsNot Nothing Then vm_Feat.UpdateViewForIsXYZOutputUnconditioned()

        Dim vm_Opr As ViewModel.ViewModel_CSV_OPR = TryCast(vm_FeatOPR.VM, ViewModel.ViewModel_CSV_OPR)
        ' An operation holds up to seven feature slots, and any of them may be empty, so each one
        ' is checked before it is updated.
        If vm_Opr IsNot Nothing Then
          If vm_Opr.VM_Feature1 IsNot Nothing Then vm_Opr.VM_Feature1.UpdateViewForIsXYZOutputUnconditioned()
          If vm_Opr.VM_Feature2 IsNot Nothing Then vm_Opr.VM_Feature2.UpdateViewForIsXYZOutputUnconditioned()
          If vm_Opr.VM_Feature3 IsNot Nothing Then vm_Opr.VM_Feature3.UpdateViewForIsXYZOutputUnconditioned()
          If vm_Opr.VM_Feature4 IsNot Nothing Then vm_Opr.VM_Feature4.UpdateViewForIsXYZOutputUnconditioned()
          If vm_Opr.VM_Feature5 IsNot Nothing Then vm_Opr.VM_Feature5.UpdateViewForIsXYZOutputUnconditioned()
          If vm_Opr.VM_Feature6 IsNot Nothing Then vm_Opr.VM_Feature6.UpdateViewForIsXYZOutputUnconditioned()
          If vm_Opr.VM_Feature7 IsNot Nothing Then vm_Opr.VM_Feature7.UpdateViewForIsXYZOutputUnconditioned()
        End If

      Next

    Catch ex As Exception
      Throw
    End Try

  End Sub

  ''' <summary>
  ''' Function called by asynchrone Background worker if view has been updated.
  ''' </summary>
  ''' <param name="sender"></param>
  ''' <param name="e"></param>
  Private Sub bwAsync_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)

    Try
      ' An error takes precedence over cancellation; a failure rethrown from DoWork arrives here
      ' in e.Error.
      If e.Error IsNot Nothing Then
        Common.WpfCustomControlLib.CustomMessageBox.Show(e.Error.Message)

      ElseIf e.Cancelled Then
        ' next operation is pending...

      Else
        ' Now you have the time that it took for the part program to be updated.
        Dim i_Date2 As DateTime = DateTime.Now
        ' The elapsed time is the tick difference between now and the start time.
        Dim i_TimeSpan As New TimeSpan(i_Date2.Ticks - i_Date1.Ticks)

        Dim i_Message As String
        Dim erg_time As String = "Time for Updating the part program:"
        erg_time = erg_time + Global.Microsoft.VisualBasic.ChrW(13) + Global.Microsoft.VisualBasic.ChrW(10)
        erg_time = erg_time + Global.Microsoft.VisualBasic.ChrW(13) + Global.Microsoft.VisualBasic.ChrW(10)
        ' Only the Hours, Minutes and Seconds components are shown, so 3725 seconds gives 01:02:05
        ' and whole days are dropped.
        erg_time = erg_time + "      " + i_TimeSpan.Hours.ToString.PadLeft(2, "0"c) + ":" + i_TimeSpan.Minutes.ToString.PadLeft(2, "0"c) + ":" +
                                        i_TimeSpan.Seconds.ToString.PadLeft(2, "0"c)
        i_Message = erg_time + Global.Microsoft.VisualBasic.ChrW(13) + Global.Microsoft.VisualBasic.ChrW(10) +
                               Global.Microsoft.VisualBasic.ChrW(13) + Global.Microsoft.VisualBasic.ChrW(10) +
                               "Number of Updated Features and Operations: " & i_UdateCounter

        ' Only on success is the main activity text reset to the localized ready text.
        i_VM_StatusBar.Hauptaktivität.Text = Localize.Activity.Ready
        i_VM_StatusBar.Progress.Text = String.Empty
      End If

    Catch ex As Exception
      Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, "Module_UpdateViewOnIsXYZOutputChange - BwAsync_RunWorkerCompleted()", MessageBoxButton.OK, MessageBoxImage.Error)
    Finally
      ' The Finally block runs on error, cancellation and success, so the progress bar is always
      ' hidden and the cursor restored.
      i_VM_StatusBar.ProgressBar.Visibility = Visibility.Hidden
      i_VM_StatusBar.Progress.Text = String.Empty
      ViewModel.Services.PresenterServices.SetCursorDefault(i_VM_MainWindow)
    End Try

  End Sub

  ''' <summary>
  ''' Function called by asynchrone Background worker while the view is being updated.
  ''' </summary>
  ''' <param name="sender"></param>
  ''' <param name="e"></param>
  Private Sub bwAsync_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs)

    Try
      ' If UserState is Nothing, CType gives Nothing; the guard below then skips the text update,
      ' but the bar value is still set.
      Dim i_InfoData As ClsStatusBarInfo = CType(e.UserState, ClsStatusBarInfo)
      ' Get the time that the update has taken up to now.
      Dim i_Date2 As DateTime = DateTime.Now
      ' Elapsed time up to this report, measured from the start time set before RunWorkerAsync.
      Dim i_TimeSpan As New TimeSpan(i_Date2.Ticks - i_Date1.Ticks)
      Dim ZeitDifferenz As String = i_TimeSpan.Hours.ToString.PadLeft(2, "0"c) + ":" + i_TimeSpan.Minutes.ToString.PadLeft(2, "0"c) + ":" +
                             i_TimeSpan.Seconds.ToString.PadLeft(2, "0"c)

      If i_InfoData IsNot Nothing Then
        With i_VM_StatusBar
          .Hauptaktivität.Text = i_InfoData.Message
          ' Shows the counter against the total, e.g. "3", the localized word for of, then "40".
          .Progress.Text = CStr(e.ProgressPercentage) & " " & Localize.Activity.Activity_Of & " " &
                           CStr(i_InfoData.PGBMaximum)
        End With
      End If

      With i_VM_StatusBar.ProgressBar
        ' ProgressPercentage holds the item counter, not a percentage, and it matches the Maximum
        ' set from the item count.
        .Value = CStr(e.ProgressPercentage)
        .IsIndeterminate = False
        .Visibility = Visibility.Visible
      End With

    Catch ex As Exception
      Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, "Module_UpdateViewOnIsXYZOutputChange - BwAsync_ProgressChanged()", MessageBoxButton.OK, MessageBoxImage.Error)
    End Try

  End Sub

#End Region

End Class
