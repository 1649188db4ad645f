Imports System.Windows
Imports AvalonDock.Presentation
Imports AvalonDock.Presentation.Messages
Imports Common.BasisKlassen
Imports Common.QuavoRioPresenter.ViewModel
Imports Common.WpfCustomControlLib
Imports CommunityToolkit.Mvvm.ComponentModel
Imports CommunityToolkit.Mvvm.Messaging
Imports CSVToPCDConverter_NS.ViewModel

''' <summary>
''' This is the place where the messages sent via the Messenger from any class in the project are caught.
''' </summary>
Public Class ClsMessageListenerAvalonDockPresenter
	Inherits ObservableRecipient

#Region "Fields, Enums"

	Private Const ConstClassName As String = "ClsMessageListenerAvalonDockPresenter"

#End Region

#Region "Constructors, Loaded"

	''' <summary>
	''' Registering in the constructor means the listener receives ClosePaneMessage from the
	''' moment it is created, with no separate activation step.
	''' </summary>
	Sub New()
		Call Me.InitMessenger()
	End Sub

	Private Sub InitMessenger()
		' Register a message in some module
		MyBase.Messenger.Register(Of ClosePaneMessage)(Me, Sub(r, m)
			' Handle the message here, with r being the recipient and m being the
			' input message. Using the recipient passed as input makes it so that
			' the lambda expression doesn't capture "this", improving performance.
			Dim title As String = String.Format("{0} - {1}", ConstClassName, "ClosePaneMessage")

			Try
				' If the main window is not an Avalon_Window, or its DataContext is not a
				' ViewModel_Workspace, the message is ignored without any error shown.
				Dim currentMainWindow = TryCast(Application.Current.MainWindow, Avalon_Window)
				If currentMainWindow Is Nothing Then Return

				Dim workspaceVM = TryCast(CType(currentMainWindow, FrameworkElement).DataContext, ViewModel_Workspace)
				If workspaceVM Is Nothing Then Return

				' The pane is matched by the full type name carried in the message, not by
				' instance. If more than one open pane has that type, SingleOrDefault throws
				' and the catch shows the error instead of closing anything.
				Dim PCDApplicationWrapperPresenter As ClsLicenceInformationView = CType(workspaceVM._files.Where(Function(x) String.Equals(x.GetType.FullName, m.Type.FullName)).SingleOrDefault, ClsLicenceInformationView)
				If PCDApplicationWrapperPresenter IsNot Nothing Then
					workspaceVM._files.Remove(PCDApplicationWrapperPresenter)
				End If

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
