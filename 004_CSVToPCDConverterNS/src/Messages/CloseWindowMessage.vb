' Carries a single Window, set by its constructor, to whoever receives it.
Imports System.Windows

Namespace Messages
	Public Class CloseWindowMessage
		Public Sub New(ByVal _WindowToClose As Window)
			Me.WindowToClose = _WindowToClose

		End Sub

		Public Property WindowToClose As Window

	End Class
End Namespace
