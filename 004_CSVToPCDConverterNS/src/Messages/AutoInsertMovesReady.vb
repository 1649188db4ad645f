Imports System.Windows
Imports Common.BasisKlassen
Imports Common.WpfCustomControlLib

Namespace Messages

	'''<summary>
	'''Represents a message which is sent via the WeakReferenceMessenger
	'''</summary>
	Public Class AutoInsertMovesReady

#Region "Fields, Enums"

#End Region

#Region "Constructors, Loaded"

		''' <summary>
		''' Creates a new Instance of the <see cref="AutoInsertMovesReady" /> class.
		''' </summary>
		''' <param name="_Cmd"></param>
		Public Sub New(ByVal _Cmd As PCDLRN.Command)

			Try
				Me.Cmd = _Cmd

			Catch ex As Exception
				Call CustomMessageBox.Show(ex.Message, "AutoInsertMovesInProgress", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Exclamation)
			End Try

		End Sub

#End Region

#Region "Properties,...."

		''' <summary>
		''' Property needed for WeakReferenceMessenger
		''' </summary>
		Public Property Cmd As PCDLRN.Command

#End Region

#Region "Methods(public, private)"


#End Region

	End Class

End Namespace
