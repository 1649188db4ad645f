Imports System.Windows
Imports AvalonDock.Presentation
Imports AvalonDock.Presentation.Messages
Imports Common.BasisKlassen
Imports Common.WpfCustomControlLib
Imports CommunityToolkit.Mvvm.ComponentModel
Imports CommunityToolkit.Mvvm.Messaging
Imports CSVToPCDConverter_NS.ViewModel
Imports Common.Presentation

''' <summary>
''' Listens for the shared messages from Common.BasisKlassen: message box requests, cursor
''' switches, timing notices and status bar updates. Any error in a handler is shown in a
''' message box titled with this class and the message name.
''' </summary>
Public Class ClsMessageListenerCommonBasisKlassen
	Inherits ObservableRecipient

#Region "Fields, Enums"

	Private Const ConstClassName As String = "ClsMessageListenerCommonBasisKlassen"

#End Region

#Region "Constructors, Loaded"

	Sub New()
		Call Me.InitMessenger()
	End Sub

	Private Sub InitMessenger()
		' Register a message in some module
		MyBase.Messenger.Register(Of Common.BasisKlassen.Messages.SentMessagboxMessage)(Me, Sub(r, m)
			' Handle the message here, with r being the recipient and m being the
			' input message. Using the recipient passed as input makes it so that
			' the lambda expression doesn't capture "this", improving performance.
			Dim title As String = String.Format("{0} - {1}", ConstClassName, "SentMessagboxMessage")

			Try
				' The inner try first shows the box owned by the main window. If that throws,
				' it shows an unowned box instead. Either way the result is written back into
				' the message, so the sender can read the user's choice once Send returns.
				Try

					Dim mainWindow = TryCast(Application.Current.MainWindow, Avalon_Window)
					m.MessageBoxResult = CustomMessageBox.Show(mainWindow, m.Message, m.Caption, m.MessageBoxButton, m.MessageBoxImage)

				Catch showException As Exception
					m.MessageBoxResult = CustomMessageBox.Show(m.Message, m.Caption, m.MessageBoxButton, m.MessageBoxImage)
				End Try
			Catch ex As Exception

				' Reached only when the fallback box also throws. The original message text is
				' appended so it is not lost.
				Call CustomMessageBox.Show($"{ex.Message}{Environment.NewLine}{Environment.NewLine} Message = {m.Message}", title,
				                           System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Exclamation)
			End Try

		End Sub)

		' Register a message in some module
		MyBase.Messenger.Register(Of Common.BasisKlassen.BasisMessages.SwitchCursor)(Me, Sub(r, m)
			' Handle the message here, with r being the recipient and m being the
			' input message. Using the recipient passed as input makes it so that
			' the lambda expression doesn't capture "this", improving performance.
			Dim title As String = String.Format("{0} - {1}", ConstClassName, "SwitchCursor")

			Try
				Dim mainWindow = TryCast(Application.Current.MainWindow, Avalon_Window)
				' The cursor is set on the main window only, so it applies to that window and
				' its children.
				If mainWindow IsNot Nothing Then CType(mainWindow, FrameworkElement).Cursor = m.Cursor
				CSVToPCDConverter_NS.ViewModel.Services.PresenterServices.PumpEvents()

			Catch ex As Exception
				Call CustomMessageBox.Show(ex.Message, title, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Exclamation)

			End Try

		End Sub)

		' Register a message in some module
		MyBase.Messenger.Register(Of Common.BasisKlassen.Messages.TimeItTakesMessage)(Me, Sub(r, m)
			' Handle the message here, with r being the recipient and m being the
			' input message. Using the recipient passed as input makes it so that
			' the lambda expression doesn't capture "this", improving performance.
			Dim title As String = String.Format("{0} - {1}", ConstClassName, "TimeItTakesMessage")

			Try
				Dim mainWindow = TryCast(Application.Current.MainWindow, Avalon_Window)
				If mainWindow IsNot Nothing Then
					Dim workspace = TryCast(CType(mainWindow, FrameworkElement).DataContext, ViewModel_Workspace)
				End If
				CSVToPCDConverter_NS.ViewModel.Services.PresenterServices.PumpEvents()
			Catch ex As Exception
				Call CustomMessageBox.Show(ex.Message, title, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Exclamation)
			End Try

		End Sub)

		MyBase.Messenger.Register(Of Common.BasisKlassen.Messages.UpdateStatusBarMessage)(Me, Sub(r, m)
			' Handle the message here, with r being the recipient and m being the
			' input message. Using the recipient passed as input makes it so that
			' the lambda expression doesn't capture "this", improving performance.
			Dim title As String = String.Format("{0} - {1}", ConstClassName, "UpdateStatusBarMessage")

			Try
				Dim mainWindow = TryCast(Application.Current.MainWindow, Avalon_Window)
				If mainWindow IsNot Nothing Then
					Dim workspace = TryCast(CType(mainWindow, FrameworkElement).DataContext, ViewModel_Workspace)
					If workspace IsNot Nothing Then
						' Only the final status bar presenter is checked. If VM_CSVFeatures or
						' VM_MainWindow is Nothing, a NullReferenceException goes to the catch
						' and is shown as a message box.
						Dim StatusBarPresenter = workspace.VM_CSVFeatures.VM_MainWindow.VM_StatusBar

						If StatusBarPresenter IsNot Nothing Then
							StatusBarPresenter.Hauptaktivität.Text = m.StatusBarInfo.Message
							StatusBarPresenter.ProgressBar.Visibility = m.StatusBarInfo.ProgressbarOne.Visibility
							StatusBarPresenter.ProgressBar.IsIndeterminate = m.StatusBarInfo.ProgressbarOne.IsIndeterminate
							' Value, Maximum and text are copied only when bar one is Visible.
							' Hidden clears the text. Collapsed leaves the previous text and
							' its visibility as they were.
							If m.StatusBarInfo.ProgressbarOne.Visibility = Visibility.Visible Then
								StatusBarPresenter.ProgressBar.Value = m.StatusBarInfo.ProgressbarOne.Value
								StatusBarPresenter.ProgressBar.Maximum = m.StatusBarInfo.ProgressbarOne.Maximum
								StatusBarPresenter.Progress.Text = m.StatusBarInfo.ProgressbarOne.Text
								StatusBarPresenter.Progress.Visibility = m.StatusBarInfo.ProgressbarOne.Visibility
							ElseIf m.StatusBarInfo.ProgressbarOne.Visibility = Visibility.Hidden Then
								StatusBarPresenter.Progress.Text = String.Empty
								StatusBarPresenter.Progress.Visibility = m.StatusBarInfo.ProgressbarOne.Visibility
							End If

							' Bar two is optional on the status bar. Any visibility other than
							' Visible clears its text, but Value and Maximum keep their last
							' values.
							If StatusBarPresenter.ProgressBarTwo IsNot Nothing Then
								StatusBarPresenter.ProgressBarTwo.Visibility = m.StatusBarInfo.ProgressbarTwo.Visibility
								StatusBarPresenter.ProgressBarTwo.IsIndeterminate = m.StatusBarInfo.ProgressbarTwo.IsIndeterminate
								If m.StatusBarInfo.ProgressbarTwo.Visibility = Visibility.Visible Then
									StatusBarPresenter.ProgressBarTwo.Value = m.StatusBarInfo.ProgressbarTwo.Value
									StatusBarPresenter.ProgressBarTwo.Maximum = m.StatusBarInfo.ProgressbarTwo.Maximum
									StatusBarPresenter.ProgressBarTwo.Text = m.StatusBarInfo.ProgressbarTwo.Text
								Else
									StatusBarPresenter.ProgressBarTwo.Text = String.Empty
								End If
							End If
						End If
					End If

				End If
				CSVToPCDConverter_NS.ViewModel.Services.PresenterServices.PumpEvents()
			Catch ex As Exception
				Call CustomMessageBox.Show(ex.Message, title, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Exclamation)

			End Try

		End Sub)

	End Sub

#End Region

#Region "Properties,...."

#End Region

#Region "Methods(public, private)"


#End Region

End Class
