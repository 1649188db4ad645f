' Message bundling a ClsFeaturesThatCouldNotBeWritten object, the workspace and feature list taken
' from it, and a writable nullable DialogResult.
Imports CSVToPCDConverter_NS.ViewModel

Namespace Messages
	Public Class OpenDialogFeaturesCouldNotBeWrittenMessage

#Region "Fields, Enums"

#End Region

#Region "Constructors, Loaded"

		''' <summary>
		''' Creates a new Instance of the <see cref="OpenDialogFeaturesCouldNotBeWrittenMessage" /> class.
		''' </summary>
		''' <param name="_FeaturesCouldNotBeWrittenPresenter"></param>
		Public Sub New(ByVal _FeaturesCouldNotBeWrittenPresenter As ClsFeaturesThatCouldNotBeWritten)
			Me.FeaturesCouldNotBeWrittenPresenter = New ClsFeaturesThatCouldNotBeWritten()
			Me.FeaturesCouldNotBeWrittenPresenter = _FeaturesCouldNotBeWrittenPresenter
			' These two values are read once here, so later reassignment of them on the source
			' object is not reflected; a Nothing argument throws at this line.
			Me.WorkspacePresenter = Me.FeaturesCouldNotBeWrittenPresenter.WorkspacePresenter
			Me.ListWithFeaturePresenterThatCouldNotBeWritten = Me.FeaturesCouldNotBeWrittenPresenter.ListWithFeaturePresenterThatCouldNotBeWritten

		End Sub

#End Region

#Region "Properties,...."

		Public Property FeaturesCouldNotBeWrittenPresenter As ClsFeaturesThatCouldNotBeWritten

		Public Property WorkspacePresenter As ViewModel_Workspace


		''' <summary>
		''' Same list instance as the source object's, so added or removed entries show through
		''' both.
		''' </summary>
		Public Property ListWithFeaturePresenterThatCouldNotBeWritten As List(Of ViewModel_FeatureAndOperation)

		''' <summary>
		''' The return value of the dialog
		''' </summary>
		Public Property DialogResult() As Boolean?

#End Region

#Region "Methods(public, private)"


#End Region

	End Class


End Namespace
