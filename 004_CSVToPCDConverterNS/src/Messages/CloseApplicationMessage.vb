Namespace Messages
	''' <summary>
	''' Receivers recognise this message by its type. SomeText is passed through as given, Nothing
	''' included.
	''' </summary>
	Public Class CloseApplicationMessage

#Region "Fields, Enums"

#End Region

#Region "Constructors, Loaded"

		''' <summary>
		''' Creates a new Instance of the <see cref="CloseApplicationMessage" /> class.
		''' </summary>
		''' <param name="_someText"></param>
		Public Sub New(ByVal _someText As String)
			Me.SomeText = _someText

		End Sub

#End Region

#Region "Properties,...."

		''' <summary>
		''' A random text
		''' </summary>
		Public Property SomeText As String

#End Region

#Region "Methods(public, private)"


#End Region

	End Class
End Namespace
