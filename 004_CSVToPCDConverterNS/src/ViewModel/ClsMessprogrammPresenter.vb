' Holds one ClsPPWrapper instance, set by the constructor or later through WrappedPP, with no
' further logic of its own.
Imports Common.WpfCustomControlLib
Imports System.Windows
Imports Common.PCDWrapper
Imports PCDLRN

Namespace ViewModel

	Public Class ClsMessprogrammPresenter

#Region "Private Constants"
		Private Const ConstClassName As String = "ClsMessprogrammPresenter"
#End Region ' Private Constants

#Region "Properties"

		Private _WrappedPP As ClsPPWrapper

		Property WrappedPP As ClsPPWrapper
			Get
				Return _WrappedPP
			End Get
			Set(ByVal value As ClsPPWrapper)
				_WrappedPP = value
			End Set
		End Property

#Region "Private Methods"
#End Region ' Private Methods

#End Region ' Properties

#Region "Constructor"
		''' <summary>
		''' Leaves WrappedPP as Nothing until a caller assigns it.
		''' </summary>
		Public Sub New()
		End Sub

		''' <summary>
		''' An exception while storing the wrapper is shown in a message box and not rethrown, so
		''' construction still completes.
		''' </summary>
		Public Sub New(ByVal _WrappedPP As ClsPPWrapper)
			Dim MethodenName As String = String.Format("{0} - Sub New()", ConstClassName)

			Try
				Me.WrappedPP = _WrappedPP
			Catch ex As Exception
				CustomMessageBox.Show(ex.Message, MethodenName, MessageBoxButton.OK, MessageBoxImage.Exclamation)
			End Try
		End Sub


#End Region ' Constructor

	End Class

End Namespace
