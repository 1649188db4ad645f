' Adds a Workplane command after the plane command of each CSV hole feature that references a
' plane, when its run of commands has none. The public entry method prepares PCD, the status bar
' and a BackgroundWorker, builds the list of qualifying features, then waits for the worker while
' pumping events. The DoWork handler walks that list and inserts the new commands. The
' ProgressChanged handler drives the progress bar and timer. The Completed handler restores the
' status bar, cursor and PCD visibility. All handlers share the class fields, including the start
' time stored in i_Date1.
Imports System.ComponentModel
Imports System.Text.RegularExpressions
Imports System.Windows
Imports CommunityToolkit.Mvvm.Input
Imports Common.BasisKlassen
Imports Common.PCDWrapper
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.Presentation
Imports Common.ProcessThePPCommands.SharedPattern
Imports Common.ProcessThePPCommands
Imports CSVToPCDConverter_NS.ViewModel
Imports CSVToPCDConverter_NS.ViewModel.Services
Imports Common.WpfCustomControlLib
Imports Common.WriteToPCD.WriteFeaturesToPP
Imports Common.Presentation.StatusBarViewModel

''' <summary>
''' Class for adding Workplane commands to the CSV hole features that reference a plane.
''' </summary>
Friend Class ClsAddWorkplaneCommands
  Private ReadOnly CSVFeaturesPresenter As ViewModel_CSVFeatures
  Private ReadOnly SchreibeOPRFeature As ClsSchreibeOPR
  Private ReadOnly SchreibeCSVFeature As ClsSchreibeCSVFeature
  Private ReadOnly WritePCDCommands As ClsWritePCDCommands

#Region "Private Constants"
  Private Const ConstClassName As String = NameOf(ClsAddWorkplaneCommands)
#End Region

  ''' <summary>
  ''' Set when DoWork starts; the progress and completion handlers subtract it from the current time
  ''' to show the elapsed time.
  ''' </summary>
  Private i_Date1 As Date
  Private i_VM_MainWindow As ViewModel_MainWindow
  Private i_VM_StatusBar As ClsStatusBarPresenter
  Private i_PCD As PCDLRN.Application
  Private i_Pp As PCDLRN.PartProgram
  Private i_Cmds As PCDLRN.Commands
  Private i_cmd As PCDLRN.Command
  ''' <summary>
  ''' Built on the calling thread before the worker starts and only read by DoWork, which also uses
  ''' its Count as the progress maximum.
  ''' </summary>
  Private FeatAndOprOfTypeCSVFeatureViewList As List(Of ViewModel_FeatureAndOperation)
  Private i_AsyncWorker As BackgroundWorker

  Public Sub New(_CSVFeaturesPresenter As ViewModel_CSVFeatures)
    Dim cstrCurrentMethod As String = $"{ConstClassName} - Sub New()"
    Try
      Me.CSVFeaturesPresenter = _CSVFeaturesPresenter
      Me.SchreibeOPRFeature = New ClsSchreibeOPR()
      Me.SchreibeCSVFeature = New ClsSchreibeCSVFeature()
      Me.WritePCDCommands = New ClsWritePCDCommands(Me.CSVFeaturesPresenter)
    Catch ex As Exception
      CustomMessageBox.Show(ex.Message, cstrCurrentMethod, MessageBoxButton.OK, MessageBoxImage.Warning)
    End Try
  End Sub

  ''' <summary>
  ''' Adding Workplane commands to the CSV features after the command of their plane
  ''' </summary>
  Public Sub AddWorkplanes_FromBackGroundWorker()
    Dim cstrCurrentMethod As String = $"{ConstClassName} - {NameOf(AddWorkplanes_FromBackGroundWorker)}"
    Try
      i_AsyncWorker = New BackgroundWorker()
      i_VM_MainWindow = Me.CSVFeaturesPresenter.VM_MainWindow
      i_VM_StatusBar = i_VM_MainWindow.VM_StatusBar
      ' If PCD cannot be initialised, the method returns before the status bar is changed or the
      ' worker is started.
      If Me.WritePCDCommands.InitializePCD(i_PCD, i_Pp, i_Cmds, Me.CSVFeaturesPresenter) = False Then
        Return
      End If
      i_PCD.Maximize()
      If Me.CSVFeaturesPresenter.VM_CSVSettings.IsPCDVisible = False Then
        i_PCD.Visible = False
      End If

      i_VM_StatusBar.Hauptaktivität.Text = Me.CSVFeaturesPresenter.Localize.Activity.AddingWorkplanes
      With i_VM_StatusBar.ProgressBar
        .IsIndeterminate = False
        .Maximum = 1
        .Maximum = i_Cmds.Count
        .Visibility = Visibility.Visible
      End With
      i_VM_StatusBar.Timer.Visibility = Visibility.Visible

      AddHandler i_AsyncWorker.ProgressChanged, AddressOf BwAsync_ProgressChanged_AddWorkplaneCommands
      AddHandler i_AsyncWorker.RunWorkerCompleted, AddressOf BwAsync_RunWorkerCompleted_AddWorkplaneCommands
      AddHandler i_AsyncWorker.DoWork, AddressOf BwAsync_DoWork_AddWorkplaneCommands
      i_AsyncWorker.WorkerReportsProgress = True

      ' Only features whose view model is a CSV feature, that already exist in the part program
      ' and that are VW holes referencing a plane are processed.
      FeatAndOprOfTypeCSVFeatureViewList = (
        From X In Me.CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder
        Where TypeOf X.VM Is ViewModel_CSVFeature AndAlso
              X.IsAlreadyPresentInPP AndAlso
              X.VM_CSVFeature.CSVFeature.IsVWHoleAsMEASFeatureThatReferencesAPlane).ToList

      If i_AsyncWorker.IsBusy Then
        i_AsyncWorker.CancelAsync()
      Else
        PresenterServices.SetCursorBusy(i_VM_MainWindow)
        i_AsyncWorker.RunWorkerAsync()
      End If

      ' The method returns only after the worker has finished; calling PumpEvents on each pass
      ' keeps the UI handlers able to run meanwhile.
      While i_AsyncWorker.IsBusy
        PresenterServices.PumpEvents()
      End While
    Catch ex As Exception
      CustomMessageBox.Show(ex.Message, cstrCurrentMethod, MessageBoxButton.OK, MessageBoxImage.Warning)
    End Try
  End Sub

  ''' <summary>
  ''' Seaqrching within commands of the PP for a specific CSVFeature and adding a Workplane command if necessary
  ''' </summary>
  ''' <param name="sender"></param>
  ''' <param name="e"></param>
  Private Sub BwAsync_DoWork_AddWorkplaneCommands(ByVal sender As Object, ByVal e As DoWorkEventArgs)
    Dim cstrCurrentMethod As String = $"{ConstClassName} - {NameOf(BwAsync_DoWork_AddWorkplaneCommands)}"
    Try
      i_Date1 = Date.Now() 'For calculating the runtime .........
      Dim sPattern As String = RegexPattern.PatternVW_Label
      Dim RegExp_VW_Feature As Regex = New Regex(sPattern)
      Dim StatusBarInfo As ClsStatusBarInfo = New ClsStatusBarInfo()
      Dim WrappedCommands As ClsCommandsWrapper = Me.CSVFeaturesPresenter.WrappedPPs.ActiveWrappedPP.WrappedCommands

      With StatusBarInfo
        .PGBMaximum = Me.FeatAndOprOfTypeCSVFeatureViewList.Count
      End With

      For Each Fao In FeatAndOprOfTypeCSVFeatureViewList
        ' Progress is reported as a 1-based position, not a percentage. For 4 features, the third
        ' reports 3, which the progress handler shows as 3 of 4.
        Dim IdxFeatureInFeatAndOprOfTypeCSVFeatureViewList As Integer = (Me.FeatAndOprOfTypeCSVFeatureViewList.IndexOf(Fao)) + 1
        StatusBarInfo.Message = String.Concat(Me.CSVFeaturesPresenter.Localize.Activity.AddingWorkplanes, " - ", Fao.ID)
        Me.i_AsyncWorker.ReportProgress(IdxFeatureInFeatAndOprOfTypeCSVFeatureViewList, StatusBarInfo)
        Dim vwCSVFeature As ViewModel_CSVFeature = Fao.VM_CSVFeature
        If Fao.VWFeature Is Nothing Then
          Continue For
        End If
        If Fao.VWFeature IsNot Nothing AndAlso
           Fao.VWFeature.WCommandsFeature Is Nothing Then
          Dim X As ClsCompare = New ClsCompare(vwCSVFeature, vwCSVFeature.VWFeature)
        End If
        ' The check is made again after ClsCompare has been constructed, so a feature that still
        ' has no commands is skipped.
        If Fao.VWFeature.WCommandsFeature Is Nothing Then
          Continue For
        End If
        Dim WFeatureCommands As List(Of ClsCommandWrapper) = Fao.VWFeature.WCommandsFeature
        ' SingleOrDefault throws if two commands share the label; the outer Catch then shows the
        ' message and ends the loop, leaving the remaining features unprocessed.
        Dim WcmdHolePlane As ClsCommandWrapper = (From X In WFeatureCommands Where X.ID = vwCSVFeature.CSVFeature.FeatureLabel.Label_S).SingleOrDefault
        Dim WcmdHoleCylinder As ClsCommandWrapper = (From X In WFeatureCommands Where X.ID = vwCSVFeature.CSVFeature.FeatureLabel.Label_SK).SingleOrDefault
        If WcmdHolePlane IsNot Nothing AndAlso
           WcmdHoleCylinder IsNot Nothing Then
          Dim IdxOfHolePlane As Integer = WFeatureCommands.IndexOf(WcmdHolePlane)
          ' Number of commands from the plane to the cylinder, both included. With the plane at
          ' index 5 and the cylinder at 8, this gives 4. If the cylinder comes first, the count is
          ' zero or negative, and Take then returns an empty list.
          Dim LengthOfWfeatureCommands As Integer = (WFeatureCommands.IndexOf(WcmdHoleCylinder) - IdxOfHolePlane) + 1
          Dim WorkplaneFeatureCommands As List(Of ClsCommandWrapper) = (From X In WFeatureCommands Where WFeatureCommands.IndexOf(X) >= IdxOfHolePlane).Take(LengthOfWfeatureCommands).ToList()
          ' A workplane is written only when no command of the type cast from 21 lies between the
          ' plane and the cylinder, so a second run adds nothing where one already exists.
          If (From X In WorkplaneFeatureCommands Where X.Type = CType(21, PCDLRN.OBTYPE)).ToList.Count = 0 Then
            Dim SchreibeWorkplane As ClsSchreibeWorkplane = (New ClsSchreibeNachPCD(vwCSVFeature.CSVFeature)).Workplane
            Dim WorkplaneCommand1 As ClsCommandWrapper = SchreibeWorkplane.SchreibeWorkplane(WcmdHolePlane.Command)
            ' Inserting right after the plane keeps WFeatureCommands in the same order as the
            ' command written from the plane command.
            Dim IndexCmd As Integer = WFeatureCommands.IndexOf(WcmdHolePlane) + 1
            WFeatureCommands.Insert(IndexCmd, WorkplaneCommand1)
          End If
        End If
      Next

    Catch ex As Exception
      ' Exceptions are handled here, so RunWorkerCompleted never sees them in e.Error.
      CustomMessageBox.Show(ex.Message, cstrCurrentMethod, MessageBoxButton.OK, MessageBoxImage.Warning)
    End Try
  End Sub

  ''' <summary>
  ''' Finishes the bwAsync job.
  ''' </summary>
  ''' <param name="sender"></param>
  ''' <param name="e"></param>
  Private Sub BwAsync_RunWorkerCompleted_AddWorkplaneCommands(ByVal sender As Object, ByVal e As RunWorkerCompletedEventArgs)
    Dim cstrCurrentMethod As String = $"{ConstClassName} - {NameOf(BwAsync_RunWorkerCompleted_AddWorkplaneCommands)}"
    Try
      If e.Error IsNot Nothing Then
        CustomMessageBox.Show(e.Error.Message)
      Else
        If Not e.Cancelled Then
          Dim Date2 As Date = Date.Now
          ' Elapsed time is built from the tick difference. Only hours, minutes and seconds are
          ' formatted, so 3725 seconds shows as 01:02:05.
          Dim differ As TimeSpan = New TimeSpan(Date2.Ticks() - Me.i_Date1.Ticks())
          Dim Label As String = "Time for deleting the existing groups:"
          Dim s As String = String.Empty
          s &= Label & vbCrLf
          s &= vbCrLf
          s &= "      " & differ.Hours.ToString.PadLeft(2, "0"c) & ":" & differ.Minutes.ToString.PadLeft(2, "0"c) & ":" & differ.Seconds.ToString.PadLeft(2, "0"c)
          Me.i_VM_StatusBar.Hauptaktivität.Text = Me.CSVFeaturesPresenter.Localize.Activity.Ready
          Me.i_VM_StatusBar.Timer.Text = String.Empty
          PresenterServices.PumpEvents()
        End If
      End If
    Catch ex As Exception
      CustomMessageBox.Show(ex.Message, cstrCurrentMethod, MessageBoxButton.OK, MessageBoxImage.Error)
    Finally
      ' The Finally block runs on success, cancellation and error. It always makes PCD visible
      ' again, hides both progress elements and resets the cursor.
      If Me.i_PCD IsNot Nothing Then Me.i_PCD.Visible = True
      Me.i_VM_StatusBar.ProgressBar.Visibility = Visibility.Hidden
      Me.i_VM_StatusBar.Progress.Visibility = Visibility.Hidden
      PresenterServices.SetCursorDefault(Me.i_VM_MainWindow)
      PresenterServices.PumpEvents()
    End Try
  End Sub

  ''' <summary>
  ''' Updating the progress bar
  ''' </summary>
  ''' <param name="sender"></param>
  ''' <param name="e"></param>
  Private Sub BwAsync_ProgressChanged_AddWorkplaneCommands(ByVal sender As Object, ByVal e As ProgressChangedEventArgs)
    Dim cstrCurrentMethod As String = $"{ConstClassName} - {NameOf(BwAsync_ProgressChanged_AddWorkplaneCommands)}"
    Try
      Dim StatusBarInfo As ClsStatusBarInfo = CType(e.UserState, ClsStatusBarInfo)
      Dim dtmCurrDate As Date = Date.Now
      ' The timer uses the same hh:mm:ss format as the completion handler and is refreshed only
      ' when progress is reported.
      Dim differ As TimeSpan = New TimeSpan(dtmCurrDate.Ticks() - i_Date1.Ticks())
      Dim sTimer As String = differ.Hours.ToString.PadLeft(2, "0"c) & ":" & differ.Minutes.ToString.PadLeft(2, "0"c) & ":" & differ.Seconds.ToString.PadLeft(2, "0"c)
      i_VM_StatusBar.Timer.Text = sTimer
      With i_VM_StatusBar.ProgressBar
        ' The maximum is taken from the reported info, so the bar matches the feature count rather
        ' than the command count set at start.
        .Maximum = StatusBarInfo.PGBMaximum
        .Value = e.ProgressPercentage
      End With
      i_VM_StatusBar.Progress.Text = e.ProgressPercentage & " " & Me.CSVFeaturesPresenter.Localize.Activity.Message_Of & " " & StatusBarInfo.PGBMaximum
    Catch ex As Exception
      CustomMessageBox.Show(ex.Message, cstrCurrentMethod, MessageBoxButton.OK, MessageBoxImage.Error)
    End Try
  End Sub

End Class
