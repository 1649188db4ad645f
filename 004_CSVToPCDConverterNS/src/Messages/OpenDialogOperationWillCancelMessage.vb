Namespace Messages
	''' <summary>
	''' Stores the workspace view model exactly as passed. Nothing is not rejected, so receivers
	''' must allow for it.
	''' </summary>
	Public Class OpenDialogOperationWillCancelMessage

#Region "Fields, Enums"

#End Region

#Region "Constructors, Loaded"

		''' <summary>
		''' Creates a new Instance of the <see cref="OpenDialogOperationWillCancelMessage" /> class.
		''' </summary>
		''' <param name="_WorkspaceView"></param>
		Public Sub New(ByVal _WorkspaceView As CSVToPCDConverter_NS.ViewModel.ViewModel_Workspace)
			Me.WorkspaceView = _WorkspaceView

		End Sub

#End Region

#Region "Properties,...."

		''' <summary>
		''' The Workspace of CSVToPCDConverter Application
		''' </summary>
		Public Property WorkspaceView As ViewModel.ViewModel_Workspace

#End Region

#Region "Methods(public, private)"


#End Region

	End Class


End Namespace
