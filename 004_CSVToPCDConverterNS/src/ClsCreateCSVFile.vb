' Turns a set of CSV files into companion files that list their left features, while driving the
' status bar and cursor of the main window. The async method first runs BeginWork on the UI
' thread, then processes each file on a background task and finally restores the UI in EndWork.
' The shared dialog, localization and dispatcher services are process-wide and can be swapped
' through the setters. Instance fields carry state across one run: the file list, the last import
' result and the last output file. Concurrent runs on one instance would therefore overwrite each
' other's state.
Imports System.Diagnostics
Imports System.IO
Imports System.Threading
Imports System.Windows
Imports System.Windows.Input
Imports Common.BasisKlassen
Imports Common.BasisKlassen.Messages
Imports Common.MTObservableCollection
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.WpfCustomControlLib
Imports CommunityToolkit.Mvvm.Messaging
Imports CSVToPCDConverter_NS.ViewModel
Imports CSVToPCDConverter_NS.ViewModel.Services

Public Class ClsCreateCSVFile
	Private Const ConstClassName As String = "ClsCreateCSVFile"
	Private ReadOnly CSVFeaturePresenter As ViewModel_CSVFeatures

	Private MainWindowPresenter As ViewModel_MainWindow
	Private StatusBarPresenter As Common.Presentation.StatusBarViewModel.ClsStatusBarPresenter
	''' <summary>
	''' Shared defaults serve every instance until a setter replaces them.
	''' </summary>
	Private Shared s_dialogService As IUserDialogService = New MessageBoxUserDialogService()
	Private Shared s_localizationService As ILocalizationService = New ResxLocalizationService()
	Private Shared s_uiDispatcherService As IUIDispatcherService = New WpfUIDispatcherService()

	''' <summary>
	''' Nothing is rejected with ArgumentNullException, so the shared service is never left unset;
	''' the same holds for the two setters below.
	''' </summary>
	Public Shared Sub SetDialogService(ByVal dialogService As IUserDialogService)
		ArgumentNullException.ThrowIfNull(dialogService, NameOf(dialogService))
		s_dialogService = dialogService
	End Sub

	Public Shared Sub SetLocalizationService(ByVal localizationService As ILocalizationService)
		ArgumentNullException.ThrowIfNull(localizationService, NameOf(localizationService))
		s_localizationService = localizationService
	End Sub

	Public Shared Sub SetUIDispatcherService(ByVal uiDispatcherService As IUIDispatcherService)
		ArgumentNullException.ThrowIfNull(uiDispatcherService, NameOf(uiDispatcherService))
		s_uiDispatcherService = uiDispatcherService
	End Sub

	''' <summary>
	''' Initializes a new instance of the <see cref="ClsCreateCSVFile"/> class.
	''' </summary>
	''' <param name="_CSVFeaturePresenter">The CSV feature presenter.</param>
	Public Sub New(ByVal _CSVFeaturePresenter As ViewModel_CSVFeatures)
		Dim caption As String = $"{ConstClassName} - Sub New()"

		Try
			CSVFeaturePresenter = _CSVFeaturePresenter
			' The converter is built once from the presenter's CSV settings and localization. If
			' this throws, the error is only shown and CSVFeatures stays Nothing.
			CSVFeatures = New ClsCSVFeatures(CSVFeaturePresenter.VM_CSVSettings.CSVSettings, CSVFeaturePresenter.Localize)
		Catch ex As Exception
			s_dialogService.ShowError(ex.Message, caption)
		End Try
	End Sub

	Private Sub BeginWork()
		StatusBarPresenter.ProgressBar.IsIndeterminate = False
		StatusBarPresenter.ProgressBar.Maximum = 100
		StatusBarPresenter.ProgressBar.Visibility = Visibility.Visible
		MainWindowPresenter.Cursor = Cursors.Wait
	End Sub

	''' <summary>
	''' Each report is posted to the WPF dispatcher without waiting, so the background loop is not
	''' blocked by UI updates; a Nothing report only breaks into an attached debugger.
	''' </summary>
	Private Sub UpdateProgress(ByVal statusBarInfo As ClsStatusBarInfo)
		' Anonymous function Invoke Statusbar Update
		Application.Current.Dispatcher.InvokeAsync(Sub()
													   If statusBarInfo Is Nothing Then
														   Debugger.Break()
													   Else
														   StatusBarPresenter.ProgressBar.IsIndeterminate = False
														   StatusBarPresenter.ProgressBar.Visibility = Visibility.Visible
														   StatusBarPresenter.Progress.Visibility = Visibility.Visible

														   With StatusBarPresenter.ProgressBar
															   .Maximum = statusBarInfo.PGBMaximum
															   .Value = statusBarInfo.Value
															   .Text = statusBarInfo.ProgressbarOne.Text
														   End With

														   StatusBarPresenter.Hauptaktivität.Text = statusBarInfo.Message
													   End If
												   End Sub)
	End Sub

	''' <summary>
	''' The Nothing checks let the Finally block run safely even when BeginWork could not run, for
	''' example because VM_StatusBar was Nothing.
	''' </summary>
	Private Sub EndWork()
		If MainWindowPresenter IsNot Nothing Then
			MainWindowPresenter.Cursor = Cursors.Arrow
		End If
		If StatusBarPresenter IsNot Nothing Then
			StatusBarPresenter.Hauptaktivität.Text = CSVFeaturePresenter.Localize.Activity.Ready
			StatusBarPresenter.Progress.Text = String.Empty
			StatusBarPresenter.ProgressBar.Visibility = Visibility.Hidden
		End If
	End Sub

	Public ReadOnly Property Localize As Common.Localization.CSVConverterView.ViewModel.LocalizeCSV
		Get
			Return CSVFeaturePresenter.Localize
		End Get
	End Property

	Private CSVFileNames As String()
	Private ReadOnly CSVFeatures As ClsCSVFeatures
	Private returnValue As ENUM_IMPORT_ERRORS
	Dim i_Date1 As Date

	Private FIOut As FileInfo


#Disable Warning BC42105 ' Funktion gibt nicht für alle Codepfade einen Wert zurück
#Disable Warning BC42106 ' Funktion gibt nicht für alle Codepfade einen Wert zurück

	''' <summary>
	''' Creates the CSV file asynchronous.
	''' </summary>
	''' <param name="_CSVFileNames">The csv file names.</param>
	''' <param name="cancellationToken">The cancellation token.</param>
	Public Async Function CreateCSVFileWithAlsoTheLeftCSVFeaturesAsync(ByVal _CSVFileNames As String(), Optional ByVal cancellationToken As CancellationToken = Nothing) As Task

		Dim Caption As String = $"{ConstClassName} - {NameOf(CreateCSVFileWithAlsoTheLeftCSVFeaturesAsync)}"
		' Presenters are read at call time rather than in the constructor, so each run uses the
		' main window current at that moment.
		MainWindowPresenter = CSVFeaturePresenter.VM_MainWindow
		StatusBarPresenter = MainWindowPresenter.VM_StatusBar

		CSVFileNames = _CSVFileNames
		i_Date1 = Date.Now()

		Try
			' The progress bar and wait cursor are set before any background work starts.
			Await s_uiDispatcherService.InvokeAsync(Sub() BeginWork())

			Dim Progress As New Progress(Of ClsStatusBarInfo)(AddressOf UpdateProgress)
			Await Task.Run(
				Sub()
					' A single report of 1 out of 100 is sent, so the bar shows only that the run
					' has started, not how far it has got.
					CType(Progress, IProgress(Of ClsStatusBarInfo)).Report(New ClsStatusBarInfo() With {
						   .Value = 1,
						   .PGBMaximum = 100
						   })

					For Each CsvFileName As String In CSVFileNames

						' Cancellation is checked only between files, so a file that is already
						' being converted always finishes.
						cancellationToken.ThrowIfCancellationRequested()

						Dim FIn As FileInfo = New FileInfo(CsvFileName)
						' The settings are saved before conversion, so the last chosen file is
						' remembered even if its conversion fails.
						My.Settings.sLastSelectedCSVFile = FIn.FullName
						My.Settings.sLastSelectedCSVFileDirectory = FIn.DirectoryName
						My.Settings.Save()

						Dim LeftFeatures As New List(Of String)
						' The converter fills LeftFeatures with output lines, and its result
						' decides whether a companion file is written.
						returnValue = CSVFeatures.CreateFile_WithAlsoTheLeftCSVFeatures(FIn.FullName, LeftFeatures, Nothing, Nothing)

						Select Case returnValue

							Case ENUM_IMPORT_ERRORS.Sucessfull

							Case ENUM_IMPORT_ERRORS.Sucessfull_With_LeftFeatures

								' The extension is cut off and "_LR" is inserted before it:
								' "part.csv" minus ".csv" gives "part", which becomes
								' "part_LR.csv".
								Dim filename As String = FIn.FullName.Substring(0, FIn.FullName.Length - FIn.Extension.Length)
								FIOut = New FileInfo(filename & "_LR" & FIn.Extension)

								' FileMode.Create overwrites an existing _LR file; disposing the
								' StreamWriter also closes this stream.
								Dim fsSource As FileStream = New FileStream(FIOut.FullName, FileMode.Create, FileAccess.Write)
								Using sw As StreamWriter = New StreamWriter(fsSource)
									For Each line As String In LeftFeatures
										sw.WriteLine(line)
									Next
								End Using

						End Select

					Next

				End Sub, cancellationToken)

			' End Stopwatch here

			Dim Date2 As DateTime = Date.Now()
			Dim TimSpan As New TimeSpan(Date2.Ticks - i_Date1.Ticks)

			Dim CaptionMsg As String = Localize.Activity.Messagbox_AddLeftFeatures_Caption

			' returnValue and FIOut hold the outcome of the last file processed, so the message
			' sent through the messenger reports only that file.
			Select Case returnValue
				Case ENUM_IMPORT_ERRORS.Sucessfull

					Dim MessageMsg As String = Localize.Activity.Messagbox_AddLeftFeatures_Message_LeftFeaturesFound
					Dim MessageMsg2 As String = Localize.Activity.Messagbox_AddLeftFeatures_Message_OperationGetCancelled
					Dim Message As String = $"{MessageMsg}{Environment.NewLine}{Environment.NewLine}{MessageMsg2}"
					Dim MessageCtx As SentMessagboxMessage = New SentMessagboxMessage(Message, CaptionMsg, MessageBoxButton.OK, MessageBoxImage.Warning)
					WeakReferenceMessenger.Default.Send(MessageCtx)

				Case ENUM_IMPORT_ERRORS.Sucessfull_With_LeftFeatures

					Dim MessageMsg As String = Localize.Activity.Messagbox_AddLeftFeatures_Message_TheFile
					Dim MessageMsg2 As String = Localize.Activity.Messagbox_AddLeftFeatures_Message_WithTheLeftFeaturesHasBeenCreated
					Dim Message As String = $"{MessageMsg}{Environment.NewLine}{Environment.NewLine}{FIOut.Name}{Environment.NewLine}{Environment.NewLine}{MessageMsg2}"
					Dim MessageCtx As SentMessagboxMessage = New SentMessagboxMessage(Message, CaptionMsg, MessageBoxButton.OK, MessageBoxImage.Warning)
					WeakReferenceMessenger.Default.Send(MessageCtx)

			End Select


		Catch ex As OperationCanceledException
			' A cancellation is only traced, with no dialog for the user.
			Trace.WriteLine($"{Caption}: {ex.Message}")
		Catch ex As Exception
			s_dialogService.ShowError(ex.Message, Caption)
		Finally
			' Invoke waits for the UI reset, so the cursor and status bar are restored before the
			' returned task completes, whether the run succeeded, failed or was cancelled.
			s_uiDispatcherService.Invoke(Sub() EndWork())
		End Try
	End Function

#Enable Warning BC42105 ' Funktion gibt nicht für alle Codepfade einen Wert zurück
#Enable Warning BC42106 ' Funktion gibt nicht für alle Codepfade einen Wert zurück

End Class
