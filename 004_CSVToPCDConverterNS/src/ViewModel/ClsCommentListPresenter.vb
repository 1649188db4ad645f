Imports Common.BasisKlassen.RelayCommand
Imports Common.PCDWrapper

Namespace ViewModel

    ''' <summary>
    ''' The comment commands of the part program read into the feature list (WrappedCommands of
    ''' ViewModel_CSVFeatures) and their mark in PC-DMIS: a marked command is one the host runs.
    ''' The list is read anew on each access, so it always shows the commands read last.
    ''' </summary>
    Public Class ClsCommentListPresenter

        Private ReadOnly CSVFeaturesPresenter As ViewModel_CSVFeatures

        Public Sub New(_CSVFeaturesPresenter As ViewModel_CSVFeatures)
            CSVFeaturesPresenter = _CSVFeaturesPresenter
        End Sub

        ''' <summary>The comment commands in program order; empty while no program is read.</summary>
        Public ReadOnly Property Comments As List(Of ClsCommandWrapper)
            Get
                Dim wrapped = CSVFeaturesPresenter?.WrappedCommands
                If wrapped Is Nothing Then Return New List(Of ClsCommandWrapper)
                Return wrapped.Where(Function(c) c IsNot Nothing AndAlso c.IsComment).ToList()
            End Get
        End Property

        ''' <summary>The comment chosen in the list; Command_Mark and MarkselectedCommentsCommand act on it.</summary>
        Public Property SelectedComment As ClsCommandWrapper

        Private _MarkallcommentsCommand As RelayCommand
        ''' <summary>Marks every comment command; enabled while one of them is unmarked.</summary>
        Public ReadOnly Property MarkallcommentsCommand As RelayCommand
            Get
                If _MarkallcommentsCommand Is Nothing Then
                    _MarkallcommentsCommand = New RelayCommand(Sub() SetMarked(Comments, True),
                                                               Function() Comments.Any(Function(c) Not c.Marked))
                End If
                Return _MarkallcommentsCommand
            End Get
        End Property

        Private _UnMarkallCommentsCommand As RelayCommand
        ''' <summary>Unmarks every comment command; enabled while one of them is marked.</summary>
        Public ReadOnly Property UnMarkallCommentsCommand As RelayCommand
            Get
                If _UnMarkallCommentsCommand Is Nothing Then
                    _UnMarkallCommentsCommand = New RelayCommand(Sub() SetMarked(Comments, False),
                                                                 Function() Comments.Any(Function(c) c.Marked))
                End If
                Return _UnMarkallCommentsCommand
            End Get
        End Property

        Private _MarkselectedCommentsCommand As RelayCommand
        ''' <summary>Marks the selected comment (ViewModel_CSVFeatures.Mark).</summary>
        Public ReadOnly Property MarkselectedCommentsCommand As RelayCommand
            Get
                If _MarkselectedCommentsCommand Is Nothing Then
                    _MarkselectedCommentsCommand = New RelayCommand(Sub() ViewModel_CSVFeatures.Mark(SelectedComment),
                                                                    Function() ViewModel_CSVFeatures.CanExecuteMarkedComment(SelectedComment))
                End If
                Return _MarkselectedCommentsCommand
            End Get
        End Property

        Private Shared Sub SetMarked(_Comments As List(Of ClsCommandWrapper), _Marked As Boolean)
            For Each comment In _Comments
                If comment.Marked <> _Marked Then
                    comment.Marked = _Marked
                    comment.ReDraw()
                End If
            Next
        End Sub

    End Class

End Namespace
