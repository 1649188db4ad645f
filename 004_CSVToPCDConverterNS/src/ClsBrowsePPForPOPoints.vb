' Scans the commands of the PCDLRN part program for point IDs that belong to the loaded CSV
' features and marks the matching view models for writing. Browse_PPForPOPoints sets up PC-DMIS
' and the status bar, then starts a BackgroundWorker whose DoWork walks the commands and fills the
' shared marked list, while the calling thread pumps events until the worker ends. ProgressChanged
' copies the percentage into the status bar. RunWorkerCompleted clears the list on error, restores
' the cursor and progress display and makes PC-DMIS visible again, so the caller gets either the
' matches or an empty list.
Option Compare Text

Imports System.ComponentModel
Imports System.Text.RegularExpressions
Imports System.Windows
Imports CommunityToolkit.Mvvm.ComponentModel
Imports Common.BasisKlassen
Imports Common.PCDmis.ProbeData
Imports Common.Presentation.StatusBarViewModel
Imports Common.ProcessINSFile
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.ProcessINSFile.FillinKlasses
Imports Common.ProcessThePPCommands
Imports Common.ProcessThePPCommands.PPCommandKlasses
Imports Common.WpfCustomControlLib
Imports PCDLRN
Imports CSVToPCDConverter_NS.ViewModel
Imports Common.BMWExportIpp.FillinKlasses
Imports Common.WriteToPCD.ClsWritePCDCommands

Friend Class ClsBrowsePPForPOPoints

#Region "Deklarationen"

	Private _IsOk As Boolean
	Public Property IsOk() As Boolean
		Get
			Return _IsOk
		End Get
		Set(ByVal value As Boolean)
			_IsOk = value
		End Set
	End Property

	Private i_AsyncWorker As BackgroundWorker
	Private i_VM_MainWindow As ViewModel_MainWindow
	Private i_VM_StatusBar As ClsStatusBarPresenter
	Private i_PCD As PCDLRN.Application
	Private i_Pp As PCDLRN.PartProgram
	Private i_Cmds As PCDLRN.Commands
	Private i_Cmd As PCDLRN.Command
	Dim locStatusBarInfo As New ClsStatusBarInfo

	''' <summary>
	''' Shared between DoWork, which adds to it, and the caller, which receives this same list
	''' object; it is cleared at the start of each browse.
	''' </summary>
	Private i_VM_MarkedFeaturesAndOperations As New List(Of ViewModel_FeatureAndOperation)

	Const ConstClassName As String = "ClsBrowsePPForPOPoints"

#End Region

#Region "Constructor"

	Private ReadOnly CSVFeaturesPresenter As ViewModel_CSVFeatures
	Private ReadOnly WritePCDCommands As ClsWritePCDCommands

	Public Sub New(_CSVFeaturesPresenter As ViewModel_CSVFeatures)
		Dim MethodName As String = String.Format("{0} - {1}", ConstClassName, "Sub New()")

		Try

			CSVFeaturesPresenter = _CSVFeaturesPresenter
			WritePCDCommands = New ClsWritePCDCommands(CSVFeaturesPresenter)

			i_VM_MainWindow = CSVFeaturesPresenter.VM_MainWindow
			i_VM_StatusBar = i_VM_MainWindow.VM_StatusBar
			i_VM_StatusBar = i_VM_MainWindow.VM_StatusBar

		Catch ex As Exception
			CustomMessageBox.Show(ex.Message, MethodName, MessageBoxButton.OK, MessageBoxImage.Warning)
		End Try
	End Sub

#End Region

	Public Function Browse_PPForPOPoints() As List(Of ViewModel_FeatureAndOperation)

		Dim MethodName As String = String.Format("{0} - {1}", ConstClassName, "Browse_PPForPOPoints")
		Dim _Result As List(Of ViewModel_FeatureAndOperation) = New List(Of ViewModel_FeatureAndOperation)

		Try
			' A fresh worker on each call means the handlers added below are attached only once
			' per worker.
			i_AsyncWorker = New BackgroundWorker

			i_VM_MarkedFeaturesAndOperations.Clear()

			' i_PCD and i_Cmds are used after this returns True, so InitializePCD must set them;
			' on False no scan runs and the caller gets the empty list created above.
			If WritePCDCommands.InitializePCD(i_PCD, i_Pp, i_Cmds, CSVFeaturesPresenter) Then

				i_PCD.Maximize()

				' PC-DMIS is hidden only for the scan; the completion handler sets it visible
				' again in every case.
				If Not CSVFeaturesPresenter.VM_CSVSettings.IsPCDVisible Then

					i_PCD.Visible = False

				End If

				CSVToPCDConverter_NS.ViewModel.Services.PresenterServices.SetCursorBusy(i_VM_MainWindow)

				With i_VM_StatusBar
					.ProgressBar.IsIndeterminate = False
					' The maximum of 100 matches the integer percentages reported by DoWork.
					.ProgressBar.Maximum = 100
					.ProgressBar.Visibility = Visibility.Visible
					.Hauptaktivität.Text = CSVFeaturesPresenter.Localize.Activity.Activity_SearchingPPForVectorPoint & "..."
				End With

				AddHandler i_AsyncWorker.ProgressChanged, AddressOf BwAsync_ProgressChanged
				AddHandler i_AsyncWorker.RunWorkerCompleted, AddressOf BwAsync_RunWorkerCompleted
				AddHandler i_AsyncWorker.DoWork, AddressOf BwAsync_DoWork

				i_AsyncWorker.WorkerReportsProgress = True

				If i_AsyncWorker.IsBusy Then
					i_AsyncWorker.CancelAsync()
				Else
					i_AsyncWorker.RunWorkerAsync()
				End If

				' Blocks the caller while pumping events so that the progress and completion
				' events, raised on this thread, can still run.
				While i_AsyncWorker.IsBusy
					CSVToPCDConverter_NS.ViewModel.Services.PresenterServices.PumpEvents()
				End While

				' The field itself is returned, not a copy, so a later browse clears the list the
				' caller holds.
				_Result = i_VM_MarkedFeaturesAndOperations
			End If

		Catch ex As Exception
			CustomMessageBox.Show(ex.Message, MethodName, MessageBoxButton.OK, MessageBoxImage.Warning)
		End Try

		Return _Result

	End Function

	''' <summary>
	''' Runs on the worker thread. Exceptions are passed on, so RunWorkerCompleted sees them in
	''' e.Error.
	''' </summary>
	Private Sub BwAsync_DoWork(ByVal sender As Object, ByVal e As DoWorkEventArgs)
		Dim MethodName As String = String.Format("{0} - {1}", ConstClassName, "BwAsync_DoWork")

		Try
			' Matches either the shared feature-ID pattern or that pattern followed by "_N".
			Dim _PatternForAllRPSPoints As String = SharedPattern.RegexPattern.PatternVWFeatureID_PO + "|" +
												  SharedPattern.RegexPattern.PatternVWFeatureID_PO + "[_][N]"

			Dim rxAllRPSPoints As Regex = New Regex(_PatternForAllRPSPoints, RegexOptions.Compiled)
			Dim rx_PO As Match

			Dim RPSStarted As Boolean = False

			Dim i_Index_CmdWhereREStarts As Integer = 0

			' The command collection is indexed from 1 to Count.
			For i As Integer = 1 To i_Cmds.Count

				i_Cmd = i_Cmds.Item((i))

				' Integer division gives whole percentages; with 50 commands, command 10 reports
				' 10 * 100 \ 50 = 20.
				CType(sender, BackgroundWorker).ReportProgress(i * 100 \ i_Cmds.Count)

				Select Case i_Cmd.Type

					Case CType(271, OBTYPE),
					 CType(513, OBTYPE),
					 CType(602, OBTYPE),
					 CType(752, OBTYPE),
					 CType(753, OBTYPE)

						' Commands of the five listed types with an empty ID are skipped.
						If Not i_Cmd.ID = "" Then
							Select Case i_Cmd.Type
								Case CType(752, OBTYPE)
									' Type 752 raises i_Index_CmdWhereREStarts and type 753 lowers
									' it; both then go on to the ID check like the other three
									' types.
									i_Index_CmdWhereREStarts += 1

								Case CType(753, OBTYPE)
									i_Index_CmdWhereREStarts -= 1

								Case CType(271, OBTYPE),
								 CType(513, OBTYPE),
								 CType(602, OBTYPE)

								Case Else
									Continue For
							End Select

							rx_PO = rxAllRPSPoints.Match(i_Cmd.ID)

							' The match must start at the first character of the ID, and only IDs
							' of 17 or 19 characters are paired with a view model.
							If rx_PO.Success AndAlso rx_PO.Index = 0 Then
								If i_Cmd.ID.Length = 17 OrElse i_Cmd.ID.Length = 19 Then

									' Takes the first view model whose ID plus "_PO" or "_PO_N"
									' equals the command ID; for example, a 17-character command
									' ID ending in "_PO" pairs with the view model whose ID is its
									' first 14 characters.
									For Each i_VM In CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder

										Dim i_ViewModel_PO As String = i_VM.ID & "_PO"
										Dim i_Nebe_ViewModel_PO As String = i_VM.ID & "_PO_N"

										If Not String.Equals(i_ViewModel_PO, i_Cmd.ID) Then
											If Not String.Equals(i_Nebe_ViewModel_PO, i_Cmd.ID) Then
												Continue For
											Else
												' An ID ending in "_PO_N" also flags the feature as
												' IsNebenRPS.
												i_VM.FeatureOrOperation.IsNebenRPS = True
											End If
										End If

										i_VM.IsMarkedForWriteIt = True
										i_VM.IsAlreadyPresentInPP = False


										i_VM.ArmAssignment = Read_ArmAssignmentFromCommand(i_Cmd)


										' No duplicate check is made, so a second command with the
										' same ID adds the view model again.
										i_VM_MarkedFeaturesAndOperations.Add(i_VM)

										If RPSStarted = False Then
											Dim i_ViewModelCmd = i_Cmd
											RPSStarted = True
										End If

										Dim i_ViewModelCmd1 = i_Cmd
										Exit For
									Next
								End If
							End If

						End If
				End Select
			Next

		Catch ex As Exception
			' Rethrown so that the worker passes the exception to RunWorkerCompleted in e.Error.
			Throw
		End Try

	End Sub


	Private Sub BwAsync_RunWorkerCompleted(ByVal sender As Object, ByVal e As RunWorkerCompletedEventArgs)

		Dim MethodName As String = String.Format("{0} - {1}", ConstClassName, "BwAsync_RunWorkerCompleted")

		Try
			' After an error the list is emptied, so Browse_PPForPOPoints returns no partial
			' matches.
			If e.Error IsNot Nothing Then
				i_VM_MarkedFeaturesAndOperations.Clear()
				CustomMessageBox.Show(e.Error.Message)
			Else
				If Not e.Cancelled Then
					i_VM_MainWindow.VM_StatusBar.Hauptaktivität.Text = CSVFeaturesPresenter.Localize.Activity.Ready
				End If
			End If


		Catch ex As Exception
			CustomMessageBox.Show(ex.Message, MethodName, MessageBoxButton.OK, MessageBoxImage.Warning)
		Finally

			' Cursor, progress display and PC-DMIS visibility are restored whether the scan
			' succeeded, failed or was cancelled.
			CSVToPCDConverter_NS.ViewModel.Services.PresenterServices.SetCursorDefault(i_VM_MainWindow)

			i_VM_StatusBar.ProgressBar.Visibility = Visibility.Hidden
			i_VM_StatusBar.Progress.Text = String.Empty

			If i_PCD IsNot Nothing Then
				i_PCD.Visible = True
			End If
		End Try
	End Sub


	Sub BwAsync_ProgressChanged(ByVal sender As Object, ByVal e As ProgressChangedEventArgs)
		Dim MethodName As String = String.Format("{0} - {1}", ConstClassName, "BwAsync_ProgressChanged")

		Try

			If i_VM_StatusBar.ProgressBar IsNot Nothing Then
				i_VM_StatusBar.ProgressBar.Visibility = Visibility.Visible
			End If
			Dim percentagenumber = e.ProgressPercentage
			i_VM_StatusBar.Progress.Visibility = Visibility.Visible

			Dim _StatusInfo As ClsStatusBarInfo = CType(e.UserState, ClsStatusBarInfo)

			i_VM_StatusBar.ProgressBar.Value = percentagenumber
			i_VM_StatusBar.Progress.Text = CStr(percentagenumber) & "%"

		Catch ex As Exception
			CustomMessageBox.Show(ex.Message, MethodName, MessageBoxButton.OK, MessageBoxImage.Warning)
		End Try

	End Sub

#Region "Read from Command, Property etc."


	''' <summary>
	''' Checks master, then slave, then both arms, so the first true flag wins; if none is set, the
	''' enum's default value is returned.
	''' </summary>
	Private Function Read_ArmAssignmentFromCommand(ByVal cmd As PCDLRN.Command) As Common.ProcessINSFile.ProcessINSFile.ENUM_ARMASSIGNMENT

		Dim MethodName As String = String.Format("{0} - {1}", ConstClassName, "Read_ArmAssignmentFromCommand")
		Dim _ArmAssignment As Common.ProcessINSFile.ProcessINSFile.ENUM_ARMASSIGNMENT

		Try

			If cmd.MasterArm Then
				_ArmAssignment = ENUM_ARMASSIGNMENT.MASTER
			ElseIf cmd.SlaveArm Then
				_ArmAssignment = ENUM_ARMASSIGNMENT.SLAVE
			ElseIf cmd.BothArms Then
				_ArmAssignment = ENUM_ARMASSIGNMENT.BOTH
			End If

		Catch ex As Exception
			CustomMessageBox.Show(ex.Message, MethodName, MessageBoxButton.OK, MessageBoxImage.Warning)
		End Try

		Return _ArmAssignment

	End Function

#End Region

End Class
