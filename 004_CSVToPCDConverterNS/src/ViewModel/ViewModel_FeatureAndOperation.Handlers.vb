Imports System.Windows

Namespace ViewModel

    ''' <summary>
    ''' Handlers of Command_F9 (ViewModel_FeatureAndOperation.vb).
    ''' </summary>
    Partial Public Class ViewModel_FeatureAndOperation

        ''' <summary>
        ''' F9 on a row of the part program marks it for mapping. F9 on a row that is already
        ''' marked and fully mapped starts the update of the part program with the mapped features
        ''' (Module_ChangeManager_Mappen renames every marked, fully mapped row).
        ''' </summary>
        Private Sub MarkAsReadyForMapping_or_StartMapping()
            Dim message As String = $"{ConstClassName} - {NameOf(Command_F9)}"
            Try
                If Not IsMarkedForMapping Then
                    IsMarkedForMapping = True
                ElseIf IsMappedFully Then
                    Module_ChangeManager_Mappen.ChangeManagerMappen_FromBackgroundWorker(CSVFeaturesPresenter)
                End If
            Catch ex As Exception
                Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, message, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

        ''' <summary>
        ''' A row already used by another mapping is not offered again, and a marked row only once
        ''' its mapping is complete.
        ''' </summary>
        Private Function IsReadyForMappingProcess() As Boolean
            If IsAlreadyUsedForMapping Then Return False
            Return Not IsMarkedForMapping OrElse IsMappedFully
        End Function

    End Class

End Namespace
