Namespace ViewModel

    ''' <summary>
    ''' Command handlers of ViewModel_FeaturesAndOperationsInExecutionOrder.Commands.vb.
    ''' </summary>
    Partial Public Class ViewModel_FeaturesAndOperationsInExecutionOrder

        ''' <summary>
        ''' OnExecute_Command_SelectByLikeOperator takes its search pattern from the ID of a
        ''' ViewModel_CSVFeature parameter, so only such a parameter enables the command.
        ''' </summary>
        Private Function Command_SelectByLikeOperator_CanExecute(obj As Object) As Boolean
            Return TypeOf obj Is ViewModel_CSVFeature
        End Function

        ''' <summary>
        ''' A double click on a row expands the group holding it, as the search by Like operator
        ''' does for the row it finds. Without a row parameter the selected item is used.
        ''' </summary>
        Private Sub Command_LeftMouseDoubleClick_Executed(obj As Object)
            Dim s As String = $"{ConstClassName} - {NameOf(Command_LeftMouseDoubleClick)}"
            Try
                Dim target As ViewModel_FeatureAndOperation = If(TryCast(obj, ViewModel_FeatureAndOperation), SelectedItem)
                If target IsNot Nothing AndAlso CollectionView_FeatureAndOperation IsNot Nothing AndAlso
                    CollectionView_FeatureAndOperation.Groups IsNot Nothing Then
                    ExpandGroupContaining(target, CollectionView_FeatureAndOperation.Groups)
                End If
            Catch ex As Exception
                s_dialogService.ShowError(ex.Message, s)
            End Try
        End Sub

        Private Function Command_LeftMouseDoubleClick_CanExecute(obj As Object) As Boolean
            Return TypeOf obj Is ViewModel_FeatureAndOperation OrElse SelectedItem IsNot Nothing
        End Function

    End Class

End Namespace
