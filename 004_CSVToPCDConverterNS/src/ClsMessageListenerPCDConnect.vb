Imports System.Windows
Imports AvalonDock.Presentation
Imports AvalonDock.Presentation.Messages
Imports Common.BasisKlassen
Imports Common.WpfCustomControlLib
Imports CommunityToolkit.Mvvm.ComponentModel
Imports CommunityToolkit.Mvvm.Messaging
Imports CSVToPCDConverter_NS.ViewModel

''' <summary>
''' Listens for PCDIsConnectedMessage from Common.PCDConnect.
''' </summary>
Public Class ClsMessageListenerPCDConnect
	Inherits ObservableRecipient

#Region "Fields, Enums"

	Private Const ConstClassName As String = "ClsMessageListenerPCDConnect"

#End Region

#Region "Constructors, Loaded"

	Sub New()
		Call Me.InitMessenger()
	End Sub

	Private Sub InitMessenger()
		' Register a message in some module
		MyBase.Messenger.Register(Of Common.PCDConnect.Messages.PCDIsConnectedMessage)(Me, Sub(r, m)
			' Handle the message here, with r being the recipient and m being the
			' input message. Using the recipient passed as input makes it so that
			' the lambda expression doesn't capture "this", improving performance.
			Dim title As String = String.Format("{0} - {1}", ConstClassName, "PCDIsConnectedMessage")

			Try
				Try
					Dim mainWindow = TryCast(Application.Current.MainWindow, Avalon_Window)

				Catch ex As Exception


				End Try

			Catch ex As Exception
				Call CustomMessageBox.Show(String.Format("{0} - {1}", title, ex.Message, Environment.NewLine), title,
				                           System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Exclamation)
			End Try

		End Sub)

	End Sub

#End Region

#Region "Properties,...."

#End Region

#Region "Methods(public, private)"


#End Region

End Class
