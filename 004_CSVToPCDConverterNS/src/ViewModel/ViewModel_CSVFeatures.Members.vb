Imports Common.ACS
Imports Common.BasisKlassen
Imports Common.PCDWrapper

Namespace ViewModel

    ''' <summary>
    ''' Members of the feature list presenter that its commands use and no other piece declares.
    ''' </summary>
    Partial Public Class ViewModel_CSVFeatures

        ''' <summary>Running numbers of the lines and planes an IP export creates; the full export starts them at 0.</summary>
        Public Property LineCounter As Integer
        Public Property PlaneCounter As Integer

        ''' <summary>Adds a measured duration to TimeItTakesList, once: an entry already listed is not added again.</summary>
        Public Sub AddTimeItTakes(_TimeItTakes As ClsTimeItTakes)
            If _TimeItTakes Is Nothing OrElse TimeItTakesList Is Nothing Then Return
            If Not TimeItTakesList.Contains(_TimeItTakes) Then TimeItTakesList.Add(_TimeItTakes)
        End Sub

#Region "Comments of the part program"

        Private _CommentListPresenter As ClsCommentListPresenter
        ''' <summary>The comment commands of the program read last and their marks.</summary>
        Public ReadOnly Property CommentListPresenter As ClsCommentListPresenter
            Get
                If _CommentListPresenter Is Nothing Then _CommentListPresenter = New ClsCommentListPresenter(Me)
                Return _CommentListPresenter
            End Get
        End Property

        ''' <summary>Marks the comment command in its program, so PC-DMIS runs it.</summary>
        Public Shared Sub Mark(_Comment As ClsCommandWrapper)
            If Not CanExecuteMarkedComment(_Comment) Then Return
            _Comment.Marked = True
            _Comment.ReDraw()
        End Sub

        ''' <summary>True for a comment command that is not marked yet.</summary>
        Public Shared Function CanExecuteMarkedComment(_Comment As ClsCommandWrapper) As Boolean
            Return _Comment IsNot Nothing AndAlso _Comment.IsComment AndAlso Not _Comment.Marked
        End Function

#End Region

#Region "Import of specific files (ViewModel_Commands.OnExecute_ImportSpecificFiles)"

        ''' <summary>Whether the part number differs from the one of the last import; only then is the measurement plan read again.</summary>
        Public Property PartNumberChanged As Boolean

        ''' <summary>The product or feature the imported files belong to.</summary>
        Public Property Geometry As String = String.Empty

        ''' <summary>The project folder the files are imported into.</summary>
        Public Property WorkingDirectory As String = String.Empty

        Private _CB As ClsCallbackModule
        ''' <summary>The event list of the import run.</summary>
        Public ReadOnly Property CB As ClsCallbackModule
            Get
                If _CB Is Nothing Then _CB = New ClsCallbackModule
                Return _CB
            End Get
        End Property

#End Region

    End Class

End Namespace
