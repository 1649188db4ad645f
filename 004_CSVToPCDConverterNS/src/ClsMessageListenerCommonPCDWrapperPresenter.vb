Imports System.Windows
Imports AvalonDock.Presentation
Imports AvalonDock.Presentation.Messages
Imports Common.BasisKlassen
Imports Common.WpfCustomControlLib
Imports CommunityToolkit.Mvvm.ComponentModel
Imports CommunityToolkit.Mvvm.Messaging
Imports CSVToPCDConverter_NS.ViewModel

''' <summary>
''' Opens and closes PCD application wrapper panes by adding the presenter carried in the
''' message to the workspace's _files collection, or removing it from there.
''' </summary>
Public Class ClsMessageListenerCommonPCDWrapperPresenter
	Inherits ObservableRecipient

#Region "Fields, Enums"

	Private Const ConstClassName As String = "ClsMessageListenerCommonPCDWrapperPresenter"

#End Region

#Region "Constructors, Loaded"

	Sub New()
		Call Me.InitMessenger()
	End Sub

	Private Sub InitMessenger()
		' Register a message in some module
		MyBase.Messenger.Register(Of Common.PCDWrapperPresenter.Messages.MessageShowPCDApplicationWrapperPresenter)(Me, Sub(r, m)
			' Handle the message here, with r being the recipient and m being the
			' input message. Using the recipient passed as input makes it so that
			' the lambda expression doesn't capture "this", improving performance.
			Dim title As String = String.Format("{0} - {1}", ConstClassName, "MessageShowPCDApplicationWrapperPresenter")

			Try
				' The main window is not checked for Nothing here. If it is not an
				' Avalon_Window, reading DataContext throws and the catch shows the error.
				Dim mainWindow As FrameworkElement = TryCast(Application.Current.MainWindow, Avalon_Window)
				Dim test = mainWindow.DataContext
				Dim workspaceViewModel = TryCast(mainWindow.DataContext, ViewModel_Workspace)
				If workspaceViewModel IsNot Nothing Then workspaceViewModel._files.Add(m.PCDApplicationWrapperPresenter)

			Catch ex As Exception
				Call CustomMessageBox.Show(ex.Message, title, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Exclamation)
			End Try

		End Sub)

		MyBase.Messenger.Register(Of Common.PCDWrapperPresenter.Messages.MessageClosePCDApplicationWrapperPresenter)(Me, Sub(r, m)
			' Handle the message here, with r being the recipient and m being the
			' input message. Using the recipient passed as input makes it so that
			' the lambda expression doesn't capture "this", improving performance.
			Dim title As String = String.Format("{0} - {1}", ConstClassName, "MessageClosePCDApplicationWrapperPresenter")

			Try
				Dim mainWindow As FrameworkElement = TryCast(Application.Current.MainWindow, Avalon_Window)
				Dim test = mainWindow.DataContext
				Dim workspaceViewModel = TryCast(mainWindow.DataContext, ViewModel_Workspace)
				' Removal matches the exact instance carried by the message, whereas
				' ClosePaneMessage matches panes by type name.
				If workspaceViewModel IsNot Nothing Then workspaceViewModel._files.Remove(m.PCDApplicationWrapperPresenter)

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
