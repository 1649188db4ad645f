Imports System.Globalization

Namespace Messages
	Public Class CloseDialogOperationWillCancelMessage

#Region "Fields, Enums"

#End Region

#Region "Constructors, Loaded"

		''' <summary>
		''' Creates a new Instance of the <see cref="CloseDialogOperationWillCancelMessage" /> class.
		''' </summary>
		''' <param name="_CultureString"></param>
		Public Sub New(ByVal _CultureString As String)
			' An unknown culture name makes this constructor throw CultureNotFoundException, and
			' Nothing throws ArgumentNullException. No fallback culture is used.
			Me.CultureInfo = New CultureInfo(_CultureString)

		End Sub

#End Region

#Region "Properties,...."

		''' <summary>
		''' The culture info the closing dialog message should be shown in
		''' </summary>
		Public Property CultureInfo As CultureInfo

#End Region

#Region "Methods(public, private)"


#End Region

	End Class
End Namespace
