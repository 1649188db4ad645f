Imports CSVToPCDConverter_NS.ViewModel

Namespace Messages
	''' <summary>
	''' Carries no data at all. The message type alone is the signal to the receiver.
	''' </summary>
	Public Class CloseDialogFeaturesCouldNotBeWrittenMessage

#Region "Fields, Enums"

#End Region

#Region "Constructors, Loaded"

		''' <summary>
		''' Creates a new Instance of the <see cref="CloseDialogFeaturesCouldNotBeWrittenMessage" /> class.
		''' </summary>
		Public Sub New()

		End Sub

#End Region

#Region "Properties,...."

#End Region

#Region "Methods(public, private)"


#End Region

	End Class
End Namespace
